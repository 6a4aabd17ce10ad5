Namespace AutoCloseMsgBox
''' <summary>
''' Each value is one above the last: 0, 1, 2, 3.
''' </summary>
Public Enum FocusOnClose
    YesBttn = 0
    NoBttn = YesBttn + 1
    OkBttn = NoBttn + 1
    [Default] = OkBttn + 1
End Enum
End Namespace
