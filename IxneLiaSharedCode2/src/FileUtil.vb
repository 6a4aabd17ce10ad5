Imports System.IO
Imports System.Security.Cryptography
Imports System.Net

Public Class FileUtil
    Public Shared getFilesInFolderLock As New Object
    Public Shared Function GenerateTempDirectory(ByVal path As String) As String
        ' The folder is named from the current tick count, so two calls within the same tick
        ' resolve to the same path; CreateDirectory does nothing for an existing folder, so both
        ' callers get back that one shared directory.
        path = IO.Path.Combine(path, "" & DateTime.Now.Ticks)
        Directory.CreateDirectory(path)
        Return path
    End Function

    ''' <summary>
    ''' Builds names as path\prefix + ticks + "." + extension, so the extension is passed without
    ''' its dot. On a collision it waits 100 ms so the tick count moves on, then retries. After 10
    ''' taken names it gives up with an exception.
    ''' </summary>
    Public Shared Function GenerateTempFilename(ByVal path As String, ByVal prefix As String, ByVal extension As String) As String
        Dim result As String = Nothing
        Dim count As Int16
        Do While (result Is Nothing And count < 10)
            Dim testResult As String = IO.Path.Combine(path, prefix & DateTime.Now.Ticks & "." & extension)
            If Not (File.Exists(testResult)) Then
                result = testResult
            Else
                count = count + 1
                System.Threading.Thread.Sleep(100)
            End If
        Loop
        If (result Is Nothing) Then Throw New Exception("Could not calculate a unique filename for " & path)
        Return result
    End Function

    ' creates megabytes of data.  A terabyte would be 1024 * 1024 * 1024
    Public Shared Sub MakeTestFile(ByVal filename As String, ByVal megabytes As Int16)
        ' The megabyte count is scaled by 1024 * 1024, so 2 gives a buffer of 2,097,152 bytes, all
        ' built in memory before the single write.
        Dim numbytes As Int32 = megabytes * 1024 * 1024
        Dim bytes(0 To numbytes - 1) As Byte
        For index As Integer = 0 To bytes.Length - 1
            ' Values cycle through 0 to 254 because of Mod 255, so index 255 gets 0 and index 256
            ' gets 1, and the value 255 never appears in the file.
            bytes(index) = Convert.ToByte(index Mod 255)
        Next
        WriteFile(filename, bytes)
    End Sub

    Public Shared Sub EmtpyDirectory(ByVal directoryName As String)
        ' Forwards unchanged to EmptyDirectory, so both names behave the same.
        EmptyDirectory(directoryName)
    End Sub

    ' does not descend into children directories
    Public Shared Sub EmptyDirectory(ByVal directoryName As String)
        ' A missing folder is an error rather than a no-op. If a delete fails, for example on a
        ' read-only file, the files already removed stay removed and the rest are left.
        If Not Directory.Exists(directoryName) Then Throw New Exception("Directory does not exist: " & directoryName)
        Dim fileNames As String() = Directory.GetFiles(directoryName)
        For Each fileName As String In fileNames
            File.Delete(fileName)
        Next
    End Sub


    ' does not descend into children directories
    Public Shared Sub EmptyDirectory(ByVal directoryName As String, ByVal searchPattern As String)
        If Not Directory.Exists(directoryName) Then Throw New Exception("Directory does not exist: " & directoryName)
        ' The pattern uses Directory.GetFiles wildcards, such as "*.tmp", and only matching files
        ' in the top folder are deleted.
        Dim fileNames As String() = Directory.GetFiles(directoryName, searchPattern)
        For Each fileName As String In fileNames
            File.Delete(fileName)
        Next
    End Sub

    Private Shared Function ByteArrayToString(ByVal arrInput() As Byte) As String
        Dim sb As New System.Text.StringBuilder(arrInput.Length)
        For i As Integer = 0 To arrInput.Length - 1
            ' Each byte becomes exactly two upper-case hex digits, so 10 becomes "0A" and a SHA-1
            ' hash gives 40 characters.
            sb.Append(arrInput(i).ToString("X2"))
        Next
        Return sb.ToString()
    End Function

    ' returns the hash as an upper-case hex string
    Public Shared Function GetFileHash(ByVal filename As String) As String
        Return GetFileHash(filename, New SHA1CryptoServiceProvider)
    End Function
    Public Shared Function GetFileHashMD5(ByVal filename As String) As String
        ' Gives the same upper-case hex form as GetFileHash but with MD5, so the result is 32
        ' characters instead of 40.
        Return GetFileHash(filename, New MD5CryptoServiceProvider)
    End Function

    ' returns the hash as an upper-case hex string
    Private Shared Function GetFileHash(ByVal filename As String, ByVal algorithm As HashAlgorithm) As String
        Dim fs As FileStream = Nothing
        Dim hash As Byte()
        Try
            fs = New FileStream(filename, FileMode.Open, FileAccess.Read)
            hash = algorithm.ComputeHash(fs)
        Finally
            Try
                ' If the FileStream constructor threw, fs is still Nothing and this Close fails.
                ' The inner Catch swallows that, so the original open error is what reaches the
                ' caller.
                fs.Close()
            Catch ex As Exception
                ' do nothing
            End Try
        End Try
        Return ByteArrayToString(hash)
    End Function

    Public Shared Sub ReplaceByte(ByVal filename As String, ByVal index As Short, ByVal newValue As Short, ByVal numBytesToReplace As Short)
        Dim bytes() As Byte = ReadFile(filename)
        ' A range running past the end leaves the file untouched without any error. With a 10-byte
        ' file, index 8 and 3 bytes give 11 > 10, so nothing is written.
        If CShort(index + numBytesToReplace) > bytes.Length Then Return
        For i As Short = 0 To numBytesToReplace - 1
            ' Every byte in the range gets the same value, which is stored as a Byte and so has to
            ' fit 0 to 255.
            bytes(index + i) = newValue
        Next
        WriteFile(filename, bytes)
    End Sub

    Public Shared Function ReadFile(ByVal filename As String) As Byte()
        Dim inputStream As FileStream = File.OpenRead(filename)
        Dim reader As New BinaryReader(inputStream)
        Dim bytes() As Byte
        Try
            ' The whole file is read into one array, sized from the stream length taken at open
            ' time.
            bytes = reader.ReadBytes(inputStream.Length)
        Finally
            reader.Close()
            inputStream.Close()
        End Try
        Return bytes
    End Function

    Public Shared Sub WriteFile(ByRef filename As String, ByRef bytes() As Byte)
        If File.Exists(filename) Then
            ' Resetting the attributes to Archive alone clears flags such as ReadOnly, so
            ' File.Create below can overwrite the existing file. File.Create then truncates it.
            File.SetAttributes(filename, FileAttributes.Archive)
        End If
        Dim outputStream As FileStream = File.Create(filename)
        Dim writer As BinaryWriter = New BinaryWriter(outputStream)
        writer.Write(bytes)
        writer.Close()
    End Sub

    Public Shared Function FileSize(ByVal Name As String) As Int32
        Dim TheFileInfo As New FileInfo(Name)
        ' Unlike GetFileSize, this throws when the file is missing instead of returning 0.
        Return TheFileInfo.Length
    End Function

    Public Shared Function IsLocked(ByVal filepath As String) As Boolean
        If Not FileExists(filepath) Then Throw New FileNotFoundException("Cannot call isLocked when a file does not exist: " & filepath)
        Try
            ' Opening for append with FileShare.None fails if any other handle is open, and it
            ' writes nothing. Any failure except a vanished file counts as locked, including a
            ' lack of write permission.
            Dim f As System.IO.FileStream = System.IO.File.Open(filepath, FileMode.Append, FileAccess.Write, FileShare.None)
            f.Close()
            Return False
        Catch fileEx As FileNotFoundException
            ' The file existed at the check above but is gone by the open, and that is reported as
            ' not-found rather than as unlocked.
            Throw New FileNotFoundException("Unable to check whether file " & filepath & " is locked because it does not exist.", fileEx)
        Catch Ex As Exception
            Return True
        End Try
    End Function

    Shared Function FileExists(ByVal FileFullPath As String) As Boolean
        ' In VB an empty string and Nothing both equal "", so either returns False without
        ' touching the disk.
        If FileFullPath = "" Then
            FileExists = False
        Else
            FileExists = File.Exists(FileFullPath)
        End If
    End Function

    Shared Function FolderExists(ByVal FolderPath As String) As Boolean
        If FolderPath = "" Then
            FolderExists = False
        Else
            FolderExists = Directory.Exists(FolderPath)
        End If
    End Function

    Public Shared Function RemoveExtension(ByVal fileName As String) As String
        If fileName = "" Then Return ""
        ' Only a dot after the last backslash counts. "C:\a.b\file" is returned unchanged, while
        ' "C:\dir\f.txt" becomes "C:\dir\f". Forward slashes are not recognised here.
        If fileName.LastIndexOf(".") <= fileName.LastIndexOf("\") Then Return fileName
        Return fileName.Substring(0, fileName.LastIndexOf("."))
    End Function

    Public Shared Function GetExtension(ByVal filepath As String) As String
        If filepath = Nothing Then Return ""
        If filepath.LastIndexOf(".") <= filepath.LastIndexOf("\") Then Return ""
        ' The returned extension keeps its dot, so "report.pdf" gives ".pdf". With no dot, -1 <=
        ' -1 and the result is "".
        Return filepath.Substring(filepath.LastIndexOf("."))
    End Function


    Public Shared Function ScrubFileName(ByVal documentFileName As String) As String
        Dim result As String = documentFileName
        ' A network share keeps its leading double backslash.
        Dim sharePrefix As String = ""
        ' Collapsing runs the separators down to single backslashes. For example "//srv/share//f"
        ' becomes "\srv\share\f", and the saved prefix turns it back into "\\srv\share\f".
        If result.StartsWith("\\") Or result.StartsWith("//") Then sharePrefix = "\"
        result = result.Replace("//", "\")
        result = result.Replace("\\", "\")
        result = result.Replace("/", "\")
        Return sharePrefix & result
    End Function

    Public Shared Function GetFileName(ByVal PathFileName As String) As String
        If PathFileName = "" Then
            GetFileName = ""

        Else
            ' Only backslashes split the name, so forward-slash paths come back whole. A backslash
            ' found at position 0 is also not used as a split, so "\f.txt" is returned unchanged.
            Dim FileNameStart As Int32 = PathFileName.LastIndexOf("\")
            If FileNameStart > 0 Then
                GetFileName = PathFileName.Substring(FileNameStart + 1)
            Else
                GetFileName = PathFileName
            End If
        End If
    End Function

    Public Shared Function GetFilePath(ByVal PathFileName As String) As String
        If PathFileName = "" Then
            GetFilePath = ""

        Else

            ' Scrubbing first lets forward-slash paths split here, unlike GetFileName.
            ' "C:/dir/f.txt" gives "C:\dir", without a trailing separator.
            PathFileName = ScrubFileName(PathFileName)
            Dim FileNameStart As Int32 = PathFileName.LastIndexOf("\")
            If FileNameStart > 0 Then
                GetFilePath = PathFileName.Substring(0, FileNameStart)
            Else
                GetFilePath = ""
            End If
        End If
    End Function

    Shared Function GetParentFolder(ByVal filepath As String) As String
        Try
            Dim info As New IO.FileInfo(filepath)
            ' Only the immediate folder's name is returned, not its full path, so "C:\a\b\f.txt"
            ' gives "b". FileInfo does not need the file to exist.
            Return info.Directory.Name
        Catch fileEx As FileNotFoundException
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' If folderpath exceeds maxLength, trim it.
    ''' </summary>
    ''' <param name="folderpath"></param>
    ''' <returns>A trimmed version of folderpath</returns>
    Public Shared Function TrimFolderPath(ByVal folderpath As String, ByVal maxlength As Integer) As String
        ' Don't worry about a folderpath that is short enough.
        If folderpath.Length <= maxlength Then Return folderpath
        ' if it ends with a slash, remove it
        ' if we don't remove it, then the last directory will be an empty string
        If folderpath.EndsWith("\") Then folderpath = folderpath.Substring(0, folderpath.Length - 1)
        ' For "C:\aaa\bbb\ccc" with maxlength 8, the last folder "ccc" fits. The result is then
        ' "..." plus the last 8 characters, "...\bbb\ccc", which is 3 characters longer than
        ' maxlength.
        Dim lastFolderInPath As String = folderpath.Substring(folderpath.LastIndexOf("\") + 1)
        Debug.WriteLine("lastFolderInPath = " & lastFolderInPath)
        ' if (a name for just the last folder exceeds the max length)
        If (lastFolderInPath.Length > maxlength) Then
            ' just use the last folder, even tho we are cutting off the parent
            Return "..." & "\" & lastFolderInPath
        Else
            ' otherwise we can use parent folders
            Return "..." & folderpath.Substring(folderpath.Length - maxlength)
        End If
    End Function

    ' returns the size of a file in bytes.  If the file is not found, returns 0.
    ' if a file is more than 2 gb, this will throw an exception.
    Public Shared Function GetFileSize(ByVal Name As String) As Int32
        ' Nothing also compares equal to "" in VB, so it returns 0 as well.
        If Name = "" Then
            GetFileSize = 0

        Else
            Try
                Dim TheFileInfo As New FileInfo(Name)
                Return TheFileInfo.Length()
            Catch fileEx As FileNotFoundException
                Return 0
            End Try
        End If
    End Function


    'converts the date created to a DateTime
    Public Shared Function GetFileDate(ByVal Name As String) As DateTime
        Try
            Dim TheFileInfo As New FileInfo(Name)
            ' A missing file gives the current time rather than an error, so a caller cannot tell
            ' it apart from a file created just now.
            If Not TheFileInfo.Exists Then Return Now
            Return TheFileInfo.CreationTime
        Catch fileEx As FileNotFoundException
            Return Now
        End Try
    End Function

    Public Shared Function GetFilesInFolder(ByVal folder As String, ByVal ignoreFilePaths As Hashtable, ByVal includeRootFiles As Boolean) As ArrayList
        ' The lock serialises every caller of this method, which matters when callers share one
        ' ignoreFilePaths table that the loops below add to.
        SyncLock getFilesInFolderLock
            Dim result As New ArrayList
            If Not Directory.Exists(folder) Then
                Return result
            End If
            ' Only files directly inside each immediate subfolder are listed. Deeper levels are
            ' not searched, and subfolder files come before any root files.
            Dim subfolders() As String = Directory.GetDirectories(folder)
            For Each subfolder As String In subfolders
                Dim filepaths() As String = Directory.GetFiles(subfolder)
                For Each filepath As String In filepaths
                    If ignoreFilePaths Is Nothing Then
                        result.Add(filepath)
                    ElseIf Not ignoreFilePaths.Contains(filepath) Then
                        result.Add(filepath)
                        ' Recording the path makes the table both a filter and an accumulator, so
                        ' a later call with the same table returns only files not returned before.
                        ' Keys are compared case-sensitively.
                        ignoreFilePaths.Add(filepath, Nothing)
                    End If
                Next
            Next
            If includeRootFiles Then
                Dim rootfilepaths() As String = Directory.GetFiles(folder)
                For Each filepath As String In rootfilepaths
                    If ignoreFilePaths Is Nothing Then
                        result.Add(filepath)
                    ElseIf Not ignoreFilePaths.Contains(filepath) Then
                        result.Add(filepath)
                        ignoreFilePaths.Add(filepath, Nothing)
                    End If
                Next
            End If
            Return result
        End SyncLock
    End Function

    Public Shared Function FormatFileSize(ByVal size As Int32) As String
        ' Anything under 1024 bytes, including 0, shows as "1 KB".
        If size < 1024 Then Return "1 KB"
        ' CInt rounds half to even, so 1536 bytes (1.5) gives 2 and 2560 bytes (2.5) also gives 2.
        ' 5,000,000 bytes gives 4883, shown with culture grouping as "4,883 KB".
        size = CInt(size / 1024)
        Return Format(size, "#,##0") & " KB"

    End Function

    Public Shared Function GetFileFromWeb(ByVal filename As String, Optional ByVal timeout As Integer = 30000) As Byte()
        Dim TheURI As New Uri(filename)
        Dim TheWebRequest As WebRequest = WebRequest.Create(TheURI)
        ' The timeout is in milliseconds, and GetResponse throws when it is exceeded.
        TheWebRequest.Timeout = timeout
        Dim aWebProxy As WebProxy = Nothing
        aWebProxy = ProxyUtil.GetReplacementProxy()
        If aWebProxy Is Nothing Then
            ' do nothing
        Else
            ' The request keeps its default proxy unless ProxyUtil supplies a replacement.
            TheWebRequest.Proxy = aWebProxy
        End If
        Dim TheWebResponse As WebResponse = TheWebRequest.GetResponse()
        Try
            Dim TheInputStream As System.IO.Stream = TheWebResponse.GetResponseStream()
            ' Only the presence of a "valid" response header is checked, not its value. Without it
            ' the download is refused even on a successful response.
            If TheWebResponse.Headers.Get("valid") Is Nothing Then Throw New Exception("Unable to retrieve file: " & filename)
            Return StreamUtil.streamToByteArray(TheInputStream)
        Finally
            ' Closing the response also releases the stream it handed out, so it runs only after
            ' the bytes are copied.
            TheWebResponse.Close()
        End Try
    End Function

    Public Shared Sub setAccessControlToFolderorFile(ByVal filePath As String)
        ' Files and missing paths are skipped silently, and only existing directories get the
        ' rule.
        If (String.IsNullOrEmpty(filePath) = False AndAlso System.IO.Directory.Exists(filePath) = True) Then
            'Get a DirectorySecurity object that represents the 
            'current security settings.
            Dim dSecurity As System.Security.AccessControl.DirectorySecurity = System.IO.Directory.GetAccessControl(filePath)

            Log.logEvent("Set Modify access for local users to folder Common AppData\IxneLia")
            ' Add the FileSystemAccessRule to the security settings.
            Dim account As System.Security.Principal.SecurityIdentifier = New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)
            ' Modify rights go to the built-in Users group and are inherited by subfolders and
            ' files, because both ContainerInherit and ObjectInherit are set.
            Dim rule As System.Security.AccessControl.FileSystemAccessRule = New System.Security.AccessControl.FileSystemAccessRule(account, System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow)
            dSecurity.AddAccessRule(rule)

            ' Set the new access settings.
            Dim dInfo As New IO.DirectoryInfo(filePath)
            ' The rule added above only takes effect once it is written back here.
            dInfo.SetAccessControl(dSecurity)
        End If
    End Sub


End Class
