' Shows a small form for choosing which of the 2016 and 2018 standards sets to download, extract
' and script. On load, it first checks for another running instance. LoadDialog then fills the
' controls from MainStart and the shared cmdOptions, data and config objects, and in automatic
' mode calls StartDownload at once. StartDownload writes the form's choices back into those shared
' objects and saves them. It then handles 2016 before 2018, stops at the first failed download,
' and creates scripts only if a version is still selected. The main settings form is hidden while
' this form is shown and is closed along with it.
Imports System.ComponentModel

Public Class frmExpress

	Private Sub frmExpress_Load(sender As Object, e As EventArgs) Handles Me.Load

		' When another downloader is running, the form only shows a notice and leaves Exit usable,
		' so nothing else is loaded.
		If IsDownloaderRunning() Then

			DisableForRun(True)
			btnWhatsNew.Enabled = False
			btnExit.Enabled = True
			btnSettings.Visible = False
			pBar.Visible = False
			lblBundleMessage.Visible = False
			lblMessage.Visible = False

			lblVersion.Text = "An instance of the Downloader is already running"

			Exit Sub

		End If
		LoadDialog()

	End Sub
	Private Sub LoadDialog()

		Dim sMsg As String = MainStart()
		' A non-empty message from MainStart means startup failed; it is shown and the controls
		' keep their designer state.
		If sMsg.Length > 0 Then
			lblMessage.Text = sMsg
			Exit Sub
		End If

		With cmdOptions

			' Admin stays set once true, and silent mode forces automatic mode so the download
			' starts with no user input.
			.isAdmin = .isAdmin Or (IsRunningAsAdmin() Or CanElevateToAdmin())
			If .isSilent Then .isAutomatic = True

		End With

		Me.Text = frmMain.Text
		ck2016.Checked = myData2016.IsSelectedCivil3DVersion
		ck2018.Checked = myData2018.IsSelectedCivil3DVersion
		' A version that is not installed is unchecked and locked, unless both the admin and
		' advanced flags allow picking it anyway.
		If my2016Config.IsCivil3DInstalled = False And Not (cmdOptions.isAdmin And cmdOptions.isAdvanced) Then
			ck2016.Checked = False
			ck2016.Enabled = False
		End If
		If my2018Config.IsCivil3DInstalled = False And Not (cmdOptions.isAdmin And cmdOptions.isAdvanced) Then
			ck2018.Checked = False
			ck2018.Enabled = False
		End If

		btnSettings.Visible = False
		If cmdOptions.isUpdaterHold Then
			radUpdateHold.Checked = True
			radAutoUpdate.Checked = False
		Else
			radUpdateHold.Checked = False
			radAutoUpdate.Checked = True
		End If

		Me.Text = Me.Text & versionID
		lblMessage.Text = c3dMessage

		Dim sBundleMessage As String = "DalnoLio Civil 3D Standard bundle: "
		' Select Case True takes the first true case, so the both-disabled case must come first;
		' with only 2016 disabled, the label names just 2016, and with none disabled the empty
		' text hides the label.
		Select Case True
			Case my2016Config.IsBundleDisabled And my2018Config.IsBundleDisabled
				sBundleMessage = sBundleMessage & " C3D 2018 Disabled, C3D 2016 Disabled"

			Case my2018Config.IsBundleDisabled
				sBundleMessage = sBundleMessage & " C3D 2018 Disabled"

			Case my2016Config.IsBundleDisabled
				sBundleMessage = sBundleMessage & " C3D 2016 Disabled"

			Case Else
				sBundleMessage = ""
		End Select

		lblBundleMessage.Text = sBundleMessage
		lblBundleMessage.Visible = sBundleMessage.Length > 0
		lblVersion.Text = ""
		lblVersion.Visible = False
		pBar.Visible = False
		If cmdOptions.isSilent = False Then Me.Show()
		' StartDownload returns True after a successful run or when nothing needed updating, and
		' the form is closed then; otherwise it stays open.
		If cmdOptions.isAutomatic Then
			If StartDownload() Then Me.Close()
			Me.Cursor = Cursors.Arrow
		End If

	End Sub
	Private Sub frmExpress_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
		frmMain.Close()
	End Sub
	Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click

		frmMain.Show()
		Me.Hide()

	End Sub

	Private Sub frmExpress_Shown(sender As Object, e As EventArgs) Handles Me.Shown
		frmMain.Hide()
	End Sub

	Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
		Me.Close()
	End Sub
	''' <summary>
	''' Returns True when the form was closed after success or when the selected versions were
	''' already current; returns False on a failed download, or when no version is left selected.
	''' </summary>
	Public Function StartDownload() As Boolean

		' Only unforced automatic runs may skip the download. With neither version selected, the
		' 2016 state decides, and a waiting update in either version forces the download.
		If cmdOptions.isAutomatic = True And cmdOptions.ForceDownload = False Then

			Dim bUpToDate As Boolean = False

			Select Case True
				Case (myData2016.IsSelectedCivil3DVersion And myData2018.IsSelectedCivil3DVersion)
					bUpToDate = myData2016.isUpToDate And myData2018.isUpToDate

				Case myData2018.IsSelectedCivil3DVersion
					bUpToDate = myData2018.isUpToDate

				Case Else
					bUpToDate = myData2016.isUpToDate
			End Select
			If (myData2016.UpdateWaiting Or myData2018.UpdateWaiting) = True Then bUpToDate = False

			If bUpToDate Then
				Me.Close()
				Return True
			End If

		End If

		Me.Cursor = Cursors.WaitCursor
		With cmdOptions
			.isExpress = True
			.isServer = False
			' Only an interactive run reads the checkboxes and radio buttons; a silent run keeps
			' its preset options.
			If .isSilent = False Then
				.isAutomatic = True
				.isUpdaterHold = radUpdateHold.Checked
				myData2016.IsSelectedCivil3DVersion = ck2016.Checked
				myData2018.IsSelectedCivil3DVersion = ck2018.Checked

			End If
		End With
		' Saves the selections and hands the version data back to the configurations, whose
		' download settings the deploy saves.
		SaveDefaults()

		' Points the shared myLabel and mypBar at this form's controls before any download starts.
		myLabel = lblMessage
		mypBar = pBar

		DisableForRun(True)

		pBar.Visible = True
		lblVersion.Text = ""
		lblVersion.Visible = True
		Dim bReturn As Boolean = True

		If myData2016.IsSelectedCivil3DVersion Then

			lblVersion.Text = "Downloading and extracting Civil 3D 2016 standards"

			With myData2016
				.SourceFilename = IO.Path.Combine(.ftpPath, zipLists2016.stndZipFile)
				.DestinationFilename = IO.Path.Combine(.ExtractPath, zipLists2016.stndZipFile)
			End With

			' A current, unforced version is not downloaded and stays selected only while an
			' update is waiting, so it still gets scripts.
			If cmdOptions.ForceDownload Or Not myData2016.isUpToDate Then
				bReturn = PerformDownload(False, zipLists2016)
			Else
				myData2016.IsSelectedCivil3DVersion = myData2016.UpdateWaiting
				ck2016.Checked = myData2016.UpdateWaiting
			End If

		End If

		If bReturn Then
			' This also runs when 2016 was not selected. A missing Stnd folder deselects the
			' version and saves cleared update settings.
			If IO.Directory.Exists(IO.Path.Combine(myData2016.ExtractPath, "Stnd")) = False Then
				myData2016.UpdateWaiting = False
				myData2016.IsSelectedCivil3DVersion = False
				ck2016.Checked = False
				SaveUpdateSettings2016()
			End If
		Else
			' After a failed 2016 download, the form is re-enabled and the 2018 step never runs.
			ck2016.Checked = False
			DisableForRun(False)
			pBar.Visible = False
			Me.Cursor = Cursors.Arrow
			myData2016.UpdateWaiting = False
			SaveUpdateSettings2016()
			Return bReturn
		End If

		If myData2018.IsSelectedCivil3DVersion Then

			lblVersion.Text = "Downloading and extracting Civil 3D 2018 standards"

			With myData2018
				.SourceFilename = IO.Path.Combine(.ftpPath, zipLists2018.stndZipFile)
				.DestinationFilename = IO.Path.Combine(.ExtractPath, zipLists2018.stndZipFile)
			End With

			If cmdOptions.ForceDownload Or Not myData2018.isUpToDate Then
				bReturn = PerformDownload(True, zipLists2018)
			Else
				myData2018.IsSelectedCivil3DVersion = myData2018.UpdateWaiting
				ck2018.Checked = myData2018.UpdateWaiting
			End If

		End If

		If bReturn Then
			If IO.Directory.Exists(IO.Path.Combine(myData2018.ExtractPath, "Stnd")) = False Then
				myData2018.UpdateWaiting = False
				myData2018.IsSelectedCivil3DVersion = False
				ck2018.Checked = False
				SaveUpdateSettings2018()
			End If
		Else
			DisableForRun(False)
			pBar.Visible = False
			Me.Cursor = Cursors.Arrow
			myData2018.UpdateWaiting = False
			SaveUpdateSettings2018()
			Return bReturn
		End If
		' With neither version still selected, the run counts as failed. For example, both up to
		' date with no waiting update ends here with False and the form reappears.
		If Not myData2016.IsSelectedCivil3DVersion And Not myData2018.IsSelectedCivil3DVersion Then
			bReturn = False
		Else
			bReturn = CreateScripts()
		End If
		DisableForRun(False)
		pBar.Visible = False
		Me.Cursor = Cursors.Arrow

		' The install locks are applied again, because DisableForRun(False) just re-enabled both
		' checkboxes.
		If my2016Config.IsCivil3DInstalled = False And Not (cmdOptions.isAdmin And cmdOptions.isAdvanced) Then
			ck2016.Checked = False
			ck2016.Enabled = False
		End If
		If my2018Config.IsCivil3DInstalled = False And Not (cmdOptions.isAdmin And cmdOptions.isAdvanced) Then
			ck2018.Checked = False
			ck2018.Enabled = False
		End If

		If bReturn Then
			Me.Close()

		Else
			' On failure the form stays visible for another try, and Exit Function returns the
			' default False.
			Me.Show()
			frmMain.Hide()
			Exit Function

		End If

		Return bReturn

	End Function
	Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

		With cmdOptions
			' OK always forces a download and clears admin and advanced, so the install locks
			' afterwards apply strictly.
			.ForceDownload = True
			.isAdmin = False
			.isAdvanced = False
		End With

		StartDownload()

	End Sub

	Private Sub DisableForRun(ByVal bValue As Object)

		ck2016.Enabled = Not bValue
		ck2018.Enabled = Not bValue
		btnExit.Enabled = Not bValue
		btnOK.Enabled = Not bValue
		btnSettings.Enabled = Not bValue
		grpAutoUpdate.Enabled = Not bValue
		btnReset.Enabled = Not bValue
		' On re-enable, Settings is usable only for admins.
		If Not bValue Then btnSettings.Enabled = cmdOptions.isAdmin

	End Sub

	Private Sub btnWhatsNew_Click(sender As Object, e As EventArgs) Handles btnWhatsNew.Click

		Dim sWhatsNew As String = ""

		' Shows the 2018 notes when 2018 is checked, otherwise the 2016 notes.
		If ck2018.Checked Then
			sWhatsNew = "http://standards.example/Content/c3d/c3d-vrsn/18/18-what-new.htm"
		Else
			sWhatsNew = "http://standards.example/Content/c3d/c3d-vrsn/16/16-what-new.htm"
		End If
		If sWhatsNew.Length > 0 Then
			Using myWebBrowser As New clsWebZip
				myWebBrowser.OpenURL(sWhatsNew)
			End Using
		End If

	End Sub

	Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click

		ResetAll()
		' Reloading after the reset refills the controls from the reset state.
		LoadDialog()

	End Sub

End Class
