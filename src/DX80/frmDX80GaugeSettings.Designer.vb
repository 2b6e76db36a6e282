Namespace DX80
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDX80GaugeSettings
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblPresets = New System.Windows.Forms.Label()
        Me.cboPresets = New System.Windows.Forms.ComboBox()
        Me.cmdSavePreset = New System.Windows.Forms.Button()
        Me.tblGauges = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdReadDevice = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblPresets
        '
        Me.lblPresets.AutoSize = True
        Me.lblPresets.Location = New System.Drawing.Point(12, 15)
        Me.lblPresets.Name = "lblPresets"
        Me.lblPresets.Text = "Preset:"
        '
        'cboPresets
        '
        Me.cboPresets.Location = New System.Drawing.Point(70, 12)
        Me.cboPresets.Name = "cboPresets"
        Me.cboPresets.Size = New System.Drawing.Size(250, 21)
        Me.ToolTip1.SetToolTip(Me.cboPresets, "Choose a preset to load it, or type a name to save the gauges as a preset")
        '
        'cmdSavePreset
        '
        Me.cmdSavePreset.Location = New System.Drawing.Point(330, 10)
        Me.cmdSavePreset.Name = "cmdSavePreset"
        Me.cmdSavePreset.Size = New System.Drawing.Size(110, 25)
        Me.cmdSavePreset.Text = "Save as Preset"
        Me.ToolTip1.SetToolTip(Me.cmdSavePreset, "Save the gauges under the preset name typed above")
        '
        'tblGauges
        '
        Me.tblGauges.AutoSize = True
        Me.tblGauges.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblGauges.ColumnCount = 5
        Me.tblGauges.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.tblGauges.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tblGauges.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tblGauges.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tblGauges.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.tblGauges.Location = New System.Drawing.Point(12, 45)
        Me.tblGauges.Name = "tblGauges"
        Me.tblGauges.Size = New System.Drawing.Size(545, 125)
        '
        'cmdReadDevice
        '
        Me.cmdReadDevice.Location = New System.Drawing.Point(12, 185)
        Me.cmdReadDevice.Name = "cmdReadDevice"
        Me.cmdReadDevice.Size = New System.Drawing.Size(110, 25)
        Me.cmdReadDevice.Text = "Read Device"
        Me.ToolTip1.SetToolTip(Me.cmdReadDevice, "Read the output types of the chosen I/O points from the device")
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(372, 185)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(90, 25)
        Me.cmdSave.Text = "Save"
        Me.ToolTip1.SetToolTip(Me.cmdSave, "Save the gauge and I/O settings and close")
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(467, 185)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 25)
        Me.cmdCancel.Text = "Cancel"
        '
        'frmDX80GaugeSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(570, 222)
        Me.Controls.Add(Me.lblPresets)
        Me.Controls.Add(Me.cboPresets)
        Me.Controls.Add(Me.cmdSavePreset)
        Me.Controls.Add(Me.tblGauges)
        Me.Controls.Add(Me.cmdReadDevice)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDX80GaugeSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Gauge Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblPresets As System.Windows.Forms.Label
    Friend WithEvents cboPresets As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSavePreset As System.Windows.Forms.Button
    Friend WithEvents tblGauges As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdReadDevice As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
