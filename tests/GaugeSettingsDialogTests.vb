Imports libMELNENO.MELNENO.DX80

''' <summary>
''' Each test gets a fresh instance, and xUnit calls Dispose after each test. The constructor calls
''' Dispose as well, so settings files and directories left behind by an earlier run never reach the
''' dialog.
''' </summary>
Public Class GaugeSettingsDialogTests
    Implements IDisposable

    ''' <summary>
    ''' Collects, in arrival order, every object the dialog hands to the owner's callbacks. On save
    ''' these are the IO list and then the gauge list. It also receives exceptions and saved preset
    ''' names. The tests count and index into it, so the order matters.
    ''' </summary>
    Private evs As New List(Of Object)
    Private ReadOnly sGauges As String = clsDeviceMonitorGaugeSettings.SettingsFileGauges()
    Private ReadOnly sIO As String = clsDeviceMonitorSettings.SettingsFileIO()
    ''' <summary>
    ''' Preset name used by the presets test. Dispose removes its gauge and IO files along with the
    ''' current settings files.
    ''' </summary>
    Private Const sPRESET As String = "zzDialogTest"

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' These paths are also built for an empty preset name, because the presets test checks
        ' that saving under a blank name writes nothing there.
        For Each s In {sGauges, sIO, clsDeviceMonitorPreset.GetGaugeSettingsFilePath(sPRESET), clsDeviceMonitorPreset.GetIOSettingsFilePath(sPRESET),
                            clsDeviceMonitorPreset.GetIOSettingsFilePath(""), clsDeviceMonitorPreset.GetGaugeSettingsFilePath("")}
            ' The directory check comes first because the error test makes sGauges a directory,
            ' and File.Exists is false for a directory. Directory.Delete without recursion only
            ' removes it while it is empty.
            If Directory.Exists(s) Then Directory.Delete(s) Else If File.Exists(s) Then File.Delete(s)
        Next
        For Each s In {clsDeviceMonitorPreset.PresetsDirectory, clsDeviceMonitorPreset.BannerUserDirectory}
            ' The shared directories are removed only when empty, so entries put there by anything
            ' else are kept.
            If Directory.Exists(s) AndAlso Not Directory.EnumerateFileSystemEntries(s).Any Then Directory.Delete(s)
        Next
    End Sub

    ''' <summary>
    ''' Opens the dialog through ShowSettingsWindow and drives it from a timer inside its modal
    ''' loop. Events land in evs; the device read sets Temp C on every point asked for.
    ''' </summary>
    Private Sub Show(act As Action(Of Form))
        ' Carries a failure out of the timer handler so it can be rethrown on the test's own stack
        ' after the dialog has closed.
        Dim err As Exception = Nothing
        ' A Windows Forms timer, so Tick is raised on the UI thread from within the dialog's modal
        ' loop. This lets the action run while ShowSettingsWindow is still blocked.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' Stopping first makes the action run once, even if it pumps
                               ' messages or takes longer than the interval.
                               t.Stop()
                               ' First throws if the dialog is not open yet. The 100 ms delay
                               ' gives ShowSettingsWindow time to show it.
                               Dim f As Form = Application.OpenForms.OfType(Of frmDX80GaugeSettings).First
                               Try
                                   act(f)
                               Catch ex As Exception
                                   err = ex
                               Finally
                                   ' Closing in Finally lets ShowSettingsWindow return even when
                                   ' an assertion fails, which keeps the test from hanging. A Save
                                   ' that already closed and disposed the form is left alone.
                                   If Not f.IsDisposed Then f.Close()
                               End Try
                           End Sub
        ' The timer has to be started before the call below, because that call blocks until the
        ' dialog closes.
        t.Start()
        Using host As New Form
            clsDeviceMonitorGauge.ShowSettingsWindow(host, Sub(io, g) evs.AddRange({io, g}), Sub(ex) evs.Add(ex),
                Sub(io)
                    ' Stands in for the device read. Every point the rows asked for, in each
                    ' device, gets type TempC. Points that were not asked for keep their type.
                    For Each d In io
                        For i = 0 To clsDeviceMonitorSettings.iIO_MAX - 1
                            If d(i) Then d.IOType(i) = DeviceOutputTypes.TempC
                        Next
                    Next
                End Sub, Sub(s) evs.Add(s), False)
        End Using
        If err IsNot Nothing Then Throw New Exception("in dialog", err)
    End Sub

    ''' <summary>
    ''' Searches nested containers too. Single throws if the name is missing or used twice, so a
    ''' renamed control fails loudly.
    ''' </summary>
    Private Shared Function Cbo(f As Form, sName As String) As ComboBox
        Return CType(f.Controls.Find(sName, True).Single, ComboBox)
    End Function

    Private Shared Sub Click(f As Form, sName As String)
        ' PerformClick raises Click the same way a user's click would.
        CType(f.Controls.Find(sName, True).Single, Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ShowSettingsWindow_EditsReadsAndSaves()
        Show(Sub(f)
                 ' No files: empty settings, rows at their defaults, no error.
                 Assert.Empty(evs)
                 Assert.Equal("Custom", Cbo(f, "cboPresets").Items(0))
                 Assert.Equal(clsDeviceMonitorSettings.iNODE_MAX + 1, Cbo(f, "cboDevice3").Items.Count)
                 Assert.Equal("None", Cbo(f, "cboType3").Text)
                 Cbo(f, "cboDevice1").SelectedItem = "Node 2"
                 ' Index 4 is saved as IONumber 5 (see the assertion below), and it enables point
                 ' index 4 of Node 2 in the IO settings.
                 Cbo(f, "cboIO1").SelectedIndex = 4
                 Cbo(f, "cboStyle1").SelectedItem = "Dial"
                 Cbo(f, "cboStyle2").SelectedItem = "Bar"
                 ' The owner's read sets Temp C on every row's point.
                 Click(f, "cmdReadDevice")
                 ' The read reached row 3 as well, whose device and point were never set by the
                 ' test.
                 Assert.Equal("Temp C", Cbo(f, "cboType3").Text)
                 ' The type is chosen after the read, so it replaces the TempC that the read set
                 ' for row 1.
                 Cbo(f, "cboType1").SelectedItem = "4-20 mA"
                 Click(f, "cmdSave")
                 ' A successful Save ends the dialog with OK.
                 Assert.Equal(DialogResult.OK, f.DialogResult)
             End Sub)
        ' One Save raised exactly one IO/gauge pair, and the IO list holds two devices.
        Assert.Equal(2, evs.Count)
        Assert.Equal(2, CType(evs(0), clsDeviceMonitorSettingsList).Count)
        Dim g = CType(evs(1), clsDeviceMonitorGaugeSettingsList)
        ' The files hold what the event carried.
        For Each x In {g, clsDeviceMonitorGauge.LoadGaugeSettings()}
            Assert.Equal(3, x.Count)
            Assert.Equal("Node 2", x(0).Device)
            Assert.Equal(5, x(0).IONumber)
            Assert.Equal(DeviceOutputTypes.mA_420, x(0).Style)
            Assert.Equal(clsDeviceMonitorGaugeSettings.GaugeStyles.Dial, x(0).GaugeStyle)
            Assert.Equal(DeviceOutputTypes.TempC, x(1).Style)
            Assert.Equal(clsDeviceMonitorGaugeSettings.GaugeStyles.Bar, x(1).GaugeStyle)
            Assert.Equal(2, x(1).IONumber)
        Next
        ' Only the points a gauge shows are enabled, with their types.
        Dim n2 = clsDeviceMonitorGauge.LoadIOSettings().ItemByName("Node 2")
        Assert.True(n2.DeviceEnabled)
        ' Out of all 16 indices, only point 4 is on. No point is enabled that no gauge shows.
        Assert.Equal({4}, Enumerable.Range(0, 16).Where(Function(i) n2(i)).ToArray)
        Assert.Equal(DeviceOutputTypes.mA_420, n2.IOType(4))
        Assert.Equal(DeviceOutputTypes.TempC, clsDeviceMonitorGauge.LoadIOSettings().ItemByName("Gateway").IOType(2))
    End Sub

    <Fact>
    Public Sub Presets_EmptyNameSavesNothing_SavedOneLoadsBack()
        Show(Sub(f)
                 Dim cboP = Cbo(f, "cboPresets")
                 Cbo(f, "cboType1").SelectedItem = "Volts"
                 Cbo(f, "cboStyle1").SelectedItem = "Tank"
                 ' A blank or all-space name is treated as no name: no event is raised and no file
                 ' appears under the empty preset name.
                 cboP.Text = "  "
                 Click(f, "cmdSavePreset")
                 Assert.Empty(evs)
                 Assert.False(File.Exists(clsDeviceMonitorPreset.GetIOSettingsFilePath("")))
                 cboP.Text = sPRESET
                 Click(f, "cmdSavePreset")
                 ' A named save raises the name as the only event and adds it to the preset list.
                 Assert.Equal(sPRESET, Assert.Single(evs))
                 Assert.Contains(sPRESET, cboP.Items.Cast(Of String))
                 Cbo(f, "cboType1").SelectedItem = "Discrete"
                 ' Selecting entry 0 ("Custom") leaves the rows as they stand, so the unsaved
                 ' Discrete choice survives.
                 cboP.SelectedIndex = 0
                 Assert.Equal("Discrete", Cbo(f, "cboType1").Text)
                 ' Selecting the saved preset reloads its rows, which replaces Discrete with the
                 ' saved Volts and Tank.
                 cboP.SelectedItem = sPRESET
                 Assert.Equal("Volts", Cbo(f, "cboType1").Text)
                 Assert.Equal("Tank", Cbo(f, "cboStyle1").Text)
             End Sub)
        Assert.True(clsDeviceMonitorPreset.PresetExists(sPRESET))
        Assert.Equal(DeviceOutputTypes.Volts, clsDeviceMonitorGauge.LoadGaugeSettings(sPRESET)(0).Style)
        ' The next opening lists it; closing without Save writes no settings.
        Show(Sub(f) Assert.Contains(sPRESET, Cbo(f, "cboPresets").Items.Cast(Of String)))
        Assert.False(File.Exists(sGauges))
    End Sub

    <Fact>
    Public Sub Errors_RaiseErrorEncountered_DialogStaysOpen()
        ' Dispose removes this directory again if it is left empty.
        Directory.CreateDirectory(clsDeviceMonitorPreset.BannerUserDirectory)
        ' IO contents that cannot be parsed, together with a directory where the gauge file
        ' belongs, make loading and saving fail.
        File.WriteAllText(sIO, "not xml")
        Directory.CreateDirectory(sGauges)
        Show(Sub(f)
                 ' The load failure is reported once, through the error callback, and the dialog
                 ' still opens.
                 Assert.IsType(Of InvalidOperationException)(Assert.Single(evs))
                 Click(f, "cmdSave")
                 Assert.Equal(2, evs.Count)
                 Assert.IsAssignableFrom(Of Exception)(evs(1))
                 ' The failed save adds a second error and leaves DialogResult at None, so the
                 ' dialog does not close by itself. Show's Finally closes it.
                 Assert.Equal(DialogResult.None, f.DialogResult)
             End Sub)
    End Sub
End Class
