''' <summary>
''' The Downloader's jobs (D1 to D10), each through the program as it runs: the real program, or the
''' probe, which opens the same express window in its own process and prints what it shows.
''' </summary>
Public Class DownloaderTests
    ''' <summary>
    ''' Prefix of a settings entry as app|section|. The key, and for SaveSettings the value, follow
    ''' after more | marks.
    ''' </summary>
    Private Const SETTINGS As String = "DALNOLIO CIVIL 3D SETTINGS|Settings|"
    ''' <summary>
    ''' A file inside the standards zip. Finding it in the extract folder proves the zip was
    ''' unpacked there.
    ''' </summary>
    Private Const STANDARD_FILE As String = "Stnd/readme.txt"

    <Fact>
    Sub D1_StartShowsVersionsStatusAndBundleLine()
        Dim s As New Scratch
        Using server As New HttpFolderServer(StandardsFolder(s))
            s.PrepareDeploy(server.Url)
            s.SaveSettings(SETTINGS & "IsCivil3D2018|True")
            ' A disabled 2016 bundle folder is what the bundle line below reports.
            Directory.CreateDirectory(s.Lit("C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.disabled_bundle"))
            Dim shown As Dictionary(Of String, String) = s.Probe()
            Assert.Equal("DalnoLio Civil 3D Standards Downloader - Version: 1.0.0.0", shown("Text"))
            Assert.Equal("True,True", shown("ck2018"))
            Assert.Equal("False,False", shown("ck2016"))
            Assert.Equal("False", shown("Hold"))
            ' Each version's status from CheckInstallDate follows its label, 2018 first, joined by
            ' " --- ".
            Assert.Equal("C3D 2018  initial install ready for download --- C3D 2016  is not installed", shown("Message"))
            Assert.Equal("DalnoLio Civil 3D Standard bundle:  C3D 2016 Disabled", shown("Bundle"))
            ' On start the window stays open until a button is used.
            Assert.Equal("False", shown("Closed"))
            ' AutoUpdate off for either version puts the Update mode on hold.
            s.SaveSettings("DalnoLio Civil 3D Downloader|Settings 2016|AutoUpdate|False")
            Assert.Equal("True", s.Probe()("Hold"))
        End Using
    End Sub

    <Fact>
    Sub D1_SecondRunningCopyOnlySaysSo()
        Dim s As New Scratch
        ' Mono names another process after its host, so the copies run on a host named like the program.
        Dim host As String = Path.Combine(s.Bin, "DalnoLio Civil 3D Downloader")
        ' The mono host is copied under the program's name, then made executable.
        File.Copy("/usr/bin/mono", host)
        Scratch.MakeExecutable(host)
        s.Host = host
        ' second stays Nothing until it starts, so Finally only kills the copies that exist.
        Dim first As Process = s.Start(Scratch.DOWNLOADER), second As Process = Nothing
        Try
            ' The first copy's main window, with its version in the title, must be up before the
            ' second copy starts.
            WaitForWindow("^DalnoLio Civil 3D Standards Downloader - Version")
            second = s.Start(Scratch.DOWNLOADER)
            ' The second copy shows a box whose title has no version.
            WaitForWindow("^DalnoLio Civil 3D Standards Downloader$")
            ' The probe runs on the plain mono host again.
            s.Host = "mono"
            Dim patch As String = Scratch.MakeFile(Path.Combine(s.Root, "patch.ini"), "[PATCH]" & vbCrLf & "Civil3DVersion=2018" & vbCrLf & "ftpPath=http://127.0.0.1:9/" & vbCrLf)
            Dim shown As Dictionary(Of String, String) = s.Probe("-Patch=" & patch)
            ' The probe reports that a copy is running and stops there. The -Patch switch is not
            ' applied, so no ftpPath is saved.
            Assert.Equal("An instance of the Downloader is already running", shown("Version"))
            Assert.Equal("", s.ReadSetting(Scratch.SETTINGS_2018 & "ftpPath"))
        Finally
            ' Both copies are killed even if a check fails, so none outlive the test.
            first.Kill()
            If second IsNot Nothing Then second.Kill()
        End Try
    End Sub

    <Fact>
    Sub D2_DeployDownloadsUnzipsSavesAndStartsTheInstallScript()
        Dim s As New Scratch
        Using server As New HttpFolderServer(StandardsFolder(s))
            Dim extract As String = s.PrepareDeploy(server.Url)
            s.SaveSettings(SETTINGS & "IsCivil3D2018|True")
            ' The probe clicks btnOK once the window is shown.
            s.ExtraEnvironment("PROBE_CLICK") = "btnOK"
            Dim shown As Dictionary(Of String, String) = s.Probe()
            Assert.Equal("True", shown("Closed"))
            ' Both the 2018 standards zip and the apps zip are requested.
            Assert.True(server.WasAsked("WisDOTC3D2018.zip") And server.WasAsked("wisdotapps.zip"))
            Assert.True(File.Exists(Path.Combine(extract, STANDARD_FILE)))
            ' The server date is written to the local date file after the download.
            Assert.Equal(ServerFolder.SERVER_DATE, File.ReadAllText(s.Lit("C:\DalnoLio\Downloads\C3D 2018\Stnd\c3d2018_Server\update2018.date")).Trim())
            Assert.True(File.Exists(Path.Combine(extract, "DalnoLio_C3D_2018_Install.reg")))
            Dim sourceIni As String = Path.Combine(extract, "Stnd", "C3D2018_Local\C3D2018_bundle\DalnoLio2018A.bundle\Contents\Resources\deploywiconfig.ini")
            ' The bundle's source ini gets an UPDATE_PATH that points at the Stnd folder of this
            ' extract.
            Assert.Contains("[UPDATE_PATH]" & vbCrLf & "Path=" & Path.Combine(extract, "Stnd"), File.ReadAllText(sourceIni))
            Dim script As String = File.ReadAllText(Path.Combine(extract, "DalnoLio_C3D_2018_Install.bat"))
            Assert.Contains("""C:\DalnoLio\Stnd\Apps/DalnoLio Civil 3D Updater.exe"" -Version=2018 -InstallType=Consultant -Express", script)
            ' This deploy's script passes -Force as well.
            Assert.Contains("-Force", script)
            ' The deploy leaves 2018 marked as waiting in the saved settings.
            Assert.Equal("true", s.ReadSetting(SETTINGS & "UpdateWaiting_2018"))
        End Using
    End Sub

    <Fact>
    Sub D2_DeployFromFtpFolderBringsBothZips()
        Dim s As New Scratch
        Using server As New FtpFolderServer(StandardsFolder(s))
            Dim extract As String = s.PrepareDeploy(server.Url)
            ' The same deploy runs over FTP, from the command line.
            s.Run(Scratch.DOWNLOADER, "-Version=2018", "-Automatic")
            Assert.Equal(0, s.LastExitCode)
            Assert.True(File.Exists(Path.Combine(extract, STANDARD_FILE)))
            ' The apps zip is unpacked under the downloads folder's Apps folder.
            Assert.True(File.Exists(Path.Combine(s.Lit("C:\DalnoLio\Downloads\C3D Apps"), "Apps", "DalnoLio Civil 3D Updater.exe")))
        End Using
    End Sub

    <Fact>
    Sub D3_CommandLineDeploysWithoutClickAndAWaitingUpdateMakesTheNextStartAutomatic()
        Dim s As New Scratch
        Using server As New HttpFolderServer(StandardsFolder(s))
            Dim extract As String = s.PrepareDeploy(server.Url)
            ' Per-user folders for C3D 2018 exist before the run.
            Directory.CreateDirectory(Path.Combine(s.LocalAppData, "Autodesk\C3D 2018"))
            Directory.CreateDirectory(Path.Combine(s.AppData, "Autodesk\C3D 2018"))
            s.Run(Scratch.DOWNLOADER, "-Version=2018", "-Automatic", "-Silent")
            Assert.Equal(0, s.LastExitCode)
            Assert.True(File.Exists(Path.Combine(extract, STANDARD_FILE)))
            Dim script As String = File.ReadAllText(Path.Combine(extract, "DalnoLio_C3D_2018_Install.bat"))
            Assert.Contains("-Version=2018 -InstallType=Consultant -Express", script)
            ' With no hold, -Automatic and -Silent pass through to the script.
            Assert.Contains("-Automatic -Silent", script)

            ' The standard file is deleted so a second download would show.
            File.Delete(Path.Combine(extract, STANDARD_FILE))
            s.Run(Scratch.DOWNLOADER)
            Assert.Equal(0, s.LastExitCode)
            ' The run without switches still exits 0, and the 2018 zip was requested only once in
            ' total.
            Assert.Equal(1, server.Requests.Where(Function(name) name = "WisDOTC3D2018.zip").Count())
        End Using
    End Sub

    <Fact>
    Sub D4_SwitchesWithoutVersionAreRefused()
        Dim s As New Scratch With {.AsNobody = True}
        ' AsNobody runs the probe as another user, with switches but no -Version.
        Dim shown As Dictionary(Of String, String) = s.Probe("-Automatic", "-Force")
        Assert.Equal("-Version command switch required", shown("Message"))
        ' The refused run leaves the admin switch off.
        Assert.Equal("False", shown("cmd.isAdmin"))
    End Sub

    <Fact>
    Sub D5_UsageBox()
        Dim s As New Scratch
        Using running As Process = s.Start(Scratch.DOWNLOADER, "-?")
            Try
                ' The usage box is answered with Return. Only then does the main window appear.
                PressKey(WaitForWindow("^DalnoLio Civil 3D Downloader$"), "Return")
                WaitForWindow("^DalnoLio Civil 3D Standards Downloader - Version")
            Finally
                ' The program is killed in Finally, so it does not outlive the test.
                running.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Sub D6_ResetButtonAndClearSwitchClearSavedSettings()
        Dim s As New Scratch
        s.InstallCivil3D(2018)
        For Each way As String In {"button", "-Clear"}
            ' The saved choice and ftpPath are set again on every pass, so each way starts from
            ' the same settings.
            s.SaveSettings(SETTINGS & "IsCivil3D2018|True", Scratch.SETTINGS_2018 & "ftpPath|http://127.0.0.1:9/")
            ' The -Clear pass clicks nothing, so only the switch can clear the settings.
            s.ExtraEnvironment("PROBE_CLICK") = If(way = "button", "btnReset", "")
            Dim shown As Dictionary(Of String, String) = s.Probe(If(way = "button", {}, {way}))
            ' The checkbox pair is "False,True" after a reset, where a saved choice shows
            ' "True,True".
            Assert.Equal("False,True", shown("ck2018"))
            Assert.Equal("", s.ReadSetting(Scratch.SETTINGS_2018 & "ftpPath"))
        Next
    End Sub

    <Fact>
    Sub D7_PatchSwitchAppliesAndSavesThePatch()
        Dim s As New Scratch
        Dim patch As String = Scratch.MakeFile(Path.Combine(s.Root, "wisdotpatch.ini"),
            "[PATCH]" & vbCrLf & "Civil3DVersion=2016/2018" & vbCrLf & "ftpPath=http://127.0.0.1:9/patched/" & vbCrLf)
        ' -Patch with -Silent applies the patch and exits without a window.
        s.Run(Scratch.DOWNLOADER, "-Patch=" & patch, "-Silent")
        Assert.Equal(0, s.LastExitCode)
        Assert.Equal("http://127.0.0.1:9/patched/", s.ReadSetting(Scratch.SETTINGS_2018 & "ftpPath"))
        ' The 2016 path is saved under its own section.
        Assert.Equal("http://127.0.0.1:9/patched/", s.ReadSetting("DalnoLio Civil 3D Downloader|Settings 2016|ftpPath"))
    End Sub

    <Fact>
    Sub D8_ExtractPathSwitchIsWhereTheDownloadGoes()
        Dim s As New Scratch
        Using server As New HttpFolderServer(StandardsFolder(s))
            ' The extract path is not saved beforehand, so only the switch can name it.
            Dim extract As String = s.PrepareDeploy(server.Url, saveExtractPath:=False)
            s.Run(Scratch.DOWNLOADER, "-Version=2018", "-Automatic", "-ExtractPath=" & extract)
            Assert.Equal(0, s.LastExitCode)
            Assert.True(File.Exists(Path.Combine(extract, STANDARD_FILE)))
            ' The folder given by the switch is saved as 2018's extract path.
            Assert.Equal(extract, s.ReadSetting(Scratch.SETTINGS_2018 & "ExtractPath"))
        End Using
    End Sub

    <Fact>
    Sub D9_WhatsNewOpensTheReleaseNotesOfTheCheckedVersion()
        Dim s As New Scratch
        s.InstallCivil3D(2018)
        s.SaveSettings(SETTINGS & "IsCivil3D2018|True")
        ' Mono opens a URL by looking it up as a program on PATH; the stand-in for the desktop's
        ' opener stands there and notes what was opened.
        Dim opened As String = Path.Combine(s.Root, "opened.txt")
        ' The file's path under Bin follows the release notes URL, so opening that URL runs this
        ' script, which writes "2018" into opened.txt.
        Dim opener As String = Scratch.MakeFile(Path.Combine(s.Bin, "http:", "standards.example", "Content/c3d/c3d-vrsn/18/18-what-new.htm"),
                                                "#!/bin/sh" & vbLf & "echo 2018 > """ & opened & """" & vbLf)
        Scratch.MakeExecutable(opener)
        s.ExtraEnvironment("PROBE_CLICK") = "btnWhatsNew"
        s.Probe()
        ' The notes opened are those of the checked version, 2018.
        Assert.Equal("2018", File.ReadAllText(opened).Trim())
    End Sub

    <Fact>
    Sub D10_InitializeMarkerRunsTheUninstallerFirst()
        Dim s As New Scratch
        s.InstallCivil3D(2018)
        s.SaveSettings(SETTINGS & "IsCivil3D2018|True")
        ' The updater shortcut on the desktop must be gone after the start.
        Dim shortcut As String = Scratch.MakeFile(Path.Combine(s.Home, "Desktop", "DalnoLio Civil 3D Updater.lnk"))
        ' The Initialize.txt marker in the downloads folder triggers the uninstaller at start.
        Scratch.MakeFile(s.Lit("C:\DalnoLio\Downloads\Initialize.txt"))
        Dim shown As Dictionary(Of String, String) = s.Probe()
        Assert.False(File.Exists(shortcut))
        ' The Uninstaller removed the saved choice before the Downloader read it.
        Assert.Equal("False,True", shown("ck2018"))
    End Sub
End Class
