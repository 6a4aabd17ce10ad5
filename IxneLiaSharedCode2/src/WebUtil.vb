Imports System.IO
Imports System.Net
Imports System.Text

Public Class WebUtil
    '''<summary>Obtain a page from the web.  Note: does not accept SSL certificates
    '''</summary>
    ''' <param name="url">The URL to retrieve</param>
    ''' <param name="timeout">The number of milliseconds to wait for a connection.
    ''' Specify a negative number for no timeout.  Default is 30 seconds.
    ''' <exception> WebException</exception>
    ''' <returns>A string containing the web page</returns>
    Public Shared Function GetHTTPPage(ByVal url As String, Optional ByVal timeout As Integer = 30000) As String
        Dim hwReq As HttpWebRequest
        Dim hwRes As HttpWebResponse = Nothing
        Dim reader As StreamReader = Nothing
        Try
            ' The cast to HttpWebRequest requires an http or https URL.
            hwReq = HttpWebRequest.Create(url)
            ' Only -1 means no limit; HttpWebRequest rejects other negative values with
            ' ArgumentOutOfRangeException, which is not wrapped.
            hwReq.Timeout = timeout
            'import .net or internet explorer browser configuration
            hwReq.Proxy = ProxyUtil.SetProxy(hwReq.Proxy)

            hwRes = hwReq.GetResponse
            ' The body is decoded as UTF-8, which reads ASCII unchanged, whatever charset the
            ' server sends.
            reader = New StreamReader(hwRes.GetResponseStream, Encoding.UTF8)
            Return reader.ReadToEnd
        Catch webex As System.Net.WebException
            ' Only WebException is wrapped; the message gains the URL and the original is kept as
            ' the inner exception.
            Throw New System.Net.WebException("Error getting page " & url & ": " & webex.Message, webex)
        Finally
            If Not reader Is Nothing Then reader.Close()
            If Not hwRes Is Nothing Then hwRes.Close()
        End Try

    End Function

    Public Shared Function ExtractServerFromURL(ByVal URL As String) As String
        Dim position As Integer = URL.IndexOf("/")
        If position > 0 Then
            If URL.Substring(position, 1) = "/" Then
                position = URL.IndexOf("/", position + 2)
                If position < 0 Then Return URL
            End If
            Return URL.Substring(0, position)
        Else
            Return URL
        End If
    End Function

    '''Get a specific header from the web response of the GET request to url.
    '''This can be used to extract the service endpoint for a specific service, for example.
    Public Shared Function GetHTTPHeader(ByVal url As String, ByVal header As String, Optional ByVal timeout As Integer = 30000) As String
        ' An invalid url throws UriFormatException here, before the Try, so it is not wrapped.
        Dim uri As New Uri(url)
        Dim req As WebRequest
        Dim res As WebResponse = Nothing
        Try
            req = WebRequest.Create(uri)
            req.Timeout = timeout
            'import .net or internet explorer browser configuration
            Dim myproxy As WebProxy = Nothing
            myproxy = ProxyUtil.GetReplacementProxy
            ' The request keeps its default proxy unless a replacement is returned.
            If myproxy Is Nothing Then
            Else
                req.Proxy = myproxy
            End If
            res = req.GetResponse
            ' Returns Nothing when the response lacks the header.
            Return res.Headers.Get(header)
        Catch webex As System.Net.WebException
            Throw New System.Net.WebException("Error getting header " & header & " from " & url & ":" & webex.Message, webex)
        Finally
            If Not res Is Nothing Then res.Close()
        End Try
    End Function
End Class
