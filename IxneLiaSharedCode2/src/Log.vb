' Process-wide logging front end: every shared member forwards to one LogFile instance, which is
' created when the class loads and writes to a log under the common application data folder.
' setFilename replaces that instance, so later writes, levels and cleaning act on the new file.
' FilePath and fileSize still read the shared filename field, which setFilename leaves unchanged.
Imports System.IO
Imports NUnit.Framework

' Purpose: Manipulation with log file functions
Public Class Log
    Private Shared Dim filename As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & Config.AppPathName & "\\Logs\\Logfile.txt"
    ''' <summary>
    ''' Built during type initialisation, so the LogFile constructor's folder creation and Config
    ''' reads happen on the first use of Log.
    ''' </summary>
    Private Shared Dim logInstance As LogFile = New LogFile(filename)

    'The following method properties are delegated to the log instance.
    Public Shared Property autoClean() As Integer
        Get
            Return logInstance.AutoClean
        End Get
        Set(ByVal value As Integer)
            logInstance.AutoClean = value
        End Set
    End Property

    Public Shared ReadOnly Property fileSize() As Integer
        Get
            Return FileUtil.FileSize(filename)
        End Get
    End Property
    Public Shared Property MaxSize() As Integer
        Get
            Return logInstance.MaxSize
        End Get
        Set(ByVal value As Integer)
            logInstance.MaxSize = value
        End Set
    End Property
    Public Shared ReadOnly Property FilePath As String
        Get
            Return filename
        End Get
    End Property

    Public Shared Sub setFilename(ByVal filename As String)
        logInstance = New LogFile(filename)
    End Sub

    Public Shared Sub logEvent(ByVal text As String, ByVal requiredLevel As LogFile.LogLevel)
        ' Passing True does not let errors reach the caller, because LogFile's three-argument
        ' logEvent swallows every exception in its outer Try.
        logInstance.logEvent(text, requiredLevel, True)
    End Sub

    Public Shared Sub logEvent(ByVal text As String)
        logInstance.logEvent(text, LogFile.LogLevel.Essential, True)
    End Sub

    Public Shared Function createLogEntry(ByVal text As String) As LogEntry
        ' The entry's timer starts here, and its Flush writes through the instance that was
        ' current when the entry was created.
        Return New LogEntry(logInstance, text)
    End Function

    Public Shared Property Level() As LogFile.LogLevel
        Get
            Return logInstance.Level
        End Get
        Set(ByVal value As LogFile.LogLevel)
            logInstance.Level = value
        End Set
    End Property

    Public Shared Sub clean()
        logInstance.Clean()
    End Sub
End Class
