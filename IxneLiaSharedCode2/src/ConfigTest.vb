Imports NUnit.Framework

<TestFixture()> _
Public Class ConfigTest
    Inherits IxneLiaTest

    <Test()> _
    Public Sub SettingsReadBackByType()
        Dim filename As String = IO.Path.Combine(TemporaryDirectory, "ConfigTest.ini")
        ' Deleting the file first means values from an earlier run cannot satisfy the assertions.
        IO.File.Delete(filename)
        ' The filename must be set before SetSetting, so that the writes and the reads below use
        ' this file.
        Config.setFilename(filename)
        Config.SetSetting("Test", "Text", "value")
        Config.SetSetting("Test", "Number", "42")
        Config.SetSetting("Test", "Flag", "True")
        Config.SetSetting("Test", "Answer", "yes")

        Assert.AreEqual("value", Config.getSetting("Test", "Text"))
        Assert.AreEqual("default", Config.getSetting("Test", "Missing", "default"))
        ' "42" is stored as text and parsed back to 42, so the default of 7 is not used.
        Assert.AreEqual(42, Config.getIntegerSetting("Test", "Number", 7))
        ' Text that is not a number gives the default.
        Assert.AreEqual(7, Config.getIntegerSetting("Test", "Text", 7))
        Assert.IsTrue(Config.getBooleanSetting("Test", "Flag", False))
        ' "value" is not a Boolean, so the default False comes back.
        Assert.IsFalse(Config.getBooleanSetting("Test", "Text", False))
        ' Enum names match without regard to case; text naming no member gives the default.
        Assert.AreEqual(Config.YesNoOption.Yes, Config.getYesNoSetting("Test", "Answer", Config.YesNoOption.No))
        Assert.AreEqual(Config.YesNoOption.No, Config.getYesNoSetting("Test", "Text", Config.YesNoOption.No))
        ' A key that was never written yields the default that was passed in.
        Assert.AreEqual(LogFile.LogLevel.Essential, Config.getEnumSetting("Test", "Missing", GetType(LogFile.LogLevel), LogFile.LogLevel.Essential))
    End Sub
End Class
