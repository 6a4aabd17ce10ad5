' NUnit fixture for WindowsUtil, run only on Windows: it lists printers with the spooler running
' and stopped, kills WINWORD processes under two KILL_TIMEOUT settings, and counts processes by
' name. Word processes are started through COM by CreateObject with a versioned Word.Application
' ProgID, and _wordApplication keeps only the latest instance. SetUp and TearDown both call
' WordUtil.KillWordApplications, so each test starts and ends with no WINWORD process. TearDown
' also tries to start the spooler again, and any error from stopping or starting the service is
' swallowed.
Imports NUnit.Framework
Imports System.Runtime.InteropServices

<TestFixture(), Platform("Win")> _
Public Class WindowsUtilTest

    ''' <summary>
    ''' How many Word instances the kill-timeout tests start before killing them.
    ''' </summary>
    Dim numberOfWords As Short = 12
    Dim _wordApplication As Object
    ''' <summary>
    ''' Appended to "Word.Application." to form the ProgID Word.Application.11.
    ''' </summary>
    Dim wordVersion As Short = 11

    <DllImport("advapi32.dll", _
    EntryPoint:="StartServiceA", _
    ExactSpelling:=True, _
    SetLastError:=True, _
    CharSet:=CharSet.Ansi)> _
    Private Shared Function StartService(ByVal hService As Integer, ByVal dwNumServiceArgs As Integer, ByVal lpServiceArgVectors As Integer) As Integer
    End Function

    <DllImport("advapi32.dll", _
       EntryPoint:="ControlService", _
       ExactSpelling:=True, _
       SetLastError:=True, _
       CharSet:=CharSet.Ansi)> _
    Private Shared Function ControlService _
          (ByVal hService As Integer, ByVal dwControl As Integer, _
           ByRef lpServiceStatus As modAPI.SERVICE_STATUS) As Integer
    End Function

    <Test()> _
    Public Sub GetPrinterNames()
        WindowsUtil.getPrinterNames()
    End Sub


    <Test()> _
    Public Sub GetPrinterNames_SpoolerNotStarted()
        Dim service As New System.ServiceProcess.ServiceController
        service.ServiceName = "spooler"
        Try
            ' A failure to stop the service is ignored, so the test still goes on to call
            ' getPrinterNames.
            service.Stop()

        Catch ex As Exception

        End Try

        ' The When filter lets the AssertionException from Assert.Fail escape, so the test fails
        ' when no exception came; any other exception counts as success.
        Try
            WindowsUtil.getPrinterNames()
            Assert.Fail("An exception should have been thrown")
        Catch ex As Exception When Not TypeOf ex Is AssertionException

        Finally
            Try
                ' Runs in Finally so the spooler is started again whether or not the check passed.
                service.Start()
            Catch ex As Exception

            End Try
        End Try
    End Sub

    <Test(), CategoryAttribute("HardwareTest")> _
    Public Sub testKillTimeout0()
        Log.logEvent("Testing kill timeout, test can take a while")
        For i As Short = 1 To numberOfWords
            _wordApplication = CreateObject("Word.Application." & wordVersion)
        Next
        ' With a zero timeout the kills are expected not to finish, so at least one WINWORD
        ' process must still be listed at the end; errors from killProcess are ignored.
        WindowsUtil.KILL_TIMEOUT = 0
        Dim processes As Diagnostics.Process() = Diagnostics.Process.GetProcessesByName("WINWORD")
        For i As Short = 0 To processes.Length - 1
            Try
                WindowsUtil.killProcess(processes(i))
            Catch ex As Exception

            End Try
        Next
        Assert.IsTrue(Diagnostics.Process.GetProcessesByName("WINWORD").Length > 0)
    End Sub

    <Test()> _
    Public Sub testKillTimeout10Seconds()
        Log.logEvent("Testing kill timeout, test can take a while")
        For i As Short = 1 To numberOfWords
            _wordApplication = CreateObject("Word.Application." & wordVersion)
        Next
        ' With 10000, the count check after the loop requires that no WINWORD process is left.
        WindowsUtil.KILL_TIMEOUT = 10000
        Dim processes As Diagnostics.Process() = Diagnostics.Process.GetProcessesByName("WINWORD")
        For i As Short = 0 To processes.Length - 1
            Try
                Assert.IsTrue(WindowsUtil.killProcess(processes(i)))
            Catch ex As Exception

            End Try
        Next
        Assert.AreEqual(0, Diagnostics.Process.GetProcessesByName("WINWORD").Length)
    End Sub

    <Test()> _
    Public Sub testGetNumberOfProcessesRunning()
        ' SetUp killed all Word processes, so counting starts at 0 and each CreateObject adds one
        ' process, giving 1 and then 2.
        Assert.AreEqual(0, WindowsUtil.getNumberOfProcessesRunning(WordUtil.WORD_PROCESS_NAME))
        Assert.IsFalse(WindowsUtil.isProcessRunning(WordUtil.WORD_PROCESS_NAME))

        _wordApplication = CreateObject("Word.Application." & wordVersion)

        Assert.AreEqual(1, WindowsUtil.getNumberOfProcessesRunning(WordUtil.WORD_PROCESS_NAME))
        Assert.IsTrue(WindowsUtil.isProcessRunning(WordUtil.WORD_PROCESS_NAME))

        _wordApplication = CreateObject("Word.Application." & wordVersion)

        Assert.AreEqual(2, WindowsUtil.getNumberOfProcessesRunning(WordUtil.WORD_PROCESS_NAME))
        Assert.IsTrue(WindowsUtil.isProcessRunning(WordUtil.WORD_PROCESS_NAME))

        ' Killing by name removes both instances, so the count returns to 0 and isProcessRunning
        ' is False again.
        WordUtil.KillWordApplications()
        Assert.AreEqual(0, WindowsUtil.getNumberOfProcessesRunning(WordUtil.WORD_PROCESS_NAME))
        Assert.IsFalse(WindowsUtil.isProcessRunning(WordUtil.WORD_PROCESS_NAME))
    End Sub

    <SetUp()> _
    Public Sub setUp()
        WordUtil.KillWordApplications()
    End Sub

    <TearDown()> _
    Public Sub teardown()
        WordUtil.KillWordApplications()
        Dim service As New System.ServiceProcess.ServiceController
        service.ServiceName = "spooler"
        Try
            ' Starts the spooler in case a test left it stopped; a failure, such as when it is
            ' already running, is ignored.
            service.Start()
        Catch ex As Exception

        End Try
    End Sub

End Class
