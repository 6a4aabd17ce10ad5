' Stand-in for Word's automation server "Word.Application.11", which WordUtilTest creates with
' CreateObject and then counts as processes named WINWORD. Creating an Application starts the
' WINWORD executable beside this assembly (winword.c), which runs until it is killed.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Word.Application.11")> _
Public Class Application
    Public Sub New()
        Dim word As Process = Process.Start(Path.Combine(Path.GetDirectoryName(GetType(Application).Assembly.Location), "WINWORD"))
        ' Like Word's automation server, return once the process is up: found under its name.
        Do Until Array.Exists(Process.GetProcessesByName("WINWORD"), Function(p) p.Id = word.Id) Or word.HasExited
            Threading.Thread.Sleep(20)
        Loop
    End Sub
End Class
