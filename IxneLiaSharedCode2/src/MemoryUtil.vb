' Asks Windows to trim the current process's working set; passing -1 for both sizes requests
' removal of as many pages as possible. A nonzero result means success.
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Public Class MemoryUtil
    ' save memory feature - not tested'
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal hProcess As IntPtr, _
    ByVal dwMinimumWorkingSetSize As IntPtr, _
    ByVal dwMaximumWorkingSetSize As IntPtr) _
    As Integer

    Public Shared Function SaveMemory() As Integer
        SaveMemory = SetProcessWorkingSetSize(Process.GetCurrentProcess.Handle, New IntPtr(-1), New IntPtr(-1))
    End Function
End Class
