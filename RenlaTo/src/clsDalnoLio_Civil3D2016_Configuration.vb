' Manages an add-in bundle's deployment for one release: it reads settings from the per-user
' registry and from INI files, fetches the latest update date from an FTP folder and from a server
' file, and copies or removes the files and folders that each INI section names. The constructor
' runs in a fixed order: bundle defaults first, then registry and download defaults, then the two
' update dates, then the user and source INI parameters and the source section list.
' UpdatesInstall is the main path. It reconciles the enabled and disabled bundle copies, opens a
' temp log, and passes each source section to UpdatesCopy, which copies a single file or a whole
' tree through CopyFolder. UpdatesRemoveInstalled clears section targets and UpdatesRemove clears
' section sources, and both delete folders through DeleteFolder.
Imports System.IO

Public Class clsDalnoLio_Civil3D2016_Configuration : Implements IDisposable
   ''' <summary>
   ''' Application and section names for GetSetting and SaveSetting. These registry calls store
   ''' values under HKEY_CURRENT_USER\Software\VB and VBA Program
   ''' Settings\&lt;app&gt;\&lt;section&gt;, the same key path that SaveRegistryFile writes out.
   ''' </summary>
   Private Const DALNOLIO_CIVIL3D_SETTINGS = "DALNOLIO CIVIL 3D SETTINGS"
   Private Const DALNOLIO_CIVIL3D_VERSION_SETTINGS = "CIVIL 3D 2016 SETTINGS"
   ''' <summary>
   ''' Passed to the bundle object when it loads its defaults. UpdatesRemove also uses it as text
   ''' when it deletes folders.
   ''' </summary>
   Private Const BUNDLE_VERSION = 2016
   ''' <summary>
   ''' Serves as the "no date known" value wherever a date file or INI value is missing or cannot be
   ''' parsed, so later comparisons treat any real date as newer.
   ''' </summary>
   Public Const DATE_MIN As String = "01/01/1900"

#Region "2016 Only"
   ''' <summary>
   ''' Default path of the user's deployment INI. LoadDefaults falls back to it when the registry
   ''' has no "Deployment Ini File" value, and SetIniFileName uses it when no name is given.
   ''' </summary>
   Private Const DEPLOYMENT_INI = "C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.bundle\Contents\Resources\deploywiconfig16.ini"
   Private Const WHATS_NEW_DOC_DEFAULT As String =
         "N:\PDS\C3D\Stnd\C3D2016_Local\C3D2016_bundle\DalnoLio20186.bundle\Contents\Resources\c3d16-Whatsnew.pdf"
   ''' <summary>
   ''' Default for the "Last Update File" registry value. GetLastestUpdateOnServer reads a date from
   ''' the first line of this file.
   ''' </summary>
   Private Const SERVER_DATE_TOKEN = "N:\PDS\C3D\Stnd\c3d2016_Setup\update2016.date"
   ''' <summary>
   ''' The trailing slash matters. Path.Combine in GetLatestUpdateAvailable only appends the file
   ''' name when the folder already ends in a separator.
   ''' </summary>
   Private Const FTP_FOLDER As String = "ftp://ftp.transport.example/c3d-64bit/stnd/"
   Private Const FTP_ZIP_FILE As String = "dalnolio-c3d16-fullpkg-2018-03-08.zip"
   Private Const FTP_DATE_FILE As String = "update2016.date"
   Private Const FTP_MSI_FILE As String = "dalnolio2016.c3d.msi"
#End Region

   ''' <summary>
   ''' Describes one INI section: where to copy from, where to copy to, and flags read from the
   ''' section. UpdatesCopy uses Overwrite and ClearFirst. SourceFullPath is set equal to SourcePath
   ''' after root substitution in LoadIniSections.
   ''' </summary>
   Public Structure ConfigUpdatePath
      Dim SectionName As String
      Dim SourcePath As String
      Dim TargetPath As String
      Dim CreateFolder As Boolean
      Dim Overwrite As Boolean
      Dim ClearFirst As Boolean
      Dim UseIniDate As Boolean
      Dim SourceFullPath As String
   End Structure

   ''' <summary>
   ''' Result of LoadIniSections. SectionNames keeps INI order for iteration, and SectionDict holds
   ''' the section data keyed by the same names. After a successful load, Count equals the
   ''' dictionary size. When a load fails, this is returned as Nothing, which gives Count 0 and
   ''' Nothing for both collections.
   ''' </summary>
   Public Structure ConfigurationSectionData
      Dim Count As Integer
      Dim SectionNames As List(Of String)
      Dim SectionDict As Dictionary(Of String, ConfigUpdatePath)
      Dim DalnoLioPath As String
      Dim ConsultantPath As String
   End Structure

   ''' <summary>
   ''' Download and script options, loaded from and saved to the "Settings 2016" registry section by
   ''' LoadDownloadDefaults and SaveDownloadDefaults.
   ''' </summary>
   Public Structure DownloadData
      Dim ftpPath As String
      Dim zipFilename As String
      Dim DownloadPath As String
      Dim SourceFilename As String
      Dim DestinationFilename As String
      Dim ExtractPath As String
      Dim createScript As Boolean
      Dim isServer As Boolean
      Dim InstallScriptPath As String
      Dim AutoUpdate As Boolean
      Dim ReDownload As Boolean
   End Structure
   ''' <summary>
   ''' Update options and the last installed date, read either from an INI file (LoadIniParameters)
   ''' or from the registry (LoadDefaults).
   ''' </summary>
   Public Structure IniParameters
      Dim LastUpdateInstalled As DateTime
      Dim AutoUpdate As Boolean
      Dim AutoLockUpdate As Boolean
      Dim AutoDWGStart As Boolean
      Dim UpdatePath As String
   End Structure

   ''' <summary>
   ''' Default update root. LoadIniSections also searches each section's source for this text and
   ''' replaces it with the caller's update path.
   ''' </summary>
   Private Const DALNOLIO_UPDATE_PATH = "N:\PDS\C3D\Stnd"
   Private Const DEFAULT_LOCAL_PATH As String = "C:\DalnoLio\Downloads\C3D 2016"
   Private Const LOG_FILENAME As String = "DalnoLio Civil 3D Updater - 2016.log"

   ''' <summary>
   ''' Placeholder tokens in section target paths. LoadIniSections replaces them with the USERNAME
   ''' and LOCALAPPDATA environment values.
   ''' </summary>
   Private Const USERNAME_VARIABLE = "[username]"
   Private Const LOCALAPPDATA_VARIABLE = "%LocalAppData%"


   ''' <summary>
   ''' Public field as well as the Download property. Both expose the same structure, so writes
   ''' through either one reach the class.
   ''' </summary>
   Public myDownloadData As DownloadData

   Private myIniParams As IniParameters               ' User configuration metadata
   Private myIniParamsSource As IniParameters         ' Source configuration metadata
   Private myIniParamDefaults As IniParameters        ' User defaults from Registry

   ''' <summary>
   ''' Sections from the user's deployment INI. In this class it is loaded only at the end of
   ''' UpdatesInstall, so GetSection finds nothing before an install has run.
   ''' </summary>
   Private myConfigSections As ConfigurationSectionData
   ''' <summary>
   ''' Sections from the bundle source INI, loaded in the constructor. UpdatesInstall and
   ''' UpdatesCopy iterate over these.
   ''' </summary>
   Private myConfigSectionsSource As ConfigurationSectionData

   Private myIniFilename As String                    ' User settings file and path
   Private myIniSourceFilename As String              ' Source settings file and path
   Private myLatestUpdateFile As String               ' User latest update file (loaded from FTP)
   Private myLatestUpdateAvailable As Date            ' Date of latest update available from website (from myLatestUpdateFile)
   Private myLatestUpdateFileServer As String         ' Server version of update file
   Private myLatestUpdateServer As Date               ' Date latest update available from the server

   ''' <summary>
   ''' Provides the source INI path used as a registry default in LoadDefaults, so it must exist
   ''' before LoadDefaults runs.
   ''' </summary>
   Private myBundle As clsDalnoLio_Civil3D_Bundle
   Private myC3D As clsDalnoLio_Civil3D

   Private myLogFile As String
   ''' <summary>
   ''' Created and disposed inside UpdatesInstall. UpdatesCopy, CopyFolder and GetFolderFromPath
   ''' write to it, so they depend on it being set.
   ''' </summary>
   Private myLog As clsLogFile
   Private myForms As clsFormDialogs

   Private myWhatsNewDoc As String

   ''' <summary>
   ''' True means consultant. IsDalnoLioNode exposes the inverse, and LoadDefaults overwrites this
   ''' from the registry with "True" as the default.
   ''' </summary>
   Private isConsultantNode As Boolean = True

   Public Sub New()

      myBundle = New clsDalnoLio_Civil3D_Bundle()
      ' Bundle defaults must load first, because LoadDefaults reads myBundle.BundleSourceINI as
      ' the default source INI path.
      myBundle.LoadBundleDefaults(BUNDLE_VERSION)
      LoadDefaults()
      ' This sets ftpPath and myLatestUpdateFile, which GetLatestUpdateAvailable needs on the next
      ' line. LoadDefaults has already set myLatestUpdateFileServer for the server check.
      LoadDownloadDefaults()
      myLatestUpdateAvailable = GetLatestUpdateAvailable()
      myLatestUpdateServer = GetLastestUpdateOnServer()
      myIniParams = LoadIniParameters(myIniFilename)
      myIniParamsSource = LoadIniParameters(myBundle.BundleSourceINI)
      ' Source paths in these sections are rebased onto the update path from the source INI
      ' itself.
      myConfigSectionsSource = LoadIniSections(myBundle.BundleSourceINI, myIniParamsSource.UpdatePath)
      ' A fresh user with no deployment INI starts from the source INI's settings instead of empty
      ' defaults.
      If Not IniFileExists() Then myIniParams = myIniParamsSource

      myC3D = New clsDalnoLio_Civil3D
      myC3D.SetCivil3DVersion(myBundle.BundleVersion,
                              clsDalnoLio_Civil3D.Civil3DProfile.DalnoLio)
      myWhatsNewDoc = ""
      ' The log goes to the TEMP folder under a fixed name. Each UpdatesInstall deletes and
      ' rewrites it, so only the latest run is kept.
      myLogFile = IO.Path.Combine(Environ("TEMP"), LOG_FILENAME)


   End Sub
   ''' <summary>
   ''' Stored inverted in isConsultantNode. For example, setting True stores False, and the getter
   ''' then returns Not False = True.
   ''' </summary>
   Public Property IsDalnoLioNode As Boolean
      Get
         Return Not isConsultantNode
      End Get
      Set(value As Boolean)
         isConsultantNode = Not value
      End Set
   End Property

