' Stand-in for the application distribution server (cluster.jsp) that UpdateAgentUtil.getFile and
' WebUtil.GetHTTPHeader call. Serves the files of one folder on localhost:
'   mono DistributionServer.exe FOLDER [PORT]     (PORT is 80 by default)
' ?file=NAME gives that file with a "valid" header; ?current.service=S gives the header
' service.url = http://<host>/S/hello; any other path gives that file of the folder. 404 otherwise.
Imports System.IO
Imports System.Net

Module DistributionServer
    Sub Main(ByVal args() As String)
        Dim folder As String = args(0)
        Dim port As String = If(args.Length > 1, args(1), "80")
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Console.WriteLine("Serving " & folder & " on port " & port)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim request As HttpListenerRequest = context.Request
            Dim response As HttpListenerResponse = context.Response
            Dim service As String = request.QueryString("current.service")
            Dim name As String = request.QueryString("file")
            If service IsNot Nothing Then
                response.AddHeader("service.url", "http://" & request.Url.Authority & "/" & service & "/hello")
            Else
                Dim filePath As String = Path.Combine(folder, If(name, request.Url.LocalPath.TrimStart("/"c)))
                If File.Exists(filePath) Then
                    If name IsNot Nothing Then response.AddHeader("valid", "true")
                    Dim bytes As Byte() = File.ReadAllBytes(filePath)
                    response.OutputStream.Write(bytes, 0, bytes.Length)
                Else
                    response.StatusCode = 404
                End If
            End If
            response.Close()
        Loop
    End Sub
End Module
