Namespace AutoCloseMsgBox
''' <summary>
''' No explicit values, so reordering members changes their numbers.
''' </summary>
Public Enum Result
    Yes
    No
    YesAndFutureIgnore
    NoAndFutureIgnore
    Ok
    OkAndFutureIgnore
    AutoClose
    AutoCloseAndFutureIgnore
End Enum
End Namespace