#Region "Bundle & Civl 3D Installation, Version, Programs & Download Information"

   ''' <summary>
   ''' These members forward directly to myBundle or myC3D and add no logic of their own.
   ''' </summary>
   Public Function BundleSourceINIExists() As Boolean
      Return myBundle.BundleSourceExists()
   End Function

   Public Function IsBundleInstalled() As Boolean
      Return myBundle.IsBundleInstalled()
   End Function
   ''' <summary>
   ''' Makes the same bundle call as BundleSourceINIExists.
   ''' </summary>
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
      Return myC3D.IsCivil3DInstalled()
   End Function

   Public Function IsCivil3DRunning() As Boolean
      Return myC3D.IsCivil3D2016Running()
   End Function

   Public Function IsCivil3DInitialized() As Boolean
      Return myC3D.IsCivil3DInitialized()
   End Function

   Public Function RemoveCivil3DUserAppDataFolders() As Boolean
      Return myC3D.RemoveCivil3DUserAppDataFolders()
   End Function

   ''' <summary>
   ''' Checks the registry-configured source INI path, which can differ from the bundle's own
   ''' BundleSourceINI.
   ''' </summary>
   Public Function IniSourceFileExists() As Boolean
      Return File.Exists(myIniSourceFilename)
   End Function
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
   ''' Downloads the one-line date file from the FTP folder into TEMP and parses it. Any failure on
   ''' the way yields DATE_MIN, so a missing network connection reads as "no update available".
   ''' </summary>
   Public Function GetLatestUpdateAvailable() As Date
      ' With the default folder ending in "/", Path.Combine simply appends the file name. If
      ' ftpPath were saved without a trailing separator, a backslash would be inserted between
      ' folder and file.
      Dim FTPDateFilePath = IO.Path.Combine(myDownloadData.ftpPath,
                                            FTP_DATE_FILE)
      Dim tReader As StreamReader
      Dim LatestUpdate As String
      Dim LatestUpdateDate As DateTime

      Try
         ' The previous copy is removed first, so a stale date file from an earlier run is not
         ' parsed when this download fails.
         If IO.File.Exists(myLatestUpdateFile) Then File.Delete(myLatestUpdateFile)
         Using myQuery As New clsWebZip
            myQuery.DownloadFile(FTPDateFilePath, myLatestUpdateFile)
         End Using

         tReader = New StreamReader(myLatestUpdateFile)
         LatestUpdate = tReader.ReadLine
         Try
            ' Only the first line counts. Text that CDate cannot parse becomes DATE_MIN instead of
            ' aborting the whole check.
            LatestUpdateDate = CDate(LatestUpdate)
         Catch
            LatestUpdateDate = CDate(DATE_MIN)
         End Try
         tReader.Close()

         Return LatestUpdateDate
      Catch ex As Exception
         Return CDate(DATE_MIN)
      End Try

   End Function
   ''' <summary>
   ''' Reads the date from the first line of the server date file, or returns DATE_MIN when the file
   ''' is absent or its first line is not a date. Errors while opening the file are not caught here
   ''' and reach the caller.
   ''' </summary>
   Public Function GetLastestUpdateOnServer() As Date
      Dim tReader As StreamReader
      Dim LastServerUpdate As String
      Dim LastServerUpdateDate As DateTime

      If Not LatestServerUpdateFileExists() Then Return CDate(DATE_MIN)

      tReader = New StreamReader(myLatestUpdateFileServer)
      LastServerUpdate = tReader.ReadLine()
      Try
         LastServerUpdateDate = CDate(LastServerUpdate)
      Catch
         LastServerUpdateDate = CDate(DATE_MIN)
      End Try

      tReader.Close()

      Return LastServerUpdateDate
   End Function
#End Region

