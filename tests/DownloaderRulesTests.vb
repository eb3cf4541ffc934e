Imports Ionic.Zip

''' <summary>
''' The rules that the Downloader's jobs rest on: the switches, the install script and its
''' arguments, the date checks, the download's error paths, the patch and ini files (through the
''' kernel32 stand-in) and the bundle. Most run here, in this process, on a scratch working folder.
''' </summary>
Public Class DownloaderRulesTests
    ''' <summary>
    ''' Name of the install script that CreateScriptFile writes into the 2018 extract folder. The
    ''' test reads it back by this name, and when both versions are selected this same file carries
    ''' both.
    ''' </summary>
    Private Const SCRIPT_2018 As String = "DalnoLio_C3D_2018_Install.bat"

    <Fact>
    Sub CommandLine_FirstMatchWinsAndADalnoLioInstallHolds()
        ' The test expects a token to set only the first switch it matches. "-DownloadOnly-Force"
        ' sets isDownloadOnly but leaves ForceDownload False. Shortened tokens such as
        ' "-RemoveMaint" still set their switch, and "-InstallType=DalnoLio" also sets
        ' isUpdaterHold, which turns Hold on.
        Dim shown As Dictionary(Of String, String) = New Scratch().Probe("-InstallType=DalnoLio", "-Icon", "-RemoveMaint", "-DownloadOnly-Force", "-Version=2016,2018")
        For Each setSwitch As String In {"isDalnoLio", "isUpdaterHold", "isIcon", "RemoveMaintenance", "isDownloadOnly", "RequiredVersion"}
            ' The switch name is put on both sides, so a failed check names the switch that was
            ' not set rather than only reporting True against False.
            Assert.Equal(setSwitch & "=True", setSwitch & "=" & shown("cmd." & setSwitch))
        Next
        Assert.Equal("False", shown("cmd.ForceDownload"))
        Assert.Equal("True", shown("Hold"))
    End Sub

    <Fact>
    Sub BuildArgumentList_AHoldDropsAutomaticAndSilent()
        InProcess.Enter()
        ' With both versions selected, the -Version list lists 2016 before 2018, joined by a
        ' comma.
        myData2016.IsSelectedCivil3DVersion = True
        myData2018.IsSelectedCivil3DVersion = True
        cmdOptions = New clsCommandLine.CommandSwitches With {
            .isDalnoLio = True, .isExpress = True, .isUpdaterHold = True, .isAutomatic = True, .isSilent = True, .ForceDownload = True}
        ' Automatic and Silent are set here but missing from the result, because isUpdaterHold is
        ' set. -Force stays. The order is Version, InstallType, Express, UpdaterHold, Force.
        Assert.Equal(" -Version=2016,2018 -InstallType=DalnoLio -Express -UpdaterHold -Force", BuildArgumentList())
        myData2016.IsSelectedCivil3DVersion = False
        ' This run has no isDalnoLio, so the install type falls back to Consultant. With no hold,
        ' -Automatic and -Silent follow -Admin.
        cmdOptions = New clsCommandLine.CommandSwitches With {.isAdmin = True, .isAutomatic = True, .isSilent = True}
        Assert.Equal(" -Version=2018 -InstallType=Consultant -Admin -Automatic -Silent", BuildArgumentList())
    End Sub

    <Fact>
    Sub CheckInstallDate_FourMessagesInOrder()
        Dim s As Scratch = InProcess.Enter()
        LoadDefaults()
        With my2018Config
            ' Equal latest and installed dates report up to date with the date in the current
            ' culture's short form. This is checked before any Civil 3D install exists in the
            ' scratch folder.
            .LatestUpdateAvailable = #12/1/2026#
            .LastUpdateInstalled = #12/1/2026#
            Assert.Equal(" is up to date (" & #12/1/2026#.ToShortDateString & ")", CheckInstallDate(True, True))
            ' Once the installed date is older than the latest, a missing Civil 3D install is
            ' reported ahead of any download state.
            .LastUpdateInstalled = #6/1/2026#
            Assert.Equal(" is not installed", CheckInstallDate(True, True))
            ' With Civil 3D installed but no bundle folder yet, the download is an initial
            ' install.
            s.InstallCivil3D(2018)
            Assert.Equal(" initial install ready for download", CheckInstallDate(True, True))
            ' s.Lit maps the Windows-style BundlePath into the scratch folder. Creating it there
            ' turns the same dates into a new update.
            Directory.CreateDirectory(s.Lit(.BundlePath))
            Assert.Equal(" new update ready for download", CheckInstallDate(True, True))
        End With
    End Sub

    <Fact>
    Sub CreateScriptFile_OneVersionThenBothInOneChainScript()
        Dim s As Scratch = InProcess.Enter()
        LoadDefaults()
        ' Only Express is set, so the script's last line ends with "-Express" and nothing after
        ' it.
        cmdOptions = New clsCommandLine.CommandSwitches With {.isExpress = True}
        myData2018.ExtractPath = s.Folder("extract2018")
        myData2016.ExtractPath = s.Folder("extract2016")
        myData2018.IsSelectedCivil3DVersion = True
        myData2016.IsSelectedCivil3DVersion = False
        ' A script that cannot be written (no download folder to copy from) is no success, even
        ' with the updater already installed; the box that says so is answered.
        Scratch.MakeFile(Path.Combine(s.Lit("C:\DalnoLio\Stnd\Apps"), "DalnoLio Civil 3D Updater.exe"))
        ' The message box blocks CreateScriptFile, so a background task starts first, waits for
        ' the box's title and presses Return. Otherwise the call would never return.
        Dim answer As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub() PressKey(WaitForWindow("^DalnoLio Civil 3D Downloader$"), "Return"))
        Assert.False(CreateScriptFile("C:\DalnoLio\Stnd\Apps", "", "", "", "", myLabel, mypBar))
        ' Waiting on the task makes sure the box was really shown and answered before the flags
        ' are checked.
        answer.Wait()
        ' A failed script leaves the selected version's waiting flag off.
        Assert.False(myData2018.UpdateWaiting)
        ' The .reg file lives in the extract folder. run2018 is where the script copies it before
        ' the updater runs.
        Dim reg2018 As String = Scratch.MakeFile(Path.Combine(myData2018.ExtractPath, "DalnoLio_C3D_2018_Install.reg"))
        Dim run2018 As String = "C:\DalnoLio\Stnd\Apps\DalnoLio_C3D_2018_Install.reg"
        s.PlaceUpdater()
        ' After s.PlaceUpdater the same call succeeds and writes the script checked below.
        Assert.True(CreateScriptFile("C:\DalnoLio\Stnd\Apps", "", "", reg2018, run2018, myLabel, mypBar))
        ' The script removes and recreates the Apps folder, then copies the updater from the
        ' downloads folder and the .reg file to its run path. The regedit line is written behind
        ' REM. The last line starts the updater with the argument list from BuildArgumentList.
        Assert.Equal({
            "rmdir /S /Q ""C:\DalnoLio\Stnd\Apps""",
            "mkdir ""C:\DalnoLio\Stnd\Apps""",
            "copy ""C:\DalnoLio\Downloads\C3D Apps\Apps/DalnoLio Civil 3D Updater.exe"" ""C:\DalnoLio\Stnd\Apps/DalnoLio Civil 3D Updater.exe""",
            "copy """ & reg2018 & """ """ & run2018 & """",
            "REM regedit /s """ & run2018 & """",
            """C:\DalnoLio\Stnd\Apps/DalnoLio Civil 3D Updater.exe"" -Version=2018 -InstallType=Consultant -Express"},
            File.ReadAllLines(Path.Combine(myData2018.ExtractPath, SCRIPT_2018)))
        ' Only the selected version is marked as waiting.
        Assert.True(myData2018.UpdateWaiting)
        Assert.False(myData2016.UpdateWaiting)

        myData2016.IsSelectedCivil3DVersion = True
        ' Empty .reg paths are accepted once the updater is in place.
        Assert.True(CreateScriptFile("C:\DalnoLio\Stnd\Apps", "", "", "", "", myLabel, mypBar))
        Dim chain As String = Path.Combine(myData2018.ExtractPath, SCRIPT_2018)
        ' With 2016 also selected, the 2018 script's last line names both versions. One chain
        ' script covers both.
        Assert.EndsWith("-Version=2016,2018 -InstallType=Consultant -Express", File.ReadAllLines(chain).Last())
        ' 2016 has no script of its own: its scriptFilename points at the 2018 chain script.
        Assert.Equal(chain, myData2016.scriptFilename)
        Assert.True(myData2016.UpdateWaiting And myData2018.UpdateWaiting)
        ' The waiting flag is also saved to the settings store, as lowercase "true" under a
        ' per-version key.
        Assert.Equal("true", GetSetting("DALNOLIO CIVIL 3D SETTINGS", "Settings", "UpdateWaiting_2016", ""))
    End Sub

    <Fact>
    Sub CopyDateFile_NeedsTheDownloadedDateAndReplacesTheOldCopy()
        Dim s As Scratch = InProcess.Enter()
        LoadDefaults()
        ' Path of the local copy of the server date file, mapped into the scratch folder and
        ' seeded with an older date.
        Dim serverCopy As String = s.Lit(my2018Config.ServerDateFile)
        Scratch.MakeFile(serverCopy, "01/01/2020")
        File.Delete(my2018Config.LatestUpdateFile)
        ' Without the downloaded date file, the copy fails and the old local copy keeps its
        ' content.
        Assert.False(CopyDateFile(True))
        Assert.Equal("01/01/2020", File.ReadAllText(serverCopy))
        Scratch.MakeFile(my2018Config.LatestUpdateFile, ServerFolder.SERVER_DATE)
        ' Once the downloaded date file exists, its content replaces the old copy.
        Assert.True(CopyDateFile(True))
        Assert.Equal(ServerFolder.SERVER_DATE, File.ReadAllText(serverCopy))
    End Sub

    <Fact>
    Sub PerformDownload_FailsOnAMissingZipAndOnAZipWithoutStnd()
        Dim s As Scratch = InProcess.Enter()
        LoadDefaults()
        Dim folder As String = s.Folder("server")
        Using zip As New ZipFile
            ' This zip holds a Standards folder but no Stnd folder at its top.
            zip.AddEntry("Standards/readme.txt", "no Stnd folder")
            zip.Save(Path.Combine(folder, "NoStnd2018.zip"))
        End Using
        cmdOptions = New clsCommandLine.CommandSwitches
        ' Empty zip lists, so no app or standards zip names add further downloads.
        zipLists2018 = New ftpLists With {.appZipList = New List(Of String), .stndZipList = New List(Of String)}
        Using server As New HttpFolderServer(folder)
            ' The first name is not in the server folder, so its download fails. The second is
            ' served but lacks Stnd at the top, so its unzip check fails.
            For Each zipName As String In {"WisDOTC3D2018.zip", "NoStnd2018.zip"}
                With myData2018
                    .ExtractPath = s.Folder("extract-" & zipName)
                    .SourceFilename = server.Url & zipName
                    .DestinationFilename = Path.Combine(.ExtractPath, zipName)
                End With
                Assert.False(PerformDownload(True, zipLists2018))
            Next
        End Using
        ' The label keeps the message from the last loop pass, the zip without Stnd.
        Assert.Equal("UnZipped file structure does not start at Stnd folder level", myLabel.Text)
        ' The failed download of the missing zip leaves no Stnd folder behind in its extract
        ' folder.
        Assert.False(Directory.Exists(Path.Combine(s.Root, "extract-WisDOTC3D2018.zip", "Stnd")))
    End Sub

    <Fact>
    Sub ApplyPatch_EachVersionCaseAndTheErrors()
        Dim s As Scratch = InProcess.Enter()
        Dim patch As String = Path.Combine(s.Root, "wisdotpatch.ini")
        ' Section and key names in any case, with blanks around them, as Windows reads them.
        For Each version As String In {"2018", "2016", "2016/2018"}
            LoadDefaults()
            Dim url As String = "http://127.0.0.1:9/" & version & "/"
            ' The section is lowercase, the version key has blanks around it and FTPPATH is
            ' uppercase. The patch still has to be read.
            Scratch.MakeFile(patch, "[patch]" & vbCrLf & " civil3dversion = " & version & vbCrLf & "FTPPATH=" & url & vbCrLf)
            ' An empty string from ApplyPatch means the patch was applied.
            Assert.Equal("", ApplyPatch(patch))
            ' For example, with version "2016" the 2018 path stays unchanged (False = False) and
            ' the 2016 path takes the URL. With "2016/2018" both take it.
            Assert.Equal(version <> "2016", myData2018.ftpPath = url)
            Assert.Equal(version <> "2018", myData2016.ftpPath = url)
            ' The new path is saved under the version's own settings section, not only set in
            ' memory.
            Assert.Equal(version <> "2016", GetSetting(APP_NAME, "Settings 2018", "ftpPath", "") = url)
            Assert.Equal(version <> "2018", GetSetting(APP_NAME, "Settings 2016", "ftpPath", "") = url)
        Next
        Assert.Equal("Patch file not found", ApplyPatch(Path.Combine(s.Root, "missing.ini")))
        Scratch.MakeFile(patch, "[PATCH]" & vbCrLf & "Civil3DVersion=2018" & vbCrLf)
        ' A patch without an FTP path is refused with its own message.
        Assert.Equal("Invalid FTP path in patch file", ApplyPatch(patch))
        ' Both versions must be given as "2016/2018". The reversed order "2018/2016" is refused as
        ' an invalid version spec.
        Scratch.MakeFile(patch, "[PATCH]" & vbCrLf & "Civil3DVersion=2018/2016" & vbCrLf & "ftpPath=http://127.0.0.1:9/" & vbCrLf)
        Assert.Equal("Invalid Civil 3D version specification in patch file", ApplyPatch(patch))
    End Sub

    <Fact>
    Sub SetINIString_TellsWhetherTheValueWasWritten()
        Dim s As New Scratch
        Dim ini As String = Path.Combine(s.Root, "deploywiconfig.ini")
        Dim missing As String = Path.Combine(s.Root, "missing", "deploywiconfig.ini")
        ' Both clsIniFile classes are called late-bound through Object, so one loop checks that
        ' they behave the same.
        For Each iniFile As Object In {New clsIniFile, New RenlaTo.clsIniFile}
            ' Writing to a new file in a folder that exists reports True, and the value reads
            ' back.
            Assert.True(iniFile.SetINIString(ini, "UPDATE_PATH", "Path", s.Work))
            Assert.Equal(s.Work, iniFile.GetINIString(ini, "UPDATE_PATH", "Path", ""))
            ' A file whose folder does not exist is not written, and the call reports False.
            Assert.False(iniFile.SetINIString(missing, "UPDATE_PATH", "Path", s.Work))
        Next
    End Sub

    <Fact>
    Sub UpdatesInstall_EachConfigurationOverwritesOnlyWithANewerSource()
        Dim s As Scratch = InProcess.Enter()
        ' Two configuration sections, each with a source and a target file. "Path=." is the update
        ' path that sources are read from.
        Dim ini As String = Scratch.MakeFile(Path.Combine(s.Work, "deploywiconfig.ini"), String.Join(vbCrLf,
            "[CONFIGURATION]", "SECTIONS=2", "1=Newer", "2=Older", "[UPDATE_PATH]", "Path=.",
            "[Newer]", "Source=newer.src", "Target=newer.trg", "[Older]", "Source=older.src", "Target=older.trg"))
        ' Factories give each step a new instance. The instance that saves the defaults is not the
        ' one that runs UpdatesInstall.
        Dim configurations As New List(Of Func(Of Object)) From {
            Function() New clsDalnoLio_Civil3D2016_Configuration, Function() New clsDalnoLio_Civil3D2018_Configuration,
            Function() New RenlaTo.clsDalnoLio_Civil3D2016_Configuration, Function() New RenlaTo.clsDalnoLio_Civil3D2018_Configuration}
        For Each configuration As Func(Of Object) In configurations
            Dim saved As Object = configuration()
            ' Saving BundleSourceINI lets the next instance, built on the following call, find
            ' this ini.
            saved.BundleSourceINI = ini
            saved.SaveBundleDefaults()
            For Each name As String In {"newer", "older"}
                ' newer.src is a day newer than newer.trg, and older.src a day older than
                ' older.trg. The files are remade on every pass, so each configuration starts from
                ' the same times.
                File.SetLastWriteTime(Scratch.MakeFile(Path.Combine(s.Work, name & ".src"), "source"), If(name = "newer", Now, Now.AddDays(-1)))
                File.SetLastWriteTime(Scratch.MakeFile(Path.Combine(s.Work, name & ".trg"), "target"), If(name = "newer", Now.AddDays(-1), Now))
            Next
            Assert.True(configuration().UpdatesInstall(New ProgressBar, New Label, New Label))
            ' Only the target whose source is newer is overwritten. older.trg keeps its "target"
            ' text.
            Assert.Equal("source", File.ReadAllText(Path.Combine(s.Work, "newer.trg")))
            Assert.Equal("target", File.ReadAllText(Path.Combine(s.Work, "older.trg")))
        Next
    End Sub

    <Fact>
    Sub Civil3D_StartsWithTheArgumentsOfTheSetProfile()
        Dim s As Scratch = InProcess.Enter()
        Dim started As String = Path.Combine(s.Root, "started.txt")
        Dim civil3D As New clsDalnoLio_Civil3D
        ' The profile given with the version becomes ProfileID.
        civil3D.SetCivil3DVersion(2018, clsDalnoLio_Civil3D.Civil3DProfile.DalnoLio)
        Assert.Equal(clsDalnoLio_Civil3D.Civil3DProfile.DalnoLio, civil3D.ProfileID)
        ' The profile can be changed after the version is set, and the start arguments follow the
        ' changed profile.
        civil3D.ProfileID = clsDalnoLio_Civil3D.Civil3DProfile.Metric
        Assert.Equal(clsDalnoLio_Civil3D.Civil3DProfile.Metric, civil3D.ProfileID)
        ' The suite's stand-in notes the arguments it was started with.
        civil3D.Civil3DPath = Scratch.MakeFile(Path.Combine(s.Bin, "acad.exe"), "#!/bin/sh" & vbLf & "echo ""$*"" > """ & started & """" & vbLf)
        Scratch.MakeExecutable(civil3D.Civil3DPath)
        ' StartCivil3D returns once the process is started, before the script has written
        ' anything.
        Assert.True(civil3D.StartCivil3D(""))
        ' The loop polls up to 50 times at 100 ms, about five seconds, until started.txt has
        ' content.
        For tries As Integer = 1 To 50
            If File.Exists(started) AndAlso New FileInfo(started).Length > 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' The /p argument carries the Metric profile set on the line above.
        Assert.Contains("/p <<C3D_Metric>> /product C3D /language en-US", File.ReadAllText(started))
    End Sub

    <Fact>
    Sub LoadIniSections_SkipsBlankEntriesAndExpandsTargets()
        Dim s As Scratch = InProcess.Enter()
        ' SECTIONS says 3, but entry 2 is blank. Templates sets Overwrite=false, and Support sets
        ' no Overwrite at all.
        Dim ini As String = Scratch.MakeFile(Path.Combine(s.Root, "deploywiconfig.ini"), String.Join(vbCrLf,
            "[CONFIGURATION]", "SECTIONS=3", "1=Templates", "2=", "3=Support",
            "[Templates]", "Source=/Stnd/Templates", "Target=C:\Users\[username]\Templates", "Overwrite=false",
            "[Support]", "Source=Support", "Target=%LocalAppData%\Autodesk\Support"))
        Using config As New clsDalnoLio_Civil3D2018_Configuration
            Dim sections As clsDalnoLio_Civil3D2018_Configuration.ConfigurationSectionData = config.LoadIniSections(ini, "C:\Update")
            ' The blank entry is skipped, so two sections remain, in the ini's order.
            Assert.Equal(2, sections.Count)
            Assert.Equal({"Templates", "Support"}, sections.SectionNames)
            With sections.SectionDict("Templates")
                ' [username] in a target is replaced by the user's name, which is "tester" here.
                Assert.Equal("C:\Users\tester\Templates", .TargetPath)
                ' The source's leading slash is dropped and its separators turned around before it
                ' is joined to the update path, giving C:\Update\Stnd\Templates.
                Assert.Equal(Path.Combine("C:\Update", "Stnd\Templates"), .SourceFullPath)
                Assert.False(.Overwrite)
            End With
            ' %LocalAppData% in a target is expanded to that folder of the scratch user.
            Assert.Equal(s.LocalAppData & "\Autodesk\Support", sections.SectionDict("Support").TargetPath)
        End Using
    End Sub

    <Fact>
    Sub Bundle_EnableDisableAndRemoveThroughTheConfiguration()
        Dim s As Scratch = InProcess.Enter()
        Using config As New clsDalnoLio_Civil3D2018_Configuration
            config.BundlePath = Path.Combine(s.Root, "DalnoLio2018A.bundle")
            config.BundleDisabledPath = Path.Combine(s.Root, "DalnoLio2018A.disabled_bundle")
            ' At the start only the disabled bundle exists.
            Scratch.MakeFile(Path.Combine(config.BundleDisabledPath, "Contents", "PackageContents.xml"))
            Assert.True(config.IsBundleDisabled() And Not config.IsBundleEnabled())
            ' Enabling moves the contents from the disabled path to BundlePath, so afterwards only
            ' the enabled bundle exists.
            Assert.True(config.BundleEnable())
            Assert.True(File.Exists(Path.Combine(config.BundlePath, "Contents", "PackageContents.xml")))
            Assert.True(config.IsBundleEnabled() And Not config.IsBundleDisabled())
            ' Disabling moves them back.
            Assert.True(config.BundleDisable())
            Assert.True(config.IsBundleDisabled() And Not config.IsBundleEnabled())
            ' With both folders present, enabling is refused instead of overwriting the enabled
            ' bundle.
            Scratch.MakeFile(Path.Combine(config.BundlePath, "Contents", "PackageContents.xml"))
            Assert.True(config.IsBundleEnabledAndDisabled())
            Assert.False(config.BundleEnable())
            ' Removing the disabled copy and then the enabled one leaves no bundle installed. A
            ' second remove reports False.
            Assert.True(config.BundleRemoveDisabled())
            Assert.True(config.BundleRemove())
            Assert.False(config.IsBundleInstalled())
            Assert.False(config.BundleRemove())
        End Using
    End Sub

    <Fact>
    Sub Bundle_SourcePathsSavedByOneConfigurationAreReadByTheNext()
        InProcess.Enter()
        Using fresh As New clsDalnoLio_Civil3D2018_Configuration
            ' With nothing saved, a new configuration uses these default bundle paths.
            Assert.Equal("C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2018A.bundle", fresh.BundlePath)
            Assert.Equal("C:\DalnoLio\Downloads\C3D 2018\Stnd\C3D2018_Local\C3D2018_bundle\DalnoLio2018A.bundle\Contents\Resources\deploywiconfig.ini", fresh.BundleSourceINI)
        End Using
        Using first As New clsDalnoLio_Civil3D2016_Configuration
            first.BundleSourcePath = "/standards/DalnoLio2016A.bundle"
            first.BundleSourceINI = "/standards/DalnoLio2016A.bundle/deploywiconfig16.ini"
            first.BundleSourceRoot = "/standards"
            ' The three source paths are saved here and must be what the next new instance reads.
            first.SaveBundleDefaults()
        End Using
        Using second As New clsDalnoLio_Civil3D2016_Configuration
            Assert.Equal("/standards/DalnoLio2016A.bundle", second.BundleSourcePath)
            Assert.Equal("/standards/DalnoLio2016A.bundle/deploywiconfig16.ini", second.BundleSourceINI)
            Assert.Equal("/standards", second.BundleSourceRoot)
        End Using
    End Sub

    <Fact>
    Sub UpToDateVersionIsSkippedUnlessForced()
        Dim s As New Scratch
        Using server As New HttpFolderServer(StandardsFolder(s))
            s.PrepareDeploy(server.Url)
            ' The installed bundle's ini records the same LAST_UPDATE date as the server, so 2018
            ' counts as up to date.
            Scratch.MakeFile(s.Lit("C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2018A.bundle\Contents\Resources\deploywiconfig.ini"),
                             "[LAST_UPDATE]" & vbCrLf & "Date=" & ServerFolder.SERVER_DATE & vbCrLf)
            ' An automatic run on an up-to-date version exits cleanly without requesting the 2018
            ' zip.
            s.Run(Scratch.DOWNLOADER, "-Version=2018", "-Automatic")
            Assert.Equal(0, s.LastExitCode)
            Assert.False(server.WasAsked("WisDOTC3D2018.zip"))
            ' -Force requests the zip even though nothing is newer.
            s.Run(Scratch.DOWNLOADER, "-Version=2018", "-Automatic", "-Force")
            Assert.Equal(0, s.LastExitCode)
            Assert.True(server.WasAsked("WisDOTC3D2018.zip"))
        End Using
    End Sub
End Class
