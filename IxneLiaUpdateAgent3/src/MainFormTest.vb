Imports System.IO
Imports NUnit.Framework

''' <summary>
''' Drives MainForm as the program does, with one application registered under a temporary
''' VersionInfoPath, against the stand-in distribution server on localhost, which serves
''' TestApp.txt (1.0.0 and 1.0.2) and TestApp-1.0.2.zip.
''' </summary>
<TestFixture()> _
Public Class MainFormTest
    Inherits IxneLiaTest

    ''' <summary>
    ''' This is the folder registered as TestApp's install path and the target of extraction.
    ''' </summary>
    Dim installDirectory As String
    Dim form As MainForm

    <Test()> _
    Public Sub LoadListsApplicationsWithPatchStatus()
        ' Show raises Load, which fills AppList from the registered applications.
        form.Show()
        Assert.AreEqual(1, form.AppList.Items.Count)
        Dim app As App = form.AppList.Items(0)
        Assert.AreEqual("TestApp", app.ToString)
        Assert.AreEqual("1.0.0", app.AppVersion)
        ' The server lists 1.0.2, which is higher than the installed 1.0.0.
        Assert.IsTrue(app.PatchAvailable)
    End Sub

    <Test()> _
    Public Sub UpdateInstallsNewestPatch()
        form.Show()
        ' Selecting the item gives ShowStatus something to report after the update.
        form.AppList.SelectedIndex = 0
        form.UpdateButton.PerformClick()
        Dim app As App = form.AppList.Items(0)
        Assert.IsTrue(app.UpdateSuccesful)
        Assert.IsFalse(app.PatchAvailable)
        ' readme.txt can only come from the extracted zip.
        Assert.IsTrue(File.Exists(Path.Combine(installDirectory, "readme.txt")))
        ' The newly recorded version is read back from the version info.
        Assert.AreEqual("1.0.2", UpdateAgentUtil.getInstalledPackage("TestApp").Vesion)
        StringAssert.StartsWith("Version 1.0.2", form.StatusLabel.Text)
    End Sub

    <Test()> _
    Public Sub UnreachableServerIsLogged()
        Dim logFile As String = Path.Combine(TemporaryDirectory, "MainFormTest.log")
        File.Delete(logFile)
        ' Log output is sent to a file this test can read.
        Log.setFilename(logFile)
        ' The check against this port throws, so the application is listed with PatchAvailable
        ' left False.
        Config.SetSetting("UpdateAgent", "ServerURI", "http://localhost:1/")
        form.Show()
        Assert.IsFalse(CType(form.AppList.Items(0), App).PatchAvailable)
        StringAssert.Contains("Unable to check for a patch of TestApp", File.ReadAllText(logFile))
    End Sub

    <SetUp()> _
    Public Sub SetUp()
        Dim root As String = Path.Combine(TemporaryDirectory, "UpdateAgent3")
        ' Removing the whole tree clears the registrations and installs left by earlier tests.
        If Directory.Exists(root) Then Directory.Delete(root, True)
        UpdateAgentUtil.VersionInfoPath = Path.Combine(root, "ApplicationVersion")
        installDirectory = Path.Combine(root, "TestApp")
        Directory.CreateDirectory(installDirectory)
        ' The application is registered with an empty string and an empty list of post-actions.
        UpdateAgentUtil.registerApplication("TestApp", "1.0.0", installDirectory, "", New List(Of UpdateAgentUtil.PostAction))
        ' The address is reset for each test because UnreachableServerIsLogged changes it.
        Config.SetSetting("UpdateAgent", "ServerURI", "http://localhost/")
        ' The form is built after registration and configuration, so that its Load sees them.
        form = New MainForm
    End Sub

    <TearDown()> _
    Public Sub TearDown()
        ' Each test gets a new form, so the previous one is disposed.
        form.Dispose()
    End Sub
End Class
