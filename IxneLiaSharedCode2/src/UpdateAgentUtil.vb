Imports System.IO
Imports System.Xml


Public Class UpdateAgentUtil

    Protected Shared applicationVersion As String
    ''' <summary>
    ''' Computed once when the class loads; every XML version file is read and written under this
    ''' folder, so changing it redirects them all.
    ''' </summary>
    Public Shared VersionInfoPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\IxneLia\ApplicationVersion"

    ''' <summary>
    ''' Filled by getInstalledPackage from the Name, Path and Version attributes.
    ''' </summary>
    Public Class Package
        '''The Package Title
        Public Name As String

        ''' The INstallation path of the Package
        Public Path As String

        '''The Version of the Package
        Public Vesion As String
    End Class
    ''' <summary>
    ''' Written by CreateNewVersionInfoFile as the FromDir and ToDir attributes of one ItemN
    ''' element.
    ''' </summary>
    Public Class PostAction
        ''' The Directory which has to be copied from
        Public FromDir As String

        ''' The To Directory
        Public ToDir As String
    End Class
    Public Enum UpdateType
        ''' <summary>
        ''' Undefined is the zero value, so an unset UpdateType reads as Undefined.
        ''' </summary>
        Undefined = 0
        Manual
        Automatic
    End Enum


    Public Shared ReadOnly Property AppVersion() As String


        Get

            applicationVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart
            Return applicationVersion
        End Get

    End Property
    Private Shared _webConnTimeOut As Integer = 30000

    ''' <summary>
    ''' Milliseconds, shared by every getFile call; the default 30000 is 30 seconds.
    ''' </summary>
    Public Shared Property WebConnTimeOut() As Integer
        Get
            Return _webConnTimeOut
        End Get
        Set(ByVal value As Integer)
            _webConnTimeOut = value
        End Set
    End Property

    Public Shared Function updateUpdateAgentFromApp() As Boolean

        Return False
    End Function

    '''Returns a boolean indicating whether an update to the currently
    '''running application is available.
    Public Shared Function isPatchAvailable(ByVal appTitle As String, ByVal installedVersion As String, ByVal serverURI As String) As Boolean

        Dim patches As List(Of String) = getPatchList(appTitle, serverURI)
        For Each patch As Object In patches
            ' Any higher entry anywhere in the list is enough; unlike isPatchNeeded, a higher
            ' major version counts here. Every line must be a three-part version for
            ' calculateLong.
            If calculateLong(installedVersion) < calculateLong(patch) Then
                Return True
            End If
        Next
        Return False
    End Function

    '''Returns a list containing the available update versions for
    '''the application with the given title.
    Public Shared Function getPatchList(ByRef appTitle As String, ByVal serverURI As String) As List(Of String)

        Return getList(New MemoryStream(getFile(appTitle & ".txt", serverURI)))

    End Function

    '''Gets the named file as a bytearray from the application distribution server.
    Public Shared Function getFile(ByVal filename As String, ByVal serverURI As String) As Byte()

        ' serverURI is joined directly before cluster.jsp, so it must end with a slash.
        Return FileUtil.GetFileFromWeb(serverURI & "cluster.jsp?appComponent=updateAgent&file=" & filename, _webConnTimeOut)

    End Function

    Public Shared Function getList(ByVal stream As Stream) As List(Of String)
        Dim list As New List(Of String)
        ' ASCII decoding turns any byte above 127 into '?'.
        Dim br As New StreamReader(stream, System.Text.ASCIIEncoding.ASCII)
        ' Reading always starts at the beginning whatever the stream's position, so the stream
        ' must be seekable. Closing the reader also closes the stream.
        br.BaseStream.Seek(0, SeekOrigin.Begin)
        ' A trailing newline adds no empty entry; an empty stream gives an empty list.
        While br.Peek > -1
            list.Add(br.ReadLine)
        End While
        br.Close()
        Return list
    End Function

    ''' <summary>
    ''' Same reading as getList; the VB Collection returned is indexed from 1.
    ''' </summary>
    Public Shared Function getCollection(ByVal stream As Stream) As Collection
        Dim list As New Collection
        Dim br As New StreamReader(stream, System.Text.ASCIIEncoding.ASCII)
        br.BaseStream.Seek(0, SeekOrigin.Begin)
        While br.Peek > -1
            list.Add(br.ReadLine)
        End While
        br.Close()
        Return list
    End Function

    ''' <summary>
    ''' Same reading as getList, returned as an untyped ArrayList.
    ''' </summary>
    Public Shared Function getArrayList(ByVal stream As Stream) As ArrayList
        Dim list As New ArrayList
        Dim br As New StreamReader(stream, System.Text.ASCIIEncoding.ASCII)
        br.BaseStream.Seek(0, SeekOrigin.Begin)
        While br.Peek > -1
            list.Add(br.ReadLine)
        End While
        br.Close()
        Return list
    End Function

    'Register VersionInfo in SystemRegistary:-
    '1. Insert a Folder under  "HKEY_LOCAL_MACHINE\SOFTWARE\IxneLia" with the "AppTitle" (ex):- <Transcription-TouchType>
    '2. Under  "<AppTitle> is <Version> check
    'a) Version: " is a string value having current version.
    'b) Directory: is a string value having current dirctory of installed Packages.
    Public Shared Sub registerVersion(ByVal applicationName As String, ByVal applicationVersion As String)
        ' This key path must match getInstallationVersion and getInstallationDirectory.
        RegistryUtil.SetValue("SOFTWARE\IxneLia\" & applicationName & "\Installation", "Version", applicationVersion, RegistryUtil.AccessType.LocalMachine)

    End Sub

    ''' <summary>
    ''' This overload records version and directory in the registry; the five-argument overload
    ''' writes the XML file instead.
    ''' </summary>
    Public Shared Sub registerApplication(ByVal applicationName As String, ByVal applicationVersion As String)
        registerVersion(applicationName, applicationVersion)
        ' This is the location of the library holding this class, so Directory records its folder,
        ' not necessarily the calling program's.
        Dim applicationDirectory As String = Reflection.Assembly.GetExecutingAssembly.Location
        applicationDirectory = FileUtil.GetFilePath(applicationDirectory)
        RegistryUtil.SetValue("SOFTWARE\IxneLia\" & applicationName & "\Installation", "Directory", applicationDirectory, RegistryUtil.AccessType.LocalMachine)
    End Sub

    Public Shared Function getInstallationVersion(ByVal appTitle As String) As String
        Return RegistryUtil.GetValue("SOFTWARE\IxneLia\" & appTitle & "\Installation", "Version")
    End Function

    Public Shared Function getInstallationDirectory(ByVal appTitle As String) As String
        Return RegistryUtil.GetValue("SOFTWARE\IxneLia\" & appTitle & "\Installation", "Directory")
    End Function

    Public Shared Function isPatchNeeded(ByRef installedVersion As String, ByRef patchversion As String) As Boolean

        ' Both versions must contain a dot, or Substring gets a length of -1 and throws. A
        ' different major part always means no patch, so 1.2.0 against 2.0.0 returns False even
        ' though it is higher.
        Dim installedMajor As String = installedVersion.Substring(0, installedVersion.IndexOf("."))
        Dim patchMajor As String = patchversion.Substring(0, patchversion.IndexOf("."))
        If Not installedMajor.Equals(patchMajor) Then
            Return False
        End If

        Return calculateLong(installedVersion) < calculateLong(patchversion)
    End Function

    '''This is like casting, only you can cast to anything.
    '''In our case we want a comparable number. So if we 
    '''just cast 2.01.01 to a long, we'd have an error. So
    '''we change the values of the string to make them into an
    '''integer that is comparable. In our case, this can be
    '''done by multiplying the first part of the version by a 
    '''billion, the second part by a million and multiplying
    '''the third part by a thousand, then adding the first, second
    '''and third part.
    '''The code works by first seeing the position of the first '.'
    '''in the version string (versionString) and returning
    '''the numbers preceeding that (the numbers to its left). Then
    '''the numbers to its left are transformed into a long 
    '''(the first part of comparison) and multiplied by a billion.
    '''That's the reason for the left function.
    '''The mid function is to remove the first part of the version string
    '''containing the numbers that have been processed. So if the
    '''version string was 2.1.5 then that whole substring of 2.1. gets
    '''removed from the version string.
    '''This process is repeated until there are no more '.'s found.
    '''Then since there are no more periods, the entire remainder
    '''is used as the last part so it can be added to the total number
    '''in long form.
    Public Shared Function calculateLong(ByRef versionString As Object) As Long
        ' Needs at least two dots: with fewer, InStr returns 0 and Left gets a length of -1, which
        ' throws. The third part is added unscaled, so 2.1.5 gives 2,000,000,000 + 1,000,000 + 5 =
        ' 2,001,000,005.
        Dim positionOfFirstPeriod As Short
        Dim version As Object = versionString
        positionOfFirstPeriod = InStr(version, ".")
        Dim result As Long = 0
        result = 1000000000 * CDbl(Left(version, positionOfFirstPeriod - 1))
        version = Mid(version, positionOfFirstPeriod + 1)
        positionOfFirstPeriod = InStr(version, ".")
        result = result + 1000000 * CDbl(Left(version, positionOfFirstPeriod - 1))
        version = Mid(version, positionOfFirstPeriod + 1)
        result = result + CDbl(Left(version, Len(version)))
        Return result
    End Function
    ''' <summary>
    ''' Update Version of the Applicaion in xml:-
    ''' 1. Update the patchversion according to the packageName(Ex):- <Patchversion>1.0.1</Patchversion>
    ''' </summary>
    ''' <param name="packageName"></param>
    ''' <param name="patchversion"></param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateVersion(ByVal packageName As String, ByVal patchversion As String)
        Try
            Dim xDoc As New XmlDocument
            Dim xmlFile As String = Path.Combine(VersionInfoPath, packageName & ".xml")

            ' Load throws if the file is missing; every failure here is logged, then passed on to
            ' the caller.
            xDoc.Load(xmlFile)
            Log.logEvent("Updating version information...! Patch version is " & patchversion & ".")
            ' Modify the xml file(patchversion) of the specified Package in the "VersionInfoPath"(e.g:C:\ProgramData\IxneLia\ApplicationVersion) folder
            For Each content As XmlNode In xDoc.SelectNodes("//Package")
                ' Every Package node with this name is changed. A Package without a Name attribute
                ' throws before anything is written, leaving the file as it was.
                If content.Attributes("Name").Value = packageName Then
                    content.Attributes("Version").Value = patchversion
                End If
            Next
            'writing new info to the xml file
            Using xwriter As New XmlTextWriter(xmlFile, System.Text.Encoding.Unicode)
                ' The file is rewritten in UTF-16, whatever encoding it had.
                xDoc.WriteTo(xwriter)
            End Using
        Catch ex As Exception
            Log.logEvent("Error Occured while updating the Version at: " & packageName & " :- " & ex.Message)
            Throw
        End Try

    End Sub

    '''Creates a XML info file add Poatcopy add and Register is also done
    Public Shared Sub registerApplication(ByVal appTitle As String, ByVal patchversion As String, ByVal appPath As String, ByVal ServiceName As String, ByVal copyList As List(Of PostAction))

        Try
            'Create a xml file in  "VersionInfoPath"(e.g:C:\ProgramData\IxneLia\ApplicationVersion) Only once during Installation
            Dim xmlFile As String = Path.Combine(VersionInfoPath, appTitle & ".xml")
            ' ServiceName and copyList are not checked here. Any existing file is deleted first,
            ' so its old version and copy list are lost.
            If Not (String.IsNullOrEmpty(appTitle) OrElse String.IsNullOrEmpty(patchversion) OrElse String.IsNullOrEmpty(appPath)) Then
                If File.Exists(xmlFile) Then
                    File.Delete(xmlFile)
                End If
                ' If copyList is Nothing the new file is still written, without items, and the
                ' error is logged inside CreateNewVersionInfoFile.
                CreateNewVersionInfoFile(appTitle, patchversion, appPath, ServiceName, copyList)
            Else
                Log.logEvent("NotEnoughInformation:-Application Title: " & appTitle & "Application Version: " & patchversion & "Application Path: " & appPath)
            End If

        Catch ex As Exception
            Log.logEvent("Error Occured while register the Application: " & ex.Message)

        End Try

    End Sub
    Private Shared Sub CreateNewVersionInfoFile(ByVal appTitle As String, ByVal patchversion As String, ByVal appPath As String, ByVal ServiceName As String, ByVal copyList As List(Of PostAction))
        Dim xmlFile As String = Path.Combine(VersionInfoPath, appTitle & ".xml")
        ' Folder creation is outside the Try, so its failure reaches the caller's handler instead.
        If Not FileUtil.FolderExists(VersionInfoPath) Then
            Directory.CreateDirectory(VersionInfoPath)
        End If
        Try
            Using writer As New XmlTextWriter(xmlFile, Nothing)
                With writer
                    writer.Formatting = Formatting.Indented
                    writer.Indentation = 6
                    writer.Namespaces = False
                    .WriteStartDocument()
                    ' Layout: VersionInfo, Packages, Package with Name, Version and Path, Program
                    ' with Name and ServiceName, then PostAction and an empty CopyList.
                    .WriteStartElement("", "VersionInfo", "")

                    .WriteStartElement("", "Packages", "")
                    .WriteStartElement("", "Package", "")
                    .WriteAttributeString("Name", appTitle)
                    .WriteAttributeString("Version", patchversion)
                    .WriteAttributeString("Path", appPath)

                    .WriteStartElement("", "Program", "")
                    .WriteAttributeString("Name", appTitle)
                    .WriteAttributeString("ServiceName", ServiceName)

                    .WriteStartElement("", "PostAction", "")
                    .WriteStartElement("", "CopyList", "")
                    ' These five calls close CopyList, PostAction, Program, Package and Packages
                    ' in that order; a new element needs a matching end call.
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteEndElement()
                  
                    .Flush()


                End With
            End Using

            If copyList.Count > 0 Then
                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(xmlFile)
                ' The template written above has exactly one CopyList, so this loop body runs
                ' once.
                For Each content As XmlNode In xmlDoc.SelectNodes("//CopyList")
                    Dim index As Integer = 1
                    For Each item As PostAction In copyList
                        ' Items are named Item1, Item2 and so on in copyList order, so readers
                        ' must match the Item prefix, not one fixed name.
                        Dim PostNode As XmlElement = xmlDoc.CreateElement("Item" & index)
                        Dim FromDir As XmlAttribute = xmlDoc.CreateAttribute("FromDir")
                        FromDir.Value = item.FromDir
                        PostNode.Attributes.Append(FromDir)
                        Dim ToDir As XmlAttribute = xmlDoc.CreateAttribute("ToDir")
                        ToDir.Value = item.ToDir
                        PostNode.Attributes.Append(ToDir)
                        'Add the newly created Unit PostNode and its Elements under the Unit node.
                        content.AppendChild(PostNode)
                        index += 1
                        'writing new info to the xml file
                        Using xwriter As New XmlTextWriter(xmlFile, System.Text.Encoding.Unicode)
                            ' The file is rewritten in UTF-16 after each item; the last write
                            ' holds all of them. With an empty copyList the first write stands.
                            xmlDoc.WriteTo(xwriter)
                        End Using

                    Next
                Next
            End If
            Log.logEvent(appTitle & ".xml file created")

        Catch ex As Exception
            Log.logEvent("Error Occured while creating New Versioninfo.xml: " & ex.Message)
        Finally

        End Try
    End Sub

    Public Shared Function getInstalledPackage(ByVal packageName As String) As Package
        ' A Package is always returned; on a missing file or no matching node its fields stay
        ' Nothing, so callers should check Name.
        Dim installedPackage As New Package

        Try
            Dim xDoc As New XmlDocument
            Dim xmlFile As String = Path.Combine(VersionInfoPath, packageName & ".xml")

            xDoc.Load(xmlFile)
            'collecting information from the Package
            For Each content As XmlNode In xDoc.SelectNodes("//Package")
                ' If several nodes match, the last one wins.
                If content.Attributes("Name").Value = packageName Then
                    installedPackage.Name = content.Attributes("Name").Value
                    installedPackage.Path = content.Attributes("Path").Value
                    installedPackage.Vesion = content.Attributes("Version").Value
                End If
            Next


        Catch ex As Exception
            Log.logEvent("Error Occured while Register the Version: " & ex.Message)
        End Try

        Return installedPackage

    End Function

    '''Creates the IxneLia directory under CommonApplicationData.
    Public Shared Sub createIxneLiaDirInComAppData()

        ' VersionInfoPath lies under this folder.
        Dim ixneLiaFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IxneLia")
        If Not File.Exists(ixneLiaFolder) Then
            Directory.CreateDirectory(ixneLiaFolder)
            FileUtil.setAccessControlToFolderorFile(ixneLiaFolder)
        End If
    End Sub
End Class
