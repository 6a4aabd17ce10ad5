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
        Assert.AreEqual(TextUtil.RemoveCartridgeReturns(ChrW(13) + ChrW(10)), "")
        Assert.AreEqual(TextUtil.RemoveCartridgeReturns(ChrW(13) + ChrW(10) + "A"), "A")
        Assert.AreEqual(TextUtil.RemoveCartridgeReturns("A" + ChrW(13) + ChrW(10)), "A")
        Assert.AreEqual(TextUtil.RemoveCartridgeReturns(ChrW(13) + ChrW(10) + "A" + ChrW(13) + ChrW(10)), "A")
    End Sub

    <Test()> Public Sub RemoveAllHTML()
        ' CR LF around the tags and a trailing comment are all stripped, leaving only the inner
        ' text.
        Assert.AreEqual(TextUtil.RemoveAllHTML(ChrW(13) + ChrW(10) + "<html>asdf</html>" + ChrW(13) + ChrW(10) + "<!--comments-->"), "asdf")
    End Sub

    <Test()> Public Sub N2B()
        Assert.AreEqual(TextUtil.N2B(Nothing), "")
        Assert.AreEqual(TextUtil.N2B(""), "")
        Assert.AreEqual(TextUtil.N2B("asdf"), "asdf")
    End Sub

    <Test()> Public Sub testRemoveLastChar()
        ' An empty string does not end with the backslash, so it is returned unchanged.
        Assert.AreEqual(TextUtil.RemoveLastChar("", "\"), "")
        Assert.AreEqual(TextUtil.RemoveLastChar("\", "\"), "")
        ' Only the single trailing backslash goes, as when trimming a path.
        Assert.AreEqual(TextUtil.RemoveLastChar("d:\", "\"), "d:")
        Assert.AreEqual(TextUtil.RemoveLastChar("d:\program files\", "\"), "d:\program files")
        ' Nothing becomes an empty string rather than raising an exception.
        Assert.AreEqual(TextUtil.RemoveLastChar(Nothing, "\"), "")
    End Sub
End Class
