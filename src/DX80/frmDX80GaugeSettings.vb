Namespace DX80
''' <summary>
''' Edits the gauges (device, I/O number, output type and style of each) and saves them as the
''' current settings or as a named preset. Errors are handed to ErrorEncountered, never thrown.
''' </summary>
Public Class frmDX80GaugeSettings
    ''' <summary>
    ''' Raised only by cmdSave_Click, after both files are written and before the dialog closes.
    ''' </summary>
    Public Event SettingsSavedAll(ByVal CIO As clsDeviceMonitorSettingsList, ByVal CGauges As clsDeviceMonitorGaugeSettingsList)
    ''' <summary>
    ''' Every handler catches its own exceptions and raises this instead, so a failure leaves the
    ''' dialog open with its rows as they were.
    ''' </summary>
    Public Event ErrorEncountered(ByVal ex As Exception)
    ''' <summary>
    ''' The owner holds the device connection: it sets IOType of each enabled point it reads, and
    ''' the rows then show those types.
    ''' </summary>
    Public Event RequestingDeviceRead(ByVal CIO As clsDeviceMonitorSettingsList)
    ''' <summary>
    ''' Raised after the preset's two files are written and before the preset list is rebuilt.
    ''' </summary>
    Public Event PresetSaved(ByVal sName As String)

    Public Sub EnableTooltips(ByVal bEnabled As Boolean)
        ToolTip1.Active = bEnabled
    End Sub

