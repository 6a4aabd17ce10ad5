' NUnit checks for TextUtil, covering blank detection, CR+LF removal, HTML stripping, N2B, label
' fitting measured against real text widths, the date write and read-back pair, and
' RemoveLastChar.
Imports NUnit.Framework


<TestFixture()> Public Class TextUtilTest

    <Test()> Public Sub IsBlank()
        Assert.IsTrue(TextUtil.IsBlank(""))
        Assert.IsTrue(TextUtil.IsBlank(" "))
        Assert.IsTrue(TextUtil.IsBlank("  "))
        Assert.IsFalse(TextUtil.IsBlank("a"))
        Assert.IsFalse(TextUtil.IsBlank(" a"))
        Assert.IsFalse(TextUtil.IsBlank("a "))
        Assert.IsFalse(TextUtil.IsBlank(" a "))
    End Sub

    <Test()> Public Sub RemoveCarriageReturns()
        Assert.AreEqual(TextUtil.RemoveCartridgeReturns(vbCrLf), "")
        Assert.AreEqual(TextUtil.RemoveCartridgeReturns(vbCrLf + "A"), "A")
        Assert.AreEqual(TextUtil.RemoveCartridgeReturns("A" + vbCrLf), "A")
        Assert.AreEqual(TextUtil.RemoveCartridgeReturns(vbCrLf + "A" + vbCrLf), "A")
    End Sub

    <Test()> Public Sub RemoveAllHTML()
        ' The CR+LF pairs are removed, then "<!--comments-->" is cut, and then the html tags are
        ' stripped, leaving "asdf".
        Assert.AreEqual(TextUtil.RemoveAllHTML(vbCrLf + "<html>asdf</html>" + vbCrLf + "<!--comments-->"), "asdf")
    End Sub

    <Test()> Public Sub N2B()
        Assert.AreEqual(TextUtil.N2B(Nothing), "")
        Assert.AreEqual(TextUtil.N2B(""), "")
        Assert.AreEqual(TextUtil.N2B("asdf"), "asdf")
    End Sub

    <Test()> Public Sub FitTextToLabel()
        Dim label As New Windows.Forms.Label
        label.Width = 100
        ' This mirrors FitTextToLabel's own limit with offset 0, so the bounds below compare
        ' against the same width the method uses.
        Dim room As Integer = label.Width - CInt(TextUtil.GetTextSize("...", label).Width)
        Dim text As String = New String("W"c, 50)
        ' The EndsWith check holds only while 50 W's measure wider than the room.
        Dim fitted As String = TextUtil.FitTextToLabel(text, label)
        StringAssert.EndsWith("...", fitted)
        ' Cut one character at a time until it fits, and no further.
        Dim kept As Integer = fitted.Length - 3
        Assert.LessOrEqual(TextUtil.GetTextSize(text.Substring(0, kept), label).Width, room)
        Assert.Greater(TextUtil.GetTextSize(text.Substring(0, kept + 1), label).Width, room)
        ' A single W fits, so it comes back unchanged without dots.
        Assert.AreEqual("W", TextUtil.FitTextToLabel("W", label))
    End Sub

    <Test()> Public Sub DateToStringUSReadBackByStringToDate()
        Dim theDate As New Date(2026, 3, 7, 14, 5, 9)
        ' The month and day come out unpadded, while the time keeps its two-digit fields from the
        ' TimeSpan format.
        Assert.AreEqual("3/7/2026 14:05:09", TextUtil.DateToStringUS(theDate))
        Assert.AreEqual(theDate, TextUtil.StringToDate(TextUtil.DateToStringUS(theDate)))
        Assert.AreEqual(New Date(2026, 3, 7), TextUtil.StringToDate("3/7/2026"))
        ' "no date" splits into "no" and "date". "no" has no "/" to split on, so reading the day
        ' throws, and the caught failure yields Date.MinValue.
        Assert.AreEqual(Date.MinValue, TextUtil.StringToDate("no date"))
        ' Fractional seconds are dropped: 59.5 is read back as second 59.
        Assert.AreEqual(New Date(2026, 3, 7, 14, 5, 59), TextUtil.StringToDate(TextUtil.DateToStringUS(New Date(2026, 3, 7, 14, 5, 59, 500))))
    End Sub

    <Test()> Public Sub testRemoveLastChar()
        ' "" does not end with "\", so it comes back unchanged, and Nothing becomes "" before any
        ' check.
        Assert.AreEqual(TextUtil.RemoveLastChar("", "\"), "")
        Assert.AreEqual(TextUtil.RemoveLastChar("\", "\"), "")
        Assert.AreEqual(TextUtil.RemoveLastChar("d:\", "\"), "d:")
        Assert.AreEqual(TextUtil.RemoveLastChar("d:\program files\", "\"), "d:\program files")
        Assert.AreEqual(TextUtil.RemoveLastChar(Nothing, "\"), "")
    End Sub
End Class
