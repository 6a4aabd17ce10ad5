' Shared string helpers: a spaces-only test, CR+LF stripping, HTML comment and tag removal,
' fitting text to a Label with a trailing "...", and Nothing-to-blank. RemoveAllHTML chains CR+LF
' removal, comment removal and a tag regex, then strips line breaks once more. DateToStringUS and
' StringToDate are a pair: text written as month/day/year plus a time of day reads back to the
' same date. Fractional seconds are the exception, since StringToDate drops them.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms


Public Class TextUtil

    ''' <summary>
    ''' Only the space character counts as blank, so a tab or a line break makes the text non-blank.
    ''' "" is blank, and Nothing throws when Length is read.
    ''' </summary>
    Public Shared Function IsBlank(ByVal text As String) As Boolean
        Dim i As Integer

        For i = 0 To text.Length - 1
            If text.Chars(i) <> " "c Then
                Return False
            End If
        Next i

        Return True
    End Function

    Public Shared Function RemoveCartridgeReturns(ByVal text As String) As String
        ' Only CR+LF pairs are removed; a lone CR or LF stays in the text.
        Return text.Replace(vbCrLf, "")
    End Function

    Public Shared Function RemoveHTMLComments(ByVal htmlText As String) As String
        Dim start As Integer
        Dim eend As Integer
        Dim lastText As String = ""

        ' The loop ends when no "<!--" remains, or at the first one without a closing "-->".
        While htmlText.IndexOf("<!--") <> -1

            start = htmlText.IndexOf("<!--")
            eend = htmlText.IndexOf("-->", start)
            ' An unterminated comment is left in the text.
            If eend = -1 Then Exit While

            ' Each pass cuts from the first "<!--" to the "-->" after it, e.g. "a<!--x-->b" becomes
            ' "ab"; Replace drops every copy of that comment at once.
            htmlText = htmlText.Replace(htmlText.Substring(start, eend - start + 3), "")

        End While

        Return htmlText
    End Function

    Public Shared Function RemoveAllHTML(ByVal htmlText As String) As String
        Dim rgx As Regex
        Dim result As String

        Try

            ' Line breaks are removed first, so the quoted-value branch of the regex can match
            ' across what were line breaks; its "." does not match a newline.
            htmlText = RemoveCartridgeReturns(htmlText)
            htmlText = RemoveHTMLComments(htmlText)
            ' regex
            rgx = New Regex("<(?:[^>'""]*|(['""]).*?\1)*>")

            ' A tag is "<", then runs of characters other than ">" and quotes, or quoted strings
            ' closed by the same quote, then ">". A ">" inside quotes therefore does not end the
            ' tag: <a title="x>y">b</a> becomes "b".
            result = rgx.Replace(htmlText, "")
            rgx = Nothing

            ' remove cartridge returns again AFTER html tags are removed.
            Return RemoveCartridgeReturns(result)

        Catch ex As Exception
            ' Any failure is rethrown with the original exception kept as the inner exception.
            Throw New Exception("HTML text is not valid. " + _
                ex.Message, ex)
        End Try


    End Function

    ''' <summary>
    ''' Measures with the label's own font on a Graphics created from the label, and disposes that
    ''' Graphics after the one measurement.
    ''' </summary>
    Public Shared Function GetTextSize(ByVal text As String, _
        ByRef theLabel As Label) As Drawing.SizeF

        Dim labelGraphics As Drawing.Graphics
        Dim sizef As Drawing.SizeF

        labelGraphics = theLabel.CreateGraphics()
        sizef = labelGraphics.MeasureString(text, theLabel.Font)
        labelGraphics.Dispose()
        Return sizef

    End Function

    ''' <summary>
    ''' The room is the label width minus offset minus the width of "...". For example, a 100-wide
    ''' label with "..." measuring 12 leaves 88. Characters are cut from the end, one at a time,
    ''' until the text fits or is empty, and then "..." is added. Text that already fits is returned
    ''' unchanged, without dots.
    ''' </summary>
    Public Shared Function FitTextToLabel(ByVal text As String, _
            ByRef theLabel As Label, _
            Optional ByVal offset As Integer = 0) As String

        Dim threePeriodsSize As Int32 = CType(GetTextSize("...", theLabel).Width, Int32)
        Dim sizef As Drawing.SizeF
        sizef = GetTextSize(text, theLabel)

        If sizef.Width > (theLabel.Width - offset - threePeriodsSize) Then
            While text <> "" And sizef.Width > (theLabel.Width - offset - threePeriodsSize)
                text = text.Remove(text.Length - 1, 1)
                sizef = GetTextSize(text, theLabel)
            End While

            text += "..."
        End If

        Return text

    End Function

    ''' <summary>
    ''' Month and day are not zero-padded, while TimeOfDay prints as a TimeSpan. For example, 7
    ''' March 2026 14:05:09 gives "3/7/2026 14:05:09", and half a second more gives
    ''' "14:05:09.5000000".
    ''' </summary>
    Public Shared Function DateToStringUS(ByVal theDate As Date) As String
        Dim dateString As String = ""
        dateString = theDate.Month.ToString _
                     + "/" + theDate.Day.ToString _
                     + "/" + theDate.Year.ToString
        dateString += " "
        dateString += theDate.TimeOfDay.ToString

        Return dateString
    End Function

    ''' <summary>
    ''' Expects a month/day/year part, optionally followed by one whitespace-separated
    ''' hour:minute:second part. The time fields start at Date.MinValue's 0 so that a date alone, or
    ''' a short time such as "14:05", fills the rest with zeros.
    ''' </summary>
    Public Shared Function StringToDate(ByVal USDateString As String) As Date
        Dim month As String = ""
        Dim day As String = ""
        Dim year As String = ""
        Dim hour As String = Date.MinValue.Hour
        Dim minute As String = Date.MinValue.Minute
        Dim second As String = Date.MinValue.Second
        Dim datePart As String = ""
        Dim timePart As String = ""
        Dim dateDelimiters() As Char = {"/"c}
        Dim timeDelimiters() As Char = {":"c}

        Try
            Console.WriteLine(USDateString)

            ' get time and date parts
            Dim datetimeParts() As String = USDateString.Split()

            ' Input with more than two parts leaves datePart empty, so the split below has one
            ' element and indexing it throws into the Catch.
            Select Case datetimeParts.Length
                Case 0
                    Return Nothing
                Case 1 ' date only
                    datePart = datetimeParts(0)
                Case 2 ' date and time
                    datePart = datetimeParts(0)
                    timePart = datetimeParts(1)
            End Select


            Dim splitDateParts() As String = datePart.Split(dateDelimiters)
            month = splitDateParts(0)
            day = splitDateParts(1)
            year = splitDateParts(2)

            ' sometimes, no time
            If timePart <> "" Then
                Dim splitTimeParts() As String = timePart.Split(timeDelimiters)

                If splitTimeParts.Length > 0 Then
                    hour = splitTimeParts(0)
                End If
                If splitTimeParts.Length > 1 Then
                    minute = splitTimeParts(1)
                End If
                If splitTimeParts.Length > 2 Then
                    ' Fractional seconds are dropped, so 59.5 stays second 59.
                    second = splitTimeParts(2).Split("."c)(0)
                End If

            End If

            ' Each text field is converted to Integer here. Non-numbers, or out-of-range values
            ' such as month 13, throw and are caught below.
            Return New DateTime(CType(year, Integer), _
                                CType(month, Integer), _
                                CType(day, Integer), _
                                CType(hour, Integer), _
                                CType(minute, Integer), _
                                CType(second, Integer))
        Catch ex As Exception
            ' After logging, the function ends without a Return, so the result is Nothing, which
            ' for a Date is Date.MinValue.
            Console.WriteLine("USDateString: " + USDateString + " -- " + _
            month + "/" + day + "/" + year + " " + _
            hour + ":" + minute + ":" + second + " ::: " + _
            ex.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Only one character is removed even when lastChar is longer; "abc" with lastChar "bc" becomes
    ''' "ab".
    ''' </summary>
    Public Shared Function RemoveLastChar(ByVal originalText As String, ByVal lastChar As String) As String
        If originalText Is Nothing Then
            Return ""
        End If

        If originalText.EndsWith(lastChar) Then
            originalText = originalText.Substring(0, originalText.Length - 1)
        End If
        Return originalText
    End Function

    ''' <summary>
    ''' Short alias for NothingToBlank.
    ''' </summary>
    Public Shared Function N2B(ByVal myString As String) As String
        Return NothingToBlank(myString)
    End Function

    Public Shared Function NothingToBlank(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Return value
    End Function

End Class
