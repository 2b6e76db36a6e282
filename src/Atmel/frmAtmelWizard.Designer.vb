Namespace Atmel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAtmelWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAtmelWizard))
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.pnlTabs = New libMELNENO.Controls.GradientPanel()
        Me.btnpnlNavButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdStartOver = New System.Windows.Forms.Button()
        Me.cmdPrev = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.pnlProgram = New System.Windows.Forms.Panel()
        Me.pnlProgramStatus = New System.Windows.Forms.Panel()
        Me.lblProgStatus = New System.Windows.Forms.Label()
        Me.lblProgram = New System.Windows.Forms.Label()
        Me.cmdProgram = New System.Windows.Forms.Button()
        Me.pnlProgFiles = New System.Windows.Forms.Panel()
        Me.lblProgFileEeprom = New System.Windows.Forms.Label()
        Me.lblProgFileFlash = New System.Windows.Forms.Label()
        Me.cmdProgFileEeprom = New System.Windows.Forms.Button()
        Me.cmdProgFileFlash = New System.Windows.Forms.Button()
        Me.lblProgFiles = New System.Windows.Forms.Label()
        Me.pnlCheckSig = New System.Windows.Forms.Panel()
        Me.lblSigStatus = New System.Windows.Forms.Label()
        Me.pnlStartPage = New System.Windows.Forms.Panel()
        Me.optStartupProgramByFiles = New System.Windows.Forms.RadioButton()
        Me.optStartupNone = New System.Windows.Forms.RadioButton()
        Me.optStartupSig = New System.Windows.Forms.RadioButton()
        Me.lblStartup = New System.Windows.Forms.Label()
        Me.pnlNoOption = New System.Windows.Forms.Panel()
        Me.lblNoOption = New System.Windows.Forms.Label()
        Me.pnlTabs.SuspendLayout()
        Me.btnpnlNavButtons.SuspendLayout()
        Me.pnlProgram.SuspendLayout()
        Me.pnlProgramStatus.SuspendLayout()
        Me.pnlProgFiles.SuspendLayout()
        Me.pnlCheckSig.SuspendLayout()
        Me.pnlStartPage.SuspendLayout()
        Me.pnlNoOption.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTabs
        '
        Me.pnlTabs.BackgroundImage = CType(resources.GetObject("pnlTabs.BackgroundImage"), System.Drawing.Image)
        Me.pnlTabs.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlTabs.Controls.Add(Me.btnpnlNavButtons)
        Me.pnlTabs.Controls.Add(Me.pnlProgram)
        Me.pnlTabs.Controls.Add(Me.pnlProgFiles)
        Me.pnlTabs.Controls.Add(Me.pnlCheckSig)
        Me.pnlTabs.Controls.Add(Me.pnlStartPage)
        Me.pnlTabs.Controls.Add(Me.pnlNoOption)
        Me.pnlTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTabs.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.pnlTabs.Location = New System.Drawing.Point(0, 0)
        Me.pnlTabs.Name = "pnlTabs"
        Me.pnlTabs.PageEndColor = System.Drawing.Color.White
        Me.pnlTabs.PageStartColor = System.Drawing.Color.Gold
        Me.pnlTabs.Size = New System.Drawing.Size(987, 593)
        Me.pnlTabs.TabIndex = 4
        '
        'btnpnlNavButtons
        '
        Me.btnpnlNavButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnpnlNavButtons.BackColor = System.Drawing.Color.Transparent
        Me.btnpnlNavButtons.ColumnCount = 4
        Me.btnpnlNavButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.btnpnlNavButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.btnpnlNavButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.btnpnlNavButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.btnpnlNavButtons.Controls.Add(Me.cmdStartOver, 0, 0)
        Me.btnpnlNavButtons.Controls.Add(Me.cmdPrev, 1, 0)
        Me.btnpnlNavButtons.Controls.Add(Me.cmdNext, 2, 0)
        Me.btnpnlNavButtons.Controls.Add(Me.cmdCancel, 3, 0)
        Me.btnpnlNavButtons.Location = New System.Drawing.Point(654, 554)
        Me.btnpnlNavButtons.Name = "btnpnlNavButtons"
        Me.btnpnlNavButtons.RowCount = 1
        Me.btnpnlNavButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.btnpnlNavButtons.Size = New System.Drawing.Size(324, 30)
        Me.btnpnlNavButtons.TabIndex = 6
        '
        'cmdStartOver
        '
        Me.cmdStartOver.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdStartOver.BackColor = System.Drawing.Color.White
        Me.cmdStartOver.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdStartOver.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.cmdStartOver.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.cmdStartOver.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdStartOver.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdStartOver.ForeColor = System.Drawing.Color.Black
        Me.cmdStartOver.Location = New System.Drawing.Point(3, 4)
        Me.cmdStartOver.Name = "cmdStartOver"
        Me.cmdStartOver.Size = New System.Drawing.Size(75, 23)
        Me.cmdStartOver.TabIndex = 1
        Me.cmdStartOver.Text = "&Start Over"
        Me.cmdStartOver.UseVisualStyleBackColor = False
        '
        'cmdPrev
        '
        Me.cmdPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrev.BackColor = System.Drawing.Color.White
        Me.cmdPrev.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdPrev.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.cmdPrev.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.cmdPrev.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdPrev.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrev.ForeColor = System.Drawing.Color.Black
        Me.cmdPrev.Location = New System.Drawing.Point(84, 4)
        Me.cmdPrev.Name = "cmdPrev"
        Me.cmdPrev.Size = New System.Drawing.Size(75, 23)
        Me.cmdPrev.TabIndex = 2
        Me.cmdPrev.Text = "<< &Previous"
        Me.cmdPrev.UseVisualStyleBackColor = False
        '
        'cmdNext
        '
        Me.cmdNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNext.BackColor = System.Drawing.Color.White
        Me.cmdNext.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdNext.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.cmdNext.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.cmdNext.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNext.ForeColor = System.Drawing.Color.Black
        Me.cmdNext.Location = New System.Drawing.Point(165, 4)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(75, 23)
        Me.cmdNext.TabIndex = 3
        Me.cmdNext.Text = "&Next >>"
        Me.cmdNext.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.Color.White
        Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdCancel.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.cmdCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.cmdCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.ForeColor = System.Drawing.Color.Black
        Me.cmdCancel.Location = New System.Drawing.Point(246, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'pnlProgram
        '
        Me.pnlProgram.BackColor = System.Drawing.Color.Transparent
        Me.pnlProgram.Controls.Add(Me.pnlProgramStatus)
        Me.pnlProgram.Controls.Add(Me.lblProgram)
        Me.pnlProgram.Controls.Add(Me.cmdProgram)
        Me.pnlProgram.Location = New System.Drawing.Point(223, 181)
        Me.pnlProgram.Name = "pnlProgram"
        Me.pnlProgram.Size = New System.Drawing.Size(208, 214)
        Me.pnlProgram.TabIndex = 5
        '
        'pnlProgramStatus
        '
        Me.pnlProgramStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlProgramStatus.AutoScroll = True
        Me.pnlProgramStatus.Controls.Add(Me.lblProgStatus)
        Me.pnlProgramStatus.Location = New System.Drawing.Point(23, 78)
        Me.pnlProgramStatus.Name = "pnlProgramStatus"
        Me.pnlProgramStatus.Size = New System.Drawing.Size(175, 94)
        Me.pnlProgramStatus.TabIndex = 5
        '
        'lblProgStatus
        '
        Me.lblProgStatus.AutoSize = True
        Me.lblProgStatus.Location = New System.Drawing.Point(0, 0)
        Me.lblProgStatus.Name = "lblProgStatus"
        Me.lblProgStatus.Size = New System.Drawing.Size(16, 13)
        Me.lblProgStatus.TabIndex = 0
        Me.lblProgStatus.Text = "..."
        '
        'lblProgram
        '
        Me.lblProgram.AutoSize = True
        Me.lblProgram.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgram.Location = New System.Drawing.Point(20, 20)
        Me.lblProgram.Name = "lblProgram"
        Me.lblProgram.Size = New System.Drawing.Size(185, 13)
        Me.lblProgram.TabIndex = 4
        Me.lblProgram.Text = "This will re-program the device:"
        '
        'cmdProgram
        '
        Me.cmdProgram.BackColor = System.Drawing.Color.White
        Me.cmdProgram.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdProgram.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.cmdProgram.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.cmdProgram.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdProgram.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdProgram.ForeColor = System.Drawing.Color.Black
        Me.cmdProgram.Location = New System.Drawing.Point(23, 49)
        Me.cmdProgram.Name = "cmdProgram"
        Me.cmdProgram.Size = New System.Drawing.Size(75, 23)
        Me.cmdProgram.TabIndex = 3
        Me.cmdProgram.Text = "Program"
        Me.cmdProgram.UseVisualStyleBackColor = False
        '
        'pnlProgFiles
        '
        Me.pnlProgFiles.BackColor = System.Drawing.Color.Transparent
        Me.pnlProgFiles.Controls.Add(Me.lblProgFileEeprom)
        Me.pnlProgFiles.Controls.Add(Me.lblProgFileFlash)
        Me.pnlProgFiles.Controls.Add(Me.cmdProgFileEeprom)
        Me.pnlProgFiles.Controls.Add(Me.cmdProgFileFlash)
        Me.pnlProgFiles.Controls.Add(Me.lblProgFiles)
        Me.pnlProgFiles.Location = New System.Drawing.Point(3, 181)
        Me.pnlProgFiles.Name = "pnlProgFiles"
        Me.pnlProgFiles.Size = New System.Drawing.Size(214, 128)
        Me.pnlProgFiles.TabIndex = 4
        '
        'lblProgFileEeprom
        '
        Me.lblProgFileEeprom.AutoSize = True
        Me.lblProgFileEeprom.Location = New System.Drawing.Point(104, 100)
        Me.lblProgFileEeprom.Name = "lblProgFileEeprom"
        Me.lblProgFileEeprom.Size = New System.Drawing.Size(16, 13)
        Me.lblProgFileEeprom.TabIndex = 5
        Me.lblProgFileEeprom.Text = "..."
        '
        'lblProgFileFlash
        '
        Me.lblProgFileFlash.AutoSize = True
        Me.lblProgFileFlash.Location = New System.Drawing.Point(104, 54)
        Me.lblProgFileFlash.Name = "lblProgFileFlash"
        Me.lblProgFileFlash.Size = New System.Drawing.Size(16, 13)
        Me.lblProgFileFlash.TabIndex = 4
        Me.lblProgFileFlash.Text = "..."
        '
        'cmdProgFileEeprom
        '
        Me.cmdProgFileEeprom.BackColor = System.Drawing.Color.White
        Me.cmdProgFileEeprom.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdProgFileEeprom.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.cmdProgFileEeprom.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.cmdProgFileEeprom.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdProgFileEeprom.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdProgFileEeprom.ForeColor = System.Drawing.Color.Black
        Me.cmdProgFileEeprom.Location = New System.Drawing.Point(23, 95)
        Me.cmdProgFileEeprom.Name = "cmdProgFileEeprom"
        Me.cmdProgFileEeprom.Size = New System.Drawing.Size(75, 23)
        Me.cmdProgFileEeprom.TabIndex = 3
        Me.cmdProgFileEeprom.Text = "Eeprom"
        Me.cmdProgFileEeprom.UseVisualStyleBackColor = False
        '
        'cmdProgFileFlash
        '
        Me.cmdProgFileFlash.BackColor = System.Drawing.Color.White
        Me.cmdProgFileFlash.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdProgFileFlash.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.cmdProgFileFlash.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.cmdProgFileFlash.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdProgFileFlash.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdProgFileFlash.ForeColor = System.Drawing.Color.Black
        Me.cmdProgFileFlash.Location = New System.Drawing.Point(23, 49)
        Me.cmdProgFileFlash.Name = "cmdProgFileFlash"
        Me.cmdProgFileFlash.Size = New System.Drawing.Size(75, 23)
        Me.cmdProgFileFlash.TabIndex = 2
        Me.cmdProgFileFlash.Text = "Flash"
        Me.cmdProgFileFlash.UseVisualStyleBackColor = False
        '
        'lblProgFiles
        '
        Me.lblProgFiles.AutoSize = True
        Me.lblProgFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgFiles.Location = New System.Drawing.Point(20, 20)
        Me.lblProgFiles.Name = "lblProgFiles"
        Me.lblProgFiles.Size = New System.Drawing.Size(181, 13)
        Me.lblProgFiles.TabIndex = 0
        Me.lblProgFiles.Text = "Select the files for this device:"
        '
        'pnlCheckSig
        '
        Me.pnlCheckSig.BackColor = System.Drawing.Color.Transparent
        Me.pnlCheckSig.Controls.Add(Me.lblSigStatus)
        Me.pnlCheckSig.Location = New System.Drawing.Point(12, 378)
        Me.pnlCheckSig.Name = "pnlCheckSig"
        Me.pnlCheckSig.Size = New System.Drawing.Size(37, 33)
        Me.pnlCheckSig.TabIndex = 2
        '
        'lblSigStatus
        '
        Me.lblSigStatus.AutoSize = True
        Me.lblSigStatus.Location = New System.Drawing.Point(20, 20)
        Me.lblSigStatus.Name = "lblSigStatus"
        Me.lblSigStatus.Size = New System.Drawing.Size(16, 13)
        Me.lblSigStatus.TabIndex = 0
        Me.lblSigStatus.Text = "..."
        '
        'pnlStartPage
        '
        Me.pnlStartPage.BackColor = System.Drawing.Color.Transparent
        Me.pnlStartPage.Controls.Add(Me.optStartupProgramByFiles)
        Me.pnlStartPage.Controls.Add(Me.optStartupNone)
        Me.pnlStartPage.Controls.Add(Me.optStartupSig)
        Me.pnlStartPage.Controls.Add(Me.lblStartup)
        Me.pnlStartPage.Location = New System.Drawing.Point(3, 3)
        Me.pnlStartPage.Name = "pnlStartPage"
        Me.pnlStartPage.Size = New System.Drawing.Size(407, 172)
        Me.pnlStartPage.TabIndex = 0
        '
        'optStartupProgramByFiles
        '
        Me.optStartupProgramByFiles.AutoSize = True
        Me.optStartupProgramByFiles.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.optStartupProgramByFiles.Location = New System.Drawing.Point(23, 95)
        Me.optStartupProgramByFiles.Name = "optStartupProgramByFiles"
        Me.optStartupProgramByFiles.Size = New System.Drawing.Size(205, 30)
        Me.optStartupProgramByFiles.TabIndex = 2
        Me.optStartupProgramByFiles.Text = "Program Device By Selecting Files" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Selects the files to p" & _
            "rogram the device"
        Me.optStartupProgramByFiles.UseVisualStyleBackColor = True
        '
        'optStartupNone
        '
        Me.optStartupNone.AutoSize = True
        Me.optStartupNone.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.optStartupNone.Location = New System.Drawing.Point(23, 146)
        Me.optStartupNone.Name = "optStartupNone"
        Me.optStartupNone.Size = New System.Drawing.Size(174, 17)
        Me.optStartupNone.TabIndex = 1
        Me.optStartupNone.Text = "This option will do nothing good"
        Me.optStartupNone.UseVisualStyleBackColor = True
        Me.optStartupNone.Visible = False
        '
        'optStartupSig
        '
        Me.optStartupSig.AutoSize = True
        Me.optStartupSig.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.optStartupSig.Checked = True
        Me.optStartupSig.Location = New System.Drawing.Point(23, 49)
        Me.optStartupSig.Name = "optStartupSig"
        Me.optStartupSig.Size = New System.Drawing.Size(381, 30)
        Me.optStartupSig.TabIndex = 0
        Me.optStartupSig.TabStop = True
        Me.optStartupSig.Text = "Read Signature" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Using this option will help indicate i" & _
            "f you are connected to the proper device"
        Me.optStartupSig.UseVisualStyleBackColor = True
        '
        'lblStartup
        '
        Me.lblStartup.AutoSize = True
        Me.lblStartup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartup.Location = New System.Drawing.Point(20, 20)
        Me.lblStartup.Name = "lblStartup"
        Me.lblStartup.Size = New System.Drawing.Size(126, 13)
        Me.lblStartup.TabIndex = 0
        Me.lblStartup.Text = "Please select a task:"
        '
        'pnlNoOption
        '
        Me.pnlNoOption.BackColor = System.Drawing.Color.Transparent
        Me.pnlNoOption.Controls.Add(Me.lblNoOption)
        Me.pnlNoOption.Location = New System.Drawing.Point(12, 417)
        Me.pnlNoOption.Name = "pnlNoOption"
        Me.pnlNoOption.Size = New System.Drawing.Size(254, 36)
        Me.pnlNoOption.TabIndex = 1
        '
        'lblNoOption
        '
        Me.lblNoOption.AutoSize = True
        Me.lblNoOption.Location = New System.Drawing.Point(20, 20)
        Me.lblNoOption.Name = "lblNoOption"
        Me.lblNoOption.Size = New System.Drawing.Size(215, 13)
        Me.lblNoOption.TabIndex = 0
        Me.lblNoOption.Text = "You were not supposed to select that option"
        '
        'frmAtmelWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(987, 593)
        Me.Controls.Add(Me.pnlTabs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(417, 192)
        Me.Name = "frmAtmelWizard"
        Me.Text = "Device Programming Wizard"
        Me.pnlTabs.ResumeLayout(False)
        Me.btnpnlNavButtons.ResumeLayout(False)
        Me.pnlProgram.ResumeLayout(False)
        Me.pnlProgram.PerformLayout()
        Me.pnlProgramStatus.ResumeLayout(False)
        Me.pnlProgramStatus.PerformLayout()
        Me.pnlProgFiles.ResumeLayout(False)
        Me.pnlProgFiles.PerformLayout()
        Me.pnlCheckSig.ResumeLayout(False)
        Me.pnlCheckSig.PerformLayout()
        Me.pnlStartPage.ResumeLayout(False)
        Me.pnlStartPage.PerformLayout()
        Me.pnlNoOption.ResumeLayout(False)
        Me.pnlNoOption.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents pnlCheckSig As System.Windows.Forms.Panel
    Friend WithEvents lblSigStatus As System.Windows.Forms.Label
    Friend WithEvents pnlNoOption As System.Windows.Forms.Panel
    Friend WithEvents lblNoOption As System.Windows.Forms.Label
    Friend WithEvents pnlStartPage As System.Windows.Forms.Panel
    Friend WithEvents lblStartup As System.Windows.Forms.Label
    Friend WithEvents pnlTabs As libMELNENO.Controls.GradientPanel
    Friend WithEvents optStartupNone As System.Windows.Forms.RadioButton
    Friend WithEvents optStartupSig As System.Windows.Forms.RadioButton
    Friend WithEvents cmdStartOver As System.Windows.Forms.Button
    Friend WithEvents optStartupProgramByFiles As System.Windows.Forms.RadioButton
    Friend WithEvents pnlProgFiles As System.Windows.Forms.Panel
    Friend WithEvents lblProgFiles As System.Windows.Forms.Label
    Friend WithEvents lblProgFileEeprom As System.Windows.Forms.Label
    Friend WithEvents lblProgFileFlash As System.Windows.Forms.Label
    Friend WithEvents cmdProgFileEeprom As System.Windows.Forms.Button
    Friend WithEvents cmdProgFileFlash As System.Windows.Forms.Button
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pnlProgram As System.Windows.Forms.Panel
    Friend WithEvents lblProgStatus As System.Windows.Forms.Label
    Friend WithEvents cmdProgram As System.Windows.Forms.Button
    Friend WithEvents lblProgram As System.Windows.Forms.Label
    Friend WithEvents btnpnlNavButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlProgramStatus As System.Windows.Forms.Panel
End Class
End Namespace
