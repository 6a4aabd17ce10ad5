' NUnit checks of ProxyUtil.SetProxy against the proxy.ini it reads, covering four cases: no file,
' host and port, a host without a port, and a port without a host. Every test depends on setUp
' clearing ProxyUtil's cached replacement, because a proxy cached by one test would otherwise be
' returned in the next.
Imports NUnit.Framework
Imports System.Net

''' <summary>
''' Each test writes proxy.ini where ProxyUtil reads it, and setUp removes it first.
''' </summary>
<TestFixture()> Public Class ProxyUtilTest

    ''' <summary>
    ''' This must build the same path as ProxyUtil's filename field, or the tests would write a file
    ''' the class never reads.
    ''' </summary>
    Dim proxyConfigFilename As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + Config.AppPathName + "\\proxy.ini"

    <Test()> Public Sub ProxyFileDoesNotExist()
        ' The return of WebRequest.Create and the Proxy property are narrowed implicitly into the
        ' declared types, which this file allows because it does not set Option Strict On.
        Dim com As HttpWebRequest = WebRequest.Create("http://www.yahoo.com")
        Dim pr As WebProxy = com.Proxy

        Dim replacement As WebProxy = ProxyUtil.SetProxy(pr)
        ' if no proxy, does not change.
        Assert.AreSame(pr, replacement)
    End Sub

    <Test()> Public Sub ProxyFileDoesExist()
        Dim ini As IniFile = New IniFile(proxyConfigFilename)
        ini.setIniParameter("Proxy", "proxyHost", "proxyhost")
        ini.setIniParameter("Proxy", "proxyPort", "8080")

        Dim com As HttpWebRequest = WebRequest.Create("http://www.yahoo.com")
        Dim pr As WebProxy = com.Proxy

        Dim replacement As WebProxy = ProxyUtil.SetProxy(pr)
        Assert.IsFalse(pr.Equals(replacement))
        Assert.AreEqual("http://proxyhost:8080/", replacement.Address.AbsoluteUri)

        ' do it again to make sure singleton works
        Assert.AreSame(replacement, ProxyUtil.SetProxy(pr))
    End Sub

    ''' <summary>
    ''' The test passes because getProxyPort throws on the missing port inside SetProxy, before any
    ''' of the assertions that follow it.
    ''' </summary>
    <Test(), ExpectedException(GetType(System.Exception))> Public Sub ProxyFileDoesExist_NoPort()
        Dim ini As IniFile = New IniFile(proxyConfigFilename)
        ini.setIniParameter("Proxy", "proxyHost", "proxyhost")

        Dim com As HttpWebRequest = WebRequest.Create("http://www.yahoo.com")
        Dim pr As WebProxy = com.Proxy

        Dim replacement As WebProxy = ProxyUtil.SetProxy(pr)
        Assert.IsFalse(pr.Equals(replacement))
        Assert.AreEqual("http://proxyhost/", replacement.Address.AbsoluteUri)

        ' do it again to make sure singleton works
        Assert.AreSame(replacement, ProxyUtil.SetProxy(pr))
    End Sub

    <Test()> Public Sub ProxyFileDoesExist_NoHost()
        Dim ini As IniFile = New IniFile(proxyConfigFilename)
        ini.setIniParameter("Proxy", "proxyPort", "8080")

        Dim com As HttpWebRequest = WebRequest.Create("http://www.yahoo.com")
        Dim pr As WebProxy = com.Proxy

        ' With no host, getProxyPort is never called, so the port alone changes nothing and the
        ' given proxy comes back.
        Dim replacement As WebProxy = ProxyUtil.SetProxy(pr)
        ' if no proxy, does not change.
        Assert.AreSame(pr, replacement)
    End Sub


    <SetUp()> Public Sub setUp()
        ProxyUtil.ResetProxy()
        ' The folder is made first because File.Delete fails on a missing directory, while it does
        ' nothing when only the file is absent.
        System.IO.Directory.CreateDirectory(FileUtil.GetFilePath(proxyConfigFilename))

        System.IO.File.Delete(proxyConfigFilename)
        Assert.IsFalse(System.IO.File.Exists(proxyConfigFilename))
    End Sub
End Class
