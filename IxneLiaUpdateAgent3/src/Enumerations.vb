''' <summary>
''' Holds LogLevel, whose Essential (0) and Verbose (1) values rank logging detail.
''' </summary>
Public Class Enumerations
    Enum LogLevel
        Essential = 0
        Verbose = 1
    End Enum
End Class
