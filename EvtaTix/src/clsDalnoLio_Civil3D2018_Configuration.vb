' Manages update configuration for the 2018 Civil 3D plug-in bundle: it reads settings from the VB
' registry store and the bundle's ini files, fetches the latest update date through clsWebZip, and
' copies the files and folders listed in the source ini to their targets. The constructor fixes
' the load order: bundle defaults, registry defaults and download settings first, then the two
' update dates, then the active, disabled and source ini parameters. When the active ini is
' missing, it falls back to the disabled or source parameters. UpdatesInstall drives an update: it
' enables or cleans up the bundle, walks each source section through UpdatesCopy and CopyFolder,
' logs every decision, and then replaces the in-memory parameters with the source ones. Copy
' counts are integers, and a negative value marks an error that happened after that many copies;
' registry persistence happens only through the Save methods.
Imports System.IO

Public Class clsDalnoLio_Civil3D2018_Configuration
    Implements IDisposable

#Region "Inner Classes"
    ''' <summary>
    ''' Holds the download settings as one value type. LoadDownloadDefaults fills most fields from
    ''' the registry and SaveDownloadDefaults writes them back; fields such as SourceFilename,
    ''' DestinationFilename, isUpToDate, skipDownload or scriptFilename are not assigned anywhere in
    ''' this class.
    ''' </summary>
    Public Structure DownloadData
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
    ''' Holds one ini file's settings as read by LoadIniParameters; separate copies are kept for the
    ''' active, disabled and source ini plus one for registry defaults. A missing or unreadable file
    ''' yields the zeroed structure: False flags, a Nothing UpdatePath and a LastUpdateInstalled of
    ''' Date.MinValue rather than DATE_MIN.
    ''' </summary>
    Public Structure IniParameters
        Public LastUpdateInstalled As Date
        Public AutoUpdate As Boolean
        Public AutoLockUpdate As Boolean
        Public AutoDWGStart As Boolean
        Public UpdatePath As String
    End Structure
    ''' <summary>
    ''' One named ini section describing a file or folder to copy. SourcePath is relative with
    ''' slashes turned into backslashes, SourceFullPath is that path joined onto the root given to
    ''' LoadIniSections, and TargetPath already has its placeholders expanded.
    ''' </summary>
    Public Structure ConfigUpdatePath
        Public SectionName As String
        Public SourcePath As String
        Public TargetPath As String
        Public CreateFolder As Boolean
        Public Overwrite As Boolean
        Public ClearFirst As Boolean
        Public SourceFullPath As String
    End Structure
    ''' <summary>
    ''' Sections in ini order: SectionNames keeps that order for iteration and SectionDict gives
    ''' lookup by name. After a successful load, Count equals the dictionary's size, not the
    ''' SECTIONS value written in the file.
    ''' </summary>
    Public Structure ConfigurationSectionData
        Public Count As Integer
        Public SectionNames As List(Of String)
        Public SectionDict As Dictionary(Of String, ConfigUpdatePath)
    End Structure
#End Region

#Region "Constants"
    ''' <summary>
    ''' Registry section under the shared settings application name; LoadDefaults, SaveDefaults and
    ''' SaveRegistryFile all use this same key name.
    ''' </summary>
    Private Const DALNOLIO_CIVIL3D_VERSION_SETTINGS As String = "CIVIL 3D 2018 SETTINGS"
    ''' <summary>
    ''' Passed to the bundle loader, and as the text 2018 to the folder cleanup in UpdatesRemove.
    ''' </summary>
    Private Const BUNDLE_VERSION As Integer = 2018

    'defaults
    Public Const DATE_MIN As String = "01/01/1900"
    ''' <summary>
    ''' Placeholders recognised in a section's Target value; LoadIniSections replaces them with the
    ''' USERNAME and LOCALAPPDATA environment variables. Replace compares in binary mode by default,
    ''' so the placeholder's case must match exactly.
    ''' </summary>
    Private Const USERNAME_VARIABLE As String = "[username]"
    Private Const LOCALAPPDATA_VARIABLE As String = "%LocalAppData%"

    Private Const WHATS_NEW_DOC_DEFAULT As String = "C:\DalnoLio\Downloads\C3D 2018\Stnd\C3D2018_Local\C3D2018_bundle\DalnoLio2018A.bundle\Contents\Resources\c3d18-Whatsnew.pdf"
    Public Const DALNOLIO_APP_PATH As String = "C:\DalnoLio\Stnd\Apps"
    Private Const LOG_FILENAME As String = "DalnoLio Civil 3D Updater - 2018.log"
    ''' <summary>
    ''' Default path of the local file whose first line holds the server's update date. LoadDefaults
    ''' lets the registry override it, but ServerDateFile still returns this constant.
    ''' </summary>
    Private Const SERVER_DATE_TOKEN As String = "C:\DalnoLio\Downloads\C3D 2018\Stnd\c3d2018_Server\update2018.date"
    ''' <summary>
    ''' Defaults for the active bundle's ini and its counterpart under the disabled bundle folder;
    ''' LoadDefaults takes registry overrides for both.
    ''' </summary>
    Private Const DEPLOYMENT_INI As String = "C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2018A.bundle\Contents\Resources\deploywiconfig.ini"
    Private Const DEPLOYMENT_INI_DISABLED As String = "C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2018A.disabled_bundle\Contents\Resources\deploywiconfig.ini"
    Private Const DALNOLIO_UPDATE_PATH As String = "C:\DalnoLio\Downloads\C3D 2018"
    ''' <summary>
    ''' Defaults for the download folder and the two files fetched from it; LoadDownloadDefaults
    ''' reads a registry override for each one.
    ''' </summary>
    Public Const FTP_FOLDER As String = "https://downloads.example/Content/doc/c3d-64bit/Stnd/"
    Public Const FTP_ZIP_FILE As String = "WisDOTC3D2018.zip"
    Public Const FTP_DATE_FILE As String = "update2018.txt"

    ''' <summary>
    ''' Fallback for the download, extract and update paths when neither the registry nor an ini
    ''' file supplies one.
    ''' </summary>
    Private Const DEFAULT_LOCAL_PATH As String = "C:\DalnoLio\Downloads\C3D 2018"
#End Region

#Region "Members"
    ''' <summary>
    ''' Public field that is also exposed through Download; because it is a structure, a change made
    ''' to the copy returned by the property is lost unless the whole value is assigned back.
    ''' </summary>
    Public myDownloadData As DownloadData
    'main ini file when active
    Private myIniParams As IniParameters
    'main ini file when disabled
    Private myIniParamsDisabled As IniParameters
    ''' <summary>
    ''' Parameters from the bundle source ini; UpdatesInstall copies them into myIniParams once the
    ''' bundle step has succeeded.
    ''' </summary>
    Private myIniParamsSource As IniParameters
    ''' <summary>
    ''' Registry-backed defaults; SaveDefaults overwrites this with myIniParams before writing, and
    ''' SaveRegistryFile exports from it.
    ''' </summary>
    Private myIniParamDefaults As IniParameters
    'main ini file when active
    Private myConfigSections As ConfigurationSectionData
    'main ini file when disabled
    Private myConfigSectionsDisabled As ConfigurationSectionData
    'source ini file
    Private myConfigSectionsSource As ConfigurationSectionData
    ''' <summary>
    ''' Ini paths, each read from the registry in LoadDefaults with a constant or bundle value as
    ''' the fallback.
    ''' </summary>
    Private myIniFilename As String
    Private myIniDisabledFilename As String
    Private myIniSourceFilename As String
    ''' <summary>
    ''' Temp copy of the downloaded date file; GetLatestUpdateAvailable deletes and re-fetches it on
    ''' each call.
    ''' </summary>
    Private myLatestUpdateFile As String
    ''' <summary>
    ''' Date read from the downloaded file, or DATE_MIN when the download or parse fails;
    ''' UpdatesInstall records it as the installed date.
    ''' </summary>
    Private myLatestUpdateAvailable As Date
    Private myLatestUpdateFileServer As String
    ''' <summary>
    ''' Date from the first line of the local server token file, or DATE_MIN when that file is
    ''' missing or its first line will not parse.
    ''' </summary>
    Private myLatestUpdateServer As Date
    Private myBundle As clsDalnoLio_Civil3D_Bundle
    Private myC3D As clsDalnoLio_Civil3D
    Private myLogFile As String
    ''' <summary>
    ''' Created and opened per UpdatesInstall call and disposed at its end; CopyFolder and
    ''' RemoveInstalledBundles write to it, so they depend on that call having opened it first.
    ''' </summary>
    Private myLog As clsLogFile
    Private myForms As clsFormDialogs
    Private myWhatsNewDoc As String
    ''' <summary>
    ''' Starts as True, but LoadDefaults replaces it from the registry during construction;
    ''' IsDalnoLioNode exposes its inverse.
    ''' </summary>
    Private isConsultantNode As Boolean = True
#End Region

    ''' <summary>
    ''' Order matters here. The bundle must be loaded before LoadDefaults because the source ini
    ''' default comes from it. LoadDownloadDefaults must run before GetLatestUpdateAvailable because
    ''' it sets the download path and the temp file name used there.
    ''' </summary>
    Public Sub New()
        'Civil 3D info
        myBundle = New clsDalnoLio_Civil3D_Bundle
        myBundle.LoadBundleDefaults(BUNDLE_VERSION)

        'setup defaults
        LoadDefaults()
        LoadDownloadDefaults()

        'get the latest update dates
        myLatestUpdateAvailable = GetLatestUpdateAvailable()
        ' Reads the local server date token, whose path LoadDefaults has just set.
        myLatestUpdateServer = GetLastestUpdateOnServer()

        ' Each LoadIniParameters call yields a zeroed structure when its file is missing, so all
        ' three loads complete whichever bundle copies are present.
        myIniParams = LoadIniParameters(myIniFilename)
        'load ini variables from disabled bundle ini file
        myIniParamsDisabled = LoadIniParameters(myIniDisabledFilename)
        'load ini variables from local source ini file
        myIniParamsSource = LoadIniParameters(myBundle.BundleSourceINI)

        'load config sections from source
        myConfigSectionsSource = LoadIniSections(myBundle.BundleSourceINI, myIniParamsSource.UpdatePath)

        'if the main method ini file is missing use the disabled version or the source version
        If Not IniFileExists() Then
            ' With no active ini, the disabled bundle's parameters are taken unchanged, keeping
            ' the install date that ini recorded.
            If myBundle.IsBundleDisabled Then
                'use disabled parameters and assume the configuration is above the date
                myIniParams = myIniParamsDisabled
            Else 'the enabled bundle is not installed so leave source ini file in place
                'the source parameters file will be used and the update information should
                'be at a date earlier than the available date on the server
                myIniParams = myIniParamsSource
                ' Forcing DATE_MIN makes the installed date older than any server date that was
                ' read successfully, so an update shows as pending.
                myIniParams.LastUpdateInstalled = DATE_MIN
            End If
        End If

        'Civil 3D sections
        myC3D = New clsDalnoLio_Civil3D
        ' Points the Civil 3D helper at the bundle's version with the DalnoLio profile; the Civil
        ' 3D wrappers and properties below query this object.
        myC3D.SetCivil3DVersion(myBundle.BundleVersion, clsDalnoLio_Civil3D.Civil3DProfile.DalnoLio)
        'log file
        myLogFile = Path.Combine(Environ("TEMP"), LOG_FILENAME)

    End Sub
    ''' <summary>
    ''' Stored inverted in isConsultantNode, so setting True records a non-consultant node;
    ''' SaveDefaults persists that stored form.
    ''' </summary>
    Public Property IsDalnoLioNode As Boolean
        Get
            Return Not isConsultantNode
        End Get
        Set(value As Boolean)
            isConsultantNode = Not value
        End Set
    End Property

    ''' <summary>
    ''' BundleSourceINIExists and IsBundleSourceInstalled return the same bundle check.
    ''' </summary>
    Public Function BundleSourceINIExists() As Boolean
        Return myBundle.BundleSourceExists
    End Function
    Public Function IsBundleInstalled() As Boolean
        Return myBundle.IsBundleInstalled()
    End Function
    Public Function IsBundleSourceInstalled() As Boolean
        Return myBundle.BundleSourceExists
    End Function
    Public Function IsBundleEnabled() As Boolean
        Return myBundle.IsBundleEnabled()
    End Function
    Public Function IsBundleDisabled() As Boolean
        Return myBundle.IsBundleDisabled()
    End Function
    Public Function IsBundleEnabledAndDisabled() As Boolean
        Return myBundle.IsBundleEnabledAndDisabled()
    End Function
    Public Function IsCivil3DInstalled() As Boolean
        Return myC3D.IsCivil3DInstalled
    End Function
    Public Function IsCivil3DRunning() As Boolean
        Return myC3D.IsCivil3D2018Running
    End Function
    Public Function IsCivil3DInitialized() As Boolean
        Return myC3D.IsCivil3DInitialized()
    End Function
    Public Function RemoveCivil3DUserAppDataFolders() As Boolean
        Return myC3D.RemoveCivil3DUserAppDataFolders
    End Function
    ''' <summary>
    ''' Checks the registry-configured source ini path, which can differ from the bundle's
    ''' BundleSourceINI that the constructor actually loads.
    ''' </summary>
    Public Function IniSourceFileExists() As Boolean
        Return File.Exists(myIniSourceFilename)
    End Function
    ''' <summary>
    ''' Checks the active deployment ini; the constructor uses this to choose its fallback
    ''' parameters.
    ''' </summary>
    Public Function IniFileExists() As Boolean
        Return File.Exists(myIniFilename)
    End Function
    Public Function LatestUpdateFileExists() As Boolean
        Return File.Exists(myLatestUpdateFile)
    End Function
    Public Function LatestServerUpdateFileExists() As Boolean
        Return File.Exists(myLatestUpdateFileServer)
    End Function
    ''' <summary>
    ''' Fetches the date file from the download folder into the temp file and parses its first line.
    ''' Any failure in the delete, the download or the read gives DATE_MIN, so a caller cannot tell
    ''' an unreachable server from an old update.
    ''' </summary>
    Public Function GetLatestUpdateAvailable() As Date
        'client asks server for file, server sends file
        Dim ftpDateFile As String = Path.Combine(myDownloadData.ftpPath, FTP_DATE_FILE)

        Try
            'remove existing file if it exists
            If File.Exists(myLatestUpdateFile) Then
                ' The previous copy is removed first so that a file from an earlier run is not
                ' read in place of a fresh download.
                File.Delete(myLatestUpdateFile)
            End If

            'retrieve the date file from the server
            Using zip As New clsWebZip
                zip.DownloadFile(ftpDateFile, myLatestUpdateFile)
            End Using

            'read file from temp location
            Dim fRead As New StreamReader(myLatestUpdateFile)
            Dim newUpdate As Date
            'read last date from downloaded file
            Dim strLatestUpdate As String = fRead.ReadLine()

            Try
                ' Only the first line counts; text that CDate rejects becomes DATE_MIN, while the
                ' download itself is still treated as done.
                newUpdate = CDate(strLatestUpdate)
            Catch
                newUpdate = DATE_MIN
            End Try
            fRead.Close()

            Return newUpdate

        Catch ex As Exception
            Return DATE_MIN
        End Try

    End Function
    ''' <summary>
    ''' Unlike GetLatestUpdateAvailable, this reads a local file and returns DATE_MIN only when the
    ''' file is missing or its first line will not parse; errors while opening the file reach the
    ''' caller.
    ''' </summary>
    Public Function GetLastestUpdateOnServer() As Date
        If Not LatestServerUpdateFileExists() Then Return CDate(DATE_MIN)

        Dim vDate As Date
        Dim fRead As New StreamReader(myLatestUpdateFileServer)
        Dim strLatestUpdate As String = fRead.ReadLine()

        Try
            vDate = CDate(strLatestUpdate)
        Catch
            vDate = DATE_MIN
        End Try

        fRead.Close()

        Return vDate

    End Function
    ''' <summary>
    ''' Runs one full update and returns True only if the bundle step succeeded and at least one
    ''' file was copied, so an update where every target is already current returns False. The
    ''' labels show progress, the bar steps once per section, and the log in TEMP records each copy
    ''' decision.
    ''' </summary>
    Public Function UpdatesInstall(pBar As ProgressBar, lblMessage As Label, lblUpdateMessage As Label) As Boolean

        Dim myRet As Boolean = False

        'remove old log file
        Try
            ' Each run starts a fresh log; if the old log cannot be deleted, the update stops
            ' before anything is touched.
            If File.Exists(myLogFile) Then File.Delete(myLogFile)
        Catch iex As Exception
            lblMessage.Text = "Log file cannot be removed exception: " + iex.Message
            Return myRet
        End Try

        'individual updates get done here
        If myConfigSectionsSource.Count <= 0 Then
            lblMessage.Text = "No files/folders found to update - Configuration sections = 0"
            Return myRet
        End If

        myForms = New clsFormDialogs
        'starting progress bar
        lblMessage.Text = "Initializing"
        ' The bar runs from 0 to the section count in steps of 1, matching the one
        ' ProgressBarUpdate per section in UpdatesCopy.
        myForms.ProgressBarSetup(pBar, 0, myConfigSectionsSource.Count, 1, Nothing, "")
        myLog = New clsLogFile
        myLog.OpenFile_ForWrite(myLogFile)
        myLog.WriteHeader()

        ' Cases are tested in order and the first True one wins, so when the bundle reports both
        ' copies the disabled one is removed rather than enabled. With only the enabled copy
        ' present, nothing is changed and copying goes ahead.
        Select Case True
            Case myBundle.IsBundleEnabledAndDisabled
                'remove disabled bundle
                lblUpdateMessage.Text = "Removing Disabled bundle - an Enabled version exists"
                myForms.ProgressBarUpdate(pBar, Nothing, "")

                myRet = myBundle.RemoveDisabledBundle("")

            Case myBundle.IsBundleDisabled
                'enable disabled bundle
                lblUpdateMessage.Text = "Enabling Disabled bundle"
                myForms.ProgressBarUpdate(pBar, Nothing, "")

                myRet = myBundle.EnableBundle()
            Case Else
                myRet = True
        End Select

        If myRet Then
            Dim mvCopied As Integer = 0
            Try
                ' An exception escaping UpdatesCopy leaves mvCopied at 0 even if some files were
                ' copied before it, so the logged total then reads 0.
                mvCopied = UpdatesCopy(pBar, lblMessage, lblUpdateMessage)
                myRet = mvCopied > 0
            Catch ex As Exception
                myRet = False
                myLog.WriteError(ex.Message, "", "")
                lblMessage.Text = "Exception: " + ex.Message
            End Try

            myLog.WriteLine("")
            myLog.WriteLine("**********************************************************")
            myLog.WriteLine("")
            myLog.WriteLine("	Total number of files copied: " + Math.Abs(mvCopied).ToString)
            myLog.WriteLine("")
            myLog.WriteLine("**********************************************************")

            'update ini and parameters to latest values after updates have been installed
            Dim bAuto As Boolean = myIniParams.AutoUpdate
            ' This runs whenever the bundle step succeeded, even if nothing was copied or copying
            ' threw. The installed state is rebuilt from the source ini, but the current
            ' AutoUpdate choice is kept, and the install date becomes the server date read at
            ' construction; these changes stay in memory until SaveDefaults writes them.
            myIniParams = myIniParamsSource
            With myIniParams
                .AutoUpdate = bAuto
                .LastUpdateInstalled = LatestUpdateAvailable
            End With

            ' Sections are re-read from the active ini, which the copy may just have put in place,
            ' so GetSection then works from that file; a missing file gives Count 0.
            myConfigSections = LoadIniSections(myIniFilename, myIniParams.UpdatePath)

        End If

        ' The log is closed on every path that returns normally after it was opened.
        myLog.CloseFile_ForWrite()
        myLog.Dispose()

        Return myRet

    End Function
    ''' <summary>
    ''' Removes whichever of the disabled and enabled bundle copies exist, checking each
    ''' independently. The result is False if either removal reports failure, and the failure text
    ''' goes to the log and the label. It needs myLog and myForms to be created already, as
    ''' UpdatesInstall does.
    ''' </summary>
    Private Function RemoveInstalledBundles(pBar As ProgressBar, lblMessage As Label) As Boolean

        Dim myErr As String = ""
        myLog.WriteLine("")
        myLog.WriteLine("---------------------------------------------------------")
        myLog.WriteLine("Removing installed bundle(s)")

        lblMessage.Text = "Removing installed bundle(s)"
        myForms.ProgressBarUpdate(pBar, Nothing, "")

        ' Assigning the function name sets the return value without leaving, so the enabled
        ' removal is still attempted after the disabled one fails.
        RemoveInstalledBundles = True
        If myBundle.IsBundleDisabled Then
            myLog.WriteLine("	-> Disabled Bundle: " + myBundle.BundleDisabledPath)
            If Not myBundle.RemoveDisabledBundle(myErr) Then
                myLog.WriteError(myErr, "", "")
                lblMessage.Text = "Disabled Bundle: " + myErr
                RemoveInstalledBundles = False
            End If
        Else
            myLog.WriteLine("	-> Disabled Bundle: Not Installed")
        End If
        If myBundle.IsBundleEnabled Then
            myLog.WriteLine("	-> Enabled Bundle: " + myBundle.BundlePath)
            If Not myBundle.RemoveBundle(myErr) Then
                myLog.WriteError(myErr, "", "")
                lblMessage.Text = "Enabled Bundle: " + myErr
                RemoveInstalledBundles = False
            End If
        Else
            myLog.WriteLine("	-> Enabled Bundle: Not Installed")
        End If

    End Function
    ''' <summary>
    ''' Walks the source ini's sections in file order, copies each one's source to its target, and
    ''' returns the number of files copied across all sections. A file source is copied when the
    ''' target is missing, or when Overwrite is set and the source was modified strictly later than
    ''' the target. Folder sources go through CopyFolder with the same modification-time rule. Copy
    ''' errors are logged and that section is skipped; the loop does not stop.
    ''' </summary>
    Private Function UpdatesCopy(pBar As ProgressBar, lblMessage As Label, lblUpdateMessage As Label) As Integer

        Dim mvCopied As Integer = 0
        Dim vCopied As Integer = 0
        Dim vElement As Integer = 0

        myLog.WriteLine("")
        myLog.WriteLine("---------------------------------------------------------")
        myLog.WriteLine("Copying Updates")
        myLog.WriteLine("")
        Dim myFiles As New clsFilesAndFolders
        For Each myKey As String In myConfigSectionsSource.SectionNames
            vElement += 1
            vCopied = 0
            ' LoadIniSections fills SectionNames and SectionDict together, so every name here has
            ' a dictionary entry.
            Dim vSectionData As ConfigUpdatePath = myConfigSectionsSource.SectionDict.Item(myKey)

            With myLog
                .WriteLine("	.............................")
                .WriteLine("	Configuration Section " + vElement.ToString)
                .WriteLine("		--> Name: " + vSectionData.SectionName)
                .WriteLine("		--> Source: " + vSectionData.SourceFullPath)
                .WriteLine("		--> Target: " + vSectionData.TargetPath)
            End With

            'display progress update
            lblMessage.Text = "Processing Section: " + vSectionData.SectionName
            lblUpdateMessage.Text = vSectionData.SourceFullPath + " -> " + vSectionData.TargetPath
            myForms.ProgressBarUpdate(pBar, Nothing, "")

            'only copy if the target of the section is filled out
            Dim vTargetPath As String = Trim(vSectionData.TargetPath)
            ' A target that is blank or whitespace only is logged and nothing is copied for that
            ' section.
            If vTargetPath.Length > 0 Then 'copy file or folder if target variable is filled out
                'SourceFile must exist in the repository, otherwise an error has occured
                Dim vFileOrFolder As clsFilesAndFolders.FileFolderType
                Dim vSourceFullPath As String = Trim(vSectionData.SourceFullPath)

                'determine if the source is a file or folder
                vFileOrFolder = myFiles.IsFileOrFolder(vSourceFullPath)

                Select Case True

                    Case vFileOrFolder = clsFilesAndFolders.FileFolderType.IsFile
                        lblUpdateMessage.Text = vTargetPath
                        myLog.WriteLine("			---> Source is a file")
                        ' Lets the form repaint the label before the copy blocks the UI thread.
                        Application.DoEvents()
                        If Not File.Exists(vTargetPath) Then
                            Try
                                'create directory if it does not exist
                                Dim vDirectory As String
                                ' File.Copy does not create folders, so the target's parent
                                ' directory, with any missing intermediate folders, is created
                                ' first.
                                vDirectory = System.IO.Path.GetDirectoryName(vTargetPath)
                                If Not Directory.Exists(vDirectory) Then
                                    Directory.CreateDirectory(vDirectory)
                                End If
                                System.IO.File.Copy(vSourceFullPath, vTargetPath, True)
                                mvCopied += 1
                                vCopied += 1
                                myLog.WriteLine("			---> Target does not exist, file copied")
                            Catch ex As Exception
                                myLog.WriteError(ex.Message, "", "")
                            End Try
                        ElseIf vSectionData.Overwrite Then
                            myLog.WriteLine("			---> Target exists, Overwrite = True")

                            myLog.WriteLine("			---> Source and Target file modification dates used for date comparison")
                            myLog.WriteLine("				----> Target file last update date:" + File.GetLastWriteTime(vTargetPath).ToString)
                            myLog.WriteLine("				----> Source file last update date:" + File.GetLastWriteTime(vSourceFullPath).ToString)
                            ' IsDateNewer(target, source) is True only when the source time is
                            ' later. A source written an hour after its target is copied; equal
                            ' times are skipped. The last-update date plays no part for single
                            ' files.
                            If IsDateNewer(File.GetLastWriteTime(vTargetPath), File.GetLastWriteTime(vSourceFullPath)) Then
                                ' As in the missing-target branch, a failed copy is logged and the
                                ' loop moves on to the next section.
                                Try
                                    System.IO.File.Copy(vSourceFullPath, vTargetPath, True)
                                    mvCopied += 1
                                    vCopied += 1
                                    myLog.WriteLine("			---> Date comparison = True, file copied")
                                Catch ex As Exception
                                    myLog.WriteError(ex.Message, "", "")
                                End Try
                            Else
                                myLog.WriteLine("			---> Date comparison = False, file not copied")
                            End If
                        Else
                            myLog.WriteLine("			---> Target exists, Overwrite = False, file not copied")
                        End If
                    Case vFileOrFolder = clsFilesAndFolders.FileFolderType.IsFolder
                        myLog.WriteLine("			---> Source is a folder")
                        ' UseNewerThanDate is False, so LastUpdateInstalled is passed but the
                        ' comparison is target time against source time, as for single files. A
                        ' negative return marks an error after that many copies; Math.Abs keeps
                        ' those copies in the total.
                        vCopied = CopyFolder(vSourceFullPath, vTargetPath, myIniParams.LastUpdateInstalled, False, vSectionData.Overwrite)
                        mvCopied += Math.Abs(vCopied)

                    ' Reached when IsFileOrFolder reports neither a file nor a folder; nothing is
                    ' copied and the section counts 0.
                    Case Else
                        myLog.WriteLine("			---> Source is not recognized as either a file or folder")
                        myLog.WriteLine("			---> Nothing updated")

                End Select
            Else
                myLog.WriteLine("			---> Trimmed target path variable is blank, nothing copied")
            End If

            myLog.WriteLine("")
            ' For a folder section whose copy hit an error, this shows the negative value returned
            ' by CopyFolder.
            myLog.WriteLine("	Files copied: " + vCopied.ToString)
            myLog.WriteLine("")
            myLog.WriteLine("")

        Next

        UpdatesCopy = mvCopied

    End Function
    ''' <summary>
    ''' Deletes what an ini's sections describe, resolving each section's source under SourcePath
    ''' instead of the update path; targets are not touched. A missing ini counts as nothing to
    ''' remove and returns True.
    ''' </summary>
    Public Function UpdatesRemove(SourcePath As String, IniRemove As String) As Boolean
        'assumes a full company path has been selected as a target

        If Not File.Exists(IniRemove) Then Return True

        Dim myFiles As New clsFilesAndFolders

        'load ini parameters
        LoadIniParameters(IniRemove)

        'load configuration sections
        Dim myRemoveSections As ConfigurationSectionData = LoadIniSections(IniRemove, SourcePath)

        'delete files from source
        Try
            Dim vSourceFullPath As String
            Dim vFileOrFolder As clsFilesAndFolders.FileFolderType
            ' For a folder, DeleteFolder removes its files but leaves the folder tree; the next
            ' call is then given the bundle year as text and SourcePath.
            For Each myKey As String In myRemoveSections.SectionNames
                vSourceFullPath = Trim(myRemoveSections.SectionDict.Item(myKey).SourceFullPath)
                vFileOrFolder = myFiles.IsFileOrFolder(vSourceFullPath)
                Select Case True
                    Case vFileOrFolder = clsFilesAndFolders.FileFolderType.IsFile
                        Try
                            ' A file that cannot be deleted is ignored so that the remaining
                            ' sections are still processed.
                            File.Delete(vSourceFullPath)
                        Catch
                        End Try
                    Case vFileOrFolder = clsFilesAndFolders.FileFolderType.IsFolder
                        DeleteFolder(vSourceFullPath)
                        myFiles.DeleteFoldersContainingString(vSourceFullPath, BUNDLE_VERSION.ToString, SourcePath)
                End Select
            Next

            'delete empty folders containing 2018 from target folder
            myFiles.DeleteFoldersContainingString(SourcePath, BUNDLE_VERSION.ToString, SourcePath)

            ' Only an exception outside the per-file Try, such as one from
            ' DeleteFoldersContainingString, gives False; a False result from DeleteFolder does
            ' not change the return value.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes every file under inPath, clearing the read-only flag first because File.Delete fails
    ''' on read-only files. The folders themselves stay in place. Returns False when inPath is
    ''' missing or any delete, nested ones included, throws.
    ''' </summary>
    Public Function DeleteFolder(inPath As String) As Boolean

        'deletes all files in the folder and its sub folders
        Try
            ' For an empty array LBound is 0 and UBound is -1, so an empty folder skips both loops
            ' and returns True.
            Dim i As Integer
            Dim folders() As String
            If Not Directory.Exists(inPath) Then Return False
            Dim files As String() = Directory.GetFiles(inPath)
            folders = Directory.GetDirectories(inPath)
            'delete files
            For i = LBound(files) To UBound(files)
                GetFolderFromPath(files(i))
                SetFileReadAccess(files(i), False)
                File.Delete(files(i))
            Next i

            'delete folders
            For i = LBound(folders) To UBound(folders)
                GetFolderFromPath(folders(i))
                SetFolderReadAccess(folders(i), False)
                ' A failure in any subfolder stops the walk at once, leaving later files and
                ' subfolders undeleted.
                If Not DeleteFolder(folders(i)) Then Return False
            Next i

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Deletes the stored download settings and reloads them, so anything removed falls back to its
    ''' built-in default; errors from the delete are ignored.
    ''' </summary>
    Public Sub ClearDownloadDefaults()

        Try
            DeleteSetting("DalnoLio Civil 3D Downloader",
                          "Settings 2018",
                          Nothing)
        Catch
        End Try

        LoadDownloadDefaults()
    End Sub
    ''' <summary>
    ''' Reads each download setting from the VB registry store with a built-in default. Boolean
    ''' fields are converted implicitly from the stored text, so a stored value that is not valid
    ''' Boolean text throws. It also sets the temp path of the date file that
    ''' GetLatestUpdateAvailable needs.
    ''' </summary>
    Public Sub LoadDownloadDefaults()

        With myDownloadData
            .isPatched = GetSetting("DalnoLio Civil 3D Downloader",
                                "Settings 2018",
                                "IsPatched",
                                "False")
            .isServer = GetSetting("DalnoLio Civil 3D Downloader",
                                "Settings 2018",
                                "IsServer",
                                "False")
            .createScript = GetSetting("DalnoLio Civil 3D Downloader",
                               "Settings 2018",
                               "CreateScript",
                               "True")
            .DownloadPath = GetSetting("DalnoLio Civil 3D Downloader",
                             "Settings 2018",
                             "DownloadPath",
                             DEFAULT_LOCAL_PATH)
            .ExtractPath = GetSetting("DalnoLio Civil 3D Downloader",
                             "Settings 2018",
                             "ExtractPath",
                             DEFAULT_LOCAL_PATH)
            .InstallScriptPath = GetSetting("DalnoLio Civil 3D Downloader",
                             "Settings 2018",
                             "InstallScriptPath",
                             "DalnoLio_C3D_2018_Install.bat")
            .zipFilename = GetSetting("DalnoLio Civil 3D Downloader",
                             "Settings 2018",
                             "Filename",
                             FTP_ZIP_FILE)
            .dateFilename = GetSetting("DalnoLio Civil 3D Downloader",
                             "Settings 2018",
                             "DateFilename",
                             FTP_DATE_FILE)
            .ftpPath = GetSetting("DalnoLio Civil 3D Downloader",
                             "Settings 2018",
                             "ftpPath",
                             FTP_FOLDER)
            .AutoUpdate = GetSetting("DalnoLio Civil 3D Downloader",
                             "Settings 2018",
                             "AutoUpdate",
                             "True")
            .ReDownload = GetSetting("DalnoLio Civil 3D Downloader",
                             "Settings 2018",
                             "ReDownload",
                             "False")
            .isFirstRun = GetSetting("DalnoLio Civil 3D Downloader",
                                                    "Settings 2018",
                                                    "IsFirstRun",
                                                    "True")

        End With

        ' TEMP comes from the process environment, and the file name matches the server's date
        ' file.
        myLatestUpdateFile = Path.Combine(Environ("TEMP"), FTP_DATE_FILE)

    End Sub
    ''' <summary>
    ''' Writes the download fields back under the keys LoadDownloadDefaults reads; Booleans are
    ''' saved as their ToString text so they convert back unchanged.
    ''' </summary>
    Public Sub SaveDownloadDefaults()

        'save main program settings' 
        With myDownloadData
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "IsPatched", .isPatched.ToString)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "IsServer", .isServer.ToString)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "CreateScript", .createScript.ToString)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "DownloadPath", .DownloadPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "ExtractPath", .ExtractPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "InstallScriptPath", .InstallScriptPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "Filename", .zipFilename)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "DateFilename", .dateFilename)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "ftpPath", .ftpPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "AutoUpdate", .AutoUpdate.ToString)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "ReDownload", .ReDownload.ToString)
        End With

    End Sub
    ''' <summary>
    ''' Updates and persists the ftp path, and records IsPatched as True in the registry only;
    ''' myDownloadData.isPatched keeps its value until LoadDownloadDefaults runs again.
    ''' </summary>
    Public Sub SaveFTPPath(newPath As String)
        With myDownloadData
            .ftpPath = newPath
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "ftpPath", .ftpPath)
            SaveSetting("DalnoLio Civil 3D Downloader", "Settings 2018", "IsPatched", "True")
        End With
    End Sub
    ''' <summary>
    ''' Loads the registry defaults and the file paths that the rest of the class uses. The
    ''' constructor calls it after loading the bundle because the source ini default is the bundle's
    ''' BundleSourceINI. The LastUpdate text is converted to a Date under the current culture.
    ''' </summary>
    Public Sub LoadDefaults()
        With myIniParamDefaults
            .AutoDWGStart = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoDWGStart", "false")
            .AutoLockUpdate = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoLockUpdate", "false")
            .AutoUpdate = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoUpdate", "false")
            .LastUpdateInstalled = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "LastUpdate", DATE_MIN)
            .UpdatePath = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "UpdatePath", DEFAULT_LOCAL_PATH)
        End With

        myWhatsNewDoc = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "WhatsNewDoc", WHATS_NEW_DOC_DEFAULT)
        myIniFilename = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File", DEPLOYMENT_INI)
        myIniDisabledFilename = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File Disabled", DEPLOYMENT_INI_DISABLED)
        myIniSourceFilename = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Source Ini File", myBundle.BundleSourceINI)
        myLatestUpdateFileServer = GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Last Update File", SERVER_DATE_TOKEN)
        ' CBool throws on text that is neither a Boolean word nor a number, and that would fail
        ' construction.
        isConsultantNode = CBool(GetSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "IsConsultantNode", "True"))

    End Sub
    ''' <summary>
    ''' Copies the live ini parameters into the defaults and writes them. Anything changed through
    ''' LastUpdateInstalled, AutoUpdate or UpdatePath, or by UpdatesInstall, is persisted here.
    ''' LastUpdate is stored as a short date, so any time part is dropped when LoadDefaults reads it
    ''' back.
    ''' </summary>
    Public Sub SaveDefaults()
        'save main program settings' 

        myIniParamDefaults = myIniParams
        With myIniParamDefaults
            SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoDWGStart", .AutoDWGStart.ToString)
            SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoLockUpdate", .AutoLockUpdate.ToString)
            SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "AutoUpdate", .AutoUpdate.ToString)
            SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "LastUpdate", .LastUpdateInstalled.ToShortDateString)
            SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "UpdatePath", .UpdatePath)
        End With

        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "WhatsNewDoc", myWhatsNewDoc)
        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File", myIniFilename)
        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Deployment Ini File Disabled", myIniDisabledFilename)
        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Source Ini File", myIniSourceFilename)
        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "Last Update File", myLatestUpdateFileServer)

        SaveSetting("DALNOLIO CIVIL 3D SETTINGS", DALNOLIO_CIVIL3D_VERSION_SETTINGS, "IsConsultantNode", isConsultantNode.ToString)

    End Sub
    ''' <summary>
    ''' Writes a .reg file in the Windows registry import format, holding the settings keys
    ''' LoadDefaults reads plus bundle settings under a separate key. Values come from
    ''' myIniParamDefaults, so SaveDefaults must run first for the current values to be exported; an
    ''' existing file at regFilename is overwritten.
    ''' </summary>
    Public Sub SaveRegistryFile(regFilename As String)
        Dim sWrite As New StreamWriter(regFilename)

        sWrite.WriteLine("Windows Registry Editor Version 5.00")
        sWrite.WriteLine("")
        sWrite.WriteLine("[HKEY_CURRENT_USER\Software\VB and VBA Program Settings\DALNOLIO CIVIL 3D SETTINGS]")
        sWrite.WriteLine("")
        sWrite.WriteLine("[HKEY_CURRENT_USER\Software\VB and VBA Program Settings\DALNOLIO CIVIL 3D SETTINGS\CIVIL 3D 2018 SETTINGS]")
        ' The date is written in short date form, the same text SaveDefaults stores.
        sWrite.WriteLine("""LastUpdate""=""" + myIniParamDefaults.LastUpdateInstalled.ToShortDateString + """")
        ' String values in .reg files escape backslashes by doubling, so "C:\DalnoLio" is written
        ' as "C:\\DalnoLio".
        sWrite.WriteLine("""UpdatePath""=""" + Replace(myIniParamDefaults.UpdatePath, "\", "\\") + """")
        sWrite.WriteLine("""WhatsNewDoc""=""" + Replace(WhatsNewDoc, "\", "\\") + """")
        sWrite.WriteLine("""Deployment Ini File""=""" + Replace(myIniFilename, "\", "\\") + """")
        sWrite.WriteLine("""Source Ini File""=""" + Replace(myIniSourceFilename, "\", "\\") + """")
        sWrite.WriteLine("""Last Update File""=""" + Replace(myLatestUpdateFileServer, "\", "\\") + """")
        sWrite.WriteLine("""IsConsultantNode""=""" + isConsultantNode.ToString + """")
        sWrite.WriteLine("")
        sWrite.WriteLine("[HKEY_CURRENT_USER\Software\VB and VBA Program Settings\DALNOLIO CIVIL 3D SETTINGS\Settings]")
        ' This key sits outside the version section and is always written as True.
        sWrite.WriteLine("""IsCivil3D2018""=""True""")
        sWrite.WriteLine("")
        sWrite.WriteLine("[HKEY_CURRENT_USER\Software\VB And VBA Program Settings\DALNOLIO CIVIL 3D SETTINGS\DalnoLio Bundle Settings - 2018]")
        sWrite.WriteLine("""BundleSourcePath""=""" + Replace(myBundle.BundleSourcePath, "\", "\\") + """")
        sWrite.WriteLine("""BundleSourceINI""=""" + Replace(myBundle.BundleSourceINI, "\", "\\") + """")
        sWrite.WriteLine("""BundleSourceRoot""=""" + Replace(myBundle.BundleSourceRoot, "\", "\\") + """")
        sWrite.WriteLine("")
        sWrite.Close()
        sWrite.Dispose()
    End Sub
    Public Sub SaveBundleDefaults()

        myBundle.SaveBundleDefaults()

    End Sub
    ''' <summary>
    ''' Both remove wrappers pass an empty error text and return only the bundle's success flag.
    ''' </summary>
    Public Function BundleRemove() As Boolean

        BundleRemove = myBundle.RemoveBundle("")

    End Function
    Public Function BundleRemoveDisabled() As Boolean

        BundleRemoveDisabled = myBundle.RemoveDisabledBundle("")

    End Function
    Public Function BundleEnable() As Boolean

        Return myBundle.EnableBundle

    End Function
    Public Function BundleDisable() As Boolean

        Return myBundle.DisableBundle

    End Function
    Public Function SaveCivil3DDefaults() As Boolean

        Return myC3D.SetDefaultVersion()

    End Function
    ''' <summary>
    ''' Precedence is a non-empty argument first, then the default deployment ini if it exists;
    ''' otherwise the name becomes empty. The registry value is not consulted, and neither
    ''' parameters nor sections are reloaded.
    ''' </summary>
    Public Function SetIniFileName(Optional FileName As String = "") As String
        myIniFilename = ""
        Select Case True
            Case FileName.Length > 0
                myIniFilename = FileName
            Case File.Exists(DEPLOYMENT_INI)
                myIniFilename = DEPLOYMENT_INI
        End Select
        Return myIniFilename
    End Function
    ''' <summary>
    ''' Reads one ini's five settings through clsIniFile, each with a default for a missing key. A
    ''' missing file or any conversion error returns Nothing, which for this structure means every
    ''' field at its zero value.
    ''' </summary>
    Public Function LoadIniParameters(iniFileName As String) As IniParameters

        'check if file exists before loading ini file parameters
        If Not File.Exists(iniFileName) Then Return Nothing

        Try
            ' This local shadows the myIniParams field, so the method leaves class state unchanged
            ' and the caller decides where the result goes.
            Dim myIniParams As New IniParameters
            Using vFile As New clsIniFile
                With myIniParams
                    .AutoDWGStart = vFile.GetINIString(iniFileName, "AUTO_DWG_START", "Start", "False")
                    .AutoLockUpdate = vFile.GetINIString(iniFileName, "AUTO_LOCK_UPDATE", "Update", "False")
                    .AutoUpdate = vFile.GetINIString(iniFileName, "AUTO_UPDATE", "Update", "False")
                    Dim vLastUpdate As String = vFile.GetINIString(iniFileName, "LAST_UPDATE", "Date", "")
                    .UpdatePath = vFile.GetINIString(iniFileName, "UPDATE_PATH", "Path", DEFAULT_LOCAL_PATH)

                    ' Blank text and text starting with 00 both map to DATE_MIN before CDate is
                    ' tried, and text CDate rejects also becomes DATE_MIN, so every branch leaves
                    ' a usable date.
                    Select Case True
                        Case Len(Trim(vLastUpdate)) = 0
                            .LastUpdateInstalled = DATE_MIN
                        Case Left(Trim(vLastUpdate), 2) = "00" 'no numbers
                            .LastUpdateInstalled = DATE_MIN
                        Case Else
                            Try
                                .LastUpdateInstalled = CDate(vLastUpdate)
                            Catch
                                .LastUpdateInstalled = DATE_MIN
                            End Try
                    End Select

                End With

            End Using

            Return myIniParams
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Reads the CONFIGURATION section's SECTIONS count and the section names stored under keys 1
    ''' up to that count, then each named section's settings. A missing file gives Count 0 with
    ''' Nothing collections. Any exception, such as a duplicate section name rejected by
    ''' Dictionary.Add or a non-numeric count, returns Nothing, which also has Count 0.
    ''' </summary>
    Public Function LoadIniSections(iniFilename As String, UpdatePath As String) As ConfigurationSectionData
        Dim mySectionData As ConfigurationSectionData
        Dim mySection As ConfigUpdatePath
        Dim i As Integer
        Dim vSectionName As String

        'check if file exists before loading ini file parameters
        If Not File.Exists(iniFilename) Then
            mySectionData.Count = 0
            mySectionData.SectionDict = Nothing
            mySectionData.SectionNames = Nothing

            Return mySectionData
        End If


        Try
            'read ini file
            Using vFile As New clsIniFile

                mySectionData.Count = vFile.GetINIString(iniFilename, "CONFIGURATION", "SECTIONS", "0")

                mySectionData.SectionNames = New List(Of String)
                mySectionData.SectionDict = New Dictionary(Of String, ConfigUpdatePath)

                ' Example: with SECTIONS=3 and key 2 blank, names are read from keys 1 and 3 only,
                ' and Count ends at 2 after the reset below.
                For i = 1 To mySectionData.Count
                    vSectionName = vFile.GetINIString(iniFilename, "CONFIGURATION", i.ToString, "")
                    If vSectionName.Length > 0 Then
                        ' mySection is a structure reused on each pass; Add stores a copy, so
                        ' later passes do not alter entries already added, and each field is
                        ' reassigned every time.
                        mySection.SectionName = vSectionName
                        ' The three flags default to true when their key is missing; the ini text
                        ' is converted to Boolean implicitly.
                        mySection.ClearFirst = vFile.GetINIString(iniFilename, vSectionName, "ClearFirst", "true")
                        mySection.CreateFolder = vFile.GetINIString(iniFilename, vSectionName, "CreateFolder", "true")
                        mySection.Overwrite = vFile.GetINIString(iniFilename, vSectionName, "Overwrite", "true")
                        ' One leading backslash is then stripped because Path.Combine returns a
                        ' rooted second argument on its own and would discard UpdatePath; only a
                        ' single backslash is removed.
                        mySection.SourcePath = Replace(vFile.GetINIString(iniFilename, vSectionName, "Source", ""), "/", "\")
                        'remove a starting backslash, otherwise replacement will not happen
                        If Left(mySection.SourcePath, 1) = "\" Then mySection.SourcePath = Mid(mySection.SourcePath, 2)

                        ' Targets get the same slash normalization plus placeholder expansion, and
                        ' are used as given rather than joined to any root.
                        mySection.TargetPath = Replace(vFile.GetINIString(iniFilename, vSectionName, "Target", ""), "/", "\")
                        mySection.TargetPath = Replace(mySection.TargetPath, USERNAME_VARIABLE, Environ("USERNAME"))
                        mySection.TargetPath = Replace(mySection.TargetPath, LOCALAPPDATA_VARIABLE, Environ("LOCALAPPDATA"))

                        ' Example: with UpdatePath R and Source a/b.dwg, SourceFullPath becomes
                        ' R\a\b.dwg.
                        mySection.SourceFullPath = Path.Combine(UpdatePath, mySection.SourcePath)

                        mySectionData.SectionNames.Add(vSectionName)
                        mySectionData.SectionDict.Add(vSectionName, mySection)

                    End If
                Next
                ' Count is reset to the entries actually added, so blank name keys leave no gaps
                ' for callers that loop to Count.
                mySectionData.Count = mySectionData.SectionDict.Count
            End Using
            Return mySectionData
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Looks in myConfigSections, which the constructor never fills; only UpdatesInstall loads it,
    ''' after the bundle step succeeds. Before that, and for unknown names, it returns an empty
    ''' ConfigUpdatePath whose SectionName is Nothing.
    ''' </summary>
    Public Function GetSection(SectionName As String) As ConfigUpdatePath
        If myConfigSections.Count <= 0 Then Return Nothing
        Try
            If myConfigSections.SectionNames.Contains(SectionName) Then
                Return myConfigSections.SectionDict.Item(SectionName)
            Else
                Return Nothing
            End If
        Catch
            Return Nothing
        End Try
    End Function
    Public Property WhatsNewDoc As String
        Get
            Return myWhatsNewDoc
        End Get
        Set(value As String)
            myWhatsNewDoc = value
        End Set
    End Property
    Public Property Download As DownloadData
        Get
            Return myDownloadData
        End Get
        Set(value As DownloadData)
            myDownloadData = value

        End Set
    End Property
    Public Property Civil3DPath As String
        Get
            Return myC3D.Civil3DPath
        End Get
        Set(value As String)
            myC3D.Civil3DPath = value
        End Set
    End Property
    Public Property Civil3DProfileID As clsDalnoLio_Civil3D.Civil3DProfile
        Get
            Return myC3D.ProfileID
        End Get
        Set(value As clsDalnoLio_Civil3D.Civil3DProfile)
            myC3D.ProfileID = value
        End Set
    End Property
    ''' <summary>
    ''' Changing this path does not reload the parameters or sections; IniFileExists and the section
    ''' reload in UpdatesInstall use the new value.
    ''' </summary>
    Public Property DeploymentINIFile As String
        Get
            Return myIniFilename
        End Get
        Set(value As String)
            myIniFilename = value
        End Set
    End Property
    ''' <summary>
    ''' Used by IniSourceFileExists and saved by SaveDefaults, while the constructor loads from the
    ''' bundle's BundleSourceINI instead.
    ''' </summary>
    Public Property SourceINIFile As String
        Get
            Return myIniSourceFilename
        End Get
        Set(value As String)
            myIniSourceFilename = value
        End Set
    End Property
    Public Property LatestUpdateFile As String
        Get
            Return myLatestUpdateFile
        End Get
        Set(value As String)
            myLatestUpdateFile = value
        End Set
    End Property
    Public Property LatestUpdateFileServer As String
        Get
            Return myLatestUpdateFileServer
        End Get
        Set(value As String)
            myLatestUpdateFileServer = value
        End Set
    End Property
    ''' <summary>
    ''' Set at construction from the downloaded date file, and copied into the installed date by
    ''' UpdatesInstall.
    ''' </summary>
    Public Property LatestUpdateAvailable As Date
        Get
            Return myLatestUpdateAvailable
        End Get
        Set(value As Date)
            myLatestUpdateAvailable = value
        End Set
    End Property
    Public Property LatestUpdateServer As Date
        Get
            Return myLatestUpdateServer
        End Get
        Set(value As Date)
            myLatestUpdateServer = value
        End Set
    End Property
    ''' <summary>
    ''' These three properties read and write the in-memory active parameters; SaveDefaults is what
    ''' persists them.
    ''' </summary>
    Public Property LastUpdateInstalled As Date
        Get
            Return myIniParams.LastUpdateInstalled
        End Get
        Set(value As Date)
            myIniParams.LastUpdateInstalled = value
        End Set
    End Property
    Public Property AutoUpdate As Boolean
        Get
            Return myIniParams.AutoUpdate
        End Get
        Set(value As Boolean)
            myIniParams.AutoUpdate = value
        End Set
    End Property
    Public Property UpdatePath As String
        Get
            Return myIniParams.UpdatePath
        End Get
        Set(value As String)
            myIniParams.UpdatePath = value
        End Set
    End Property
    Public Property BundleSourceINI As String
        Get
            Return myBundle.BundleSourceINI
        End Get
        Set(value As String)
            myBundle.BundleSourceINI = value
        End Set
    End Property
    Public Property BundleSourceRoot As String
        Get
            Return myBundle.BundleSourceRoot
        End Get
        Set(value As String)
            myBundle.BundleSourceRoot = value
        End Set
    End Property
    Public Property BundlePath As String
        Get
            Return myBundle.BundlePath
        End Get
        Set(value As String)
            myBundle.BundlePath = value
        End Set
    End Property
    Public Property BundleDisabledPath As String
        Get
            Return myBundle.BundleDisabledPath
        End Get
        Set(value As String)
            myBundle.BundleDisabledPath = value
        End Set
    End Property
    Public Property BundleSourcePath As String
        Get
            Return myBundle.BundleSourcePath
        End Get
        Set(value As String)
            myBundle.BundleSourcePath = value
        End Set
    End Property
    Public ReadOnly Property LogFilename As String
        Get
            Return myLogFile
        End Get
    End Property
    ''' <summary>
    ''' Returns the constant default, not the path that LatestUpdateFileServer or the registry may
    ''' have set.
    ''' </summary>
    Public ReadOnly Property ServerDateFile As String
        Get
            Return SERVER_DATE_TOKEN
        End Get
    End Property
    ''' <summary>
    ''' Recursively copies a folder tree and returns how many files were copied, negated when the
    ''' copy stopped on an exception; a missing source returns 0. For an existing target file,
    ''' Overwrite turns on a date test: with UseNewerThanDate the source must be newer than
    ''' NewerThan, otherwise newer than the target file. Errors in subfolders are absorbed, since
    ''' the parent adds their absolute count and carries on.
    ''' </summary>
    Public Function CopyFolder(inPath As String,
                               outPath As String,
                               NewerThan As Date, 'last update
                               UseNewerThanDate As Boolean,
                               Overwrite As Boolean,
                               Optional lblMessageUpdate As Label = Nothing) As Integer

        'copy single folder function
        Dim i As Integer
        Dim j As Integer
        Dim folders() As String
        Dim mvCopied As Integer = 0
        Dim vCopied As Integer
        Dim mvFile As String
        Dim mvNewFileName As String
        Dim mvTest As Boolean = False
        ' The label is optional and is not passed down into recursion, so only files in the top
        ' folder update it.
        Dim hasLabel = Not IsNothing(lblMessageUpdate)

        myLog.WriteLine("")
        myLog.WriteLine("		````````````````````````````````````````````````")
        myLog.WriteLine("		Copying Folder")
        Try
            'check that source folder exists
            myLog.WriteLine("			--> Source Path:  " + inPath)
            If Not Directory.Exists(inPath) Then
                myLog.WriteLine("				--> Source Path does not exist")
                myLog.WriteLine("				--> Folder copy skipped")
                Return -mvCopied
            End If
            myLog.WriteLine("			--> Target Path: " + outPath)
            'test for target path - if it does not exist then create it
            If hasLabel Then lblMessageUpdate.Text = outPath
            Application.DoEvents()
            ' The target root is created here; missing subfolders are created in the subfolder
            ' loop before recursing.
            If Not Directory.Exists(outPath) Then
                myLog.WriteLine("				--> Target Path does not exist")
                myLog.WriteLine("				--> Creating folder")
                Directory.CreateDirectory(outPath)
            End If
            Dim files As String() = Directory.GetFiles(inPath)
            folders = Directory.GetDirectories(inPath)
            j = LBound(files)

            'copy files first from present folder
            myLog.WriteLine("")
            myLog.WriteLine("			--> Copying Files")

            ' Files are copied before subfolders, so an exception in this loop returns before any
            ' subfolder is visited.
            For i = LBound(files) To UBound(files)
                vCopied = 0 'count for overall update
                mvFile = GetFolderFromPath(files(i))
                mvNewFileName = Path.Combine(outPath, mvFile)
                myLog.WriteLine("				----> Source File: " + files(i))
                myLog.WriteLine("				----> Target File: " + mvNewFileName)
                Select Case True
                    ' Select Case True takes the first matching case, so a missing target is
                    ' copied whatever Overwrite says.
                    Case Not File.Exists(mvNewFileName)
                        If hasLabel Then lblMessageUpdate.Text = mvNewFileName
                        Application.DoEvents()
                        'target file does not exist
                        File.Copy(files(i), mvNewFileName, True)
                        mvCopied += 1
                        myLog.WriteLine("				----> Target does not exist, file copied")
                    Case Overwrite
                        myLog.WriteLine("				----> Target exists, Overwrite = True")
                        If UseNewerThanDate Then
                            'file is newer than the ini file is dated so file can be copied even though the modification date is older
                            myLog.WriteLine("				---> Last update date in ini file used for date comparison")
                            myLog.WriteLine("					----> Last ini update date:" + NewerThan.ToString)
                            myLog.WriteLine("					----> Source file last update date:" + File.GetLastWriteTime(files(i)).ToString)
                            ' Example: with NewerThan set to the last install and a source written
                            ' after it, the file is copied even if the target was modified later
                            ' still.
                            mvTest = IsDateNewer(NewerThan, File.GetLastWriteTime(files(i)))
                        Else
                            'compare the target file date with the source file date
                            myLog.WriteLine("				---> Source and Target file modification dates used for date comparison")
                            myLog.WriteLine("					----> Target file last update date:" + File.GetLastWriteTime(mvNewFileName).ToString)
                            myLog.WriteLine("					----> Source file last update date:" + File.GetLastWriteTime(files(i)).ToString)
                            mvTest = IsDateNewer(File.GetLastWriteTime(mvNewFileName), File.GetLastWriteTime(files(i)))
                        End If
                        If mvTest Then
                            If hasLabel Then lblMessageUpdate.Text = Path.Combine(outPath, mvFile)
                            Application.DoEvents()
                            ' File.Copy with overwrite fails on a read-only target, so that flag
                            ' is cleared first.
                            SetFileReadAccess(Path.Combine(outPath, mvFile), False)
                            File.Copy(files(i), Path.Combine(outPath, mvFile), True)
                            mvCopied += 1
                            myLog.WriteLine("				----> Date comparison = True, file copied")
                        Else
                            myLog.WriteLine("				----> Date comparison = False, file not copied")
                        End If
                    Case Else
                        myLog.WriteLine("				----> Target exists, Overwrite = False, file not copied")

                End Select
            Next i

            myLog.WriteLine("")
            myLog.WriteLine("		Files copied from folder: " + mvCopied.ToString)
            myLog.WriteLine("		````````````````````````````````````````````````")
            myLog.WriteLine("			~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")

            'copy folders 
            myLog.WriteLine("			--> Copying sub folders")
            For i = LBound(folders) To UBound(folders)
                mvFile = GetFolderFromPath(folders(i))
                mvNewFileName = Path.Combine(outPath, mvFile)
                myLog.WriteLine("				--> Sub folder source: " + mvFile)
                myLog.WriteLine("				--> Sub folder target: " + mvNewFileName)

                'set to write since it may be closed - if there is an error it doesn't disturb the folder permission
                If Directory.Exists(mvNewFileName) Then
                    SetFolderReadAccess(mvNewFileName, False)
                Else
                    myLog.WriteLine("				--> Creating target folder")
                    Directory.CreateDirectory(mvNewFileName)
                End If

                ' The child's negative error count is made positive here, so the parent's result
                ' is negative only when its own work threw.
                vCopied = CopyFolder(folders(i), mvNewFileName, NewerThan, UseNewerThanDate, Overwrite)
                mvCopied += Math.Abs(vCopied)
                myLog.WriteLine("			--> Sub folder files copied: " + vCopied.ToString)
                myLog.WriteLine("			~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            Next i

            Return mvCopied

        Catch ex As Exception
            myLog.WriteError(ex.Message, "", "")
            ' Negation keeps the number already copied while marking the failure; callers take
            ' Math.Abs to count those copies.
            Return -mvCopied
        End Try
    End Function

    ''' <summary>
    ''' Returns the text after the last backslash, which is the file or folder name for paths
    ''' returned by Directory.GetFiles and GetDirectories. A path ending in a backslash gives an
    ''' empty string, and forward slashes are not treated as separators.
    ''' </summary>
    Public Function GetFolderFromPath(inPath As String) As String
        Try
            Dim vParts() As String = inPath.Split("\"c)
            GetFolderFromPath = vParts(UBound(vParts))
        Catch ex As Exception
            myLog.WriteError(ex.Message, "", "")
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' True only when the second argument is strictly later than the first, and equal dates give
    ''' False. Argument order matters at every call site.
    ''' </summary>
    Private Function IsDateNewer(dateOld As Date, dateNew As Date) As Boolean

        Return Date.Compare(dateNew, dateOld) > 0

    End Function
    ''' <summary>
    ''' Sets or clears only the ReadOnly bit, using bitwise Or or And Not, so other attributes are
    ''' left as they were.
    ''' </summary>
    Public Sub SetFolderReadAccess(FolderName As String, SetReadOnly As Boolean)

        Dim dirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(FolderName)
        If SetReadOnly Then
            dirInfo.Attributes = dirInfo.Attributes Or IO.FileAttributes.ReadOnly
        Else
            dirInfo.Attributes = dirInfo.Attributes And Not IO.FileAttributes.ReadOnly
        End If

    End Sub
    Public Function IsFolderReadonly(FolderName As String) As Boolean
        Dim dirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(FolderName)
        IsFolderReadonly = (dirInfo.Attributes And IO.FileAttributes.ReadOnly) <> 0
    End Function
    Public Sub SetFileReadAccess(FileName As String, SetReadOnly As Boolean)

        Dim fInfo As FileInfo = New IO.FileInfo(FileName)
        fInfo.IsReadOnly = SetReadOnly

    End Sub
    Public Function IsFileReadOnly(FileName As String) As Boolean

        Dim fInfo As FileInfo = New IO.FileInfo(FileName)
        Return fInfo.IsReadOnly

    End Function
#Region "IDisposable Support"
    ''' <summary>
    ''' Dispose releases no resources; this flag only records that it has run.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub
#End Region
End Class
