''' <summary>
''' A host program's window: three device monitor gauges loaded from the gauge settings file, a
''' button for the gauge settings dialog and one for the AVR programming wizard.
''' </summary>
Public Class frmExample
    Inherits Form

    Private ReadOnly pnlGauges As New Panel With {.Dock = DockStyle.Fill}
    Private ReadOnly UctGauges As New List(Of libGauges.ctlMultiGauge)

    Public Sub New()
        Text = "libMELNENO example"
        ClientSize = New Size(660, 215)
        For i As Integer = 0 To 2
            UctGauges.Add(clsDeviceMonitorGauge.GetMultiGaugePanel(i))
            UctGauges(i).Location = New Point(10 + i * 215, 10)
            pnlGauges.Controls.Add(UctGauges(i))
        Next
        Dim btnSettings As New Button With {.Text = "Gauge Settings...", .Location = New Point(10, 182), .AutoSize = True}
        Dim btnWizard As New Button With {.Text = "AVR Wizard...", .Location = New Point(150, 182), .AutoSize = True}
        AddHandler btnSettings.Click, Sub() clsDeviceMonitorGauge.ShowSettingsWindow(Me, AddressOf SettingsSaved, AddressOf SettingsError, AddressOf DeviceRead, AddressOf PresetSaved, True)
        AddHandler btnWizard.Click, Sub() Call New Atmel.frmAtmelWizard().ShowDialog(Me)
        pnlGauges.Controls.AddRange({btnSettings, btnWizard})
        Controls.Add(pnlGauges)
        LoadGauges()
    End Sub

    ''' <summary>Until the settings dialog saves them, there are no gauge settings to load.</summary>
    Private Sub LoadGauges()
        If IO.File.Exists(clsDeviceMonitorGaugeSettings.SettingsFileGauges()) Then clsDeviceMonitorGauge.LoadGaugeSettings(pnlGauges, UctGauges)
    End Sub

    Private Sub SettingsSaved(CIO As clsDeviceMonitorSettingsList, CGauges As clsDeviceMonitorGaugeSettingsList)
        LoadGauges()
    End Sub

    Private Sub SettingsError(ex As Exception)
        MsgBox(ex.Message, MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>This host has no device connection, so a read leaves the I/O types as they are.</summary>
    Private Sub DeviceRead(CIO As clsDeviceMonitorSettingsList)
    End Sub

    Private Sub PresetSaved(sName As String)
        Text = "libMELNENO example - preset " & sName & " saved"
    End Sub

    <STAThread>
    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New frmExample)
    End Sub

End Class
