Imports System.Net
Imports System.Net.Sockets
Imports Ionic.Zip

' The programs share the registry, the working folder and the module state, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Scratch folders for one run: home, temp, roaming and local app data, a folder put first on PATH,
''' and the working folder, where each "C:\..." path of the code is one literal file name.
''' </summary>
Public Class Scratch
    Public Const DOWNLOADER As String = "DalnoLio Civil 3D Downloader.exe"
    Public Const UNINSTALLER As String = "DalnoLio Civil 3D Uninstaller.exe"
    Public Const PROBE_EXE As String = "DalnoLio.Tests.exe"
    Public Const SETTINGS_2018 As String = "DalnoLio Civil 3D Downloader|Settings 2018|"

    Public ReadOnly Root, Home, Temp, AppData, LocalAppData, Work, Bin As String
    ''' <summary>Extra environment for the next runs, such as PROBE_CLICK.</summary>
    Public ReadOnly ExtraEnvironment As New Dictionary(Of String, String)
    ''' <summary>Runs the programs as the unprivileged user "nobody".</summary>
    Public AsNobody As Boolean
    ''' <summary>The Mono that runs the programs.</summary>
    Public Host As String = "mono"

    Public Sub New()
        Root = Path.Combine(Path.GetTempPath(), "dalnolio-" & Guid.NewGuid().ToString("N"))
        Home = Folder("home") : Temp = Folder("tmp") : AppData = Folder("appdata")
        LocalAppData = Folder("local") : Work = Folder("work") : Bin = Folder("bin")
        Directory.CreateDirectory(Path.Combine(Home, "Desktop"))
    End Sub

    Public Function Folder(name As String) As String
        Return Directory.CreateDirectory(Path.Combine(Root, name)).FullName
    End Function

    ''' <summary>The literal file name that a "C:\..." path of the code is in the working folder.</summary>
    Public Function Lit(windowsPath As String) As String
        Return Path.Combine(Work, windowsPath)
    End Function

    ''' <summary>Makes the file, and its folders, and returns its path.</summary>
    Public Shared Function MakeFile(filePath As String, Optional text As String = "x") As String
        Directory.CreateDirectory(Path.GetDirectoryName(filePath))
        File.WriteAllText(filePath, text)
        Return filePath
    End Function

    ''' <summary>Civil 3D of that year counts as installed: the code looks for its acad.exe.</summary>
    Public Sub InstallCivil3D(year As Integer)
        MakeFile(Lit("C:\Program Files\Autodesk\AutoCAD " & year & "\acad.exe"))
    End Sub

    ''' <summary>The updater that the install script copies, where the apps zip puts it.</summary>
    Public Sub PlaceUpdater()
        MakeFile(Path.Combine(Lit("C:\DalnoLio\Downloads\C3D Apps\Apps"), "DalnoLio Civil 3D Updater.exe"))
    End Sub

    Public Shared Sub MakeExecutable(filePath As String)
        Process.Start("chmod", "+x """ & filePath & """").WaitForExit()
    End Sub

    ''' <summary>
    ''' A .bat cannot be run here, so the install script is made beforehand as an executable file:
    ''' the program rewrites it in place and its start then goes through.
    ''' </summary>
    Public Shared Sub PrepareScript(scriptPath As String)
        MakeExecutable(MakeFile(scriptPath, ""))
    End Sub

    ''' <summary>
    ''' Civil 3D 2018 installed, the updater in place, and the saved server folder and extract folder
    ''' pointing at the server and at a scratch folder, where the install script is made ready.
    ''' </summary>
    Public Function PrepareDeploy(ftpPath As String, Optional saveExtractPath As Boolean = True) As String
        InstallCivil3D(2018)
        PlaceUpdater()
        Dim extract As String = Folder("extract")
        PrepareScript(Path.Combine(extract, "DalnoLio_C3D_2018_Install.bat"))
        SaveSettings(SETTINGS_2018 & "ftpPath|" & ftpPath,
                     SETTINGS_2018 & "ExtractPath|" & If(saveExtractPath, extract, "C:\DalnoLio\Downloads\C3D 2018"))
        Return extract
    End Function

    Public Function Start(program As String, ParamArray args() As String) As Process
        Dim programPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, program)
        Dim command As String = Host
        Dim arguments As String = Quote(programPath) & " " & String.Join(" ", args.Select(AddressOf Quote))
        If AsNobody Then
            ' nobody may not read the display's key where it is, so it gets a copy.
            Dim displayKey As String = System.Environment.GetEnvironmentVariable("XAUTHORITY")
            If File.Exists(displayKey) Then
                ExtraEnvironment("XAUTHORITY") = Path.Combine(Root, "Xauthority")
                File.Copy(displayKey, ExtraEnvironment("XAUTHORITY"), True)
            End If
            Process.Start("chmod", "-R a+rwx """ & Root & """").WaitForExit()
            arguments = "--reuid=65534 --regid=65534 --clear-groups " & Quote(Host) & " " & arguments
            command = "setpriv"
        End If
        Dim info As New ProcessStartInfo(command, arguments) With {
            .UseShellExecute = False, .WorkingDirectory = Work, .RedirectStandardOutput = True}
        With info.EnvironmentVariables
            .Item("HOME") = Home
            .Item("TEMP") = Temp
            .Item("APPDATA") = AppData
            .Item("LOCALAPPDATA") = LocalAppData
            .Item("USERNAME") = "tester"
            .Item("PATH") = Bin & ":" & .Item("PATH")
            For Each pair As KeyValuePair(Of String, String) In ExtraEnvironment
                .Item(pair.Key) = pair.Value
            Next
        End With
        Return Process.Start(info)
    End Function

    ''' <summary>Runs the program to its end and returns its standard output; fails when it is still running at the limit.</summary>
    Public Function Run(program As String, ParamArray args() As String) As String
        Using running As Process = Start(program, args)
            Dim output As Threading.Tasks.Task(Of String) = running.StandardOutput.ReadToEndAsync()
            If Not running.WaitForExit(60000) Then
                running.Kill()
                Throw New TimeoutException(program & " " & String.Join(" ", args) & " did not end")
            End If
            LastExitCode = running.ExitCode
            Return output.Result
        End Using
    End Function

    Public LastExitCode As Integer

    ''' <summary>Runs the Downloader in the probe and returns what its window shows, by name.</summary>
    Public Function Probe(ParamArray args() As String) As Dictionary(Of String, String)
        Dim shown As New Dictionary(Of String, String)
        For Each line As String In Run(PROBE_EXE, args).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim equals As Integer = line.IndexOf("="c)
            If equals > 0 Then shown(line.Substring(0, equals)) = line.Substring(equals + 1)
        Next
        Return shown
    End Function

    Public Sub SaveSettings(ParamArray settings() As String)
        Run(PROBE_EXE, {"--save"}.Concat(settings).ToArray())
    End Sub

    Public Function ReadSetting(setting As String) As String
        Return Run(PROBE_EXE, "--get", setting).Trim()
    End Function

    Private Shared Function Quote(text As String) As String
        Return """" & text.Replace("""", "\""") & """"
    End Function
End Class

''' <summary>The folder on the standards server: the standards and apps zips and the date file.</summary>
Public Module ServerFolder
    Public Const SERVER_DATE As String = "12/01/2026"

    ''' <summary>
    ''' The scratch's server folder with the 2018 standards zip (a Stnd folder with one file), the
    ''' apps zip (Apps with the updater) and the date file.
    ''' </summary>
    Public Function StandardsFolder(s As Scratch) As String
        Dim folder As String = s.Folder("server")
        Using zip As New ZipFile
            zip.AddEntry("Stnd/readme.txt", "standards 2018")
            zip.Save(Path.Combine(folder, "WisDOTC3D2018.zip"))
        End Using
        Using zip As New ZipFile
            zip.AddEntry("Apps/DalnoLio Civil 3D Updater.exe", "updater")
            zip.Save(Path.Combine(folder, "wisdotapps.zip"))
        End Using
        File.WriteAllText(Path.Combine(folder, "update2018.txt"), SERVER_DATE & vbCrLf)
        Return folder
    End Function

    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function
