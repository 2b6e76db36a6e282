Imports libMELNENO.MELNENO.DX80
Imports libGauges

''' <summary>Device monitor settings, presets, register values and the gauges.</summary>
Public Class GaugeTests
    Implements IDisposable

    ''' <summary>
    ''' Files deleted after every test. GaugeRanges.xml is relative to the working directory.
    ''' SaveGauges appends each file it writes.
    ''' </summary>
    Private ReadOnly lFiles As New List(Of String) From {clsDeviceMonitorGaugeSettings.SettingsFileGauges(), clsDeviceMonitorSettings.SettingsFileIO(), "GaugeRanges.xml"}

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only files are removed here. Directories such as Presets are left in place.
        For Each s In lFiles
            If File.Exists(s) Then File.Delete(s)
        Next
    End Sub

    ''' <summary>Writes one gauge setting per tuple to sFile (made and later deleted).</summary>
    Private Function SaveGauges(sFile As String, ParamArray a() As Object) As clsDeviceMonitorGaugeSettingsList
        Dim L As New clsDeviceMonitorGaugeSettingsList
        ' The arguments are a flat list of four-item groups: Device, IONumber, Style, GaugeStyle.
        ' GaugeNumber counts groups from 1, so the group starting at index 4 becomes gauge 2. No
        ' arguments produce an empty list file.
        For i As Integer = 0 To a.Length - 1 Step 4
            L.Add(New clsDeviceMonitorGaugeSettings With {.GaugeNumber = i \ 4 + 1, .Device = a(i), .IONumber = a(i + 1), .Style = a(i + 2), .GaugeStyle = a(i + 3)})
        Next
        ' Some target paths lie under the presets directory, which has to exist before serializing
        ' into it.
        Directory.CreateDirectory(clsDeviceMonitorPreset.PresetsDirectory())
        Serialization.Serialize(L, sFile)
        lFiles.Add(sFile)
        Return L
    End Function

    ''' <summary>
    ''' Builds one node's settings, with each listed point index switched on.
    ''' </summary>
    Private Shared Function Node(iNode As Integer, bOn As Boolean, ParamArray aIO() As Integer) As clsDeviceMonitorSettings
        Dim x As New clsDeviceMonitorSettings With {.Node = iNode, .DeviceEnabled = bOn}
        For Each i In aIO
            x(i) = True
        Next
        Return x
    End Function

    <Fact>
    Public Sub IOSettings_GiveModbusReads()
        ' Node 0 with point 15, Node 2 with points 0, 1, 2 and 5, and a disabled Node 3 with point
        ' 4.
        Dim L As New clsDeviceMonitorSettingsList From {Node(0, True, 15), Node(2, True, 0, 1, 2, 5), Node(3, False, 4)}
        Dim aCmds = L.GetReadModbusCommands().Cast(Of Modbus.clsModbusCommand)().Select(Function(c) c.Register & "+" & c.RegisterCount)
        ' Each node's registers start at node × 16, so Node 2 starts at 32. Its adjacent points
        ' 0–2 merge into one read of 3 registers at 32. Point 5 is a separate read at 37, and the
        ' disabled node adds nothing.
        Assert.Equal({"15+1", "32+3", "37+1"}, aCmds)
        ' Frame layout per Modbus: address 01, function 03 (read holding registers), start 000F =
        ' 15, count 0001.
        Assert.StartsWith("0103000F0001", L.GetReadModbusCommands()(0).GetModbusCommand())
        Dim aUsed = L.GetIOsUsed()
        ' Point 4 of the disabled Node 3 is not counted as used.
        Assert.Equal({0, 1, 2, 5, 15}, Enumerable.Range(0, 16).Where(Function(i) aUsed(i)))
        ' The name lookup ignores case and surrounding spaces, and it returns the stored item
        ' itself.
        Assert.Same(L(1), L.ItemByName(" node 2 "))
        Assert.Equal("Gateway", L(0).Name)
        Assert.Null(L.ItemByName("Node 9"))
    End Sub

    <Fact>
    Public Sub IOSettings_AllRegistersDisabledDevicesAndIndexBounds()
        Dim x As clsDeviceMonitorSettings = Node(2, True, 3)
        ' With True, the whole 16-register block of the node is read from 32, not just point 3.
        Dim c As Modbus.clsModbusCommand = x.GetReadModbusCommands(True)(0)
        Assert.Equal({32, 16}, {c.Register, c.RegisterCount})
        ' A disabled node, or an enabled one with no points on, yields no reads.
        Assert.Empty(Node(4, False, 1).GetReadModbusCommands())
        Assert.Empty(Node(4, True).GetReadModbusCommands())
        ' Indices outside 0–15 are ignored on write and read back as False or None. They do not
        ' throw.
        x(16) = True : x(-1) = True : x.IOType(3) = DeviceOutputTypes.TempC : x.IOType(16) = DeviceOutputTypes.Volts
        Assert.False(x(16))
        Assert.Equal(DeviceOutputTypes.TempC, x.IOType(3))
        Assert.Equal(DeviceOutputTypes.None, x.IOType(16))
        Assert.Equal("Node 2", x.Name)
    End Sub

    <Fact>
    Public Sub LoadSettings_CurrentAndPreset()
        SaveGauges(clsDeviceMonitorGaugeSettings.SettingsFileGauges(), "Gateway", 1, DeviceOutputTypes.mA_420, clsDeviceMonitorGaugeSettings.GaugeStyles.Dial, "Node 1", 2, DeviceOutputTypes.TempC, clsDeviceMonitorGaugeSettings.GaugeStyles.Bar)
        SaveGauges(clsDeviceMonitorPreset.GetGaugeSettingsFilePath("zzLoadPreset"), "Node 5", 3, DeviceOutputTypes.Volts, clsDeviceMonitorGaugeSettings.GaugeStyles.Tank)
        Serialization.Serialize(New clsDeviceMonitorSettingsList From {Node(1, True, 1)}, clsDeviceMonitorSettings.SettingsFileIO())
        Dim G = clsDeviceMonitorGauge.LoadGaugeSettings()
        Assert.Equal(2, G.Count)
        ' GetItem looks up by the 1-based GaugeNumber, so 0 and 3 fall outside two gauges and
        ' return Nothing.
        Assert.Equal(DeviceOutputTypes.TempC, G.GetItem(2).Style)
        Assert.Null(G.GetItem(0))
        Assert.Null(G.GetItem(3))
        Assert.Equal("Node 5", clsDeviceMonitorGauge.LoadGaugeSettings("zzLoadPreset").GetItem(1).Device)
        Dim IO = clsDeviceMonitorGauge.LoadIOSettings()
        Assert.True(IO.ItemByName("Node 1")(1))
        ' The preset has a gauge file but no IO file, so loading its IO settings throws.
        Assert.Throws(Of FileNotFoundException)(Sub() clsDeviceMonitorGauge.LoadIOSettings("zzLoadPreset"))
        ' GaugeRanges.xml is written when missing, then read as it stands.
        File.Delete("GaugeRanges.xml")
        Dim R = clsDeviceMonitorGauge.LoadGaugeRanges()
        Assert.True(File.Exists("GaugeRanges.xml"))
        Assert.Equal(20, R.Item(DeviceOutputTypes.mA_420).MaxValue)
        R.Item(DeviceOutputTypes.mA_420).MaxValue = 30
        Serialization.Serialize(R, "GaugeRanges.xml")
        Assert.Equal(30, clsDeviceMonitorGauge.LoadGaugeRanges().Item(DeviceOutputTypes.mA_420).MaxValue)
    End Sub

    <Fact>
    Public Sub Presets_ListedFilledAndFound()
        ' The IO path gets a file through the same helper, so zzLab has both of its files while
        ' zzHalf has only one.
        Dim sIO As String = clsDeviceMonitorPreset.GetIOSettingsFilePath("zzLab")
        SaveGauges(clsDeviceMonitorPreset.GetGaugeSettingsFilePath("zzLab"), "Gateway", 1, DeviceOutputTypes.Discrete, clsDeviceMonitorGaugeSettings.GaugeStyles.OnOff)
        SaveGauges(sIO, "x", 0, DeviceOutputTypes.None, clsDeviceMonitorGaugeSettings.GaugeStyles.None)
        ' A gauge file alone is no preset.
        SaveGauges(clsDeviceMonitorPreset.GetGaugeSettingsFilePath("zzHalf"), "x", 0, DeviceOutputTypes.None, clsDeviceMonitorGaugeSettings.GaugeStyles.None)
        ' The partner gauge file of an IO file is "<name>_GaugeSettings.xml" in the Presets
        ' directory.
        Assert.EndsWith("Presets\zzLab_GaugeSettings.xml", clsDeviceMonitorPreset.MatchGaugeSettingsFile(sIO))
        Assert.Equal("zzLab", clsDeviceMonitorPreset.GetPresetName(sIO))
        ' Filtering on the prefix keeps presets from other sources out of the count.
        Dim P = clsDeviceMonitorPreset.PresetsAvailable(True).Where(Function(x) x.Name.StartsWith("zz")).ToList
        Assert.Equal("zzLab", P.Single.Name)
        Assert.True(File.Exists(P(0).SettingsGauge))
        Assert.True(clsDeviceMonitorPreset.PresetExists("zzLab"))
        Assert.False(clsDeviceMonitorPreset.PresetExists("zzHalf"))
        Using cbo As New ComboBox
            ' Fills the combo with "Custom" first, followed only by presets that have both files.
            clsDeviceMonitorPreset.InitDevicePresets(cbo)
            Assert.Equal("Custom", cbo.Items(0))
            Assert.Contains("zzLab", cbo.Items.Cast(Of String))
            Assert.DoesNotContain("zzHalf", cbo.Items.Cast(Of String))
        End Using
    End Sub

    <Fact>
    Public Sub RegisterValues_ForDisplay()
        ' 32768 is half of 65536, and it maps to 12, the midpoint of 4–20.
        Assert.Equal(12.0F, clsDeviceMonitorGauge.ConvertRegisterValue(DeviceOutputTypes.mA_420, 32768))
        Assert.Equal(1.0F, clsDeviceMonitorGauge.ConvertRegisterValue(DeviceOutputTypes.Discrete, 3))
        ' &HFFEC is −20 as a signed 16-bit value, and TempC gives −1.0, i.e. −20 / 20.
        Assert.Equal(-1.0F, clsDeviceMonitorGauge.ConvertRegisterValue(DeviceOutputTypes.TempC, &HFFEC))
        ' 4550 / 100 gives 45.5.
        Assert.Equal(45.5F, clsDeviceMonitorGauge.ConvertRegisterValue(DeviceOutputTypes.RelativeHumidity, 4550))
        ' By default units carry a leading space. With False, the degree sign and unit come
        ' without it.
        Assert.Equal(" V", clsDeviceMonitorGauge.GetGaugeLabelUnits(DeviceOutputTypes.Volts))
        Assert.Equal(Chr(176) & "F", clsDeviceMonitorGauge.GetGaugeLabelUnits(DeviceOutputTypes.TempFLowRes, False))
        ' The same midpoint, 32768, gives 10 for the 0–20 range. Analog values are shown bare,
        ' without units.
        Assert.Equal("10 mA", clsDeviceMonitorGauge.FormatValueWithUnits(32768, DeviceOutputTypes.mA_020))
        Assert.Equal("2.5 V", clsDeviceMonitorGauge.FormatValueWithUnits(2.5F, DeviceOutputTypes.Volts))
        Assert.Equal("1234", clsDeviceMonitorGauge.FormatValueWithUnits(1234, DeviceOutputTypes.Analog))
        ' Every label reads back as its type.
        For Each t As DeviceOutputTypes In [Enum].GetValues(GetType(DeviceOutputTypes))
            ' Every type converts to its label and back to the same type.
            Assert.Equal(t, clsDeviceMonitorGauge.GetGaugeType(clsDeviceMonitorGauge.GetGaugeType(t)))
        Next
        ' Labels are matched without regard to case or surrounding spaces. An empty label returns
        ' the given default, and an unknown one throws.
        Assert.Equal(DeviceOutputTypes.mA_420, clsDeviceMonitorGauge.GetGaugeType(" 4-20 MA "))
        Assert.Equal(DeviceOutputTypes.Volts, clsDeviceMonitorGauge.GetGaugeType("", DeviceOutputTypes.Volts))
        Assert.Throws(Of ArgumentException)(Sub() clsDeviceMonitorGauge.GetGaugeType("Kelvin"))
    End Sub

    ''' <summary>Four gauges on a shown form, loaded from the current gauge settings file.</summary>
    Private Function ShowGauges(frm As Form, ParamArray a() As Object) As List(Of ctlMultiGauge)
        ' The gauges are configured through the current settings file, so the tests exercise the
        ' same load path the application uses.
        SaveGauges(clsDeviceMonitorGaugeSettings.SettingsFileGauges(), a)
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
        Dim G As New List(Of ctlMultiGauge)
        For i As Integer = 0 To 3
            ' GetMultiGaugePanel(i) creates gauge i. Its name carries that index, as shown by
            ' UctMultiGauge2 for i = 2.
            G.Add(clsDeviceMonitorGauge.GetMultiGaugePanel(i))
            pnl.Controls.Add(G(i))
        Next
        frm.Controls.Add(pnl)
        frm.Show()
        ' Applies the settings to the gauges and returns one entry per four-item group. DoEvents
        ' then lets layout and painting finish.
        Assert.Equal(a.Length \ 4, clsDeviceMonitorGauge.LoadGaugeSettings(pnl, G).Count)
        Application.DoEvents()
        Return G
    End Function

    <Fact>
    Public Sub Gauges_OnScreen()
        Using frm As New Form With {.Size = New Size(1000, 600)}
            Dim G = ShowGauges(frm, "Gateway", 1, DeviceOutputTypes.mA_420, clsDeviceMonitorGaugeSettings.GaugeStyles.Dial,
                "Node 1", 2, DeviceOutputTypes.TempC, clsDeviceMonitorGaugeSettings.GaugeStyles.Bar,
                "Node 2", 3, DeviceOutputTypes.Analog, clsDeviceMonitorGaugeSettings.GaugeStyles.Tank,
                "Node 3", 4, DeviceOutputTypes.Discrete, clsDeviceMonitorGaugeSettings.GaugeStyles.OnOff)
            Assert.Equal("UctMultiGauge2", G(2).Name)
            ' The style decides which control is shown: Dial shows the dial, Bar and Tank show the
            ' thermometer, and OnOff shows the switch.
            Assert.Equal({True, False, False, False}, G.Select(Function(x) x.Dial.Visible))
            Assert.Equal({False, True, True, False}, G.Select(Function(x) x.Therm.Visible))
            Assert.Equal({False, False, False, True}, G.Select(Function(x) x.OnOff.Visible))
            ' mA_420 sets the dial scale to 4–20. The UnitsLow label shows the device and the I/O
            ' number.
            Assert.Equal({4.0F, 20.0F}, {G(0).Dial.Gauge.MinValue, G(0).Dial.Gauge.MaxValue})
            Assert.Equal("Gateway, I/O 1", G(0).Labels(ctlMultiGauge.GaugeLabels.UnitsLow).Text)
            Assert.True(G(0).Labels(ctlMultiGauge.GaugeLabels.UnitsLow).Visible)
            Assert.True(G(1).Labels(ctlMultiGauge.GaugeLabels.ThermTopValue).Visible)
            ' TempC gives the bar a range of −1600 to 1600 with 4 ticks. A Tank is drawn wider
            ' than a Bar.
            Assert.Equal({-1600.0F, 1600.0F, 4}, {G(1).Therm.Minimum, G(1).Therm.Maximum, G(1).Therm.TicksCount})
            Assert.True(G(2).Therm.Width > G(1).Therm.Width)
            ' The output type changes: scale and ranges follow.
            G(0).Dial.Gauge.Value = 20
            ' Changing the type resets the scale to −1600–1600, with a major step of (1600 −
            ' −1600) / 4 = 800. The gauge's value of 20 is kept.
            clsDeviceMonitorGauge.ChangeGauge(frm.Controls(0), G(0), DeviceOutputTypes.TempC)
            With G(0).Dial.Gauge
                Assert.Equal({-1600.0F, 1600.0F, 800.0F, 20.0F}, {.MinValue, .MaxValue, .ScaleLinesMajorStepValue, .Value})
                .Range_Idx = ctlGauge.AGauge.RangeNames.Range2
                ' Range2 covers the upper half, 800–1600.
                Assert.Equal({800.0F, 1600.0F}, {.RangeStartValue, .RangeEndValue})
            End With
            Assert.Equal(-1600.0F, G(0).Therm.Minimum)
            ' Enlarges the gauge to 554×357 and scales its radii along with it. ResizeGauge to
            ' 209×165 gives an arc radius of 80.
            clsDeviceMonitorGauge.GoBigOrGoHome(G(0))
            Assert.Equal(New Size(554, 357), G(0).Size)
            Assert.Equal(173, G(0).Dial.Gauge.BaseArcRadius)
            Assert.Equal(190, G(0).Dial.Gauge.ScaleNumbersRadius)
            clsDeviceMonitorGauge.ResizeGauge(G(0), New Size(209, 165))
            Assert.Equal(80, G(0).Dial.Gauge.BaseArcRadius)
            Assert.Equal(13, clsDeviceMonitorGauge.GetFullRanges().Count)
        End Using
    End Sub

    ''' <summary>The gauge as the screen shows it, as PNG bytes.</summary>
    Private Shared Function ScreenOf(g As ctlMultiGauge) As Byte()
        g.Refresh()
        ' The copy below reads pixels from the screen, so pending paints are pumped and given time
        ' to land first. The form must be shown and uncovered.
        Application.DoEvents() : Threading.Thread.Sleep(200) : Application.DoEvents()
        Using bmp As New Bitmap(g.Width, g.Height), gr = Graphics.FromImage(bmp), m As New MemoryStream
            gr.CopyFromScreen(g.PointToScreen(Point.Empty), Point.Empty, g.Size)
            bmp.Save(m, Imaging.ImageFormat.Png)
            Return m.ToArray
        End Using
    End Function

    <Fact>
    Public Sub Gauges_EmptyLabelsLeaveTheDialWhole()
        Using frm As New Form
            Dim g = clsDeviceMonitorGauge.GetMultiGaugePanel(0)
            frm.Controls.Add(g)
            frm.Show()
            ' A fresh gauge's labels are all empty. Identical pixels after hiding them show that
            ' empty labels paint nothing over the dial.
            Dim aEmpty = ScreenOf(g)
            For Each l As ctlMultiGauge.GaugeLabels In [Enum].GetValues(GetType(ctlMultiGauge.GaugeLabels))
                g.Labels(l).Visible = False
            Next
            Dim aHidden = ScreenOf(g)
            Assert.True(aEmpty.SequenceEqual(aHidden))
            ' A label with text still shows over the dial.
            g.Labels(ctlMultiGauge.GaugeLabels.Units).Visible = True
            g.SetLabel(ctlMultiGauge.GaugeLabels.Units, "14 mA")
            Assert.False(ScreenOf(g).SequenceEqual(aHidden))
        End Using
    End Sub

    <Fact>
    Public Sub Gauges_NoneHiddenLabelsRangesAndColours()
        Using frm As New Form With {.Size = New Size(1000, 600)}
            Dim G = ShowGauges(frm, "Gateway", 1, DeviceOutputTypes.None, clsDeviceMonitorGaugeSettings.GaugeStyles.Dial,
                "", 2, DeviceOutputTypes.Volts, clsDeviceMonitorGaugeSettings.GaugeStyles.Bar)
            ' Type None hides its gauge. A Volts bar stays visible even with no device name.
            Assert.False(G(0).Visible)
            Assert.True(G(1).Visible)
            Assert.Equal("", G(1).Labels(ctlMultiGauge.GaugeLabels.ThermTopValue).Text)
            ' Beyond the settings, gauges stay as they were.
            Assert.Equal(0.0F, G(2).Dial.Gauge.MinValue)
            ' Bar colour from WarningValue (7) and DangerValue (7).
            Dim aColors As New List(Of Color)
            ' 3 lies below the threshold of 7 and 7 reaches it, so CheckThermColor must give the
            ' bar two different colours.
            For Each f In {3.0F, 7.0F}
                G(1).Therm.Value = f : G(1).CheckThermColor() : aColors.Add(G(1).Therm.ForeColor)
            Next
            Assert.NotEqual(aColors(0), aColors(1))
            ' A range list without the type falls back to the full range; with it, its values.
            Dim R As New clsDeviceMonitorGaugePropertiesList From {New clsDeviceMonitorGaugeProperties With {.IOType = DeviceOutputTypes.Volts, .MinValue = 2, .MaxValue = 8, .ScaleLinesMajorStepValue = 2}}
            ' R holds no entry for mA_020, so that type falls back to its full range with a
            ' maximum of 20. Volts takes R's maximum of 8.
            clsDeviceMonitorGauge.ChangeGauge(frm.Controls(0), G(2).Dial, DeviceOutputTypes.mA_020, R)
            Assert.Equal(20.0F, G(2).Dial.Gauge.MaxValue)
            clsDeviceMonitorGauge.ChangeGauge(frm.Controls(0), G(2).Dial, DeviceOutputTypes.Volts, R)
            Assert.Equal(8.0F, G(2).Dial.Gauge.MaxValue)
            Assert.Throws(Of Exception)(Sub() clsDeviceMonitorGauge.GetMultiGaugePanel(-1))
        End Using
        ' No settings: nothing loaded, no ranges file written.
        Dispose()
        SaveGauges(clsDeviceMonitorGaugeSettings.SettingsFileGauges())
        Assert.Empty(clsDeviceMonitorGauge.LoadGaugeSettings(New Panel, New List(Of ctlMultiGauge)))
        ' Loading an empty list touches no gauge, and so it never reads or writes the ranges file.
        Assert.False(File.Exists("GaugeRanges.xml"))
    End Sub
End Class
