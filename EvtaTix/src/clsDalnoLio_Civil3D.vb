''' <summary>
''' Finds, launches, detects and stops a desktop CAD program and a companion storm-sewer program,
''' choosing among fixed install paths and launch-argument strings for the years 2014, 2016 and
''' 2018. Every method works on one private structure, myC3D, which holds the executable path, the
''' argument string, the version year and the storm-sewer path. The constructor fills it from saved
''' per-user settings through GetDefaultVersion. SetCivil3DVersion or the properties can then change
''' it, and SetDefaultVersion writes it back. Running copies are found by process name, and their
''' version is told apart by whether the year appears in the main module's file path.
''' </summary>
Public Class clsDalnoLio_Civil3D
    Public Sub New()
        GetDefaultVersion()
    End Sub
    Public Const DALNOLIO_CIVIL3D_SETTINGS As String = "DALNOLIO CIVIL 3D SETTINGS"
    ''' <summary>
    ''' Process names carry no ".exe" extension, so both GetProcessesByName and the ProcessName
    ''' comparisons below match this bare name.
    ''' </summary>
    Private Const ACAD_EXE_NAME As String = "acad"
    Private Const SSA_EXE_NAME As String = "StormSanitary"

    Public Const C3D_PATH_2014 As String _
       = "C:\Program Files\Autodesk\Autodesk AutoCAD Civil 3D 2014\acad.exe"
    Public Const SSA_PATH_2014 As String _
          = ""

    Public Const C3D_PATH_2016 As String _
       = "C:\Program Files\Autodesk\AutoCAD 2016\acad.exe"
    Public Const SSA_PATH_2016 As String _
          = "C:\Program Files (x86)\Autodesk\SSA 2016\StormSanitary.exe"

    Public Const C3D_PATH_2018 As String _
      = "C:\Program Files\Autodesk\AutoCAD 2018\acad.exe"

    Public Const SSA_PATH_2018 As String _
      = "C:\Program Files (x86)\Autodesk\SSA 2018\StormSanitary.exe"

    ''' <summary>
    ''' Each argument string names its profile between &lt;&lt; and &gt;&gt;, and the ProfileID
    ''' getter searches for those markers to recover the enum value.
    ''' </summary>
    Public Const C3D_IMPERIAL_PROFILE_2014 As String _
       = "/ld ""C:\Program Files\Autodesk\Autodesk AutoCAD Civil 3D 2014\AecBase.dbx"" /p ""<<C3D_Imperial>>"""

    Public Const C3D_IMPERIAL_PROFILE_2016 As String _
     = "/ld ""C:\Program Files\Autodesk\AutoCAD 2016\\AecBase.dbx"" /p ""<<C3D_Imperial>>"" /product ""C3D"""

    Public Const C3D_IMPERIAL_PROFILE_2018 As String _
      = "/ld ""C:\Program Files\Autodesk\AutoCAD 2018\\AecBase.dbx"" /p ""<<C3D_Imperial>>"" /product ""C3D"" /language ""en-US"""

    Public Const C3D_METRIC_PROFILE_2014 As String _
        = "/ld ""C:\Program Files\Autodesk\Autodesk AutoCAD Civil 3D 2014\AecBase.dbx"" /p ""<<C3D_Metric>>"""

    Public Const C3D_METRIC_PROFILE_2016 As String _
        = "/ld ""C:\Program Files\Autodesk\AutoCAD 2016\\AecBase.dbx"" /p ""<<C3D_Metric>>"" /product ""C3D"""

    Public Const C3D_METRIC_PROFILE_2018 As String _
        = "/ld ""C:\Program Files\Autodesk\AutoCAD 2018\\AecBase.dbx"" /p ""<<C3D_Metric>>"" /product ""C3D"" /language ""en-US"""

    Public Const C3D_DALNOLIO_PROFILE_2014 As String _
       = "/ld ""C:\Program Files\Autodesk\Autodesk AutoCAD Civil 3D 2014\AecBase.dbx"" /p ""<<DalnoLio>>"""

    Public Const C3D_DALNOLIO_PROFILE_2016 As String _
         = "/ld ""C:\Program Files\Autodesk\AutoCAD 2016\\AecBase.dbx"" /p ""<<DalnoLio>>"" /product ""C3D"""

    Public Const C3D_DALNOLIO_PROFILE_2018 As String _
        = "/ld ""C:\Program Files\Autodesk\AutoCAD 2018\\AecBase.dbx"" /p ""<<DalnoLio>>"" /product ""C3D"" /language ""en-US"""

    ''' <summary>
    ''' Each value selects one of the three argument-string constants for the current year in the
    ''' SetProfile_ helpers.
    ''' </summary>
    Public Enum Civil3DProfile
        Imperial
        Metric
        DalnoLio
    End Enum

    ''' <summary>
    ''' Path and Profile are passed to Process.Start, VersionYear drives process matching and the
    ''' app-data folder names, and StormSanitaryPath is used only by StartSSA.
    ''' </summary>
    Private Structure Civil3DParameters
        Dim Path As String
        Dim Profile As String
        Dim VersionYear As Integer
        Dim StormSanitaryPath As String

    End Structure

    ''' <summary>
    ''' VersionYear 0 marks an unknown version, as set by SetCivil3DVersion for an unlisted year,
    ''' and makes StopCivil3D kill every instance.
    ''' </summary>
    Private myC3D As Civil3DParameters

    Public Function IsCivil3DRunning() As Boolean
        Try
            ' GetProcessesByName returns an empty array when nothing matches, and any exception is
            ' reported as not running.
            Return Process.GetProcessesByName(ACAD_EXE_NAME).Length > 0
        Catch
            Return False
        End Try
    End Function

    Public Function IsSSARunning() As Boolean
        Try
            Return Process.GetProcessesByName(SSA_EXE_NAME).Length > 0
        Catch
            Return False
        End Try
    End Function

    Private Function GetActiveCivil3DPaths() As List(Of String)
        Dim results As New List(Of String)
        ' The early return skips enumerating every process on the machine when no instance exists.
        If Not IsCivil3DRunning() Then Return results

        For Each p As Process In Process.GetProcesses()
            If p.ProcessName = ACAD_EXE_NAME Then
                Try
                    ' Modules(0) is the main module, so FileName gives the executable's full path.
                    ' The first process whose modules can't be read ends the scan, and only the
                    ' paths gathered up to then are returned.
                    results.Add(p.Modules(0).FileName)
                Catch ex As Exception
                    Return results
                End Try
            End If
        Next p

        Return results

    End Function

    ''' <summary>
    ''' True if any running instance's path contains "2018". For example, an instance started from
    ''' C3D_PATH_2018 matches, while one from C3D_PATH_2016 does not, because InStr returns 0 when
    ''' the text is absent.
    ''' </summary>
    Public Function IsCivil3D2018Running() As Boolean
        Dim c3dPaths As List(Of String) = GetActiveCivil3DPaths()
        For Each c3dpath In c3dPaths
            If InStr(c3dpath, "2018") > 0 Then
                Return True
            End If
        Next c3dpath

        Return False
    End Function
    ''' <summary>
    ''' Same test as IsCivil3D2018Running with the text "2016".
    ''' </summary>
    Public Function IsCivil3D2016Running() As Boolean
        Dim c3dPaths As List(Of String) = GetActiveCivil3DPaths()
        For Each c3dpath In c3dPaths
            If InStr(c3dpath, "2016") > 0 Then
                Return True
            End If
        Next c3dpath

        Return False
    End Function

    ''' <summary>
    ''' Same test with the text "2014".
    ''' </summary>
    Public Function IsCivil3D2014Running() As Boolean
        Dim c3dPaths As List(Of String) = GetActiveCivil3DPaths()
        For Each c3dpath In c3dPaths
            If InStr(c3dpath, "2014") > 0 Then
                Return True
            End If
        Next c3dpath

        Return False
    End Function

    Public Function StartSSA() As Boolean
        ' The existence check makes a missing install return False without reaching Process.Start.
        If Not IO.File.Exists(myC3D.StormSanitaryPath) Then Return False
        Try
            Dim runSSa As New ProcessStartInfo With {
                .FileName = myC3D.StormSanitaryPath,
                .WindowStyle = ProcessWindowStyle.Minimized}

            ' Returns as soon as the process is started and does not wait for it to finish
            ' loading.
            Call Process.Start(runSSa)
            Return True
        Catch
            Return False
        End Try

    End Function

    Public Function StartCivil3D(ByVal dwgFilename As String) As Boolean
        ' Only the executable in myC3D.Path is checked, so the arguments and year are whatever the
        ' last setup call left.
        If Not IsCivil3DInstalled() Then Return False

        Dim runC3D As String
        ' A drawing is added after the profile arguments only when the file exists. Otherwise the
        ' program starts with the profile arguments alone.
        If IO.File.Exists(dwgFilename) Then
            runC3D = myC3D.Profile + " """ & dwgFilename & ""
        Else
            runC3D = myC3D.Profile
        End If

        Try
            Call Process.Start(myC3D.Path, runC3D)
            Return True
        Catch
            Return False

        End Try
    End Function

    Public Function StopSSA() As Boolean
        ' Having nothing running counts as success.
        If Not IsSSARunning() Then Return True

        For Each p As Process In Process.GetProcesses
            If p.ProcessName = SSA_EXE_NAME Then
                Try
                    ' Kill ends the process at once. The first failed kill returns False and
                    ' leaves any later instances running.
                    p.Kill()
                Catch ex As Exception
                    Return False
                End Try
            End If
        Next p
        Return True
    End Function

    Public Function StopCivil3D() As Boolean

        Dim stopThis As Boolean = False
        Dim curPath As String

        If Not IsCivil3DRunning() Then Return True

        For Each p As Process In Process.GetProcesses()
            If p.ProcessName = ACAD_EXE_NAME Then
                Try
                    ' If an instance's path can't be read, the method returns False before the
                    ' remaining processes are looked at.
                    curPath = p.Modules(0).FileName
                Catch ex As Exception
                    Return False
                End Try
                stopThis = False

                ' Year 0 kills every instance, and a known year kills only paths that contain it.
                ' For example, with VersionYear 2016 and instances under the 2016 and 2018
                ' folders, only the 2016 one is killed. Any other year kills nothing and still
                ' returns True.
                Select Case myC3D.VersionYear
                    Case 0
                        stopThis = True
                    Case 2018
                        If InStr(curPath, "2018") > 0 Then
                            stopThis = True
                        End If
                    Case 2016
                        If InStr(curPath, "2016") > 0 Then
                            stopThis = True
                        End If
                    Case 2014
                        If InStr(curPath, "2014") > 0 Then
                            stopThis = True
                        End If
                End Select

                If stopThis Then
                    Try
                        p.Kill()
                    Catch ex As Exception
                        Return False
                    End Try
                End If

            End If
        Next

        Return True

    End Function

    Private Sub SetProfile_2018(ByVal C3DProfile As Civil3DProfile)

        Select Case C3DProfile
            Case Civil3DProfile.Imperial
                myC3D.Profile = C3D_IMPERIAL_PROFILE_2018

            Case Civil3DProfile.Metric
                myC3D.Profile = C3D_METRIC_PROFILE_2018

            Case Civil3DProfile.DalnoLio
                myC3D.Profile = C3D_DALNOLIO_PROFILE_2018

            ' The enum has three members, but an integer cast to Civil3DProfile can hold other
            ' values, and those clear the profile.
            Case Else
                myC3D.Profile = ""

        End Select

    End Sub
    Private Sub SetProfile_2016(ByVal C3DProfile As Civil3DProfile)

        Select Case C3DProfile
            Case Civil3DProfile.Imperial
                myC3D.Profile = C3D_IMPERIAL_PROFILE_2016

            Case Civil3DProfile.Metric
                myC3D.Profile = C3D_METRIC_PROFILE_2016

            Case Civil3DProfile.DalnoLio
                myC3D.Profile = C3D_DALNOLIO_PROFILE_2016

            Case Else
                myC3D.Profile = ""

        End Select

    End Sub

    Private Sub SetProfile_2014(ByVal C3DProfile As Civil3DProfile)
        Select Case C3DProfile
            Case Civil3DProfile.Imperial
                myC3D.Profile = C3D_IMPERIAL_PROFILE_2014

            Case Civil3DProfile.Metric
                myC3D.Profile = C3D_METRIC_PROFILE_2014

            Case Civil3DProfile.DalnoLio
                myC3D.Profile = C3D_DALNOLIO_PROFILE_2014

            Case Else
                myC3D.Profile = ""

        End Select

    End Sub

    ''' <summary>
    ''' The path, arguments, year and storm-sewer path are set together, so the instance stays
    ''' consistent for StartCivil3D, StartSSA and StopCivil3D. The SetProfile_ helpers write
    ''' myC3D.Profile directly inside the With block.
    ''' </summary>
    Public Sub SetCivil3DVersion(ByVal VersionYear As Integer, ByVal C3DProfile As Civil3DProfile)
        Select Case VersionYear
            Case 2018
                With myC3D
                    .Path = C3D_PATH_2018
                    SetProfile_2018(C3DProfile)
                    .VersionYear = VersionYear
                    .StormSanitaryPath = SSA_PATH_2018
                End With
            Case 2016

                With myC3D
                    .Path = C3D_PATH_2016
                    SetProfile_2016(C3DProfile)
                    .VersionYear = VersionYear
                    .StormSanitaryPath = SSA_PATH_2016
                End With

            Case 2014
                With myC3D
                    .Path = C3D_PATH_2014
                    SetProfile_2014(C3DProfile)
                    .VersionYear = VersionYear
                    .StormSanitaryPath = SSA_PATH_2014
                End With
            ' An unlisted year clears every field and sets the year to 0. IsCivil3DInstalled and
            ' SetDefaultVersion then reject the configuration.
            Case Else
                With myC3D
                    .Path = ""
                    .Profile = ""
                    .VersionYear = 0
                    .StormSanitaryPath = ""
                End With
        End Select
    End Sub

    Public Function IsCivil3DInstalled() As Boolean
        ' Only the executable file is checked, not the profile or the storm-sewer program.
        Return IO.File.Exists(myC3D.Path)
    End Function

    Public Function IsCivil3DInitialized() As Boolean

        ' The folder is "Autodesk\C3D <year>" under local app data, and the same under roaming app
        ' data, e.g. "Autodesk\C3D 2018" for year 2018.
        Dim localCivil3DFolders As String = IO.Path.Combine(Environ("LOCALAPPDATA"), "Autodesk\C3D " & myC3D.VersionYear.ToString)

        Dim appdataCivil3DFolders As String = IO.Path.Combine(Environ("APPDATA"), "Autodesk\C3D " & myC3D.VersionYear.ToString)

        ' Both folders must exist. The non-short-circuit And evaluates both checks either way.
        Return IO.Directory.Exists(localCivil3DFolders) And IO.Directory.Exists(appdataCivil3DFolders)

    End Function

    Public Function RemoveCivil3DUserAppDataFolders() As Boolean


        Dim localCivil3DFolders As String = IO.Path.Combine(Environ("LOCALAPPDATA"), "Autodesk\C3D " & myC3D.VersionYear.ToString)

        Dim appdataCivil3DFolders As String = IO.Path.Combine(Environ("APPDATA"), "Autodesk\C3D " & myC3D.VersionYear.ToString)

        Try
            ' The local folder is deleted first. If it is missing or locked, Directory.Delete
            ' throws, the roaming folder is left untouched, and the method returns False.
            IO.Directory.Delete(localCivil3DFolders, True)
            IO.Directory.Delete(appdataCivil3DFolders, True)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads from the per-user Visual Basic settings store under the application title, and missing
    ''' keys fall back to 2018 imperial. The storm-sewer path follows the saved Version. A
    ''' non-numeric saved Version makes CInt throw and returns False, leaving the Path and Profile
    ''' already read in place.
    ''' </summary>
    Public Function GetDefaultVersion() As Boolean

        Try
            myC3D.Path = GetSetting(My.Application.Info.Title, "Civil 3D Settings", "Path", C3D_PATH_2018)
            myC3D.Profile = GetSetting(My.Application.Info.Title, "Civil 3D Settings", "Profile", C3D_IMPERIAL_PROFILE_2018)
            myC3D.VersionYear = CInt(GetSetting(My.Application.Info.Title, "Civil 3D Settings", "Version", "2018"))
            ' Only 2018 and 2016 map to a storm-sewer path constant; any other saved year gets
            ' none.
            myC3D.StormSanitaryPath = If(myC3D.VersionYear = 2018, SSA_PATH_2018, If(myC3D.VersionYear = 2016, SSA_PATH_2016, ""))
            Return True
        Catch
            Return False
        End Try

    End Function

    Public Function SetDefaultVersion() As Boolean

        ' A configuration whose executable doesn't exist is never saved as the default.
        If Not IsCivil3DInstalled() Then Return False

        Try
            ' StormSanitaryPath is not stored, because GetDefaultVersion derives it from the saved
            ' Version.
            SaveSetting(My.Application.Info.Title, "Civil 3D Settings", "Path", myC3D.Path)
            SaveSetting(My.Application.Info.Title, "Civil 3D Settings", "Profile", myC3D.Profile)
            SaveSetting(My.Application.Info.Title, "Civil 3D Settings", "Version", myC3D.VersionYear.ToString)
            Return True
        Catch
            Return False
        End Try

    End Function

    Public Property Civil3DPath() As String
        Get
            Return myC3D.Path
        End Get
        Set(ByVal value As String)
            ' Only the path changes. The year, arguments and storm-sewer path keep their current
            ' values.
            myC3D.Path = value
        End Set
    End Property

    ''' <summary>
    ''' The profile is kept as its argument string, so the getter reads the profile name out of it
    ''' and the setter writes the argument string of the selected version.
    ''' </summary>
    Public Property ProfileID() As Civil3DProfile
        Get
            If InStr(myC3D.Profile, "<<C3D_Metric>>") > 0 Then Return Civil3DProfile.Metric
            If InStr(myC3D.Profile, "<<DalnoLio>>") > 0 Then Return Civil3DProfile.DalnoLio
            ' Imperial is also returned when the argument string contains neither marker.
            Return Civil3DProfile.Imperial
        End Get
        Set(ByVal value As Civil3DProfile)
            ' For any year other than the three listed, the setter leaves the profile unchanged.
            Select Case myC3D.VersionYear
                Case 2018
                    SetProfile_2018(value)
                Case 2016
                    SetProfile_2016(value)
                Case 2014
                    SetProfile_2014(value)
            End Select
        End Set
    End Property

    Public Property VersionYear() As Integer
        Get
            Return myC3D.VersionYear
        End Get
        Set(ByVal value As Integer)
            ' Only the year changes, and StopCivil3D, the app-data folder methods and the
            ' ProfileID setter read it. The path, arguments and storm-sewer path stay as they
            ' were.
            myC3D.VersionYear = value
        End Set
    End Property

End Class
