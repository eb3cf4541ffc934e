''' <summary>
''' Copies, removes and checks for shortcut files on the current user's desktop and the all-users
''' desktop, finding both folders through Environment.GetFolderPath. The methods are independent and
''' report failure by returning False rather than throwing. The only state is the disposal flag, so
''' Dispose releases nothing.
''' </summary>
Public Class clsWindowsShortcuts
    Implements IDisposable

    Public Enum DesktopShortcutType
        dstNone
        dstPersonal
        dstCommon
        dstBoth

    End Enum

    Public Function CopyShortcutToDesktop(ByVal ShortCutPath As String, Optional ByVal ToPersonalDesktop As Boolean = True) As Boolean
        ' The copy keeps the source's file name, so the destination is that name inside the chosen
        ' desktop folder.
        Dim ShortCutFilename As String = IO.Path.GetFileName(ShortCutPath)
        Dim ShortCutDestPath As String
        If ToPersonalDesktop Then
            ShortCutDestPath = _
                IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), ShortCutFilename)
        Else
            ShortCutDestPath = _
                IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory), ShortCutFilename)
        End If
        Try


            ' A missing source is skipped but still returns True. An existing destination is
            ' overwritten, and errors such as lacking rights on the all-users desktop return
            ' False.
            If IO.File.Exists(ShortCutPath) Then
                IO.File.Copy(ShortCutPath, ShortCutDestPath, True)
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' ShortCutName is given without an extension, and ".lnk" is appended. dstNone matches no case,
    ''' so it deletes nothing and returns True.
    ''' </summary>
    Public Function DesktopShortcutRemove(ByVal ShortCutName As String, Optional ByVal ShortcutType As DesktopShortcutType = DesktopShortcutType.dstBoth) As Boolean

        Dim myShortcut As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), ShortCutName + ".lnk")
        Dim CommonShortcut As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory), ShortCutName + ".lnk")

        Try
            Select Case ShortcutType
                Case DesktopShortcutType.dstBoth
                    If IO.File.Exists(myShortcut) Then
                        IO.File.Delete(myShortcut)
                    End If
                    If IO.File.Exists(CommonShortcut) Then
                        IO.File.Delete(CommonShortcut)
                    End If
                Case DesktopShortcutType.dstCommon
                    If IO.File.Exists(CommonShortcut) Then
                        IO.File.Delete(CommonShortcut)
                    End If
                Case DesktopShortcutType.dstPersonal
                    If IO.File.Exists(myShortcut) Then
                        IO.File.Delete(myShortcut)
                    End If
            End Select
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The personal desktop is checked first. A shortcut on either desktop gives True.
    ''' </summary>
    Public Function DesktopShortcutExists(ByVal ShortCutName As String) As Boolean

        Dim myShortcut As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), ShortCutName + ".lnk")
        Dim CommonShortcut As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory), ShortCutName + ".lnk")

        If IO.File.Exists(myShortcut) Then
            Return True
        ElseIf IO.File.Exists(CommonShortcut) Then
            Return True
        Else
            Return False
        End If

    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Set on the first Dispose call so that later calls skip the disposing branch.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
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
