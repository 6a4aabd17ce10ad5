Imports NUnit.Framework
Imports System.IO

''' <summary>
''' Tests ZipUtil's ZIP extraction, entry replacement, entry reading and GZip compression against
''' real files. Before every test, SetUp builds two folders from the inherited TestDataDirectory and
''' TemporaryDirectory. The data folder holds the input archive zipTest.zip, which tests only read
''' or copy. The temp folder, emptied each time, receives all output. One test builds its own
''' archive with SharpZipLib instead.
''' </summary>
<TestFixture()> _
Public Class ZipUtilTest
    Inherits IxneLiaTest

    Dim myTestDirectory As String = Nothing
    Dim myTempDirectory As String = Nothing

    <Test()> _
    Public Sub ExtractZipFile()
        Dim zipFilename As String = Path.Combine(myTestDirectory, "zipTest.zip")
        ZipUtil.extractZipFile(zipFilename, myTempDirectory)
        ' The test archive holds three top-level entries, and SetUp empties the folder so only
        ' extracted files count.
        Assert.AreEqual(3, Directory.GetFiles(myTempDirectory).Length)
    End Sub

    ''' <summary>
    ''' Checks that a directory entry produces a folder and that a nested entry gets its parent
    ''' folder created.
    ''' </summary>
    <Test()> _
    Public Sub ExtractZipFile_WithFolders()
        ' An archive with a folder entry and a file inside a subfolder.
        Dim zipFilename As String = Path.Combine(myTempDirectory, "folders.zip")
        Dim zipStream As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(zipFilename))
        ' The trailing slash makes SharpZipLib treat this entry as a directory with no data.
        zipStream.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("empty/"))
        zipStream.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("bin/app.txt"))
        zipStream.Write(New Byte() {65}, 0, 1)
        ' Closing writes the central directory and releases the file before extractZipFile opens
        ' it.
        zipStream.Close()
        Dim destination As String = Path.Combine(myTempDirectory, "folders")
        ' For "empty/" the resolved path ends in a separator, so GetDirectoryName returns that
        ' folder itself and it gets created.
        ZipUtil.extractZipFile(zipFilename, destination)
        Assert.IsTrue(Directory.Exists(Path.Combine(destination, "empty")))
        Assert.AreEqual(New Byte() {65}, File.ReadAllBytes(Path.Combine(destination, "bin/app.txt")))
    End Sub

    <Test()> _
    Public Sub ReplaceZipEntry()
        Dim zipFilename As String = Path.Combine(myTestDirectory, "zipTest.zip")
        Dim newZipFilename As String = Path.Combine(myTempDirectory, "zipTest.zip")
        Dim entryName As String = "2.txt"
        ' The test works on a copy so the shared test archive stays unchanged.
        File.Copy(zipFilename, newZipFilename)
        Dim oldZipBytes As Byte() = FileUtil.ReadFile(newZipFilename)
        Dim newEntryBytes As Byte() = New Byte() {51, 51}
        ZipUtil.replaceZipEntry(newZipFilename, entryName, newEntryBytes)
        Dim newZipBytes As Byte() = FileUtil.ReadFile(newZipFilename)
        ' Reads back through the byte-array overload, which scans entries in stream order.
        Dim entryFromNewZipBytes As Byte() = ZipUtil.getZipEntry(newZipBytes, entryName)
        Assert.AreEqual(newEntryBytes, entryFromNewZipBytes)

    End Sub

    <Test()> _
    Public Sub Compress()
        ' A thousand repeats of one letter compress well, yet the test only checks the round trip
        ' through GZipInputStream.
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(New String("z"c, 1000))
        Dim input As Stream = New ICSharpCode.SharpZipLib.GZip.GZipInputStream(New MemoryStream(ZipUtil.compress(bytes)))
        Assert.AreEqual(bytes, StreamUtil.streamToByteArray(input))
    End Sub

    <Test()> _
    Public Sub GetZipEntryFromFile()
        Dim zipFilename As String = Path.Combine(myTestDirectory, "zipTest.zip")
        ' Entry 2.txt holds the four bytes of "two" plus a line feed; an absent name gives
        ' Nothing.
        Assert.AreEqual(System.Text.Encoding.ASCII.GetBytes("two" & vbLf), ZipUtil.getZipEntry(zipFilename, "2.txt"))
        Assert.IsNull(ZipUtil.getZipEntry(zipFilename, "missing.txt"))
    End Sub

    <SetUp()> _
    Public Sub SetUp()
        myTestDirectory = Path.Combine(TestDataDirectory, "SharedCode2\ZipUtil")
        myTempDirectory = Path.Combine(TemporaryDirectory, "SharedCode2\ZipUtil")
        ' CreateDirectory does nothing if the folder exists, and emptying it clears files from
        ' earlier runs.
        Directory.CreateDirectory(myTempDirectory)
        FileUtil.EmptyDirectory(myTempDirectory)
    End Sub

End Class
