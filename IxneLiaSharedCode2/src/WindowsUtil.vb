' Wraps Windows tasks: listing printers, starting and stopping services by name, naming the OS
' version, trimming the working set through kernel32, and finding or killing processes by name.
' killProcessByName collects every process with the name and hands each to killProcess, which
' kills it and waits up to the shared KILL_TIMEOUT. That field is public and shared, so a change
' by any caller alters the wait for all later kills.
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.ServiceProcess
Imports System.Diagnostics

Public Class WindowsUtil

    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal dwMinimumWorkingSetSize As IntPtr, ByVal dwMaximumWorkingSetSize As IntPtr) As Int32

    ''' <summary>
    ''' Milliseconds given to WaitForExit after a kill; as a Short it cannot exceed 32767.
    ''' </summary>
    Public Shared KILL_TIMEOUT As Short = 10000 '10 seconds

    Public Shared Function getPrinterNames() As ArrayList
        Dim list As New ArrayList
        For Each printer As String In PrinterSettings.InstalledPrinters
            Log.logEvent("loading windows printer - " & printer)
            list.Add(printer)
        Next
        Return list
    End Function


    Public Shared Sub startService(ByVal serviceName As String)
        Dim svcController As New ServiceController
        svcController.ServiceName = serviceName
        ' Only a fully stopped service is started; any other state, pending or paused included, is
        ' just logged. Start returns without waiting for the service to reach Running.
        If svcController.Status = ServiceControllerStatus.Stopped Then
            svcController.Start()
        Else
            Log.logEvent("Cannot start " & serviceName & ", it is not stopped: " & svcController.Status)
        End If
        svcController.Close()

    End Sub

    Public Shared Sub stopService(ByVal serviceName As String)
        Dim svcController As New ServiceController
        svcController.ServiceName = serviceName
        ' Likewise only a Running service is stopped, and Stop returns without waiting for it to
        ' reach Stopped.
        If svcController.Status = ServiceControllerStatus.Running Then
            svcController.Stop()
        Else
            Log.logEvent("Cannot stop " & serviceName & ", it is not running: " & svcController.Status)
        End If
        svcController.Close()
    End Sub
    ''' <summary>
    ''' Maps Environment.OSVersion to a name by platform, then major, minor and build numbers; a
    ''' combination not listed returns an empty string. For example NT 6.1 matches no Case, so the
    ''' result is empty, while 5.1 gives Windows XP and 5.3 gives the unknown text.
    ''' </summary>
    Public Shared Function OS_Version() As String
        Dim OS As OperatingSystem
        Dim Ver As String
        Ver = ""

        OS = Environment.OSVersion

        With OS
            Select Case .Platform
                Case PlatformID.Win32Windows
                    Select Case .Version.Minor
                        Case 0
                            Ver = "Windows 95"
                        Case 10
                            Select Case .Version.Build
                                Case 2222
                                    Ver = "Windows 98 Second Edition"
                                Case Else
                                    Ver = "Windows 98"
                            End Select
                        Case 90
                            Ver = "Windows Me"
                    End Select
                Case PlatformID.Win32NT
                    Select Case .Version.Major
                        Case 3
                            Ver = "Windows NT 3.51"
                        Case 4
                            Ver = "Windows NT 4.0"
                        Case 5
                            If .Version.Minor = 0 Then
                                Ver = "Windows 2000"
                            ElseIf .Version.Minor = 1 Then
                                Ver = "Windows XP"
                            ElseIf .Version.Minor = 2 Then
                                Ver = "Windows Server 2003"
                            Else
                                Ver = "Unknown Windows Version"
                            End If
                    End Select
            End Select
        End With
        OS = Nothing
        Return Ver
    End Function

    Public Shared Function SaveMemory() As Integer
        ' Passing -1 as both minimum and maximum asks Windows to trim the working set as far as it
        ' can; the API returns nonzero on success and 0 on failure.
        Return SetProcessWorkingSetSize(Process.GetCurrentProcess.Handle, New IntPtr(-1), New IntPtr(-1))
    End Function

    Public Shared Function isProcessRunning(ByVal processName As String) As Boolean
        ' Names are matched without the .exe extension; no match gives an empty array and so
        ' False.
        Dim processList() As Process = Diagnostics.Process.GetProcessesByName(processName)
        Return processList.Length > 0
    End Function

    '''Returns the number of processes with the given name running on the system.
    Public Shared Function getNumberOfProcessesRunning(ByVal processName As String) As Short
        Dim processList() As Process = Diagnostics.Process.GetProcessesByName(processName)
        Return processList.Length
    End Function

    '''Forcefully kill the process with the given name.  Returns false if
    '''the process could not be killed, or true if the process is no longer
    '''running.
    Public Shared Function killProcessByName(ByVal processName As String) As Boolean
        Dim processList() As Process = Diagnostics.Process.GetProcessesByName(processName)
        ' Starts True so that when no process has the name the result is True, as none is running.
        Dim allKilled As Boolean = True
        Dim i As Short
        For i = 0 To processList.Length - 1
            Try
                If Not killProcess(processList(i)) Then allKilled = False
            Catch ex As Exception
                'ignore the process
            End Try

        Next
        Return allKilled
    End Function

    Public Shared Function killProcess(ByRef myProcess As Process) As Boolean
        Dim success As Boolean
        Try
            myProcess.Kill()
            ' WaitForExit returns True only if the process ended within KILL_TIMEOUT milliseconds,
            ' so False means it was still running when the wait ran out.
            success = myProcess.WaitForExit(KILL_TIMEOUT)
        Catch ex As InvalidOperationException
            ' The process has already exited, so it is no longer running.
            Return True
        Catch ex As Exception
            ' Any other exception, such as access denied, counts as not killed.
            Return False
        End Try
        Return success
    End Function


End Class
