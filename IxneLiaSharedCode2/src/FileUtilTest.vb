' NUnit tests that run the FileUtil helpers against real files under a fixed temp folder. The
' Imports of FileUtil lets some tests call its members, such as ReplaceByte and GetFileHash,
' without qualification. Before each test, setUp creates and empties the folder and writes an
' 11-byte file and a large file, so every test starts from the same two files. Most tests write
' through FileUtil.WriteFile and read back through FileUtil.ReadFile or System.IO, comparing with
' the private helpers areArraysTheSame and assertBytesEquals. The path-string tests use
' Windows-style literals and touch no files.
Imports IxneLia.SharedCode2.FileUtil
Imports NUnit.Framework
Imports System.IO

<TestFixture()> Public Class FileUtilTest

    ''' <summary>
    ''' Every test file lives under this folder. setUp empties it before each test, so files left
    ''' behind by one test do not reach the next.
    ''' </summary>
    Dim tempDir As String = "/tmp/Tests/FileUtil/"
    Dim testArray As Byte() = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10}
    ''' <summary>
    ''' Left unassigned. The large file's bytes are built locally in setUp.
    ''' </summary>
    Dim bigTestArray() As Byte
    Dim testFilename As String = tempDir & "TestFile"
    Dim bigTestFilename As String = tempDir & "TestFile-big"
    Dim replacedValue As Byte = 100
    ''' <summary>
    ''' Holds the start offset used by the ReplaceByte tests. assertBytesEquals reads the same
    ''' offset back.
    ''' </summary>
    Dim indexToReplace As Short


    <Test()> Public Sub GenerateTempFilename()
        ' The test only requires that the returned name does not exist on disk yet.
        Dim tempFilename As String = FileUtil.GenerateTempFilename(tempDir, "", "rcf")
        Assert.IsFalse(System.IO.File.Exists(tempFilename))
    End Sub

    <Test()> Public Sub GenerateTempDirectory()
        Dim directory As String = System.IO.Path.Combine(tempDir, "generateTempDirectory")
        ' The returned path is the one checked and deleted, since it may differ from the requested
        ' name.
        directory = FileUtil.GenerateTempDirectory(directory)

        Assert.IsTrue(System.IO.Directory.Exists(directory))

        System.IO.Directory.Delete(directory)
    End Sub

    <Test()> Public Sub MakeTestFile()
        Dim testFile As String = tempDir & "testMakeTestFile"
        FileUtil.MakeTestFile(testFile, 50)

        Assert.IsTrue(System.IO.File.Exists(testFile))
        ' A size argument of 50 must give 50 * 1024 * 1024 = 52,428,800 bytes.
        Assert.AreEqual((50 * 1024 * 1024), FileUtil.FileSize(testFile))
    End Sub

    <Test()> Public Sub EmtpyDirectory()
        FileUtil.EmtpyDirectory(tempDir)
        Assert.AreEqual(0, System.IO.Directory.GetFiles(tempDir).Length)
        FileUtil.WriteFile(testFilename, testArray)
        Assert.AreEqual(1, System.IO.Directory.GetFiles(tempDir).Length)
        FileUtil.EmtpyDirectory(tempDir)
        Assert.AreEqual(0, System.IO.Directory.GetFiles(tempDir).Length)

        ' Test with a directory
        Dim directory As String = tempDir & "testdir"
        Dim fileInDirectory As String = tempDir & "testdir\testfile"

        ' empty a directory that has a subdirectory
        System.IO.Directory.CreateDirectory(tempDir & "testdir")
        ' An empty subfolder must survive the call, so only files directly in tempDir are removed.
        FileUtil.EmtpyDirectory(tempDir)

        Assert.IsTrue(System.IO.Directory.Exists(tempDir & "testdir"))

        ' write to a subdirectory
        System.IO.Directory.CreateDirectory(directory)
        FileUtil.WriteFile(fileInDirectory, testArray)
        FileUtil.EmtpyDirectory(tempDir)


        ' Verify that the directory has been emtpied but that it still exists
        Assert.IsTrue(System.IO.Directory.Exists(directory))
        ' The test expects the file written through the subfolder path to still exist after
        ' emptying tempDir.
        Assert.IsTrue(System.IO.File.Exists(fileInDirectory))

        System.IO.File.Delete(fileInDirectory)
        System.IO.Directory.Delete(directory)
    End Sub

    <Test()> Public Sub EmtpyDirectory_withSearchPattern()
        FileUtil.EmtpyDirectory(tempDir)
        Assert.AreEqual(0, System.IO.Directory.GetFiles(tempDir).Length)
        FileUtil.WriteFile(testFilename, testArray)
        Assert.AreEqual(1, System.IO.Directory.GetFiles(tempDir).Length)
        ' Called unqualified through the FileUtil import. With the pattern "*.*" it must behave
        ' like the one-argument form above.
        EmptyDirectory(tempDir, "*.*")
        Assert.AreEqual(0, System.IO.Directory.GetFiles(tempDir).Length)

        ' Test with a directory
        Dim directory As String = tempDir & "testdir"
        Dim fileInDirectory As String = tempDir & "testdir\testfile"

        ' empty a directory that has a subdirectory
        System.IO.Directory.CreateDirectory(tempDir & "testdir")
        EmptyDirectory(tempDir, "*.*")

        Assert.IsTrue(System.IO.Directory.Exists(tempDir & "testdir"))

        ' write to a subdirectory
        System.IO.Directory.CreateDirectory(directory)
        FileUtil.WriteFile(fileInDirectory, testArray)
        EmptyDirectory(tempDir, "*.*")


        ' Verify that the directory has been emtpied but that it still exists
        Assert.IsTrue(System.IO.Directory.Exists(directory))
        Assert.IsTrue(System.IO.File.Exists(fileInDirectory))

        System.IO.File.Delete(fileInDirectory)
        System.IO.Directory.Delete(directory)
    End Sub

    ''' <summary>
    ''' The copy is held open for reading, with read sharing, while both hashes are taken.
    ''' </summary>
    <Test()> Public Sub GetFileHash_FileReadOnly()

        Dim copyFile As String = testFilename & ".copy"
        ' File.Copy fails if the target exists. The setUp call that empties tempDir clears any
        ' copy left by an earlier run.
        System.IO.File.Copy(testFilename, copyFile)

        Dim fs As FileStream = Nothing

        Try
            fs = New FileStream(copyFile, FileMode.Open, FileAccess.Read, FileShare.Read)

            ' These are the expected hex digests of the 11 bytes in testArray. They must match
            ' those in testGetFileHash, so opening the file for reading elsewhere must not change
            ' the result.
            Assert.AreEqual(GetFileHashMD5(copyFile), "5B86FA8AD8F4357EA417214182177BE8")
            Assert.AreEqual(GetFileHash(copyFile), "2C7E7C384F7829694282B1E3A6216DEF8082D055")

        Finally
            fs.Close()
        End Try
    End Sub

    <Test()> Public Sub testGetFileHash()

        Assert.AreEqual(GetFileHashMD5(testFilename), "5B86FA8AD8F4357EA417214182177BE8")
        Assert.AreEqual(GetFileHash(testFilename), "2C7E7C384F7829694282B1E3A6216DEF8082D055")

    End Sub

    ''' <summary>
    ''' Checks that numBytesReplaced bytes, starting at startIndex, all equal replacedValue (100).
    ''' </summary>
    Private Sub assertBytesEquals(ByVal replacedBytes() As Byte, ByVal startIndex As Short, ByVal numBytesReplaced As Short)
        Dim j As Short
        For j = 0 To numBytesReplaced - 1
            Assert.AreEqual(replacedValue, replacedBytes(startIndex + j))
        Next
    End Sub

    <Test()> Public Sub ReplaceByte_Beginning()

        indexToReplace = 0
        ' Each ReplaceByte test writes 2 bytes of value 100 into the 1,024,001-byte file, then
        ' reads the whole file back to check them.
        ReplaceByte(bigTestFilename, indexToReplace, replacedValue, 2)

        Dim replacedBytes() As Byte = FileUtil.ReadFile(bigTestFilename)
        assertBytesEquals(replacedBytes, indexToReplace, 2)

    End Sub


    <Test()> Public Sub ReplaceByte_Middle()
        ' Length 11 / 2 gives 5.5, which CType rounds to even, so the offset is 6. The offset is
        ' taken from testArray but applied to the large file.
        indexToReplace = CType(testArray.Length / 2, Short)
        ReplaceByte(bigTestFilename, indexToReplace, replacedValue, 2)

        Dim replacedBytes() As Byte = FileUtil.ReadFile(bigTestFilename)
        assertBytesEquals(replacedBytes, indexToReplace, 2)

    End Sub

    <Test()> Public Sub ReplaceByte_End()
        ' Offset 10 with a count of 2 covers bytes 10 and 11, well inside the large file.
        indexToReplace = CType(testArray.Length - 1, Short)
        ReplaceByte(bigTestFilename, indexToReplace, replacedValue, 2)

        Dim replacedBytes() As Byte = FileUtil.ReadFile(bigTestFilename)
        assertBytesEquals(replacedBytes, indexToReplace, 2)

    End Sub

    <Test()> Public Sub ReadFile()
        Dim bytes() As Byte = FileUtil.ReadFile(testFilename)
        Assert.IsTrue(areArraysTheSame(bytes, testArray))
    End Sub
    <Test(), ExpectedException(GetType(IO.FileNotFoundException))> Public Sub ReadFile_FileNotFound()
        FileUtil.ReadFile(testFilename & "does not exist")
    End Sub

    <Test()> Public Sub WriteFile()
        IO.File.Delete(testFilename)
        Assert.IsFalse(IO.File.Exists(testFilename))

        FileUtil.WriteFile(testFilename, testArray)
        ' The Short cast holds because the file is only 11 bytes long.
        Dim fileLen As Short = CType(New System.IO.FileInfo(testFilename).Length, Int16)

        Dim fs As New FileStream(testFilename, FileMode.Open)
        Dim binaryReader As New System.IO.BinaryReader(fs)
        Dim bytes() As Byte = binaryReader.ReadBytes(fileLen)
        fs.Close()

        Assert.IsTrue(areArraysTheSame(bytes, testArray))

        ' Write some random into the file and make sure that
        ' is replaced.
        ReplaceByte(testFilename, 0, 255, 1)
        bytes = FileUtil.ReadFile(testFilename)
        Assert.IsFalse(areArraysTheSame(bytes, testArray))

        ' Writing again must overwrite the file. If WriteFile appended, the file would be 22 bytes
        ' long and the length check in areArraysTheSame would fail.
        FileUtil.WriteFile(testFilename, testArray)
        bytes = FileUtil.ReadFile(testFilename)
        Assert.IsTrue(areArraysTheSame(bytes, testArray))

        IO.File.Delete(testFilename)
    End Sub


    <Test()> Public Sub FileSize()
        Assert.AreEqual(FileUtil.FileSize(testFilename), testArray.Length)
    End Sub

    <Test(), ExpectedException(GetType(IO.FileNotFoundException))> Public Sub FileSize_FileNotFound()
        FileUtil.FileSize(testFilename & "does not exist ")
    End Sub


    <Test()> Public Sub IsLocked()

        Dim fs As FileStream = Nothing

        Try
            Assert.IsFalse(FileUtil.IsLocked(testFilename))

            ' Append mode with FileShare.None holds an exclusive handle, which IsLocked must
            ' report until fs is closed.
            fs = System.IO.File.Open(testFilename, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None)

            Assert.IsTrue(FileUtil.IsLocked(testFilename))

        Catch e As Exception When Not TypeOf e Is AssertionException
            Assert.Fail("Cannot determine is file is locked: " & testFilename & ": " & e.Message)
        Finally
            If fs IsNot Nothing Then fs.Close()
            Assert.IsFalse(FileUtil.IsLocked(testFilename))
        End Try


    End Sub

    <Test(), ExpectedException(GetType(IO.FileNotFoundException))> Public Sub IsLocked_FileNotFound()
        FileUtil.IsLocked(testFilename & "does not exist ")
    End Sub

    <Test()> Public Sub FileExists()
        Assert.IsTrue(FileUtil.FileExists(testFilename))
        ' An existing folder is not a file, so FileExists returns False for it. Empty and Nothing
        ' inputs also return False rather than throwing.
        Assert.IsFalse(FileUtil.FileExists(tempDir))

        Assert.IsFalse(FileUtil.FileExists(""))
        Assert.IsFalse(FileUtil.FileExists(Nothing))

    End Sub

    <Test()> Public Sub FolderExists()
        Assert.IsFalse(FileUtil.FolderExists(testFilename))
        Assert.IsFalse(FileUtil.FolderExists(tempDir & "does not exist"))

        Assert.IsTrue(FileUtil.FolderExists(tempDir))

        Assert.IsFalse(FileUtil.FolderExists(""))
        Assert.IsFalse(FileUtil.FolderExists(Nothing))
    End Sub

    <Test()> Public Sub RemoveExtension()
        Assert.AreEqual(FileUtil.RemoveExtension(Nothing), "")
        Assert.AreEqual(FileUtil.RemoveExtension(""), "")
        Assert.AreEqual(FileUtil.RemoveExtension("filename.txt"), "filename")
        Assert.AreEqual(FileUtil.RemoveExtension("d:\filename.txt"), "d:\filename")
        Assert.AreEqual(FileUtil.RemoveExtension("d:\program files\filename.txt"), "d:\program files\filename")
        ' Without a dot in the file name there is nothing to remove.
        Assert.AreEqual(FileUtil.RemoveExtension("filename"), "filename")
        ' A dot in a folder name is not taken as the extension.
        Assert.AreEqual(FileUtil.RemoveExtension("d:\my.folder\filename"), "d:\my.folder\filename")
    End Sub

    <Test()> Public Sub GetExtension()
        Assert.AreEqual(FileUtil.GetExtension(Nothing), "")
        Assert.AreEqual(FileUtil.GetExtension(""), "")
        Assert.AreEqual(FileUtil.GetExtension("filename.txt"), ".txt")
        ' A trailing dot gives "." as the extension, not an empty string.
        Assert.AreEqual(FileUtil.GetExtension("filename."), ".")
        Assert.AreEqual(FileUtil.GetExtension("d:\filename.txt"), ".txt")
        Assert.AreEqual(FileUtil.GetExtension("d:\program files\filename.txt"), ".txt")
        Assert.AreEqual(FileUtil.GetExtension("d:\program files\filename"), "")
        Assert.AreEqual(FileUtil.GetExtension("d:\my.folder\filename"), "")
    End Sub


    <Test()> Public Sub GetFileName()
        Assert.AreEqual(FileUtil.GetFileName(Nothing), "")
        Assert.AreEqual(FileUtil.GetFileName(""), "")
        Assert.AreEqual(FileUtil.GetFileName("filename.txt"), "filename.txt")
        Assert.AreEqual(FileUtil.GetFileName("d:\filename.txt"), "filename.txt")
        Assert.AreEqual(FileUtil.GetFileName("d:\program files\filename.txt"), "filename.txt")
    End Sub

    <Test()> Public Sub GetFilePath()
        Assert.AreEqual(FileUtil.GetFilePath(Nothing), "")
        Assert.AreEqual(FileUtil.GetFilePath(""), "")
        Assert.AreEqual(FileUtil.GetFilePath("filename.txt"), "")
        ' A root-level file yields the drive without a trailing backslash.
        Assert.AreEqual(FileUtil.GetFilePath("d:\filename.txt"), "d:")
        Assert.AreEqual(FileUtil.GetFilePath("d:\program files\filename.txt"), "d:\program files")
        ' A path starting at the root with no drive yields an empty string.
        Assert.AreEqual(FileUtil.GetFilePath("\filename.txt"), "")
        ' A network share keeps its leading double backslash.
        Assert.AreEqual(FileUtil.GetFilePath("\\server\share\filename.txt"), "\\server\share")
    End Sub


    <Test(), Platform("Win")> Public Sub GetParentFolder()
        ' The comparison ignores case because both sides are upper-cased. For a file in a
        ' subfolder, only the folder's name is expected, not its full path.
        Assert.AreEqual("d:\".ToUpper, FileUtil.GetParentFolder("d:\filename.txt").ToUpper)
        Assert.AreEqual("program files".ToUpper, FileUtil.GetParentFolder("d:\program files\filename.txt").ToUpper)
        Assert.AreEqual("d:\".ToUpper, FileUtil.GetParentFolder("\filename.txt").ToUpper)
    End Sub

    <Test()> Public Sub testTrimFolderPath()
        ' A path no longer than maxlength (8 <= 20) comes back unchanged, with no "..." prefix.
        Assert.AreEqual("d:\short", FileUtil.TrimFolderPath("d:\short", 20))
        ' The last maxlength characters, parent folders included.
        Assert.AreEqual("...some folder\app", FileUtil.TrimFolderPath("d:\program files\some folder\app", 15))
        ' A last folder longer than maxlength is kept whole, without its trailing slash.
        Assert.AreEqual("...\averyveryverylongfolder", FileUtil.TrimFolderPath("d:\a\averyveryverylongfolder\", 10))
    End Sub

    <Test()> Public Sub GetFilesInFolder()
        Dim folder As String = Path.Combine(tempDir, "GetFilesInFolder")
        Dim subFile As String = Path.Combine(folder, "sub/a.txt")
        Dim rootFile As String = Path.Combine(folder, "root.txt")
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        FileUtil.WriteFile(subFile, testArray)
        FileUtil.WriteFile(rootFile, testArray)

        ' With False, only the file inside "sub" is expected, not root.txt. A Nothing table is
        ' accepted.
        CollectionAssert.AreEqual(New String() {subFile}, FileUtil.GetFilesInFolder(folder, Nothing, False))
        Dim seen As New Hashtable
        ' With True, root.txt is also returned, after the subfolder's file. Each path returned is
        ' also added to seen.
        CollectionAssert.AreEqual(New String() {subFile, rootFile}, FileUtil.GetFilesInFolder(folder, seen, True))
        ' Paths already in the table are left out.
        Assert.AreEqual(0, FileUtil.GetFilesInFolder(folder, seen, True).Count)
        ' A folder that does not exist gives an empty result rather than an exception.
        Assert.AreEqual(0, FileUtil.GetFilesInFolder(Path.Combine(folder, "missing"), Nothing, True).Count)
    End Sub

    <Test()> Public Sub FormatFileSize()
        ' 500 bytes shows as "1 KB", so part of a kilobyte rounds up. 5 * 1024 * 1024 bytes gives
        ' 5120 KB, written with a group separator.
        Assert.AreEqual("1 KB", FileUtil.FormatFileSize(500))
        Assert.AreEqual("2 KB", FileUtil.FormatFileSize(2048))
        Assert.AreEqual("5,120 KB", FileUtil.FormatFileSize(5 * 1024 * 1024))
    End Sub

    Private Function areArraysTheSame(ByVal bytes1() As Byte, ByVal bytes2() As Byte) As Boolean
        Dim result As Boolean = True
        Dim i As Integer

        ' A length mismatch makes the result False.
        If bytes1.Length <> bytes2.Length Then
            Return False
        End If

        ' The loop does not stop at the first difference. Any mismatch leaves result False.
        For i = 0 To bytes1.Length - 1
            If bytes1(i) <> bytes2(i) Then
                result = False
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Runs before every test. The folder must exist before it is emptied, and both files are
    ''' deleted and rewritten, so each test sees fresh contents.
    ''' </summary>
    <Setup()> Public Sub setUp()
        IO.Directory.CreateDirectory(tempDir)
        FileUtil.EmtpyDirectory(tempDir)
        Assert.AreEqual(0, IO.Directory.GetFiles(tempDir).Length)

        ' remove all previous data from the temp directory
        IO.File.Delete(testFilename)
        IO.File.Delete(bigTestFilename)

        ' An upper bound of 1024000 gives 1,024,001 elements. The values cycle through 0 to 254
        ' via i Mod 255.
        Dim bigBytes(1024000) As Byte
        For i As Integer = 0 To bigBytes.Length - 1
            bigBytes(i) = CType(i Mod 255, Byte)
        Next


        ' Make sure that the files doesn't exists
        Assert.IsFalse(IO.File.Exists(testFilename))
        Assert.IsFalse(IO.File.Exists(bigTestFilename))

        FileUtil.WriteFile(testFilename, testArray)
        Assert.IsTrue(IO.File.Exists(testFilename))
        FileUtil.WriteFile(bigTestFilename, bigBytes)
        Assert.IsTrue(IO.File.Exists(bigTestFilename))

    End Sub

    ''' <summary>
    ''' Removes only the two standard files. Other files, such as the .copy file and the 50 MB test
    ''' file, are cleared by the next setUp.
    ''' </summary>
    <TearDown()> Public Sub teardown()
        IO.File.Delete(testFilename)
        IO.File.Delete(bigTestFilename)
    End Sub
End Class
