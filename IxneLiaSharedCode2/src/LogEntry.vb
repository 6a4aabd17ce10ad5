' Collects a message and times an operation. The constructor records the start time and Append
' extends the text. Flush then writes the text, with the elapsed time in brackets, through the
' two-argument LogFile.logEvent at the entry's level, which is Verbose unless changed.
Imports System.Math
Public Class LogEntry
    Private _text As String
    Private _startTime As Date
    Private _endTime As Date
    Private _timeSpan As TimeSpan
    Private _logLevel As LogFile.LogLevel = LogFile.LogLevel.Verbose
    Private _logObject As LogFile

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    Public Property LogLevel() As LogFile.LogLevel
        Get
            Return _logLevel
        End Get
        Set(ByVal value As LogFile.LogLevel)
            _logLevel = value
        End Set
    End Property

    Public Sub New(ByRef logObject As LogFile, Optional ByVal text As String = "")
        _logObject = logObject
        _text = text
        _startTime = Now
    End Sub

    Public Sub Append(ByVal text As String)
        _text &= text
    End Sub

    Public Sub Flush(Optional ByVal text As String = "")
        _endTime = Now
        ' Each Flush measures from construction, not from an earlier Flush, and Duration gives the
        ' absolute span, printed like "00:00:01.2500000".
        _timeSpan = _endTime.Subtract(_startTime)
        _text &= text
        _logObject.logEvent(_text & " [" & _timeSpan.Duration.ToString & "]", _logLevel)
    End Sub
End Class
