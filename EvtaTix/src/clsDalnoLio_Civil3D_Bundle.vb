''' <summary>
''' The DalnoLio bundle of one suite year: the installed folder under ApplicationPlugins, its
''' disabled twin, and the source copy inside the extracted standards. The source paths are kept in
''' the registry section that SaveRegistryFile also writes.
''' </summary>
Public Class clsDalnoLio_Civil3D_Bundle
    ''' <summary>
    ''' LoadBundleDefaults builds both installed folder names under this root. Enabling and
    ''' disabling are renames between those two names in this one folder.
    ''' </summary>
    Private Const BUNDLE_FOLDER As String = "C:\ProgramData\Autodesk\ApplicationPlugins"
    ''' <summary>
    ''' LoadBundleDefaults replaces "&lt;year&gt;" with the suite year, so 2018 gives
    ''' C:\DalnoLio\Downloads\C3D 2018\Stnd.
    ''' </summary>
    Private Const BUNDLE_SOURCE_ROOT As String = "C:\DalnoLio\Downloads\C3D <year>\Stnd"

    Private myBundleVersion As Integer
    Private myBundlePath As String
    Private myBundleDisabledPath As String
    Private myBundleSourcePath As String
    Private myBundleSourceINI As String
    Private myBundleSourceRoot As String

    ''' <summary>
    ''' Each year has its own registry section, so the 2016 and 2018 source paths are saved apart.
    ''' The section name depends on myBundleVersion, so the version must be set before any
    ''' GetSetting or SaveSetting call uses it.
    ''' </summary>
    Private ReadOnly Property BundleSettingsSection As String
        Get
            Return "DalnoLio Bundle Settings - " & myBundleVersion.ToString
        End Get
    End Property

    ''' <summary>
    ''' Sets the bundle of the given year (2016 or 2018) and reads the saved source paths, which
    ''' default to the layout that the download extracts under C:\DalnoLio\Downloads\C3D year\Stnd.
    ''' </summary>
    Public Sub LoadBundleDefaults(ByVal VersionYear As Integer)
        ' Example: 2018 gives "DalnoLio2018A", so the installed folder is
        ' ApplicationPlugins\DalnoLio2018A.bundle and its twin is DalnoLio2018A.disabled_bundle.
        Dim bundleName As String = "DalnoLio" & VersionYear.ToString & "A"
        Dim sourceRoot As String = Replace(BUNDLE_SOURCE_ROOT, "<year>", VersionYear.ToString)
        Dim sourcePath As String
        Dim sourceINI As String

        ' This is set first because the three GetSetting calls below read BundleSettingsSection.
        myBundleVersion = VersionYear
        myBundlePath = BUNDLE_FOLDER & "\" & bundleName & ".bundle"
        myBundleDisabledPath = BUNDLE_FOLDER & "\" & bundleName & ".disabled_bundle"

        ' Any year other than 2016 takes the 2018 folder layout and INI name.
        If VersionYear = 2016 Then
            sourcePath = sourceRoot & "\c3d2016_Setup\ProgramData\Autodesk\ApplicationPlugins\" & bundleName & ".bundle"
            sourceINI = sourcePath & "\Contents\Resources\deploywiconfig16.ini"
        Else
            sourcePath = sourceRoot & "\C3D2018_Local\C3D2018_bundle\" & bundleName & ".bundle"
            sourceINI = sourcePath & "\Contents\Resources\deploywiconfig.ini"
        End If

        ' The computed paths are only used when nothing is saved yet. A value saved earlier in
        ' this year's section wins over them.
        myBundleSourcePath = GetSetting(clsDalnoLio_Civil3D.DALNOLIO_CIVIL3D_SETTINGS, BundleSettingsSection, "BundleSourcePath", sourcePath)
        myBundleSourceINI = GetSetting(clsDalnoLio_Civil3D.DALNOLIO_CIVIL3D_SETTINGS, BundleSettingsSection, "BundleSourceINI", sourceINI)
        myBundleSourceRoot = GetSetting(clsDalnoLio_Civil3D.DALNOLIO_CIVIL3D_SETTINGS, BundleSettingsSection, "BundleSourceRoot", sourceRoot)
    End Sub

    ''' <summary>
    ''' Saves the current field values, including any changed through the properties, under the
    ''' section of the current BundleVersion.
    ''' </summary>
    Public Sub SaveBundleDefaults()
        SaveSetting(clsDalnoLio_Civil3D.DALNOLIO_CIVIL3D_SETTINGS, BundleSettingsSection, "BundleSourcePath", myBundleSourcePath)
        SaveSetting(clsDalnoLio_Civil3D.DALNOLIO_CIVIL3D_SETTINGS, BundleSettingsSection, "BundleSourceINI", myBundleSourceINI)
        SaveSetting(clsDalnoLio_Civil3D.DALNOLIO_CIVIL3D_SETTINGS, BundleSettingsSection, "BundleSourceRoot", myBundleSourceRoot)
    End Sub

    ''' <summary>
    ''' The source counts as present only when its INI file exists. The bundle folder is not
    ''' checked.
    ''' </summary>
    Public Function BundleSourceExists() As Boolean
        Return IO.File.Exists(myBundleSourceINI)
    End Function

    Public Function IsBundleEnabled() As Boolean
        Return IO.Directory.Exists(myBundlePath)
    End Function

    Public Function IsBundleDisabled() As Boolean
        Return IO.Directory.Exists(myBundleDisabledPath)
    End Function

    ''' <summary>
    ''' When both folders exist, neither rename can succeed, because Directory.Move fails when the
    ''' target already exists.
    ''' </summary>
    Public Function IsBundleEnabledAndDisabled() As Boolean
        Return IsBundleEnabled() And IsBundleDisabled()
    End Function

    Public Function IsBundleInstalled() As Boolean
        Return IsBundleEnabled() Or IsBundleDisabled()
    End Function

    ''' <summary>
    ''' Renames the disabled folder back to the bundle name. False when it cannot be moved.
    ''' </summary>
    Public Function EnableBundle() As Boolean
        Try
            ' Directory.Move throws when the disabled folder is missing or the enabled folder
            ' already exists. Either case returns False.
            IO.Directory.Move(myBundleDisabledPath, myBundlePath)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function DisableBundle() As Boolean
        Try
            ' This is the reverse of EnableBundle, with the same failure cases and the source and
            ' target swapped.
            IO.Directory.Move(myBundlePath, myBundleDisabledPath)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the bundle folder with all it holds. On failure the reason is left in errMsg.
    ''' </summary>
    Public Function RemoveBundle(ByRef errMsg As String) As Boolean
        Return RemoveFolder(myBundlePath, errMsg)
    End Function

    Public Function RemoveDisabledBundle(ByRef errMsg As String) As Boolean
        Return RemoveFolder(myBundleDisabledPath, errMsg)
    End Function

    Private Function RemoveFolder(ByVal FolderPath As String, ByRef errMsg As String) As Boolean
        Try
            ' The True flag also removes every file and subfolder. A missing folder throws, and
            ' its message comes back through errMsg.
            IO.Directory.Delete(FolderPath, True)
            Return True
        Catch ex As Exception
            errMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Changing the version after LoadBundleDefaults changes only the registry section that
    ''' SaveBundleDefaults writes to. The paths keep the year they were built for.
    ''' </summary>
    Public Property BundleVersion As Integer
        Get
            Return myBundleVersion
        End Get
        Set(value As Integer)
            myBundleVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a path here skips LoadBundleDefaults, so the enabled and disabled names are no
    ''' longer kept as a matching pair.
    ''' </summary>
    Public Property BundlePath As String
        Get
            Return myBundlePath
        End Get
        Set(value As String)
            myBundlePath = value
        End Set
    End Property

    Public Property BundleDisabledPath As String
        Get
            Return myBundleDisabledPath
        End Get
        Set(value As String)
            myBundleDisabledPath = value
        End Set
    End Property

    Public Property BundleSourcePath As String
        Get
            Return myBundleSourcePath
        End Get
        Set(value As String)
            myBundleSourcePath = value
        End Set
    End Property

    Public Property BundleSourceINI As String
        Get
            Return myBundleSourceINI
        End Get
        Set(value As String)
            myBundleSourceINI = value
        End Set
    End Property

    Public Property BundleSourceRoot As String
        Get
            Return myBundleSourceRoot
        End Get
        Set(value As String)
            myBundleSourceRoot = value
        End Set
    End Property
End Class
