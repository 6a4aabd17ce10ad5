Namespace AutoCloseMsgBox
''' <summary>
''' Chained from Exclamation: Critical is 2, Question 3, UpdateAgent 4.
''' </summary>
Public Enum IconType
    Info = 0
    Exclamation = 1
    Critical = Exclamation + 1
    Question = Critical + 1
    UpdateAgent = Question + 1
End Enum
End Namespace
