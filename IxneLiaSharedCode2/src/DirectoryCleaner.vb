''' <summary>
''' Class that will periodically delete old files from a directory.
''' </summary>
Public Class DirectoryCleaner
    Private _directory As String = ""
    ''' <summary>
    ''' -1 marks the age as unset; start refuses to run while it holds, and the setter never stores
    ''' a negative.
    ''' </summary>
    Private _maxAgeDays As Integer = -1

    Private _directoryCleanerThread As System.Threading.Thread
    Private _directoryCleanerRunning As Boolean = False

    Public Property MaxAgeDays() As String
        Get
            Return CStr(_maxAgeDays)
        End Get
        Set(ByVal value As String)
            ' CDbl checks the sign before CInt rounds, so -0.4 is rejected while 2.5 is stored as
            ' 2 by banker's rounding; non-numeric text throws from CDbl.
            If CDbl(value) < 0 Then
                Throw New System.ArgumentException("MaxAgeDays cannot be less than zero.")
            End If
            _maxAgeDays = CInt(value)
        End Set
    End Property

    Public Property Directory() As String
        Get
            Return _directory
        End Get
        Set(ByVal value As String)
            ' The folder must exist when assigned; the default empty path makes start throw.
            If Not System.IO.Directory.Exists(value) Then
                Throw New System.IO.DirectoryNotFoundException
            End If
            _directory = value
        End Set
    End Property

    Public Property DirectoryCleanerRunning() As Boolean
        Get
            Return _directoryCleanerRunning
        End Get
        Set(ByVal value As Boolean)
            ' Setting False stops the loop as stop does; setting True starts no thread and makes
            ' start return at once.
            _directoryCleanerRunning = value
        End Set
    End Property

    Public Sub start()
        If _directoryCleanerRunning Then Exit Sub

        If _directory.Equals("") Then
            Throw New System.NullReferenceException("Directory property must be set prior to start.")
        End If
        If _maxAgeDays = -1 Then
            Throw New System.NullReferenceException("MaxAgeDays must be set prior to start.")
        End If

        ' The flag is raised before the thread exists, so the loop condition holds on its first
        ' check.
        _directoryCleanerRunning = True

        _directoryCleanerThread = New System.Threading.Thread(AddressOf watchFolder)
        _directoryCleanerThread.Name = "Directory Cleaner"
        _directoryCleanerThread.IsBackground = True
        _directoryCleanerThread.Start()
    End Sub

    Public Sub [stop]()
        ' The thread sees this at its next loop check, so a purge in progress finishes and the
        ' thread may sleep up to ten seconds before ending.
        _directoryCleanerRunning = False
    End Sub

    Private Sub watchFolder()
        ' A thread replaced by a later start ends too, so only one purges at a time.
        Do While _directoryCleanerRunning And System.Threading.Thread.CurrentThread Is _directoryCleanerThread
            purgeFolder(_directory, _maxAgeDays)
            System.Threading.Thread.Sleep(10000)
        Loop
    End Sub

    Protected Friend Sub purgeFolder(ByVal folderPath As String, ByVal days As Integer)
        Dim age As Integer
        Dim file As String

        ' Only files directly in the folder are checked; subfolders are left alone.
        For Each file In System.IO.Directory.GetFiles(folderPath)
            ' TimeSpan.Days drops the fraction, so a file one day and 23 hours old counts as 1 and
            ' survives a limit of 2; a limit of 0 deletes every file.
            age = Now.Subtract(System.IO.File.GetLastWriteTime(file)).Days
            If age >= days Then
                Try
                    System.IO.File.Delete(file)
                    Log.logEvent("Deleted " & file)
                Catch ex As Exception
                    Log.logEvent("Exception when deleting: " & file & " - " & ex.Message)
                End Try
            End If
        Next
    End Sub

End Class
