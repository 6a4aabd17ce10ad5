' Appends timestamped, thread-tagged lines to one log file and keeps that file from growing
' without limit. logEvent filters each entry by level. From the sixth call on, it also compares
' the file size in thousands of bytes with MaxSize and calls Clean, which moves the log to
' ".archive", copies its last 30,000 bytes into a fresh log and deletes the archive. Both paths
' hold the same instance lock, and because Monitor locks are reentrant, Clean's own SyncLock does
' not block when it is reached from logEvent.
Imports System.IO
Imports System.Threading

'Purpose:Manipulation with log file functions
Public Class LogFile

    '-=[Private Variables]=-
    Private _fileLoc As String
    ''' <summary>
    ''' Guards both writing and cleaning, but only for this instance: two LogFile objects on one
    ''' path do not exclude each other.
    ''' </summary>
    Private _lockObject As New Object
    Private _autoClean As Config.YesNoOption = Config.YesNoOption.Undefined
    Private _logLevel As LogFile.LogLevel
    Private _maxSize As Integer
    ''' <summary>
    ''' Serves as the size below which Clean does nothing and as the number of trailing bytes it
    ''' keeps. MaxSize also compares against this value divided by 1000, which is 30.
    ''' </summary>
    Private _minSize As Integer = 30000 'Size in bytes.
    Private _writer As StreamWriter

    ''' <summary>
    ''' Counts logEvent calls. The size check is skipped until the count passes 5, and it returns to
    ''' 0 only after a clean, so between cleans every call after the fifth checks the size.
    ''' </summary>
    Private _ignoreCleanupCounter As Integer

    '-=[Constructors]=-
    '''' <summary>
    '''' Init class
    '''' </summary>
    '''' <param name="filePath">Full path to Log file</param>
    '''' <remarks>Note: If the file does not exist it is automatically created.</remarks>
    Public Sub New(ByVal filePath As String)
        ' Creates the missing folder so that the first File.AppendText in logEvent can create the
        ' file; the file itself is not created here.
        If Not FileUtil.FolderExists(FileUtil.GetFilePath(filePath)) Then
            Directory.CreateDirectory(FileUtil.GetFilePath(filePath))
        End If
        _fileLoc = filePath
        _logLevel = CType(Config.getEnumSetting("LogFile", "Level", GetType(LogLevel), LogLevel.Verbose), LogLevel)
        _autoClean = CType(Config.getYesNoSetting("LogFile", "AutoClean", Config.YesNoOption.Yes), Config.YesNoOption)
    End Sub

    '-=[Methods]=-
    Private ReadOnly Property FileSize As Integer
        Get
            ' Stays 0 when GetFileSize throws, so a missing or unreadable file reads as empty and
            ' never triggers a clean.
            Dim res As Integer 
            Try
                res = Fileutil.GetFileSize(_fileLoc)
            Catch ex As Exception
                Return res
            End Try
            Return res
        End Get
    End Property
   
    Private Sub ShowError(ByVal message As String)
        Console.WriteLine(message)
        ' MsgBox is modal and blocks the calling thread until dismissed, and that thread may be
        ' holding the instance lock.
        MsgBox(message, MsgBoxStyle.Exclamation, "Log File Error")
    End Sub

    Public Sub Delete()
        Try
            File.Delete(_fileLoc)
        Catch ex As Exception
            Throw New Exception("Unable to delete log file. " + ex.Message, ex)
        End Try
    End Sub

    Public Sub Clean()
        ' Takes the instance lock, as logEvent does, so no entry is written while the log is moved.
        SyncLock _lockObject
            Dim currentSize As Integer
            Try
                currentSize = FileUtil.GetFileSize(_fileLoc)
                ' Below 30,000 bytes there is no full tail to keep, and the Seek below would get a
                ' negative offset. Exit Sub inside SyncLock still releases the lock.
                If currentSize < _minSize Then Exit Sub
            Catch ex As Exception
                ShowError("Unable to determine the size of the current log file. " + ex.Message + vbCrLf + "Log file was not cleaned.")
                Exit Sub
            End Try

            Try
                'Get rid of the old archived file
                If FileUtil.FileExists(_fileLoc + ".archive") Then File.Delete(_fileLoc + ".archive")

                'Move the log file to the .archive file
                File.Move(_fileLoc, _fileLoc + ".archive")
            Catch ex As Exception
                ShowError("Unable to archive of the current log file. " + ex.Message + vbCrLf + "Log file was not cleaned.")
                Exit Sub
            End Try

            'Get the last x bytes from the archive file.
            Dim bytes() As Byte
            Dim read As FileStream = Nothing
            Dim binRead As BinaryReader = Nothing
            Try
                read = New FileStream(_fileLoc + ".archive", FileMode.Open)
                ' Example: a 5,200,000-byte log seeks to 5,170,000 and keeps the final 30,000
                ' bytes, which can begin part-way through an entry.
                read.Seek(currentSize - _minSize, SeekOrigin.Begin)
                binRead = New BinaryReader(read)
                bytes = binRead.ReadBytes(_minSize)
            Catch ex As Exception
                Try
                    ' The archive is restored as the log only when nothing exists at the original
                    ' path, since File.Move cannot overwrite.
                    If FileUtil.FileExists(_fileLoc + ".archive") And Not FileUtil.FileExists(_fileLoc) Then
                        File.Move(_fileLoc + ".archive", _fileLoc)
                    End If
                Catch ex2 As Exception
                    ShowError("Unable to recover archived log file. The archived log file might have been lost. " + ex.Message + vbCrLf + vbCrLf + "This will not affect your use of TouchType. A new log file will be created for you.")
                    Exit Sub
                End Try
                ShowError("Error while archiving log file. " + ex.Message + vbCrLf + "The log file was not modified.")
                Exit Sub
            Finally
                If read IsNot Nothing Then read.Close()
                If binRead IsNot Nothing Then binRead.Close()
            End Try

            'Write the bytes into the new log file.
            Dim write As FileStream = Nothing
            Dim binWrite As BinaryWriter = Nothing
            Try
                write = New FileStream(_fileLoc, FileMode.Create, FileAccess.Write)
                binWrite = New BinaryWriter(write)
                binWrite.Seek(0, SeekOrigin.Begin)
                binWrite.Write(bytes)

                'Delete the archive file, since our data is now safe.
                If FileUtil.FileExists(_fileLoc + ".archive") Then File.Delete(_fileLoc + ".archive")
            Catch ex As Exception
                Try
                    If FileUtil.FileExists(_fileLoc + ".archive") And Not FileUtil.FileExists(_fileLoc) Then
                        File.Move(_fileLoc + ".archive", _fileLoc)
                    End If
                Catch ex2 As Exception
                    ShowError("Unable to recover archived log file. The archived log file might have been lost. " + ex.Message + vbCrLf + vbCrLf + "This will not affect your use of TouchType. A new log file will be created for you.")
                    Exit Sub
                End Try
                ShowError("Unable to save the last few entries of the archived log file into the new log file. " + ex.Message + vbCrLf + vbCrLf + "This will not affect your use of TouchType.")
                Exit Sub
            Finally
                If write IsNot Nothing Then write.Close()
                If binWrite IsNot Nothing Then binWrite.Close()
            End Try
        End SyncLock
    End Sub


    Enum LogLevel
        Essential
        Verbose
    End Enum

    Public Property Level As LogFile.LogLevel
        Get
            Return _logLevel
        End Get
        Set(ByVal value As LogFile.LogLevel)
            Select Case value
                Case LogLevel.Essential
                    If _logLevel = LogLevel.Verbose Then
                        ' The notice is logged at Essential before _logLevel changes, so it is
                        ' written in both directions. Setting the level it already has logs
                        ' nothing.
                        logEvent("LOG MODE CHANCED TO ESSENTIAL", LogLevel.Essential)
                    End If
                Case LogLevel.Verbose
                    If _logLevel = LogLevel.Essential Then
                        logEvent("LOG MODE CHANCED TO VERBOSE", LogLevel.Essential)
                    End If
            End Select
            _logLevel = value
        End Set
    End Property

    Public Property MaxSize As Integer
        Get
            ' For an Integer, Nothing compares as 0, so a field that is 0 or under 30 is reloaded
            ' from the Config setting, whose default here is 5000.
            If _maxSize = Nothing Or _maxSize < _minSize / 1000 Then
                _maxSize = Config.getIntegerSetting("LogFile", "MaxSize", 5000)
            End If

            Return _maxSize
        End Get
        Set(ByVal value As Integer)
            _maxSize = value
            ' Also stored through Config, which the getter reads back whenever the field is under
            ' 30.
            Config.SetSetting("LogFile", "MaxSize", value.ToString)
        End Set
    End Property

    Public Property AutoClean As Boolean
        Get
            Return Config.YesNoOptionToBoolean(_autoClean)
        End Get
        Set(ByVal value As Boolean)
            _autoClean = Config.BooleanToYesNoOption(value)
            Config.SetSetting("LogFile", "AutoClean", _autoClean.ToString)
        End Set
    End Property

    Public Property Path As String
        Get
            Return _fileLoc
        End Get
        Set(ByVal value As String)
            _fileLoc = value
        End Set
    End Property

    Public Sub logEvent(ByVal text As String, ByVal requiredLevel As LogLevel)

        Try
            SyncLock _lockObject
                ' Takes the lock and enters it again in the three-argument overload. Any
                ' exception, including one rethrown because throwEx is True, is swallowed, so
                ' callers never see a logging failure.
                logEvent(text, requiredLevel, True)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    Public Sub logEvent(ByVal text As String, ByVal requiredLevel As LogLevel, ByVal throwEx As Boolean)

        Try
            SyncLock _lockObject
                Dim doLog As Boolean = False

                ' Essential entries are always written, and Verbose entries only when this
                ' instance's level is Verbose.
                If requiredLevel = LogLevel.Verbose And _logLevel = LogLevel.Verbose Then
                    doLog = True
                ElseIf requiredLevel = LogLevel.Essential Then
                    doLog = True
                End If

                _ignoreCleanupCounter += 1

                'Check if the Log file needs to be cleaned up and reinitailzied.
                If (_ignoreCleanupCounter > 5) Then
                    If Me.MaxSize > 0 Then
                        ' MaxSize counts thousands of bytes: with the default of 5000, a clean
                        ' starts once the file passes 5,000,000 bytes.
                        If Me.FileSize / 1000 > Me.MaxSize Then
                            Debug.WriteLine("AUTOMATICALLY CLEANING LOG FILE")
                            ' The half-second pause happens while the lock is held, so log calls
                            ' from other threads wait through it.
                            Thread.Sleep(500)
                            Me.Clean()
                            _ignoreCleanupCounter = 0
                        End If
                    End If
                End If

                If doLog Then
                    Dim myThreadName As String = Thread.CurrentThread.Name
                    ' Thread.Name is Nothing for unnamed threads, and VB's = treats Nothing as
                    ' equal to "", so those threads are also tagged NoName.
                    If myThreadName = "" Then myThreadName = "NoName"
                    Try
                        _writer = File.AppendText(_fileLoc)
                        ' Argument 0 is formatted twice: the date right-aligned in 10 columns,
                        ' then the 12-hour time with AM/PM in 12 columns, followed by " [thread] -
                        ' text".
                        _writer.WriteLine("{0,10:MM/dd/yyyy}{0,12:hh:mm:ss tt}{1,1}", _
                        Now, " [" & myThreadName & "] - " & text)
                    Catch ex As Exception
                        If throwEx Then
                            ' This rethrow is caught by the outer Try, so it goes no further. With
                            ' throwEx False, a message box is shown instead.
                            Throw ex
                        Else
                            ShowError("Unable to add entry to log file. " + ex.ToString)
                        End If
                    Finally
                        ' Close the writer and underlying file.
                        If Not _writer Is Nothing Then
                            ' The file is opened and closed for each entry, so no handle stays
                            ' open between calls and Clean can move the file.
                            _writer.Close()

                            Debug.WriteLine( _
                            Now.ToLongTimeString & " [" & myThreadName & "] - " & text)
                        End If
                    End Try
                End If
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

End Class
