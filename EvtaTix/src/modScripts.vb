' Builds and runs the install script that hands the work to the updater executable. CreateScripts
' decides whether registry files are needed and picks the script location from the selected
' versions. It calls CreateScriptFile unless every selected version already has a script waiting,
' then runs the script unless the run is download-only or in server mode. CreateScriptFile
' prepares the registry file folders, writes the script with the switches from BuildArgumentList
' and checks that the updater exists. It records the outcome in each selected version's
' UpdateWaiting value, which MainStart reads on the next start, and when both versions are
' selected the 2018 script path serves both.
Imports System.IO
Imports System.Windows.Forms
Imports System.Security.Principal
Module modScripts
    ''' <summary>
    ''' Returns False if creating or running the script fails; it returns True when nothing needed
    ''' creating and the run was skipped.
    ''' </summary>
    Public Function CreateScripts() As Boolean
        Dim result As Boolean = True
        Dim reg2016Zip As String = ""
        Dim reg2016Run As String = ""
        Dim reg2018Zip As String = ""
        Dim reg2018Run As String = ""
        Dim dlAppPath As String = ""
        Dim scriptFileName As String = ""
        Dim allWaiting As Boolean = False
        ' The first true case wins. An explicit -updateRegistry is kept, server mode forces it on,
        ' and DalnoLio mode forces it off. Otherwise it is on only for a first run of a selected
        ' version. With nothing selected the flag stays as parsed.
        Select Case True
            Case cmdOptions.updateRegistry
                'user requested update regardless
            Case cmdOptions.isServer
                'override always except -updateRegistry to generate reg files & set fonts to read/write
                cmdOptions.updateRegistry = True
            Case cmdOptions.isDalnoLio
                'DalnoLio override never except -updateRegistry
                cmdOptions.updateRegistry = False
            ' Example: both versions selected with only 2018 on its first run sets updateRegistry
            ' to True, so registry files for both versions are passed on.
            Case myData2016.IsSelectedCivil3DVersion And myData2018.IsSelectedCivil3DVersion
                cmdOptions.updateRegistry = myData2016.isFirstRun Or myData2018.isFirstRun
            Case myData2016.IsSelectedCivil3DVersion
                cmdOptions.updateRegistry = myData2016.isFirstRun
            Case myData2018.IsSelectedCivil3DVersion
                cmdOptions.updateRegistry = myData2018.isFirstRun
        End Select

        ' Case Else also covers the case where nothing is selected, which falls back to the 2016
        ' paths.
        Select Case True
            Case myData2016.IsSelectedCivil3DVersion And myData2018.IsSelectedCivil3DVersion
                If cmdOptions.updateRegistry Then
                    With myData2016
                        reg2016Zip = .regFilename
                        reg2016Run = .regFileRun
                    End With
                    With myData2018
                        reg2018Zip = .regFilename
                        reg2018Run = .regFileRun
                    End With
                End If
                ' The 2018 application path is used when both versions are selected.
                dlAppPath = clsDalnoLio_Civil3D2018_Configuration.DALNOLIO_APP_PATH
                ' With both selected, the script is rebuilt unless both already have an update
                ' waiting.
                allWaiting = myData2016.UpdateWaiting And myData2018.UpdateWaiting
            Case myData2018.IsSelectedCivil3DVersion
                If cmdOptions.updateRegistry Then
                    With myData2018
                        reg2018Zip = .regFilename
                        reg2018Run = .regFileRun
                    End With
                End If
                dlAppPath = clsDalnoLio_Civil3D2018_Configuration.DALNOLIO_APP_PATH
                allWaiting = myData2018.UpdateWaiting
            Case Else
                If cmdOptions.updateRegistry Then
                    With myData2016
                        reg2016Zip = .regFilename
                        reg2016Run = .regFileRun
                    End With
                End If
                dlAppPath = clsDalnoLio_Civil3D2016_Configuration.DALNOLIO_APP_PATH
                allWaiting = myData2016.UpdateWaiting
        End Select
        ' When every selected version already has an update waiting, the earlier script is reused
        ' and only run below.
        If Not allWaiting Then
            result = CreateScriptFile(dlAppPath, reg2016Zip, reg2016Run, reg2018Zip, reg2018Run, myLabel, mypBar)
        End If

        ' Download-only and server runs stop after the script is created; other runs start it at
        ' once.
        If result AndAlso Not cmdOptions.isDownloadOnly AndAlso Not cmdOptions.isServer Then
            If result Then
                Select Case True
                    Case myData2016.IsSelectedCivil3DVersion And myData2018.IsSelectedCivil3DVersion
                        ' This script path matches the one CreateScriptFile builds for the same
                        ' selection.
                        scriptFileName = System.IO.Path.Combine(myData2018.ExtractPath, myData2018.InstallScriptPath)
                        myData2018.scriptFilename = scriptFileName
                    Case myData2018.IsSelectedCivil3DVersion
                        scriptFileName = System.IO.Path.Combine(myData2018.ExtractPath, myData2018.InstallScriptPath)
                        myData2018.scriptFilename = scriptFileName
                    Case Else
                        scriptFileName = System.IO.Path.Combine(myData2016.ExtractPath, myData2016.InstallScriptPath)
                        myData2016.scriptFilename = scriptFileName
                End Select
                result = RunScriptFile(scriptFileName, "")
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Registry file names are empty when no registry update is wanted, and their steps are then
    ''' skipped. Each failure leaves a message in the label, and the label is cleared on success.
    ''' </summary>
    Public Function CreateScriptFile(ByVal AppPath As String, ByVal regFileName2016 As String, ByVal regFileRun2016 As String, ByVal regFileName2018 As String, ByVal regFileRun2018 As String, ByVal myLabel As Label, ByVal mypBar As ProgressBar) As Boolean
        Dim result As Boolean = True
        Dim appPresent As Boolean = True
        Dim reg2016Path As String = ""
        Dim reg2018Path As String = ""
        Dim updaterPath As String = System.IO.Path.Combine(AppPath, "DalnoLio Civil 3D Updater.exe")
        Dim updaterZip As String = System.IO.Path.Combine(APP_UNZIP_PATH, "DalnoLio Civil 3D Updater.exe")
        Dim chainScriptFile As String
        Dim versions As String
        ' The chosen script path is stored on each selected version's data, so later steps find
        ' the same file.
        Select Case True
            Case myData2018.IsSelectedCivil3DVersion And myData2016.IsSelectedCivil3DVersion
                versions = "C3D 2016 & C3D 2018"
                chainScriptFile = System.IO.Path.Combine(myData2018.ExtractPath, myData2018.InstallScriptPath)
                myData2018.scriptFilename = chainScriptFile
                myData2016.scriptFilename = chainScriptFile
            Case myData2018.IsSelectedCivil3DVersion
                versions = "C3D 2018"
                chainScriptFile = IO.Path.Combine(myData2018.ExtractPath, myData2018.InstallScriptPath)
                myData2018.scriptFilename = chainScriptFile
            Case Else
                versions = "C3D 2016"
                chainScriptFile = IO.Path.Combine(myData2016.ExtractPath, myData2016.InstallScriptPath)
                myData2016.scriptFilename = chainScriptFile
        End Select
        Using fso As New clsFilesAndFolders
            ' The folder of each registry file is created and then made writable.
            If regFileName2016.Length > 0 Then
                reg2016Path = Path.GetDirectoryName(regFileName2016)
                If fso.CreatePath(reg2016Path) Then
                    Call fso.SetFolderReadOnly(reg2016Path, False)
                Else
                    myLabel.Text = "Script file path not created for C3D 2016"
                    result = False
                End If
            End If
            ' The 2018 folder is tried only if the 2016 folder step succeeded.
            If (result = True) And (regFileName2018.Length > 0) Then
                reg2018Path = Path.GetDirectoryName(regFileName2018)
                If fso.CreatePath(reg2018Path) Then
                    Call fso.SetFolderReadOnly(reg2018Path, False)
                Else
                    myLabel.Text = "Script file path not created for C3D 2018"
                    result = False
                End If
            End If
        End Using
        If result Then
            myLabel.Text = "Creating Script"
            Call myDialogs.ProgressBarUpdate(mypBar, Nothing, "")
            Dim arglist As String = BuildArgumentList()

            Try
                ' Server mode reports success or failure in the label; otherwise only the result
                ' is kept.
                If cmdOptions.isServer Then
                    Using MSF As New clsScriptFile
                        If MSF.CreateInstallScript(chainScriptFile, AppPath, updaterZip, updaterPath, arglist, regFileName2016, regFileRun2016, regFileName2018, regFileRun2018) Then
                            myLabel.Text = "Install Script created -> Download-Extract for " & versions & " complete"
                        Else
                            myLabel.Text = "Error Creating Install Script for " & versions & "!!!"
                            result = False
                        End If
                    End Using
                Else
                    Using MSF As New clsScriptFile
                        result = MSF.CreateInstallScript(chainScriptFile, AppPath, updaterZip, updaterPath, arglist, regFileName2016, regFileRun2016, regFileName2018, regFileRun2018)
                    End Using
                End If
                ' A script that was created also needs the updater in either the unzip folder or the
                ' install folder.
                If result And Not (IO.File.Exists(updaterZip) Or IO.File.Exists(updaterPath)) Then
                    myLabel.Text = "DalnoLio Civil 3D Updater was not found - script will not run"
                    result = False
                End If
            Catch ex As Exception
                myLabel.Text = "Script/Install Exception: " & ex.Message
                result = False
            End Try
        End If
        ' UpdateWaiting records whether a script is ready for the selected versions, and MainStart
        ' treats a waiting update as an automatic download on the next start.
        If result Then
            Select Case True
                Case myData2018.IsSelectedCivil3DVersion And myData2016.IsSelectedCivil3DVersion
                    myData2016.UpdateWaiting = True
                    myData2018.UpdateWaiting = True
                Case myData2018.IsSelectedCivil3DVersion
                    myData2018.UpdateWaiting = True
                Case Else
                    myData2016.UpdateWaiting = True
            End Select
        Else
            Select Case True
                Case myData2018.IsSelectedCivil3DVersion And myData2016.IsSelectedCivil3DVersion
                    myData2016.UpdateWaiting = False
                    myData2018.UpdateWaiting = False
                Case myData2018.IsSelectedCivil3DVersion
                    myData2018.UpdateWaiting = False
                Case Else
                    myData2016.UpdateWaiting = False
            End Select
        End If
        ' Saved to the registry on both outcomes, so a failed attempt clears an older waiting
        ' flag.
        SaveUpdateSettings()
        If result Then
            myLabel.Text = ""
        End If
        Return result
    End Function
    ''' <summary>
    ''' Any exception while running the script becomes False.
    ''' </summary>
    Public Function RunScriptFile(ByVal scriptName As String, ByVal argList As String) As Boolean
        Try
            Using msf As New clsScriptFile
                RunScriptFile = msf.RunScript(scriptName, argList, True, False)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the local latest-update date file over the server date file for one version; returns
    ''' False if the local file is missing or the copy fails.
    ''' </summary>
    Public Function CopyDateFile(ByVal for2018 As Boolean) As Boolean
        Dim localFilename As String
        Dim serverFilename As String
        If for2018 Then
            localFilename = my2018Config.LatestUpdateFile
            serverFilename = my2018Config.ServerDateFile
        Else
            localFilename = my2016Config.LatestUpdateFile
            serverFilename = my2016Config.ServerDateFile
        End If
        If Not IO.File.Exists(localFilename) Then
            Return False
        End If
        Try
            ' The target is deleted first because File.Copy without overwrite throws when the
            ' destination already exists.
            If IO.File.Exists(serverFilename) Then IO.File.Delete(serverFilename)
            IO.File.Copy(localFilename, serverFilename)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each switch carries a leading space. Example: 2018 only, isDalnoLio off, express, hold and
    ''' automatic on gives " -Version=2018 -InstallType=Consultant -Express -UpdaterHold".
    ''' </summary>
    Public Function BuildArgumentList() As String
        Dim argList As String = ""
        Select Case True
            Case myData2018.IsSelectedCivil3DVersion And myData2016.IsSelectedCivil3DVersion
                argList &= " -Version=2016,2018"
            Case myData2018.IsSelectedCivil3DVersion
                argList &= " -Version=2018"
            ' When nothing is selected the list falls back to 2016, as CreateScriptFile does.
            Case Else
                argList &= " -Version=2016"
        End Select
        If cmdOptions.isDalnoLio Then
            argList &= " -InstallType=DalnoLio"
        Else
            argList &= " -InstallType=Consultant"
        End If
        If cmdOptions.isExpress Then argList &= " -Express"
        If cmdOptions.isIcon Then argList &= " -Icon"
        If cmdOptions.RemoveMaintenance Then argList &= " -RemoveMaint"
        If cmdOptions.isUpdaterHold Then argList &= " -UpdaterHold"
        If cmdOptions.isAdmin Then argList &= " -Admin"
        If cmdOptions.isAdvanced Then argList &= " -Advanced"
        ' A hold suppresses -Automatic and -Silent even when those switches are set.
        If cmdOptions.isAutomatic AndAlso (Not cmdOptions.isUpdaterHold) Then
            argList &= " -Automatic"
        End If
        If cmdOptions.isSilent AndAlso (Not cmdOptions.isUpdaterHold) Then
            argList &= " -Silent"
        End If
        If cmdOptions.ForceDownload Then argList &= " -Force"
        Return argList
    End Function

End Module
