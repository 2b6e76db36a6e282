' Holds serializable settings for a DX80 monitor: remote I/O mapping entries, per-device enable
' and I/O channel settings, and gauge display choices, each with a list class. Device settings
' turn runs of adjacent enabled I/O channels into Modbus read-holding-register commands, giving
' each node a block of iIO_MAX registers. The device list joins those commands across devices and
' merges channel flags into one usage array. The I/O arrays are sized to iIO_MAX when an object is
' built and again in the deserialization callback, so stored data with missing or shorter arrays
' is padded.
Option Explicit On
Option Strict On

Namespace DX80

    ''' <summary>
    ''' List of I/O remote options/settings
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class clsRemoteIOEntryList
        Inherits List(Of clsRemoteIOEntry)

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

    ''' <summary>
    ''' Remote I/O Settings
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class clsRemoteIOEntry

        ''' <summary>
        ''' Each field backs exactly one property below; no property validates or converts the value
        ''' it stores.
        ''' </summary>
        Private iMap As Integer
        Private iLocReg As Integer
        Private sAction As String
        Private sRemType As String
        Private iRemReg As Integer
        Private iSId As Integer
        Private iPoll As Integer
        Private iThresh As Integer
        Private iHyst As Integer

        ''' <summary>
        ''' Each member is a distinct bit, so several can be combined with Or and still be told
        ''' apart, e.g. MapNumber Or Action = 5.
        ''' </summary>
        <Flags()> _
        Enum DataTypes As Integer
            MapNumber = 1
            LocalRegister = 2
            Action = 4
            RemoteType = 8
            RemoteRegister = 16
            SlaveID = 32
            PollTimeout = 64

            ThresholdPercentage = 128
            Hysteresis = 256
        End Enum

        Property MapNumber() As Integer
            Get
                Return iMap
            End Get

            Set(ByVal value As Integer)
                iMap = value
            End Set
        End Property

        Property LocalRegister() As Integer
            Get
                Return iLocReg
            End Get
            Set(ByVal value As Integer)
                iLocReg = value
            End Set
        End Property

        Property Action() As String
            Get
                Return sAction
            End Get
            Set(ByVal value As String)
                sAction = value
            End Set
        End Property

        Property RemoteType() As String
            Get
                Return sRemType
            End Get
            Set(ByVal value As String)
                sRemType = value
            End Set
        End Property

        Property RemoteRegister() As Integer
            Get
                Return iRemReg
            End Get
            Set(ByVal value As Integer)
                iRemReg = value
            End Set
        End Property

        Property SlaveID() As Integer
            Get
                Return iSId
            End Get
            Set(ByVal value As Integer)
                iSId = value
            End Set
        End Property

        Property PollTimeout() As Integer
            Get
                Return iPoll
            End Get
            Set(ByVal value As Integer)
                iPoll = value
            End Set
        End Property

        Property ThresholdPercentage() As Integer
            Get
                Return iThresh
            End Get
            Set(ByVal value As Integer)
                iThresh = value
            End Set
        End Property

        Property Hysteresis() As Integer
            Get
                Return iHyst
            End Get
            Set(ByVal value As Integer)
                iHyst = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' List of device monitor settings
    ''' </summary>
    ''' <remarks>
    ''' changes from 1.2.0.3 to 1.2.0.4:
    ''' 1. TO add GetIOsUsed function
    ''' </remarks>
    <Serializable()> _
    Public Class clsDeviceMonitorSettingsList
        Inherits List(Of clsDeviceMonitorSettings)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Merges the enabled channels of enabled devices only, using a logical OR: if one device
        ''' enables channels 0 and 3 and another enables channel 3, the result is True at 0 and 3.
        ''' The result always has iIO_MAX elements, all False when the list is empty.
        ''' </summary>
        Public Function GetIOsUsed() As Boolean()
            Dim bUsed(clsDeviceMonitorSettings.iIO_MAX - 1) As Boolean
            For Each CSettings As clsDeviceMonitorSettings In Me
                If CSettings.DeviceEnabled Then
                    Dim bEnabled() As Boolean = CSettings.IOEnabledArray
                    For i As Integer = 0 To bEnabled.GetUpperBound(0)
                        If bEnabled(i) Then bUsed(i) = True
                    Next
                End If
            Next
            Return bUsed
        End Function

        ''' <summary>
        ''' Adds each device's commands in list order, so commands stay grouped by device. Disabled
        ''' devices, or devices with no enabled channel, add nothing. An empty list returns an empty
        ''' list, not Nothing.
        ''' </summary>
        Public Function GetReadModbusCommands() As List(Of MELNENO.Modbus.IModbusCommand_x03_ReadHoldingRegister)
            Dim col As New List(Of MELNENO.Modbus.IModbusCommand_x03_ReadHoldingRegister)
            For Each x As clsDeviceMonitorSettings In Me
                Dim colList As List(Of MELNENO.Modbus.IModbusCommand_x03_ReadHoldingRegister) = x.GetReadModbusCommands
                If colList IsNot Nothing AndAlso colList.Count > 0 Then
                    col.AddRange(colList)
                End If
            Next
            Return col
        End Function

        ''' <summary>
        ''' Matches against the derived Name, ignoring case and surrounding spaces, so " node 3 "
        ''' finds the device at node 3. The first match wins, and Nothing is returned when none
        ''' matches.
        ''' </summary>
        Public Function ItemByName(ByVal sName As String) As clsDeviceMonitorSettings
            For Each CSettings As clsDeviceMonitorSettings In Me
                If CSettings.Name.ToLower.Trim = sName.ToLower.Trim Then Return CSettings
            Next
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Gauge Monitor Settings for DX80
    ''' </summary>
    ''' <remarks>
    ''' Changes from 1.2.0.3 to 1.2.0.4
    ''' 1. TO add serialization stuff.  The enum that are created for the preset files in the XML file are based on the order that the Enum Data Type is listed as... so the below addition to the clsDeviceMonitorSettings class will append the original enums to that list, thus NOT messing up the original values in the recipe db.... NOTE: Thus, need to make sure to keep this list to the bottom!
    ''' 2. To add a indexer [iIOEnabled(iINDEX)]...
    ''' </remarks>
    <Serializable()> _
    Public Class clsDeviceMonitorSettings
        Implements System.Runtime.Serialization.IDeserializationCallback

        ''' <summary>
        ''' The leading backslash is there because this name is appended directly to a directory
        ''' path with no separator.
        ''' </summary>
        Private Const sGAUGE_SETTINGS_IO As String = "\GaugeIOSettings.xml"

        Public Sub New()
            InitIOEnabled()
        End Sub
        ''' <summary>
        ''' Brings both arrays to exactly iIO_MAX elements. ReDim Preserve keeps existing values up
        ''' to that length, so stored arrays that are shorter are padded with False or the zero enum
        ''' value.
        ''' </summary>
        Private Sub InitIOEnabled()
            If bIOEnabled Is Nothing Then
                ReDim bIOEnabled(iIO_MAX - 1)
            Else
                ReDim Preserve bIOEnabled(iIO_MAX - 1)
            End If
            If _IOTypes Is Nothing Then
                ReDim _IOTypes(iIO_MAX - 1)
            Else
                ReDim Preserve _IOTypes(iIO_MAX - 1)
            End If
        End Sub
        ''' <summary>
        ''' Returns an empty list when the device is disabled or has no enabled channel. AndAlso
        ''' short-circuits, so HasIOEnabled never iterates a Nothing array. With bGetAll, one
        ''' command covers all iIO_MAX registers of the node. Otherwise each run of adjacent enabled
        ''' channels becomes one command, passed with its length and its exclusive end index.
        ''' Example: channels 0–2, 5, 14 and 15 enabled give runs (3, end 3), (1, end 6) and (2, end
        ''' 16).
        ''' </summary>
        Public Function GetReadModbusCommands(Optional ByVal bGetAll As Boolean = False) As List(Of MELNENO.Modbus.IModbusCommand_x03_ReadHoldingRegister)
            Dim Cmds As New List(Of MELNENO.Modbus.IModbusCommand_x03_ReadHoldingRegister)
            If bDevEnabled AndAlso bIOEnabled IsNot Nothing AndAlso HasIOEnabled() Then
                If bGetAll Then
                    Cmds.Add(CreateModbusCommand(iIO_MAX, iIO_MAX))
                Else
                    Dim iCount As Integer = 0
                    Dim iUb As Integer = bIOEnabled.GetUpperBound(0)
                    For i As Integer = 0 To iUb
                        If bIOEnabled(i) Then
                            iCount += 1
                        ElseIf iCount > 0 Then
                            Cmds.Add(CreateModbusCommand(iCount, i))
                            iCount = 0
                        End If
                    Next
                    ' Closes a run that reaches the last channel, because the loop emits a run
                    ' only when it meets a disabled channel.
                    If iCount > 0 Then
                        Cmds.Add(CreateModbusCommand(iCount, iUb + 1))
                    End If
                End If
            End If
            Return Cmds
        End Function
        ''' <summary>
        ''' The first value given to Init is the node's register base plus the run's start channel:
        ''' iIO_MAX * iNode + (end − count). The second is the run length. Example: node 2 with a
        ''' run of 2 ending at 16 gives 32 + 14 = 46, with count 2. With bGetAll, count and end are
        ''' both 16, so the start is the node's base register.
        ''' </summary>
        Private Function CreateModbusCommand(ByVal iCount As Integer, ByVal iUpperBound As Integer) As MELNENO.Modbus.IModbusCommand_x03_ReadHoldingRegister
            Dim oCmd As MELNENO.Modbus.IModbusCommand_x03_ReadHoldingRegister = New Modbus.clsModbusCommand
            oCmd.Init(iIO_MAX * iNode + (iUpperBound - iCount), iCount)
            Return oCmd
        End Function
        ''' <summary>
        ''' Stops at the first True flag. The array must not be Nothing here.
        ''' </summary>
        Public Function HasIOEnabled() As Boolean
            Dim bEnabled As Boolean = False
            For Each bIO As Boolean In bIOEnabled
                If bIO Then bEnabled = True : Exit For
            Next
            Return bEnabled
        End Function
        ''' <summary>
        ''' Builds the path inside the user directory supplied by clsDeviceMonitorPreset.
        ''' </summary>
        Public Shared Function SettingsFileIO() As String
            Return clsDeviceMonitorPreset.BannerUserDirectory & sGAUGE_SETTINGS_IO
        End Function
        ''' <summary>
        ''' Builds the same file name in the application's own directory.
        ''' </summary>
        Public Shared Function SettingsFileIOPreVista() As String
            Return My.Application.Info.DirectoryPath & sGAUGE_SETTINGS_IO
        End Function
        Public Shared Function PresetsDirectory() As String
            Return clsDeviceMonitorPreset.PresetsDirectory
        End Function

        Dim bDevEnabled As Boolean
        Dim iNode As Integer
        Public Const iNODE_MAX As Integer = 56
        ''' <summary>
        ''' Sets the length of both I/O arrays, the valid index range of the indexers, and the
        ''' register stride per node.
        ''' </summary>
        Public Const iIO_MAX As Integer = 16
        Dim bIOEnabled() As Boolean

        Public Property DeviceEnabled() As Boolean
            Get
                Return bDevEnabled
            End Get
            Set(ByVal value As Boolean)
                bDevEnabled = value
            End Set
        End Property

        Public Property Node() As Integer
            Get
                Return iNode
            End Get
            Set(ByVal value As Integer)
                iNode = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored array itself, so changing its elements changes this object. The
        ''' setter replaces the array without resizing it.
        ''' </summary>
        Public Property IOEnabledArray() As Boolean()
            Get
                Return bIOEnabled
            End Get
            Set(ByVal value As Boolean())
                bIOEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Default indexer over the channel flags. An index outside 0 to iIO_MAX − 1 reads as
        ''' False, and writes to it are ignored.
        ''' </summary>
        Default Public Property IOEnabled(ByVal iInIO As Integer) As Boolean
            Get
                Dim b As Boolean = False
                Select Case iInIO
                    Case 0 To iIO_MAX - 1 : b = bIOEnabled(iInIO)
                End Select
                Return b
            End Get
            Set(ByVal value As Boolean)
                Select Case iInIO
                    Case 0 To iIO_MAX - 1 : bIOEnabled(iInIO) = value
                End Select
            End Set
        End Property

        Dim _IOTypes() As DeviceOutputTypes

        ''' <summary>
        ''' Need a temp to hold this value.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property IOTypes As DeviceOutputTypes()
            Get
                Return _IOTypes
            End Get
            Set(value As DeviceOutputTypes())
                _IOTypes = value
            End Set
        End Property

        ''' <summary>
        ''' Out-of-range indexes read as DeviceOutputTypes.None, and writes to them are ignored, in
        ''' the same way as IOEnabled.
        ''' </summary>
        Public Property IOType(ByVal iInIO As Integer) As DeviceOutputTypes
            Get
                Dim oType As DeviceOutputTypes = DeviceOutputTypes.None
                Select Case iInIO
                    Case 0 To iIO_MAX - 1 : oType = _IOTypes(iInIO)
                End Select
                Return oType
            End Get
            Set(ByVal value As DeviceOutputTypes)
                Select Case iInIO
                    Case 0 To iIO_MAX - 1 : _IOTypes(iInIO) = value
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Node 0 is named "Gateway" and any other node "Node n". ItemByName searches on this text.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Dim sName As String = "Gateway"
                If iNode <> 0 Then sName = "Node " & iNode.ToString
                Return sName
            End Get
        End Property

        ''' <summary>
        ''' Runs after the object graph is deserialized. It resizes the arrays so the indexers and
        ''' command building can rely on iIO_MAX elements.
        ''' </summary>
        Public Sub OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
            InitIOEnabled()
        End Sub
    End Class

    ''' <summary>
    ''' List
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class clsDeviceMonitorGaugeSettingsList
        Inherits List(Of clsDeviceMonitorGaugeSettings)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Uses a 1-based index: GetItem(1) returns Item(0). Zero, negative values, values above
        ''' Count, or an empty list return Nothing instead of throwing.
        ''' </summary>
        Public Function GetItem(ByVal iIndex As Integer) As clsDeviceMonitorGaugeSettings
            Dim x As clsDeviceMonitorGaugeSettings = Nothing
            If Count > 0 Then
                Select Case iIndex
                    Case 1 To Count
                        x = Item(iIndex - 1)
                End Select
            End If
            Return x
        End Function

    End Class

    ''' <summary>
    ''' DX80 Gauge Monitor Settings
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class clsDeviceMonitorGaugeSettings

        ''' <summary>
        ''' None is the zero value, so a new or unset gauge has style None.
        ''' </summary>
        Enum GaugeStyles
            None
            Bar
            Dial
            OnOff
            Tank
        End Enum

        Private Const sGAUGE_SETTINGS As String = "\GaugeSettings.xml"

        Private iGaugeNum As Integer
        Private sDevice As String
        Private iIO As Integer
        Private tStyle As DeviceOutputTypes
        Private tGaugeStyle As GaugeStyles

        Property GaugeNumber() As Integer
            Get
                Return iGaugeNum
            End Get
            Set(ByVal value As Integer)
                iGaugeNum = value
            End Set
        End Property

        Property Device() As String
            Get
                Return sDevice
            End Get
            Set(ByVal value As String)
                sDevice = value
            End Set
        End Property

        Property IONumber() As Integer
            Get
                Return iIO
            End Get
            Set(ByVal value As Integer)
                iIO = value
            End Set
        End Property

        Property Style() As DeviceOutputTypes
            Get
                Return tStyle
            End Get
            Set(ByVal value As DeviceOutputTypes)
                tStyle = value
            End Set
        End Property

        Property GaugeStyle() As GaugeStyles
            Get
                Return tGaugeStyle
            End Get
            Set(ByVal value As GaugeStyles)
                tGaugeStyle = value
            End Set
        End Property

        Public Const iGAUGE_COUNT As Integer = 3
        ''' <summary>
        ''' Appends the gauge file name to the user directory supplied by clsDeviceMonitorPreset.
        ''' </summary>
        Public Shared Function SettingsFileGauges() As String
            Return clsDeviceMonitorPreset.BannerUserDirectory & sGAUGE_SETTINGS
        End Function
        ''' <summary>
        ''' Uses the application's own directory instead of the user directory.
        ''' </summary>
        Public Shared Function SettingsFileGaugesPreVista() As String
            Return My.Application.Info.DirectoryPath & sGAUGE_SETTINGS
        End Function

    End Class

End Namespace
