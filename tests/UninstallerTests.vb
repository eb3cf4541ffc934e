''' <summary>The Uninstaller as it runs: its start (U1), -Silent (U2), -? (U3) and what it removes.</summary>
Public Class UninstallerTests
    ''' <summary>
    ''' Joined to bundle names by plain concatenation, so the trailing backslash is needed; Lit then
    ''' makes each whole path one literal file name in the working folder.
    ''' </summary>
    Private Const PLUGINS As String = "C:\ProgramData\Autodesk\ApplicationPlugins\"

    <Fact>
    Sub U1_StartWithoutSwitchRemovesDesktopShortcutAndExits()
        Dim s As New Scratch
        Dim shortcut As String = Scratch.MakeFile(Path.Combine(s.Home, "Desktop", "Civil 3D 2018 DalnoLio.lnk"))
        ' Mono names no common desktop folder, so the common desktop's shortcut is the working folder's.
        Dim commonShortcut As String = Scratch.MakeFile(Path.Combine(s.Work, "Civil 3D 2018 DalnoLio.lnk"))
        ' Run waits up to 60 seconds and throws a TimeoutException if the program is still
        ' running, so a start that stops at a box fails here rather than hanging.
        s.Run(Scratch.UNINSTALLER)
        Assert.Equal(0, s.LastExitCode)
        Assert.False(File.Exists(shortcut))
        Assert.False(File.Exists(commonShortcut))
    End Sub

    <Fact>
    Sub U2_SilentRemovesSettingsAndDownloadedFiles()
        Dim s As New Scratch
        ' Saved through the probe, which keeps settings the same way both programs do, under the
        ' scratch HOME.
        s.SaveSettings("DALNOLIO CIVIL 3D SETTINGS|Settings|IsCivil3D2018|True", Scratch.SETTINGS_2018 & "ftpPath|http://127.0.0.1/")
        Dim download As String = Scratch.MakeFile(Path.Combine(s.Lit("C:\DalnoLio\Downloads"), "WisDOTC3D2018.zip"))
        Dim standard As String = Scratch.MakeFile(Path.Combine(s.Lit("C:\DalnoLio\Stnd"), "old.txt"))
        s.Run(Scratch.UNINSTALLER, "-Silent")
        Assert.Equal(0, s.LastExitCode)
        Assert.False(File.Exists(download))
        Assert.False(File.Exists(standard))
        ' An empty string means the setting is gone, because the probe's --get prints an empty
        ' default and ReadSetting trims the output.
        Assert.Equal("", s.ReadSetting("DALNOLIO CIVIL 3D SETTINGS|Settings|IsCivil3D2018"))
        Assert.Equal("", s.ReadSetting(Scratch.SETTINGS_2018 & "ftpPath"))
    End Sub

    <Fact>
    Sub U3_UsageBoxThenClosesWithoutUninstalling()
        Dim s As New Scratch
        Dim shortcut As String = Scratch.MakeFile(Path.Combine(s.Home, "Desktop", "Civil 3D 2018 DalnoLio.lnk"))
        ' Start is used instead of Run because the usage box waits for a key; Run would only time
        ' out.
        Using running As Process = s.Start(Scratch.UNINSTALLER, "-?")
            ' The anchors match the exact title, and WaitForWindow gives up after 300 tries 100 ms
            ' apart, about 30 seconds.
            Dim box As String = WaitForWindow("^DalnoLio Civil 3D Uninstaller$")
            ' Checked while the box is still open, so nothing is removed before the box is
            ' answered.
            Assert.True(File.Exists(shortcut))
            PressKey(box, "Return")
            Assert.True(running.WaitForExit(30000))
        End Using
        Assert.True(File.Exists(shortcut))
    End Sub

    <Fact>
    Sub RemovesBundlesProfilesAndListedFilesOnly()
        Dim s As New Scratch
        Dim removed As New List(Of String)
        ' Each name gives two folders, the .bundle and the .disabled_bundle, so six plugin folders
        ' are expected to go.
        For Each bundle As String In {"DalnoLio2016B14", "DalnoLio2016A", "DalnoLio2018A"}
            removed.Add(s.Lit(PLUGINS & bundle & ".bundle"))
            removed.Add(s.Lit(PLUGINS & bundle & ".disabled_bundle"))
        Next
        removed.Add(Path.Combine(s.LocalAppData, "Autodesk\C3D 2016\enu\Support\Profiles\dalnolio2016-14"))
        removed.Add(Path.Combine(s.AppData, "Autodesk\C3D 2016\enu\Support\Profiles\2016wisdot"))
        removed.Add(Path.Combine(s.LocalAppData, "Autodesk\C3D 2018\enu\Support\Profiles\2018wisdot"))
        For Each folder As String In removed
            ' A file inside each folder means the assertion shows the whole tree was removed, not
            ' just an empty folder.
            Scratch.MakeFile(Path.Combine(folder, "Contents", "PackageContents.xml"))
        Next
        Dim looseFiles() As String = {
            Scratch.MakeFile(s.Lit("C:\ProgramData\Autodesk\C3D 2016\enu\Survey\DalnoLio-14.f2f_xdef")),
            Scratch.MakeFile(s.Lit("C:\Program Files\Autodesk\AutoCAD 2016\UserDataCache\Support\C3D.ico"))}
        ' Each kept path sits beside a removed one: another bundle, another profile and another
        ' survey file. This shows the program removes listed names only, not whole folders.
        Dim kept() As String = {
            Scratch.MakeFile(Path.Combine(s.Lit(PLUGINS & "Other.bundle"), "x")),
            Scratch.MakeFile(Path.Combine(s.LocalAppData, "Autodesk\C3D 2018\enu\Support\Profiles\mine", "x")),
            Scratch.MakeFile(s.Lit("C:\ProgramData\Autodesk\C3D 2016\enu\Survey\Mine.usr_set"))}
        s.Run(Scratch.UNINSTALLER, "-Uninstall", "-Silent")
        Assert.Equal(0, s.LastExitCode)
        ' The path is passed as the failure message, so a failure names the folder that remained.
        Assert.All(removed, Sub(folder) Assert.False(Directory.Exists(folder), folder))
        Assert.All(looseFiles, Sub(looseFile) Assert.False(File.Exists(looseFile), looseFile))
        Assert.All(kept, Sub(keptFile) Assert.True(File.Exists(keptFile), keptFile))
    End Sub

    <Fact>
    Sub DeleteFilesFromFolder_KeepsAnExcludedFolderTwoLevelsDown()
        Dim s As New Scratch
        ' The excluded folder is two levels below the folder passed in, and removed.txt is its
        ' sibling. The test therefore checks that the exclusion applies to nested folders and that
        ' it spares only that folder.
        Dim excluded As String = Path.Combine(s.Root, "Stnd", "C3D2018", "Keep")
        Dim kept As String = Scratch.MakeFile(Path.Combine(excluded, "kept.txt"))
        Dim removed As String = Scratch.MakeFile(Path.Combine(s.Root, "Stnd", "C3D2018", "removed.txt"))
        Using files As New RenlaTo.clsFilesAndFolders
            Assert.True(files.DeleteFilesFromFolder(Path.Combine(s.Root, "Stnd"), True, True, New List(Of String) From {excluded}))
        End Using
        Assert.True(File.Exists(kept))
        Assert.False(File.Exists(removed))
    End Sub

    <Fact>
    Sub Configuration2018_ReadsTheServerDateFromItsDefaultPath()
        ' Enter makes the scratch working folder current and resets the module state, so the N:\
        ' path below resolves as a literal file name there.
        Dim s As Scratch = InProcess.Enter()
        Scratch.MakeFile(s.Lit("N:\PDS\C3D\Stnd\c3d2018_Server\update2018.date"), ServerFolder.SERVER_DATE)
        Using config As New RenlaTo.clsDalnoLio_Civil3D2018_Configuration
            Assert.Equal(CDate(ServerFolder.SERVER_DATE), config.LatestUpdateServer)
        End Using
    End Sub

    <Fact>
    Sub CreateInstallScriptOld_QuotesAnIniPathWithSpaces()
        ' A new Scratch is used here only for a unique folder to write the script in.
        Dim script As String = Path.Combine(New Scratch().Root, "install.bat")
        Using scripts As New RenlaTo.clsScriptFile
            Assert.True(scripts.CreateInstallScriptOld(script, "dalnolio2016.c3d.msi", "C:\Users\Jo Smith\wiconfigswitch.ini"))
        End Using
        ' The ini path has a space, so it must keep its quotes in the copy line; the destination
        ' needs none.
        Assert.Contains("copy ""C:\Users\Jo Smith\wiconfigswitch.ini"" C:\ProgramData\", File.ReadAllText(script))
    End Sub
End Class
