Imports NUnit.Framework
<TestFixture()> Public Class RegistryUtilTest
    ''' <summary>
    ''' Every call passes CurrentUser, so the test writes under HKCU and avoids the LocalMachine
    ''' default of SetValue.
    ''' </summary>
    Const key As String = "SOFTWARE\IxneLia\RegistryUtilTest"

    <Test()> Public Sub SetGetAndDeleteValues()
        RegistryUtil.SetValue(key, "Text", "value", RegistryUtil.AccessType.CurrentUser)
        RegistryUtil.SetValue(key, "Number", 42, RegistryUtil.AccessType.CurrentUser)
        Assert.AreEqual("value", RegistryUtil.GetValue(key, "Text", "default", RegistryUtil.AccessType.CurrentUser))
        ' The number 42 was stored as a DWORD, and GetValue returns it as the decimal text "42".
        Assert.AreEqual("42", RegistryUtil.GetValue(key, "Number", "default", RegistryUtil.AccessType.CurrentUser))
        Assert.AreEqual(Microsoft.Win32.RegistryValueKind.DWord, Microsoft.Win32.Registry.CurrentUser.OpenSubKey(key).GetValueKind("Number"))
        ' A missing subkey gives the default value.
        Assert.AreEqual("default", RegistryUtil.GetValue(key & "\Missing", "Text", "default", RegistryUtil.AccessType.CurrentUser))

        Assert.IsTrue(RegistryUtil.DeleteValue(key, "Text", RegistryUtil.AccessType.CurrentUser))
        Assert.AreEqual("default", RegistryUtil.GetValue(key, "Text", "default", RegistryUtil.AccessType.CurrentUser))
        ' A missing key makes DeleteValue return False rather than throw.
        Assert.IsFalse(RegistryUtil.DeleteValue(key & "\Missing", "Text", RegistryUtil.AccessType.CurrentUser))
    End Sub

End Class
