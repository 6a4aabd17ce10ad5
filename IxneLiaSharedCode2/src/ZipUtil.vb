' Wraps SharpZipLib to extract an archive to disk, swap the content of one entry in an archive
' file, read one entry from bytes or from a file, and gzip a byte array. Extraction, replacement
' and the byte-array lookup read entries one by one through ZipInputStream: after each
' GetNextEntry call the stream yields that entry's data, which StreamUtil copies out.
' replaceZipEntry builds the whole new archive in memory, then writes it over the original file
' with FileUtil.WriteFile.
Imports ICSharpCode.SharpZipLib

Public Class ZipUtil

    ''' <summary>
    ''' Entries are written beneath destinationDirectory and replace files of the same name; the
    ''' folders they lie in are created. Each copy reads the stream until that entry's data ends.
    ''' </summary>
    Public Shared Sub extractZipFile(ByVal zipFilename As String, _
     ByVal destinationDirectory As String)
        Dim instream As New Zip.ZipInputStream(New IO.FileStream(zipFilename, IO.FileMode.Open))
        Dim ze As Zip.ZipEntry = instream.GetNextEntry()

        While Not ze Is Nothing
            Dim entryPath As String
            Try
                ' getEntryPath throws IOException for names that resolve outside the destination;
                ' the Catch below closes the input and rethrows, which stops the extraction.
                entryPath = getEntryPath(destinationDirectory, ze.Name)
                ' Parent folders are created for every entry. For example, "docs/readme.txt"
                ' extracted to C:\out creates C:\out\docs, and a directory entry "docs/" creates
                ' C:\out\docs itself.
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(entryPath))
                If Not ze.IsDirectory Then
                    Dim fout As New IO.FileStream(entryPath, IO.FileMode.Create)
                    Try
                        StreamUtil.writeInToOut(instream, fout)
                    Finally
                        fout.Close()
                    End Try
                End If
            Catch
                instream.Close()
                Throw
            End Try
            ze = instream.GetNextEntry()
        End While
        instream.Close()
    End Sub

    ''' <summary>
    ''' An empty or null destination means the current directory.
    ''' </summary>
    Private Shared Function getEntryPath(ByVal destinationDirectory As String, ByVal entryName As String) As String
        Dim basePath As String
        If String.IsNullOrEmpty(destinationDirectory) Then
            basePath = IO.Directory.GetCurrentDirectory()
        Else
            basePath = IO.Path.GetFullPath(destinationDirectory)
        End If
        ' GetFullPath resolves "..", so the entry "..\x.txt" under C:\out becomes C:\x.txt and
        ' fails the prefix check below.
        Dim fullPath As String = IO.Path.GetFullPath(IO.Path.Combine(basePath, entryName))
        ' The trailing separator stops a sibling folder from matching: C:\outside\x begins with
        ' "C:\out" but not with "C:\out\".
        If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
            basePath &= IO.Path.DirectorySeparatorChar
        End If
        ' The comparison ignores case, matching how Windows compares paths.
        If Not fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New IO.IOException("Zip entry is outside the destination directory: " & entryName)
        End If
        Return fullPath
    End Function

    Public Shared Sub replaceZipEntry(ByVal zipFilename As String, ByVal entryName As String, ByVal entryBytes As Byte())
        ' Open the ZIP archive
        Dim zf As New Zip.ZipInputStream(New IO.FileStream(zipFilename, IO.FileMode.Open))
        ' The new archive is built in memory, so the original file is left untouched until every
        ' entry has been copied.
        Dim tempStream As New IO.MemoryStream()
        Dim outputStream As New Zip.ZipOutputStream(tempStream)
        ' A ZipEntry represents a file in the ZIP archive

        Try
            Dim ze As Zip.ZipEntry = zf.GetNextEntry()
            While Not ze Is Nothing
                ' Names must match exactly, including case. Every entry with that name gets
                ' entryBytes. If no entry matches, the archive is rewritten with no entry added.
                If ze.Name.Equals(entryName) Then
                    Dim newEntry As New Zip.ZipEntry(entryName)
                    outputStream.PutNextEntry(newEntry)
                    outputStream.Write(entryBytes, 0, entryBytes.Length)
                Else
                    ' Only the name carries over; other properties of ze are not copied to the new
                    ' entry.
                    Dim newEntry As New Zip.ZipEntry(ze.Name)
                    outputStream.PutNextEntry(newEntry)
                    StreamUtil.writeInToOut(zf, outputStream)
                End If
                ze = zf.GetNextEntry()
            End While
        Catch
            ' The archive file is released before rethrowing.
            zf.Close()
            Throw
        End Try
        ' Closing the ZipOutputStream finishes the archive before its bytes are read, and
        ' MemoryStream.ToArray still works after the stream is closed.
        outputStream.Close()
        zf.Close()

        Dim newZipBytes As Byte() = tempStream.ToArray()

        ' Overwrites the original archive with the rebuilt bytes.
        FileUtil.WriteFile(zipFilename, newZipBytes)
    End Sub

    Public Shared Function getZipEntry(ByRef zipBytes As Byte(), ByVal entryName As String) As Byte()

        Dim zipInputStream As New Zip.ZipInputStream(New IO.MemoryStream(zipBytes))
        Dim ze As Zip.ZipEntry = zipInputStream.GetNextEntry()
        Dim keepWorking As Boolean = True
        Dim foundEntry As Boolean = False
        ' Scans forward until the first entry whose name matches exactly, or until GetNextEntry
        ' returns Nothing at the end of the archive.
        While keepWorking
            If ze Is Nothing Then
                keepWorking = False
            ElseIf ze.Name.Equals(entryName) Then
                keepWorking = False
                foundEntry = True
            Else
                ze = zipInputStream.GetNextEntry()
            End If
        End While
        If Not foundEntry Then Return Nothing
        ' The stream is now positioned at the matched entry, so this reads that entry's data.
        Return StreamUtil.streamToByteArray(zipInputStream)
    End Function

    Public Shared Function getZipEntry(ByVal filename As String, ByVal entryName As String) As Byte()

        ' ZipFile finds the entry by name directly, without reading the entries that come before
        ' it.
        Dim zipFile As New Zip.ZipFile(filename)
        Dim zipEntry As Zip.ZipEntry = zipFile.GetEntry(entryName)
        If zipEntry Is Nothing Then
            zipFile.Close()
            Return Nothing
        End If

        Dim stream As IO.Stream = zipFile.GetInputStream(zipEntry)
        Dim fileReader As New IO.BinaryReader(stream)
        ' Reads the entry's recorded uncompressed Size; CInt throws OverflowException for a size
        ' above Integer.MaxValue.
        Dim result As Byte() = fileReader.ReadBytes(CInt(zipEntry.Size))

        fileReader.Close()
        stream.Close()
        zipFile.Close()
        Return result
    End Function

    Public Shared Function compress(ByVal bytes As Byte()) As Byte()
        Dim newStream As New IO.MemoryStream()
        Dim gzipStream As New GZip.GZipOutputStream(newStream)

        Dim originalStream As New IO.MemoryStream(bytes)
        StreamUtil.writeInToOut(originalStream, gzipStream)
        ' Closing writes out the rest of the gzip data before newStream is read, and ToArray works
        ' on the closed MemoryStream.
        gzipStream.Close()

        Return newStream.ToArray()
    End Function

End Class
