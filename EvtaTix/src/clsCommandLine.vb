''' <summary>
''' Parses command line for application and returns what swicth or switches were set
''' </summary>
Public Class clsCommandLine
    Implements IDisposable

    ''' <summary>
    ''' Holds the parsed results between calls. ParseCommandLine sets fields here but never clears
    ''' them, so calling it again on the same instance keeps every flag already set and adds to it.
    ''' </summary>
    Private mySwitches As CommandSwitches

    ''' <summary>
    ''' Each Boolean stays False unless a matching argument is found. The two path fields hold the
    ''' text after "=" in their arguments. Because this is a Structure, callers get their own copy
    ''' of it.
    ''' </summary>
    Public Structure CommandSwitches
        Public ResetSettings As Boolean
        Public isAdmin As Boolean
        Public isAdvanced As Boolean
        Public isExpress As Boolean
        Public isDownloadOnly As Boolean
        Public isIcon As Boolean
        Public isUpdaterHold As Boolean
        Public isDalnoLio As Boolean
        Public isSilent As Boolean
        Public ForceDownload As Boolean
        Public RemoveMaintenance As Boolean
        Public isAutomatic As Boolean
        Public updateRegistry As Boolean
        Public isServer As Boolean
        ''' <summary>
        ''' Set only by a -Patch argument; otherwise stays the empty string given in the
        ''' constructor.
        ''' </summary>
        Public patchPath As String
        Public extractPath As String
        ''' <summary>
        ''' True once any -Version argument is seen, whatever its value. The chosen versions are
        ''' kept in modMain, not in this structure.
        ''' </summary>
        Public RequiredVersion As Boolean
        ''' <summary>
        ''' True whenever at least one argument follows the program path, even if none of those
        ''' arguments matches a known switch.
        ''' </summary>
        Public CommandSwitchesUsed As Boolean
    End Structure

    ''' <summary>
    ''' Booleans already start as False, so the step that matters here is setting both paths to ""
    ''' rather than leaving them as Nothing.
    ''' </summary>
    Public Sub New()
        With mySwitches
            .isServer = False
            .ForceDownload = False
            .isAdmin = False
            .isAdvanced = False
            .isAutomatic = False
            .isDownloadOnly = False
            .isExpress = False
            .isIcon = False
            .isUpdaterHold = False
            .isSilent = False
            .isDalnoLio = False
            .updateRegistry = False
            .RemoveMaintenance = False
            .patchPath = ""
            .extractPath = ""
            .ResetSettings = False
            .RequiredVersion = False
            .CommandSwitchesUsed = False
        End With
    End Sub

    ''' <summary>
    ''' Parses command line for application and returns what swicth or switches were set
    ''' </summary>
    ''' <returns>Structure containing answers to all possible command line switches</returns>
    Public Function ParseCommandLine() As CommandSwitches
        Dim mySwitch As String

        Dim mySplit() As String

        ' Element 0 of GetCommandLineArgs is the program's own path, so a count of 1 means no
        ' switches were given. In that case the defaults are returned with CommandSwitchesUsed
        ' False.
        If Environment.GetCommandLineArgs.Count > 1 Then

            With mySwitches
                .CommandSwitchesUsed = True
                ' The loop also visits element 0, the program path, and runs it through the same
                ' matching as the real arguments.
                For Each mySwitch In Environment.GetCommandLineArgs()
                    ' Select Case True takes the first case whose substring test passes, so each
                    ' argument sets at most one switch. Matching is case-insensitive and needs
                    ' only the text to appear somewhere in the argument. For example, "-ForceAll"
                    ' sets ForceDownload, and "-ADMIN" sets isAdmin.
                    Select Case True
                        ' Checked first, so any argument containing "-?" shows usage and does
                        ' nothing else.
                        Case InStr(mySwitch, "-?", vbTextCompare) > 0
                            MsgBox("Downloader usage:" & vbCrLf &
                                   "-Version=<2016 or 2018 or 2016,2018>" & vbCrLf &
                                   vbTab & "Required: Civil 3D version specification" & vbCrLf &
                                   "[-InstallType=<DalnoLio or Consultant>]" & vbCrLf &
                                   vbTab & "not Required yet: Is this a DalnoLio installation or a Consultant installation" & vbCrLf &
                                   "[-Patch=<Path to patch .ini file>]" & vbCrLf &
                                   vbTab & "Optional: Full path to Downloader patch file" & vbCrLf &
                                   "[-Reset]" & vbCrLf &
                                   vbTab & "Optional: Clears out previous saved registry options" & vbCrLf &
                                   "[-RemoveMaint]" & vbCrLf &
                                   vbTab & "Optional: Remove DalnoLio Maintenance Tool if found" & vbCrLf &
                                   "[-ExtractPath=<Local .zip file path>]" & vbCrLf &
                                   vbTab & "Optional: Extraction path for downloaded zip file" & vbCrLf &
                                   "[-Silent]" & vbCrLf &
                                   vbTab & "Optional: Automatically starts download and deployment without displaying dialogs" & vbCrLf &
                                   "[-Automatic]" & vbCrLf &
                                   vbTab & "Optional: Automatically starts download and deployment while displaying dialogs" & vbCrLf &
                                   "[-UpdaterHold]" & vbCrLf &
                                   vbTab & "Optional: Launches the Updater program, but does not auto start update process" & vbCrLf &
                                   "[-UpdateRegistry" & vbCrLf &
                                   vbTab & "Optional: Updates registry settings prior to launching Updater to change default paths" & vbCrLf &
                                   "[-Icon]" & vbCrLf &
                                   vbTab & "Optional: Updater process will copy Updater icon to the user's desktop" & vbCrLf &
                                   "[-DownloadOnly]" & vbCrLf &
                                   vbTab & "Optional: Only downloads and extracts zip file, does not run Updater" & vbCrLf &
                                   "[-UpdateRegistry]" & vbCrLf &
                                   vbTab & "Optional: Updates registry settings prior to launching Updater to change default paths" & vbCrLf &
                                   "[-Force]" & vbCrLf &
                                   vbTab & "Optional: Forces new download even if date is current" & vbCrLf &
                                   "[-Admin]" & vbCrLf &
                                   vbTab & "Optional: Run as Administrator" & vbCrLf &
                                   "[-Advanced]" & vbCrLf &
                                   vbTab & "Optional: Run in Advanced mode")
                            ' Nothing for a Structure gives a value with every Boolean False and
                            ' both paths Nothing. The caller therefore sees CommandSwitchesUsed
                            ' False, and arguments after "-?" are not examined. Flags set by
                            ' earlier arguments stay in the field for later calls.
                            Return Nothing
                        Case InStr(mySwitch, "-downloadonly", vbTextCompare) > 0
                            .isDownloadOnly = True
                        Case InStr(mySwitch, "-updaterhold", vbTextCompare) > 0
                            .isUpdaterHold = True
                        Case InStr(mySwitch, "-updateregistry", vbTextCompare) > 0
                            .updateRegistry = True
                        Case InStr(mySwitch, "-icon", vbTextCompare) > 0
                            .isIcon = True
                        Case InStr(mySwitch, "-force", vbTextCompare) > 0
                            .ForceDownload = True
                        Case InStr(mySwitch, "-advanced", vbTextCompare) > 0
                            .isAdvanced = True
                        Case InStr(mySwitch, "-admin", vbTextCompare) > 0
                            .isAdmin = True
                        Case InStr(mySwitch, "-installtype", vbTextCompare) > 0
                            ' This case and the -Version, -Patch and -ExtractPath cases read
                            ' mySplit(1), so each expects "=value" after the name. Text after a
                            ' second "=" is dropped.
                            mySplit = Split(mySwitch, "=")
                            If StrComp(mySplit(1), "dalnolio", vbTextCompare) = 0 Then
                                .isDalnoLio = True
                                ' A DalnoLio install type also turns on UpdaterHold, even without
                                ' -UpdaterHold.
                                .isUpdaterHold = True
                            Else
                                ' Any other value, such as "Consultant", clears isDalnoLio. It
                                ' leaves isUpdaterHold as it was.
                                .isDalnoLio = False
                            End If
                        Case InStr(mySwitch, "-version", vbTextCompare) > 0
                            ' The value is compared with "=", not StrComp. "2016" selects only
                            ' 2016 and "2016,2018" selects both. Any other value, including "2018"
                            ' or "2018,2016", selects only 2018.
                            mySplit = Split(mySwitch, "=")
                            If mySplit(1) = "2016" Then
                                ' Writes straight into shared module state, so parsing changes
                                ' which versions modMain has selected, not just the returned
                                ' structure.
                                modMain.myData2018.IsSelectedCivil3DVersion = False
                                modMain.myData2016.IsSelectedCivil3DVersion = True
                            ElseIf mySplit(1) = "2016,2018" Then
                                modMain.myData2018.IsSelectedCivil3DVersion = True
                                modMain.myData2016.IsSelectedCivil3DVersion = True
                            Else
                                modMain.myData2018.IsSelectedCivil3DVersion = True
                                modMain.myData2016.IsSelectedCivil3DVersion = False
                            End If
                            ' Set for every -Version argument, including values that fall through
                            ' to the 2018-only branch.
                            .RequiredVersion = True
                        Case InStr(mySwitch, "-reset", vbTextCompare) > 0
                            .ResetSettings = True
                        ' Has the same effect as -Reset. Both set ResetSettings.
                        Case InStr(mySwitch, "-clear", vbTextCompare) > 0
                            .ResetSettings = True
                        Case InStr(mySwitch, "-patch", vbTextCompare) > 0
                            mySplit = Split(mySwitch, "=")
                            .patchPath = mySplit(1)
                        Case InStr(mySwitch, "-removemaint", vbTextCompare) > 0
                            .RemoveMaintenance = True
                        Case InStr(mySwitch, "-silent", vbTextCompare) > 0
                            .isSilent = True
                        Case InStr(mySwitch, "-extractpath", vbTextCompare) > 0
                            mySplit = Split(mySwitch, "=")
                            .extractPath = mySplit(1)
                        Case InStr(mySwitch, "-automatic", vbTextCompare) > 0
                            .isAutomatic = True
                    End Select

                Next
            End With
        End If
        ' Returns a copy of the accumulated field, so changes the caller makes to it do not reach
        ' this instance.
        Return mySwitches

    End Function

    ' To detect redundant calls
    Private disposedValue As Boolean

    ''' <summary>
    ''' Nothing is released in either branch. The only effect is marking the instance as disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        ' Set even when the instance was already disposed, so repeated calls leave it True and do
        ' nothing else.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub
End Class
