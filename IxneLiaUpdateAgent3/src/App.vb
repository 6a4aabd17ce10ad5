''' <summary>
''' Holds one application's update record: its name and version as strings, plus flags for whether a
''' patch is available and whether the update succeeded, each kept in a private field behind a plain
''' property. ToString returns the name, so the object shows as its AppName wherever it is
''' displayed.
''' </summary>
Public Class App
    Private mv_AppName As String
    Public Property AppName() As String
        Get
            Return mv_AppName
        End Get
        Set(ByVal value As String)
            mv_AppName = value
        End Set
    End Property

    Private mv_AppVersion As String
    Public Property AppVersion() As String
        Get
            Return mv_AppVersion
        End Get
        Set(ByVal value As String)
            mv_AppVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Both flags start as False until set.
    ''' </summary>
    Private mv_PatchAvailable As Boolean
    Public Property PatchAvailable() As Boolean
        Get
            Return mv_PatchAvailable
        End Get
        Set(ByVal value As Boolean)
            mv_PatchAvailable = value
        End Set
    End Property

    Private mv_UpdateSuccessful As Boolean
    Public Property UpdateSuccesful() As Boolean
        Get
            Return mv_UpdateSuccessful
        End Get
        Set(ByVal value As Boolean)
            mv_UpdateSuccessful = value
        End Set
    End Property

    ''' <summary>
    ''' If AppName was never set, this returns Nothing rather than an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return AppName
    End Function
End Class
