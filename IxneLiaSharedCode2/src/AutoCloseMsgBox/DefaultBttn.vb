Namespace AutoCloseMsgBox
''' <summary>
''' Each value is one above the last, so Default is 3.
''' </summary>
Public Enum DefaultBttn
    Yes = 0
    No = Yes + 1
    Ok = No + 1
    [Default] = Ok + 1
End Enum
End Namespace
