<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExpress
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExpress))
        Me.grpCivil3D = New System.Windows.Forms.GroupBox()
        Me.ck2016 = New System.Windows.Forms.CheckBox()
        Me.ck2018 = New System.Windows.Forms.CheckBox()
        Me.pBar = New System.Windows.Forms.ProgressBar()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.btnWhatsNew = New System.Windows.Forms.Button()
        Me.grpAutoUpdate = New System.Windows.Forms.GroupBox()
        Me.radUpdateHold = New System.Windows.Forms.RadioButton()
        Me.radAutoUpdate = New System.Windows.Forms.RadioButton()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblBundleMessage = New System.Windows.Forms.Label()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.grpCivil3D.SuspendLayout()
        Me.grpAutoUpdate.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpCivil3D
        '
        Me.grpCivil3D.Controls.Add(Me.ck2016)
        Me.grpCivil3D.Controls.Add(Me.ck2018)
        Me.grpCivil3D.Location = New System.Drawing.Point(21, 12)
        Me.grpCivil3D.Name = "grpCivil3D"
        Me.grpCivil3D.Size = New System.Drawing.Size(197, 45)
        Me.grpCivil3D.TabIndex = 1
        Me.grpCivil3D.TabStop = False
        Me.grpCivil3D.Text = "Civil 3D Version"
        '
        'ck2016
        '
        Me.ck2016.AutoSize = True
        Me.ck2016.Location = New System.Drawing.Point(105, 19)
        Me.ck2016.Name = "ck2016"
        Me.ck2016.Size = New System.Drawing.Size(89, 17)
        Me.ck2016.TabIndex = 5
        Me.ck2016.Text = "Civil 3D 2016"
        Me.ck2016.UseVisualStyleBackColor = True
        '
        'ck2018
        '
        Me.ck2018.AutoSize = True
        Me.ck2018.Location = New System.Drawing.Point(9, 19)
        Me.ck2018.Name = "ck2018"
        Me.ck2018.Size = New System.Drawing.Size(89, 17)
        Me.ck2018.TabIndex = 4
        Me.ck2018.Text = "Civil 3D 2018"
        Me.ck2018.UseVisualStyleBackColor = True
        '
        'pBar
        '
        Me.pBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pBar.Location = New System.Drawing.Point(11, 137)
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(469, 18)
        Me.pBar.TabIndex = 28
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(124, 63)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(78, 25)
        Me.btnExit.TabIndex = 27
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(30, 63)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(78, 25)
        Me.btnOK.TabIndex = 26
        Me.btnOK.Text = "Deploy"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnSettings
        '
        Me.btnSettings.Location = New System.Drawing.Point(404, 80)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(50, 18)
        Me.btnSettings.TabIndex = 30
        Me.btnSettings.Text = "Settings"
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'btnWhatsNew
        '
        Me.btnWhatsNew.Location = New System.Drawing.Point(380, 21)
        Me.btnWhatsNew.Name = "btnWhatsNew"
        Me.btnWhatsNew.Size = New System.Drawing.Size(100, 24)
        Me.btnWhatsNew.TabIndex = 31
        Me.btnWhatsNew.Text = "See What's New"
        Me.btnWhatsNew.UseVisualStyleBackColor = True
        '
        'grpAutoUpdate
        '
        Me.grpAutoUpdate.Controls.Add(Me.radUpdateHold)
        Me.grpAutoUpdate.Controls.Add(Me.radAutoUpdate)
        Me.grpAutoUpdate.Location = New System.Drawing.Point(224, 12)
        Me.grpAutoUpdate.Name = "grpAutoUpdate"
        Me.grpAutoUpdate.Size = New System.Drawing.Size(150, 76)
        Me.grpAutoUpdate.TabIndex = 32
        Me.grpAutoUpdate.TabStop = False
        Me.grpAutoUpdate.Text = "Update"
        '
        'radUpdateHold
        '
        Me.radUpdateHold.AutoSize = True
        Me.radUpdateHold.Location = New System.Drawing.Point(9, 51)
        Me.radUpdateHold.Name = "radUpdateHold"
        Me.radUpdateHold.Size = New System.Drawing.Size(130, 17)
        Me.radUpdateHold.TabIndex = 1
        Me.radUpdateHold.TabStop = True
        Me.radUpdateHold.Text = "Download and Prompt"
        Me.radUpdateHold.UseVisualStyleBackColor = True
        '
        'radAutoUpdate
        '
        Me.radAutoUpdate.AutoSize = True
        Me.radAutoUpdate.Location = New System.Drawing.Point(9, 19)
        Me.radAutoUpdate.Name = "radAutoUpdate"
        Me.radAutoUpdate.Size = New System.Drawing.Size(124, 17)
        Me.radAutoUpdate.TabIndex = 0
        Me.radAutoUpdate.TabStop = True
        Me.radAutoUpdate.Text = "Download and Install"
        Me.radAutoUpdate.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.Location = New System.Drawing.Point(11, 117)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(469, 16)
        Me.lblMessage.TabIndex = 29
        Me.lblMessage.Text = "lblMessage"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblVersion
        '
        Me.lblVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(11, 101)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(469, 16)
        Me.lblVersion.TabIndex = 33
        Me.lblVersion.Text = "lblVersion"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBundleMessage
        '
        Me.lblBundleMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBundleMessage.Location = New System.Drawing.Point(11, 160)
        Me.lblBundleMessage.Name = "lblBundleMessage"
        Me.lblBundleMessage.Size = New System.Drawing.Size(469, 16)
        Me.lblBundleMessage.TabIndex = 34
        Me.lblBundleMessage.Text = "lblBundleMessage"
        Me.lblBundleMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(380, 49)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(100, 25)
        Me.btnReset.TabIndex = 35
        Me.btnReset.Text = "Reset Settings"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'frmExpress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 180)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.lblBundleMessage)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.grpAutoUpdate)
        Me.Controls.Add(Me.btnWhatsNew)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.pBar)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpCivil3D)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmExpress"
        Me.Text = "DalnoLio Civil 3D Standards Downloader"
        Me.grpCivil3D.ResumeLayout(False)
        Me.grpCivil3D.PerformLayout()
        Me.grpAutoUpdate.ResumeLayout(False)
        Me.grpAutoUpdate.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpCivil3D As System.Windows.Forms.GroupBox
    Friend WithEvents pBar As System.Windows.Forms.ProgressBar
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents btnWhatsNew As System.Windows.Forms.Button
    Friend WithEvents grpAutoUpdate As System.Windows.Forms.GroupBox
    Friend WithEvents radUpdateHold As System.Windows.Forms.RadioButton
    Friend WithEvents radAutoUpdate As System.Windows.Forms.RadioButton
    Friend WithEvents ck2016 As System.Windows.Forms.CheckBox
    Friend WithEvents ck2018 As System.Windows.Forms.CheckBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblBundleMessage As System.Windows.Forms.Label
    Friend WithEvents btnReset As System.Windows.Forms.Button
End Class