#Region "Form Handlers"
    Private Sub frmDX80GaugeSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' One row per gauge under a header row; each row's combos are named by kind and
            ' gauge number, so "cboType2" is the output type of gauge 2.
            Dim sHead() As String = {"Gauge", "Device", "I/O", "Output Type", "Style"}
            ' Row 0 of tblGauges holds the headers, so gauge n sits in row n and column c.
            For c As Integer = 0 To 4
                tblGauges.Controls.Add(New Label With {.Text = sHead(c), .AutoSize = True}, c, 0)
            Next
            For n As Integer = 1 To clsDeviceMonitorGaugeSettings.iGAUGE_COUNT
                tblGauges.Controls.Add(New Label With {.Text = "Gauge " & n, .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, n)
                For c As Integer = 1 To 4
                    ' Cbo finds these combos again by this name, so "cboDevice" & n must match the
                    ' kinds Cbo is called with.
                    Dim cbo As New ComboBox With {.Name = {"cboDevice", "cboIO", "cboType", "cboStyle"}(c - 1) & n, .DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill}
                    Select Case c
                        Case 1
                            ' The items run from node 0 to iNODE_MAX inclusive, for 57 entries:
                            ' "Gateway", then "Node 1" to "Node 56". Each item's index therefore
                            ' equals its node number, which GetIO uses as the Node.
                            For i As Integer = 0 To clsDeviceMonitorSettings.iNODE_MAX
                                cbo.Items.Add((New clsDeviceMonitorSettings With {.Node = i}).Name)
                            Next
                        Case 2
                            ' The items are 1 to iIO_MAX, so the selected index is the 0-based
                            ' point index and IONumber is that index + 1.
                            For i As Integer = 1 To clsDeviceMonitorSettings.iIO_MAX
                                cbo.Items.Add(i)
                            Next
                        Case 3
                            For Each t As DeviceOutputTypes In [Enum].GetValues(GetType(DeviceOutputTypes))
                                cbo.Items.Add(clsDeviceMonitorGauge.GetGaugeType(t))
                            Next
                        Case 4
                            ' The items are the GaugeStyles names, so GetGauges can parse the
                            ' selected text back with Enum.Parse.
                            cbo.Items.AddRange([Enum].GetNames(GetType(clsDeviceMonitorGaugeSettings.GaugeStyles)))
                    End Select
                    tblGauges.Controls.Add(cbo, c, n)
                Next
            Next
            clsDeviceMonitorPreset.InitDevicePresets(cboPresets)
            ' With index 0, the SelectedIndexChanged handler exits at once, so the file loading
            ' below is not disturbed.
            cboPresets.SelectedIndex = 0
            ' Missing files give empty settings.
            ShowRows(If(IO.File.Exists(clsDeviceMonitorGaugeSettings.SettingsFileGauges), clsDeviceMonitorGauge.LoadGaugeSettings(), New clsDeviceMonitorGaugeSettingsList))
            ' This has to run after ShowRows, because ShowTypes reads each row's device and I/O
            ' selection.
            If IO.File.Exists(clsDeviceMonitorSettings.SettingsFileIO) Then ShowTypes(clsDeviceMonitorGauge.LoadIOSettings())
        Catch ex As Exception
            RaiseEvent ErrorEncountered(ex)
        End Try
    End Sub

    Private Sub cboPresets_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPresets.SelectedIndexChanged
        ' Index 0 is "Custom", which keeps the rows as they are.
        If cboPresets.SelectedIndex < 1 Then Exit Sub
        Try
            Dim sName As String = CStr(cboPresets.SelectedItem)
            ' A preset is a pair of files, gauges and I/O, both loaded by name.
            ShowRows(clsDeviceMonitorGauge.LoadGaugeSettings(sName))
            ShowTypes(clsDeviceMonitorGauge.LoadIOSettings(sName))
        Catch ex As Exception
            RaiseEvent ErrorEncountered(ex)
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            Dim CGauges As clsDeviceMonitorGaugeSettingsList = GetGauges()
            ' With bAll False, only rows whose type is not None produce I/O points.
            Dim CIO As clsDeviceMonitorSettingsList = GetIO(CGauges, False)
            WriteFiles(CGauges, CIO, clsDeviceMonitorGaugeSettings.SettingsFileGauges, clsDeviceMonitorSettings.SettingsFileIO)
            RaiseEvent SettingsSavedAll(CIO, CGauges)
            ' Because this comes last, a failed write or handler leaves the dialog open.
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            RaiseEvent ErrorEncountered(ex)
        End Try
    End Sub

    Private Sub cmdSavePreset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSavePreset.Click
        Try
            Dim sName As String = Trim(cboPresets.Text)
            ' A blank or all-space name saves nothing and raises no event.
            If Len(sName) = 0 Then Exit Sub
            Dim CGauges As clsDeviceMonitorGaugeSettingsList = GetGauges()
            WriteFiles(CGauges, GetIO(CGauges, False), clsDeviceMonitorPreset.GetGaugeSettingsFilePath(sName), clsDeviceMonitorPreset.GetIOSettingsFilePath(sName))
            RaiseEvent PresetSaved(sName)
            clsDeviceMonitorPreset.InitDevicePresets(cboPresets)
            ' Reselecting can fire cboPresets_SelectedIndexChanged, which reloads the rows from
            ' the files just written.
            cboPresets.SelectedItem = sName
        Catch ex As Exception
            RaiseEvent ErrorEncountered(ex)
        End Try
    End Sub

    Private Sub cmdReadDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReadDevice.Click
        Try
            ' Every row's point is asked for, whatever type it shows now.
            Dim CIO As clsDeviceMonitorSettingsList = GetIO(GetGauges(), True)
            ' The handler runs before the next line. If no handler changes a type, ShowTypes shows
            ' each row's own type again, so the rows stay unchanged.
            RaiseEvent RequestingDeviceRead(CIO)
            ShowTypes(CIO)
        Catch ex As Exception
            RaiseEvent ErrorEncountered(ex)
        End Try
    End Sub
#End Region 'Form Handlers

#Region "Rows"
    Private Function Cbo(ByVal sKind As String, ByVal n As Integer) As ComboBox
        ' Controls is looked up by Name. An unknown name gives Nothing, which then fails when the
        ' caller uses the result.
        Return CType(tblGauges.Controls(sKind & n), ComboBox)
    End Function

    ''' <summary>
    ''' A gauge missing from the list shows Gateway, I/O n, None, None.
    ''' </summary>
    Private Sub ShowRows(ByVal CGauges As clsDeviceMonitorGaugeSettingsList)
        For n As Integer = 1 To clsDeviceMonitorGaugeSettings.iGAUGE_COUNT
            Dim g As clsDeviceMonitorGaugeSettings = CGauges.GetItem(n)
            If g Is Nothing Then g = New clsDeviceMonitorGaugeSettings With {.IONumber = n}
            ' Device & "" turns Nothing into "". A name that is not in the list gives IndexOf -1,
            ' which Math.Max turns into 0 (Gateway).
            Cbo("cboDevice", n).SelectedIndex = Math.Max(0, Cbo("cboDevice", n).Items.IndexOf(g.Device & ""))
            ' An IONumber of 0 also selects the first point, I/O 1.
            Cbo("cboIO", n).SelectedIndex = Math.Max(0, g.IONumber - 1)
            Cbo("cboType", n).SelectedItem = clsDeviceMonitorGauge.GetGaugeType(g.Style)
            Cbo("cboStyle", n).SelectedItem = g.GaugeStyle.ToString
        Next
    End Sub

    ''' <summary>
    ''' Each row whose device and I/O point are enabled in CIO takes that point's output type.
    ''' </summary>
    Private Sub ShowTypes(ByVal CIO As clsDeviceMonitorSettingsList)
        For n As Integer = 1 To clsDeviceMonitorGaugeSettings.iGAUGE_COUNT
            ' The match uses the combo text, for example "Node 3". Nothing is returned when CIO
            ' has no such device.
            Dim d As clsDeviceMonitorSettings = CIO.ItemByName(Cbo("cboDevice", n).Text)
            Dim i As Integer = Cbo("cboIO", n).SelectedIndex
            ' d(i) reads False for points that are not enabled and for an index of -1 or 16 or
            ' more, so those rows keep the type they have.
            If d IsNot Nothing AndAlso d(i) Then Cbo("cboType", n).SelectedItem = clsDeviceMonitorGauge.GetGaugeType(d.IOType(i))
        Next
    End Sub

    Private Function GetGauges() As clsDeviceMonitorGaugeSettingsList
        Dim ret As New clsDeviceMonitorGaugeSettingsList
        For n As Integer = 1 To clsDeviceMonitorGaugeSettings.iGAUGE_COUNT
            ret.Add(New clsDeviceMonitorGaugeSettings With {.GaugeNumber = n, .Device = Cbo("cboDevice", n).Text, .IONumber = Cbo("cboIO", n).SelectedIndex + 1,
                .Style = clsDeviceMonitorGauge.GetGaugeType(Cbo("cboType", n).Text),
                .GaugeStyle = CType([Enum].Parse(GetType(clsDeviceMonitorGaugeSettings.GaugeStyles), Cbo("cboStyle", n).Text), clsDeviceMonitorGaugeSettings.GaugeStyles)})
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Enables each device and I/O point a gauge shows (type not None, or every row with bAll),
    ''' with the row's output type.
    ''' </summary>
    Private Function GetIO(ByVal CGauges As clsDeviceMonitorGaugeSettingsList, ByVal bAll As Boolean) As clsDeviceMonitorSettingsList
        Dim ret As New clsDeviceMonitorSettingsList
        ' CGauges is in row order, as GetGauges built it, so item n and combo row n belong to the
        ' same gauge.
        For n As Integer = 1 To CGauges.Count
            With CGauges.GetItem(n)
                If bAll OrElse .Style <> DeviceOutputTypes.None Then
                    ' Gauges on the same device share one entry. Node 3 at I/O 2 and Node 3 at I/O
                    ' 5 give a single Node 3 entry with points 1 and 4 enabled.
                    Dim d As clsDeviceMonitorSettings = ret.ItemByName(.Device)
                    If d Is Nothing Then
                        ' SelectedIndex equals the node number because of the order the device
                        ' list was filled in. The new entry's Name is then the same as .Device, so
                        ' ItemByName finds it for later rows.
                        d = New clsDeviceMonitorSettings With {.Node = Cbo("cboDevice", n).SelectedIndex, .DeviceEnabled = True}
                        ret.Add(d)
                    End If
                    d(.IONumber - 1) = True
                    ' When two rows use the same point, the later row's type is the one kept.
                    d.IOType(.IONumber - 1) = .Style
                End If
            End With
        Next
        Return ret
    End Function

    Private Sub WriteFiles(ByVal CGauges As clsDeviceMonitorGaugeSettingsList, ByVal CIO As clsDeviceMonitorSettingsList, ByVal sGaugeFile As String, ByVal sIOFile As String)
        ' Only the gauge file's folder is created, and the gauge file is written first. If the I/O
        ' write then fails, the gauge file is already in place.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sGaugeFile))
        Serialization.Serialize(CGauges, sGaugeFile)
        Serialization.Serialize(CIO, sIOFile)
    End Sub
#End Region 'Rows
End Class
End Namespace
