Namespace AutoCloseMsgBox
''' <summary>
''' Explicit numbers keep each value fixed if members are reordered.
''' </summary>
Public Enum DialogType
    Question = 0
    OkOnly = 1
    OkCancel = 2
End Enum
End Namespace