#Region "Bundle: Install/Remove, Enable/Disable"
   ''' <summary>
   ''' Installs updates from the source sections and returns True only when the bundle step
   ''' succeeded and at least one file was copied. A run where every target is already current
   ''' therefore returns False. On the way it reconciles the bundle copies, logs each section, and
   ''' then moves the source INI settings into the working parameters. Nothing here writes those
   ''' settings out; SaveDefaults persists them to the registry.
   ''' </summary>
   Public Function UpdatesInstall(ByVal pBar As System.Windows.Forms.ProgressBar,
                                  ByVal lblMessage As System.Windows.Forms.Label,
                                  ByVal lblUpdateMessage As System.Windows.Forms.Label) _
                                  As Boolean

      Dim rtnVal As Boolean = False
      Dim updateCopy As Integer
      Dim updateCreate As Integer

      Try
         ' A log that cannot be deleted, for example because it is open elsewhere, stops the
         ' install before anything changes.
         If File.Exists(myLogFile) Then File.Delete(myLogFile)
      Catch ex As Exception
         lblMessage.Text = ("Log file cannot be removed exception: " & ex.Message)
         Return rtnVal
      End Try

      ' Also guards against a failed source load, where Count is 0 and SectionNames is Nothing, so
      ' the copy loop never runs over a null list.
      If myConfigSectionsSource.Count <= 0 Then
         lblMessage.Text = "No files/folders found to update - Configuration sections = 0"
         Return rtnVal
      End If

      myForms = New clsFormDialogs
      lblMessage.Text = "Initializing"
      ' The bar runs from 0 to the section count in steps of 1. UpdatesCopy advances it once per
      ' section.
      myForms.ProgressBarSetup(pBar, 0, myConfigSectionsSource.Count, 1)

      myLog = New clsLogFile

      myLog.OpenFile_ForWrite(myLogFile)
      myLog.WriteHeader()

      ' If both (enabled and disabled) versions exist, remove the disabled one
      ' If only the disabled version exists, enable it.
      ' if the enabled version exists, don't worry about anything
      Select Case True
         ' Select Case True takes the first matching case, so the "both exist" test must come
         ' before the "disabled" test. Otherwise a machine with both copies would try to enable
         ' the disabled one over the enabled one.
         Case myBundle.IsBundleEnabledAndDisabled()
            lblUpdateMessage.Text = "Removing Disabled bundle - an Enabled version exists"
            myForms.ProgressBarUpdate(pBar)
            rtnVal = myBundle.RemoveDisabledBundle("")
         Case myBundle.IsBundleDisabled()
            lblUpdateMessage.Text = "Enabling Disabled bundle"
            myForms.ProgressBarUpdate(pBar)
            rtnVal = myBundle.EnableBundle()
         Case Else
            rtnVal = True
      End Select

      Dim AutoUpdate As Boolean

      ' This block runs whenever the bundle step succeeded, even if copying threw or copied
      ' nothing, so settings are updated regardless of the copy result.
      If rtnVal Then
         'Copy updates and new files
         updateCopy = 0
         updateCreate = 0
         Try
            updateCopy = UpdatesCopy(pBar, lblMessage, lblUpdateMessage)
            ' The result is only True for a positive count. A folder copy that failed part way
            ' still adds its absolute count inside UpdatesCopy, so partial progress can also count
            ' as success here.
            rtnVal = (updateCopy > 0)
            If updateCopy >= 0 Then
               updateCopy = Math.Abs(updateCopy) + Math.Abs(updateCreate)
            End If

         Catch ex As Exception
            rtnVal = False
            myLog.WriteError(ex.Message, "", "")
            lblMessage.Text = ("Exception: " & ex.Message)
         End Try

         myLog.WriteLine("")
         myLog.WriteLine("**********************************************************")
         myLog.WriteLine("")
         myLog.WriteLine(vbTab & "Total number of files copied: " & Math.Abs(updateCopy).ToString)
         myLog.WriteLine("")
         myLog.WriteLine("**********************************************************")

         'Update the settings without changing automatic updates
         AutoUpdate = myIniParams.AutoUpdate
         myIniParams = myIniParamsSource
         With myIniParams
            .AutoUpdate = AutoUpdate
            ' The installed date becomes the FTP date fetched in the constructor, not the current
            ' time. This is DATE_MIN if that fetch failed.
            .LastUpdateInstalled = LatestUpdateAvailable
         End With
         ' Rebuilds the user section set from the deployment INI, rebasing sources onto the newly
         ' adopted update path.
         myConfigSections = LoadIniSections(myIniFilename,
                                             myIniParams.UpdatePath)

      End If
      ' This runs on both the success and failure paths, so the log handle opened earlier is
      ' always released before returning.
      myLog.CloseFile_ForWrite()
      myLog.Dispose()
      Return rtnVal
   End Function

   ''' <summary>
   ''' Removes the disabled bundle and then the enabled one, and continues to the second removal
   ''' even if the first fails. It returns False if either removal fails. It needs myLog and
   ''' myForms, which UpdatesInstall creates.
   ''' </summary>
   Private Function RemoveInstalledBundles(ByVal pBar As System.Windows.Forms.ProgressBar,
                                           ByVal lblMessage As Label) As Boolean
      Dim rtnVal As Boolean
      Dim ErrorMessage As String = ""

      myLog.WriteLine("")
      myLog.WriteLine("---------------------------------------------------------")
      myLog.WriteLine("Removing installed bundle(s)")
      lblMessage.Text = "Removing installed bundle(s)"
      myForms.ProgressBarUpdate(pBar)
      rtnVal = True
      If myBundle.IsBundleDisabled Then
         myLog.WriteLine(vbTab & "-> Disabled Bundle: " & myBundle.BundleDisabledPath)
         If Not myBundle.RemoveDisabledBundle(ErrorMessage) Then
            myLog.WriteError(ErrorMessage, "", "")
            lblMessage.Text = "Disabled Bundle: " & ErrorMessage
            rtnVal = False
         End If
      Else
         myLog.WriteLine(vbTab & "-> Disabled Bundle: Not Installed")
      End If
      If myBundle.IsBundleEnabled Then
         myLog.WriteLine(vbTab & "-> Enabled Bundle: " & myBundle.BundlePath)
         If Not myBundle.RemoveBundle(ErrorMessage) Then
            myLog.WriteError(ErrorMessage, "", "")
            lblMessage.Text = "Enabled Bundle: " & ErrorMessage
            rtnVal = False
         End If
      Else
         myLog.WriteLine(vbTab & "-> Enabled Bundle: Not Installed")
      End If

      Return rtnVal

   End Function

#End Region

