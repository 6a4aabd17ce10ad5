Imports System.Runtime.InteropServices

''' <summary>
''' Win32 declarations used by the tests' service calls.
''' </summary>
Module modAPI
    ''' <summary>
    ''' The Win32 SERVICE_STATUS structure that ControlService fills.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SERVICE_STATUS
        Public dwServiceType As Integer
        Public dwCurrentState As Integer
        Public dwControlsAccepted As Integer
        Public dwWin32ExitCode As Integer
        Public dwServiceSpecificExitCode As Integer
        Public dwCheckPoint As Integer
        Public dwWaitHint As Integer
    End Structure
End Module
