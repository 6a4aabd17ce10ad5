' NUnit fixture, inheriting TestDataDirectory from IxneLiaTest, that checks WordUtil's file format
' test on three sample files and its Word process counting. SetUp and TearDown kill every WINWORD
' process, so testGetWordsRunningAndNumber can expect counts of 0, 1 and 2 as it starts Word
' instances through COM.
Imports NUnit.Framework

<TestFixture()> _
Public Class WordUtilTest
    Inherits IxneLiaTest

    Dim _wordApplication As Object
    Dim wordVersion As Short = 11

    <Test()> _
    Public Sub IsWord2007()
        ' Only the .doc sample fails; both .docx samples pass, compatibility mode included,
        ' because only the first four bytes of each file are compared.
        Assert.IsFalse(WordUtil.IsWord2007(IO.Path.Combine(TestDataDirectory, "SharedCode2/isWord2007/Word 97-2003.doc")))
        Assert.IsTrue(WordUtil.IsWord2007(IO.Path.Combine(TestDataDirectory, "SharedCode2/isWord2007/Word 2007.docx")))
        Assert.IsTrue(WordUtil.IsWord2007(IO.Path.Combine(TestDataDirectory, "SharedCode2/isWord2007/Word 2007 Compatibility Mode.docx")))
    End Sub



    <Test()> _
    Public Sub testGetWordsRunningAndNumber()

        Assert.AreEqual(0, WordUtil.getNumberOfWordsRunning())
        Assert.IsFalse(WordUtil.AreAnyWordsRunning())

        _wordApplication = CreateObject("Word.Application." & wordVersion)

        Assert.AreEqual(1, WordUtil.getNumberOfWordsRunning())
        Assert.IsTrue(WordUtil.AreAnyWordsRunning())

        _wordApplication = CreateObject("Word.Application." & wordVersion)

        Assert.AreEqual(2, WordUtil.getNumberOfWordsRunning())
        Assert.IsTrue(WordUtil.AreAnyWordsRunning())

        WordUtil.KillWordApplications()
        Assert.AreEqual(0, WordUtil.getNumberOfWordsRunning())
        Assert.IsFalse(WordUtil.AreAnyWordsRunning())
    End Sub


    <SetUp()> _
    Public Sub setUp()
        WordUtil.KillWordApplications()
    End Sub

    <TearDown()> _
    Public Sub teardown()
        WordUtil.KillWordApplications()
    End Sub


End Class
