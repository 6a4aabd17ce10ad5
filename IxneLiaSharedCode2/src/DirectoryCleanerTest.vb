' Tests DirectoryCleaner's setter checks, its start path and the age rule in purgeFolder, using
' files in a scratch folder. Before each test, SetUp creates that folder under the base class's
' TemporaryDirectory and empties it; after each test, TearDown stops the cleaner. The two Explicit
' tests depend on files in the shared test data folder and run only when chosen by hand.
Imports NUnit.Framework
Imports System.IO

<TestFixture()> _
Partial Public Class DirectoryCleanerTest
    Inherits IxneLiaTest

    Dim myTempDirectory As String
    ''' <summary>
    ''' One cleaner serves every test in the fixture, so TearDown must clear its running flag, or a
    ''' later start would return without starting a thread.
    ''' </summary>
    Dim dClean As New DirectoryCleaner
    Dim testDataPath As String

    ''' <summary>
    ''' There is no assertion: the test passes if the setters and start throw nothing.
    ''' </summary>
    <Test()> Public Sub DirectoryCleaner_NormalRun()
        dClean.Directory = Me.myTempDirectory
        dClean.MaxAgeDays = CStr(1)
        dClean.start()
    End Sub

    <Test()> Public Sub DirectoryCleaner_MaxAgeDaysZero()
        dClean.Directory = Me.myTempDirectory
        ' Zero is the smallest allowed age; with it, each pass deletes every file in the folder.
        dClean.MaxAgeDays = CStr(0)
        dClean.start()
    End Sub

    <Test(), ExpectedException(GetType(System.ArgumentException))> Public Sub DirectoryCleaner_MaxAgeDaysLessThanZero()
        dClean.Directory = Me.myTempDirectory
        ' CStr(-1) gives -1, which the setter's sign check rejects with ArgumentException.
        dClean.MaxAgeDays = CStr(-1)
    End Sub

    <Test(), ExpectedException(GetType(System.IO.DirectoryNotFoundException))> Public Sub DirectoryCleaner_DirectoryNotExists()
        ' Passes only while this path is absent on the test machine.
        dClean.Directory = "c:\temp\blahhhh"
    End Sub

    <Test(), Explicit()> _
    <Category("Manual")> _
    Public Sub purgeFolder_FileOlderThanMaxAgeDays()
        Dim max_Age_Days As Integer
        max_Age_Days = 1
        Dim file_Name As String = "WordControllerTest-1.doc"

        Assert.IsTrue(Directory.Exists(Me.myTempDirectory))
        Dim orig_file_full_path As String = Path.Combine(testDataPath, file_Name)
        Assert.IsTrue(File.Exists(orig_file_full_path))
        Assert.IsTrue(max_Age_Days > -1)

        'Copy the file to a new location to set the LastWriteTime of the file to now
        If (Not File.Exists(Path.Combine(Me.myTempDirectory, file_Name))) Then
            File.Copy(orig_file_full_path, Path.Combine(Me.myTempDirectory, file_Name), True)
        End If

        'Act
        dClean.purgeFolder(Me.myTempDirectory, max_Age_Days)

        ' With a limit of 1, the file is gone only if the copy's last write time is a full day or
        ' more before now.
        Assert.IsFalse(File.Exists(Me.myTempDirectory & "\" & file_Name))

    End Sub

    <Test(), Explicit()> _
    <Category("Manual")> _
    Public Sub purgeFolder_FileLessThanMaxAgeDays()
        Dim max_Age_Days As Integer
        max_Age_Days = 1
        Dim file_Name As String = "today.txt"

        Assert.IsTrue(Directory.Exists(Me.myTempDirectory))
        Assert.IsTrue(File.Exists(Path.Combine(testDataPath, file_Name)))
        Assert.IsTrue(max_Age_Days > -1)

        'Copy the file to a new location to set the LastWriteTime of the file to now
        If (Not File.Exists(Path.Combine(Me.myTempDirectory, file_Name))) Then
            File.Copy(Path.Combine(testDataPath, file_Name), Path.Combine(Me.myTempDirectory, file_Name), True)
        End If

        'Act
        dClean.purgeFolder(Me.myTempDirectory, max_Age_Days)

        ' With a limit of 1, the copy survives only if its last write time is less than a day
        ' before now.
        Assert.IsTrue(File.Exists(Path.Combine(Me.myTempDirectory, file_Name)))

    End Sub

    ''' <summary>
    ''' Whole days count: a file two days and an hour old is as old as two days, and goes.
    ''' </summary>
    <Test()> Public Sub purgeFolder_DeletesFilesOfMaxAgeDaysOrOlder()
        Dim oldFile As String = Path.Combine(Me.myTempDirectory, "old.txt")
        Dim newFile As String = Path.Combine(Me.myTempDirectory, "new.txt")
        File.WriteAllText(oldFile, "old")
        File.WriteAllText(newFile, "new")
        File.SetLastWriteTime(oldFile, Now.AddDays(-2).AddHours(-1))
        ' One day and 23 hours truncates to 1, which is below the limit of 2, so this file must
        ' remain.
        File.SetLastWriteTime(newFile, Now.AddDays(-2).AddHours(1))

        dClean.purgeFolder(Me.myTempDirectory, 2)

        Assert.IsFalse(File.Exists(oldFile))
        Assert.IsTrue(File.Exists(newFile))
    End Sub

    <SetUp()> Public Sub SetUp()
        Me.myTempDirectory = Path.Combine(TemporaryDirectory, "DirectoryCleanerTest")
        testDataPath = TestDataDirectory & "\SharedCode2\DirectoryCleaner\"
        Directory.CreateDirectory(Me.myTempDirectory)
        ' Clears files left by an earlier test, so each purge sees only the files that the current
        ' test made.
        FileUtil.EmptyDirectory(Me.myTempDirectory)
    End Sub

    <TearDown()> Public Sub TearDown()
        Try
            ' Any exception from stop is swallowed, so cleanup never fails a test.
            dClean.stop()
        Catch ex As Exception

        End Try
    End Sub
End Class
