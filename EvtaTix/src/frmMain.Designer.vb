<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.grpCivil3D = New System.Windows.Forms.GroupBox()
        Me.grpFTPDownload = New System.Windows.Forms.GroupBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.lblDownloadFile = New System.Windows.Forms.Label()
        Me.lblDownloadPath = New System.Windows.Forms.Label()
        Me.listFTPZipFiles = New System.Windows.Forms.ListBox()
        Me.txtDownloadFile = New System.Windows.Forms.TextBox()
        Me.txtDownloadPath = New System.Windows.Forms.TextBox()
        Me.grpDeploymentType = New System.Windows.Forms.GroupBox()
        Me.ckAutoUpdate = New System.Windows.Forms.CheckBox()
        Me.radLocal = New System.Windows.Forms.RadioButton()
        Me.radServer = New System.Windows.Forms.RadioButton()
        Me.grpInstallScripts = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtInstallScript = New System.Windows.Forms.TextBox()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.pBar = New System.Windows.Forms.ProgressBar()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.btnWhatsNew = New System.Windows.Forms.Button()
        Me.btnStandardsBrowse = New System.Windows.Forms.Button()
        Me.txtExtractPath = New System.Windows.Forms.TextBox()
        Me.lblStandardsPath = New System.Windows.Forms.Label()
        Me.ckSkipDownloadZip = New System.Windows.Forms.CheckBox()
        Me.grpUserMode = New System.Windows.Forms.GroupBox()
        Me.radAdvanced = New System.Windows.Forms.RadioButton()
        Me.radExpress = New System.Windows.Forms.RadioButton()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.btnPatch = New System.Windows.Forms.Button()
        Me.ckRemoveMaint = New System.Windows.Forms.CheckBox()
        Me.txtZipFile = New System.Windows.Forms.TextBox()
        Me.btnZipFile = New System.Windows.Forms.Button()
        Me.ckForceDownload = New System.Windows.Forms.CheckBox()
        Me.rad2018 = New System.Windows.Forms.RadioButton()
        Me.rad2016 = New System.Windows.Forms.RadioButton()
        Me.grpCivil3D.SuspendLayout()
        Me.grpFTPDownload.SuspendLayout()
        Me.grpDeploymentType.SuspendLayout()
        Me.grpInstallScripts.SuspendLayout()
        Me.grpUserMode.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpCivil3D
        '
        Me.grpCivil3D.Controls.Add(Me.rad2016)
        Me.grpCivil3D.Controls.Add(Me.rad2018)
        Me.grpCivil3D.Location = New System.Drawing.Point(12, 12)
        Me.grpCivil3D.Name = "grpCivil3D"
        Me.grpCivil3D.Size = New System.Drawing.Size(197, 51)
        Me.grpCivil3D.TabIndex = 0
        Me.grpCivil3D.TabStop = False
        Me.grpCivil3D.Text = "Civil 3D Version"
        '
        'grpFTPDownload
        '
        Me.grpFTPDownload.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFTPDownload.Controls.Add(Me.btnRefresh)
        Me.grpFTPDownload.Controls.Add(Me.lblDownloadFile)
        Me.grpFTPDownload.Controls.Add(Me.lblDownloadPath)
        Me.grpFTPDownload.Controls.Add(Me.listFTPZipFiles)
        Me.grpFTPDownload.Controls.Add(Me.txtDownloadFile)
        Me.grpFTPDownload.Controls.Add(Me.txtDownloadPath)
        Me.grpFTPDownload.Location = New System.Drawing.Point(11, 135)
        Me.grpFTPDownload.Name = "grpFTPDownload"
        Me.grpFTPDownload.Size = New System.Drawing.Size(489, 196)
        Me.grpFTPDownload.TabIndex = 1
        Me.grpFTPDownload.TabStop = False
        Me.grpFTPDownload.Text = "Download Settings"
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Location = New System.Drawing.Point(414, 12)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(69, 19)
        Me.btnRefresh.TabIndex = 19
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'lblDownloadFile
        '
        Me.lblDownloadFile.AutoSize = True
        Me.lblDownloadFile.Location = New System.Drawing.Point(6, 148)
        Me.lblDownloadFile.Name = "lblDownloadFile"
        Me.lblDownloadFile.Size = New System.Drawing.Size(87, 13)
        Me.lblDownloadFile.TabIndex = 4
        Me.lblDownloadFile.Text = "File to download:"
        '
        'lblDownloadPath
        '
        Me.lblDownloadPath.AutoSize = True
        Me.lblDownloadPath.Location = New System.Drawing.Point(8, 21)
        Me.lblDownloadPath.Name = "lblDownloadPath"
        Me.lblDownloadPath.Size = New System.Drawing.Size(125, 13)
        Me.lblDownloadPath.TabIndex = 3
        Me.lblDownloadPath.Text = "DalnoLio download URL:"
        '
        'listFTPZipFiles
        '
        Me.listFTPZipFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listFTPZipFiles.FormattingEnabled = True
        Me.listFTPZipFiles.Location = New System.Drawing.Point(6, 63)
        Me.listFTPZipFiles.Name = "listFTPZipFiles"
        Me.listFTPZipFiles.Size = New System.Drawing.Size(474, 82)
        Me.listFTPZipFiles.TabIndex = 2
        '
        'txtDownloadFile
        '
        Me.txtDownloadFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDownloadFile.Location = New System.Drawing.Point(6, 164)
        Me.txtDownloadFile.Name = "txtDownloadFile"
        Me.txtDownloadFile.Size = New System.Drawing.Size(477, 20)
        Me.txtDownloadFile.TabIndex = 1
        '
        'txtDownloadPath
        '
        Me.txtDownloadPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDownloadPath.Location = New System.Drawing.Point(6, 37)
        Me.txtDownloadPath.Name = "txtDownloadPath"
        Me.txtDownloadPath.Size = New System.Drawing.Size(477, 20)
        Me.txtDownloadPath.TabIndex = 0
        '
        'grpDeploymentType
        '
        Me.grpDeploymentType.Controls.Add(Me.ckAutoUpdate)
        Me.grpDeploymentType.Controls.Add(Me.radLocal)
        Me.grpDeploymentType.Controls.Add(Me.radServer)
        Me.grpDeploymentType.Location = New System.Drawing.Point(215, 12)
        Me.grpDeploymentType.Name = "grpDeploymentType"
        Me.grpDeploymentType.Size = New System.Drawing.Size(294, 45)
        Me.grpDeploymentType.TabIndex = 2
        Me.grpDeploymentType.TabStop = False
        Me.grpDeploymentType.Text = "Deployment Type"
        '
        'ckAutoUpdate
        '
        Me.ckAutoUpdate.AutoSize = True
        Me.ckAutoUpdate.Location = New System.Drawing.Point(202, 20)
        Me.ckAutoUpdate.Name = "ckAutoUpdate"
        Me.ckAutoUpdate.Size = New System.Drawing.Size(86, 17)
        Me.ckAutoUpdate.TabIndex = 2
        Me.ckAutoUpdate.Text = "Auto Update"
        Me.ckAutoUpdate.UseVisualStyleBackColor = True
        '
        'radLocal
        '
        Me.radLocal.AutoSize = True
        Me.radLocal.Location = New System.Drawing.Point(100, 19)
        Me.radLocal.Name = "radLocal"
        Me.radLocal.Size = New System.Drawing.Size(103, 17)
        Me.radLocal.TabIndex = 1
        Me.radLocal.TabStop = True
        Me.radLocal.Text = "Local installation"
        Me.radLocal.UseVisualStyleBackColor = True
        '
        'radServer
        '
        Me.radServer.AutoSize = True
        Me.radServer.Location = New System.Drawing.Point(6, 19)
        Me.radServer.Name = "radServer"
        Me.radServer.Size = New System.Drawing.Size(88, 17)
        Me.radServer.TabIndex = 0
        Me.radServer.TabStop = True
        Me.radServer.Text = "Server based"
        Me.radServer.UseVisualStyleBackColor = True
        '
        'grpInstallScripts
        '
        Me.grpInstallScripts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpInstallScripts.Controls.Add(Me.Label1)
        Me.grpInstallScripts.Controls.Add(Me.txtInstallScript)
        Me.grpInstallScripts.Location = New System.Drawing.Point(11, 428)
        Me.grpInstallScripts.Name = "grpInstallScripts"
        Me.grpInstallScripts.Size = New System.Drawing.Size(495, 53)
        Me.grpInstallScripts.TabIndex = 20
        Me.grpInstallScripts.TabStop = False
        Me.grpInstallScripts.Text = "Install Script"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(219, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(270, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "(Install Script is written to Extract to Path defined above)"
        '
        'txtInstallScript
        '
        Me.txtInstallScript.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInstallScript.Location = New System.Drawing.Point(6, 19)
        Me.txtInstallScript.Name = "txtInstallScript"
        Me.txtInstallScript.Size = New System.Drawing.Size(207, 20)
        Me.txtInstallScript.TabIndex = 19
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(275, 503)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(78, 28)
        Me.btnExit.TabIndex = 23
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(170, 503)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(78, 28)
        Me.btnOK.TabIndex = 22
        Me.btnOK.Text = "Deploy"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'pBar
        '
        Me.pBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pBar.Location = New System.Drawing.Point(4, 571)
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(504, 18)
        Me.pBar.TabIndex = 24
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.Location = New System.Drawing.Point(11, 546)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(487, 16)
        Me.lblMessage.TabIndex = 25
        Me.lblMessage.Text = "lblMessage"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnWhatsNew
        '
        Me.btnWhatsNew.Location = New System.Drawing.Point(409, 487)
        Me.btnWhatsNew.Name = "btnWhatsNew"
        Me.btnWhatsNew.Size = New System.Drawing.Size(100, 24)
        Me.btnWhatsNew.TabIndex = 26
        Me.btnWhatsNew.Text = "See What's New"
        Me.btnWhatsNew.UseVisualStyleBackColor = True
        '
        'btnStandardsBrowse
        '
        Me.btnStandardsBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStandardsBrowse.Location = New System.Drawing.Point(466, 360)
        Me.btnStandardsBrowse.Name = "btnStandardsBrowse"
        Me.btnStandardsBrowse.Size = New System.Drawing.Size(34, 19)
        Me.btnStandardsBrowse.TabIndex = 29
        Me.btnStandardsBrowse.Text = "..."
        Me.btnStandardsBrowse.UseVisualStyleBackColor = True
        '
        'txtExtractPath
        '
        Me.txtExtractPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExtractPath.Location = New System.Drawing.Point(13, 359)
        Me.txtExtractPath.Name = "txtExtractPath"
        Me.txtExtractPath.Size = New System.Drawing.Size(447, 20)
        Me.txtExtractPath.TabIndex = 28
        '
        'lblStandardsPath
        '
        Me.lblStandardsPath.AutoSize = True
        Me.lblStandardsPath.Location = New System.Drawing.Point(14, 343)
        Me.lblStandardsPath.Name = "lblStandardsPath"
        Me.lblStandardsPath.Size = New System.Drawing.Size(80, 13)
        Me.lblStandardsPath.TabIndex = 30
        Me.lblStandardsPath.Text = "Extract to Path:"
        '
        'ckSkipDownloadZip
        '
        Me.ckSkipDownloadZip.AutoSize = True
        Me.ckSkipDownloadZip.Location = New System.Drawing.Point(11, 405)
        Me.ckSkipDownloadZip.Name = "ckSkipDownloadZip"
        Me.ckSkipDownloadZip.Size = New System.Drawing.Size(138, 17)
        Me.ckSkipDownloadZip.TabIndex = 31
        Me.ckSkipDownloadZip.Text = "Skip download, use file:"
        Me.ckSkipDownloadZip.UseVisualStyleBackColor = True
        '
        'grpUserMode
        '
        Me.grpUserMode.Controls.Add(Me.radAdvanced)
        Me.grpUserMode.Controls.Add(Me.radExpress)
        Me.grpUserMode.Location = New System.Drawing.Point(12, 69)
        Me.grpUserMode.Name = "grpUserMode"
        Me.grpUserMode.Size = New System.Drawing.Size(189, 45)
        Me.grpUserMode.TabIndex = 32
        Me.grpUserMode.TabStop = False
        Me.grpUserMode.Text = "User Mode"
        '
        'radAdvanced
        '
        Me.radAdvanced.AutoSize = True
        Me.radAdvanced.Location = New System.Drawing.Point(110, 19)
        Me.radAdvanced.Name = "radAdvanced"
        Me.radAdvanced.Size = New System.Drawing.Size(74, 17)
        Me.radAdvanced.TabIndex = 1
        Me.radAdvanced.TabStop = True
        Me.radAdvanced.Text = "Advanced"
        Me.radAdvanced.UseVisualStyleBackColor = True
        '
        'radExpress
        '
        Me.radExpress.AutoSize = True
        Me.radExpress.Location = New System.Drawing.Point(10, 19)
        Me.radExpress.Name = "radExpress"
        Me.radExpress.Size = New System.Drawing.Size(62, 17)
        Me.radExpress.TabIndex = 0
        Me.radExpress.TabStop = True
        Me.radExpress.Text = "Express"
        Me.radExpress.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(17, 380)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(483, 20)
        Me.lblWarning.TabIndex = 33
        Me.lblWarning.Text = "Warning: Existing files in this folder and all sub folders will be deleted"
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnPatch
        '
        Me.btnPatch.Location = New System.Drawing.Point(423, 517)
        Me.btnPatch.Name = "btnPatch"
        Me.btnPatch.Size = New System.Drawing.Size(75, 24)
        Me.btnPatch.TabIndex = 34
        Me.btnPatch.Text = "Apply Patch"
        Me.btnPatch.UseVisualStyleBackColor = True
        '
        'ckRemoveMaint
        '
        Me.ckRemoveMaint.AutoSize = True
        Me.ckRemoveMaint.Location = New System.Drawing.Point(228, 94)
        Me.ckRemoveMaint.Name = "ckRemoveMaint"
        Me.ckRemoveMaint.Size = New System.Drawing.Size(252, 17)
        Me.ckRemoveMaint.TabIndex = 36
        Me.ckRemoveMaint.Text = "Remove DalnoLio Maintenance Tool on Update"
        Me.ckRemoveMaint.UseVisualStyleBackColor = True
        '
        'txtZipFile
        '
        Me.txtZipFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtZipFile.Location = New System.Drawing.Point(154, 405)
        Me.txtZipFile.Name = "txtZipFile"
        Me.txtZipFile.Size = New System.Drawing.Size(306, 20)
        Me.txtZipFile.TabIndex = 37
        '
        'btnZipFile
        '
        Me.btnZipFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnZipFile.Location = New System.Drawing.Point(466, 406)
        Me.btnZipFile.Name = "btnZipFile"
        Me.btnZipFile.Size = New System.Drawing.Size(34, 19)
        Me.btnZipFile.TabIndex = 38
        Me.btnZipFile.Text = "..."
        Me.btnZipFile.UseVisualStyleBackColor = True
        '
        'ckForceDownload
        '
        Me.ckForceDownload.AutoSize = True
        Me.ckForceDownload.Location = New System.Drawing.Point(228, 69)
        Me.ckForceDownload.Name = "ckForceDownload"
        Me.ckForceDownload.Size = New System.Drawing.Size(190, 17)
        Me.ckForceDownload.TabIndex = 39
        Me.ckForceDownload.Text = "Force Download even if up to date"
        Me.ckForceDownload.UseVisualStyleBackColor = True
        '
        'rad2018
        '
        Me.rad2018.AutoSize = True
        Me.rad2018.Location = New System.Drawing.Point(10, 20)
        Me.rad2018.Name = "rad2018"
        Me.rad2018.Size = New System.Drawing.Size(88, 17)
        Me.rad2018.TabIndex = 41
        Me.rad2018.TabStop = True
        Me.rad2018.Text = "Civil 3D 2018"
        Me.rad2018.UseVisualStyleBackColor = True
        '
        'rad2016
        '
        Me.rad2016.AutoSize = True
        Me.rad2016.Location = New System.Drawing.Point(103, 20)
        Me.rad2016.Name = "rad2016"
        Me.rad2016.Size = New System.Drawing.Size(88, 17)
        Me.rad2016.TabIndex = 42
        Me.rad2016.TabStop = True
        Me.rad2016.Text = "Civil 3D 2016"
        Me.rad2016.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(514, 595)
        Me.Controls.Add(Me.ckForceDownload)
        Me.Controls.Add(Me.btnZipFile)
        Me.Controls.Add(Me.txtZipFile)
        Me.Controls.Add(Me.ckRemoveMaint)
        Me.Controls.Add(Me.btnPatch)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.grpUserMode)
        Me.Controls.Add(Me.ckSkipDownloadZip)
        Me.Controls.Add(Me.lblStandardsPath)
        Me.Controls.Add(Me.btnStandardsBrowse)
        Me.Controls.Add(Me.txtExtractPath)
        Me.Controls.Add(Me.btnWhatsNew)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.pBar)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpInstallScripts)
        Me.Controls.Add(Me.grpDeploymentType)
        Me.Controls.Add(Me.grpFTPDownload)
        Me.Controls.Add(Me.grpCivil3D)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "DalnoLio Civil 3D Standards Downloader"
        Me.grpCivil3D.ResumeLayout(False)
        Me.grpCivil3D.PerformLayout()
        Me.grpFTPDownload.ResumeLayout(False)
        Me.grpFTPDownload.PerformLayout()
        Me.grpDeploymentType.ResumeLayout(False)
        Me.grpDeploymentType.PerformLayout()
        Me.grpInstallScripts.ResumeLayout(False)
        Me.grpInstallScripts.PerformLayout()
        Me.grpUserMode.ResumeLayout(False)
        Me.grpUserMode.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpCivil3D As System.Windows.Forms.GroupBox
    Friend WithEvents grpFTPDownload As System.Windows.Forms.GroupBox
    Friend WithEvents lblDownloadPath As System.Windows.Forms.Label
    Friend WithEvents listFTPZipFiles As System.Windows.Forms.ListBox
    Friend WithEvents txtDownloadFile As System.Windows.Forms.TextBox
    Friend WithEvents txtDownloadPath As System.Windows.Forms.TextBox
    Friend WithEvents lblDownloadFile As System.Windows.Forms.Label
    Friend WithEvents grpDeploymentType As System.Windows.Forms.GroupBox
    Friend WithEvents radLocal As System.Windows.Forms.RadioButton
    Friend WithEvents radServer As System.Windows.Forms.RadioButton
    Friend WithEvents grpInstallScripts As System.Windows.Forms.GroupBox
    Friend WithEvents txtInstallScript As System.Windows.Forms.TextBox
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents pBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents ckAutoUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents btnWhatsNew As System.Windows.Forms.Button
    Friend WithEvents btnStandardsBrowse As System.Windows.Forms.Button
    Friend WithEvents txtExtractPath As System.Windows.Forms.TextBox
    Friend WithEvents lblStandardsPath As System.Windows.Forms.Label
    Friend WithEvents ckSkipDownloadZip As System.Windows.Forms.CheckBox
    Friend WithEvents grpUserMode As System.Windows.Forms.GroupBox
    Friend WithEvents radAdvanced As System.Windows.Forms.RadioButton
    Friend WithEvents radExpress As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents btnPatch As System.Windows.Forms.Button
    Friend WithEvents ckRemoveMaint As CheckBox
    Friend WithEvents txtZipFile As TextBox
    Friend WithEvents btnZipFile As Button
    Friend WithEvents ckForceDownload As CheckBox
    Friend WithEvents rad2016 As RadioButton
    Friend WithEvents rad2018 As RadioButton
End Class
