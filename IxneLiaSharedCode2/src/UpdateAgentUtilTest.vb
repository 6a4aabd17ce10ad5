Imports NUnit.Framework

<TestFixture()> _
Public Class UpdateAgentUtilTest
    Inherits IxneLiaTest

    ''' <summary>
    ''' setUp rebuilds these UTF-16 byte arrays before every test, each holding two lines with a
    ''' trailing newline.
    ''' </summary>
    Private applicationListFile As Byte()
    Private touchTypeVersionFile As Byte()
    Private slingShotVersionFile As Byte()


    <Test()> _
    Public Sub UpdateUpdateAgentFromApp()
        ' updateUpdateAgentFromApp always returns False, so this only checks that the call does
        ' not throw.
        UpdateAgentUtil.updateUpdateAgentFromApp()
    End Sub

    <Test()> _
    Public Sub testIsPatchNeeded()
        Dim installedVersion As String = "0.0.0"
        Dim patchversion As String = "0.0.1"
        ' Both majors are "0", so the result rests on calculateLong: 0 against 1 gives True.
        Assert.IsTrue(UpdateAgentUtil.isPatchNeeded(installedVersion, patchversion))
        patchversion = "0.0.0"
        installedVersion = "0.1.0"
        ' From here the arguments are swapped: the first argument, held in patchversion, is the
        ' installed version and the second the newer one.
        Assert.IsTrue(UpdateAgentUtil.isPatchNeeded(patchversion, installedVersion))
        patchversion = "0.0.0"
        installedVersion = "0.1.1"
        ' 0.1.1 gives 1,000,000 + 1 = 1,000,001, above 0.
        Assert.IsTrue(UpdateAgentUtil.isPatchNeeded(patchversion, installedVersion))
        patchversion = "0.0.0"
        installedVersion = "1.0.0"
        ' Majors 0 and 1 differ, so no patch is needed even though 1.0.0 is higher.
        Assert.IsFalse(UpdateAgentUtil.isPatchNeeded(patchversion, installedVersion))
    End Sub

    <Test()> _
    Public Sub testCalculateLong()
        ' Object matches the type of calculateLong's ByRef parameter.
        Dim version1, version2 As Object
        version2 = "0.0.0"
        version1 = "0.0.1"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version2) < UpdateAgentUtil.calculateLong(version1))
        version1 = "1.0.0"
        version2 = "1.0.1"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version1) < UpdateAgentUtil.calculateLong(version2))
        version1 = "1.0.0"
        version2 = "1.1.0"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version1) < UpdateAgentUtil.calculateLong(version2))
        version1 = "1.0.0"
        version2 = "1.1.1"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version1) < UpdateAgentUtil.calculateLong(version2))
        version1 = "1.0.0"
        version2 = "2.0.0"
        ' Unlike isPatchNeeded, calculateLong ranks across majors: 1,000,000,000 against
        ' 2,000,000,000.
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version1) < UpdateAgentUtil.calculateLong(version2))
        version1 = "1.1.1"
        version2 = "2.2.2"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version1) < UpdateAgentUtil.calculateLong(version2))
        version1 = "1.0.101"
        version2 = "1.0.102"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version1) < UpdateAgentUtil.calculateLong(version2))
        version1 = "1.0.501"
        version2 = "1.0.502"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version1) < UpdateAgentUtil.calculateLong(version2))
        version1 = "1.0.1000"
        ' The third part is not scaled, so 1.0.1000 gives 1,000,001,000 and 1.0.1001 one more.
        version2 = "1.0.1001"
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version1) < UpdateAgentUtil.calculateLong(version2))
        version1 = "1.1.1000"
        version2 = "1.1.1001"
        ' 1.1.1000 gives 1,001,001,000 and 1.1.1001 gives 1,001,001,001.
        Assert.IsTrue(UpdateAgentUtil.calculateLong(version1) < UpdateAgentUtil.calculateLong(version2))
        ' 9,000,000,000 is the value of 9.0.0 at a billion per major unit.
        Dim checkLong As Decimal = 9000000000D
        version1 = "9.0.0"
        ' 9 times 1,000,000,000 is built as a Double, which holds it exactly, and it needs the
        ' Long result because it passes the Integer range.
        Assert.AreEqual(checkLong, UpdateAgentUtil.calculateLong(version1))

    End Sub


    <Test()> _
    Public Sub registerApplication_WritesVersionInfo()
        ' VersionInfoPath is Shared, so it stays pointed at the temporary folder for later tests
        ' in the same run.
        UpdateAgentUtil.VersionInfoPath = IO.Path.Combine(TemporaryDirectory, "UpdateAgentUtil")
        Dim copy As New UpdateAgentUtil.PostAction
        copy.FromDir = "from"
        copy.ToDir = "to"
        Dim copyList As New List(Of UpdateAgentUtil.PostAction)
        copyList.Add(copy)
        ' This five-argument overload writes RegisterTest.xml; CreateNewVersionInfoFile creates
        ' the folder if it is missing.
        UpdateAgentUtil.registerApplication("RegisterTest", "1.2.3", "/opt/RegisterTest", "RegisterService", copyList)

        ' The values come back from the Name, Path and Version attributes of the Package node.
        Dim installed As UpdateAgentUtil.Package = UpdateAgentUtil.getInstalledPackage("RegisterTest")
        Assert.AreEqual("RegisterTest", installed.Name)
        Assert.AreEqual("1.2.3", installed.Vesion)
        Assert.AreEqual("/opt/RegisterTest", installed.Path)
        Dim xml As New Xml.XmlDocument
        xml.Load(IO.Path.Combine(UpdateAgentUtil.VersionInfoPath, "RegisterTest.xml"))
        ' The single copy item is written as Item1 under CopyList.
        Assert.AreEqual("to", xml.SelectSingleNode("//CopyList/Item1/@ToDir").Value)

        ' UpdateVersion changes the Version attribute in the same file, which getInstalledPackage
        ' then reads.
        UpdateAgentUtil.UpdateVersion("RegisterTest", "1.2.4")
        Assert.AreEqual("1.2.4", UpdateAgentUtil.getInstalledPackage("RegisterTest").Vesion)

        ' Without a path nothing is written, and the package read back has no Name.
        UpdateAgentUtil.registerApplication("NoPath", "1.0.0", "", "", copyList)
        ' The file is missing, so Load throws inside getInstalledPackage, the error is logged, and
        ' the returned Package keeps its fields at Nothing.
        Assert.IsNull(UpdateAgentUtil.getInstalledPackage("NoPath").Name)
    End Sub

    <Test()> _
    Public Sub registerApplication_RecordsVersionAndDirectory()
        ' The two-argument overload writes Version and Directory under
        ' SOFTWARE\IxneLia\RegistryTest\Installation.
        UpdateAgentUtil.registerApplication("RegistryTest", "2.0.1")
        Assert.AreEqual("2.0.1", UpdateAgentUtil.getInstallationVersion("RegistryTest"))
        ' The expected value is built the same way registerApplication builds it, from the folder
        ' of the assembly holding UpdateAgentUtil.
        Assert.AreEqual(FileUtil.GetFilePath(GetType(UpdateAgentUtil).Assembly.Location), UpdateAgentUtil.getInstallationDirectory("RegistryTest"))
    End Sub

    ''' <summary>
    ''' The stand-in distribution server on localhost serves TestApp.txt, listing 1.0.0 and 1.0.2.
    ''' </summary>
    <Test()> _
    Public Sub isPatchAvailable()
        ' The list gives 1,000,000,000 and 1,000,000,002; 1.0.1 gives 1,000,000,001, which is
        ' lower than the second.
        Assert.IsTrue(UpdateAgentUtil.isPatchAvailable("TestApp", "1.0.1", "http://localhost/"))
        ' 1.0.2 equals the highest entry, and equal is not lower, so the result is False.
        Assert.IsFalse(UpdateAgentUtil.isPatchAvailable("TestApp", "1.0.2", "http://localhost/"))
    End Sub

    <Test()> _
    Public Sub getFile()
        ' getFile asks cluster.jsp for this file name, and the bytes returned must match the copy
        ' under TestDataDirectory.
        Dim served As String = IO.Path.Combine(TestDataDirectory, "DistributionServer/TestApp-1.0.2.zip")
        Assert.AreEqual(IO.File.ReadAllBytes(served), UpdateAgentUtil.getFile("TestApp-1.0.2.zip", "http://localhost/"))
    End Sub

    <Test()> _
    Public Sub getFile_Refused()
        ' getFile does not catch the failed request for a file the server lacks, so the
        ' WebException reaches the test.
        Assert.Throws(Of Net.WebException)(Sub() UpdateAgentUtil.getFile("Missing.zip", "http://localhost/"))
        ' A response without the "valid" header is refused.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() FileUtil.GetFileFromWeb("http://localhost/TestApp.txt"))
        StringAssert.StartsWith("Unable to retrieve file", ex.Message)
    End Sub

    <SetUp()> _
    Public Sub setUp()
        ' UnicodeEncoding writes UTF-16 little endian, and GetBytes adds no byte-order mark.
        Dim ue As New System.Text.UnicodeEncoding
        applicationListFile = ue.GetBytes("TouchType" & vbNewLine & "SlingShot" & vbNewLine)
        touchTypeVersionFile = ue.GetBytes("1.2.0" & vbNewLine & "1.2.20" & vbNewLine)
        slingShotVersionFile = ue.GetBytes("1.2.0" & vbNewLine & "1.2.1" & vbNewLine)
    End Sub


End Class
