' A single form drives the standards download and install-script setup for either the 2016 or the
' 2018 data set, chosen by rad2016/rad2018. User choices flow from radio buttons and check boxes
' into myData2016/myData2018 and cmdOptions through FormCollect, and the matching config object
' then saves them. btnOK_Click runs FormCollect, then PerformDownload, then CreateScripts,
' stopping at the first failure. Many handlers cascade: changing a radio button or check box
' re-runs SetDefaultPaths, UpdateServer, EnableDisableExpress or SetExpressPath. Express mode
' locks paths to fixed defaults, and Advanced mode unlocks the FTP, script and extract-path
' controls.
Imports System.IO

Public Class frmMain

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ' MainStart is called before any control is filled from myData2016, myData2018 or the
        ' config objects read below.
        MainStart()

        pBar.Visible = False
        lblMessage.Text = ""

        ckSkipDownloadZip.Enabled = False
        ckSkipDownloadZip.Checked = False

        ' Setting these radio buttons can raise their CheckedChanged handlers during load, which
        ' run UpdateFTP, SetDefaultPaths and UpdateServer before the rest of this method finishes.
        rad2016.Checked = myData2016.IsSelectedCivil3DVersion
        rad2018.Checked = myData2018.IsSelectedCivil3DVersion
        ' Server or local mode is taken from whichever data set is currently selected, and the
        ' 2016 data set is the fallback when 2018 is not selected.
        If myData2018.IsSelectedCivil3DVersion Then
            radServer.Checked = myData2018.isServer
            radLocal.Checked = Not myData2018.isServer
        Else
            radServer.Checked = myData2016.isServer
            radLocal.Checked = Not myData2016.isServer
        End If

        ' The remove-maintenance option can be used only when the shortcut check reports it
        ' installed, and DisableForRun repeats this same test.
        ckRemoveMaint.Enabled = IsDalnoLio_Maintenance_2016_Shortcut_Installed()

        txtDownloadFile.Enabled = False
        txtDownloadPath.Enabled = False
        Me.Text = Me.Text & versionID
        lblMessage.Text = c3dMessage

        SetDefaultPaths()

        With cmdOptions
            .isAdmin = False
            .isAdvanced = False
            ' Silent runs always count as automatic.
            If .isSilent = True Then .isAutomatic = True
        End With

        If cmdOptions.isAdmin = True And cmdOptions.isAdvanced = True Then
            Me.Show()
        End If

    End Sub


    ''' <summary>
    ''' Fills the extract path, script name, FTP path and auto-update box from the selected data
    ''' set, and builds the status line comparing the latest available update with the last
    ''' installed update in Local mode or the last downloaded update in Server mode.
    ''' </summary>
    Public Sub SetDefaultPaths()

        Dim stringUpdateAvailable As String = ""
        Dim stringUpdateInstall As String = ""
        If rad2018.Checked = True Then
            txtExtractPath.Text = myData2018.ExtractPath
            txtInstallScript.Text = Path.GetFileName(myData2018.InstallScriptPath)
            txtDownloadPath.Text = myData2018.ftpPath
            ckAutoUpdate.Checked = myData2018.AutoUpdate

            ' DATE_MIN serves as the "no date recorded" marker, so the label shows "--/--/----"
            ' instead of a real date.
            If my2018Config.LatestUpdateAvailable = CDate(clsDalnoLio_Civil3D2018_Configuration.DATE_MIN) Then
                stringUpdateAvailable = "Date of latest update: " & "--/--/----"
            Else
                stringUpdateAvailable = "Date of latest update: " & my2018Config.LatestUpdateAvailable.ToShortDateString
            End If


            If radLocal.Checked Then
                If my2018Config.LastUpdateInstalled = CDate(clsDalnoLio_Civil3D2018_Configuration.DATE_MIN) Then
                    stringUpdateInstall = "Date of last installed update: " & "--/--/----"
                Else
                    stringUpdateInstall = "Date of last installed update: " & my2018Config.LastUpdateInstalled.ToShortDateString
                End If
            Else
                If my2018Config.LatestUpdateServer = CDate(clsDalnoLio_Civil3D2018_Configuration.DATE_MIN) Then
                    stringUpdateInstall = "Date of last downloaded update: " & "--/--/----"
                Else
                    stringUpdateInstall = "Date of last downloaded update: " & my2018Config.LatestUpdateServer.ToShortDateString
                End If
            End If

            lblMessage.Text = stringUpdateAvailable & "    <------>    " & stringUpdateInstall

            ' Only the short-date text is compared, so the time of day is ignored. An update
            ' available at 10:00 and one installed at 15:00 on the same day count as up to date.
            ' This comparison uses the installed date even in Server mode.
            myData2018.isUpToDate = StrComp(my2018Config.LatestUpdateAvailable.ToShortDateString, my2018Config.LastUpdateInstalled.ToShortDateString, CompareMethod.Text) = 0
        Else
            txtExtractPath.Text = myData2016.ExtractPath
            txtInstallScript.Text = Path.GetFileName(myData2016.InstallScriptPath)
            txtDownloadPath.Text = myData2016.ftpPath
            ckAutoUpdate.Checked = myData2016.AutoUpdate

            If my2016Config.LatestUpdateAvailable = CDate(clsDalnoLio_Civil3D2016_Configuration.DATE_MIN) Then
                stringUpdateAvailable = "Date of latest update: " & "--/--/----"
            Else
                stringUpdateAvailable = "Date of latest update: " & my2016Config.LatestUpdateAvailable.ToShortDateString
            End If


            If radLocal.Checked Then
                If my2016Config.LastUpdateInstalled = CDate(clsDalnoLio_Civil3D2016_Configuration.DATE_MIN) Then
                    stringUpdateInstall = "Date of last installed update: " & "--/--/----"
                Else
                    stringUpdateInstall = "Date of last installed update: " & my2016Config.LastUpdateInstalled.ToShortDateString
                End If
            Else
                If my2016Config.LatestUpdateServer = CDate(clsDalnoLio_Civil3D2016_Configuration.DATE_MIN) Then
                    stringUpdateInstall = "Date of last downloaded update: " & "--/--/----"
                Else
                    stringUpdateInstall = "Date of last downloaded update: " & my2016Config.LatestUpdateServer.ToShortDateString
                End If
            End If

            lblMessage.Text = stringUpdateAvailable & "    <------>    " & stringUpdateInstall

            ' Same comparison as the 2018 branch: equal short-date strings mark the data set as up
            ' to date.
            myData2016.isUpToDate = StrComp(my2016Config.LatestUpdateAvailable.ToShortDateString, my2016Config.LastUpdateInstalled.ToShortDateString, CompareMethod.Text) = 0
        End If

        ' The zip box is filled only when the file already exists in the extract folder. For
        ' example, extract path "C:\X" and download file ".../Std.zip" give "C:\X\Std.zip" if that
        ' file is present, and an empty box otherwise.
        Dim sZip As String = ""
        If txtDownloadFile.Text.Length > 0 Then
            sZip = Path.Combine(txtExtractPath.Text, Path.GetFileName(txtDownloadFile.Text))
            If Not File.Exists(sZip) Then
                sZip = ""
            End If
        End If
        txtZipFile.Text = sZip

    End Sub


    ''' <summary>
    ''' Resets the download path and file name from the selected data set, clears the zip list, and
    ''' asks ListFTPFiles to list the server contents into the matching zipLists. Its first argument
    ''' is true for 2018.
    ''' </summary>
    Private Sub UpdateFTP()

        Dim ftpPath As String
        Dim fName As String
        Dim zipLists As ftpLists
        If rad2018.Checked = True Then
            ftpPath = myData2018.ftpPath
            fName = myData2018.zipFilename
            zipLists = zipLists2018
        Else
            ftpPath = myData2016.ftpPath
            fName = myData2016.zipFilename
            zipLists = zipLists2016
        End If

        txtDownloadPath.Text = ftpPath
        txtDownloadFile.Text = Path.Combine(ftpPath, fName)

        listFTPZipFiles.Items.Clear()


        Dim sMessage As String = ListFTPFiles(rad2018.Checked, zipLists)

        ' SetFTPZipFileNames runs only when ListFTPFiles returns a non-empty message, and that
        ' message is then shown in the status label.
        If sMessage.Length > 0 Then
            SetFTPZipFileNames(zipLists)
        End If

        lblMessage.Text = sMessage

    End Sub

    ''' <summary>
    ''' Relists the FTP files for the selected version. Unlike UpdateFTP, it discards the returned
    ''' message and leaves the list box and path boxes as they are.
    ''' </summary>
    Private Sub GetFTPList()
        If rad2018.Checked = True Then
            ListFTPFiles(True, zipLists2018)
        Else
            ListFTPFiles(False, zipLists2016)
        End If
    End Sub

    Private Sub txtDownloadPath_LostFocus(sender As Object, e As EventArgs) Handles txtDownloadPath.LostFocus
        GetFTPList()
    End Sub


    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        GetFTPList()
    End Sub
    ''' <summary>
    ''' Server mode disables the auto-update box and enables the install-script group, while Local
    ''' mode does the reverse. The paths and status line are then rebuilt for the new mode.
    ''' </summary>
    Private Sub UpdateServer()
        If radServer.Checked = True Then
            ckAutoUpdate.Enabled = False
            grpInstallScripts.Enabled = True
        Else
            ckAutoUpdate.Enabled = True
            grpInstallScripts.Enabled = False
        End If

        SetDefaultPaths()
        SetExpressPath()

    End Sub
    Private Sub radServer_CheckedChanged(sender As Object, e As EventArgs) Handles radServer.CheckedChanged

        UpdateServer()
    End Sub

    Private Sub radLocal_CheckedChanged(sender As Object, e As EventArgs) Handles radLocal.CheckedChanged
        ' Switching to Local forces auto-update and Express mode and turns off skip-download. It
        ' also marks the selected data set to auto-update and download again.
        If radLocal.Checked = True Then
            ckAutoUpdate.Checked = True
            ckAutoUpdate.Enabled = True

            radExpress.Checked = True
            ckSkipDownloadZip.Checked = False
            If rad2018.Checked = True Then
                With myData2018
                    .AutoUpdate = True
                    .ReDownload = True
                End With
            Else
                With myData2016
                    .AutoUpdate = True
                    .ReDownload = True
                End With
            End If

        End If

        ' UpdateServer runs whether this button became checked or unchecked.
        UpdateServer()

    End Sub

    Private Sub ckInstallScripts_CheckedChanged(sender As Object, e As EventArgs)
        UpdateServer()

    End Sub

    Private Sub listFTPZipFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listFTPZipFiles.SelectedIndexChanged

        ' Builds the download file from the current download path plus the list entry that was
        ' picked.
        txtDownloadFile.Text = Path.Combine(txtDownloadPath.Text, listFTPZipFiles.Text)

    End Sub


    ''' <summary>
    ''' Passing True locks every input control for the duration of a run. Passing False unlocks them
    ''' again.
    ''' </summary>
    Private Sub DisableForRun(bValue As Boolean)

        btnOK.Enabled = Not bValue
        btnExit.Enabled = Not bValue

        grpCivil3D.Enabled = Not bValue
        grpDeploymentType.Enabled = Not bValue
        grpUserMode.Enabled = Not bValue

        grpFTPDownload.Enabled = Not bValue
        grpInstallScripts.Enabled = Not bValue

        lblStandardsPath.Enabled = Not bValue
        txtExtractPath.Enabled = Not bValue
        btnStandardsBrowse.Enabled = Not bValue

        ckSkipDownloadZip.Enabled = Not bValue
        ckForceDownload.Enabled = Not bValue
        btnZipFile.Enabled = Not bValue
        txtZipFile.Enabled = Not bValue
        btnPatch.Enabled = Not bValue


        ' On unlock, the remove-maintenance box is re-enabled only if the shortcut is installed,
        ' matching the rule used at load.
        If bValue Then
            ckRemoveMaint.Enabled = False
        Else
            ckRemoveMaint.Enabled = IsDalnoLio_Maintenance_2016_Shortcut_Installed()
        End If

        ' The blanket enable above also turns on the FTP, script and extract-path controls.
        ' EnableDisableExpress must run afterwards to lock them again in Express mode.
        If Not bValue Then
            EnableDisableExpress()
        End If

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' Nothing is locked or downloaded unless every input passes validation and the data sets
        ' have been saved.
        If FormCollect() = False Then Exit Sub

        DisableForRun(True)
        pBar.Visible = True
        Me.Cursor = Cursors.WaitCursor

        Dim bSuccess As Boolean = True

        If rad2018.Checked Then
            bSuccess = PerformDownload(rad2018.Checked, zipLists2018)
        Else
            bSuccess = PerformDownload(rad2018.Checked, zipLists2016)
        End If

        ' Scripts are created only after a successful download. On any failure the message set by
        ' the failing step stays on the label.
        If bSuccess Then
            bSuccess = CreateScripts()
        End If

        If bSuccess Then
            lblMessage.Text = ""
        End If

        DisableForRun(False)
        pBar.Visible = False
        Me.Cursor = Cursors.Arrow

    End Sub

    Private Sub EndDownload()
        Me.Cursor = Cursors.Arrow
        pBar.Visible = False
        DisableForRun(False)
    End Sub


    ''' <summary>
    ''' Validates the form, copies the choices into cmdOptions and the selected data set, saves them
    ''' through the config object, and returns False with a reason on the label when anything is
    ''' missing or throws.
    ''' </summary>
    Private Function FormCollect() As Boolean
        myData2018.IsSelectedCivil3DVersion = rad2018.Checked
        myData2016.IsSelectedCivil3DVersion = rad2016.Checked

        ' An empty zip box gets a default: the extract folder plus the download name, or just the
        ' extract folder when there is no download name.
        If txtZipFile.Text.Length = 0 Then
            If txtDownloadFile.Text.Length > 0 Then
                txtZipFile.Text = Path.Combine(txtExtractPath.Text, Path.GetFileName(txtDownloadFile.Text))
            Else
                txtZipFile.Text = txtExtractPath.Text
            End If
        End If

        ' With skip-download, only an existing local zip is required. Otherwise a download file
        ' and an FTP path must both be given.
        If ckSkipDownloadZip.Checked Then
            If File.Exists(txtZipFile.Text) = False Then
                lblMessage.Text = "Zip Filename not found"
                Return False
            End If

        Else
            If txtDownloadFile.Text.Length = 0 Then
                lblMessage.Text = "No Download Filename entered"
                Return False
            End If

            If txtDownloadPath.Text.Length = 0 Then
                lblMessage.Text = "No FTP Path entered"
                Return False
            End If

        End If

        If txtExtractPath.Text.Length = 0 Then
            lblMessage.Text = "No Extract Path entered"
            Return False
        End If


        If txtInstallScript.Text.Length = 0 Then
            lblMessage.Text = "No Install Script entered"
            Return False
        End If

        With cmdOptions
            ' A checked remove-maintenance box counts only while it is enabled, so a stale check
            ' left on a disabled box is ignored.
            .RemoveMaintenance = ckRemoveMaint.Checked And ckRemoveMaint.Enabled
            .isServer = radServer.Checked
            .isExpress = radExpress.Checked
            .isAdvanced = radAdvanced.Checked
            .ForceDownload = ckForceDownload.Checked
            .isAutomatic = ckAutoUpdate.Checked

        End With

        ' These values go to the per-user Visual Basic settings store through SaveSetting, and
        ' each is written as "True" or "False".
        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "IsCivil3D2018", myData2018.IsSelectedCivil3DVersion.ToString)
        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "IsCivil3D2016", myData2016.IsSelectedCivil3DVersion.ToString)

        Try


            If myData2018.IsSelectedCivil3DVersion = True Then
                With myData2018
                    .createScript = True
                    .ftpPath = txtDownloadPath.Text
                    .ExtractPath = txtExtractPath.Text
                    .DownloadPath = txtDownloadFile.Text
                    .SourceFilename = txtDownloadFile.Text

                    .skipDownload = ckSkipDownloadZip.Checked
                    ' With skip-download, zipFilename holds the full local path of the chosen zip,
                    ' not just a name. Otherwise the destination is the extract folder plus the
                    ' downloaded name. For example, "C:\DalnoLio\Downloads\C3D 2018" and
                    ' ".../Standards.zip" give "C:\DalnoLio\Downloads\C3D 2018\Standards.zip".
                    If .skipDownload Then
                        .DestinationFilename = txtZipFile.Text
                        .zipFilename = txtZipFile.Text
                    Else
                        .zipFilename = Path.GetFileName(txtDownloadFile.Text)
                        .DestinationFilename = Path.Combine(.ExtractPath, .zipFilename)
                    End If

                    .InstallScriptPath = txtInstallScript.Text
                    .isServer = radServer.Checked

                End With

                ' The selected data set is handed to its config object before SaveDownloadDefaults
                ' runs, so the defaults that get saved include the values just collected.
                my2018Config.Download = myData2018
                my2018Config.SaveDownloadDefaults()

            Else
                ' In the 2016 branch, zipFilename always stays the bare downloaded name, and only
                ' DestinationFilename switches to the chosen local zip when skip-download is set.
                With myData2016
                    .createScript = True
                    .ftpPath = txtDownloadPath.Text
                    .ExtractPath = txtExtractPath.Text
                    .zipFilename = Path.GetFileName(txtDownloadFile.Text)
                    .DownloadPath = txtDownloadFile.Text
                    .SourceFilename = txtDownloadFile.Text
                    .DestinationFilename = Path.Combine(.ExtractPath, .zipFilename)

                    .InstallScriptPath = txtInstallScript.Text
                    .isServer = radServer.Checked
                    .skipDownload = ckSkipDownloadZip.Checked
                    If .skipDownload Then
                        .DestinationFilename = txtZipFile.Text
                    Else
                        .DestinationFilename = Path.Combine(.ExtractPath, .zipFilename)
                    End If
                End With

                my2016Config.Download = myData2016
                my2016Config.SaveDownloadDefaults()

            End If
            ' Shares the status label and progress bar through myLabel and mypBar. This is set on
            ' every successful collect, before btnOK_Click starts the download.
            myLabel = lblMessage
            mypBar = pBar

            lblMessage.Text = ""

            Return True


        Catch ex As Exception
            lblMessage.Text = "Exception: " & ex.Message
            Return False

        End Try


    End Function


    ''' <summary>
    ''' Opens the folder picker at the current extract path and changes it only when the user
    ''' confirms with OK.
    ''' </summary>
    Private Sub BrowseFolder()

        With Me.FolderBrowserDialog1

            .ShowNewFolderButton = False
            .SelectedPath = txtExtractPath.Text
            .ShowNewFolderButton = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                txtExtractPath.Text = .SelectedPath
            End If

        End With

    End Sub

    Private Sub btnInstallScript_Click(sender As Object, e As EventArgs)
        ' Starts in the folder of the current script path, and batch files are listed as the first
        ' filter.
        With SaveFileDialog1
            .Title = "Install Script file name"
            .InitialDirectory = Path.GetDirectoryName(txtInstallScript.Text)
            .FileName = Path.GetFileName(txtInstallScript.Text)
            .Filter = "Batch files (*.bat)|*.bat|All files (*.*)|*.*"
            .FilterIndex = 1
            If .ShowDialog() = DialogResult.OK Then
                txtInstallScript.Text = .FileName
            End If
        End With

    End Sub

    Private Sub btnWhatsNew_Click(sender As Object, e As EventArgs) Handles btnWhatsNew.Click

        ' Picks a release-notes page for the selected version and opens it through clsWebZip,
        ' which the Using block disposes afterwards.
        Dim sWebPath As String = ""
        If rad2018.Checked Then
            sWebPath = "http://www.c3dkb.example/Content/c3d/c3d-vrsn/18/18-what-new.htm"
        Else
            sWebPath = "http://www.c3dkb.example/Content/c3d/c3d-vrsn/16/16-what-new.htm"

        End If

        If sWebPath.Length > 0 Then
            Using myWebBrowser As New clsWebZip
                myWebBrowser.OpenURL(sWebPath)
            End Using
        End If
    End Sub

    Private Sub btnStandardsBrowse_Click(sender As Object, e As EventArgs) Handles btnStandardsBrowse.Click
        BrowseFolder()

    End Sub


    Private Sub txtExtractPath_TextChanged(sender As Object, e As EventArgs) Handles txtExtractPath.TextChanged
        EnableDownloadCheck()

    End Sub

    Private Sub txtDownloadFile_TextChanged(sender As Object, e As EventArgs) Handles txtDownloadFile.TextChanged
        EnableDownloadCheck()

    End Sub

    ''' <summary>
    ''' Express mode always forces skip-download off and locks it. The zip box and its browse button
    ''' follow whatever enabled state the skip-download box ends up with.
    ''' </summary>
    Private Sub EnableDownloadCheck()

        If radExpress.Checked = True Then
            ckSkipDownloadZip.Enabled = False
            ckSkipDownloadZip.Checked = False
        Else
            ckSkipDownloadZip.Enabled = True
        End If

        txtZipFile.Enabled = ckSkipDownloadZip.Enabled
        btnZipFile.Enabled = ckSkipDownloadZip.Enabled

    End Sub


    Private Sub radExpress_CheckedChanged(sender As Object, e As EventArgs) Handles radExpress.CheckedChanged

        EnableDisableExpress()

    End Sub

    Private Sub radAdvanced_CheckedChanged(sender As Object, e As EventArgs) Handles radAdvanced.CheckedChanged

        EnableDisableExpress()

    End Sub

    ''' <summary>
    ''' Every Advanced-only control follows radAdvanced. The download file and path boxes stay
    ''' read-only in both modes, because UpdateFTP and the list selection fill them.
    ''' </summary>
    Private Sub EnableDisableExpress()

        grpFTPDownload.Enabled = radAdvanced.Checked
        grpInstallScripts.Enabled = radAdvanced.Checked
        lblStandardsPath.Enabled = radAdvanced.Checked
        txtExtractPath.Enabled = radAdvanced.Checked
        btnStandardsBrowse.Enabled = radAdvanced.Checked
        EnableDownloadCheck()

        txtDownloadFile.Enabled = False
        txtDownloadPath.Enabled = False

        SetExpressPath()

    End Sub

    ''' <summary>
    ''' Express in Local mode pins the extract folder to a fixed per-version default and forces
    ''' auto-update. Other combinations leave the current path alone.
    ''' </summary>
    Private Sub SetExpressPath()
        If radExpress.Checked = True And radLocal.Checked = True Then
            ckAutoUpdate.Checked = True

            If rad2018.Checked Then
                txtExtractPath.Text = "C:\DalnoLio\Downloads\C3D 2018"
            Else
                txtExtractPath.Text = "C:\DalnoLio\Downloads\C3D 2016"
            End If
        End If


    End Sub


    Private Sub ckAutoUpdate_CheckedChanged(sender As Object, e As EventArgs) Handles ckAutoUpdate.CheckedChanged
        ' Auto-update in Local mode selects Express, and any other combination selects Advanced.
        ' The Express and Advanced handlers then reapply the control locks, and SetExpressPath may
        ' set this box again.
        If ckAutoUpdate.Checked = True And radLocal.Checked = True Then
            radExpress.Checked = True
        Else
            radAdvanced.Checked = True
        End If

        txtDownloadFile.Enabled = False
        txtDownloadPath.Enabled = False
        SetExpressPath()

    End Sub


    Private Sub btnPatch_Click(sender As Object, e As EventArgs) Handles btnPatch.Click

        Dim fName As String = ""

        Using fileDialogs As New clsFormDialogs
            fName = fileDialogs.OpenFile(OpenFileDialog1, txtExtractPath.Text)
        End Using

        ' An empty name from the open-file dialog means nothing was picked, so no patch is
        ' applied.
        If fName.Length > 0 Then
            ApplyPatch(fName)
        End If

    End Sub


    ''' <summary>
    ''' Shows a splash with a four-step progress bar while it restores the selected version and
    ''' server mode, rebuilds the paths and relists the FTP files. The splash is disposed at the
    ''' end.
    ''' </summary>
    Private Sub ReSplash()
        Dim fSplashForm As New frmSplash
        Dim splashDialogs As New clsFormDialogs

        With fSplashForm
            .lblMessage.Text = "Initializing FTP Connection"
            Call splashDialogs.ProgressBarSetup(.pBar, 0, 4, 1, Nothing, "")
            .Show()
        End With
        splashDialogs.ProgressBarUpdate(fSplashForm.pBar, Nothing, "")
        splashDialogs.ProgressBarUpdate(fSplashForm.pBar, Nothing, "")

        If myData2018.IsSelectedCivil3DVersion Then
            ' The release-notes download target is the TEMP folder joined with the version's base
            ' name.
            myAppSettings_2018.WhatsNewDownload = Path.Combine(Environ("TEMP"), myAppSettings_2018.WhatsNewBase)
            rad2018.Checked = True
            radServer.Checked = myData2018.isServer
            radLocal.Checked = Not myData2018.isServer
            myData2018.createScript = True

        Else
            myAppSettings_2016.WhatsNewDownload = Path.Combine(Environ("TEMP"), myAppSettings_2016.WhatsNewBase)
            rad2016.Checked = True
            radServer.Checked = myData2016.isServer
            radLocal.Checked = Not myData2016.isServer
            myData2016.createScript = True

        End If

        SetDefaultPaths()


        splashDialogs.ProgressBarUpdate(fSplashForm.pBar, Nothing, "")
        GetFTPList()
        splashDialogs.ProgressBarUpdate(fSplashForm.pBar, Nothing, "")
        txtDownloadFile.Enabled = False
        txtDownloadPath.Enabled = False

        fSplashForm.Dispose()

    End Sub

    Private Sub btnZipFile_Click(sender As Object, e As EventArgs) Handles btnZipFile.Click


        Using fileDialogs As New clsFormDialogs

            ' The zip picker starts in the extract folder, and a cancelled or empty choice leaves
            ' the zip box unchanged.
            Dim sfName As String = fileDialogs.OpenZipFile(OpenFileDialog1, txtExtractPath.Text)
            If sfName.Length > 0 Then
                txtZipFile.Text = sfName

            End If
        End Using

    End Sub

    Private Sub frmMain_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Try
            ' Also closes the default frmExpress instance, and any exception from that is ignored
            ' so this form still closes.
            My.Forms.frmExpress.Close()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub rad2018_CheckedChanged(sender As Object, e As EventArgs) Handles rad2018.CheckedChanged
        ' UpdateFTP runs first so that txtDownloadFile already holds the new version's name when
        ' SetDefaultPaths checks for an existing local zip.
        UpdateFTP()

        SetDefaultPaths()

    End Sub

    Private Sub rad2016_CheckedChanged(sender As Object, e As EventArgs) Handles rad2016.CheckedChanged
        UpdateFTP()

        SetDefaultPaths()
    End Sub
End Class
