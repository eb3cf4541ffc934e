' Runs the uninstall of the DalnoLio Civil 3D setup from a single form, starting it on load and
' again from the Uninstall button. Load reads the version flag and creates the 2018 and 2016
' configuration objects, then parses the command line and calls PerformUninstall. PerformUninstall
' walks a fixed sequence: desktop shortcuts through modMain, saved settings, the C:\DalnoLio
' folders, the plugin bundles, per-user profiles, loose provisioned files and one HKCU profile
' key. Folder work goes through clsFilesAndFolders, with RemoveFolders and RemoveMiscFiles as
' local helpers, and the progress bar and status label are the only display state the steps share.
Imports System.IO
Public Class frmMain
    '---------
    'data
    '---------
    Dim my2018Config As clsDalnoLio_Civil3D2018_Configuration
    ''' <summary>
    ''' Created in LoadDefaults together with the 2018 object, and the Download results of both are
    ''' kept in the two DownloadData fields below.
    ''' </summary>
    Dim my2016Config As clsDalnoLio_Civil3D2016_Configuration
    Dim myData2018 As clsDalnoLio_Civil3D2018_Configuration.DownloadData
    Dim myData2016 As clsDalnoLio_Civil3D2016_Configuration.DownloadData
    '---------
    'Detect if Windows user is an administrator
    Dim IsAdmin As Boolean
    ''' <summary>
    ''' Set by LoadDefaults from the IsCivil3D2018 value in the settings section.
    ''' </summary>
    Dim IsCivil3D2018 As Boolean
    ''' <summary>
    ''' Both flags are only changed in frmMain_Load.
    ''' </summary>
    Private autoRemove As Boolean = False
    Private isSilent As Boolean = False


    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        btnExit.Visible = False
        btnUninstall.Visible = False
        lblMessage.Text = ""
        Me.Text = Me.Text & " - Version: " & My.Application.Info.Version.ToString

        LoadDefaults()


        ' Set before any argument is scanned, so the uninstall runs on every start; -uninstall
        ' only sets it again, and only -? keeps the uninstall from running.
        autoRemove = True
        ' GetCommandLineArgs includes the executable path as element 0, so a count above 1 means
        ' at least one real argument, and element 0 is still scanned by the loop below.
        If Environment.GetCommandLineArgs.Count > 1 Then
            Dim args As String
            For Each args In Environment.GetCommandLineArgs
                ' Select Case True takes the first case whose InStr test is nonzero, and
                ' CompareMethod.Text makes each match case-insensitive and substring-based, so
                ' -Uninstall, -SILENT or any argument merely containing -silent all match; an
                ' argument matching no case is ignored.
                Select Case True
                    Case InStr(args, "-?", CompareMethod.Text) > 0
                        MsgBox("Uninstaller usage:" & vbCrLf &
                               "-Uninstall" & vbCrLf &
                               vbTab & "Required: Start uninstall automatically" & vbCrLf &
                               "[-Silent]" & vbCrLf &
                               vbTab & "Optional: Disables display of dialogs during remove"
                               )
                        ' Closing inside Load ends the form before any removal runs, and Exit Sub
                        ' stops the remaining arguments from being read.
                        Me.Close()
                        Exit Sub
                    Case InStr(args, "-uninstall", CompareMethod.Text) > 0
                        autoRemove = True
                    Case InStr(args, "-silent", CompareMethod.Text) > 0
                        isSilent = True
                End Select
            Next
        End If
        If autoRemove = True Then
            ' The form is not visible until Load returns, so it is shown here first to let the
            ' progress bar and label repaint while the uninstall runs.
            If Not isSilent Then
                Me.Show()
            End If
            ' Only a True result closes the form; when PerformUninstall returns False the form
            ' stays open with the exception message in lblMessage.
            If PerformUninstall() Then
                Me.Close()
            End If
        End If


    End Sub
    ''' <summary>
    ''' This must run before PerformUninstall, which deletes the "DALNOLIO CIVIL 3D SETTINGS"
    ''' section read here. A missing value falls back to "true".
    ''' </summary>
    Private Sub LoadDefaults()
        'Civil 3D version
        IsCivil3D2018 = CBool(GetSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "IsCivil3D2018", "true"))
        '------------------------------------------
        'DalnoLio Civil 3D 2018 download
        my2018Config = New clsDalnoLio_Civil3D2018_Configuration
        myData2018 = my2018Config.Download
        '------------------------------------------
        'DalnoLio Civil 3D 2016 Download
        my2016Config = New clsDalnoLio_Civil3D2016_Configuration
        myData2016 = my2016Config.Download
    End Sub
    ''' <summary>
    ''' Each section is deleted in its own Try because DeleteSetting raises an error when the
    ''' section does not exist in the current user's Visual Basic program settings, and one missing
    ''' section must not stop the rest.
    ''' </summary>
    Private Sub RemoveDefaults()
        'settings cleanup (remove the settings we no longer use)
        Try
            DeleteSetting("ProjectDataValidation")
        Catch
        End Try
        Try
            DeleteSetting("EarthworkExpress")
        Catch
        End Try
        Try
            DeleteSetting("SlopeControlEditor")
        Catch
        End Try
        Try
            DeleteSetting("DALNOLIO_CIVIL3D_Reports")
        Catch
        End Try
        Try
            DeleteSetting("DALNOLIO CIVIL 3D 2018 Reports")
        Catch
        End Try
        Try
            DeleteSetting("DALNOLIO CIVIL 3D 2016 Reports")
        Catch
        End Try
        Try
            DeleteSetting("DALNOLIO Civil 3D Downloader")
        Catch
        End Try
        Try
            DeleteSetting("DALNOLIO CIVIL 3D SETTINGS")
        Catch
        End Try
        ' Registry key names are not case-sensitive, so this is the same section as
        ' "DALNOLIO_CIVIL3D_Reports" above. Once that call succeeds, this one finds nothing and
        ' its error is swallowed.
        Try
            DeleteSetting("DALNOLIO_CIVIL3D_REPORTS")
        Catch
        End Try
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' The Boolean result is ignored here, since success or failure is already shown in lblMessage
    ''' and the form stays open either way.
    ''' </summary>
    Private Sub btnUninstall_Click(sender As Object, e As EventArgs) Handles btnUninstall.Click
        PerformUninstall()
    End Sub

    ''' <summary>
    ''' Returns True only if the whole sequence completes without an unhandled exception; most
    ''' single deletions swallow their own errors, so False comes from an error that escapes those
    ''' blocks, and all later steps are then skipped.
    ''' </summary>
    Private Function PerformUninstall() As Boolean
        ' Both buttons stay disabled while DoEvents pumps messages, so a click cannot start a
        ' second uninstall midway; the Finally block enables them again on success or failure.
        btnUninstall.Enabled = False
        btnExit.Enabled = False
        Try
            pBar.Minimum = 0
            ' The bar runs from 0 to 12 and starts at 2, and each stage below advances it by one,
            ' so the values 2 through 12 cover eleven stages.
            pBar.Maximum = 12
            pBar.Value = 2
            lblMessage.Text = "Removing Desktop Shortcuts"
            ' DoEvents lets the label and bar repaint before the blocking work that follows,
            ' because all of it runs on the UI thread.
            Application.DoEvents()
            RemoveShortcuts()

            pBar.Value = 3
            lblMessage.Text = "Removing Default Settings"
            Application.DoEvents()
            RemoveDefaults()

            ' The Using block disposes this clsFilesAndFolders instance after the last stage,
            ' including when an exception leaves the block early.
            Using myFiles As New clsFilesAndFolders
                pBar.Value = 4
                ' This list supplies the subfolder paths for both clsFilesAndFolders calls below,
                ' with C:\DalnoLio\Stnd as the root; the file call runs before the folder call,
                ' and the list is reused later for loose files.
                Dim files As New List(Of String)
                files.Add("C:\DalnoLio\Stnd\Apps")
                files.Add("C:\DalnoLio\Stnd\C3D2014")
                files.Add("C:\DalnoLio\Stnd\C3D2016-14")
                files.Add("C:\DalnoLio\Stnd\C3D2016")
                files.Add("C:\DalnoLio\Stnd\C3D2018")
                files.Add("C:\DalnoLio\Stnd\SD2016-DalnoLio-Template")
                files.Add("C:\DalnoLio\Stnd\SD2018Template")
                files.Add("C:\DalnoLio\Stnd\temp") 'An Autodesk folder should we try to remove it.

                lblMessage.Text = "Cleaning up C:\DalnoLio\Stnd"
                Application.DoEvents()
                myFiles.DeleteFilesFromFolderByList("C:\DalnoLio\Stnd", files, True, True)
                myFiles.DeleteFoldersByList("C:\DalnoLio\Stnd", files)


                pBar.Value = 5
                lblMessage.Text = "Cleaning up C:\DalnoLio\Downloads"
                Application.DoEvents()
                myFiles.DeleteFilesFromFolder("C:\DalnoLio\Downloads", True, True, Nothing)
                myFiles.DeleteFolders("C:\DalnoLio\Downloads", Nothing)

                pBar.Value = 6
                lblMessage.Text = "Cleaning up 2016-14 Configuration"
                Application.DoEvents()
                'Remove the 2016-14 Bunddle
                RemoveFolders("C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016B14.bundle")
                'Remove the 2016-14 disabled bundled 
                RemoveFolders("C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016B14.disabled_bundle")

                pBar.Value = 7
                lblMessage.Text = "Cleaning up 2016 Bundle"
                Application.DoEvents()
                'Remove the 2016 Bunddle
                RemoveFolders("C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.bundle")
                'Remove the 2016 disabled bundled 
                RemoveFolders("C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.disabled_bundle")

                pBar.Value = 8
                lblMessage.Text = "Cleaning up 2018 Bundle"
                Application.DoEvents()
                'Remove the 2018 Bunddle
                RemoveFolders("C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2018A.bundle")
                'Remove the 2018 disabled bundled 
                RemoveFolders("C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2018A.disabled_bundle")

                pBar.Value = 9
                lblMessage.Text = "Cleaning up 2014 Profile"
                Application.DoEvents()
                'Remove the 2014 local/roaming profile
                Dim pLocal As String = Path.Combine(Environ("LOCALAPPDATA"), "Autodesk\C3D 2016\enu\Support\Profiles\dalnolio2016-14")
                Dim pRoam As String = Path.Combine(Environ("APPDATA"), "Autodesk\C3D 2016\enu\Support\Profiles\dalnolio2016-14")
                RemoveFolders(pLocal)
                RemoveFolders(pRoam)

                pBar.Value = 10
                lblMessage.Text = "Cleaning up 2016 Profile"
                Application.DoEvents()
                'Remove the 2016 local/roaming profile
                pLocal = Path.Combine(Environ("LOCALAPPDATA"), "Autodesk\C3D 2016\enu\Support\Profiles\2016wisdot")
                pRoam = Path.Combine(Environ("APPDATA"), "Autodesk\C3D 2016\enu\Support\Profiles\2016wisdot")
                RemoveFolders(pLocal)
                RemoveFolders(pRoam)

                pBar.Value = 11
                lblMessage.Text = "Cleaning up 2018 Profile"
                Application.DoEvents()
                'Remove the 2018 local/roaming profile
                pLocal = Path.Combine(Environ("LOCALAPPDATA"), "Autodesk\C3D 2018\enu\Support\Profiles\2018wisdot")
                pRoam = Path.Combine(Environ("APPDATA"), "Autodesk\C3D 2018\enu\Support\Profiles\2018wisdot")
                RemoveFolders(pLocal)
                RemoveFolders(pRoam)

                pBar.Value = 12
                lblMessage.Text = "Cleaning up Miscellaneous DalnoLio files"
                Application.DoEvents()
                'Remove the DalnoLio customizations for Power Civil 3D
                'Like ToolBoxCfg-DalnoLio-2016-14.off (Central tool box settings)
                '---------------------------------------


                files.Clear()
                'Provisioned/Windows user provisioned files
                files.Add("C:\ProgramData\Autodesk\C3D 2016\enu\Data\ToolBox\ToolBoxCfg-DalnoLio-2016-14.off")
                files.Add("C:\ProgramData\Autodesk\C3D 2016\enu\Data\ToolBox\ToolBoxCfg-DalnoLio-2016-14.xml")
                files.Add("C:\ProgramData\Autodesk\C3D 2016\enu\Data\Pay Item Data\Categories_2014.xml")
                files.Add("C:\ProgramData\Autodesk\C3D 2016\enu\Data\Pay Item Data\Items_2014.csv")
                files.Add("C:\ProgramData\Autodesk\C3D 2016\enu\Survey\DalnoLio 2014 Survey User Settings.usr_set")
                files.Add("C:\ProgramData\Autodesk\C3D 2016\enu\Survey\DalnoLio_Survey Database Settings.sdb_set")
                files.Add("C:\ProgramData\Autodesk\C3D 2016\enu\Survey\DalnoLio_Survey Extended Properties.sdx_def")
                files.Add("C:\ProgramData\Autodesk\C3D 2016\enu\Survey\DalnoLio-14.f2f_xdef")
                files.Add("C:\ProgramData\Autodesk\C3D 2016\enu\Survey\DalnoLio14-Etopog.fdb_xdef")

                'The per machine AutoCAD 2016 files
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\C3D_2016_DalnoLio.bat")
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\C3D_2016-14_DalnoLio.bat")
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\C3D2014-to-2016-Switch.exe")
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\C3D2016-to-2014-Switch.exe")
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\Civil 3D 2016 DalnoLio.lnk")
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\Civil 3D 2016 DalnoLio-14.lnk")
                'English version of shortcut names not AutoCAD 2016 does not provision shortcuts by default.
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\Civil_3D_2016_DalnoLio.lnk")
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\Civil_3D_2016-14_DalnoLio.lnk")
                'Icons used in the shortcuts
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\C3D.ico")

                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\C3D2016-2014-Config-Remover.exe")
                files.Add("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\C3D2016-Remover.exe")
                RemoveMiscFiles(files)

                ' DeleteSubKey throws when the key is missing, so the empty Catch lets a machine
                ' without this profile finish the uninstall normally.
                Try
                    'Remove the 2016-14 HKCU Profile
                    My.Computer.Registry.CurrentUser.DeleteSubKey("Software\Autodesk\AutoCAD\R20.1\ACAD-F000:409\Profiles\<<DalnoLio2016-14>>")
                Catch
                End Try

            End Using 'myFiles
            pBar.Value = 12
            lblMessage.Text = "Uninstall Completed"
            Return True
        Catch ex As Exception
            lblMessage.Text = "Exception: " & ex.Message
            Return False
        Finally
            btnExit.Enabled = True
            btnUninstall.Enabled = True
        End Try

    End Function

    ''' <summary>
    ''' Each path is checked and deleted in its own Try, so a locked, read-only or access-denied
    ''' file is skipped while the rest of the list is still processed; File.Exists skips missing
    ''' paths, and an empty list does nothing.
    ''' </summary>
    Private Sub RemoveMiscFiles(ByVal removeList As List(Of String))
        For Each item As String In removeList
            Try
                If File.Exists(item) Then
                    File.Delete(item)
                End If
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Empties the folder through clsFilesAndFolders and then deletes the folder itself; a path
    ''' that does not exist is left alone and nothing is done.
    ''' </summary>
    Private Sub RemoveFolders(ByVal FolderPath As String)
        If Directory.Exists(FolderPath) Then
            'Remove the folder and it's contents
            Using myFiles As New clsFilesAndFolders
                myFiles.DeleteFilesFromFolder(FolderPath, True, True, Nothing)
                myFiles.DeleteFolders(FolderPath, Nothing)
                Try
                    ' Directory.Delete without the recursive flag removes only an empty folder, so
                    ' it succeeds only once the two calls above have emptied it; otherwise the
                    ' IOException is swallowed and the folder remains.
                    Directory.Delete(FolderPath)
                Catch
                End Try
            End Using
        End If
    End Sub
End Class
