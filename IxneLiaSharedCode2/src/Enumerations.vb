''' <summary>
''' Holds only the nested ColumnFormat enum, whose five values number from zero.
''' </summary>
Public Class Enumerations
    Public Enum ColumnFormat

        Characters
        Dates
        Numbers
        LongNumbers
        FileSize

    End Enum
End Class