#Region "ini: Load, Defaults"
   ''' <summary>
   ''' Copies every source section to its target and returns the total number of files copied.
   ''' Example: a file section copies 1 file, and a folder section copies 5 before an error makes
   ''' CopyFolder return -5; the total is 1 + 5 = 6. Errors on single files are logged and skipped
   ''' so the remaining sections still run.
   ''' </summary>
   Private Function UpdatesCopy(ByVal pBar As System.Windows.Forms.ProgressBar,
                                ByVal lblMessage As System.Windows.Forms.Label,
                                ByVal lblUpdateMessage As System.Windows.Forms.Label) _
                                As Integer

      Dim returnValue As Integer = 0
      Dim filesCopied As Integer = 0
      Dim sectionCount As Integer = 0
      Dim ConfigSection As ConfigUpdatePath
      Dim TargetPath As String
      Dim SourcePath As String

      myLog.WriteLine("")
      myLog.WriteLine("---------------------------------------------------------")
      myLog.WriteLine("Copying Updates")
      myLog.WriteLine("")

      Dim fileLib As New clsFilesAndFolders
      ' Sections are processed in the order their names appear in the INI, not in dictionary
      ' order.
      For Each sectionName In myConfigSectionsSource.SectionNames
         Dim fileFolder As clsFilesAndFolders.FileFolderType

         sectionCount = sectionCount + 1

         ConfigSection = myConfigSectionsSource.SectionDict(sectionName)

         myLog.WriteLine(vbTab & ".............................")
         myLog.WriteLine(vbTab & "Configuration Section " & sectionCount.ToString)
         myLog.WriteLine(vbTab & vbTab & "--> Name: " & ConfigSection.SectionName)
         myLog.WriteLine(vbTab & vbTab & "--> Source: " & ConfigSection.SourceFullPath)
         myLog.WriteLine(vbTab & vbTab & "--> Target: " & ConfigSection.TargetPath)

         lblMessage.Text = "Processing Section: " & ConfigSection.SectionName
         lblUpdateMessage.Text = ConfigSection.SourceFullPath & " -> " & ConfigSection.TargetPath
         myForms.ProgressBarUpdate(pBar)

         ' A blank target after trimming skips the section entirely. The source is not checked in
         ' that case.
         TargetPath = Trim(ConfigSection.TargetPath)
         If TargetPath.Length > 0 Then
            SourcePath = Trim(ConfigSection.SourceFullPath)
            '****sometimes source files are folders 
            fileFolder = fileLib.IsFileOrFolder(SourcePath)

            Select Case True
               Case fileFolder = clsFilesAndFolders.FileFolderType.IsFile
                  lblUpdateMessage.Text = TargetPath
                  myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source is a file")
                  Application.DoEvents()
                  ' A missing target always copies, and its parent folder is created if needed,
                  ' regardless of the Overwrite flag.
                  If Not IO.File.Exists(TargetPath) Then
                     Try
                        Dim TargetFolder As String = IO.Path.GetDirectoryName(TargetPath)
                        If Not Directory.Exists(TargetFolder) Then
                           Directory.CreateDirectory(TargetFolder)
                        End If
                        IO.File.Copy(SourcePath, TargetPath, True)
                        returnValue = returnValue + 1
                        filesCopied = filesCopied + 1
                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Target does not exist, file copied")
                     Catch ex As Exception
                        myLog.WriteError(ex.Message, "", "")
                     End Try
                  Else
                     ' File exists
                     If ConfigSection.Overwrite Then
                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Target exists, Overwrite = True")
                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source and Target file modification dates used for date comparison")
                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target file last update date:" & System.IO.File.GetLastWriteTime(TargetPath).ToString)
                        myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Source file last update date:" & System.IO.File.GetLastWriteTime(SourcePath).ToString)
                        ' An existing target is replaced only when the source's last write time is
                        ' strictly later. Equal timestamps leave it alone, so rerunning an install
                        ' copies nothing new.
                        If IsDateNewer((System.IO.File.GetLastWriteTime(TargetPath)),
                                          (System.IO.File.GetLastWriteTime(SourcePath))) Then
                           Try
                              System.IO.File.Copy(SourcePath, TargetPath, True)
                              returnValue = returnValue + 1
                              filesCopied = filesCopied + 1
                              myLog.WriteLine(vbTab & vbTab & vbTab & "---> Date comparison = True, file copied")
                           Catch ex As Exception
                              myLog.WriteError(ex.Message, "", "")
                           End Try
                        Else
                           myLog.WriteLine(vbTab & vbTab & vbTab & "---> Date comparison = False, file not copied")
                        End If

                     Else
                        ' File should not be copied            
                        myLog.WriteLine(vbTab & vbTab & vbTab & "---> Target exists, Overwrite = False, file not copied")
                     End If
                  End If

               Case fileFolder = clsFilesAndFolders.FileFolderType.IsFolder
                  myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source is a folder")
                  ' The target tree is emptied before copying, so every file then counts as
                  ' missing and is copied, whatever its date.
                  If ConfigSection.ClearFirst Then
                     myLog.WriteLine(vbTab & vbTab & vbTab & "---> Removing existing files from folder, ClearFirst = True")
                     DeleteFolder(TargetPath)
                     fileLib.DeleteFolders(TargetPath, Nothing)
                  End If
                  ' UseNewerThanDate False makes CopyFolder compare each source file with its
                  ' existing target instead of with the last install date, so NewerThan has no
                  ' effect on this call.
                  filesCopied = CopyFolder(inPath:=SourcePath,
                                        outPath:=TargetPath,
                                        NewerThan:=myIniParams.LastUpdateInstalled,
                                        UseNewerThanDate:=False,
                                        Overwrite:=ConfigSection.Overwrite,
                                        lblMessageUpdate:=Nothing)

                  ' CopyFolder signals failure with a negative count. Taking the absolute value
                  ' keeps the files it did copy in the total.
                  returnValue = returnValue + Math.Abs(filesCopied)

               Case Else
                  myLog.WriteLine(vbTab & vbTab & vbTab & "---> Source is not recognized as either a file or folder")
                  myLog.WriteLine(vbTab & vbTab & vbTab & "---> Nothing updated")
            End Select
         Else
            myLog.WriteLine(vbTab & vbTab & vbTab & "---> Trimmed target path variable is blank, nothing copied")
         End If

         myLog.WriteLine("")
         myLog.WriteLine(vbTab & "Files copied: " & filesCopied.ToString)
         myLog.WriteLine("")
         myLog.WriteLine("")

      Next
      Return returnValue

   End Function
   ''' <summary>
   ''' Deletes each section target listed in IniRemove, then removes the disabled and enabled
   ''' bundles, registry defaults and user profile folders. A missing INI counts as nothing to
   ''' remove and returns True. Errors on single files are ignored, while any other exception
   ''' returns False.
   ''' </summary>
   Public Function UpdatesRemoveInstalled(ByVal SourcePath As String,
                                          ByVal IniRemove As String,
                                          ByVal pBar As System.Windows.Forms.ProgressBar,
                                          ByVal lblMessage As System.Windows.Forms.Label) _
                                          As Boolean

      Dim TargetPath As String
      Dim fileLib As clsFilesAndFolders
      Dim fileFolder As clsFilesAndFolders.FileFolderType
      Dim ConfigIni As ConfigurationSectionData
      Dim ConfigSection As ConfigUpdatePath
      Dim sectionName As String
      Dim sectionCount As Integer

      If Not File.Exists(IniRemove) Then Return True

      lblMessage.Text = "Initializing 2016 Removal"
      fileLib = New clsFilesAndFolders
      LoadIniParameters(IniRemove)
      ConfigIni = LoadIniSections(IniRemove, SourcePath)

      pBar.Minimum = 0
      ' Four extra slots cover the cleanup steps after the sections. With 6 sections the maximum
      ' is 10: sections set values 1 to 6 and the cleanup steps set 7 to 10.
      pBar.Maximum = ConfigIni.Count + 4
      pBar.Value = 0

      sectionCount = 0

      Try
         ' If LoadIniSections failed, SectionNames is Nothing. The loop then throws into the Catch
         ' and the method returns False.
         For Each sectionName In ConfigIni.SectionNames
            ConfigSection = ConfigIni.SectionDict(sectionName)
            sectionCount = sectionCount + 1
            pBar.Value = sectionCount
            lblMessage.Text = ConfigSection.TargetPath
            Application.DoEvents()

            TargetPath = Trim(ConfigSection.TargetPath)
            ' This deletes targets, the places updates were copied to. The SourcePath argument
            ' only rebases section sources and does not affect which targets are deleted.
            fileFolder = fileLib.IsFileOrFolder(TargetPath)

            Select Case True
               Case fileFolder = clsFilesAndFolders.FileFolderType.IsFile
                  Try
                     File.Delete(TargetPath)
                  Catch
                     'do nothing
                  End Try

               Case fileFolder = clsFilesAndFolders.FileFolderType.IsFolder
                  DeleteFolder(TargetPath)
            End Select
         Next

         ' These cleanup steps run in a fixed order and ignore the Boolean results of the calls,
         ' so a failed bundle removal does not stop the later steps.
         sectionCount = sectionCount + 1
         pBar.Value = sectionCount
         lblMessage.Text = "Checking disabled bundle"
         Application.DoEvents()
         BundleRemoveDisabled()

         sectionCount = sectionCount + 1
         pBar.Value = sectionCount
         lblMessage.Text = "Cleaning up bundle"
         Application.DoEvents()
         BundleRemove()

         sectionCount = sectionCount + 1
         pBar.Value = sectionCount
         lblMessage.Text = "Removing default settings"
         Application.DoEvents()
         RemoveDefaults()

         sectionCount = sectionCount + 1
         pBar.Value = sectionCount
         lblMessage.Text = "Removing User Profile"
         Application.DoEvents()
         RemoveCivil3DUserAppDataFolders()


         Return True

      Catch ex As Exception
         Return False
      End Try

   End Function
   ''' <summary>
   ''' Counterpart to UpdatesRemoveInstalled that deletes each section's source file or folder
   ''' instead of its target. It then runs a final pass over SourcePath itself. It updates no UI and
   ''' returns False on any exception other than a single file delete.
   ''' </summary>
   Public Function UpdatesRemove(ByVal SourcePath As String,
                                 ByVal IniRemove As String) _
                                 As Boolean

      Dim TargetPath As String
      Dim fileLib As clsFilesAndFolders
      Dim fileFolder As clsFilesAndFolders.FileFolderType
      Dim ConfigIni As ConfigurationSectionData
      Dim sectionName As String

      If Not File.Exists(IniRemove) Then Return True


      fileLib = New clsFilesAndFolders
      LoadIniParameters(IniRemove)
      ConfigIni = LoadIniSections(IniRemove, SourcePath)

      Try
         For Each sectionName In ConfigIni.SectionNames

            ' The source path has already been rebased onto SourcePath by LoadIniSections. For a
            ' section whose source began with the default root, this is therefore a path under
            ' SourcePath.
            TargetPath = Trim(ConfigIni.SectionDict(sectionName).SourceFullPath)
            fileFolder = fileLib.IsFileOrFolder(TargetPath)

            Select Case True
               Case fileFolder = clsFilesAndFolders.FileFolderType.IsFile
                  Try
                     File.Delete(TargetPath)
                  Catch
                     'do nothing
                  End Try

               Case fileFolder = clsFilesAndFolders.FileFolderType.IsFolder
                  DeleteFolder(TargetPath)
                  ' The version is passed as the text "2016", with SourcePath as the third
                  ' argument.
                  fileLib.DeleteFoldersContainingString(TargetPath, BUNDLE_VERSION.ToString, SourcePath)
            End Select

         Next
         fileLib.DeleteFoldersContainingString(SourcePath, BUNDLE_VERSION.ToString, SourcePath)

         Return True
      Catch ex As Exception
         Return False
      End Try


   End Function
#End Region


#Region "File, Folder Operations"
   ''' <summary>
   ''' Empties a directory tree: it clears the read-only flag and deletes every file, recursing into
   ''' subfolders. The directory entries themselves are not deleted here. It returns False for a
   ''' missing path or on the first error, and True once the whole tree has been emptied.
   ''' </summary>
   Public Function DeleteFolder(ByVal inPath As String) As Boolean

      Dim inFilenames As String()
      Dim inFoldernames As String()
      Dim number As Integer
      Dim lowerBound As Integer

      Try
         If Not Directory.Exists(inPath) Then Return False

         inFilenames = Directory.GetFiles(inPath)
         inFoldernames = Directory.GetDirectories(inPath)

         ' For an empty array, UBound is -1, so the loop body is skipped when a folder has no
         ' files or no subfolders.
         lowerBound = LBound(inFilenames)
         For number = lowerBound To UBound(inFilenames)
            GetFolderFromPath(inFilenames(number))
            ' File.Delete throws UnauthorizedAccessException on read-only files, so the flag is
            ' cleared before each delete.
            SetFileReadAccess(inFilenames(number), False)
            IO.File.Delete(inFilenames(number))
         Next number

         lowerBound = LBound(inFoldernames)
         For number = lowerBound To UBound(inFoldernames)
            GetFolderFromPath(inFoldernames(number))
            SetFolderReadAccess(inFoldernames(number), False)
            ' The first failing subfolder ends the walk, and the remaining siblings are left
            ' untouched.
            If Not DeleteFolder(inFoldernames(number)) Then Return False
         Next number
         Return True

      Catch ex As Exception
         Return False
      End Try

   End Function
