''' <summary>
''' Provides Windows Forms helpers: a progress bar driven by a setup call, one update per finished
''' step and a final at-max call, plus a file-open dialog for INI files. The progress calls run
''' DoEvents so the form repaints during long work on the UI thread.
''' </summary>
Public Class clsFormDialogs
    Implements IDisposable

    Public Sub ProgressBarAtMax(ByVal pBar As System.Windows.Forms.ProgressBar)
        pBar.Value = pBar.Maximum
    End Sub

    Public Sub ProgressBarSetup(ByVal pBar As System.Windows.Forms.ProgressBar, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal barIncrement As Integer)
        pBar.Minimum = minValue
        pBar.Maximum = maxValue
        pBar.Step = barIncrement
        pBar.Value = minValue
        ' DoEvents also runs other queued input, such as clicks, before returning.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub ProgressBarUpdate(ByVal pBar As System.Windows.Forms.ProgressBar)
        Try
            pBar.PerformStep()
        Catch
            ' Any error from stepping leaves the bar full instead of reaching the caller.
            pBar.Value = pBar.Maximum
        Finally
            System.Windows.Forms.Application.DoEvents()
        End Try
    End Sub

    Public Function OpenFile(ByVal OpenDialog As System.Windows.Forms.OpenFileDialog, ByVal strPath As String) As String
        With OpenDialog
            .FileName = ""
            If (System.IO.Directory.Exists(strPath)) Then
                .InitialDirectory = strPath
            Else
                ' A missing or empty strPath falls back to the C drive root.
                .InitialDirectory = "C:\"
            End If
            .Multiselect = False
            .Filter = "INI File (*.ini)|*.ini|All Files (*.*)|*.*"
            .Title = "Open Downloaded Patch File"
            .SupportMultiDottedExtensions = True
            ' Returns the chosen full path, or "" when the dialog is cancelled.
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Return .FileName
            Else
                Return ""
            End If
        End With
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

End Class
