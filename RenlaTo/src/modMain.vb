''' <summary>
''' Holds the desktop shortcut names and updater paths used by the uninstaller, plus one routine per
''' shortcut removal. RemoveShortcuts, called from frmMain.PerformUninstall, runs ten of these
''' routines in a fixed order. Each routine creates its own clsWindowsShortcuts inside Using, so the
''' instance is disposed right after that routine's removals, and every removal call passes the
''' dstBoth type.
''' </summary>
Module modMain
    Public Const APP_NAME As String = "DalnoLio Civil 3D Uninstaller"

    ''' <summary>
    ''' This path lies inside C:\DalnoLio\Stnd\Apps, which the uninstall deletes.
    ''' </summary>
    Public Const INSTALLER_PATH As String = "C:\DalnoLio\Stnd\Apps\DalnoLio Civil 3D Updater.exe"
    ''' <summary>
    ''' Relative form of INSTALLER_PATH: putting C:\DalnoLio\Stnd\ in front of this value gives
    ''' exactly that constant, C:\DalnoLio\Stnd\Apps\DalnoLio Civil 3D Updater.exe.
    ''' </summary>
    Public Const INSTALLER_SOURCE As String = "Apps\DalnoLio Civil 3D Updater.exe"

    ''' <summary>
    ''' The names come in pairs: the _OLD spelling uses underscores and the current one uses spaces,
    ''' and both are removed so a desktop carrying either spelling is cleared.
    ''' </summary>
    Public Const CIVIL3D_SHORTCUT_2014_OLD As String = "Civil_3D_2014_DalnoLio_16"
    Public Const CIVIL3D_SHORTCUT_2014 As String = "Civil 3D 2014 DalnoLio 16"
    Public Const CIVIL3D_SHORTCUT_2016_OLD As String = "Civil_3D_2016_DalnoLio"
    Public Const CIVIL3D_SHORTCUT_2016 As String = "Civil 3D 2016 DalnoLio"
    Public Const CIVIL3D_SHORTCUT_2018_OLD As String = "Civil_3D_2018_DalnoLio"
    Public Const CIVIL3D_SHORTCUT_2018 As String = "Civil 3D 2018 DalnoLio"
    ''' <summary>
    ''' The year 2018 appears only in these three constant names; the shortcut text itself carries
    ''' no year.
    ''' </summary>
    Public Const DALNOLIO_UTILTIES_SHORTCUT_2018 As String = "DalnoLio Civil 3D Apps"
    Public Const DALNOLIO_C3D_UPDATER_SHORTCUT_2018 As String = "DalnoLio Civil 3D Updater"
    Public Const DALNOLIO_C3D_DOWNLOADER_SHORTCUT_2018 As String = "DalnoLio Civil 3D Downloader"

    Public myDialogs As clsFormDialogs

    ''' <summary>
    ''' None of the removers has a Try, so an exception from one is not caught here; it skips the
    ''' removers after it and ends the uninstall in the Catch of PerformUninstall.
    ''' </summary>
    Public Sub RemoveShortcuts()
        RemoveDalnoLio_DWGVersion_2016_Shortcut()
        RemoveDalnoLio_Maintenance_2016_Shortcut()
        RemoveCivil3DShortcut2014()
        RemoveCivil3D2014Shortcut_OLD()
        RemoveCivil3DShortcut2016()
        RemoveCivil3D2016Shortcut_OLD()
        RemoveCivil3DShortcut2018()
        RemoveCivil3DShortcut2018_OLD()
        RemoveDalnoLioUpdaterShortcut()
        RemoveDalnoLioUtilitiesShortcut()
    End Sub

    ''' <summary>
    ''' Removes both the joined and the spaced spelling of the name, so a shortcut under either one
    ''' is cleared.
    ''' </summary>
    Public Sub RemoveDalnoLio_DWGVersion_2016_Shortcut()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove("DWGVersion", clsWindowsShortcuts.DesktopShortcutType.dstBoth)
                .DesktopShortcutRemove("DWG Version", clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub

    Public Sub RemoveCivil3D2014Shortcut_OLD()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove(CIVIL3D_SHORTCUT_2014_OLD, clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub

    Public Sub RemoveCivil3DShortcut2014()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove(CIVIL3D_SHORTCUT_2014, clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub

    Public Sub RemoveCivil3D2016Shortcut_OLD()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove(CIVIL3D_SHORTCUT_2016_OLD, clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the DWG Version remover, removing the joined and the spaced
    ''' spelling.
    ''' </summary>
    Public Sub RemoveDalnoLio_Maintenance_2016_Shortcut()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove("DalnoLioMaintenance", clsWindowsShortcuts.DesktopShortcutType.dstBoth)
                .DesktopShortcutRemove("DalnoLio Maintenance", clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub

    Public Sub RemoveCivil3DShortcut2016()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove(CIVIL3D_SHORTCUT_2016, clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub

    Public Sub RemoveCivil3DShortcut2018()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove(CIVIL3D_SHORTCUT_2018, clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub
    Public Sub RemoveCivil3DShortcut2018_OLD()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove(CIVIL3D_SHORTCUT_2018_OLD, clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub

    Public Sub RemoveDalnoLioUpdaterShortcut()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove(DALNOLIO_C3D_UPDATER_SHORTCUT_2018, clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub

    Public Sub RemoveDalnoLioDownloaderShortcut()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove(DALNOLIO_C3D_DOWNLOADER_SHORTCUT_2018, clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub

    Public Sub RemoveDalnoLioUtilitiesShortcut()
        Using myShortcuts As New clsWindowsShortcuts
            With myShortcuts
                .DesktopShortcutRemove(DALNOLIO_UTILTIES_SHORTCUT_2018, clsWindowsShortcuts.DesktopShortcutType.dstBoth)
            End With
        End Using
    End Sub
End Module
