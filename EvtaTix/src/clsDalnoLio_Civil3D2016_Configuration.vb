' Manages the settings for installing, updating and removing a versioned bundle. It reads values
' from the registry, from deployment INI files and from a downloaded date file, then copies the
' files and folders listed in INI sections to their targets. The constructor loads the bundle
' defaults, the registry settings and the download settings, and fetches the latest available
' update date. It then reads three INI files (deployed, disabled and bundle source) into
' IniParameters values and picks which one is active. UpdatesInstall opens a log in TEMP, settles
' whether the bundle is enabled or disabled, and walks the source INI sections through
' UpdatesCopy, CopyFolder and DeleteFolder, which all write to that shared log. Settings go to and
' from the registry through GetSetting and SaveSetting, and SaveRegistryFile can export them to a
' .reg file.
Option Explicit On
Option Infer Off

Public Class clsDalnoLio_Civil3D2016_Configuration
    Implements IDisposable

    ''' <summary>
    ''' LoadDefaults, SaveDefaults and SaveRegistryFile all share these registry application and
    ''' section names, so changing either one changes where the settings are stored and read.
    ''' </summary>
    Private Const DALNOLIO_CIVIL3D_SETTINGS As String = "DALNOLIO CIVIL 3D SETTINGS"
    Private Const DALNOLIO_CIVIL3D_VERSION_SETTINGS As String = "CIVIL 3D 2016 SETTINGS"

    ''' <summary>
    ''' BUNDLE_VERSION is passed to the bundle loader, and UpdatesRemove passes its text form,
    ''' "2016", to DeleteFoldersContainingString.
    ''' </summary>
    Private Const BUNDLE_VERSION As Integer = 2016

    ''' <summary>
    ''' These deployed INI paths for the enabled and disabled bundle folders are only defaults,
    ''' because LoadDefaults lets registry values replace them.
    ''' </summary>
    Private Const DEPLOYMENT_INI As String = "C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.bundle\Contents\Resources\deploywiconfig16.ini"
    Private Const DEPLOYMENT_INI_DISABLED As String = "C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.disabled_bundle\Contents\Resources\deploywiconfig16.ini"
    ''' <summary>
    ''' Default for the WhatsNewDoc registry value that LoadDefaults reads.
    ''' </summary>
    Private Const WHATS_NEW_DOC_DEFAULT As String = "C:\DalnoLio\Downloads\C3D 2016\Stnd\C3D2016_Local\C3D2016_bundle\DalnoLio20186.bundle\Contents\Resources\c3d16-Whatsnew.pdf"
    ''' <summary>
    ''' Default path of the server date file that GetLastestUpdateOnServer reads; the registry value
    ''' "Last Update File" can replace it.
    ''' </summary>
    Private Const SERVER_DATE_TOKEN As String = "C:\DalnoLio\Downloads\C3D 2016\Stnd\c3d2016_Setup\update2016.date"
    Private Const LOG_FILENAME As String = "DalnoLio Civil 3D Updater - 2016.log"

    Public Const DALNOLIO_APP_PATH As String = "C:\DalnoLio\Stnd\Apps"

    ''' <summary>
    ''' LoadIniSections searches each source path for DALNOLIO_UPDATE_PATH and swaps it for the
    ''' caller's update path; the same constant is also the fallback UpdatePath.
    ''' </summary>
    Private Const DALNOLIO_UPDATE_PATH As String = "C:\DalnoLio\Downloads\C3D 2016\Stnd"
    Private Const DEFAULT_LOCAL_PATH As String = "C:\DalnoLio\Downloads\C3D 2016"

    ''' <summary>
    ''' These remote folder and file names are the download defaults. The registry can replace the
    ''' folder and the zip name, but GetLatestUpdateAvailable and LoadDownloadDefaults use
    ''' FTP_DATE_FILE directly for the date file.
    ''' </summary>
    Private Const FTP_FOLDER As String = "https://downloads.example/Content/doc/c3d-64bit/Stnd/"
    Private Const FTP_ZIP_FILE As String = "wisdotc3d2016.zip"
    Private Const FTP_DATE_FILE As String = "update2016.txt"
    ''' <summary>
    ''' LoadIniSections replaces these placeholders in INI target paths: USERNAME_VARIABLE with the
    ''' USERNAME environment variable and LOCALAPPDATA_VARIABLE with LOCALAPPDATA. The match is
    ''' case-sensitive.
    ''' </summary>
    Private Const USERNAME_VARIABLE As String = "[username]"
    Private Const LOCALAPPDATA_VARIABLE As String = "%LocalAppData%"

    ''' <summary>
    ''' DATE_MIN is a string that serves as the "never updated" value. Each assignment to a Date
    ''' field converts it through the current culture, and it is also the registry default for
    ''' LastUpdate.
    ''' </summary>
    Public Const DATE_MIN As String = "01/01/1900"

    ''' <summary>
    ''' Download settings kept in the registry under "DalnoLio Civil 3D Downloader\Settings 2016".
    ''' Only the fields written in SaveDownloadDefaults are persisted.
    ''' </summary>
    Public Structure DownloadData
        ''' <summary>
        ''' ftpPath, zipFilename and dateFilename name the remote files; DownloadPath and
        ''' ExtractPath default to DEFAULT_LOCAL_PATH.
        ''' </summary>
        Public ftpPath As String
        Public zipFilename As String
        Public dateFilename As String

        Public DownloadPath As String
        Public SourceFilename As String
        Public DestinationFilename As String
        Public ExtractPath As String
        Public createScript As Boolean
        Public isServer As Boolean
        Public InstallScriptPath As String
        Public AutoUpdate As Boolean
        Public ReDownload As Boolean
        Public isPatched As Boolean
        Public IsSelectedCivil3DVersion As Boolean
        Public isUpToDate As Boolean
        Public UpdateWaiting As Boolean
        Public skipDownload As Boolean
        Public skipExtract As Boolean
        Public isInitialized As Boolean

        Public regFilename As String
        Public regFileRun As String
        Public scriptFilename As String
        Public isFirstRun As Boolean
    End Structure
    ''' <summary>
    ''' LoadDownloadDefaults fills this from the registry, and the Download property hands out
    ''' copies of it.
    ''' </summary>
    Public myDownloadData As DownloadData

    Public Structure IniParameters
        ''' <summary>
        ''' LoadIniParameters fills these from a deployment INI, where each setting sits in its own
        ''' section; LoadDefaults fills them from the registry.
        ''' </summary>
        Public LastUpdateInstalled As Date
        Public AutoUpdate As Boolean
        Public AutoLockUpdate As Boolean
        Public AutoDWGStart As Boolean
        Public UpdatePath As String
    End Structure

    ''' <summary>
    ''' myIniParams is the active set that the LastUpdateInstalled, AutoUpdate and UpdatePath
    ''' properties read and write; the constructor picks it from the deployed, disabled or source
    ''' INI.
    ''' </summary>
    Private myIniParams As IniParameters
    Private myIniParamsDisabled As IniParameters
    ''' <summary>
    ''' myIniParamsSource comes from the bundle source INI and replaces myIniParams after an
    ''' install; myIniParamDefaults mirrors what was last loaded from or saved to the registry.
    ''' </summary>
    Private myIniParamsSource As IniParameters
    Private myIniParamDefaults As IniParameters

    Public Structure ConfigUpdatePath
        ''' <summary>
        ''' One INI section describing a file or folder to copy: SourceFullPath is the source after
        ''' root substitution, and TargetPath has its placeholders expanded.
        ''' </summary>
        Public SectionName As String
        Public SourcePath As String
        Public TargetPath As String
        Public CreateFolder As Boolean
        Public Overwrite As Boolean
        Public ClearFirst As Boolean
        Public UseIniDate As Boolean
        Public SourceFullPath As String
    End Structure
    Public Structure ConfigurationSectionData
        ''' <summary>
        ''' After a successful load, Count equals the number of entries in SectionDict, and
        ''' SectionNames keeps the INI order that UpdatesCopy follows.
        ''' </summary>
        Public Count As Integer
        Public SectionNames As List(Of String)
        Public SectionDict As Dictionary(Of String, ConfigUpdatePath)
        Public DalnoLioPath As String
        Public ConsultantPath As String
    End Structure
    ''' <summary>
    ''' myConfigSections is assigned only after UpdatesInstall and is what GetSection searches;
    ''' myConfigSectionsSource drives the copy itself.
    ''' </summary>
    Private myConfigSections As ConfigurationSectionData
    Private myConfigSectionsDisabled As ConfigurationSectionData
    Private myConfigSectionsSource As ConfigurationSectionData

    Private myIniFilename As String
    Private myIniDisabledFilename As String
    Private myIniSourceFilename As String

    ''' <summary>
    ''' myLatestUpdateFile is the TEMP copy of the downloaded date file, and myLatestUpdateAvailable
    ''' is the date on its first line; the Server pair does the same for the server-side date file.
    ''' </summary>
    Private myLatestUpdateFile As String
    Private myLatestUpdateAvailable As Date
    Private myLatestUpdateFileServer As String
    Private myLatestUpdateServer As Date

    ''' <summary>
    ''' myBundle and myC3D do the bundle and application work, and most public members below forward
    ''' to them.
    ''' </summary>
    Private myBundle As clsDalnoLio_Civil3D_Bundle
    Private myC3D As clsDalnoLio_Civil3D

    Private myLogFile As String
    ''' <summary>
    ''' Each UpdatesInstall call creates myLog and myForms anew; the copy helpers rely on both.
    ''' </summary>
    Private myLog As clsLogFile

    Private myForms As clsFormDialogs

    Private myWhatsNewDoc As String

    ''' <summary>
    ''' Starts as True, so IsDalnoLioNode reads False until LoadDefaults loads the registry value.
    ''' </summary>
    Private isConsultantNode As Boolean = True

    ''' <summary>
    ''' Loads every setting and INI file the class uses; GetLatestUpdateAvailable runs here, so each
    ''' construction downloads the remote date file.
    ''' </summary>
    Public Sub New()
        myBundle = New clsDalnoLio_Civil3D_Bundle

        ' Order matters here. The bundle defaults must load first because LoadDefaults falls back
        ' to myBundle.BundleSourceINI. LoadDownloadDefaults must run before
        ' GetLatestUpdateAvailable because it sets ftpPath and the TEMP file name the download
        ' writes to.
        myBundle.LoadBundleDefaults(BUNDLE_VERSION)
        Me.LoadDefaults()
        Me.LoadDownloadDefaults()

        ' A failed download, or a first line that does not parse, leaves DATE_MIN in
        ' myLatestUpdateAvailable.
        myLatestUpdateAvailable = GetLatestUpdateAvailable()
        myLatestUpdateServer = GetLastestUpdateOnServer()

        ' A missing INI gives Nothing, which for this structure means every field holds its zero
        ' value: False flags, a Nothing UpdatePath, and Date.MinValue rather than DATE_MIN.
        myIniParams = LoadIniParameters(myIniFilename)
        myIniParamsDisabled = LoadIniParameters(myIniDisabledFilename)

        myIniParamsSource = LoadIniParameters(myBundle.BundleSourceINI)
        ' The source sections are built with the source INI's own UpdatePath, so a source path
        ' under DALNOLIO_UPDATE_PATH is redirected to the root that INI names.
        myConfigSectionsSource = LoadIniSections(myBundle.BundleSourceINI, myIniParamsSource.UpdatePath)

        ' With no deployed INI, a disabled bundle's INI becomes the active set. Otherwise the
        ' source INI is used with LastUpdateInstalled reset to DATE_MIN, which marks the machine
        ' as never updated.
        If Not IniFileExists() Then
            If myBundle.IsBundleDisabled() Then
                myIniParams = myIniParamsDisabled
            Else
                myIniParams = myIniParamsSource
                myIniParams.LastUpdateInstalled = DATE_MIN
            End If
        End If

        myC3D = New clsDalnoLio_Civil3D()

        ' Uses BundleVersion from the bundle defaults loaded above, together with the DalnoLio
        ' profile.
        myC3D.SetCivil3DVersion(myBundle.BundleVersion, clsDalnoLio_Civil3D.Civil3DProfile.DalnoLio)

        ' Clears the value LoadDefaults read from the registry, so WhatsNewDoc stays empty until
        ' it is set through the property.
        myWhatsNewDoc = ""
        ' The log path depends on the TEMP environment variable; UpdatesInstall deletes and
        ' recreates this file on each run.
        myLogFile = System.IO.Path.Combine(Environ("TEMP"), LOG_FILENAME)

    End Sub
#Region "Public Functions"
    ''' <summary>
    ''' Inverse view of isConsultantNode: setting True stores False there, and SaveDefaults persists
    ''' the stored value.
    ''' </summary>
    Public Property IsDalnoLioNode() As Boolean
        Get
            IsDalnoLioNode = Not (isConsultantNode)
        End Get
        Set(value As Boolean)
            isConsultantNode = Not (value)
        End Set
    End Property

    ''' <summary>
    ''' Gives the same result as IsBundleSourceInstalled, since both ask the bundle object whether
    ''' its source exists.
    ''' </summary>
    Public Function BundleSourceINIExists() As Boolean
        BundleSourceINIExists = myBundle.BundleSourceExists()
    End Function

    Public Function IsBundleInstalled() As Boolean
        IsBundleInstalled = myBundle.IsBundleInstalled()
    End Function
    Public Function IsBundleSourceInstalled() As Boolean
        IsBundleSourceInstalled = myBundle.BundleSourceExists()
    End Function
    Public Function IsBundleEnabled() As Boolean
        IsBundleEnabled = myBundle.IsBundleEnabled()
    End Function
    Public Function IsBundleDisabled() As Boolean
        IsBundleDisabled = myBundle.IsBundleDisabled()
    End Function
    Public Function IsBundleEnabledAndDisabled() As Boolean
        IsBundleEnabledAndDisabled = myBundle.IsBundleEnabledAndDisabled()
    End Function
    Public Function IsCivil3DInstalled() As Boolean
        IsCivil3DInstalled = myC3D.IsCivil3DInstalled()
    End Function
    Public Function IsCivil3DRunning() As Boolean
        IsCivil3DRunning = myC3D.IsCivil3D2016Running()
    End Function
    Public Function IsCivil3DInitialized() As Boolean
        IsCivil3DInitialized = myC3D.IsCivil3DInitialized()
    End Function
    Public Function RemoveCivil3DUserAppDataFolders() As Boolean
        RemoveCivil3DUserAppDataFolders = myC3D.RemoveCivil3DUserAppDataFolders()
    End Function
    ''' <summary>
    ''' Checks myIniSourceFilename, which the registry can point at a file other than
    ''' myBundle.BundleSourceINI; the constructor reads the source settings from
    ''' myBundle.BundleSourceINI.
    ''' </summary>
    Public Function IniSourceFileExists() As Boolean
        IniSourceFileExists = System.IO.File.Exists(myIniSourceFilename)
    End Function

    ''' <summary>
    ''' File.Exists returns False for an empty name, so this is False after SetIniFileName finds
    ''' neither an argument nor the default INI.
    ''' </summary>
    Public Function IniFileExists() As Boolean
        IniFileExists = System.IO.File.Exists(myIniFilename)
    End Function
    Public Function LatestUpdateFileExists() As Boolean
        LatestUpdateFileExists = System.IO.File.Exists(myLatestUpdateFile)
    End Function
    Public Function LatestServerUpdateFileExists() As Boolean
        LatestServerUpdateFileExists = System.IO.File.Exists(myLatestUpdateFileServer)
    End Function
    ''' <summary>
    ''' Downloads the remote date file into TEMP and returns the date on its first line; any failure
    ''' along the way gives DATE_MIN.
    ''' </summary>
    Public Function GetLatestUpdateAvailable() As Date

        Dim LatestFTPDate As Date
        Dim FTPFile As String
        Dim ftpStream As System.IO.StreamReader
        Dim latestUpdate As String

        ' Path.Combine appends the file name to ftpPath, placing it directly after a trailing
        ' separator.
        FTPFile = System.IO.Path.Combine(myDownloadData.ftpPath, FTP_DATE_FILE)

        Try

            ' Deleting the old copy first means a failed download leaves no file behind, so the
            ' reader below throws and the result is DATE_MIN rather than a stale date.
            If System.IO.File.Exists(myLatestUpdateFile) Then
                System.IO.File.Delete(myLatestUpdateFile)
            End If
            Using myWebZip As New clsWebZip
                myWebZip.DownloadFile(FTPFile, myLatestUpdateFile)
            End Using

            ftpStream = New System.IO.StreamReader(myLatestUpdateFile)
            latestUpdate = ftpStream.ReadLine()
            ' A first line that CDate cannot parse in the current culture gives DATE_MIN.
            Try
                LatestFTPDate = CDate(latestUpdate)
            Catch
                LatestFTPDate = DATE_MIN
            End Try
            ftpStream.Close()

            GetLatestUpdateAvailable = LatestFTPDate

        Catch ex As Exception
            GetLatestUpdateAvailable = DATE_MIN
        End Try

    End Function
    ''' <summary>
    ''' Reads the first line of the file at myLatestUpdateFileServer, and a missing file gives
    ''' DATE_MIN. Only the date parse is inside a Try, so a file that exists but cannot be opened
    ''' raises to the caller, including the constructor.
    ''' </summary>
    Public Function GetLastestUpdateOnServer() As Date

        Dim ftpStream As System.IO.StreamReader
        Dim lastUpdate As String
        Dim LastUpdateDate As Date

        If Not LatestServerUpdateFileExists() Then
            GetLastestUpdateOnServer = DATE_MIN
            Exit Function
        End If

        ftpStream = New System.IO.StreamReader(myLatestUpdateFileServer)
        lastUpdate = ftpStream.ReadLine()
        Try
            LastUpdateDate = CDate(lastUpdate)
        Catch
            LastUpdateDate = DATE_MIN
        End Try
        ftpStream.Close()

        GetLastestUpdateOnServer = LastUpdateDate

    End Function
    ''' <summary>
    ''' Runs a full install: resets the log, settles the bundle's enabled or disabled state, copies
    ''' every source INI section and then makes the source INI settings active. Returns True only
    ''' when the state step succeeded and at least one file was copied. The labels and the progress
    ''' bar report progress and errors.
    ''' </summary>
    Public Function UpdatesInstall(ByVal pBar As System.Windows.Forms.ProgressBar,
                                   ByVal lblMessage As System.Windows.Forms.Label,
                                   ByVal lblUpdateMessage As System.Windows.Forms.Label) As Boolean

        Dim NumFilesCopied As Integer
        Dim NumFilesRemoved As Integer
        Dim numFiles As Integer
        Dim UpdateInstallGood As Boolean = False

        Dim keepAutoUpdate As Boolean

        Try
            ' The log is removed before anything else; if that fails, the install stops without
            ' touching any bundle or file.
            If System.IO.File.Exists(Me.myLogFile) Then
                System.IO.File.Delete(Me.myLogFile)
            End If
        Catch ex As Exception
            lblMessage.Text = "Log file cannot be removed exception: " & ex.Message
            UpdatesInstall = UpdateInstallGood
            Exit Function
        End Try

        ' The progress bar gets one step per source section. Zero sections, as with a missing or
        ' unreadable source INI, stops the install here before the log is opened.
        numFiles = Me.myConfigSectionsSource.Count

        If numFiles <= 0 Then
            lblMessage.Text = "No files/folders found to update - Configuration sections = 0"
            UpdatesInstall = UpdateInstallGood
            Exit Function
        End If

        myForms = New clsFormDialogs

        lblMessage.Text = "Initializing"
        myForms.ProgressBarSetup(pBar, 0, numFiles, 1, Nothing, "")

        ' From here until CloseFile_ForWrite below, myLog is open; UpdatesCopy, CopyFolder and
        ' GetFolderFromPath write to it and need it set.
        myLog = New clsLogFile
        myLog.OpenFile_ForWrite(myLogFile)
        myLog.WriteHeader()

        ' Select Case True runs only the first case whose test is True, so the case where both
        ' bundles exist must stay ahead of the disabled-only case. With neither present, the state
        ' step counts as good.
        Select Case True
            Case myBundle.IsBundleEnabledAndDisabled()
                lblUpdateMessage.Text = "Removing Disabled bundle - an Enabled version exists"
                myForms.ProgressBarUpdate(pBar, Nothing, "")
                UpdateInstallGood = myBundle.RemoveDisabledBundle("")
            Case myBundle.IsBundleDisabled()
                lblUpdateMessage.Text = "Enabling Disabled bundle"
                myForms.ProgressBarUpdate(pBar, Nothing, "")
                UpdateInstallGood = Me.BundleEnable()
            Case Else
                UpdateInstallGood = True

        End Select


        If UpdateInstallGood Then

            NumFilesCopied = 0
            NumFilesRemoved = 0

            Try
                NumFilesCopied = UpdatesCopy(pBar, lblMessage, lblUpdateMessage)
                ' Zero copies count as failure, so an install in which every target was already
                ' current returns False.
                UpdateInstallGood = (NumFilesCopied > 0)
                If NumFilesCopied >= 0 Then
                    NumFilesCopied = Math.Abs(NumFilesCopied) + Math.Abs(NumFilesRemoved)
                End If
            Catch ex As Exception
                UpdateInstallGood = False
                myLog.WriteError(ex.Message, "", "")
                lblMessage.Text = "Exception: " & ex.Message
            End Try

            myLog.WriteLine("")
            myLog.WriteLine("**********************************************************")
            myLog.WriteLine("")
            myLog.WriteLine(vbTab & "Total number of files copied: " & Math.Abs(NumFilesCopied).ToString)
            myLog.WriteLine("")
            myLog.WriteLine("**********************************************************")

            ' The source INI's settings become active, but the user's AutoUpdate choice carries
            ' over and LastUpdateInstalled takes the downloaded date. These changes stay in memory
            ' until SaveDefaults writes them to the registry.
            keepAutoUpdate = myIniParams.AutoUpdate
            myIniParams = myIniParamsSource
            myIniParams.AutoUpdate = keepAutoUpdate

            myIniParams.LastUpdateInstalled = LatestUpdateAvailable

            ' Reads the deployed INI's sections so that GetSection can answer, using the
            ' UpdatePath just taken from the source INI.
            myConfigSections = LoadIniSections(myIniFilename, myIniParams.UpdatePath)

        End If

        ' Reached on every path that opened the log, whether the state step or the copy failed.
        myLog.CloseFile_ForWrite()
        myLog.Dispose()

        UpdatesInstall = UpdateInstallGood

    End Function
    ''' <summary>
    ''' Removes the disabled bundle, then the enabled one, and logs each step. A failure in either
    ''' sets the result to False but does not stop the other removal. Needs the myLog and myForms
    ''' objects that UpdatesInstall creates.
    ''' </summary>
    Private Function RemoveInstalledBundles(ByVal pBar As System.Windows.Forms.ProgressBar,
                                            ByVal lblMessage As System.Windows.Forms.Label) As Boolean

        Dim errMsg As String = ""

        myLog.WriteLine("")
        myLog.WriteLine("---------------------------------------------------------")
        myLog.WriteLine("Removing installed bundle(s)")
        lblMessage.Text = "Removing installed bundle(s)"
        myForms.ProgressBarUpdate(pBar, Nothing, "")

        ' Starts as True so that a bundle that is not installed counts as nothing to remove.
        RemoveInstalledBundles = True

        If myBundle.IsBundleDisabled Then
            myLog.WriteLine("" & vbTab & "-> Disabled Bundle: " & Me.BundleDisabledPath)
            If myBundle.RemoveDisabledBundle(errMsg) = False Then
                myLog.WriteError(errMsg, "", "")
                lblMessage.Text = "Disabled Bundle: " & errMsg
                RemoveInstalledBundles = False
            End If
        Else
            myLog.WriteLine("" & vbTab & "-> Disabled Bundle: Not Installed")
        End If
        If myBundle.IsBundleEnabled Then
            myLog.WriteLine("" & vbTab & "-> Enabled Bundle: " & Me.BundlePath)
            If myBundle.RemoveBundle(errMsg) = False Then
                myLog.WriteError(errMsg, "", "")
                lblMessage.Text = "Enabled Bundle: " & errMsg
                RemoveInstalledBundles = False
            End If
        Else
            myLog.WriteLine("" & vbTab & "-> Enabled Bundle: Not Installed")
        End If
    End Function

    ''' <summary>
    ''' Copies each section of the source INI in INI order and returns the number of files copied
    ''' across all sections, which is zero or more. Failed file copies are logged and do not stop
    ''' the loop.
    ''' </summary>
    Private Function UpdatesCopy(ByVal pBar As System.Windows.Forms.ProgressBar,
                                 ByVal lblMessage As System.Windows.Forms.Label,
                                 ByVal lblUpdateMessage As System.Windows.Forms.Label) As Integer

        Dim FilesCopied As Integer
        Dim NumFilesCopied As Integer
        Dim sectionCount As Integer
        Dim updateData As ConfigUpdatePath
        Dim srcPathFull As String
        Dim trgPathFull As String
        Dim sectionName As String
        Dim outFolder As String

        Dim fandf As clsFilesAndFolders
        Dim fileFolder As clsFilesAndFolders.FileFolderType


        FilesCopied = 0
        NumFilesCopied = 0
        sectionCount = 0

        myLog.WriteLine("")
        myLog.WriteLine("---------------------------------------------------------")
        myLog.WriteLine("Copying Updates")

        myLog.WriteLine("")

        fandf = New clsFilesAndFolders

        For Each sectionName In Me.myConfigSectionsSource.SectionNames

            sectionCount += 1
            updateData = myConfigSectionsSource.SectionDict(sectionName)

            With myLog
                .WriteLine(vbTab & ".............................")
                .WriteLine(vbTab & "Configuration Section " & sectionCount.ToString)
                .WriteLine(vbTab & vbTab & "--> Name: " & updateData.SectionName)
                .WriteLine(vbTab & vbTab & "--> Source: " & updateData.SourceFullPath)
                .WriteLine(vbTab & vbTab & "--> Target: " & updateData.TargetPath)
            End With

            lblMessage.Text = "Processing Section: " & updateData.SectionName
            lblUpdateMessage.Text = updateData.SourceFullPath & " -> " & updateData.TargetPath

            myForms.ProgressBarUpdate(pBar, Nothing, "")

            ' A target that is blank after trimming skips the section with only a log line; the
            ' source is trimmed too but not checked for blank.
            outFolder = Trim(updateData.TargetPath)

            If outFolder.Length > 0 Then

                srcPathFull = Trim(updateData.SourceFullPath)
                trgPathFull = outFolder

                ' The source decides the branch: the target is treated as a file path in the file
                ' branch and as a folder path in the folder branch.
                fileFolder = fandf.IsFileOrFolder(srcPathFull)

                Select Case True
                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFile
                        lblUpdateMessage.Text = outFolder
                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source is a file")
                        Application.DoEvents()

                        ' A missing target file gets its directory created first, since File.Copy
                        ' does not create folders.
                        If Not System.IO.File.Exists(trgPathFull) Then
                            Try
                                Dim dirName As String
                                dirName = System.IO.Path.GetDirectoryName(trgPathFull)
                                If Not System.IO.Directory.Exists(dirName) Then
                                    System.IO.Directory.CreateDirectory(dirName)
                                End If

                                System.IO.File.Copy(srcPathFull, trgPathFull, True)
                                FilesCopied = FilesCopied + 1
                                NumFilesCopied = NumFilesCopied + 1
                                myLog.WriteLine(vbTab & vbTab & vbTab & "---> Target does not exist, file copied")
                            Catch ex As Exception
                                myLog.WriteError(ex.Message, "", "")
                            End Try

                        ElseIf updateData.Overwrite Then
                            myLog.WriteLine(vbTab & vbTab & vbTab & "---> Target exists, Overwrite = True")
                            myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source and Target file modification dates used for date comparison")
                            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target file last update date:" & System.IO.File.GetLastWriteTime(trgPathFull).ToString)
                            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Source file last update date:" & System.IO.File.GetLastWriteTime(srcPathFull).ToString)
                            ' The arguments are (target time, source time), so the copy happens
                            ' only when the source was written strictly later than the target;
                            ' equal times leave the target alone.
                            If IsDateNewer(System.IO.File.GetLastWriteTime(trgPathFull), System.IO.File.GetLastWriteTime(srcPathFull)) Then
                                ' As in the missing-target branch, a failed copy is logged and the
                                ' loop moves on to the next section.
                                Try
                                    System.IO.File.Copy(srcPathFull, trgPathFull, True)
                                    FilesCopied = FilesCopied + 1
                                    NumFilesCopied = NumFilesCopied + 1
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
                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFolder
                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source is a folder")
                        ' ClearFirst empties the target's files with DeleteFolder and then lets
                        ' clsFilesAndFolders remove folders, so CopyFolder then finds no existing
                        ' targets and copies every file.
                        If updateData.ClearFirst Then
                            myLog.WriteLine(vbTab & vbTab & vbTab & "---> Removing existing files from folder, ClearFirst = True")
                            DeleteFolder(trgPathFull)
                            fandf.DeleteFolders(trgPathFull)
                        End If
                        ' UseNewerThanDate is False, so existing files are compared by
                        ' modification time against the source; LastUpdateInstalled is passed but
                        ' does not decide anything.
                        FilesCopied = CopyFolder(srcPathFull,
                                                 trgPathFull,
                                                 myIniParams.LastUpdateInstalled,
                                                 False,
                                                 updateData.Overwrite)
                        ' CopyFolder returns a negative count when it stops on an exception, and
                        ' Abs keeps the files it did copy in the total: a result of -3 adds 3.
                        NumFilesCopied = NumFilesCopied + Math.Abs(FilesCopied)
                    Case Else
                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source is not recognized as either a file or folder")
                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Nothing updated")
                End Select
            Else
                myLog.WriteLine(vbTab & vbTab & vbTab & "---> Trimmed target path variable is blank, nothing copied")
            End If

            myLog.WriteLine("")
            myLog.WriteLine(vbTab & "Files copied: " & FilesCopied.ToString)
            myLog.WriteLine("")

            myLog.WriteLine("")

        Next sectionName


        UpdatesCopy = NumFilesCopied

    End Function

    ''' <summary>
    ''' Deletes what each section of IniRemove points to through its source path, then calls
    ''' DeleteFoldersContainingString on SourcePath with the version text. A missing IniRemove
    ''' returns True because there is nothing to remove. Any exception in the loop returns False and
    ''' leaves the rest in place.
    ''' </summary>
    Public Function UpdatesRemove(ByVal SourcePath As String, ByVal IniRemove As String) As Boolean

        'Removes files from the installation based on the bundle source ini
        Dim trgPathFull As String

        Dim fandf As clsFilesAndFolders
        Dim fileFolder As clsFilesAndFolders.FileFolderType
        Dim iniRemParams As IniParameters
        Dim sectionsRem As ConfigurationSectionData
        Dim sectionName As String

        If Not System.IO.File.Exists(IniRemove) Then
            UpdatesRemove = True
            Exit Function
        End If

        fandf = New clsFilesAndFolders

        iniRemParams = LoadIniParameters(IniRemove)
        ' SourcePath takes the UpdatePath role here, so a source entry under DALNOLIO_UPDATE_PATH
        ' is rewritten to sit under SourcePath before it is deleted. If this load fails,
        ' SectionNames is Nothing, the loop below throws, and the result is False.
        sectionsRem = LoadIniSections(IniRemove, SourcePath)

        Try

            For Each sectionName In sectionsRem.SectionNames

                ' The section's source path is what gets deleted; the target key of each section
                ' plays no part here.
                trgPathFull = Trim(sectionsRem.SectionDict(sectionName).SourceFullPath)

                fileFolder = fandf.IsFileOrFolder(trgPathFull)

                Select Case True

                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFile
                        ' A failed file delete is ignored, so the loop goes on to the next
                        ' section.
                        Try
                            System.IO.File.Delete(trgPathFull)
                        Catch
                        End Try

                    Case fileFolder = clsFilesAndFolders.FileFolderType.IsFolder
                        DeleteFolder(trgPathFull)
                        fandf.DeleteFoldersContainingString(trgPathFull, BUNDLE_VERSION.ToString, SourcePath)

                End Select

            Next

            ' Runs once after the loop, on SourcePath itself, with the same version text and root.
            fandf.DeleteFoldersContainingString(SourcePath, BUNDLE_VERSION.ToString, SourcePath)

            UpdatesRemove = True
        Catch ex As Exception
            UpdatesRemove = False
        End Try

    End Function
    ''' <summary>
    ''' Empties inPath recursively by deleting every file at every depth. No Directory.Delete is
    ''' called, so inPath and its subfolders remain as empty folders, and callers follow it with a
    ''' clsFilesAndFolders call. A missing inPath returns False. The first exception also returns
    ''' False and leaves the rest undeleted, as does a failed nested call.
    ''' </summary>
    Public Function DeleteFolder(ByVal inPath As String) As Boolean

        Dim indArray As Integer
        Dim LB As Integer
        Dim UB As Integer

        Dim filesInFolder() As String
        Dim foldersInFolder() As String

        Try

            If Not System.IO.Directory.Exists(inPath) Then
                DeleteFolder = False
                Exit Function
            End If

            filesInFolder = System.IO.Directory.GetFiles(inPath)
            foldersInFolder = System.IO.Directory.GetDirectories(inPath)

            ' For an empty folder GetFiles returns a zero-length array, with LBound 0 and UBound
            ' -1, so the loop body never runs.
            LB = LBound(filesInFolder)
            UB = UBound(filesInFolder)
            For indArray = LB To UB

                GetFolderFromPath(filesInFolder(indArray))

                ' Read-only is cleared first because File.Delete refuses read-only files.
                SetFileReadAccess(filesInFolder(indArray), False)

                System.IO.File.Delete(filesInFolder(indArray))

            Next indArray

            LB = LBound(foldersInFolder)
            UB = UBound(foldersInFolder)
            For indArray = LB To UB

                GetFolderFromPath(foldersInFolder(indArray))

                ' The folder's read-only flag is cleared before recursing into it.
                SetFolderReadAccess(foldersInFolder(indArray), False)

                If Not DeleteFolder(foldersInFolder(indArray)) Then Return False

            Next indArray

            DeleteFolder = True
        Catch ex As Exception
            DeleteFolder = False
        End Try

    End Function

    ''' <summary>
    ''' Deleting with a null key removes the whole "Settings 2016" section, and any error, such as a
    ''' section that does not exist, is ignored. Reloading afterwards puts every download field back
    ''' to its coded default.
    ''' </summary>
    Public Sub ClearDownloadDefaults()

        Try
            DeleteSetting("DalnoLio Civil 3D Downloader", "Settings 2016", vbNullString)
        Catch
        End Try

        LoadDownloadDefaults()

    End Sub
    Public Sub LoadDownloadDefaults()

        With myDownloadData
            ' Each Boolean is stored as text and read back with CBool, so a stored value CBool
            ' cannot convert raises an exception that nothing here catches.
            .isServer = CBool(GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "IsServer", "False"))
            .isPatched = CBool(GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "IsPatched", "False"))
            .createScript = CBool(GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "CreateScript", "True"))
            .DownloadPath = GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "DownloadPath", DEFAULT_LOCAL_PATH)
            .ExtractPath = GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "ExtractPath", DEFAULT_LOCAL_PATH)
            .InstallScriptPath = GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "InstallScriptPath", "DalnoLio_C3D_2016_Install.bat")
            .zipFilename = GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "Filename", FTP_ZIP_FILE)
            .dateFilename = GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "DateFilename", FTP_DATE_FILE)
            .ftpPath = GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "ftpPath", FTP_FOLDER)
            .AutoUpdate = CBool(GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "AutoUpdate", "True"))
            .ReDownload = CBool(GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "ReDownload", "False"))
            .isFirstRun = CBool(GetSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "IsFirstRun", "True"))
        End With

        ' The local date file path is fixed to TEMP plus FTP_DATE_FILE; dateFilename from the
        ' registry does not change it.
        myLatestUpdateFile = System.IO.Path.Combine(Environ("TEMP"), FTP_DATE_FILE)

    End Sub

    ''' <summary>
    ''' Writes each field in the text form LoadDownloadDefaults parses: Boolean.ToString gives
    ''' "True" or "False", which CBool reads back.
    ''' </summary>
    Public Sub SaveDownloadDefaults()

        With myDownloadData
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "IsServer", .isServer.ToString)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "IsPatched", .isPatched.ToString)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "CreateScript", .createScript.ToString)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "DownloadPath", .DownloadPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "ExtractPath", .ExtractPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "InstallScriptPath", .InstallScriptPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "Filename", .zipFilename)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "DateFilename", .dateFilename)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "ftpPath", .ftpPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "AutoUpdate", .AutoUpdate.ToString)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "ReDownload", .ReDownload.ToString)
        End With

    End Sub
    ''' <summary>
    ''' Changes only the path and stamps IsPatched as True in the registry; myDownloadData.isPatched
    ''' in memory keeps its value until the next LoadDownloadDefaults.
    ''' </summary>
    Public Sub SaveFTPPath(ByVal newPath As String)

        With myDownloadData
            .ftpPath = newPath
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "ftpPath", .ftpPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2016", "IsPatched", "True")
        End With

    End Sub
    ''' <summary>
    ''' Fills myIniParamDefaults and the file paths from the registry, each falling back to its
    ''' constant; myBundle must already exist because the source INI default comes from it.
    ''' </summary>
    Public Sub LoadDefaults()
        With myIniParamDefaults
            .AutoDWGStart = CBool(GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoDWGStart", "false"))
            .AutoLockUpdate = CBool(GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoLockUpdate", "false"))
            .AutoUpdate = CBool(GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoUpdate", "false"))
            ' LastUpdate must hold a date string CDate can read in the current culture, which is
            ' the form SaveDefaults writes; there is no fallback here.
            .LastUpdateInstalled = CDate(GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "LastUpdate", DATE_MIN))
            .UpdatePath = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "UpdatePath", DALNOLIO_UPDATE_PATH)
        End With

        myWhatsNewDoc = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "WhatsNewDoc", WHATS_NEW_DOC_DEFAULT)
        myIniFilename = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File", DEPLOYMENT_INI)
        myIniDisabledFilename = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File Disabled", DEPLOYMENT_INI_DISABLED)
        myIniSourceFilename = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Source Ini File", myBundle.BundleSourceINI)
        myLatestUpdateFileServer = GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Last Update File", SERVER_DATE_TOKEN)
        ' Sets the field behind IsDalnoLioNode, replacing its initial True.
        isConsultantNode = CBool(GetSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "IsConsultantNode", "True"))

    End Sub
    ''' <summary>
    ''' Copies the active myIniParams into myIniParamDefaults before writing. The registry, and any
    ''' later SaveRegistryFile, then reflect the active settings, including a LastUpdateInstalled
    ''' set by UpdatesInstall.
    ''' </summary>
    Public Sub SaveDefaults()
        myIniParamDefaults = myIniParams

        With myIniParamDefaults
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoDWGStart", .AutoDWGStart.ToString)
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoLockUpdate", .AutoLockUpdate.ToString)
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoUpdate", .AutoUpdate.ToString)
            ' Only the short date is stored, so the time of day is lost; the text follows the
            ' current culture, which LoadDefaults must parse back.
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "LastUpdate", .LastUpdateInstalled.ToShortDateString)
            SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "UpdatePath", .UpdatePath)
        End With


        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "WhatsNewDoc", myWhatsNewDoc)
        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File", myIniFilename)
        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File Disabled", myIniDisabledFilename)
        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Source Ini File", myIniSourceFilename)
        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Last Update File", myLatestUpdateFileServer)
        SaveSetting(DALNOLIO_CIVIL3D_SETTINGS, DALNOLIO_CIVIL3D_VERSION_SETTINGS, "IsConsultantNode", isConsultantNode.ToString)
    End Sub

    ''' <summary>
    ''' Writes a .reg file that recreates the keys GetSetting and SaveSetting use under
    ''' HKEY_CURRENT_USER\Software\VB and VBA Program Settings. The values come from
    ''' myIniParamDefaults and the path fields. The three flags and the disabled INI path are not
    ''' written.
    ''' </summary>
    Public Sub SaveRegistryFile(ByVal regFilename As String)

        Dim dalnoLio_ReqFile As System.IO.StreamWriter

        dalnoLio_ReqFile = New System.IO.StreamWriter(regFilename)
        ' This header must be the first line for the registry editor to accept the file as a
        ' version 5 .reg file.
        dalnoLio_ReqFile.WriteLine("Windows Registry Editor Version 5.00")
        dalnoLio_ReqFile.WriteLine("")

        'Create DalnoLio Civil 3D Settings Key
        dalnoLio_ReqFile.WriteLine("[HKEY_CURRENT_USER\Software\VB and VBA Program Settings\" & DALNOLIO_CIVIL3D_SETTINGS & "]")
        dalnoLio_ReqFile.WriteLine("")

        'Create DalnoLio Civil 3D Version Settings Key
        dalnoLio_ReqFile.WriteLine("[HKEY_CURRENT_USER\Software\VB and VBA Program Settings\" & DALNOLIO_CIVIL3D_SETTINGS & "\" & DALNOLIO_CIVIL3D_VERSION_SETTINGS & "]")
        dalnoLio_ReqFile.WriteLine("""LastUpdate""=""" & myIniParamDefaults.LastUpdateInstalled.ToShortDateString & """")

        ' String values in .reg files escape backslashes, so each one is doubled: C:\A becomes
        ' C:\\A.
        dalnoLio_ReqFile.WriteLine("""UpdatePath""=""" & Replace(myIniParamDefaults.UpdatePath, "\", "\\") & """")

        dalnoLio_ReqFile.WriteLine("""WhatsNewDoc""=""" & Replace(WhatsNewDoc, "\", "\\") & """")
        dalnoLio_ReqFile.WriteLine("""Deployment Ini File""=""" & Replace(myIniFilename, "\", "\\") & """")
        dalnoLio_ReqFile.WriteLine("""Source Ini File""=""" & Replace(myIniSourceFilename, "\", "\\") & """")
        dalnoLio_ReqFile.WriteLine("""Last Update File""=""" & Replace(myLatestUpdateFileServer, "\", "\\") & """")
        dalnoLio_ReqFile.WriteLine("""IsConsultantNode""=""" & Me.isConsultantNode.ToString & """")
        dalnoLio_ReqFile.WriteLine("")

        'Create DalnoLio Civil 3D general Settings Key
        dalnoLio_ReqFile.WriteLine("[HKEY_CURRENT_USER\Software\VB and VBA Program Settings\" & DALNOLIO_CIVIL3D_SETTINGS & "\" & "Settings" & "]")
        ' A fixed value that no field supplies.
        dalnoLio_ReqFile.WriteLine("""IsCivil3D2018""=""False""")
        dalnoLio_ReqFile.WriteLine("")

        'Create DalnoLio Civil 3D 2016 Bundle Settings
        dalnoLio_ReqFile.WriteLine("[HKEY_CURRENT_USER\Software\VB And VBA Program Settings\" & DALNOLIO_CIVIL3D_SETTINGS & "\DalnoLio Bundle Settings - 2016]")
        dalnoLio_ReqFile.WriteLine("""BundleSourcePath""=""" & Replace(myBundle.BundleSourcePath, "\", "\\") & """")
        dalnoLio_ReqFile.WriteLine("""BundleSourceINI""=""" & Replace(myBundle.BundleSourceINI, "\", "\\") & """")
        dalnoLio_ReqFile.WriteLine("""BundleSourceRoot""=""" & Replace(myBundle.BundleSourceRoot, "\", "\\") & """")
        dalnoLio_ReqFile.WriteLine("")

        dalnoLio_ReqFile.Close()
        dalnoLio_ReqFile.Dispose()

    End Sub
    Public Sub SaveBundleDefaults()

        myBundle.SaveBundleDefaults()

    End Sub
    Public Function BundleRemove() As Boolean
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
    ''' Picks the deployed INI name. A non-empty argument wins; otherwise DEPLOYMENT_INI is used if
    ''' it exists; otherwise myIniFilename stays empty. The choice is also returned, but myIniParams
    ''' is not reloaded.
    ''' </summary>
    Public Function SetIniFileName(Optional ByVal FileName As String = "") As String

        myIniFilename = ""
        Select Case True
            Case FileName.Length > 0
                myIniFilename = FileName
            Case System.IO.File.Exists(DEPLOYMENT_INI)
                myIniFilename = DEPLOYMENT_INI
        End Select
        SetIniFileName = myIniFilename

    End Function
    ''' <summary>
    ''' Reads the five settings, each from its own INI section and key, with string defaults. A
    ''' missing file, or any exception such as a flag CBool cannot convert, returns Nothing, which
    ''' is a zeroed structure.
    ''' </summary>
    Public Function LoadIniParameters(ByVal iniFileName As String) As IniParameters

        If Not System.IO.File.Exists(iniFileName) Then
            LoadIniParameters = Nothing
            Exit Function
        End If

        Try
            Dim updateParameters As IniParameters
            Dim updateDate As String

            Using myIniFile As New clsIniFile()

                With updateParameters
                    .AutoDWGStart = CBool(myIniFile.GetINIString(iniFileName, "AUTO_DWG_START", "Start", "False"))
                    .AutoLockUpdate = CBool(myIniFile.GetINIString(iniFileName, "AUTO_LOCK_UPDATE", "Update", "False"))
                    .AutoUpdate = CBool(myIniFile.GetINIString(iniFileName, "AUTO_UPDATE", "Update", "False"))
                    ' The date is read as raw text so the blank and two-zero cases below are
                    ' handled before CDate.
                    updateDate = myIniFile.GetINIString(iniFileName, "LAST_UPDATE", "Date", "")
                    .UpdatePath = myIniFile.GetINIString(iniFileName, "UPDATE_PATH", "Path", DALNOLIO_UPDATE_PATH)

                    ' Blank text, text starting with two zeros, and text CDate rejects all give
                    ' DATE_MIN.
                    Select Case True
                        Case Len(Trim(updateDate)) = 0
                            .LastUpdateInstalled = DATE_MIN
                        Case Left(Trim(updateDate), 2) = "00"
                            .LastUpdateInstalled = DATE_MIN
                        Case Else
                            Try
                                .LastUpdateInstalled = CDate(updateDate)
                            Catch
                                .LastUpdateInstalled = DATE_MIN
                            End Try
                    End Select

                End With

            End Using

            LoadIniParameters = updateParameters

        Catch ex As Exception
            LoadIniParameters = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds the section list from [CONFIGURATION]. SECTIONS gives how many numbered keys to read,
    ''' each key from 1 to N names a section, and each named section supplies the flags and paths. A
    ''' missing file returns Count 0 with Nothing collections and the default roots. An exception
    ''' returns a fully zeroed structure, so UpdatesInstall relies on Count being 0 in both cases.
    ''' </summary>
    Public Function LoadIniSections(ByVal iniFilename As String,
                                    ByVal UpdatePath As String) As ConfigurationSectionData

        If Not System.IO.File.Exists(iniFilename) Then
            With LoadIniSections
                .Count = 0
                .SectionDict = Nothing
                .SectionNames = Nothing
                .ConsultantPath = DALNOLIO_UPDATE_PATH
                .DalnoLioPath = DALNOLIO_UPDATE_PATH
            End With
            Exit Function

        End If

        Try

            Using myIniFile As New clsIniFile()

                With LoadIniSections
                    ' A SECTIONS value that is not numeric makes CInt throw, and the Catch returns
                    ' the zeroed result.
                    .Count = CInt(myIniFile.GetINIString(iniFilename, "CONFIGURATION", "SECTIONS", "0"))
                    .SectionNames = New List(Of String)
                    .SectionDict = New Dictionary(Of String, ConfigUpdatePath)
                    .DalnoLioPath = myIniFile.GetINIString(iniFilename, "CONFIGURATION", "DALNOLIO_SOURCE_PATH", DALNOLIO_UPDATE_PATH)
                    .ConsultantPath = myIniFile.GetINIString(iniFilename, "CONFIGURATION", "CONSULTANT_SOURCE_PATH", DALNOLIO_UPDATE_PATH)
                End With

                Dim I As Integer
                Dim sectionName As String
                Dim updateData As ConfigUpdatePath

                For I = 1 To LoadIniSections.Count
                    sectionName = myIniFile.GetINIString(iniFilename, "CONFIGURATION", I.ToString, "")
                    ' Numbered keys that are missing or blank are skipped. For example, SECTIONS=3
                    ' with key 2 blank yields two sections, and Count becomes 2 after the reset
                    ' below.
                    If sectionName.Length > 0 Then
                        ' updateData is a structure reused on each pass. All eight fields are
                        ' reassigned and Add stores a copy, so no entry inherits values from the
                        ' one before.
                        updateData.SectionName = sectionName
                        ' When absent, ClearFirst, CreateFolder and Overwrite default to true and
                        ' use_ini_date to false.
                        updateData.ClearFirst = CBool(myIniFile.GetINIString(iniFilename, sectionName, "ClearFirst", "true"))
                        updateData.CreateFolder = CBool(myIniFile.GetINIString(iniFilename, sectionName, "CreateFolder", "true"))
                        updateData.Overwrite = CBool(myIniFile.GetINIString(iniFilename, sectionName, "Overwrite", "true"))
                        updateData.UseIniDate = CBool(myIniFile.GetINIString(iniFilename, sectionName, "use_ini_date", "false"))
                        updateData.SourcePath = myIniFile.GetINIString(iniFilename, sectionName, "source", "")
                        ' Replaces the default update root with UpdatePath. For example, source
                        ' "C:\DalnoLio\Downloads\C3D 2016\Stnd\Menus" with UpdatePath "D:\Std"
                        ' becomes "D:\Std\Menus". Slashes are normalized after this replacement.
                        If InStr(updateData.SourcePath, DALNOLIO_UPDATE_PATH, CompareMethod.Text) > 0 Then
                            updateData.SourcePath = Replace(updateData.SourcePath, DALNOLIO_UPDATE_PATH, UpdatePath, Compare:=CompareMethod.Text)
                        End If
                        updateData.SourcePath = Replace(updateData.SourcePath, "/", "\")
                        updateData.SourceFullPath = updateData.SourcePath

                        ' Targets get slash normalization and placeholder expansion, but no root
                        ' substitution.
                        updateData.TargetPath = Replace(myIniFile.GetINIString(iniFilename, sectionName, "target", ""), "/", "\")
                        updateData.TargetPath = Replace(updateData.TargetPath, USERNAME_VARIABLE, Environ("USERNAME"))
                        updateData.TargetPath = Replace(updateData.TargetPath, LOCALAPPDATA_VARIABLE, Environ("LOCALAPPDATA"))

                        LoadIniSections.SectionNames.Add(sectionName)
                        ' A section name listed under two numbers makes Dictionary.Add throw, and
                        ' the whole load returns the zeroed result.
                        LoadIniSections.SectionDict.Add(sectionName, updateData)

                    End If

                Next I

                ' Count is reset to the number of sections actually stored, which UpdatesInstall
                ' uses as the progress-bar range.
                LoadIniSections.Count = LoadIniSections.SectionDict.Count

            End Using

        Catch ex As Exception
            LoadIniSections = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Looks up a section of the deployed INI that UpdatesInstall loads. Before that, or for a name
    ''' not found by the case-sensitive match, it returns Nothing: a ConfigUpdatePath with Nothing
    ''' strings and False flags.
    ''' </summary>
    Public Function GetSection(ByVal SectionName As String) As ConfigUpdatePath

        If myConfigSections.Count <= 0 Then
            Return Nothing
        End If

        Try
            If myConfigSections.SectionNames.Contains(SectionName) Then
                GetSection = myConfigSections.SectionDict(SectionName)
            Else
                GetSection = Nothing
            End If
        Catch
            GetSection = Nothing
        End Try
    End Function

    Public Property WhatsNewDoc() As String
        Get
            Return myWhatsNewDoc
        End Get
        Set(value As String)
            myWhatsNewDoc = value
        End Set
    End Property

    ''' <summary>
    ''' The structure is returned by value, so changing fields on the result has no effect until the
    ''' changed copy is assigned back through the setter.
    ''' </summary>
    Public Property Download As DownloadData
        Get
            Return myDownloadData
        End Get
        Set(value As DownloadData)
            myDownloadData = value
        End Set
    End Property

    ''' <summary>
    ''' This and the profile property forward to myC3D and hold no state of their own.
    ''' </summary>
    Public Property Civil3DPath As String
        Get
            Civil3DPath = myC3D.Civil3DPath
        End Get
        Set(value As String)
            myC3D.Civil3DPath = value
        End Set
    End Property

    Public Property Civil3DProfileID() As clsDalnoLio_Civil3D.Civil3DProfile
        Get
            Civil3DProfileID = myC3D.ProfileID
        End Get
        Set(value As clsDalnoLio_Civil3D.Civil3DProfile)
            myC3D.ProfileID = value
        End Set
    End Property
    ''' <summary>
    ''' Changing DeploymentINIFile does not reload myIniParams or the section data; SaveDefaults
    ''' persists the new name.
    ''' </summary>
    Public Property DeploymentINIFile() As String
        Get
            DeploymentINIFile = myIniFilename
        End Get
        Set(value As String)
            myIniFilename = value
        End Set
    End Property
    Public Property SourceINIFile() As String
        Get
            SourceINIFile = myIniSourceFilename
        End Get
        Set(value As String)
            myIniSourceFilename = value
        End Set
    End Property
    Public Property LatestUpdateFile() As String
        Get
            LatestUpdateFile = myLatestUpdateFile
        End Get
        Set(value As String)
            myLatestUpdateFile = value
        End Set
    End Property
    Public Property LatestUpdateFileServer() As String
        Get
            LatestUpdateFileServer = myLatestUpdateFileServer
        End Get
        Set(value As String)
            myLatestUpdateFileServer = value
        End Set
    End Property
    ''' <summary>
    ''' The constructor sets this from the downloaded date file, and UpdatesInstall copies it into
    ''' LastUpdateInstalled after the copy stage.
    ''' </summary>
    Public Property LatestUpdateAvailable() As Date
        Get
            LatestUpdateAvailable = myLatestUpdateAvailable
        End Get
        Set(value As Date)
            myLatestUpdateAvailable = value
        End Set
    End Property
    Public Property LatestUpdateServer() As Date
        Get
            LatestUpdateServer = myLatestUpdateServer
        End Get
        Set(value As Date)
            myLatestUpdateServer = value
        End Set
    End Property
    ''' <summary>
    ''' These three read and write the active myIniParams, and SaveDefaults is what stores them.
    ''' </summary>
    Public Property LastUpdateInstalled() As Date
        Get
            LastUpdateInstalled = myIniParams.LastUpdateInstalled
        End Get
        Set(value As Date)
            myIniParams.LastUpdateInstalled = value
        End Set
    End Property
    Public Property AutoUpdate() As Boolean
        Get
            AutoUpdate = myIniParams.AutoUpdate
        End Get
        Set(value As Boolean)
            myIniParams.AutoUpdate = value
        End Set
    End Property
    Public Property UpdatePath() As String
        Get
            UpdatePath = myIniParams.UpdatePath
        End Get
        Set(value As String)
            myIniParams.UpdatePath = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this after construction does not reload myIniParamsSource or myConfigSectionsSource.
    ''' </summary>
    Public Property BundleSourceINI() As String
        Get
            BundleSourceINI = myBundle.BundleSourceINI
        End Get
        Set(value As String)
            myBundle.BundleSourceINI = value
        End Set
    End Property
    Public Property BundleSourceRoot() As String
        Get
            BundleSourceRoot = myBundle.BundleSourceRoot
        End Get
        Set(value As String)
            myBundle.BundleSourceRoot = value
        End Set
    End Property
    Public Property BundlePath() As String
        Get
            BundlePath = myBundle.BundlePath
        End Get
        Set(value As String)
            myBundle.BundlePath = value
        End Set
    End Property
    Public Property BundleDisabledPath() As String
        Get
            BundleDisabledPath = myBundle.BundleDisabledPath
        End Get
        Set(value As String)
            myBundle.BundleDisabledPath = value
        End Set
    End Property
    Public Property BundleSourcePath() As String
        Get
            BundleSourcePath = myBundle.BundleSourcePath
        End Get
        Set(value As String)
            myBundle.BundleSourcePath = value
        End Set
    End Property
    Public ReadOnly Property LogFilename() As String
        Get
            LogFilename = myLogFile
        End Get
    End Property
    ''' <summary>
    ''' Returns the constant rather than myLatestUpdateFileServer, so a registry override of the
    ''' server date file does not show here.
    ''' </summary>
    Public ReadOnly Property ServerDateFile() As String
        Get
            Return SERVER_DATE_TOKEN
        End Get
    End Property
    ''' <summary>
    ''' Copies inPath into outPath recursively and returns the number of files copied, subfolders
    ''' included. Needs the myLog opened by UpdatesInstall, since logging starts before the Try. An
    ''' exception stops this level and returns the count so far as a negative number; a missing
    ''' source returns 0.
    ''' </summary>
    Public Function CopyFolder(ByVal inPath As String, ByVal outPath As String, ByVal NewerThan As Date, ByVal UseNewerThanDate As Boolean, ByVal Overwrite As Boolean, Optional ByVal lblMessageUpdate As System.Windows.Forms.Label = Nothing) As Integer

        Dim FilesCopied As Integer
        Dim indArray As Integer
        Dim SubFolderNumFiles As Integer

        Dim LB As Integer
        Dim UB As Integer
        Dim filesInFolder() As String
        Dim foldersInFolder() As String
        Dim outSubFolder As String
        Dim fileName As String
        Dim outFileName As String

        FilesCopied = 0

        Dim FileIsNewer As Boolean

        Dim HasLabel As Boolean

        HasLabel = Not (IsNothing(lblMessageUpdate))

        myLog.WriteLine("")
        myLog.WriteLine("" & vbTab & vbTab & "````````````````````````````````````````````````")
        myLog.WriteLine("" & vbTab & vbTab & "Copying Folder")

        Try

            myLog.WriteLine("" & vbTab & vbTab & vbTab & "--> Source Path: " & inPath)
            If Not System.IO.Directory.Exists(inPath) Then
                myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "--> Source Path does not exist")
                myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "--> Folder copy skipped")
                ' FilesCopied is still 0 here, so this returns 0 and callers see no copies.
                CopyFolder = FilesCopied * -1
                Exit Function
            End If

            myLog.WriteLine("" & vbTab & vbTab & vbTab & "--> Target Path: " & outPath)
            If HasLabel Then lblMessageUpdate.Text = outPath
            Application.DoEvents()
            If Not System.IO.Directory.Exists(outPath) Then
                myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "--> Target Path does not exist")
                myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "--> Creating folder")
                ' CreateDirectory also creates any missing parent folders.
                System.IO.Directory.CreateDirectory(outPath)
            End If

            filesInFolder = System.IO.Directory.GetFiles(inPath)
            foldersInFolder = System.IO.Directory.GetDirectories(inPath)

            LB = LBound(filesInFolder)
            UB = UBound(filesInFolder)

            myLog.WriteLine("")
            myLog.WriteLine("" & vbTab & vbTab & vbTab & "--> Copying Files")
            For indArray = LB To UB
                SubFolderNumFiles = 0
                ' GetFolderFromPath gives the last path segment, which here is the bare file name.
                fileName = GetFolderFromPath(filesInFolder(indArray))
                outFileName = System.IO.Path.Combine(outPath, fileName)

                myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "----> Source File: " & filesInFolder(indArray))
                myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "----> Target File: " & outFileName)
                If Not System.IO.File.Exists(outFileName) Then
                    If HasLabel Then lblMessageUpdate.Text = outFileName
                    Application.DoEvents()
                    System.IO.File.Copy(filesInFolder(indArray), outFileName, True)
                    FilesCopied = FilesCopied + 1
                    myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "----> Target does not exist, file copied")

                ElseIf Overwrite Then
                    myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "----> Target exists, Overwrite = True")
                    ' With UseNewerThanDate, the source is copied only if written strictly after
                    ' NewerThan; otherwise, only if written strictly after the existing target. A
                    ' source written at 10:05 against a target written at 10:00 is copied.
                    If UseNewerThanDate Then
                        myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "---> Last update date in ini file used for date comparison")
                        myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & vbTab & "----> Last ini update date:" & NewerThan.ToString)
                        myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & vbTab & "----> Source file last update date:" & System.IO.File.GetLastWriteTime(filesInFolder(indArray)).ToString)
                        FileIsNewer = IsDateNewer(NewerThan, System.IO.File.GetLastWriteTime(filesInFolder(indArray)))
                    Else
                        myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "---> Source and Target file modification dates used for date comparison")
                        myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & vbTab & "----> Target file last update date:" & System.IO.File.GetLastWriteTime(outFileName).ToString)
                        myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & vbTab & "----> Source file last update date:" & System.IO.File.GetLastWriteTime(filesInFolder(indArray)).ToString)
                        FileIsNewer = IsDateNewer(System.IO.File.GetLastWriteTime(outFileName), System.IO.File.GetLastWriteTime(filesInFolder(indArray)))
                    End If
                    If FileIsNewer Then
                        If HasLabel Then lblMessageUpdate.Text = System.IO.Path.Combine(outPath, fileName)
                        Application.DoEvents()
                        ' Read-only is cleared on the target first, because File.Copy with
                        ' overwrite cannot replace a read-only file.
                        SetFileReadAccess(System.IO.Path.Combine(outPath, fileName), False)
                        System.IO.File.Copy(filesInFolder(indArray), System.IO.Path.Combine(outPath, fileName), True)
                        FilesCopied = FilesCopied + 1
                        myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "----> Date comparison = True, file copied")
                    Else
                        myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "----> Date comparison = False, file not copied")
                    End If
                Else
                    myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "----> Target exists, Overwrite = False, file not copied")
                End If
            Next indArray

            myLog.WriteLine("")
            myLog.WriteLine("" & vbTab & vbTab & "Files copied from folder: " & FilesCopied.ToString)
            myLog.WriteLine("" & vbTab & vbTab & "````````````````````````````````````````````````")

            myLog.WriteLine("" & vbTab & vbTab & vbTab & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            myLog.WriteLine("" & vbTab & vbTab & vbTab & "--> Copying sub folders")
            LB = LBound(foldersInFolder)
            UB = UBound(foldersInFolder)

            For indArray = LB To UB
                fileName = GetFolderFromPath(foldersInFolder(indArray))
                outSubFolder = System.IO.Path.Combine(outPath, fileName)
                myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "--> Sub folder source: " & fileName)
                myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "--> Sub folder target: " & outSubFolder)
                ' An existing subfolder has its read-only flag cleared; a missing one is created
                ' here before the recursive call.
                If System.IO.Directory.Exists(outSubFolder) Then
                    SetFolderReadAccess(outSubFolder, False)
                Else
                    myLog.WriteLine("" & vbTab & vbTab & vbTab & vbTab & "--> Creating target folder")
                    System.IO.Directory.CreateDirectory(outSubFolder)
                End If
                ' The label is not passed down, so only the top level updates it. A failed
                ' subfolder's negative result is added as its absolute value: 2 files here plus a
                ' subfolder returning -1 gives 3.
                SubFolderNumFiles = CopyFolder(foldersInFolder(indArray), outSubFolder, NewerThan, UseNewerThanDate, Overwrite)
                FilesCopied = FilesCopied + Math.Abs(SubFolderNumFiles)
                myLog.WriteLine("" & vbTab & vbTab & vbTab & "--> Sub folder files copied: " & SubFolderNumFiles.ToString)
                myLog.WriteLine("" & vbTab & vbTab & vbTab & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            Next indArray

            CopyFolder = FilesCopied

        Catch ex As Exception
            myLog.WriteError(ex.Message, "", "")
            ' Files and subfolders already copied at this level are included in the negative
            ' count.
            CopyFolder = FilesCopied * -1
        End Try

    End Function
    ''' <summary>
    ''' Returns the text after the last backslash: "C:\A\B\file.txt" gives "file.txt", and "C:\A\"
    ''' gives an empty string. Forward slashes are not split on. Its Catch writes to myLog, so it
    ''' expects the log to be set.
    ''' </summary>
    Public Function GetFolderFromPath(ByVal inPath As String) As String

        Try
            Dim filePaths() As String

            filePaths = inPath.Split("\"c)
            GetFolderFromPath = filePaths(UBound(filePaths))
        Catch ex As Exception
            myLog.WriteError(ex.Message, "", "")
            GetFolderFromPath = ""
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when dateNew is strictly later than dateOld; equal times give False. For
    ''' example, dateOld 10:00 and dateNew 10:05 on the same day give True, and swapping them gives
    ''' False.
    ''' </summary>
    Private Function IsDateNewer(ByVal dateOld As Date, ByVal dateNew As Date) As Boolean
        IsDateNewer = (Date.Compare(dateNew, dateOld) > 0)
    End Function

    ''' <summary>
    ''' Adds or removes only the read-only bit and leaves the other attributes as they were.
    ''' </summary>
    Public Sub SetFolderReadAccess(ByVal FolderName As String, ByVal SetReadOnly As Boolean)

        Dim myDI As New System.IO.DirectoryInfo(FolderName)

        If SetReadOnly Then
            myDI.Attributes = myDI.Attributes Or System.IO.FileAttributes.ReadOnly
        Else
            myDI.Attributes = myDI.Attributes And Not System.IO.FileAttributes.ReadOnly
        End If

    End Sub
    ''' <summary>
    ''' Tests the read-only bit alone, whatever other attributes are set.
    ''' </summary>
    Public Function IsFolderReadonly(ByVal FolderName As String) As Boolean
        Dim myDI As New System.IO.DirectoryInfo(FolderName)

        IsFolderReadonly = (myDI.Attributes And System.IO.FileAttributes.ReadOnly) <> 0

    End Function


    ''' <summary>
    ''' Sets FileInfo.IsReadOnly directly, which changes just that attribute.
    ''' </summary>
    Public Sub SetFileReadAccess(ByVal FileName As String, ByVal SetReadOnly As Boolean)
        Dim myfi As New System.IO.FileInfo(FileName)

        myfi.IsReadOnly = SetReadOnly
    End Sub

    Public Function IsFileReadOnly(ByVal FileName As String) As Boolean

        Dim myfi As New System.IO.FileInfo(FileName)
        IsFileReadOnly = myfi.IsReadOnly

    End Function

#End Region

#Region " IDisposable Support "
    ''' <summary>
    ''' Dispose only records that it ran; UpdatesInstall closes and disposes the log itself.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

End Class
