Namespace AutoCloseMsgBox
''' <summary>
''' Explicit numbers keep each value fixed if members are reordered.
''' </summary>
Public Enum Buttons
    YesNo = 0
    Ok = 1
End Enum
End Namespace
