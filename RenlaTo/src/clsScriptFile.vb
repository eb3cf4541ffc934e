''' <summary>
''' Writes small Windows command scripts and starts them as processes. The newer scripts create a
''' folder, copy a setup program there and run the copy with version and option flags, and the
''' server variants also copy a registry file and import it silently; older scripts install or
''' remove an MSI package or import a registry file. Each Create method overwrites its target file,
''' wraps the supplied paths in double quotes so that paths with spaces survive, and returns True
''' after closing the file. The class holds no state beyond its disposal flag, so a script written
''' by any Create method can be passed straight to RunScript.
''' </summary>
Public Class clsScriptFile
    Implements IDisposable

    'To detect redundant calls
    Private disposedValue As Boolean = False

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Returns False without starting anything when the file is missing. True only means the
    ''' process was started; it does not wait for the script or check its result. Without
    ''' AsMinimized the window style stays at its default.
    ''' </summary>
    Public Function RunScript(ByVal Filename As String, ByVal ArgList As String, ByVal AsMinimized As Boolean) As Boolean

        If IO.File.Exists(Filename) = False Then Return False

        Try
            Dim startInfo As New ProcessStartInfo
            With startInfo
                .Arguments = ArgList
                .FileName = Filename
                If AsMinimized = True Then
                    .WindowStyle = ProcessWindowStyle.Minimized
                End If
            End With

            Process.Start(startInfo)
            Return True

        Catch ex As Exception
            MsgBox("RunScript exception: " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The writer is created before the Try, so a file that cannot be opened throws to the caller
    ''' instead of showing a message. The script makes the folder, copies the setup program, copies
    ''' the registry file and imports it silently with regedit /s, then runs the copied program.
    ''' </summary>
    Public Function CreateInstallScriptServer(ByVal Filename As String, ByVal Pathname As String, ByVal SourceExeName As String, ByVal RunExeName As String, ByVal regFile As String, ByVal regFileRun As String, ByVal RemoveMaint As Boolean, ByVal isSilent As Boolean) As Boolean

        Dim sw As New IO.StreamWriter(Filename, False)
        Dim scriptArgs As String = " -Version=2018 -InstallType=Consultant"

        Try
            'create new directory to copy program files to - all users and local instance
            sw.WriteLine("mkdir " & Chr(34) & Pathname & Chr(34))

            'copy setup/update program to new location
            sw.WriteLine("copy " & Chr(34) & SourceExeName & Chr(34) & " " & Chr(34) & RunExeName & Chr(34))

            'copy reg file from client local app data to new location
            sw.WriteLine("copy " & Chr(34) & regFile & Chr(34) & " " & Chr(34) & regFileRun & Chr(34))
            sw.WriteLine("regedit /s " & Chr(34) & regFileRun & Chr(34))

            'run setup/update program with requested options
            If RemoveMaint = True Then scriptArgs = scriptArgs & " -RemoveMaint"
            ' Flags are appended in a fixed order: with both options set, the arguments end in
            ' -InstallType=Consultant -RemoveMaint -Silent.
            If isSilent = True Then scriptArgs = scriptArgs & " -Silent"
            sw.WriteLine(Chr(34) & RunExeName & Chr(34) & scriptArgs)

            sw.Close()
            Return True
        Catch ex As Exception
            MsgBox("CreateInstallScriptServer exception: " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes the same script as CreateInstallScriptServer, minus the registry copy and import
    ''' steps.
    ''' </summary>
    Public Function CreateInstallScript(ByVal Filename As String, ByVal Pathname As String, ByVal SourceExeName As String, ByVal RunExeName As String, ByVal RemoveMaint As Boolean, ByVal isSilent As Boolean) As Boolean

        Dim sw As New IO.StreamWriter(Filename, False)
        Dim scriptArgs As String = " -Version=2018 -InstallType=Consultant"

        Try
            'create new directory to copy program files to - all users and local instance
            sw.WriteLine("mkdir " & Chr(34) & Pathname & Chr(34))

            'copy setup/update program to new location
            sw.WriteLine("copy " & Chr(34) & SourceExeName & Chr(34) & " " & Chr(34) & RunExeName & Chr(34))

            'run setup/update program with requested options
            If RemoveMaint = True Then scriptArgs = scriptArgs & " -RemoveMaint"
            If isSilent = True Then scriptArgs = scriptArgs & " -Silent"
            sw.WriteLine(Chr(34) & RunExeName & Chr(34) & scriptArgs)

            sw.Close()
            Return True
        Catch ex As Exception
            MsgBox("CreateInstallScript exception: " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Identical to CreateInstallScriptServer except for the version value in the base arguments.
    ''' </summary>
    Public Function CreateInstallScript2016Server(ByVal Filename As String, ByVal Pathname As String, ByVal SourceExeName As String, ByVal RunExeName As String, ByVal regFile As String, ByVal regFileRun As String, ByVal RemoveMaint As Boolean, ByVal isSilent As Boolean) As Boolean

        Dim sw As New IO.StreamWriter(Filename, False)
        Dim scriptArgs As String = " -Version=2016 -InstallType=Consultant"

        Try
            'create new directory to copy program files to - all users and local instance
            sw.WriteLine("mkdir " & Chr(34) & Pathname & Chr(34))

            'copy setup/update program to new location
            sw.WriteLine("copy " & Chr(34) & SourceExeName & Chr(34) & " " & Chr(34) & RunExeName & Chr(34))

            'copy reg file from client local app data to new location
            sw.WriteLine("copy " & Chr(34) & regFile & Chr(34) & " " & Chr(34) & regFileRun & Chr(34))
            sw.WriteLine("regedit /s " & Chr(34) & regFileRun & Chr(34))

            'run setup/update program with requested options
            If RemoveMaint = True Then scriptArgs = scriptArgs & " -RemoveMaint"
            If isSilent = True Then scriptArgs = scriptArgs & " -Silent"
            sw.WriteLine(Chr(34) & RunExeName & Chr(34) & scriptArgs)

            sw.Close()
            Return True
        Catch ex As Exception
            MsgBox("CreateInstallScriptServer exception: " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Identical to CreateInstallScript except for the version value in the base arguments.
    ''' </summary>
    Public Function CreateInstallScript2016(ByVal Filename As String, ByVal Pathname As String, ByVal SourceExeName As String, ByVal RunExeName As String, ByVal RemoveMaint As Boolean, ByVal isSilent As Boolean) As Boolean

        Dim sw As New IO.StreamWriter(Filename, False)
        Dim scriptArgs As String = " -Version=2016 -InstallType=Consultant"

        Try
            'create new directory to copy program files to - all users and local instance
            sw.WriteLine("mkdir " & Chr(34) & Pathname & Chr(34))

            'copy setup/update program to new location
            sw.WriteLine("copy " & Chr(34) & SourceExeName & Chr(34) & " " & Chr(34) & RunExeName & Chr(34))

            'run setup/update program with requested options
            If RemoveMaint = True Then scriptArgs = scriptArgs & " -RemoveMaint"
            If isSilent = True Then scriptArgs = scriptArgs & " -Silent"
            sw.WriteLine(Chr(34) & RunExeName & Chr(34) & scriptArgs)

            sw.Close()
            Return True
        Catch ex As Exception
            MsgBox("CreateInstallScript exception: " & ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes a fixed four-step script: a quiet MSI install with fixed properties, creation of a
    ''' fixed folder, a copy of the ini file into it under a fixed name, and a run of a fixed
    ''' maintenance program with an install flag. It shows no message on failure.
    ''' </summary>
    Public Function CreateInstallScriptOld(ByVal filename As String, ByVal msiFile As String, ByVal iniFile As String) As Boolean
        Dim sw As New IO.StreamWriter(filename, False)
        Try
            sw.WriteLine("msiexec.exe /qn /i " & Chr(34) & msiFile & Chr(34) & " ALLUSERS=1 CHECKBOXA1=0 CHECKBOXA2=1")
            sw.WriteLine("mkdir C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.bundle\Contents\Resources")
            sw.WriteLine("copy " & Chr(34) & iniFile & Chr(34) & " C:\ProgramData\Autodesk\ApplicationPlugins\DalnoLio2016A.bundle\Contents\Resources\wiconfigswitch.ini")
            sw.WriteLine(Chr(34) & "C:\Program Files (x86)\DalnoLio\DalnoLio Maintenance\DalnoLioMaintenance.exe" & Chr(34) & " -InstallDalnoLio")
            sw.Close()
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs a fixed removal program first and then uninstalls the MSI quietly with msiexec /x, so
    ''' the package is still installed while that program runs.
    ''' </summary>
    Public Function CreateRemoveScript(ByVal filename As String, ByVal msiFile As String) As Boolean


        Dim sw As New IO.StreamWriter(filename, False)
        Try
            sw.WriteLine(Chr(34) & "C:\Program Files (x86)\DalnoLio\DalnoLio Maintenance\DalnoLioRemove.exe" & Chr(34))
            sw.WriteLine("msiexec.exe /qn /x " & Chr(34) & msiFile & Chr(34))
            sw.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes a single line that imports the registry file silently.
    ''' </summary>
    Public Function CreatePatchScript(ByVal Filename As String, ByVal regFile As String) As Boolean

        Dim sw As New IO.StreamWriter(Filename, False)

        Try
            'import reg file
            sw.WriteLine("regedit /s " & Chr(34) & regFile & Chr(34))

            sw.Close()
            Return True
        Catch ex As Exception
            MsgBox("CreatePatchScript exception: " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Nothing is held, so disposal only sets the flag.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() _
        Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
    End Sub


End Class