#End Region

#Region "Load/Save"
   ''' <summary>
   ''' Reads each download option from the registry, using the constant when the key is absent.
   ''' Booleans are stored as text and converted with CBool, so a stored "True" or "False"
   ''' round-trips, while other text throws.
   ''' </summary>
   Public Sub LoadDownloadDefaults()
      With myDownloadData
         .isServer = CBool(GetSetting(appName:="DalnoLio Civil 3D Uninstaller",
                       section:="Settings 2016",
                       key:="IsServer",
                       [default]:="False"))
         .createScript = CBool(GetSetting(appName:="DalnoLio Civil 3D Uninstaller",
                       section:="Settings 2016",
                       key:="CreateScript",
                       [default]:="True"))
         .DownloadPath = GetSetting(appName:="DalnoLio Civil 3D Uninstaller",
                       section:="Settings 2016",
                       key:="DownloadPath",
                       [default]:=DEFAULT_LOCAL_PATH)
         .ExtractPath = GetSetting(appName:="DalnoLio Civil 3D Uninstaller",
                       section:="Settings 2016",
                       key:="ExtractPath",
                       [default]:=DEFAULT_LOCAL_PATH)
         .InstallScriptPath = GetSetting(appName:="DalnoLio Civil 3D Uninstaller",
                       section:="Settings 2016",
                       key:="InstallScriptPath",
                       [default]:="DalnoLio_C3D_2016_Install.bat")
         .zipFilename = GetSetting(appName:="DalnoLio Civil 3D Uninstaller",
                       section:="Settings 2016",
                       key:="Filename",
                       [default]:=FTP_ZIP_FILE)
         .ftpPath = GetSetting(appName:="DalnoLio Civil 3D Uninstaller",
                       section:="Settings 2016",
                       key:="ftpPath",
                       [default]:=FTP_FOLDER)
         .AutoUpdate = CBool(GetSetting(appName:="DalnoLio Civil 3D Uninstaller",
                       section:="Settings 2016",
                       key:="AutoUpdate",
                       [default]:="True"))
         .ReDownload = CBool(GetSetting(appName:="DalnoLio Civil 3D Uninstaller",
                       section:="Settings 2016",
                       key:="ReDownload",
                       [default]:="False"))
      End With
      ' The FTP date file always lands in TEMP under its FTP name, overwriting any value set
      ' earlier through LatestUpdateFile.
      myLatestUpdateFile = Path.Combine(Environ("TEMP"),
                                        FTP_DATE_FILE)
   End Sub
   ''' <summary>
   ''' Writes every download option back under the same keys LoadDownloadDefaults reads. Booleans
   ''' are saved with ToString, which produces "True" or "False" for CBool to read back.
   ''' </summary>
   Public Sub SaveDownloadDefaults()
      With myDownloadData
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="IsServer",
                     setting:=.isServer.ToString)
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="CreateScript",
                     setting:=.createScript.ToString)
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="DownloadPath",
                     setting:=.DownloadPath)
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="ExtractPath",
                     setting:=.ExtractPath)
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="InstallScriptPath",
                     setting:=.InstallScriptPath)
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="Filename",
                     setting:=.zipFilename)
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="ftpPath",
                     setting:=.ftpPath)
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="AutoUpdate",
                     setting:=.AutoUpdate.ToString)
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="ReDownload",
                     setting:=.ReDownload.ToString)
      End With

   End Sub
   ''' <summary>
   ''' Updates the in-memory FTP folder and persists only that one key. The other download options
   ''' keep whatever the registry already has.
   ''' </summary>
   Public Sub SaveFTPPath(ByVal newPath As String)
      With myDownloadData
         .ftpPath = newPath
         SaveSetting(appName:="DalnoLio Civil 3D Uninstaller",
                     section:="Settings 2016",
                     key:="ftpPath",
                     setting:=.ftpPath)
      End With
   End Sub

   ''' <summary>
   ''' Loads registry defaults into myIniParamDefaults and the path fields. It needs myBundle
   ''' already loaded, because the source INI default comes from the bundle. A missing key yields
   ''' the constant default.
   ''' </summary>
   Public Sub LoadDefaults()
      ' load stored registry settings
      ' See if Registry settings are available
      With myIniParamDefaults
         .AutoDWGStart = CBool(GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                          key:="AutoDWGStart",
                                          [default]:="false"))
         .AutoLockUpdate = CBool(GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                            section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                            key:="AutoLockUpdate",
                                            [default]:="false"))
         .AutoUpdate = CBool(GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                        section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                        key:="AutoUpdate",
                                        [default]:="false"))
         ' LastUpdate is stored as a short date string by SaveDefaults. Reading it back with CDate
         ' relies on the same culture's date format.
         .LastUpdateInstalled = CDate(GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                                 section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                                 key:="LastUpdate",
                                                 [default]:=DATE_MIN))
         .UpdatePath = GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                  section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                  key:="UpdatePath",
                                  [default]:=DALNOLIO_UPDATE_PATH)

         myWhatsNewDoc = GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                  section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                  key:="WhatsNewDoc",
                                  [default]:=WHATS_NEW_DOC_DEFAULT)

#Region "2016 Only"
         myIniFilename = GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                  section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                  key:="Deployment Ini File",
                                  [default]:=DEPLOYMENT_INI)
         ' With no registry value, the bundle's own source INI path is used, which is why the
         ' bundle must load before this method runs.
         myIniSourceFilename = GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                  section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                  key:="Source Ini File",
                                  [default]:=myBundle.BundleSourceINI)
         myLatestUpdateFileServer = GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                  section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                  key:="Last Update File",
                                  [default]:=SERVER_DATE_TOKEN)
#End Region

         isConsultantNode = CBool(GetSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                                          key:="IsConsultantNode",
                                          [default]:="True"))
      End With

   End Sub
   ''' <summary>
   ''' Persists the working parameters. They are first copied into myIniParamDefaults, so
   ''' SaveRegistryFile later exports what was saved here. Paths and the consultant flag are written
   ''' from their own fields.
   ''' </summary>
   Public Sub SaveDefaults()
      ' Lets save the defaults

      myIniParamDefaults = myIniParams
      ' Save the current user paths to the registry
      With myIniParamDefaults
         SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                     section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                     key:="AutoDWGStart",
                     setting:=.AutoDWGStart.ToString)
         SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                     section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                     key:="AutoLockUpdate",
                     setting:=.AutoLockUpdate.ToString)
         SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                     section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                     key:="AutoUpdate",
                     setting:=.AutoUpdate.ToString)
         ' Only the date part is kept. Any time of day in LastUpdateInstalled is lost when this
         ' value is reloaded.
         SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                     section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                     key:="LastUpdate",
                     setting:=.LastUpdateInstalled.ToShortDateString)
         SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                     section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                     key:="UpdatePath",
                     setting:=.UpdatePath)
      End With

      SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                  section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                  key:="WhatsNewDoc",
                  setting:=myWhatsNewDoc)

#Region "2016 Only"
      SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
               section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
               key:="Deployment Ini File",
               setting:=myIniFilename)
      SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
               section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
               key:="Source Ini File",
               setting:=myIniSourceFilename)
      SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
               section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
               key:="Last Update File",
               setting:=myLatestUpdateFileServer)
#End Region

      SaveSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
               section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
               key:="IsConsultantNode",
               setting:=isConsultantNode.ToString)

   End Sub
   ''' <summary>
   ''' Deletes each key this class writes to the version section. DeleteSetting throws when a key is
   ''' absent, so each key has its own Try to let the rest be deleted even when some were never
   ''' saved.
   ''' </summary>
   Public Sub RemoveDefaults()
      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="AutoDWGStart")
      Catch : End Try
      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="AutoLockUpdate")
      Catch : End Try
      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="AutoUpdate")
      Catch : End Try
      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="LastUpdate")
      Catch : End Try
      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="UpdatePath")
      Catch : End Try
      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="WhatsNewDoc")
      Catch : End Try

