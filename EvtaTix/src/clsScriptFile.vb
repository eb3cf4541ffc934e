''' <summary>
''' Writes small Windows batch scripts and starts files as new processes. CreateInstallScript builds
''' a script that recreates a target folder, copies into it every file in the folder named by
''' APP_UNZIP_PATH, optionally copies up to two registry files, and then launches a program.
''' CreateRemoveScript writes a two-line script and CreatePatchScript a one-line script. RunScript
''' starts such a file, optionally hidden and optionally waiting for it to end. The class holds no
''' state of its own, so Dispose only sets its flag.
''' </summary>
Public Class clsScriptFile
    Implements IDisposable

    ''' <summary>
    ''' Returns False at once for a missing file, and shows any start failure in a message box
    ''' before returning False. With WaitForCompletion set, the caller blocks until the process
    ''' exits, and the exit code is not read.
    ''' </summary>
    Public Function RunScript(Filename As String, ArgList As String, AsMinimized As Boolean, Optional WaitForCompletion As Boolean = False) As Boolean
        If Not System.IO.File.Exists(Filename) Then Return False
        Try
            Dim psi As New System.Diagnostics.ProcessStartInfo
            With psi
                .Arguments = ArgList
                .FileName = Filename
                ' AsMinimized maps to Hidden, so no window is shown at all rather than a minimized
                ' one.
                If AsMinimized Then .WindowStyle = ProcessWindowStyle.Hidden
            End With

            Dim myProcess As System.Diagnostics.Process

            myProcess = System.Diagnostics.Process.Start(psi)
            If WaitForCompletion Then myProcess.WaitForExit()

            Return True
        Catch ex As Exception
            MsgBox("RunScript exception: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function CreateInstallScript(Filename As String, Pathname As String, SourceExeName As String, RunExeName As String, strArgs As String, Optional regFile2016 As String = "", Optional regFileRun2016 As String = "", Optional regFile2018 As String = "", Optional regFileRun2018 As String = "") As Boolean
        ' The writer is opened before the Try with append set to False, so an existing script is
        ' replaced, and a failure to open it reaches the caller instead of the message box.
        Dim mySW As New System.IO.StreamWriter(Filename, False)

        Try
            Dim strPath, strFilename As String

            ' rmdir /S /Q deletes the target folder and everything in it without prompting, so
            ' files left by an earlier install are gone before the copies run. Each path is
            ' wrapped in quotes by Chr(34), so paths with spaces work.
            mySW.WriteLine("rmdir /S /Q " & Chr(34) & Pathname & Chr(34))
            mySW.WriteLine("mkdir " & Chr(34) & Pathname & Chr(34))
            ' The file list is read when the script is written, not when it runs. Only top-level
            ' files are copied, because GetFiles without a search option does not recurse.
            For Each strFile As String In System.IO.Directory.GetFiles(APP_UNZIP_PATH)
                strFilename = System.IO.Path.GetFileName(strFile)
                strPath = System.IO.Path.Combine(Pathname, strFilename)
                mySW.WriteLine("copy " & Chr(34) & strFile & Chr(34) & " " & Chr(34) & strPath & Chr(34))
            Next

            '--- Added extra copy and regedit command
            If regFile2016.Length > 0 And regFileRun2016.Length > 0 Then
                ' A pair is written only when both of its names are non-empty.
                mySW.WriteLine("copy " & Chr(34) & regFile2016 & Chr(34) & " " & Chr(34) & regFileRun2016 & Chr(34))
                ' The regedit command sits behind REM, so the script records it but does not run
                ' it.
                mySW.WriteLine("REM regedit /s " & Chr(34) & regFileRun2016 & Chr(34))
            End If
            '--- End of add regedit command IF

            '--- Added extra copy and regedit command
            If regFile2018.Length > 0 And regFileRun2018.Length > 0 Then
                mySW.WriteLine("copy " & Chr(34) & regFile2018 & Chr(34) & " " & Chr(34) & regFileRun2018 & Chr(34))
                mySW.WriteLine("REM regedit /s " & Chr(34) & regFileRun2018 & Chr(34))
            End If
            '--- End of add regedit command IF

            mySW.WriteLine(Chr(34) & RunExeName & Chr(34) & strArgs)

            mySW.Close()

            Return True
        Catch ex As Exception
            mySW.Close()
            MsgBox("CreateInstallScriptServer exception: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function CreateRemoveScript(filename As String, msiFile As String) As Boolean
        ' Writes a launch of a fixed uninstaller path followed by a quiet msiexec removal: /x
        ' uninstalls the given package and /qn shows no user interface.
        Dim mySW As New System.IO.StreamWriter(filename, False)

        Try
            mySW.WriteLine(Chr(34) & "C:\Program Files (x86)\DalnoLio\DalnoLio Maintenance\DalnoLioRemove.exe" & Chr(34))
            mySW.WriteLine("msiexec.exe /qn /x " & Chr(34) & msiFile & Chr(34))
            mySW.Close()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CreatePatchScript(Filename As String, regFile As String) As Boolean
        Dim mySW As New System.IO.StreamWriter(Filename, False)

        Try
            ' regedit /s imports the registry file without a confirmation prompt.
            mySW.WriteLine("regedit /s " & Chr(34) & regFile & Chr(34))

            mySW.Close()

            Return True
        Catch ex As Exception
            MsgBox("CreatePatchScript exception: " & ex.Message)
            Return False
        End Try
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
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
