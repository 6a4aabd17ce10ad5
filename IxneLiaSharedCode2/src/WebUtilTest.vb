' NUnit tests for WebUtil: one offline check of ExtractServerFromURL and three HTTP calls, the
' last expecting GetHTTPPage to report a failed connection as a WebException.
Imports IxneLia.SharedCode2.WebUtil
Imports NUnit.Framework

<TestFixture()> _
Public Class WebUtilTest
    <Test()> _
    Public Sub ExtractServerFromURL()
        ' IndexOf finds the first slash of "//" at position 6, so the search resumes at 8 and
        ' stops at the slash after the host, keeping only scheme and host.
        Assert.AreEqual(WebUtil.ExtractServerFromURL("https://webservice1.ixnelia.com/transcription-1.2/hello"), "https://webservice1.ixnelia.com")
        ' With no path after the host, the whole URL is the server.
        Assert.AreEqual(WebUtil.ExtractServerFromURL("https://webservice1.ixnelia.com"), "https://webservice1.ixnelia.com")
    End Sub

    <Test()> _
    Public Sub GetHTTPPage()
        ' These tests need the distribution server served on localhost.
        Assert.IsTrue(WebUtil.GetHTTPPage("http://localhost/TestApp.txt").Length > 0)
    End Sub

    <Test()> _
    Public Sub GetHTTPHeader()
        Dim header As String
        header = WebUtil.GetHTTPHeader("http://localhost/cluster/cluster.jsp?current.service=transcription-1.3", "service.url")
        Assert.IsTrue(header.EndsWith("/transcription-1.3/hello"))
    End Sub

    <Test(), ExpectedException(GetType(System.Net.WebException))> _
    Public Sub ClusterNotAccessible()
        ' A timeout of -1 sets no time limit, so this relies on the host name failing to resolve.
        WebUtil.GetHTTPPage("http://thishost_does_not_exist", -1)
    End Sub
End Class
