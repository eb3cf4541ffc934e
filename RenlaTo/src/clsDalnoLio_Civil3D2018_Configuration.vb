''' <summary>
''' Reads and writes the settings for one versioned add-in bundle. It keeps them in the per-user
''' registry through GetSetting and SaveSetting, and it reads INI files that list which source files
''' and folders go to which targets, then copies, removes and reports on those paths. The
''' constructor sets up, in order, the state that everything else needs: the bundle defaults, the
''' registry and download settings, the two update dates, the deployment and source INI parameters,
''' and the section list of the source INI. UpdatesInstall is the main path. It fixes the bundle's
''' enabled state, opens the log, sends each source section through UpdatesCopy and CopyFolder, then
''' adopts the source INI parameters and reloads the sections from the deployment INI. The removal
''' methods read their own INI and delete what it lists, and the Load and Save pairs carry the
''' in-memory structures to and from the registry or a .reg text file.
''' </summary>
Public Class clsDalnoLio_Civil3D2018_Configuration : Implements IDisposable

    '
    ' Constant declarations
    '
    Private Const DALNOLIO_CIVIL3D_SETTINGS As String = "DALNOLIO CIVIL 3D SETTINGS"
    ''' <summary>
    ''' Both setting names form the registry location used by LoadDefaults, SaveDefaults and
    ''' RemoveDefaults. The first is the application key and the second the section under it.
    ''' </summary>
    Private Const DALNOLIO_CIVIL3D_VERSION_SETTINGS As String = "CIVIL 3D 2018 SETTINGS"
    ''' <summary>
    ''' Passed to the bundle object to choose its defaults. UpdatesRemove also turns it into the
    ''' text "2018", which marks the folders that DeleteFoldersContainingString removes.
    ''' </summary>
    Private Const BUNDLE_VERSION = 2018

    ''' <summary>
    ''' Marks "no date": a date that is blank, cannot be parsed or cannot be fetched falls back to
    ''' CDate of this text, so callers compare against it rather than against an empty value.
    ''' </summary>
    Public Const DATE_MIN = "01/01/1900"

    ''' <summary>
    ''' Placeholder in an INI Target value; LoadIniSections replaces it with the USERNAME
    ''' environment variable.
    ''' </summary>
    Private Const USERNAME_VARIABLE As String = "[username]" '1-11-2017: [username] variable added

    ''' <summary>
    ''' Placeholder in an INI Target value; LoadIniSections replaces it with the LOCALAPPDATA
    ''' environment variable, so one INI can name per-user folders.
    ''' </summary>
    Private Const LOCALAPPDATA_VARIABLE As String = "%LocalAppData%"

    Private Const WHATS_NEW_DOC_DEFAULT As String = "N:\PDS\C3D\Stnd\C3D2018_Local\C3D2018_bundle\DalnoLio2018A.bundle\Contents\Resources\c3d18-Whatsnew.pdf"

    ''' <summary>
    ''' Only the file name. The constructor places it in the TEMP folder, and UpdatesInstall deletes
    ''' and recreates it on each run.
    ''' </summary>
    Private Const LOG_FILENAME As String = "DalnoLio Civil 3D Updater - 2018.log"
    ''' <summary>
    ''' Default for the "Last Update File" registry value. GetLastestUpdateOnServer reads the first
    ''' line of that file as a date.
    ''' </summary>
    Private Const SERVER_DATE_TOKEN = "N:\PDS\C3D\Stnd\c3d2018_Server\update2018.date"

    ''' <summary>
    ''' Deployment INI path used when the registry holds none. SetIniFileName also falls back to it
    ''' when the file exists.
    ''' </summary>
    Private Const DEPLOYMENT_INI = "C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2018A.bundle\Contents\Resources\deploywiconfig.ini"
    ''' <summary>
    ''' Default base folder that is joined with each section's relative Source to form
    ''' SourceFullPath.
    ''' </summary>
    Private Const DALNOLIO_UPDATE_PATH As String = "N:\PDS\C3D\Stnd"

    Public Const FTP_FOLDER As String = "ftp://ftp.example/dtsd/bpd/methods/c3d-64bit/stnd/"
    ''' <summary>
    ''' Default for the zipFilename download setting when the registry has no value.
    ''' </summary>
    Public Const FTP_ZIP_FILE As String = "WisDOTC3D2018.1.zip"
    ''' <summary>
    ''' GetLatestUpdateAvailable fetches this name from the FTP folder, and the same name is used
    ''' for the local copy in TEMP.
    ''' </summary>
    Public Const FTP_DATE_FILE As String = "update2018.date"

    ''' <summary>
    ''' Default for both DownloadPath and ExtractPath when the registry has no value.
    ''' </summary>
    Private Const DEFAULT_LOCAL_PATH As String = "C:\DalnoLio\Downloads\C3D 2018"

    '
    ' Public structure declarations
    '
    Public Structure ConfigUpdatePath
        ''' <summary>
        ''' Section name as listed in the INI's CONFIGURATION block; it is also the dictionary key
        ''' in ConfigurationSectionData.
        ''' </summary>
        Public SectionName As String

        ''' <summary>
        ''' Source path relative to the update path. LoadIniSections turns forward slashes into
        ''' backslashes and removes one leading backslash.
        ''' </summary>
        Public SourcePath As String
        ''' <summary>
        ''' Destination read from the INI with its placeholders replaced. UpdatesCopy treats it as a
        ''' file path when the source is a file and as a folder when the source is a folder.
        ''' </summary>
        Public TargetPath As String

        Public CreateFolder As Boolean
        ''' <summary>
        ''' When False, UpdatesCopy and CopyFolder never replace an existing target. When True, they
        ''' replace it only if the chosen date test finds the source newer.
        ''' </summary>
        Public Overwrite As Boolean
        Public ClearFirst As Boolean

        ''' <summary>
        ''' UpdatePath combined with SourcePath. UpdatesCopy copies from this path and UpdatesRemove
        ''' deletes it.
        ''' </summary>
        Public SourceFullPath As String

    End Structure

    Public Structure ConfigurationSectionData
        ''' <summary>
        ''' After a successful load this equals the number of dictionary entries. It can be lower
        ''' than the SECTIONS value in the INI when some numbered entries are blank.
        ''' </summary>
        Public Count As Integer
        ''' <summary>
        ''' Keeps the sections in INI order, which the copy and removal loops follow.
        ''' </summary>
        Public SectionNames As List(Of String)
        Public SectionDict As Dictionary(Of String, ConfigUpdatePath)
    End Structure

    Public Structure IniParameters
        ''' <summary>
        ''' Holds DATE_MIN when the INI has no usable date.
        ''' </summary>
        Public LastUpdateInstalled As Date
        Public AutoUpdate As Boolean
        Public AutoLockUpdate As Boolean
        Public AutoDWGStart As Boolean
        ''' <summary>
        ''' Base folder for SourceFullPath. LoadIniSections takes it as an argument, so the caller
        ''' decides which parameter set's path applies.
        ''' </summary>
        Public UpdatePath As String
    End Structure

    ''' <summary>
    ''' Download settings kept in the registry under "DalnoLio Civil 3D Uninstaller\Settings 2018".
    ''' </summary>
    Public Structure DownloadData
        ''' <summary>
        ''' Each field maps to one registry value, loaded by LoadDownloadDefaults and written back
        ''' by SaveDownloadDefaults. The Boolean fields are stored as their ToString text.
        ''' </summary>
        Public ftpPath As String
        Public zipFilename As String
        Public DownloadPath As String
        Public SourceFilename As String
        Public DestinationFilename As String
        Public ExtractPath As String
        Public createScript As Boolean
        Public isServer As Boolean
        Public InstallScriptPath As String
        Public AutoUpdate As Boolean
        Public ReDownload As Boolean
    End Structure

    '
    ' Public variable declarations
    '
    Public myDownloadData As DownloadData

    '
    ' Private variable declarations
    '
    Private myIniParams As IniParameters
    ''' <summary>
    ''' Parameters read from the source INI in the constructor. After an install, UpdatesInstall
    ''' copies them over the active set, keeping only the active AutoUpdate value.
    ''' </summary>
    Private myIniParamsSource As IniParameters
    ''' <summary>
    ''' Registry-backed copy of the parameters. LoadDefaults fills it, SaveDefaults replaces it with
    ''' the active parameters before writing, and SaveRegistryFile exports it.
    ''' </summary>
    Private myIniParamDefaults As IniParameters
    ''' <summary>
    ''' Sections of the deployment INI. They are filled only at the end of a successful
    ''' UpdatesInstall, so GetSection returns an empty value before that.
    ''' </summary>
    Private myConfigSections As ConfigurationSectionData
    ''' <summary>
    ''' Sections of the source INI, loaded in the constructor; they decide what UpdatesCopy copies.
    ''' </summary>
    Private myConfigSectionsSource As ConfigurationSectionData
    Private myIniFilename As String
    Private myIniSourceFilename As String
    ''' <summary>
    ''' Local copy in TEMP of the downloaded date file. LoadDownloadDefaults sets this path before
    ''' the constructor downloads into it.
    ''' </summary>
    Private myLatestUpdateFile As String
    ''' <summary>
    ''' Date read from the downloaded file; UpdatesInstall records it as the last update installed.
    ''' </summary>
    Private myLatestUpdateAvailable As Date
    ''' <summary>
    ''' Path of the date file on the update server share, taken from the registry or from
    ''' SERVER_DATE_TOKEN.
    ''' </summary>
    Private myLatestUpdateFileServer As String
    Private myLatestUpdateServer As Date
    Private myBundle As clsDalnoLio_Civil3D_Bundle
    Private myC3D As clsDalnoLio_Civil3D

    ''' <summary>
    ''' Full path in TEMP, set at the end of the constructor; myLog writes to it only during
    ''' UpdatesInstall.
    ''' </summary>
    Private myLogFile As String

    ''' <summary>
    ''' UpdatesInstall creates and opens this log and disposes it at the end. CopyFolder,
    ''' RemoveInstalledBundles and the Catch in GetFolderFromPath write to it, so they depend on
    ''' being called within an install.
    ''' </summary>
    Private myLog As clsLogFile
    ''' <summary>
    ''' Progress bar helper. UpdatesInstall creates it, and the copy and removal steps it calls use
    ''' it.
    ''' </summary>
    Private myForms As clsFormDialogs

    ''' <summary>
    ''' Path of the document shown as the release notes, read from and saved to the registry with
    ''' the other defaults.
    ''' </summary>
    Private myWhatsNewDoc As String

    '
    ' Private boolean variables to define user
    '
    Private isConsultantNode As Boolean = True

    '
    ' Class constructor
    '
    Public Sub New()

        ' The bundle object must exist before LoadDefaults runs, because LoadDefaults reads its
        ' BundleSourceINI as the default source INI path.
        myBundle = New clsDalnoLio_Civil3D_Bundle
        myBundle.LoadBundleDefaults(BUNDLE_VERSION)

        LoadDefaults()
        ' Must run before GetLatestUpdateAvailable, because it sets both the ftpPath the date file
        ' is fetched from and the myLatestUpdateFile it is saved to.
        LoadDownloadDefaults()

        ' Both reads depend on the network or a share. Each returns DATE_MIN instead of a date
        ' when its file cannot be fetched or parsed.
        myLatestUpdateAvailable = GetLatestUpdateAvailable()
        myLatestUpdateServer = GetLastestUpdateOnServer()

        ' When the deployment INI is missing this yields the default structure, which the check
        ' below then replaces.
        myIniParams = LoadIniParameters(myIniFilename)

        myIniParamsSource = LoadIniParameters(myBundle.BundleSourceINI)
        ' The section list comes from the source INI and is rooted at that INI's own UpdatePath,
        ' so copies read from wherever that INI says the files live.
        myConfigSectionsSource = LoadIniSections(myBundle.BundleSourceINI, myIniParamsSource.UpdatePath)

        ' On a machine without a deployment INI the source parameters become the active ones, so
        ' the properties report the values an install would write.
        If Not IniFileExists() Then
            myIniParams = myIniParamsSource
        End If

        myC3D = New clsDalnoLio_Civil3D

        myC3D.SetCivil3DVersion(myBundle.BundleVersion, clsDalnoLio_Civil3D.Civil3DProfile.DalnoLio)

        ' Environ reads the TEMP variable once, at construction; the log path stays the same
        ' afterwards.
        myLogFile = IO.Path.Combine(Environ("TEMP"), LOG_FILENAME)

    End Sub

    '
    ' Class setter/getter properties
    '
    Public Property IsDalnoLioNode() As Boolean
        Get
            ' The node type is stored inverted. IsDalnoLioNode True means isConsultantNode False.
            Return Not isConsultantNode
        End Get
        Set(ByVal value As Boolean)
            isConsultantNode = Not value
        End Set
    End Property

    ''' <summary>
    ''' Reads the same bundle property as IsBundleSourceInstalled; both report whether the bundle
    ''' source exists.
    ''' </summary>
    Public Function BundleSourceINIExists() As Boolean
        Return myBundle.BundleSourceExists
    End Function

    Public Function IsBundleInstalled() As Boolean
        Return myBundle.IsBundleInstalled
    End Function

    Public Function IsBundleSourceInstalled() As Boolean
        Return myBundle.BundleSourceExists
    End Function

    Public Function IsBundleEnabled() As Boolean
        Return myBundle.IsBundleEnabled
    End Function

    Public Function IsBundleDisabled() As Boolean
        Return myBundle.IsBundleDisabled
    End Function

    Public Function IsBundleEnabledAndDisabled() As Boolean
        Return myBundle.IsBundleEnabledAndDisabled
    End Function


    Public Function IsCivil3DInstalled() As Boolean
        Return myC3D.IsCivil3DInstalled
    End Function

    Public Function IsCivil3DRunning() As Boolean
        ' Uses the member of myC3D named for the 2018 release rather than a version-neutral check.
        Return myC3D.IsCivil3D2018Running
    End Function

    Public Function IsCivil3DInitialized() As Boolean
        Return myC3D.IsCivil3DInitialized
    End Function

    Public Function RemoveCivil3DUserAppDataFolders() As Boolean
        Return myC3D.RemoveCivil3DUserAppDataFolders
    End Function


    ''' <summary>
    ''' Uses myIniSourceFilename, which can differ from the bundle's BundleSourceINI once the
    ''' registry or the SourceINIFile property sets it.
    ''' </summary>
    Public Function IniSourceFileExists() As Boolean
        Return IO.File.Exists(myIniSourceFilename)
    End Function

    ''' <summary>
    ''' The constructor calls this to decide whether the source parameters replace the active ones.
    ''' </summary>
    Public Function IniFileExists() As Boolean
        Return IO.File.Exists(myIniFilename)
    End Function

    Public Function LatestUpdateFileExists() As Boolean
        Return IO.File.Exists(myLatestUpdateFile)
    End Function
    Public Function LatestServerUpdateFileExists() As Boolean
        Return IO.File.Exists(myLatestUpdateFileServer)
    End Function


    Public Function GetLatestUpdateAvailable() As Date
        ' Path.Combine joins the configured FTP folder and the date file name. The default folder
        ' ends in a slash, so the name is appended as it is.
        Dim ftpFile As String = IO.Path.Combine(myDownloadData.ftpPath, FTP_DATE_FILE)
        Dim updateDate As Date
        Dim strLatestUpdate As String

        ' Any failure inside, whether in the delete, the download or the open, ends in the outer
        ' Catch and returns DATE_MIN.
        Try
            ' The old copy is removed first. A download that writes nothing then leaves no file,
            ' and the open below fails rather than reading an earlier date.
            If IO.File.Exists(myLatestUpdateFile) Then
                IO.File.Delete(myLatestUpdateFile)
            End If

            Using Downloader As New clsWebZip()
                Downloader.DownloadFile(ftpFile, myLatestUpdateFile)
            End Using

            Dim sr As IO.StreamReader = New IO.StreamReader(myLatestUpdateFile)

            ' Only the first line is read, and it must hold date text that CDate accepts in the
            ' current culture.
            strLatestUpdate = sr.ReadLine()

            ' A first line that cannot be parsed gives DATE_MIN, although the download itself
            ' succeeded.
            Try
                updateDate = CDate(strLatestUpdate)
            Catch
                updateDate = CDate(DATE_MIN)
            End Try

            sr.Close()

            Return updateDate


        Catch ex As Exception
            Return CDate(DATE_MIN)
        End Try
    End Function

    Public Function GetLastestUpdateOnServer() As Date
        Dim updateDate As Date
        Dim strLatestUpdate As String

        ' A missing server file counts as no update and returns DATE_MIN. Exceptions while opening
        ' an existing file are not caught here and reach the caller.
        If Not LatestServerUpdateFileExists Then
            Return CDate(DATE_MIN)
        End If

        Dim sr As IO.StreamReader = New IO.StreamReader(myLatestUpdateFileServer)

        ' Only the first line matters; a blank or unreadable line falls back to DATE_MIN below.
        strLatestUpdate = sr.ReadLine()

        Try
            updateDate = CDate(strLatestUpdate)
        Catch
            updateDate = CDate(DATE_MIN)
        End Try

        sr.Close()

        Return updateDate


    End Function


    ''' <summary>
    ''' Main install path. It uses the source sections loaded by the constructor and returns True
    ''' only when the bundle step succeeds and at least one file is copied.
    ''' </summary>
    Public Function UpdatesInstall(ByVal pBar As ProgressBar, _
                           ByVal lblMessage As Label, _
                           ByVal lblUpdateMessage As Label) As Boolean

        Dim DeploySuccess As Boolean = False
        Dim updateCount As Integer = 0

        Try
            ' Deleting the previous log first means the log describes only the latest run. If the
            ' log cannot be deleted, the install stops before touching anything.
            If IO.File.Exists(myLogFile) Then
                IO.File.Delete(myLogFile)
            End If

        Catch ex As Exception
            lblMessage.Text = "Log file cannot be removed exception: " + ex.Message
            Return DeploySuccess
        End Try


        ' An empty or unreadable source INI leaves Count at zero, so nothing is attempted and the
        ' method returns False.
        If (myConfigSectionsSource.Count <= 0) Then
            lblMessage.Text = "No files/folders found to update - Configuration sections = 0"
            Return DeploySuccess
        End If

        myForms = New clsFormDialogs
        lblMessage.Text = "Initializing"
        ' The bar's range is the section count. UpdatesCopy advances it once per section, and the
        ' bundle step below may add one more advance.
        myForms.ProgressBarSetup(pBar, 0, myConfigSectionsSource.Count, 1)


        myLog = New clsLogFile
        myLog.OpenFile_ForWrite(myLogFile)
        myLog.WriteHeader()

        ' Select Case True runs the first case whose test is True, so when both bundle tests hold,
        ' only the enabled-and-disabled branch runs.
        Select Case True
            Case myBundle.IsBundleEnabledAndDisabled
                lblUpdateMessage.Text = "Removing Disabled bundle - an Enabled version exists"
                myForms.ProgressBarUpdate(pBar)

                ' The empty string is the message argument. Only the Boolean result decides
                ' whether copying goes ahead.
                DeploySuccess = myBundle.RemoveDisabledBundle("")

            Case myBundle.IsBundleDisabled
                lblUpdateMessage.Text = "Enabling Disabled bundle"
                myForms.ProgressBarUpdate(pBar)

                DeploySuccess = myBundle.EnableBundle()

            Case Else
                ' A bundle that needs neither change skips straight to copying.
                DeploySuccess = True

        End Select

        If DeploySuccess Then
            Dim updateValue As Integer = 0
            Dim autoUpdate As Boolean

            Try
                ' UpdatesCopy returns the number of files copied across all sections.
                updateValue = UpdatesCopy(pBar, lblMessage, lblUpdateMessage)

                ' Zero copies counts as failure. For example, an install in which every target is
                ' already up to date returns False even though nothing went wrong.
                DeploySuccess = (updateValue > 0)

            Catch ex As Exception
                DeploySuccess = False
                myLog.WriteError(ex.Message, "", "")
                lblMessage.Text = "Exception: " + ex.Message
            End Try


            myLog.WriteLine("")
            myLog.WriteLine("**********************************************************")
            myLog.WriteLine("")
            myLog.WriteLine( _
                vbTab & "Total number of files copied: " + Math.Abs(updateValue).ToString)
            myLog.WriteLine("")
            myLog.WriteLine("**********************************************************")



            ' AutoUpdate is saved from the active parameters because the whole structure is
            ' replaced by the source set on the next step.
            With myIniParams
                autoUpdate = .AutoUpdate

            End With


            ' Structure assignment copies every field, so after this the active set equals the
            ' source INI's values except for the two fields set below.
            myIniParams = myIniParamsSource

            With myIniParams
                .AutoUpdate = autoUpdate

                ' Records the date fetched from the update site in the constructor, not the
                ' current date. If that fetch failed, this is DATE_MIN.
                .LastUpdateInstalled = LatestUpdateAvailable

            End With


            ' The deployment INI is reloaded so that GetSection sees the sections now installed,
            ' rooted at the adopted UpdatePath.
            myConfigSections = LoadIniSections(myIniFilename, myIniParams.UpdatePath)

        End If

        ' The log is closed on every path that reached its opening, including a failed bundle
        ' step.
        myLog.CloseFile_ForWrite()
        myLog.Dispose()

        Return DeploySuccess
    End Function

    ''' <summary>
    ''' Removes the disabled bundle and then the enabled one, logging each. A failure in the first
    ''' does not stop the second, and the result is False if either fails. It relies on myLog and
    ''' myForms from UpdatesInstall.
    ''' </summary>
    Private Function RemoveInstalledBundles(ByVal pBar As ProgressBar, _
                                            ByVal lblMessage As Label) As Boolean
        Dim RemovalSuccess As Boolean = True

        Dim BundleMsg As String = ""

        myLog.WriteLine("")
        myLog.WriteLine("---------------------------------------------------------")
        myLog.WriteLine("Removing installed bundle(s)")


        lblMessage.Text = "Removing installed bundle(s)"

        myForms.ProgressBarUpdate(pBar)

        If myBundle.IsBundleDisabled Then

            myLog.WriteLine(vbTab & "-> Disabled Bundle: " + myBundle.BundleDisabledPath)

            ' BundleMsg receives the failure text, which goes to both the log and the label.
            If Not myBundle.RemoveDisabledBundle(BundleMsg) Then
                myLog.WriteError(BundleMsg, "", "")

                lblMessage.Text = "Disabled Bundle: " + BundleMsg

                RemovalSuccess = False
            End If

        Else

            myLog.WriteLine(vbTab & "-> Disabled Bundle: Not Installed")

        End If

        If myBundle.IsBundleEnabled Then

            myLog.WriteLine(vbTab & "-> Enabled Bundle: " + myBundle.BundlePath)

            If Not myBundle.RemoveBundle(BundleMsg) Then

                myLog.WriteError(BundleMsg, "", "")

                lblMessage.Text = "Enabled Bundle: " + BundleMsg

                RemovalSuccess = False
            End If

        Else

            myLog.WriteLine(vbTab & "-> Enabled Bundle: Not Installed")

        End If

        Return RemovalSuccess

    End Function

    ''' <summary>
    ''' Walks the source sections in INI order and returns how many files were copied. A failed
    ''' single-file copy is logged and skipped, so the loop moves on to the next section.
    ''' </summary>
    Private Function UpdatesCopy(ByVal pBar As ProgressBar, _
                               ByVal lblMessage As Label, _
                               ByVal lblUpdateMessage As Label) As Integer
        Dim fileFolderCount As Integer = 0
        ' Feeds the per-section log line. The file branches add one per copy, while the folder
        ' branch sets it to CopyFolder's result.
        Dim iOverallCount As Integer = 0
        Dim fileIsNewer As Boolean

        Dim sectionCounter As Integer = 0

        myLog.WriteLine("")
        myLog.WriteLine("---------------------------------------------------------")
        myLog.WriteLine("Copying Updates")
        myLog.WriteLine("")

        Dim myFiles As New clsFilesAndFolders

        For Each sectionName As String In myConfigSectionsSource.SectionNames
            Dim fileFolder As clsFilesAndFolders.FileFolderType
            Dim sourcePathName As String
            Dim targetPathName As String
            Dim targetFolder As String
            Dim ConfigSection As ConfigUpdatePath

            sectionCounter += 1

            ' Item would throw for an absent name, but LoadIniSections fills SectionNames and
            ' SectionDict together, so every listed name is present.
            ConfigSection = myConfigSectionsSource.SectionDict.Item(sectionName)

            With myLog

                .WriteLine(vbTab & ".............................")

                .WriteLine(vbTab & "Configuration Section " + sectionCounter.ToString)

                .WriteLine(vbTab & vbTab & "--> Name: " + ConfigSection.SectionName)

                .WriteLine(vbTab & vbTab & "--> Source: " + ConfigSection.SourceFullPath)

                .WriteLine(vbTab & vbTab & "--> Target: " + ConfigSection.TargetPath)

            End With

            lblMessage.Text = "Processing Section: " + ConfigSection.SectionName

            lblUpdateMessage.Text = ConfigSection.SourceFullPath + " -> " + ConfigSection.TargetPath

            myForms.ProgressBarUpdate(pBar)

            ' A target that is blank after trimming skips the section, so an INI entry without a
            ' Target copies nothing.
            targetFolder = Trim(ConfigSection.TargetPath)

            If targetFolder.Length > 0 Then
                sourcePathName = Trim(ConfigSection.SourceFullPath)

                ' The kind is taken from the source, not the target, and it decides whether the
                ' target is read as a file path or a folder path.
                fileFolder = myFiles.IsFileOrFolder(sourcePathName)

                Select Case True
                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFile

                        lblUpdateMessage.Text = targetFolder

                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source is a file")

                        ' Lets the form repaint during this long loop, which runs on the UI
                        ' thread.
                        Application.DoEvents()

                        ' Here targetFolder holds a full file path taken from the INI's Target
                        ' value, so File.Exists is the test used.
                        If IO.File.Exists(targetFolder) Then

                            If ConfigSection.Overwrite Then

                                myLog.WriteLine(vbTab & vbTab & vbTab & "---> Target exists, Overwrite = True")
                                myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source and Target file modification dates used for date comparison")
                                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target file last update date:" + IO.File.GetLastWriteTime(targetFolder).ToString)
                                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Source file last update date:" + IO.File.GetLastWriteTime(sourcePathName).ToString)

                                ' The target's own write time is the baseline. For example, a
                                ' target written at 10:00 and a source written at 11:00 gives True
                                ' and a copy, while equal times give no copy.
                                fileIsNewer = (IsDateNewer(IO.File.GetLastWriteTime(targetFolder), _
                                                           IO.File.GetLastWriteTime(sourcePathName)))

                                If fileIsNewer Then

                                    ' Like the copy in the branch below, a failed copy is logged
                                    ' and the loop moves on to the next section.
                                    Try
                                        ' The third argument allows the existing file to be
                                        ' replaced.
                                        IO.File.Copy(sourcePathName, targetFolder, True)
                                        fileFolderCount += 1
                                        iOverallCount += 1


                                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Date comparison = True, file copied")
                                    Catch ex As Exception
                                        myLog.WriteError(ex.Message, "", "")
                                    End Try
                                Else
                                    myLog.WriteLine(vbTab & vbTab & vbTab & "---> Date comparison = False, file not copied")

                                End If


                            Else
                                myLog.WriteLine(vbTab & vbTab & vbTab & "---> Target exists, Overwrite = False, file not copied")

                            End If

                        Else

                            Try
                                ' GetDirectoryName strips the file name so that a missing parent
                                ' folder can be created before the copy.
                                targetPathName = IO.Path.GetDirectoryName(targetFolder)

                                If Not IO.Directory.Exists(targetPathName) Then
                                    IO.Directory.CreateDirectory(targetPathName)
                                End If

                                IO.File.Copy(sourcePathName, targetFolder, True)
                                fileFolderCount += 1
                                iOverallCount += 1

                                myLog.WriteLine(vbTab & vbTab & vbTab & "---> Target does not exist, file copied")

                            Catch ex As Exception
                                myLog.WriteError(ex.Message, "", "")

                            End Try

                        End If

                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFolder

                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source is a folder")

                        ' UseNewerThanDate is False, so CopyFolder receives the last-installed
                        ' date but compares source and target write times instead. A negative
                        ' result means the copy hit an error after copying that many files.
                        iOverallCount = CopyFolder(sourcePathName, _
                                                    targetFolder, _
                                                    myIniParams.LastUpdateInstalled, _
                                                    False, _
                                                    ConfigSection.Overwrite)

                        ' Math.Abs still counts the files copied before an error; for example, a
                        ' result of -4 adds 4.
                        fileFolderCount += Math.Abs(iOverallCount)

                    Case Else

                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source is not recognized as either a file or folder")
                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Nothing updated")
                End Select


            Else
                myLog.WriteLine(vbTab & vbTab & vbTab & "---> Trimmed target path variable is blank, nothing copied")
            End If


            myLog.WriteLine("")
            myLog.WriteLine(vbTab & "Files copied: " + iOverallCount.ToString)
            myLog.WriteLine("")
            myLog.WriteLine("")

        Next

        Return fileFolderCount
    End Function

    ''' <summary>
    ''' Uninstall path driven by a separate INI. It deletes each section's target, then removes the
    ''' bundle, the registry defaults and the per-user data folders. A missing INI counts as nothing
    ''' to remove and returns True.
    ''' </summary>
    Public Function UpdatesRemoveInstalled(ByVal SourcePath As String, _
                                           ByVal IniRemove As String, _
                                           ByVal pBar As ProgressBar, _
                                           ByVal lblMessage As Label) As Boolean

        Dim ConfigSectionsRemove As ConfigurationSectionData

        Dim targetPathName As String
        Dim myFiles As clsFilesAndFolders
        Dim fileFolder As clsFilesAndFolders.FileFolderType

        Dim ConfigSection As ConfigUpdatePath

        Dim sectionName As String
        Dim intCounter As Integer

        If Not IO.File.Exists(IniRemove) Then
            Return True
        End If

        lblMessage.Text = "Initializing 2018 Removal"

        myFiles = New clsFilesAndFolders
        Call LoadIniParameters(IniRemove)
        ' SourcePath serves as the update path here, but only targets are acted on below, so it
        ' affects SourceFullPath alone.
        ConfigSectionsRemove = LoadIniSections(IniRemove, SourcePath)

        pBar.Minimum = 0
        ' Four fixed steps follow the section loop, each advancing the bar by one, so the bar ends
        ' exactly at Maximum.
        pBar.Maximum = ConfigSectionsRemove.Count + 4
        pBar.Value = 0

        intCounter = 0

        Try

            For Each sectionName In ConfigSectionsRemove.SectionNames

                ConfigSection = ConfigSectionsRemove.SectionDict.Item(sectionName)

                intCounter = intCounter + 1

                pBar.Value = intCounter

                lblMessage.Text = ConfigSection.TargetPath

                Application.DoEvents()

                targetPathName = Trim(ConfigSection.TargetPath)

                ' Here the kind is tested on the target; a target that is neither a file nor a
                ' folder is passed over.
                fileFolder = myFiles.IsFileOrFolder(targetPathName)

                Select Case True
                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFile
                        ' A file that cannot be deleted is skipped silently, so the remaining
                        ' sections are still processed.
                        Try
                            IO.File.Delete(targetPathName)
                        Catch
                        End Try

                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFolder
                        ' DeleteFolder removes the files throughout the tree but leaves the
                        ' folders in place.
                        Call DeleteFolder(targetPathName)

                End Select

            Next


            intCounter = intCounter + 1
            pBar.Value = intCounter

            lblMessage.Text = "Checking disabled bundle"
            Application.DoEvents()

            ' Each of the four fixed steps runs whatever the previous ones returned, since their
            ' results are not checked. Only an exception ends the method with False.
            Call BundleRemoveDisabled()


            intCounter = intCounter + 1
            pBar.Value = intCounter

            lblMessage.Text = "Cleaning up bundle"
            Application.DoEvents()

            Call BundleRemove()


            intCounter = intCounter + 1
            pBar.Value = intCounter

            lblMessage.Text = "Removing default settings"
            Application.DoEvents()

            Call RemoveDefaults()


            intCounter = intCounter + 1
            pBar.Value = intCounter

            lblMessage.Text = "Removing User Profile"
            Application.DoEvents()

            Call RemoveCivil3DUserAppDataFolders()

            Return True


        Catch ex As Exception
            Return False

        End Try


    End Function

    ''' <summary>
    ''' Deletes what the INI lists as sources under SourcePath, then any folders named with the
    ''' version text. Unlike UpdatesRemoveInstalled, it touches no targets, bundle or registry
    ''' values.
    ''' </summary>
    Public Function UpdatesRemove(ByVal SourcePath As String, _
                                 ByVal IniRemove As String) As Boolean

        Dim ConfigSectionsRemove As ConfigurationSectionData

        Dim targetPathName As String
        Dim myFiles As clsFilesAndFolders
        Dim fileFolder As clsFilesAndFolders.FileFolderType

        Dim sectionName As String

        If Not IO.File.Exists(IniRemove) Then
            Return True
        End If

        myFiles = New clsFilesAndFolders
        Call LoadIniParameters(IniRemove)
        ConfigSectionsRemove = LoadIniSections(IniRemove, SourcePath)


        Try

            For Each sectionName In ConfigSectionsRemove.SectionNames


                ' SourceFullPath is SourcePath joined with each section's relative Source, so the
                ' argument decides which tree is cleared.
                targetPathName = Trim(ConfigSectionsRemove.SectionDict.Item(sectionName).SourceFullPath)

                fileFolder = myFiles.IsFileOrFolder(targetPathName)

                Select Case True
                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFile
                        Try
                            IO.File.Delete(targetPathName)
                        Catch
                        End Try

                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFolder
                        Call DeleteFolder(targetPathName)
                        ' After a source folder is emptied, folders containing the version number
                        ' as text, for example "2018", are passed to
                        ' DeleteFoldersContainingString.
                        Call myFiles.DeleteFoldersContainingString(targetPathName, BUNDLE_VERSION.ToString, SourcePath)

                End Select

            Next

            ' A final pass over the whole of SourcePath reaches version-named folders that no
            ' section lists.
            Call myFiles.DeleteFoldersContainingString(SourcePath, BUNDLE_VERSION.ToString, SourcePath)

            Return True


        Catch ex As Exception
            Return False

        End Try


    End Function

    ''' <summary>
    ''' Recursively deletes every file under inPath, clearing the read-only attribute first. It
    ''' returns False if inPath is missing or any step throws.
    ''' </summary>
    Public Function DeleteFolder(ByVal inPath As String) As Boolean
        Dim intCount As Integer

        Dim arrayFiles() As String
        Dim arrayFolders() As String

        Try

            If Not IO.Directory.Exists(inPath) Then
                Return False
            End If

            arrayFiles = IO.Directory.GetFiles(inPath)
            arrayFolders = IO.Directory.GetDirectories(inPath)

            ' For an empty folder GetFiles returns an empty array whose UBound is -1, so the loop
            ' body does not run.
            For intCount = LBound(arrayFiles) To UBound(arrayFiles)
                Call GetFolderFromPath(arrayFiles(intCount))

                ' File.Delete cannot remove a read-only file, so the attribute is cleared first.
                Call SetFileReadAccess(arrayFiles(intCount), False)

                IO.File.Delete(arrayFiles(intCount))

            Next

            For intCount = LBound(arrayFolders) To UBound(arrayFolders)
                Call GetFolderFromPath(arrayFolders(intCount))
                ' The folder's read-only attribute is cleared before descending into it, in the
                ' same way as for files.
                Call SetFolderReadAccess(arrayFolders(intCount), False)

                ' Only files are deleted, at every level. The folders themselves stay in place. A
                ' failure below stops the walk as one at this level does.
                If Not DeleteFolder(arrayFolders(intCount)) Then Return False

            Next

            Return True

        Catch ex As Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads the download settings from the registry, using the constants above when a value is
    ''' absent. The Boolean fields are assigned from GetSetting's text, so that text must convert to
    ''' Boolean, for example "True" or "False".
    ''' </summary>
    Public Sub LoadDownloadDefaults()

        With myDownloadData

            .isServer = GetSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "IsServer", "False")
            .createScript = GetSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "CreateScript", "True")
            .DownloadPath = GetSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "DownloadPath", DEFAULT_LOCAL_PATH)
            .ExtractPath = GetSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "ExtractPath", DEFAULT_LOCAL_PATH)
            .InstallScriptPath = GetSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "InstallScriptPath", "DalnoLio_C3D_2018_Install.bat")
            .zipFilename = GetSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "Filename", FTP_ZIP_FILE)
            .ftpPath = GetSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "ftpPath", FTP_FOLDER)
            .AutoUpdate = GetSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "AutoUpdate", "True")
            .ReDownload = GetSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "ReDownload", "False")

        End With

        ' Also sets where GetLatestUpdateAvailable saves the date file, so this must run before
        ' that call.
        myLatestUpdateFile = IO.Path.Combine(Environ("TEMP"), FTP_DATE_FILE)

    End Sub

    ''' <summary>
    ''' Writes every download field back. Booleans are stored through ToString, which gives the
    ''' "True" or "False" text that the loader converts back.
    ''' </summary>
    Public Sub SaveDownloadDefaults()

        With myDownloadData
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "IsServer", .isServer.ToString)
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "CreateScript", .createScript.ToString)
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "DownloadPath", .DownloadPath)
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "ExtractPath", .ExtractPath)
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "InstallScriptPath", .InstallScriptPath)
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "Filename", .zipFilename)
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "ftpPath", .ftpPath)
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "AutoUpdate", .AutoUpdate.ToString)
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "ReDownload", .ReDownload.ToString)
        End With

    End Sub

    ''' <summary>
    ''' Changes only the FTP folder, in memory and in the registry, and leaves the other download
    ''' values as they are.
    ''' </summary>
    Public Sub SaveFTPPath(ByVal newPath As String)
        With myDownloadData
            .ftpPath = newPath
            SaveSetting("DalnoLio Civil 3D Uninstaller", "Settings 2018", "ftpPath", .ftpPath)

        End With
    End Sub

    ''' <summary>
    ''' Loads the registry defaults into myIniParamDefaults and the path fields. When a value is
    ''' missing, the constants supply it, or, for the source INI, the bundle does.
    ''' </summary>
    Public Sub LoadDefaults()

        With myIniParamDefaults
            .AutoDWGStart = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoDWGStart", "false")
            .AutoLockUpdate = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoLockUpdate", "false")
            .AutoUpdate = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoUpdate", "false")
            ' The stored text is converted to a Date on assignment. SaveDefaults writes this value
            ' with ToShortDateString.
            .LastUpdateInstalled = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "LastUpdate", DATE_MIN)
            .UpdatePath = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "UpdatePath", DALNOLIO_UPDATE_PATH)
        End With

        myWhatsNewDoc = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "WhatsNewDoc", WHATS_NEW_DOC_DEFAULT)

        myIniFilename = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File", DEPLOYMENT_INI)
        ' Defaults to the bundle's source INI, which is why myBundle is created before this runs.
        myIniSourceFilename = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Source Ini File", myBundle.BundleSourceINI)

        myLatestUpdateFileServer = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Last Update File", SERVER_DATE_TOKEN)

        ' Replaces the field's initial True; the IsDalnoLioNode property reads the inverse of this
        ' value.
        isConsultantNode = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "IsConsultantNode", "True")

    End Sub

    ''' <summary>
    ''' Persists the active parameters rather than the last loaded defaults: myIniParams is copied
    ''' into myIniParamDefaults first, so the two agree afterwards.
    ''' </summary>
    Public Sub SaveDefaults()

        myIniParamDefaults = myIniParams

        With myIniParamDefaults
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoDWGStart", .AutoDWGStart.ToString)
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoLockUpdate", .AutoLockUpdate.ToString)
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoUpdate", .AutoUpdate.ToString)
            ' Only the date part is stored, so any time of day in LastUpdateInstalled is dropped.
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "LastUpdate", .LastUpdateInstalled.ToShortDateString)
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "UpdatePath", .UpdatePath)
        End With

        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "WhatsNewDoc", myWhatsNewDoc)

        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File", myIniFilename)
        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Source Ini File", myIniSourceFilename)

        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Last Update File", myLatestUpdateFileServer)

        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "IsConsultantNode", isConsultantNode.ToString)

    End Sub

    ''' <summary>
    ''' Deletes each value one by one. DeleteSetting raises an error for a missing value, and On
    ''' Error Resume Next keeps that from stopping removal of the rest.
    ''' </summary>
    Public Sub RemoveDefaults()
        On Error Resume Next

        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoDWGStart")
        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoLockUpdate")
        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoUpdate")
        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "LastUpdate")
        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "UpdatePath")
        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "WhatsNewDoc")
        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File")
        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Source Ini File")
        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Last Update File")
        DeleteSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "IsConsultantNode")

    End Sub

    ''' <summary>
    ''' Writes a .reg text file that mirrors the registry layout GetSetting uses under
    ''' HKEY_CURRENT_USER, so the settings can be imported on another machine. Values come from
    ''' myIniParamDefaults and the current path fields, not from the active parameters.
    ''' </summary>
    Public Sub SaveRegistryFile(ByVal regFilename As String)

        Dim wrtr As IO.StreamWriter

        wrtr = New IO.StreamWriter(regFilename)

        wrtr.WriteLine("Windows Registry Editor Version 5.00")
        wrtr.WriteLine("")
        ' The parent key is written before its subkeys, and a blank line separates each block of
        ' the file.
        wrtr.WriteLine("[HKEY_CURRENT_USER\Software\VB and VBA Program Settings\DALNOLIO CIVIL 3D SETTINGS]")
        wrtr.WriteLine("")
        wrtr.WriteLine("[HKEY_CURRENT_USER\Software\VB and VBA Program Settings\DALNOLIO CIVIL 3D SETTINGS\CIVIL 3D 2018 SETTINGS]")
        wrtr.WriteLine("""LastUpdate""=""" + myIniParamDefaults.LastUpdateInstalled.ToShortDateString + """")
        ' Backslashes are doubled because .reg string values treat a backslash as an escape
        ' character, so a path with one separator is written with two.
        wrtr.WriteLine("""UpdatePath""=""" + Replace(myIniParamDefaults.UpdatePath, "\", "\\") + """")
        wrtr.WriteLine("""WhatsNewDoc""=""" + Replace(WhatsNewDoc, "\", "\\") + """")
        wrtr.WriteLine("""Deployment Ini File""=""" + Replace(myIniFilename, "\", "\\") + """")
        wrtr.WriteLine("""Source Ini File""=""" + Replace(myIniSourceFilename, "\", "\\") + """")
        wrtr.WriteLine("""Last Update File""=""" + Replace(myLatestUpdateFileServer, "\", "\\") + """")
        wrtr.WriteLine("""IsConsultantNode""=""" + isConsultantNode.ToString + """")

        wrtr.WriteLine("")
        wrtr.WriteLine("[HKEY_CURRENT_USER\Software\VB and VBA Program Settings\DALNOLIO CIVIL 3D SETTINGS\Settings]")
        ' A fixed value under a shared Settings key, written as the text "True".
        wrtr.WriteLine("""IsCivil3D2018""=""True""")

        wrtr.WriteLine("")
        wrtr.WriteLine("[HKEY_CURRENT_USER\Software\VB And VBA Program Settings\DALNOLIO CIVIL 3D SETTINGS\DalnoLio Bundle Settings - 2018]")
        wrtr.WriteLine("""BundleSourcePath""=""" + Replace(myBundle.BundleSourcePath, "\", "\\") + """")
        wrtr.WriteLine("""BundleSourceINI""=""" + Replace(myBundle.BundleSourceINI, "\", "\\") + """")
        wrtr.WriteLine("""BundleSourceRoot""=""" + Replace(myBundle.BundleSourceRoot, "\", "\\") + """")

        wrtr.WriteLine("")
        wrtr.Close()
        wrtr.Dispose()

    End Sub

    Public Sub SaveBundleDefaults()

        ' Hands the saving of the bundle paths to the bundle object.
        Call myBundle.SaveBundleDefaults()

    End Sub

    Public Function BundleRemove() As Boolean
        ' The empty message argument means no failure text comes back; only the Boolean is
        ' returned.
        Return myBundle.RemoveBundle("")
    End Function

    Public Function BundleRemoveDisabled() As Boolean
        Return myBundle.RemoveDisabledBundle("")
    End Function


    Public Function BundleEnable() As Boolean
        Return myBundle.EnableBundle()
    End Function

    Public Function BundleDisable() As Boolean
        Return myBundle.DisableBundle()
    End Function


    Public Function SaveCivil3DDefaults() As Boolean
        Return myC3D.SetDefaultVersion()

    End Function


    ''' <summary>
    ''' Chooses the deployment INI in this order: an explicit name, then DEPLOYMENT_INI if that file
    ''' exists, then an empty string. For example, a call with no argument on a machine without that
    ''' file leaves myIniFilename empty, and IniFileExists then returns False.
    ''' </summary>
    Public Function SetIniFileName(Optional ByVal FileName As String = "") As String

        ' Cleared first so that the Case Else branch leaves it empty rather than keeping the
        ' previous name.
        myIniFilename = ""

        Select Case True
            Case FileName.Length > 0
                myIniFilename = FileName
            Case IO.File.Exists(DEPLOYMENT_INI)
                myIniFilename = DEPLOYMENT_INI
            Case Else

        End Select

        Return myIniFilename
    End Function

    ''' <summary>
    ''' Reads the five parameters from one INI, each from its own section and key, falling back to
    ''' False or DALNOLIO_UPDATE_PATH. A missing file or any exception gives the default structure:
    ''' all False, Date.MinValue rather than DATE_MIN, and no path.
    ''' </summary>
    Public Function LoadIniParameters(ByVal iniFileName As String) As IniParameters

        Dim sDate As String

        If Not IO.File.Exists(iniFileName) Then
            Return Nothing
        End If


        Try

            Using iniFile As New clsIniFile


                ' With on the function name writes straight into the implicit return value, which
                ' the method returns when it ends normally.
                With LoadIniParameters

                    ' Each value arrives as text and is converted to Boolean on assignment. Text
                    ' that cannot be converted throws and ends in the Catch below.
                    .AutoDWGStart = iniFile.GetINIString(iniFileName, "AUTO_DWG_START", "Start", "False")
                    .AutoLockUpdate = iniFile.GetINIString(iniFileName, "AUTO_LOCK_UPDATE", "Update", "False")
                    .AutoUpdate = iniFile.GetINIString(iniFileName, "AUTO_UPDATE", "Update", "False")
                    sDate = iniFile.GetINIString(iniFileName, "LAST_UPDATE", "Date", "")
                    .UpdatePath = iniFile.GetINIString(iniFileName, "UPDATE_PATH", "Path", DALNOLIO_UPDATE_PATH)

                    ' The cases are tried in order: blank text, then text starting with "00", then
                    ' a parse attempt. For example, "" and "00/00/0000" both give DATE_MIN, while
                    ' valid date text is kept.
                    Select Case True
                        Case Len(Trim(sDate)) = 0
                            .LastUpdateInstalled = CDate(DATE_MIN)

                        Case Left(Trim(sDate), 2) = "00"
                            .LastUpdateInstalled = CDate(DATE_MIN)

                        Case Else
                            Try
                                .LastUpdateInstalled = CDate(sDate)

                            Catch
                                .LastUpdateInstalled = CDate(DATE_MIN)

                            End Try

                    End Select

                End With

            End Using

        Catch ex As Exception
            LoadIniParameters = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Builds the ordered section list from an INI. The SECTIONS key of CONFIGURATION gives N, keys
    ''' "1" to N give the section names, and each named section supplies its Source, Target and
    ''' flags. A missing file gives Count 0 with no list or dictionary.
    ''' </summary>
    Public Function LoadIniSections(ByVal iniFilename As String, ByVal UpdatePath As String) As ConfigurationSectionData

        Dim ConfigData As ConfigurationSectionData

        Dim iCount As Integer

        Dim sectionName As String

        Dim UpdateData As ConfigUpdatePath

        If Not IO.File.Exists(iniFilename) Then
            ConfigData.Count = 0
            ConfigData.SectionDict = Nothing
            ConfigData.SectionNames = Nothing
            Return ConfigData
        End If


        Try

            Using iniFile As New clsIniFile

                ' The fallback "0" makes an INI without the key produce no sections; the text is
                ' converted to Integer on assignment.
                ConfigData.Count = iniFile.GetINIString(iniFilename, "CONFIGURATION", "SECTIONS", "0")
                ConfigData.SectionNames = New List(Of String)
                ConfigData.SectionDict = New Dictionary(Of String, ConfigUpdatePath)


                For iCount = 1 To ConfigData.Count

                    sectionName = iniFile.GetINIString(iniFilename, "CONFIGURATION", iCount.ToString, "")

                    ' Blank entries are skipped, so a gap in the numbering leaves that slot out.
                    ' For example, SECTIONS=3 with key 2 blank yields two sections.
                    If sectionName.Length > 0 Then

                        UpdateData.SectionName = sectionName

                        ' Each flag defaults to true when its key is missing from the section.
                        UpdateData.ClearFirst = iniFile.GetINIString(iniFilename, sectionName, "ClearFirst", "true")
                        UpdateData.CreateFolder = iniFile.GetINIString(iniFilename, sectionName, "CreateFolder", "true")
                        UpdateData.Overwrite = iniFile.GetINIString(iniFilename, sectionName, "Overwrite", "true")
                        UpdateData.SourcePath = Replace(iniFile.GetINIString(iniFilename, sectionName, "Source", ""), "/", "\")

                        ' The leading backslash is removed so that Path.Combine does not treat the
                        ' source as rooted and drop UpdatePath. For example, "/Support/a.dwt"
                        ' becomes "\Support\a.dwt", then "Support\a.dwt", which is joined under
                        ' UpdatePath.
                        If Left(UpdateData.SourcePath, 1) = "\" Then
                            UpdateData.SourcePath = Mid(UpdateData.SourcePath, 2)
                        End If

                        UpdateData.TargetPath = Replace(iniFile.GetINIString(iniFilename, sectionName, "Target", ""), "/", "\")
                        ' The placeholders are replaced after the slash conversion, so the user
                        ' name and local app data path go in exactly as the environment gives
                        ' them.
                        UpdateData.TargetPath = Replace(UpdateData.TargetPath, USERNAME_VARIABLE, Environ("USERNAME"))
                        UpdateData.TargetPath = Replace(UpdateData.TargetPath, LOCALAPPDATA_VARIABLE, Environ("LOCALAPPDATA"))

                        UpdateData.SourceFullPath = IO.Path.Combine(UpdatePath, UpdateData.SourcePath)

                        ConfigData.SectionNames.Add(sectionName)
                        ' Dictionary.Add throws on a name already added, for example the same
                        ' section listed under two numbers, and the Catch then returns an empty
                        ' result for the whole file.
                        ConfigData.SectionDict.Add(sectionName, UpdateData)

                    End If

                Next

                ' Count now reflects the sections actually loaded rather than the SECTIONS value.
                ConfigData.Count = ConfigData.SectionDict.Count

            End Using


        Catch ex As Exception
            ' Nothing here gives the default structure: Count 0 with no list or dictionary, the
            ' same shape as in the missing-file case.
            Return Nothing

        End Try

        Return ConfigData

    End Function

    ''' <summary>
    ''' Looks up one section of the deployment INI loaded after an install. It returns an empty
    ''' ConfigUpdatePath when no sections are loaded or the name is absent.
    ''' </summary>
    Public Function GetSection(ByVal SectionName As String) As clsDalnoLio_Civil3D2018_Configuration.ConfigUpdatePath
        If myConfigSections.Count <= 0 Then
            Return Nothing
        End If

        Try

            ' The name must match the INI spelling exactly, because List.Contains and the
            ' dictionary both use the default case-sensitive string comparison.
            If myConfigSections.SectionNames.Contains(SectionName) Then
                Return myConfigSections.SectionDict.Item(SectionName)
            Else
                Return Nothing
            End If


        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    Public Property WhatsNewDoc() As String
        Get
            Return myWhatsNewDoc
        End Get
        Set(ByVal Value As String)
            myWhatsNewDoc = Value
        End Set
    End Property

    ''' <summary>
    ''' DownloadData is a structure, so Get returns a copy. Changing a field of the returned value
    ''' does not change the stored settings until it is assigned back through Set.
    ''' </summary>
    Public Property Download() As DownloadData

        Get
            Return myDownloadData
        End Get
        Set(ByVal Value As DownloadData)
            myDownloadData = Value
        End Set

    End Property

    ''' <summary>
    ''' Passes straight through to myC3D; this class keeps no copy of the path.
    ''' </summary>
    Public Property Civil3DPath() As String
        Get
            Return myC3D.Civil3DPath
        End Get
        Set(ByVal Value As String)
            myC3D.Civil3DPath = Value
        End Set
    End Property

    Public Property Civil3DProfileID() As clsDalnoLio_Civil3D.Civil3DProfile
        Get
            Return myC3D.ProfileID
        End Get
        Set(ByVal Value As clsDalnoLio_Civil3D.Civil3DProfile)
            myC3D.ProfileID = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting this changes only the in-memory path; SaveDefaults writes it to the registry.
    ''' </summary>
    Public Property DeploymentINIFile() As String
        Get
            Return myIniFilename
        End Get
        Set(ByVal Value As String)
            myIniFilename = Value
        End Set
    End Property

    Public Property SourceINIFile() As String
        Get
            Return myIniSourceFilename
        End Get
        Set(ByVal Value As String)
            myIniSourceFilename = Value
        End Set
    End Property

    Public Property LatestUpdateFile() As String
        Get
            Return myLatestUpdateFile
        End Get
        Set(ByVal Value As String)
            myLatestUpdateFile = Value
        End Set
    End Property

    Public Property LatestUpdateFileServer() As String
        Get
            Return myLatestUpdateFileServer
        End Get
        Set(ByVal Value As String)
            myLatestUpdateFileServer = Value
        End Set
    End Property

    ''' <summary>
    ''' Set once by the constructor from the downloaded date file and read by UpdatesInstall as the
    ''' date to record.
    ''' </summary>
    Public Property LatestUpdateAvailable() As Date
        Get
            Return myLatestUpdateAvailable
        End Get
        Set(ByVal Value As Date)
            myLatestUpdateAvailable = Value
        End Set
    End Property

    Public Property LatestUpdateServer() As Date
        Get
            Return myLatestUpdateServer
        End Get
        Set(ByVal Value As Date)
            myLatestUpdateServer = Value
        End Set
    End Property


    ''' <summary>
    ''' These three properties read and write the active parameters only. They reach the registry
    ''' through SaveDefaults, and UpdatesInstall overwrites LastUpdateInstalled and UpdatePath.
    ''' </summary>
    Public Property LastUpdateInstalled() As Date
        Get
            Return myIniParams.LastUpdateInstalled
        End Get
        Set(ByVal Value As Date)
            myIniParams.LastUpdateInstalled = Value
        End Set
    End Property

    Public Property AutoUpdate() As Boolean
        Get
            Return myIniParams.AutoUpdate
        End Get
        Set(ByVal Value As Boolean)
            myIniParams.AutoUpdate = Value
        End Set
    End Property

    Public Property UpdatePath() As String
        Get
            Return myIniParams.UpdatePath
        End Get
        Set(ByVal Value As String)
            myIniParams.UpdatePath = Value
        End Set
    End Property

    ''' <summary>
    ''' The bundle properties pass straight through to myBundle, so setting them later does not
    ''' change the source sections loaded in the constructor.
    ''' </summary>
    Public Property BundleSourceINI() As String
        Get
            Return myBundle.BundleSourceINI
        End Get
        Set(ByVal Value As String)
            myBundle.BundleSourceINI = Value
        End Set
    End Property

    Public Property BundleSourceRoot() As String
        Get
            Return myBundle.BundleSourceRoot
        End Get
        Set(ByVal Value As String)
            myBundle.BundleSourceRoot = Value
        End Set
    End Property

    Public Property BundlePath() As String
        Get
            Return myBundle.BundlePath
        End Get
        Set(ByVal Value As String)
            myBundle.BundlePath = Value
        End Set
    End Property

    Public Property BundleDisabledPath() As String
        Get
            Return myBundle.BundleDisabledPath
        End Get
        Set(ByVal Value As String)
            myBundle.BundleDisabledPath = Value
        End Set
    End Property

    Public Property BundleSourcePath() As String
        Get
            Return myBundle.BundleSourcePath
        End Get
        Set(ByVal Value As String)
            myBundle.BundleSourcePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only because the path is fixed at construction.
    ''' </summary>
    Public ReadOnly Property LogFilename() As String
        Get
            Return myLogFile
        End Get
    End Property


    '
    ' Public method declarations
    '

    Public Function CopyFolder(ByVal inPath As String, _
                                ByVal outPath As String, _
                                ByVal NewerThan As Date, _
                                ByVal UseNewerThanDate As Boolean, _
                                 ByVal Overwrite As Boolean, _
                                Optional ByVal lblMessageUpdate As Label = Nothing) As Integer
        ' Copies the files of inPath into outPath, then recurses into each sub folder, and returns
        ' the number of files copied. On an exception it returns the count so far negated, so
        ' callers use Math.Abs to total the files while the sign shows that an error occurred.
        Dim arrayFiles() As String
        Dim arrayFolders() As String

        Dim intIndex As Integer

        Dim relativeInPath As String
        Dim relativeToPath As String

        Dim intFileFolderCount As Integer = 0 'base return value - returned as negative if error occurs

        Dim intFilesCopied As Integer

        Dim blnFileCopied As Boolean
        Dim blnShowCopyPathUpdate As Boolean

        ' Only the top-level call can show progress, since the recursive calls below pass no
        ' label.
        blnShowCopyPathUpdate = Not IsNothing(lblMessageUpdate)

        myLog.WriteLine("")
        myLog.WriteLine(vbTab & vbTab & "````````````````````````````````````````````````")
        myLog.WriteLine(vbTab & vbTab & "Copying Folder")

        Try

            myLog.WriteLine(vbTab & vbTab & vbTab & "--> Source Path:  " + inPath)

            If Not IO.Directory.Exists(inPath) Then
                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Source Path does not exist")
                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Folder copy skipped")
                ' Nothing has been counted yet, so a missing source returns 0; the log lines above
                ' record why.
                Return intFileFolderCount * -1  'return a negative value if an error occurs; i.e., folder isn't present
            End If

            myLog.WriteLine(vbTab & vbTab & vbTab & "--> Target Path: " + outPath)

            If blnShowCopyPathUpdate Then
                lblMessageUpdate.Text = outPath
            End If

            Application.DoEvents()

            If Not IO.Directory.Exists(outPath) Then

                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Target Path does not exist")
                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Creating folder")

                ' CreateDirectory also creates any missing parent folders, so a deep target path
                ' is handled in one call.
                IO.Directory.CreateDirectory(outPath)


            End If
            arrayFiles = IO.Directory.GetFiles(inPath)
            arrayFolders = IO.Directory.GetDirectories(inPath)

            myLog.WriteLine("")
            myLog.WriteLine(vbTab & vbTab & vbTab & "--> Copying Files")

            For intIndex = LBound(arrayFiles) To UBound(arrayFiles)

                intFilesCopied = 0

                ' Only the file name is kept, so each file lands directly in outPath under the
                ' same name.
                relativeInPath = GetFolderFromPath(arrayFiles(intIndex))
                relativeToPath = IO.Path.Combine(outPath, relativeInPath)

                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Source File: " + arrayFiles(intIndex))
                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target File: " + relativeToPath)

                ' A missing target is always copied, whatever Overwrite and the dates say.
                If Not IO.File.Exists(relativeToPath) Then

                    If blnShowCopyPathUpdate Then
                        lblMessageUpdate.Text = relativeToPath
                    End If

                    Application.DoEvents()
                    IO.File.Copy(arrayFiles(intIndex), relativeToPath, True)
                    intFileFolderCount += 1

                    myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target does not exist, file copied")


                ElseIf Overwrite Then
                    myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target exists, Overwrite = True")

                    If UseNewerThanDate Then
                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "---> Last update date in ini file used for date comparison")
                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "----> Last ini update date:" + NewerThan.ToString)
                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "----> Source file last update date:" + _
                                        IO.File.GetLastWriteTime(arrayFiles(intIndex)).ToString)


                        ' Compares the source write time with the fixed NewerThan date. For
                        ' example, with NewerThan at noon, a source written later that day is
                        ' copied and one written that morning is not.
                        blnFileCopied = IsDateNewer(NewerThan, _
                                                    IO.File.GetLastWriteTime(arrayFiles(intIndex)))


                    Else

                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "---> Source and Target file modification dates used for date comparison")
                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "----> Target file last update date:" + IO.File.GetLastWriteTime(relativeToPath).ToString)
                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "----> Source file last update date:" + IO.File.GetLastWriteTime(arrayFiles(intIndex)).ToString)


                        ' Compares against the existing target's write time instead, so only
                        ' sources newer than their copy replace it.
                        blnFileCopied = IsDateNewer(IO.File.GetLastWriteTime(relativeToPath), _
                                                IO.File.GetLastWriteTime(arrayFiles(intIndex)))

                    End If

                    If blnFileCopied Then
                        If blnShowCopyPathUpdate Then
                            lblMessageUpdate.Text = IO.Path.Combine(outPath, relativeInPath)
                        End If

                        Application.DoEvents()

                        ' File.Copy with overwrite fails on a read-only target, so the flag is
                        ' cleared first. The target exists here because this branch follows the
                        ' existence test.
                        Call SetFileReadAccess(IO.Path.Combine(outPath, relativeInPath), False)


                        IO.File.Copy(arrayFiles(intIndex), IO.Path.Combine(outPath, relativeInPath), True)
                        intFileFolderCount += 1
                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Date comparison = True, file copied")
                    Else
                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Date comparison = False, file not copied")
                    End If


                Else
                    myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target exists, Overwrite = False, file not copied")

                End If

            Next

            myLog.WriteLine("")
            myLog.WriteLine(vbTab & vbTab & "Files copied from folder: " + intFileFolderCount.ToString)
            myLog.WriteLine(vbTab & vbTab & "````````````````````````````````````````````````")
            myLog.WriteLine(vbTab & vbTab & vbTab & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")

            myLog.WriteLine(vbTab & vbTab & vbTab & "--> Copying sub folders")

            ' Sub folders are handled after all the files at this level, depth first.
            For intIndex = LBound(arrayFolders) To UBound(arrayFolders)

                relativeInPath = GetFolderFromPath(arrayFolders(intIndex))
                relativeToPath = IO.Path.Combine(outPath, relativeInPath)

                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Sub folder source: " + relativeInPath)
                myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Sub folder target: " + relativeToPath)

                If (IO.Directory.Exists(relativeToPath)) Then
                    ' An existing target folder has its read-only attribute cleared, and a missing
                    ' one is created so the recursive call finds it.
                    Call SetFolderReadAccess(relativeToPath, False)
                Else
                    myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Creating target folder")
                    IO.Directory.CreateDirectory(relativeToPath)
                End If

                ' The recursive call gets no label, so only the top level updates the form.
                intFilesCopied = CopyFolder(arrayFolders(intIndex), _
                                            relativeToPath, _
                                            NewerThan, _
                                            UseNewerThanDate, _
                                            Overwrite)

                ' A sub folder that failed partway still adds the files it copied: a child
                ' returning -2 adds 2, and this level's result stays positive unless this level
                ' itself throws.
                intFileFolderCount += Math.Abs(intFilesCopied)

                myLog.WriteLine(vbTab & vbTab & vbTab & "--> Sub folder files copied: " + intFilesCopied.ToString)
                myLog.WriteLine(vbTab & vbTab & vbTab & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")

            Next

            Return intFileFolderCount

        Catch ex As Exception
            myLog.WriteError(ex.Message, "", "")
            ' Negating the partial count reports the error while keeping the number copied; for
            ' example, 3 files copied before a failure gives -3.
            Return intFileFolderCount * -1

        End Try

    End Function


    ''' <summary>
    ''' Returns the text after the last backslash; for example, "C:\a\b\c.txt" gives "c.txt". A path
    ''' ending in a backslash gives an empty string, and a path without one is returned whole.
    ''' </summary>
    Public Function GetFolderFromPath(ByVal inPath As String) As String
        Dim inLevels() As String

        Dim outNameArray As String

        Try

            inLevels = inPath.Split("\"c)

            outNameArray = inLevels(UBound(inLevels))

            Return outNameArray


        Catch ex As Exception
            myLog.WriteError(ex.Message, "", "")
            Return ""

        End Try


    End Function

    Private Function IsDateNewer(ByVal dateOld As Date, _
                                 ByVal dateNew As Date) As Boolean

        ' True when dateNew is strictly later. Equal times return False, so a file whose times
        ' match is not copied.
        Return (dateNew > dateOld)

    End Function


    ''' <summary>
    ''' Changes only the read-only bit: Or sets it and And Not clears it, leaving the hidden, system
    ''' and other attributes as they were.
    ''' </summary>
    Public Sub SetFolderReadAccess(ByVal FolderName As String, _
                                    ByVal SetReadOnly As Boolean)

        Dim folderObject As IO.DirectoryInfo

        folderObject = New IO.DirectoryInfo(FolderName)

        If SetReadOnly Then
            folderObject.Attributes = folderObject.Attributes Or IO.FileAttributes.ReadOnly
        Else
            folderObject.Attributes = folderObject.Attributes And (Not IO.FileAttributes.ReadOnly)
        End If

    End Sub

    Public Function IsFolderReadonly(ByVal FolderName As String) As Boolean

        Dim folderObject As IO.DirectoryInfo

        folderObject = New IO.DirectoryInfo(FolderName)

        ' Masks out every attribute but read-only, so other flags on the folder do not affect the
        ' answer.
        Return ((folderObject.Attributes And IO.FileAttributes.ReadOnly) <> 0)

    End Function

    Public Sub SetFileReadAccess(ByVal FileName As String, _
                                 ByVal SetReadOnly As Boolean)

        Dim fileObject As IO.FileInfo

        fileObject = New IO.FileInfo(FileName)

        ' Setting IsReadOnly through a FileInfo for a missing file throws FileNotFoundException,
        ' so the file must exist.
        fileObject.IsReadOnly = SetReadOnly

    End Sub

    Public Function IsFileReadOnly(ByVal FileName As String) As Boolean

        Dim fileObject As IO.FileInfo

        fileObject = New IO.FileInfo(FileName)

        Return fileObject.IsReadOnly

    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the disposedValue flag is set and no member is released here, so repeated calls
        ' have no further effect.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

End Class
