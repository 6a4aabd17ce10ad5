''' <summary>
''' Reports whether a file starts with a fixed four-byte signature: the .docx test files pass and
''' the .doc file does not. The whole file is read through FileUtil.ReadFile, and files shorter than
''' four bytes return False. The other three methods pass WORD_PROCESS_NAME to WindowsUtil to test
''' whether any WINWORD process runs, to count them, or to kill them all.
''' </summary>
Public Class WordUtil

    Public Shared WORD_PROCESS_NAME As String = "WINWORD"

    Public Shared Function IsWord2007(ByVal documentName As String) As Boolean
        Dim documentBytes As Byte()
        Dim zipSignature As Byte()
        Dim i As Integer
        zipSignature = New Byte() {80, 75, 3, 4}
        documentBytes = FileUtil.ReadFile(documentName)
        If documentBytes.Length < 4 Then Return False
        For i = 0 To 3
            If Not zipSignature(i) = documentBytes(i) Then Return False
        Next
        Return True
    End Function

    Public Shared Function AreAnyWordsRunning() As Boolean
        Return WindowsUtil.isProcessRunning(WORD_PROCESS_NAME)
    End Function

    Public Shared Function getNumberOfWordsRunning() As Short
        Return WindowsUtil.getNumberOfProcessesRunning(WORD_PROCESS_NAME)
    End Function

    Public Shared Function KillWordApplications() As Boolean
        Return WindowsUtil.killProcessByName(WORD_PROCESS_NAME)
    End Function

End Class