#Region "2016 Only"
      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="Deployment Ini File")
      Catch : End Try
      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="Source Ini File")
      Catch : End Try
      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="Last Update File")
      Catch : End Try
#End Region

      Try : DeleteSetting(appName:=DALNOLIO_CIVIL3D_SETTINGS,
                          section:=DALNOLIO_CIVIL3D_VERSION_SETTINGS,
                          key:="IsConsultantNode")
      Catch : End Try

   End Sub

   ''' <summary>
   ''' Writes a .reg file that recreates the current registry defaults on another workstation. Key
   ''' paths match where SaveSetting stores values, and backslashes in string data are doubled
   ''' because .reg syntax treats backslash as an escape character.
   ''' </summary>
   Public Sub SaveRegistryFile(ByVal regFilename As String)
      Dim tWriter As New StreamWriter(regFilename)

      '*****This section writes the registry file with the current configuration
      '    so that it can be imported to workstations

      tWriter.WriteLine("Windows Registry Editor Version 5.00")
      tWriter.WriteLine("")
      ' An empty key block is written first, so the parent key exists when the file is imported.
      tWriter.WriteLine("[HKEY_CURRENT_USER\" & _
                  "Software\VB and VBA Program Settings\" & _
                  DALNOLIO_CIVIL3D_SETTINGS & "]")
      tWriter.WriteLine("")

      tWriter.WriteLine("[HKEY_CURRENT_USER\" & _
                  "Software\VB and VBA Program Settings\" & _
                  DALNOLIO_CIVIL3D_SETTINGS & "\" & _
                  DALNOLIO_CIVIL3D_VERSION_SETTINGS & "]")
      tWriter.WriteLine("""LastUpdate""=""" & myIniParamDefaults.LastUpdateInstalled.ToShortDateString & """")
      ' Example: a path such as D:\Updates\C3D is written as D:\\Updates\\C3D, which imports back
      ' as the single-backslash path.
      tWriter.WriteLine("""UpdatePath""=""" & Replace(myIniParamDefaults.UpdatePath, "\", "\\") & """")
      tWriter.WriteLine("""WhatsNewDoc""=""" & Replace(Me.WhatsNewDoc, "\", "\\") & """")

#Region "2016 Only"
      tWriter.WriteLine("""Deployment Ini File""=""" & Replace(myIniFilename, "\", "\\") & """")
      tWriter.WriteLine("""Source Ini File""=""" & Replace(myIniSourceFilename, "\", "\\") & """")
      tWriter.WriteLine("""Last Update File""=""" & Replace(myLatestUpdateFileServer, "\", "\\") & """")
#End Region

      tWriter.WriteLine("""IsConsultantNode""=""" & isConsultantNode.ToString & """")
      tWriter.WriteLine("")

      tWriter.WriteLine("[HKEY_CURRENT_USER\" & _
                        "Software\VB and VBA Program Settings\" & _
                        DALNOLIO_CIVIL3D_SETTINGS & "\" & _
                        "Settings" & "]")
      ' Adds a fixed False value under the shared "Settings" key, which sits next to the version
      ' key rather than inside it.
      tWriter.WriteLine("""IsCivil3D2018""=""False""")

      tWriter.WriteLine("")
      ' Registry key names are case-insensitive, so "VB And VBA" here refers to the same key tree
      ' as the lines above.
      tWriter.WriteLine("[HKEY_CURRENT_USER\" & _
                  "Software\VB And VBA Program Settings\" & _
                  DALNOLIO_CIVIL3D_SETTINGS & "\" &
                  "DalnoLio Bundle Settings - 2016]")
      tWriter.WriteLine("""BundleSourcePath""=""" & Replace(myBundle.BundleSourcePath, "\", "\\") & """")
      tWriter.WriteLine("""BundleSourceINI""=""" & Replace(myBundle.BundleSourceINI, "\", "\\") & """")
      tWriter.WriteLine("""BundleSourceRoot""=""" & Replace(myBundle.BundleSourceRoot, "\", "\\") & """")
      tWriter.WriteLine("")

      tWriter.Close()
      tWriter.Dispose()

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
   ''' An explicit name wins. Otherwise the default deployment INI is used only if it exists on
   ''' disk, else the result is "". Example: SetIniFileName() on a machine without that file returns
   ''' "" and leaves DeploymentINIFile empty.
   ''' </summary>
   Public Function SetIniFileName(Optional ByVal FileName As String = "") As String
      myIniFilename = ""
      Select Case True
         Case FileName.Length > 0
            ' if a file is specified, use it
            myIniFilename = FileName
         Case IO.File.Exists(DEPLOYMENT_INI)
            ' no file specified, if the default exists, use it
            myIniFilename = DEPLOYMENT_INI
      End Select
      Return myIniFilename
   End Function


   ''' <summary>
   ''' Reads update settings from an INI file. A missing file or any conversion error returns
   ''' Nothing, which for this structure means all flags False, an empty path and DateTime.MinValue,
   ''' not DATE_MIN. Boolean defaults of "False" apply only when a key is absent; unparseable text
   ''' throws into the Catch.
   ''' </summary>
   Public Function LoadIniParameters(ByVal iniFileName As String) As IniParameters

      ' ini file settings
      Const AUTO_DWG_START = "AUTO_DWG_START"
      Const AUTO_LOCK_UPDATE = "AUTO_LOCK_UPDATE"
      Const AUTO_UPDATE = "AUTO_UPDATE"
      Const AUTO_UPDATE_SET = "Update"
      Const LAST_UPDATE = "LAST_UPDATE"
      Const LAST_UPDATE_DATE = "Date"
      Const UPDATE_PATH = "UPDATE_PATH"
      Const UPDATE_PATH_SET = "Path"
      Dim AppSettings As IniParameters
      ' The existence check comes first, so a missing file never reaches the INI reader.
      If Not File.Exists(iniFileName) Then Return Nothing

      Try

         Using sIni As New clsIniFile

            ' Get the ini settings from a configuration file
            AppSettings.AutoDWGStart = CBool(sIni.GetINIString(iniFileName,
                                          AUTO_DWG_START,
                                          "Start",
                                          "False"))
            AppSettings.AutoLockUpdate = CBool(sIni.GetINIString(iniFileName,
                                          AUTO_LOCK_UPDATE,
                                          AUTO_UPDATE_SET,
                                          "False"))
            AppSettings.AutoUpdate = CBool(sIni.GetINIString(iniFileName,
                                          AUTO_UPDATE,
                                          AUTO_UPDATE_SET,
                                          "False"))
            ' Read as raw text so that blank, all-zero and unparseable dates can each be mapped to
            ' DATE_MIN below, instead of making the whole load fail.
            Dim LastUpdate As String = (sIni.GetINIString(iniFileName,
                                             LAST_UPDATE,
                                             LAST_UPDATE_DATE,
                                             ""))

            AppSettings.UpdatePath = (sIni.GetINIString(iniFileName,
                                       UPDATE_PATH,
                                       UPDATE_PATH_SET,
                                       DALNOLIO_UPDATE_PATH))

            ' Cases are tested in order. Blank text and text starting with "00" both give
            ' DATE_MIN, and only other text is passed to CDate.
            Select Case True
               Case Len(Trim(LastUpdate)) = 0   'the value is not stored in the file
                  AppSettings.LastUpdateInstalled = CDate(DATE_MIN)
               Case Left(Trim(LastUpdate), 2) = "00"  'the value is a date of all zeros
                  AppSettings.LastUpdateInstalled = CDate(DATE_MIN)
               Case Else
                  Try
                     AppSettings.LastUpdateInstalled = CDate(LastUpdate)
                  Catch
                     AppSettings.LastUpdateInstalled = CDate(DATE_MIN)
                  End Try
            End Select

         End Using

         ' Returned only when every CBool conversion above succeeded. A single bad flag value
         ' discards all the settings read from the file.
         Return AppSettings

      Catch ex As Exception
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Builds the section set from an INI file. The [CONFIGURATION] SECTIONS value gives how many
   ''' numbered keys (1, 2, 3...) to read, and each key names a section holding source, target and
   ''' flags. Sources under the default root are rebased onto UpdatePath, and target placeholders
   ''' are expanded. A missing file returns an empty set with both paths set to the default root.
   ''' Any exception returns Nothing.
   ''' </summary>
   Public Function LoadIniSections(ByVal iniFilename As String,
                                   ByVal UpdatePath As String) As ConfigurationSectionData

      Const DALNOLIO_SOURCE_PATH As String = "DALNOLIO_SOURCE_PATH"
      Const CONSULTANT_SOURCE_PATH As String = "CONSULTANT_SOURCE_PATH"

      Const CONFIGURATION As String = "CONFIGURATION"
      Const CONFIGURATION_SECTIONS As String = "SECTIONS"

      Const SOURCE As String = "source"
      Const TARGET As String = "target"

      Dim ConfigSections As ConfigurationSectionData
      Dim SectionID As Integer
      Dim SectionName As String
      Dim NewSection As ConfigUpdatePath

      ' Unlike the exception path, a missing file keeps the default root in both path fields. In
      ' both cases the collections are Nothing, so callers check Count first.
      If Not File.Exists(iniFilename) Then
         ConfigSections.Count = 0
         ConfigSections.SectionDict = Nothing
         ConfigSections.SectionNames = Nothing
         ConfigSections.ConsultantPath = DALNOLIO_UPDATE_PATH
         ConfigSections.DalnoLioPath = DALNOLIO_UPDATE_PATH
         Return ConfigSections
      End If

      Try
         Using sIni As New clsIniFile
            ' CInt of non-numeric text throws here, which leads to the Nothing result in the
            ' Catch.
            ConfigSections.Count = CInt(sIni.GetINIString(iniFilename,
                                    CONFIGURATION,
                                    CONFIGURATION_SECTIONS,
                                    "0"))
            ConfigSections.SectionNames = New List(Of String)
            ConfigSections.SectionDict = New Dictionary(Of String, ConfigUpdatePath)

            ConfigSections.DalnoLioPath = sIni.GetINIString(iniFilename,
                                      CONFIGURATION,
                                      DALNOLIO_SOURCE_PATH,
                                      DALNOLIO_UPDATE_PATH)
            ConfigSections.ConsultantPath = sIni.GetINIString(iniFilename,
                                      CONFIGURATION,
                                      CONSULTANT_SOURCE_PATH,
                                      DALNOLIO_UPDATE_PATH)

            For SectionID = 1 To ConfigSections.Count
               SectionName = sIni.GetINIString(iniFilename, CONFIGURATION, SectionID.ToString, "")
               If SectionName.Length > 0 Then
                  'Retrieve the configuration section stuff
                  NewSection.SectionName = SectionName
                  ' Per-section defaults when a key is absent: ClearFirst, CreateFolder and
                  ' Overwrite default to true, and use_ini_date defaults to false.
                  NewSection.ClearFirst = CBool(sIni.GetINIString(iniFilename, SectionName, "ClearFirst", "true"))
                  NewSection.CreateFolder = CBool(sIni.GetINIString(iniFilename, SectionName, "CreateFolder", "true"))
                  NewSection.Overwrite = CBool(sIni.GetINIString(iniFilename, SectionName, "Overwrite", "true"))
                  NewSection.UseIniDate = CBool(sIni.GetINIString(iniFilename, SectionName, "use_ini_date", "false"))
                  NewSection.SourcePath = sIni.GetINIString(iniFilename, SectionName, SOURCE, "")
                  ' The match is case-insensitive. Example: with UpdatePath D:\Mirror, a source
                  ' that starts with the default root followed by \Tools becomes D:\Mirror\Tools.
                  ' Forward slashes are then turned into backslashes.
                  If InStr(NewSection.SourcePath, DALNOLIO_UPDATE_PATH, CompareMethod.Text) > 0 Then
                     NewSection.SourcePath = Replace(NewSection.SourcePath, DALNOLIO_UPDATE_PATH, UpdatePath, Compare:=CompareMethod.Text)
                  End If
                  NewSection.SourcePath = Replace(NewSection.SourcePath, "/", "\")
                  NewSection.SourceFullPath = NewSection.SourcePath
                  NewSection.TargetPath = Replace(sIni.GetINIString(iniFilename, SectionName, TARGET, ""), "/", "\")
                  ' The username token is replaced case-sensitively, since Replace defaults to
                  ' binary comparison, so only the exact spellings of the two tokens are expanded.
                  NewSection.TargetPath = Replace(NewSection.TargetPath, USERNAME_VARIABLE, Environ("USERNAME"))
                  NewSection.TargetPath = Replace(NewSection.TargetPath, LOCALAPPDATA_VARIABLE, Environ("LOCALAPPDATA"))

                  'Add to class data
                  ConfigSections.SectionNames.Add(SectionName)
                  ' The structure is copied into the dictionary by value, so reusing NewSection
                  ' for the next section does not change entries already added. A repeated section
                  ' name makes Add throw, and the whole load returns Nothing.
                  ConfigSections.SectionDict.Add(SectionName, NewSection)
               End If
            Next
            ' Count is replaced with the number of sections actually loaded, which can be fewer
            ' than SECTIONS declared.
            ConfigSections.Count = ConfigSections.SectionDict.Count

         End Using

         Return ConfigSections

      Catch ex As Exception
         Return Nothing
      End Try

   End Function

#End Region

#Region "Accessibility"
   ''' <summary>
   ''' Looks up a section in the user set loaded by UpdatesInstall. It returns an empty structure
   ''' when no sections are loaded or the name is not found. The name match is case-sensitive.
   ''' </summary>
   Public Function GetSection(ByVal SectionName As String) As ConfigUpdatePath
      If myConfigSections.Count <= 0 Then Return Nothing
      Try
         If myConfigSections.SectionNames.Contains(SectionName) Then Return myConfigSections.SectionDict(SectionName)
         Return Nothing
      Catch ex As Exception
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
   ''' <summary>
   ''' DownloadData is a structure, so the getter returns a copy. Changing a field on that copy has
   ''' no effect until the whole value is assigned back through the setter.
   ''' </summary>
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

   Public Property DeploymentINIFile As String
      Get
         Return myIniFilename
      End Get
      Set(value As String)
         myIniFilename = value
      End Set
   End Property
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

   Public Property LatestUpdateAvailable As DateTime
      Get
         Return myLatestUpdateAvailable
      End Get
      Set(value As DateTime)
         myLatestUpdateAvailable = value
      End Set
   End Property

   Public Property LatestUpdateServer As DateTime
      Get
         Return myLatestUpdateServer
      End Get
      Set(value As DateTime)
         myLatestUpdateServer = value
      End Set
   End Property
   ''' <summary>
   ''' Reads and writes the working parameters in place. A change here persists only after
   ''' SaveDefaults, and UpdatesInstall overwrites it with the FTP date.
   ''' </summary>
   Public Property LastUpdateInstalled As DateTime
      Get
         Return myIniParams.LastUpdateInstalled
      End Get
      Set(value As DateTime)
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

#End Region


#Region "folder operations"

   ''' <summary>
   ''' Recursively copies a tree and returns the number of files copied, negated if an error stops
   ''' it part way. Example: 4 files copied and then a failure gives -4, while a missing source
   ''' gives 0. A missing target file is always copied. An existing one is copied only when
   ''' Overwrite is set and the source is strictly newer than NewerThan (UseNewerThanDate) or than
   ''' the target file.
   ''' </summary>
   Public Function CopyFolder(ByVal inPath As String,
                              ByVal outPath As String,
                              ByVal NewerThan As Date,
                              ByVal UseNewerThanDate As Boolean,
                              ByVal Overwrite As Boolean,
                              Optional ByVal lblMessageUpdate As Label = Nothing) As Integer


      Dim inFilenames As String()
      Dim inFoldernames As String()
      Dim filename As String
      Dim newFoldername As String
      Dim copyFilename As String
      Dim updateFile As Boolean
      Dim copyCount As Integer = 0
      Dim upperBound As Integer
      Dim lowerBound As Integer
      Dim i As Integer
      Dim addMessage As Boolean = Not IsNothing(lblMessageUpdate)

      myLog.WriteLine("")
      myLog.WriteLine(vbTab & vbTab & "````````````````````````````````````````````````")
      myLog.WriteLine(vbTab & vbTab & "Copying Folder")

      Try
         myLog.WriteLine(vbTab & vbTab & vbTab & "--> Source Path: " & inPath)
         If Not Directory.Exists(inPath) Then
            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Source Path does not exist")
            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Folder copy skipped")
            ' The count is still 0 here, so a missing source returns 0, which callers cannot tell
            ' apart from a folder with nothing to copy.
            Return (copyCount * -1)
         End If
         myLog.WriteLine(vbTab & vbTab & vbTab & "--> Target Path: " & outPath)
         If addMessage Then lblMessageUpdate.Text = outPath
         Application.DoEvents()

         ' The target folder is created before files are copied into it, so File.Copy never fails
         ' for a missing parent.
         If Not Directory.Exists(outPath) Then
            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Target Path does not exist")
            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Creating folder")
            Directory.CreateDirectory(outPath)
         End If

         inFilenames = Directory.GetFiles(inPath)
         inFoldernames = Directory.GetDirectories(inPath)

         lowerBound = LBound(inFilenames)
         upperBound = UBound(inFilenames)

         myLog.WriteLine("")
         myLog.WriteLine(vbTab & vbTab & vbTab & "--> Copying Files")
         ' Files are copied before subfolders are visited, so a failure inside a subfolder leaves
         ' this level's files already in place.
         For number = lowerBound To upperBound
            i = 0
            filename = GetFolderFromPath(inFilenames(number))
            copyFilename = Path.Combine(outPath, filename)
            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Source File: " & inFilenames(number))
            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target File: " & copyFilename)

            ' A new file is copied without any date check, even when Overwrite is False.
            If Not File.Exists(copyFilename) Then    ' if the file doesn't exist, copy it
               If addMessage Then lblMessageUpdate.Text = copyFilename
               Application.DoEvents()
               File.Copy(inFilenames(number), copyFilename, True)
               copyCount = copyCount + 1
               myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target does not exist, file copied")
            Else
               ' File exists
               If Overwrite Then
                  ' file should be copied
                  myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target exists, Overwrite = True")
                  ' Example: with NewerThan at 10:00 and a source written at 10:05, the file is
                  ' copied even if the target was written at 11:00. This branch never looks at the
                  ' target's own date.
                  If UseNewerThanDate Then
                     ' check the dates against the ini file
                     myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "---> Last update date in ini file used for date comparison")
                     myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "----> Last ini update date:" & NewerThan.ToString)
                     myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "----> Source file last update date:" & IO.File.GetLastWriteTime(inFilenames(number)).ToString)
                     updateFile = IsDateNewer(NewerThan,
                                          IO.File.GetLastWriteTime(inFilenames(number)))
                  Else
                     ' check the dates between the files
                     myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "---> Source and Target file modification dates used for date comparison")
                     myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "----> Target file last update date:" & File.GetLastWriteTime(copyFilename).ToString)
                     myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & vbTab & "----> Source file last update date:" & File.GetLastWriteTime(inFilenames(number)).ToString)
                     updateFile = IsDateNewer((File.GetLastWriteTime(copyFilename)),
                                          (File.GetLastWriteTime(inFilenames(number))))
                  End If

                  If updateFile Then
                     'newer file, copy and increase the file copied count
                     If addMessage Then lblMessageUpdate.Text = IO.Path.Combine(outPath, filename)
                     Application.DoEvents()
                     ' The target's read-only flag is cleared first, because File.Copy with
                     ' overwrite fails on a read-only destination.
                     SetFileReadAccess(IO.Path.Combine(outPath, filename), False)
                     File.Copy(inFilenames(number), IO.Path.Combine(outPath, filename), True)
                     copyCount = copyCount + 1
                     myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Date comparison = True, file copied")
                  Else
                     myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Date comparison = False, file not copied")
                  End If
               Else
                  ' File should not be copied            
                  myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "----> Target exists, Overwrite = False, file not copied")
               End If
            End If
         Next number

         myLog.WriteLine("")
         myLog.WriteLine(vbTab & vbTab & "Files copied from folder: " & copyCount.ToString)
         myLog.WriteLine(vbTab & vbTab & "````````````````````````````````````````````````")
         myLog.WriteLine(vbTab & vbTab & vbTab & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
         myLog.WriteLine(vbTab & vbTab & vbTab & "--> Copying sub folders")

         lowerBound = LBound(inFoldernames)
         ' Subfolders are handled after this level's files. An existing target subfolder has its
         ' read-only flag cleared, and a missing one is created before the recursive call.
         For number = lowerBound To UBound(inFoldernames)
            filename = GetFolderFromPath(inFoldernames(number))
            newFoldername = Path.Combine(outPath, filename)
            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Sub folder source: " & filename)
            myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Sub folder target: " & newFoldername)
            If Directory.Exists(newFoldername) Then
               SetFolderReadAccess(newFoldername, False)
            Else
               myLog.WriteLine(vbTab & vbTab & vbTab & vbTab & "--> Creating target folder")
               Directory.CreateDirectory(newFoldername)
            End If
            ' The recursive call passes no label, so only the top level updates lblMessageUpdate.
            i = CopyFolder(inFoldernames(number), newFoldername,
                           NewerThan, UseNewerThanDate, Overwrite)
            ' A failed subfolder returns a negative count. Its absolute value is still added here,
            ' so files copied before the failure are counted.
            copyCount = copyCount + Math.Abs(i)
            myLog.WriteLine(vbTab & vbTab & vbTab & "--> Sub folder files copied: " & i.ToString)
            myLog.WriteLine(vbTab & vbTab & vbTab & "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
         Next number

         Return copyCount

      Catch ex As Exception
         myLog.WriteError(ex.Message, "", "")
         ' The count so far is negated, so callers can tell a partial failure from success while
         ' still recovering how many files were copied.
         Return (copyCount * -1)
      End Try


   End Function

   ''' <summary>
   ''' Returns the last backslash-separated segment. For example, C:\a\b.txt gives b.txt, and a path
   ''' ending in a backslash gives "". An exception is logged to myLog and returns "".
   ''' </summary>
   Public Function GetFolderFromPath(ByVal inPath As String) As String

      Try
         Dim inArray As String() = inPath.Split("\"c)
         Return inArray(UBound(inArray))
      Catch ex As Exception
         myLog.WriteError(ex.Message, "", "")
         Return ""
      End Try

   End Function
   ''' <summary>
   ''' True only when dateNew is strictly later than dateOld; equal dates give False.
   ''' </summary>
   Private Function IsDateNewer(ByVal dateOld As Date, ByVal dateNew As Date) As Boolean
      ' Date.Compare returns a positive value only when dateNew is later. Example: dateOld 10:00
      ' and dateNew 10:05 give True.
      Return (Date.Compare(dateNew, dateOld) > 0)
   End Function

   ''' <summary>
   ''' Sets or clears only the ReadOnly bit and keeps the folder's other attributes.
   ''' </summary>
   Public Sub SetFolderReadAccess(ByVal FolderName As String,
                                  ByVal SetReadOnly As Boolean)
      Dim Folder As New IO.DirectoryInfo(FolderName)
      If SetReadOnly Then
         Folder.Attributes = Folder.Attributes Or FileAttributes.ReadOnly
      Else
         ' Example: a read-only directory has attributes Directory Or ReadOnly (16 Or 1 = 17). 17
         ' And Not 1 gives 16, so only the read-only bit is removed.
         Folder.Attributes = Folder.Attributes And Not FileAttributes.ReadOnly
      End If
   End Sub

   Public Function IsFolderReadonly(ByVal FolderName As String) As Boolean
      Dim Folder As New System.IO.DirectoryInfo(FolderName)
      Return (Folder.Attributes And IO.FileAttributes.ReadOnly) <> 0
   End Function

   ''' <summary>
   ''' FileInfo.IsReadOnly throws FileNotFoundException when the file does not exist, so callers
   ''' pass only existing files.
   ''' </summary>
   Public Sub SetFileReadAccess(ByVal FileName As String,
                                ByVal SetReadOnly As Boolean)
      Dim aFile As New System.IO.FileInfo(FileName)
      aFile.IsReadOnly = SetReadOnly
   End Sub

   Public Function IsFileReadOnly(ByVal FileName As String) As Boolean
      Dim aFile As New System.IO.FileInfo(FileName)
      Return aFile.IsReadOnly
   End Function

#End Region

#Region "IDisposable Support"
   ''' <summary>
   ''' The class holds no resources to release. This flag only records that Dispose has run.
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

   Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
   End Sub
#End Region


End Class
