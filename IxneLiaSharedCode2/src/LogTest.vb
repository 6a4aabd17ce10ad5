Imports NUnit.Framework
Imports System.IO

<TestFixture()> _
Public Class LogTest
    Inherits IxneLiaTest

    ''' <summary>
    ''' SetUp sets this before each test and points Log at it.
    ''' </summary>
    Dim logFilename As String

    <Test()> _
    Public Sub EssentialWrittenVerboseDroppedAtEssential()
        ' At Essential level, an entry logged without a level is written. One logged at Verbose is
        ' dropped.
        Log.Level = LogFile.LogLevel.Essential
        Log.logEvent("essential entry")
        Log.logEvent("verbose entry", LogFile.LogLevel.Verbose)
        Dim text As String = File.ReadAllText(logFilename)
        StringAssert.Contains("essential entry", text)
        Assert.IsFalse(text.Contains("verbose entry"))
    End Sub

    <Test()> _
    Public Sub CleanKeepsLast30000Bytes()
        ' The array holds 40000 bytes, 10000 more than clean keeps.
        Dim bytes(39999) As Byte
        For i As Integer = 0 To bytes.Length - 1
            ' The values repeat from 0 to 250.
            bytes(i) = CByte(i Mod 251)
        Next
        Dim tail(29999) As Byte
        ' The expected result is bytes 10000 through 39999, the last 30000 of the file.
        Array.Copy(bytes, 10000, tail, 0, tail.Length)
        FileUtil.WriteFile(logFilename, bytes)
        Log.clean()
        Assert.AreEqual(tail, FileUtil.ReadFile(logFilename))
    End Sub

    <Test()> _
    Public Sub LogEntryFlushWritesTextWithElapsedTime()
        Dim entry As LogEntry = Log.createLogEntry("timed")
        entry.Flush(" work")
        ' Flush writes the entry's own text followed by the flushed text, then a bracketed time
        ' made of two-digit fields.
        StringAssert.IsMatch("timed work \[\d\d:\d\d:\d\d", File.ReadAllText(logFilename))
    End Sub

    <SetUp()> _
    Public Sub SetUp()
        logFilename = Path.Combine(TemporaryDirectory, "LogTest.txt")
        ' Each test starts with no log file, so the assertions only see this test's output.
        File.Delete(logFilename)
        Log.setFilename(logFilename)
    End Sub
End Class