End Module

''' <summary>An HTTP server on 127.0.0.1 that serves a folder and keeps the paths asked for.</summary>
Public Class HttpFolderServer
    Implements IDisposable
    Public ReadOnly Url As String
    Public ReadOnly Requests As New List(Of String)
    Private ReadOnly listener As New HttpListener

    Public Sub New(folder As String)
        Url = "http://127.0.0.1:" & FreePort() & "/"
        listener.Prefixes.Add(Url)
        listener.Start()
        Dim serve As New Threading.Thread(
            Sub()
                While listener.IsListening
                    Try
                        Dim context As HttpListenerContext = listener.GetContext()
                        Dim name As String = context.Request.Url.AbsolutePath.TrimStart("/"c)
                        SyncLock Requests
                            Requests.Add(name)
                        End SyncLock
                        Dim filePath As String = Path.Combine(folder, name)
                        If File.Exists(filePath) Then
                            Dim body() As Byte = File.ReadAllBytes(filePath)
                            context.Response.OutputStream.Write(body, 0, body.Length)
                        Else
                            context.Response.StatusCode = 404
                        End If
                        context.Response.Close()
                    Catch
                    End Try
                End While
            End Sub) With {.IsBackground = True}
        serve.Start()
    End Sub

    Public Function WasAsked(name As String) As Boolean
        SyncLock Requests
            Return Requests.Contains(name)
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub
End Class

''' <summary>An anonymous FTP server on 127.0.0.1 for a folder: Debian's python3-pyftpdlib.</summary>
Public Class FtpFolderServer
    Implements IDisposable
    Public ReadOnly Url As String
    Private ReadOnly server As Process

    Public Sub New(folder As String)
        Dim port As Integer = FreePort()
        Url = "ftp://127.0.0.1:" & port & "/"
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & port & " -d """ & folder & """") With {.UseShellExecute = False, .RedirectStandardError = True})
        server.BeginErrorReadLine()
        For tries As Integer = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", port)
                    Exit For
                End Using
            Catch
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.Dispose()
    End Sub
End Class

''' <summary>Points this test process at a new scratch, for the tests that drive the code here.</summary>
Public Module InProcess
    Public Function Enter() As Scratch
        Dim scratch As New Scratch
        Environment.SetEnvironmentVariable("TEMP", scratch.Temp)
        Environment.SetEnvironmentVariable("APPDATA", scratch.AppData)
        Environment.SetEnvironmentVariable("LOCALAPPDATA", scratch.LocalAppData)
        Environment.SetEnvironmentVariable("USERNAME", "tester")
        Directory.SetCurrentDirectory(scratch.Work)
        EvtaTix.modMain.ResetAll()
        EvtaTix.modMain.myDialogs = New EvtaTix.clsFormDialogs
        EvtaTix.modMain.myLabel = New Label
        EvtaTix.modMain.mypBar = New ProgressBar
        Return scratch
    End Function
End Module

''' <summary>The virtual display's windows, through xdotool: for the boxes that stop a run.</summary>
Public Module Display
    ''' <summary>Waits for a window whose title matches the pattern, and returns its id.</summary>
    Public Function WaitForWindow(titlePattern As String) As String
        For tries As Integer = 1 To 300
            Dim found As String = Xdotool("search --onlyvisible --name """ & titlePattern & """").Trim()
            If found.Length > 0 Then Return found.Split(CChar(vbLf))(0)
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException("No window " & titlePattern)
    End Function

    Public Function Xdotool(arguments As String) As String
        Using xdo As Process = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output As String = xdo.StandardOutput.ReadToEnd()
            xdo.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>Focuses the window and presses the key, as a person answering the box would.</summary>
    Public Sub PressKey(window As String, key As String)
        Xdotool("windowfocus --sync " & window)
        Xdotool("key " & key)
    End Sub
End Module
