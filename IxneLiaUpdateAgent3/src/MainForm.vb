Imports System.IO

''' <summary>
''' Lists the applications registered under UpdateAgentUtil.VersionInfoPath with their patch
''' status, and installs the newest patch of each one that has one.
''' </summary>
Public Class MainForm

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Without that folder the list stays empty and no server is contacted.
        If Not FileUtil.FolderExists(UpdateAgentUtil.VersionInfoPath) Then Exit Sub
        ' The server address is read once and used for every application.
        Dim serverURI As String = Config.getSetting("UpdateAgent", "ServerURI")
        For Each xmlFile As String In Directory.GetFiles(UpdateAgentUtil.VersionInfoPath, "*.xml")
            ' Each XML file's name, without its extension, is taken as the application name to
            ' look up.
            Dim installed As UpdateAgentUtil.Package = UpdateAgentUtil.getInstalledPackage(Path.GetFileNameWithoutExtension(xmlFile))
            ' Packages whose Name is Nothing are left out of the list.
            If installed.Name IsNot Nothing Then
                Dim app As New App
                app.AppName = installed.Name
                app.AppVersion = installed.Vesion
                Try
                    ' If the server cannot be reached, the error is logged and PatchAvailable
                    ' keeps its default. The application is still listed.
                    app.PatchAvailable = UpdateAgentUtil.isPatchAvailable(app.AppName, app.AppVersion, serverURI)
                Catch ex As Exception
                    Log.logEvent("Unable to check for a patch of " & app.AppName & ": " & ex.Message)
                End Try
                AppList.Items.Add(app)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fetches "AppName-version.zip" for the highest version the server lists and extracts it into
    ''' the installed package's Path, then records that version.
    ''' </summary>
    Private Sub UpdateButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UpdateButton.Click
        Dim serverURI As String = Config.getSetting("UpdateAgent", "ServerURI")
        For Each app As App In AppList.Items
            If app.PatchAvailable Then
                Try
                    ' The search starts from the installed version, so only a higher version
                    ' replaces it. For example, with 1.0.0 installed and the list 1.0.0 and 1.0.2,
                    ' it picks 1.0.2.
                    Dim newest As String = app.AppVersion
                    For Each version As String In UpdateAgentUtil.getPatchList(app.AppName, serverURI)
                        If UpdateAgentUtil.calculateLong(version) > UpdateAgentUtil.calculateLong(newest) Then newest = version
                    Next
                    Dim zipFile As String = Path.GetTempFileName()
                    FileUtil.WriteFile(zipFile, UpdateAgentUtil.getFile(app.AppName & "-" & newest & ".zip", serverURI))
                    ZipUtil.extractZipFile(zipFile, UpdateAgentUtil.getInstalledPackage(app.AppName).Path)
                    File.Delete(zipFile)
                    ' The version is recorded only after extraction has returned. If an earlier
                    ' step throws, the recorded version stays as it was.
                    UpdateAgentUtil.UpdateVersion(app.AppName, newest)
                    app.AppVersion = newest
                    app.UpdateSuccesful = True
                    app.PatchAvailable = False
                Catch ex As Exception
                    Log.logEvent("Unable to update " & app.AppName & ": " & ex.Message)
                End Try
            End If
        Next
        ' This refreshes the label for the selected item, which may show a new version and updated
        ' flag.
        ShowStatus()
    End Sub

    Private Sub AppList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AppList.SelectedIndexChanged
        ShowStatus()
    End Sub

    Private Sub ShowStatus()
        Dim app As App = AppList.SelectedItem
        If app Is Nothing Then Exit Sub
        ' The Boolean values are joined into the text as True or False.
        StatusLabel.Text = "Version " & app.AppVersion & ", patch available: " & app.PatchAvailable & ", updated: " & app.UpdateSuccesful
    End Sub
End Class
