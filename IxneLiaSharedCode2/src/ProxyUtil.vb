' Reads an optional proxy.ini under the common application data folder. If the file names a proxy
' host, it builds a WebProxy from that host and port and returns it in place of the caller's
' proxy. The replacement is cached in a shared field, so the file is read again only while no host
' has been found. Once a proxy is built, every call returns that same object until ResetProxy
' clears it. When the file is missing or has no host, SetProxy returns the proxy it was given and
' GetReplacementProxy returns Nothing.
Imports System.Net

Public Class ProxyUtil

    ''' <summary>
    ''' The path is joined by plain string concatenation, so Config.AppPathName must supply any
    ''' separator between the data folder and its own name.
    ''' </summary>
    Private Shared filename As String = _
        System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + _
        Config.AppPathName + "\\proxy.ini"

    Private Shared iniFile As IniFile
    Private Shared replacementProxy As System.Net.WebProxy

    ' only used during unit testing.
    Public Shared Sub ResetProxy()
        ' Clearing the cache makes the next call read proxy.ini again instead of returning a proxy
        ' built from an earlier file.
        replacementProxy = Nothing
    End Sub

    Public Shared Function SetProxy(ByVal proxy As System.Net.WebProxy) _
        As WebProxy

        ' Called first so that the cached replacement, if the file defines one, is ready before
        ' the choice below.
        setProxyProperties()

        If replacementProxy Is Nothing Then
            Return proxy
        End If
        Return replacementProxy
    End Function

    Public Shared Function GetReplacementProxy() As System.Net.WebProxy
        setProxyProperties()

        Return replacementProxy
    End Function

    Private Shared Function setProxyProperties() As System.Net.WebProxy
        ' If replacement configuration has already been set sometime
        ' during this app's run, we can skip all the rest of this.

        If replacementProxy Is Nothing Then
            Dim host As String = getProxyHost
            If host <> "" Then
                ' getProxyPort reads through the iniFile that getProxyHost just loaded, so it must
                ' only run after a non-empty host. A host with no usable port throws here and
                ' caches nothing.
                Dim port As Integer = getProxyPort()

                replacementProxy = New WebProxy(host, port)
            End If
        End If

        Return replacementProxy
    End Function

    Private Shared Function initIniFile() As Boolean
        ' A missing file is not an error; it just means no replacement, and iniFile is then left
        ' as it was.
        If System.IO.File.Exists(filename) Then
            iniFile = New IniFile(filename)
            Return True
        End If

        Return False
    End Function

    Private Shared Function getProxyHost() As String
        If initIniFile() Then
            Return iniFile.getIniParameter("Proxy", "proxyHost")
        End If

        Return ""
    End Function

    Private Shared Function getProxyPort() As Integer
        Dim port As String = iniFile.getIniParameter("Proxy", "proxyPort")

        Try
            ' An empty port is thrown inside the Try so that it is rewrapped with the same message
            ' as a non-numeric value such as "80x".
            If port = "" Then
                Throw New Exception("No port setting found.")
            End If

            Return Convert.ToInt32(port)

        Catch ex As Exception
            Throw New Exception("Invalid Proxy port in config file. Port " & port & _
                "not a valid number." & ex.ToString)
        End Try
    End Function
End Class
