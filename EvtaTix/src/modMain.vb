' Drives startup for a downloader that handles a 2016 and a 2018 version side by side. MainStart
' runs once behind a splash progress bar. It loads each version's configuration and saved registry
' choices through LoadDefaults, merges command-line switches, optionally applies a patch file and
' lists the server zip files, then returns an error string that is empty on success. The
' configuration objects, DownloadData values and cmdOptions are module-level state that the
' routines here and the script module read and change. Settings live in the registry section used
' by GetSetting and SaveSetting, and a saved UpdateWaiting value makes the next start behave as an
' automatic download.
Imports System.IO
Imports System.Windows.Forms

Module modMain
    ''' <summary>
    ''' IsDownloaderRunning uses this as the process name to look for.
    ''' </summary>
    Private Const DOWNLOADER_EXE_NAME As String = APP_NAME
    Public Const APP_NAME As String = "DalnoLio Civil 3D Downloader"
    Public Const INSTALLER_PATH As String = "C:\DalnoLio\Stnd\Apps\DalnoLio Civil 3D Updater.exe"
    Public Const APP_EXTRACT_PATH As String = "C:\DalnoLio\Downloads\C3D Apps"
    Public Const APP_UNZIP_PATH As String = "C:\DalnoLio\Downloads\C3D Apps\Apps"
    Public Const INSTALLER_SOURCE As String = "C:\DalnoLio\Downloads\C3D Apps\Apps\DalnoLio Civil 3D Updater.exe"
    Public Const APP_ZIP_ID As String = "wisdotapps.zip"
    Public Const PATCH_FILENAME As String = "wisdotpatch.txt"
    ''' <summary>
    ''' Built from the TEMP environment variable when the module initializes, so it points into the
    ''' current user's temp folder.
    ''' </summary>
    Public PatchScript As String = Path.Combine(Environ("TEMP"), "DalnoLio Downloader Patch.bat")
    Public Const INIT_FILE As String = "C:\DalnoLio\Downloads\Initialize.txt"
    Public myAppSettings_2016 As ApplicationSettings
    Public myAppSettings_2018 As ApplicationSettings
    Public my2018Config As clsDalnoLio_Civil3D2018_Configuration
    Public my2016Config As clsDalnoLio_Civil3D2016_Configuration
    ''' <summary>
    ''' Working copies of each configuration's Download data: LoadDefaults fills them and
    ''' SaveDefaults hands them back to the configuration objects.
    ''' </summary>
    Public myData2018 As clsDalnoLio_Civil3D2018_Configuration.DownloadData
    Public myData2016 As clsDalnoLio_Civil3D2016_Configuration.DownloadData
    Public versionID As String
    Public c3dMessage As String
    Public myLabel As Label
    Public mypBar As ProgressBar
    ''' <summary>
    ''' Parsed switches; MainStart changes several of them after parsing, and BuildArgumentList
    ''' turns them back into updater arguments.
    ''' </summary>
    Public cmdOptions As clsCommandLine.CommandSwitches

    Public myDialogs As clsFormDialogs = Nothing

    ''' <summary>
    ''' Returns an empty string when startup finished, or a message to show; each early return
    ''' disposes the splash first so the form does not stay open.
    ''' </summary>
    Public Function MainStart() As String
        ' When the initialize file exists, the uninstaller next to this executable runs before any
        ' settings are loaded.
        If IO.File.Exists(INIT_FILE) Then
            Dim uninstallPath As String = Path.Combine(My.Application.Info.DirectoryPath, "DalnoLio Civil 3D Uninstaller.exe")
            Using mySC As New clsScriptFile
                Call mySC.RunScript(uninstallPath, "", False, True)
            End Using
        End If
        myDialogs = New clsFormDialogs()
        'Start Progress Dialog
        Dim splash As New frmSplash
        With splash
            ' The bar gets a range of 1 to 5 with step 1, and the ProgressBarUpdate calls below
            ' mark the stages of startup.
            Call myDialogs.ProgressBarSetup(.pBar, 1, 5, 1, .lblMessage, "Initializing Connection")
            .Show()
            ' Settings must be loaded before the switches are merged, because the hold and
            ' update-waiting checks below read myData2016 and myData2018.
            Call LoadDefaults()
            Call myDialogs.ProgressBarUpdate(splash.pBar, Nothing, "")
            Using myCL As New clsCommandLine
                cmdOptions = myCL.ParseCommandLine
            End Using
            ' The hold is on when a switch asks for it or either version has AutoUpdate off.
            cmdOptions.isUpdaterHold = cmdOptions.isUpdaterHold Or Not myData2018.AutoUpdate Or Not myData2016.AutoUpdate
            ' A pending update saved by CreateScriptFile overrides whatever switches were given,
            ' so the run continues that install; it also clears ResetSettings, so the reset below
            ' never wipes a pending update.
            If (myData2016.UpdateWaiting Or myData2018.UpdateWaiting) Then
                With cmdOptions
                    'clear command switches - treat as automatic download
                    .isAdmin = False
                    .isAdvanced = False
                    .isAutomatic = True
                    .isExpress = True
                    .ResetSettings = False
                    .updateRegistry = False
                    .ForceDownload = False

                    ' Only versions with a pending update are marked selected here; a version
                    ' already selected in the registry stays selected.
                    If myData2016.UpdateWaiting Then
                        myData2016.IsSelectedCivil3DVersion = True
                    End If
                    If myData2018.UpdateWaiting Then
                        myData2018.IsSelectedCivil3DVersion = True
                    End If
                End With
            End If
            ' After a reset the data is reloaded from the now empty registry section, so
            ' selections and UpdateWaiting fall back to false. The hold is recomputed from
            ' AutoUpdate alone, dropping any hold set by a switch.
            If cmdOptions.ResetSettings Then
                Call ResetAll()
                Call LoadDefaults()
                cmdOptions.isUpdaterHold = Not myData2018.AutoUpdate Or Not myData2016.AutoUpdate
            End If
            ' -Patch is applied as the Apply Patch button does, and -ExtractPath is where the
            ' selected versions extract in this run. -? leaves both Nothing.
            If Not String.IsNullOrEmpty(cmdOptions.patchPath) Then
                Dim patchMsg As String = ApplyPatch(cmdOptions.patchPath)
                ' A non-empty message means the patch was not applied; startup stops and returns
                ' it.
                If patchMsg.Length > 0 Then
                    splash.Dispose()
                    Return patchMsg
                End If
            End If
            If Not String.IsNullOrEmpty(cmdOptions.extractPath) Then
                If myData2016.IsSelectedCivil3DVersion Then myData2016.ExtractPath = cmdOptions.extractPath
                If myData2018.IsSelectedCivil3DVersion Then myData2018.ExtractPath = cmdOptions.extractPath
            End If

            ' Admin is assumed if it was requested, if the process is already elevated, or if
            ' elevation is possible; this must come before the check below.
            cmdOptions.isAdmin = cmdOptions.isAdmin Or clsAdminCheck.IsRunningAsAdmin() Or clsAdminCheck.CanElevateToAdmin()
            ' Example: switches were given, the run is neither admin nor advanced, and no -Version
            ' switch was passed, so the message is returned. Any one of admin, advanced or
            ' -Version lets startup continue.
            If cmdOptions.CommandSwitchesUsed _
                AndAlso (Not cmdOptions.isAdmin And Not cmdOptions.isAdvanced) AndAlso Not cmdOptions.RequiredVersion Then
                splash.Dispose()
                Return "-Version command switch required"
            End If
            Call myDialogs.ProgressBarUpdate(splash.pBar, Nothing, "")
            ' One object is reused, so each SetCivil3DVersion call must come right before the
            ' IsCivil3DInitialized result it targets is read.
            Dim my3DObj As clsDalnoLio_Civil3D = New clsDalnoLio_Civil3D
            Call my3DObj.SetCivil3DVersion(2016, clsDalnoLio_Civil3D.Civil3DProfile.DalnoLio)
            myData2016.isInitialized = my3DObj.IsCivil3DInitialized()
            Call my3DObj.SetCivil3DVersion(2018, clsDalnoLio_Civil3D.Civil3DProfile.DalnoLio)
            myData2018.isInitialized = my3DObj.IsCivil3DInitialized()

            Call myDialogs.ProgressBarUpdate(splash.pBar, Nothing, "")
            With myAppSettings_2016
                .WhatsNewBase = "c3d16-whatsnew.pdf"
                .WhatsNewDownload = Path.Combine(Environ("TEMP"), .WhatsNewBase)
            End With
            With myAppSettings_2018
                .WhatsNewBase = "c3d18-whatsnew.pdf"
                .WhatsNewDownload = Path.Combine(Environ("TEMP"), .WhatsNewBase)
            End With
            myData2018.createScript = True
            myData2016.createScript = True
            ' A selected version whose configuration reports it is not initialized forces silent
            ' off, and BuildArgumentList then omits -Silent.
            If myData2016.IsSelectedCivil3DVersion AndAlso (Not my2016Config.IsCivil3DInitialized()) Then
                cmdOptions.isSilent = False
            End If
            If myData2018.IsSelectedCivil3DVersion AndAlso (Not my2018Config.IsCivil3DInitialized()) Then
                cmdOptions.isSilent = False
            End If
            Call myDialogs.ProgressBarUpdate(splash.pBar, Nothing, "")
            ' The lists are created fresh before ListFTPFiles fills them, which also discards any
            ' lists from an earlier call.
            With zipLists2016
                .appZipList = New List(Of String)
                .stndZipList = New List(Of String)
            End With
            With zipLists2018
                .appZipList = New List(Of String)
                .stndZipList = New List(Of String)
            End With

            ' ListFTPFiles returns an empty string on success, and the file names are set only
            ' then. The 2016 listing's message is not kept, so only the 2018 message is returned
            ' at the end.
            If ListFTPFiles(False, zipLists2016).Length = 0 Then
                Call SetFTPZipFileNames(zipLists2016)
            End If
            Dim errListing As String = ListFTPFiles(True, zipLists2018)
            If errListing.Length = 0 Then
                Call SetFTPZipFileNames(zipLists2018)
            End If

            versionID = " - Version: " & My.Application.Info.Version.ToString
            ' CheckInstallDate phrases start with a space, giving text such as "C3D 2018 is not
            ' installed".
            c3dMessage = "C3D 2018 " & CheckInstallDate(True, True)
            c3dMessage &= " --- C3D 2016 " & CheckInstallDate(False, True)
            splash.Dispose()
            Return errListing
        End With
    End Function

    Public Sub LoadDefaults()
        'load defaults - both - initial setup
        my2018Config = New clsDalnoLio_Civil3D2018_Configuration
        myData2018 = my2018Config.Download
        With myData2018
            ' GetSetting returns a string that is converted to Boolean; a missing value falls back
            ' to "false".
            .IsSelectedCivil3DVersion = GetSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "IsCivil3D2018", "false")
            .UpdateWaiting = GetSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "UpdateWaiting_2018", "false")
            ' The source file name starts out as the configuration's download path.
            .SourceFilename = .DownloadPath
        End With
        my2016Config = New clsDalnoLio_Civil3D2016_Configuration
        myData2016 = my2016Config.Download
        With myData2016
            .IsSelectedCivil3DVersion = GetSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "IsCivil3D2016", "false")
            .UpdateWaiting = GetSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "UpdateWaiting_2016", "false")
            .SourceFilename = .DownloadPath
        End With
    End Sub

    Public Sub SaveDefaults()
        ' Only the selection flags are written here; SaveUpdateSettings stores UpdateWaiting
        ' separately.
        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "IsCivil3D2018", myData2018.IsSelectedCivil3DVersion.ToString)
        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "IsCivil3D2016", myData2016.IsSelectedCivil3DVersion.ToString)

        my2018Config.Download = myData2018
        my2016Config.Download = myData2016
    End Sub

    Public Sub SaveUpdateSettings2016()
        ' A waiting update is stored as "true". Otherwise the value is deleted, so LoadDefaults
        ' reads its "false" default, and the Catch covers a value that is already gone.
        If myData2016.UpdateWaiting Then
            SaveSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "UpdateWaiting_2016", "true")
        Else
            Try
                DeleteSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "UpdateWaiting_2016")
            Catch
                'setting previously cleared
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same rule as SaveUpdateSettings2016, applied to the 2018 value.
    ''' </summary>
    Public Sub SaveUpdateSettings2018()
        If myData2018.UpdateWaiting Then
            SaveSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "UpdateWaiting_2018", "true")
        Else
            Try
                DeleteSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "UpdateWaiting_2018")
            Catch
                'setting previously cleared
            End Try
        End If
    End Sub
    Public Sub SaveUpdateSettings()
        SaveUpdateSettings2016()
        SaveUpdateSettings2018()
    End Sub

    Public Sub ClearSettings()
        'clear object version as required
        If myData2016.IsSelectedCivil3DVersion Then
            my2016Config.ClearDownloadDefaults()
            myData2016 = my2016Config.Download
        End If
        If myData2018.IsSelectedCivil3DVersion Then
            my2018Config.ClearDownloadDefaults()
            myData2018 = my2018Config.Download
        End If
    End Sub

    ''' <summary>
    ''' Registry key names are case-insensitive, so the second call also removes the "DALNOLIO CIVIL
    ''' 3D SETTINGS" section used by GetSetting and SaveSetting. Each delete is tried separately so
    ''' a missing section does not stop the other.
    ''' </summary>
    Public Sub ResetAll()
        Try
            DeleteSetting(APP_NAME)
        Catch
            'ignore
        End Try
        Try
            DeleteSetting("DalnoLio Civil 3D Settings")
        Catch
            'ignore
        End Try
    End Sub

    ''' <summary>
    ''' What's New file for one version: WhatsNewBase is the file name and WhatsNewDownload is its
    ''' path in TEMP, and MainStart sets both.
    ''' </summary>
    Public Structure ApplicationSettings
        Public WhatsNewBase As String
        Public WhatsNewFTP As String
        Public WhatsNewDownload As String
    End Structure
    ''' <summary>
    ''' Builds a status phrase for one version and records its isUpToDate flag; asLocal chooses the
    ''' installed date rather than the server date for display.
    ''' </summary>
    Public Function CheckInstallDate(ByVal for2018 As Boolean, ByVal asLocal As Boolean, Optional ByRef strAvailable As String = "", Optional ByRef strInstalled As String = "") As String
        Dim message As String = ""
        Dim installDate As Date = Nothing
        Dim isUpToDate As Boolean
        Dim installed As Boolean
        Dim bundleInstalled As Boolean
        If for2018 Then
            installed = my2018Config.IsCivil3DInstalled()
            bundleInstalled = my2018Config.IsBundleInstalled()
            If asLocal Then
                installDate = my2018Config.LastUpdateInstalled
            Else
                installDate = my2018Config.LatestUpdateServer
            End If
            ' A version is up to date when the available and installed dates give the same short
            ' date string, so the time of day is ignored.
            myData2018.isUpToDate = StrComp(my2018Config.LatestUpdateAvailable.ToShortDateString, my2018Config.LastUpdateInstalled.ToShortDateString, vbTextCompare) = 0
            isUpToDate = myData2018.isUpToDate
        Else
            installed = my2016Config.IsCivil3DInstalled()
            bundleInstalled = my2016Config.IsBundleInstalled()
            If asLocal Then
                installDate = my2016Config.LastUpdateInstalled
            Else
                installDate = my2016Config.LatestUpdateServer
            End If
            myData2016.isUpToDate = StrComp(my2016Config.LatestUpdateAvailable.ToShortDateString, my2016Config.LastUpdateInstalled.ToShortDateString, vbTextCompare) = 0
            isUpToDate = myData2016.isUpToDate
        End If
        ' The first true case wins, so an up-to-date version reports that before the install
        ' checks are reached. Example: not up to date, installed, bundle missing gives " initial
        ' install ready for download".
        Select Case True
            Case isUpToDate
                message &= " is up to date (" & installDate.ToShortDateString & ")"
            Case Not installed
                message &= " is not installed"
            Case Not bundleInstalled
                message &= " initial install ready for download"
            Case Else
                message &= " new update ready for download"
        End Select
        Return message
    End Function
    ''' <summary>
    ''' Reads the PATCH section of an INI-style file and points the named version or versions at its
    ''' ftpPath; returns an empty string on success, otherwise a message.
    ''' </summary>
    Public Function ApplyPatch(ByVal PatchFilename As String) As String
        If Not IO.File.Exists(PatchFilename) Then
            Return "Patch file not found"
        End If
        Dim versionString As String
        Dim ftpPath As String
        Try
            Using pIni As New clsIniFile
                versionString = pIni.GetINIString(PatchFilename, "PATCH", "Civil3DVersion", "")
                ftpPath = pIni.GetINIString(PatchFilename, "PATCH", "ftpPath", "")
            End Using
        Catch ex As Exception
            Return "Exception reading patch file: " & ex.Message
        End Try
        ' The path is checked before the version, so a file with both values bad reports the FTP
        ' path.
        If ftpPath.Length = 0 Then
            Return "Invalid FTP path in patch file"
        End If
        ' Only the exact strings "2018", "2016" and "2016/2018" are accepted; any other value
        ' leaves every setting unchanged.
        Select Case versionString
            Case "2018"
                myData2018.ftpPath = ftpPath
                myData2018.isPatched = True
                ' The new path is set in memory and also passed to the configuration object
                ' through SaveFTPPath.
                my2018Config.SaveFTPPath(ftpPath)
            Case "2016"
                myData2016.ftpPath = ftpPath
                myData2016.isPatched = True
                my2016Config.SaveFTPPath(ftpPath)
            Case "2016/2018"
                myData2018.ftpPath = ftpPath
                myData2018.isPatched = True
                my2018Config.SaveFTPPath(ftpPath)
                myData2016.ftpPath = ftpPath
                myData2016.isPatched = True
                my2016Config.SaveFTPPath(ftpPath)
            Case Else
                Return "Invalid Civil 3D version specification in patch file"
        End Select
        Return ""
    End Function

    Public Function IsDalnoLio_Maintenance_2016_Shortcut_Installed() As Boolean
        Using myShortcut As New clsWindowsShortcuts
            ' The shortcut counts under either spelling of its name, with or without a space.
            Return (myShortcut.DesktopShortcutExists("DalnoLioMaintenance") Or (myShortcut.DesktopShortcutExists("DalnoLio Maintenance")))
        End Using
    End Function
    Public Function GetWhatsNew(ByVal ftpPath As String, ByVal WhatsNewFile As String) As Boolean
        Try
            ' An old file is removed first so the final Exists check reflects only this download;
            ' if it cannot be deleted, False is returned without downloading.
            If IO.File.Exists(WhatsNewFile) Then IO.File.Delete(WhatsNewFile)
        Catch ex As Exception
            Return False
        End Try
        Try
            Using mWeb As New clsWebZip
                Call mWeb.DownloadFile(ftpPath, WhatsNewFile)
            End Using
        Catch ex As Exception
            ' A failed download shows a message but does not return early, so the Exists check
            ' below then returns False.
            MsgBox("Error connecting to FTP server: check Path")
        End Try
        Return IO.File.Exists(WhatsNewFile)
    End Function
    Public Function IsDownloaderRunning() As Boolean
        Try
            ' More than one process with this name is needed, so a single running copy returns
            ' False.
            Return System.Diagnostics.Process.GetProcessesByName(DOWNLOADER_EXE_NAME).Count > 1
        Catch
            Return False
        End Try
    End Function
End Module
