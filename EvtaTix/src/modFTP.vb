''' <summary>
''' Downloads, unpacks and configures a standard package for one of two product years, 2016 or 2018,
''' chosen by a flag or by whether myData2018 is the selected version. ListFTPFiles fills an
''' ftpLists pair from an FTP directory listing or from defaults. SetFTPZipFileNames then picks the
''' last entry of each list. PerformDownload decides whether to download, only extract or reuse
''' existing files, using DownloadAndExtract, ExtractPackage and DownloadAndExtractPackage, and then
''' writes paths into that year's config object. Progress and errors go to the shared myLabel and
''' mypBar. DownloadPatchfile and ListFTPFiles return message strings; the other functions return
''' Booleans.
''' </summary>
Module modFTP
    ''' <summary>
    ''' Holds one year's candidate zip names and the chosen ones. In the FTP branch, appZipList
    ''' holds full paths (ftpPath combined with the name) while stndZipList holds bare names. The
    ''' lists start as Nothing and must be created before ListFTPFiles, which calls Clear on them.
    ''' </summary>
    Structure ftpLists
        Dim appZipList As List(Of String)
        Dim stndZipList As List(Of String)
        Dim appZipFile As String
        Dim stndZipFile As String
    End Structure

    ''' <summary>
    ''' Per-year instances; since ftpLists is a structure, passing one ByVal copies the fields but
    ''' still shares the same List objects.
    ''' </summary>
    Public zipLists2016 As ftpLists
    Public zipLists2018 As ftpLists

    ''' <summary>
    ''' Lists .ini files at the selected year's DownloadPath and keeps those whose names contain
    ''' that year. It downloads the last match in listing order to the TEMP folder and returns
    ''' ApplyPatch's result, otherwise a message. Example: a listing of a2016.ini, b2018.ini and
    ''' c2018.ini with 2018 selected gives patchIndex 1, so c2018.ini is used.
    ''' </summary>
    Public Function DownloadPatchfile() As String

        Dim ftpItems As New List(Of String)
        Dim patchList() As String = Nothing
        Dim patchIndex As Integer = -1
        Dim ftpFilename As String = ""
        Dim ftpPath As String = ""

        If myData2018.IsSelectedCivil3DVersion Then
            ftpPath = myData2018.DownloadPath
        Else
            ftpPath = myData2016.DownloadPath
        End If

        Try
            Using myWeb As New clsWebZip()

                ftpItems = myWeb.GetFTPDirectoryList(ftpPath, "", "", ".ini")
                ' Count+1 slots leaves room for every listed item; patchIndex starts at -1, so the
                ' first match lands at index 0.
                ReDim patchList(ftpItems.Count)

                For Each myItem As String In ftpItems
                    ftpFilename = myItem
                    If myData2018.IsSelectedCivil3DVersion Then
                        If InStr(ftpFilename, "2018") > 0 Then
                            patchIndex += 1
                            patchList(patchIndex) = ftpFilename
                        End If
                    Else
                        If InStr(ftpFilename, "2016") > 0 Then
                            patchIndex += 1
                            patchList(patchIndex) = ftpFilename
                        End If
                    End If
                Next

                ' A non-negative index means at least one year match was found, and
                ' patchList(patchIndex) is the last one.
                If patchIndex >= 0 Then
                    ftpFilename = patchList(patchIndex)
                    ReDim Preserve patchList(patchIndex)
                    Dim patchPath As String = IO.Path.Combine(Environ("TEMP"), ftpFilename)
                    ' The remote path is built with IO.Path.Combine, so the listing folder and
                    ' file name are joined with a backslash separator.
                    If myWeb.DownloadFile(IO.Path.Combine(ftpPath, ftpFilename), patchPath) Then
                        DownloadPatchfile = ApplyPatch(patchPath)
                    Else
                        DownloadPatchfile = "Unable to download patch file - " + ftpFilename
                    End If
                Else
                    DownloadPatchfile = "No Patch files available"
                End If
            End Using
        Catch ex As Exception
            ' Any exception from listing, downloading or ApplyPatch is returned as text rather
            ' than raised.
            DownloadPatchfile = "List FTP Patch .ini files Exception: " + ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Refills both lists for one year and returns an empty string on success or a message on
    ''' exception. Because zipLists is ByVal, the file-name fields are not sent back, but the shared
    ''' lists are.
    ''' </summary>
    Public Function ListFTPFiles(ByVal for2018 As Boolean, ByVal zipLists As ftpLists) As String
        Dim ftpPath As String

        If for2018 Then
            ftpPath = myData2018.ftpPath
        Else
            ftpPath = myData2016.ftpPath
        End If

        zipLists.appZipList.Clear()
        zipLists.stndZipList.Clear()

        ' The check is case-insensitive and matches "ftp" anywhere in the path, not only at its
        ' start; any other path uses the default single entries below.
        If InStr(ftpPath, "ftp", CompareMethod.Text) > 0 Then
            Dim ftpItems As New List(Of String)
            Dim ftpFileName As String = ""
            Try
                Using myWeb As New clsWebZip()
                    ftpItems = myWeb.GetFTPDirectoryList(ftpPath, "", "", ".zip")
                    For Each myItem As String In ftpItems
                        ftpFileName = myItem
                        ' The app check comes first, so an app zip whose name also contains the
                        ' year goes only into appZipList.
                        If InStr(ftpFileName, APP_ZIP_ID, CompareMethod.Text) > 0 Then
                            zipLists.appZipList.Add(IO.Path.Combine(ftpPath, ftpFileName))

                        ElseIf for2018 Then
                            If InStr(ftpFileName, "2018") > 0 Then
                                zipLists.stndZipList.Add(ftpFileName)
                            End If
                        Else
                            If InStr(ftpFileName, "2016") > 0 Then
                                zipLists.stndZipList.Add(ftpFileName)
                            End If
                        End If
                    Next
                End Using
            Catch ex As Exception
                ' On an exception the lists keep whatever was added before the failure.
                ListFTPFiles = "List FTP zip files Exception: " + ex.Message
                Exit Function
            End Try
        Else
            If for2018 Then
                ' Without FTP, the standard list gets the data object's zipFilename as is, and the
                ' app list gets ftpPath combined with APP_ZIP_ID used as a file name.
                zipLists.stndZipList.Add(myData2018.zipFilename)
                zipLists.appZipList.Add(IO.Path.Combine(myData2018.ftpPath, APP_ZIP_ID))
            Else
                zipLists.stndZipList.Add(myData2016.zipFilename)
                zipLists.appZipList.Add(IO.Path.Combine(myData2016.ftpPath, APP_ZIP_ID))
            End If
        End If

        ListFTPFiles = ""
    End Function

    ''' <summary>
    ''' ByRef so the chosen names reach the caller's structure. Each choice is the last list
    ''' element, or an empty string if the list is empty. Example: stndZipList of x2018a.zip and
    ''' x2018b.zip gives stndZipFile x2018b.zip.
    ''' </summary>
    Public Sub SetFTPZipFileNames(ByRef zipLists As ftpLists)

        If zipLists.stndZipList.Count > 0 Then
            zipLists.stndZipFile = zipLists.stndZipList(zipLists.stndZipList.Count - 1)
        Else
            zipLists.stndZipFile = ""
        End If

        If zipLists.appZipList.Count > 0 Then
            zipLists.appZipFile = zipLists.appZipList(zipLists.appZipList.Count - 1)
        Else
            zipLists.appZipFile = ""
        End If

    End Sub

    ''' <summary>
    ''' Resolves the skip flags for the chosen year and runs the matching download or extract step.
    ''' It then checks for a Stnd folder, copies the date file after a fresh extract and saves
    ''' settings. Returns True only if every step that ran succeeded.
    ''' </summary>
    Public Function PerformDownload(ByVal for2018 As Boolean, ByVal zipLists As ftpLists) As Boolean

        Dim success As Boolean = False

        Dim zipFilename As String = ""
        Dim unZipPath As String = ""
        Dim skipExtract As Boolean
        Dim skipDownload As Boolean

        If for2018 Then

            With myData2018
                ' Select Case True takes the first true case. ForceDownload clears UpdateWaiting
                ' and leaves the skip flags unchanged. Otherwise a waiting update sets both skip
                ' flags, so the existing download and extraction are reused.
                Select Case True
                    Case cmdOptions.ForceDownload
                        .UpdateWaiting = False
                    Case .UpdateWaiting
                        .skipDownload = True
                        .skipExtract = True
                    Case Else
                        'do nothing
                End Select

                ' regFilename lies in the extract folder and is written later by SaveRegistryFile;
                ' regFileRun is the same file name under the application path.
                .regFilename = System.IO.Path.Combine(.ExtractPath, "DalnoLio_C3D_2018_Install.reg")
                .regFileRun = System.IO.Path.Combine(clsDalnoLio_Civil3D2018_Configuration.DALNOLIO_APP_PATH, "DalnoLio_C3D_2018_Install.reg")
                zipFilename = .zipFilename
                unZipPath = .ExtractPath
                skipExtract = .skipExtract
                skipDownload = .skipDownload
            End With

        Else

            With myData2016
                ' Same flag resolution as the 2018 branch, applied to myData2016.
                Select Case True
                    Case cmdOptions.ForceDownload
                        .UpdateWaiting = False
                    Case .UpdateWaiting
                        .skipDownload = True
                        .skipExtract = True
                    Case Else
                        'do nothing
                End Select

                .regFilename = System.IO.Path.Combine(.ExtractPath, "DalnoLio_C3D_2016_Install.reg")
                .regFileRun = System.IO.Path.Combine(clsDalnoLio_Civil3D2016_Configuration.DALNOLIO_APP_PATH, "DalnoLio_C3D_2016_Install.reg")
                zipFilename = .zipFilename
                unZipPath = .ExtractPath
                skipExtract = .skipExtract
                skipDownload = .skipDownload
            End With

        End If

        ' First true case wins: a pending download runs DownloadAndExtract; otherwise a pending
        ' extract only unzips the local zipFilename. With both skipped, the existing files count
        ' as success.
        Select Case True
            Case Not skipDownload

                success = DownloadAndExtract(for2018, zipLists, zipFilename, myLabel, mypBar)

            Case Not skipExtract

                success = ExtractPackage(zipFilename, unZipPath, mypBar, myLabel)

            Case Else
                success = True

        End Select

        ' The zip must contain a Stnd folder at its root, because every config path saved below is
        ' built from ExtractPath\Stnd.
        If success AndAlso Not IO.Directory.Exists(IO.Path.Combine(unZipPath, "Stnd")) Then
            myLabel.Text = "UnZipped file structure does not start at Stnd folder level"
            success = False
        End If

        ' The date file is copied only when files were extracted in this run.
        If success And Not skipExtract Then
            success = CopyDateFile(for2018)
        End If

        If success Then

            myLabel.Text = "Saving Settings"

            myDialogs.ProgressBarSetup(mypBar, 0, 3, 1, Nothing, "")

            Try

                If for2018 Then
                    With my2018Config
                        ' UpdatePath is ExtractPath\Stnd, and each bundle, INI and date-file path
                        ' below is a fixed relative path under it.
                        .UpdatePath = IO.Path.Combine(myData2018.ExtractPath, "Stnd")
                        .BundleSourcePath = IO.Path.Combine(.UpdatePath, "C3D2018_Local\C3D2018_bundle\DalnoLio2018A.bundle")
                        .BundleSourceINI = IO.Path.Combine(.UpdatePath, "C3D2018_Local\C3D2018_bundle\DalnoLio2018A.bundle\Contents\Resources\deploywiconfig.ini")
                        .SourceINIFile = IO.Path.Combine(.UpdatePath, "C3D2018_Local\C3D2018_bundle\DalnoLio2018A.bundle\Contents\Resources\deploywiconfig.ini")
                        .LatestUpdateFileServer = IO.Path.Combine(.UpdatePath, "c3d2018_Server\update2018.date")

                        .BundleSourceRoot = .UpdatePath
                        'Replace C3D server local path with current dir
                        .WhatsNewDoc = Replace(.WhatsNewDoc, "N:\PDS\C3D\Stnd", .UpdatePath)

                        'Save Software and Downloader Defaults
                        If Not cmdOptions.isDalnoLio Then
                            .SaveDefaults()
                            .SaveDownloadDefaults()
                            .SaveBundleDefaults()
                        End If

                        ' The registry file and INI entry are written even when isDalnoLio skips
                        ' the default saves.
                        .SaveRegistryFile(myData2018.regFilename)

                        Using myINI As New clsIniFile
                            ' Records UpdatePath in the bundle INI under section UPDATE_PATH, key
                            ' Path.
                            myINI.SetINIString(.SourceINIFile, "UPDATE_PATH", "Path", .UpdatePath)
                        End Using
                    End With

                Else
                    With my2016Config
                        ' Same steps as the 2018 branch with 2016 relative paths; WhatsNewDoc is
                        ' cleared instead of rewritten.
                        .UpdatePath = IO.Path.Combine(myData2016.ExtractPath, "Stnd")
                        .BundleSourcePath = IO.Path.Combine(.UpdatePath, "c3d2016_Setup\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.bundle")
                        .BundleSourceINI = IO.Path.Combine(.UpdatePath, "c3d2016_Setup\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.bundle\Contents\Resources\deploywiconfig16.ini")
                        .SourceINIFile = IO.Path.Combine(.UpdatePath, "c3d2016_Setup\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.bundle\Contents\Resources\deploywiconfig16.ini")
                        .LatestUpdateFileServer = IO.Path.Combine(.UpdatePath, "c3d2016_Setup\update2016.date")
                        .BundleSourceRoot = .UpdatePath
                        .WhatsNewDoc = ""

                        'Save Software and Downloader Defaults
                        If Not cmdOptions.isDalnoLio Then
                            .SaveDefaults()
                            .SaveDownloadDefaults()
                            .SaveBundleDefaults()
                        End If

                        .SaveRegistryFile(myData2016.regFilename)

                        Using myINI As New clsIniFile
                            myINI.SetINIString(.SourceINIFile, "UPDATE_PATH", "Path", .UpdatePath)
                        End Using
                    End With

                End If
            Catch ex As Exception
                ' A failure in any save step stops the remaining saves and makes the result False.
                myLabel.Text = "Save Settings Exception: " + ex.Message
                success = False
            End Try

        End If

        PerformDownload = success

    End Function

    ''' <summary>
    ''' Unzips a local file through clsWebZip.UnZipFile and returns its result. On an exception, the
    ''' label shows the message and the function returns False, because the return value was set to
    ''' False first.
    ''' </summary>
    Public Function ExtractPackage(ByVal zipFilename As String, ByVal unZipPath As String, ByVal pbar As ProgressBar,
                                   ByVal lblMessage As Label) As Boolean
        ExtractPackage = False

        Dim success As Boolean = False

        'Initialize progress bar
        myDialogs.ProgressBarSetup(pbar, 0, 2, 1, Nothing, "")

        lblMessage.Text = "Initializing"
        myDialogs.ProgressBarUpdate(pbar, Nothing, "")

        Using myWeb As New clsWebZip

            Try
                lblMessage.Text = "Unzipping file ---> Please wait"
                myDialogs.ProgressBarUpdate(pbar, Nothing, "")
                success = myWeb.UnZipFile(zipFilename, unZipPath, pbar, lblMessage)

            Catch ex As Exception
                lblMessage.Text = "Unzip exception: " + ex.Message
                Exit Function
            End Try

        End Using

        ExtractPackage = success

    End Function

    ''' <summary>
    ''' Removes earlier update files unless skipExtract is set. It then either unzips an existing
    ''' local zip (skipDownload) or downloads and unzips the standard package and, if app zips are
    ''' listed, the app package into APP_EXTRACT_PATH. Last, it deletes Stnd\Apps. Any failure sets
    ''' the result to False and shows a message in myLabel.
    ''' </summary>
    Private Function DownloadAndExtract(ByVal for2018 As Boolean, ByVal zipLists As ftpLists, ByVal ZipFilename As String, ByVal myLabel As Label, ByVal mypBar As ProgressBar) As Boolean
        DownloadAndExtract = True

        Dim version As String
        Dim unZipPath As String = ""
        Dim unZipAppsPath As String = ""
        Dim zipAppsFilename As String = ""
        Dim appsDestinationFilename As String = ""
        Dim destinationFilename As String = ""
        Dim appsPath As String = ""
        Dim defaultFilename As String = ""
        Dim skipDownload As Boolean
        Dim skipExtract As Boolean


        If for2018 Then
            If Not myData2018.skipExtract Then
                'Remove any previous update files
                Try
                    ' An exception while removing old files aborts before anything is downloaded
                    ' or extracted.
                    my2018Config.UpdatesRemove(IO.Path.Combine(myData2018.ExtractPath, "stnd"), IO.Path.Combine(myData2018.ExtractPath, "stnd\C3D2018_Local\C3D2018_bundle\DalnoLio2018A.bundle\Contents\Resources\deploywiconfig.ini"))
                Catch ex As Exception
                    myLabel.Text = ex.Message
                    DownloadAndExtract = False
                    Exit Function
                End Try

            End If

            version = "2018"
            ' skipDownload stays True only if the destination zip already exists, and the result
            ' is written back to the data object. Example: skipDownload True with no file on disk
            ' becomes False, so the download branch runs.
            myData2018.skipDownload = myData2018.skipDownload And System.IO.File.Exists(myData2018.DestinationFilename)
            appsPath = IO.Path.Combine(myData2018.ExtractPath, "Stnd\Apps")
            skipDownload = myData2018.skipDownload
            skipExtract = myData2018.skipExtract
            unZipPath = myData2018.ExtractPath
            defaultFilename = myData2018.SourceFilename
            destinationFilename = myData2018.DestinationFilename
        Else
            If Not myData2016.skipExtract Then
                'Remove any previous update files
                Try
                    my2016Config.UpdatesRemove(IO.Path.Combine(myData2016.ExtractPath, "stnd"), IO.Path.Combine(myData2016.ExtractPath, "stnd\c3d2016_Setup\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.bundle\Contents\Resources\deploywiconfig16.ini"))
                Catch ex As Exception
                    myLabel.Text = ex.Message
                    DownloadAndExtract = False
                    Exit Function
                End Try

            End If

            version = "2016"
            myData2016.skipDownload = myData2016.skipDownload And System.IO.File.Exists(myData2016.DestinationFilename)
            appsPath = IO.Path.Combine(myData2016.ExtractPath, "Stnd\Apps")
            skipDownload = myData2016.skipDownload
            skipExtract = myData2016.skipExtract
            unZipPath = myData2016.ExtractPath
            defaultFilename = myData2016.SourceFilename
            destinationFilename = myData2016.DestinationFilename
        End If

        ' The app zip comes from appZipFile, set by SetFTPZipFileNames. Its local copy keeps the
        ' same file name inside APP_EXTRACT_PATH.
        If zipLists.appZipList.Count > 0 Then
            zipAppsFilename = zipLists.appZipFile
            unZipAppsPath = APP_EXTRACT_PATH
            appsDestinationFilename = IO.Path.Combine(unZipAppsPath, IO.Path.GetFileName(zipAppsFilename))
        End If

        Try

            If skipDownload Then
                'Not downloading just extract provided file
                If Not IO.File.Exists(ZipFilename) Then
                    myLabel.Text = "Zip filename not found"
                    DownloadAndExtract = False
                    Exit Function
                End If

                ' InStr returns 0 when the year is absent, so a name such as Stnd_2018.zip passes
                ' for 2018 and Stnd.zip fails.
                If InStr(IO.Path.GetFileName(ZipFilename), version) < 1 Then
                    myLabel.Text = "Zip filename is not a standard DalnoLio C3D " + version + " file"
                    DownloadAndExtract = False
                    Exit Function
                End If

                If skipExtract Then
                    DownloadAndExtract = True
                Else
                    If ExtractPackage(ZipFilename, unZipPath, mypBar, myLabel) Then
                        myLabel.Text = "Unzip complete"
                        DownloadAndExtract = True
                    Else
                        DownloadAndExtract = False
                        myLabel.Text = "Unknown error during extraction"
                    End If

                    ' Both extractions run regardless of the first one's outcome; the result is
                    ' False if either fails. The app step unzips appsDestinationFilename, which
                    ' must already be on disk here.
                    If zipLists.appZipList.Count > 0 Then
                        myLabel.Text = "Extracting Apps"
                        If ExtractPackage(appsDestinationFilename, unZipAppsPath, mypBar, myLabel) Then
                            myLabel.Text = "App unzip complete"
                        Else
                            DownloadAndExtract = False
                            myLabel.Text = "Unknown error during app extraction"
                        End If
                    End If

                End If

            Else
                ' SourceFilename is the download source and DestinationFilename the local zip. If
                ' this fails, the function returns before the app package is touched.
                If DownloadAndExtractPackage(defaultFilename, destinationFilename, unZipPath, mypBar, myLabel) Then
                    myLabel.Text = "Download and unzip complete"
                    DownloadAndExtract = True
                Else
                    myLabel.Text = "Unknown error during download and extraction"
                    DownloadAndExtract = False
                    Exit Function
                End If

                If zipLists.appZipList.Count > 0 Then
                    'Clear previous app folder if it exists
                    If IO.Directory.Exists(unZipAppsPath) Then
                        IO.Directory.Delete(unZipAppsPath, True)
                    End If

                    'Clear previous app zip file if it exists
                    If IO.File.Exists(appsDestinationFilename) Then
                        IO.File.Delete(appsDestinationFilename)
                    End If

                    myLabel.Text = "Downloading and Extracting Apps"
                    If DownloadAndExtractPackage(zipAppsFilename, appsDestinationFilename, unZipAppsPath, mypBar, myLabel) Then
                        myLabel.Text = "Download and unzip complete"
                        DownloadAndExtract = True
                    Else
                        myLabel.Text = "Unknown error during download and extraction"
                        DownloadAndExtract = False
                        Exit Function
                    End If
                End If
            End If

            'Remove unwanted subFolders from Stnd folder
            If IO.Directory.Exists(appsPath) Then
                IO.Directory.Delete(appsPath, True)
            End If

        Catch ex As Exception
            myLabel.Text = "Download/Extract Exception: " + ex.Message
            DownloadAndExtract = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes any existing local zip, downloads ftpPath to zipFilename, then unzips it into
    ''' unZipPath. Returns UnZipFile's result, or False after any failed step. The return value
    ''' starts as False, so each Exit Function reports failure.
    ''' </summary>
    Public Function DownloadAndExtractPackage(ByVal ftpPath As String, ByVal zipFilename As String, ByVal unZipPath As String,
                                              ByVal pbar As ProgressBar, ByVal lblMessage As Label) As Boolean
        DownloadAndExtractPackage = False

        Dim success As Boolean = False

        ' Replaces the module-wide dialog helper; later progress updates in this module use this
        ' new instance.
        myDialogs = New clsFormDialogs

        'Initialize progress bar
        myDialogs.ProgressBarSetup(pbar, 0, 3, 1, Nothing, "")

        lblMessage.Text = "Initializing"
        myDialogs.ProgressBarUpdate(pbar, Nothing, "")

        Try
            'Remove any previous download
            If IO.File.Exists(zipFilename) Then
                IO.File.Delete(zipFilename)
            End If
        Catch ex As Exception
            lblMessage.Text = "Remove existing zip file exception: " + ex.Message
            Exit Function
        End Try

        lblMessage.Text = "Initializing"
        myDialogs.ProgressBarUpdate(pbar, Nothing, "")

        Using myWeb As New clsWebZip
            Try
                lblMessage.Text = "Downloading zip file ---> This may take a while, please be patient"
                myDialogs.ProgressBarUpdate(pbar, Nothing, "")
                ' A False result from DownloadFile ends with False, leaving the downloading
                ' message on the label.
                If Not myWeb.DownloadFile(ftpPath, zipFilename) Then
                    Exit Function
                End If

            Catch ex As Exception
                lblMessage.Text = "Download exception: " + ex.Message
                Exit Function
            End Try

            Try
                lblMessage.Text = "Unzipping file ---> Please wait"
                myDialogs.ProgressBarUpdate(pbar, Nothing, "")
                ' Unzipping happens inside the same clsWebZip instance that downloaded the file,
                ' before it is disposed.
                success = myWeb.UnZipFile(zipFilename, unZipPath, pbar, lblMessage)

            Catch ex As Exception
                lblMessage.Text = "Unzip exception: " + ex.Message
                Exit Function
            End Try

        End Using

        DownloadAndExtractPackage = success

    End Function

End Module
