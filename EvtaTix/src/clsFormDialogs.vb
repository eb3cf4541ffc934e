Option Explicit On
Option Infer Off
''' <summary>
''' Wrappers that set up Windows Forms progress bars and file dialogs for the caller.
''' </summary>
Public Class clsFormDialogs
    Implements IDisposable

    ' Sets the progress bar value to maximum
    Public Sub ProgressBarAtMax(pBar As ProgressBar)
        pBar.Value = pBar.Maximum
    End Sub

    ' Initialize progress bar value to min value, maxvalue, step increment value and allow for a label & message to change on UI
    Public Sub ProgressBarSetup(pBar As ProgressBar, minValue As Integer, maxValue As Integer, barIncrement As Integer, Optional lblMsg As Label = Nothing, Optional strMsg As String = "")
        pBar.Minimum = minValue
        pBar.Maximum = maxValue
        pBar.Step = barIncrement
        ' Value is assigned after the range so it lies within the new bounds.
        pBar.Value = minValue
        If Not IsNothing(lblMsg) Then lblMsg.Text = strMsg
        ' DoEvents lets the form repaint while the caller's work keeps the UI thread busy. Any
        ' user input already queued is handled here too.
        Application.DoEvents()
    End Sub
    ' Update progress via the PerformStep method, assumes ProgressBarSetup was already called.
    Public Sub ProgressBarUpdate(pBar As ProgressBar, Optional lblMsg As Label = Nothing, Optional strMsg As String = "")
        Try
            If Not IsNothing(lblMsg) Then lblMsg.Text = strMsg
            ' Any error while stepping the bar, such as in Marquee style, jumps it to full instead
            ' of propagating.
            pBar.PerformStep()
        Catch
            pBar.Value = pBar.Maximum ' Just set to max and then move on
        Finally
            ' This runs whether or not the step failed, so the label change is always painted.
            Application.DoEvents()
        End Try
    End Sub

    ' Open File
    Public Function OpenFile(OpenDialog As OpenFileDialog, strPath As String) As String
        With OpenDialog
            ' Clearing FileName stops a name picked earlier on the same dialog from being offered
            ' again. A missing start folder falls back to C:\.
            .FileName = ""
            If IO.Directory.Exists(strPath) Then
                .InitialDirectory = strPath
            Else
                .InitialDirectory = "C:\"
            End If
            .Multiselect = False
            ' The first filter, INI files, is the one shown at first.
            .Filter = "INI File (*.ini)|*.ini|All Files (*.*)|*.*"
            .Title = "Open Downloaded Patch File"
            .SupportMultiDottedExtensions = True
            ' Cancel returns an empty string; callers test for it.
            If .ShowDialog = DialogResult.OK Then
                Return .FileName
            Else
                Return ""
            End If
        End With
    End Function

    ' Open File
    Public Function OpenZipFile(OpenDialog As OpenFileDialog, strPath As String) As String
        With OpenDialog
            .FileName = ""
            If IO.Directory.Exists(strPath) Then
                .InitialDirectory = strPath
            Else
                .InitialDirectory = "C:\"
            End If
            ' The dialog will not return a name that does not exist.
            .CheckFileExists = True
            .Multiselect = False
            .Filter = "Zip File (*.zip)|*.zip|All Files (*.*)|*.*"
            .Title = "Open Downloaded Zip File"
            .SupportMultiDottedExtensions = True
            If .ShowDialog = DialogResult.OK Then
                Return .FileName
            Else
                Return ""
            End If
        End With
    End Function


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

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
