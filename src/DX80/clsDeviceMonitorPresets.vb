' Manages saved device-monitor presets as pairs of files in a per-user presets folder, and holds
' gauge display settings keyed by output type. A preset is found by a file name ending in the IO
' settings suffix. Its gauge file is found by swapping that suffix, and its name is the part
' before the suffix. PresetsAvailable scans the folder, pairs each IO file with an existing gauge
' file and builds preset objects, which InitDevicePresets lists in a combo box after a fixed first
' entry. The gauge properties class is a plain settings holder, and its list looks entries up by
' output type.
Namespace DX80

    ''' <summary>
    ''' Adds no members beyond List; PresetsAvailable builds and returns one of these.
    ''' </summary>
    <Serializable()> _
    Public Class clsDeviceMonitorPresetList

        Inherits System.Collections.Generic.List(Of clsDeviceMonitorPreset)

        Public Sub New()
            MyBase.New()

        End Sub

    End Class

    ''' <summary>
    ''' A DX80 Device Monitor Preset
    ''' Represents a saved state for the device monitor - gauge(s) and DN operations
    ''' </summary>
    <Serializable()> _
    Public Class clsDeviceMonitorPreset

        'Common strings
        Private Const sIO_SETTINGS_SUFFIX As String = "_IOSettings.xml"
        Private Const sGAUGE_SETTINGS_SUFFIX As String = "_GaugeSettings.xml"
        ''' <summary>
        ''' Begins with a backslash, so callers append it directly to a folder path without adding a
        ''' separator of their own.
        ''' </summary>
        Private Const sPRESETS_DIR As String = "\Presets"

        ''' <summary>
        ''' For presets built by PresetsAvailable, the two settings fields hold full file paths, not
        ''' file contents.
        ''' </summary>
        Private sName As String
        Private sIOSettings As String
        Private sGaugeSettings As String

        ''' <summary>
        ''' Leaves the name and both paths as Nothing until the properties are set.
        ''' </summary>
        Public Sub New()
            MyBase.New

        End Sub

        Public Sub New(ByVal sInName As String, sInIOSettings As String, sInGaugeSettings As String)
            MyBase.New()

            sName = sInName
            sIOSettings = sInIOSettings
            sGaugeSettings = sInGaugeSettings

        End Sub

        Public Property Name As String
            Get
                Name = sName
            End Get
            Set(ByVal value As String)
                sName = value
            End Set
        End Property

        Public Property SettingsIO As String
            Get
                SettingsIO = sIOSettings
            End Get
            Set(ByVal value As String)
                sIOSettings = value
            End Set
        End Property

        Public Property SettingsGauge As String
            Get
                SettingsGauge = sGaugeSettings
            End Get
            Set(ByVal value As String)
                sGaugeSettings = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts a path only if the file exists and its name ends with the IO settings suffix, as
        ''' decided by QuickFileCheck.
        ''' </summary>
        Public Shared Function IsIOSettingsFile(ByVal sPath As String, ByVal bIntegrityCheck As Boolean) As Boolean
            Return QuickFileCheck(sPath, sIO_SETTINGS_SUFFIX)

        End Function

        Public Shared Function IsGaugeSettingsFile(ByVal sPath As String, ByVal bIntegrityCheck As Boolean) As Boolean
            Return QuickFileCheck(sPath, sGAUGE_SETTINGS_SUFFIX)

        End Function

        ''' <summary>
        ''' Needs the file to exist on disk and the path to end with the suffix; a missing file
        ''' returns False before any string work is done.
        ''' </summary>
        Public Shared Function QuickFileCheck(ByVal sPath As String, ByVal sSuffix As String) As Boolean
            Dim isFile As Boolean = False
            If System.IO.File.Exists(sPath) Then
                ' The test is strictly greater, so a path that is only the suffix is rejected and
                ' the start position given to Mid never falls below 1.
                If (Len(sPath) > Len(sSuffix)) Then
                    ' Mid with no length takes the tail from the computed position. For
                    ' C:\P\Tank_IOSettings.xml (24 characters) and the 15-character IO suffix, the
                    ' start is 24-15+1 = 10, and the tail is exactly _IOSettings.xml. Contains is
                    ' case-sensitive, so _iosettings.xml does not match.
                    If Mid(sPath, Len(sPath) - Len(sSuffix) + 1).Contains(sSuffix) Then
                        isFile = True
                    End If
                End If
            End If
            QuickFileCheck = isFile
        End Function

        ''' <summary>
        ''' Cuts the suffix length off the bare file name without checking that the suffix is there.
        ''' Tank_IOSettings.xml has 19 characters, and 19-15 = 4 gives Tank. A name shorter than the
        ''' suffix makes a negative length, which Mid rejects with an exception.
        ''' </summary>
        Public Shared Function GetPresetName(ByVal sIOSettingsFile As String) As String
            Dim fiSettings As System.IO.FileInfo = New IO.FileInfo(sIOSettingsFile)
            GetPresetName = Mid(fiSettings.Name, 1, Len(fiSettings.Name) - Len(sIO_SETTINGS_SUFFIX))
        End Function

        ''' <summary>
        ''' Builds the expected path from a preset name without checking that the file exists;
        ''' PresetExists starts from this path.
        ''' </summary>
        Public Shared Function GetIOSettingsFilePath(ByVal sPresetName As String) As String
            GetIOSettingsFilePath = PresetsDirectory() + "\" + sPresetName + sIO_SETTINGS_SUFFIX
        End Function

        Public Shared Function GetGaugeSettingsFilePath(ByVal sPresetName As String) As String
            GetGaugeSettingsFilePath = PresetsDirectory() + "\" + sPresetName + sGAUGE_SETTINGS_SUFFIX
        End Function

        ''' <summary>
        ''' Works on any path string: it drops the last 15 characters, the length of the IO suffix,
        ''' and appends the gauge suffix, so C:\P\Tank_IOSettings.xml becomes
        ''' C:\P\Tank_GaugeSettings.xml. The input is not checked to end with the IO suffix.
        ''' </summary>
        Public Shared Function MatchGaugeSettingsFile(ByVal sIOSettingsFile As String) As String
            MatchGaugeSettingsFile = Mid(sIOSettingsFile, 1, Len(sIOSettingsFile) - Len(sIO_SETTINGS_SUFFIX)) + sGAUGE_SETTINGS_SUFFIX
        End Function

        ''' <summary>
        ''' Points at a Presets folder under the application's own directory, whereas
        ''' PresetsDirectory points under the user's roaming application data.
        ''' </summary>
        Public Shared Function PresetsDirectoryPreVista() As String
            PresetsDirectoryPreVista = My.Application.Info.DirectoryPath + sPRESETS_DIR
        End Function

        Public Shared Function BannerUserDirectory() As String
            ' Joins with a literal backslash, so the fixed subfolder sits directly under roaming
            ' application data; the folder is not created here.
            BannerUserDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\WelriTo"
        End Function

        Public Shared Function PresetsDirectory() As String
            PresetsDirectory = BannerUserDirectory() + sPRESETS_DIR
        End Function

        ''' <summary>
        ''' Returns an empty list, not Nothing, when the folder is missing. Only top-level files are
        ''' scanned. Each IO file whose matching gauge file exists becomes one preset, in the order
        ''' GetFiles returns them, and an IO file without its partner is skipped.
        ''' </summary>
        Public Shared Function PresetsAvailable(ByVal bIntegrityCheck As Boolean) As clsDeviceMonitorPresetList
            Dim pslPresets As clsDeviceMonitorPresetList
            Dim diPresets As IO.DirectoryInfo

            pslPresets = New clsDeviceMonitorPresetList
            diPresets = New IO.DirectoryInfo(PresetsDirectory)

            If diPresets.Exists Then
                Dim fiAry() As System.IO.FileInfo = diPresets.GetFiles
                Dim fiChk As IO.FileInfo
                Dim sIOPath As String
                For Each fiChk In fiAry
                    sIOPath = fiChk.FullName
                    If IsIOSettingsFile(sIOPath, False) Then
                        Dim sGaugePath As String = MatchGaugeSettingsFile(sIOPath)
                        Dim sChkName As String
                        ' A gauge file alone never yields a preset, because the scan starts from
                        ' IO files.
                        If System.IO.File.Exists(sGaugePath) Then
                            Dim bIsValid As Boolean = True
                            If (bIntegrityCheck) Then
                                'With full integrity checks on, a preset is valid only when both the IOSettings and GaugeSettings files pass
                                bIsValid = bIsValid And IsIOSettingsFile(sIOPath, True)
                                bIsValid = bIsValid And IsGaugeSettingsFile(sGaugePath, True)

                            End If
                            If bIsValid Then
                                ' Both stored paths are full paths from the scanned folder, while
                                ' the name is only the base part of the IO file name.
                                sChkName = GetPresetName(sIOPath)
                                pslPresets.Add(New clsDeviceMonitorPreset(sChkName, sIOPath, sGaugePath))
                            End If
                        End If
                    End If
                Next
            End If

            Return pslPresets

        End Function

        ''' <summary>
        ''' Clears the box first, so repeated calls do not duplicate entries. Custom is always index
        ''' 0, so the preset at list index i shows at combo index i+1. Only the quick check is used.
        ''' </summary>
        Public Shared Sub InitDevicePresets(ByVal cboIn As System.Windows.Forms.ComboBox)
            Dim prsPreset As clsDeviceMonitorPreset
            With cboIn
                .Items.Clear()
                .Items.Add("Custom")
                For Each prsPreset In PresetsAvailable(False)
                    .Items.Add(prsPreset.Name)
                Next
            End With
        End Sub

        ''' <summary>
        ''' Builds the IO path from the name and derives the gauge path from it; if either file is
        ''' missing, the result is False.
        ''' </summary>
        Public Shared Function PresetExists(ByVal sPresetName As String) As Boolean
            Dim sIOSettingsFile As String = GetIOSettingsFilePath(sPresetName)
            Dim sGaugeSettingsFile As String = MatchGaugeSettingsFile(sIOSettingsFile)
            Return System.IO.File.Exists(sIOSettingsFile) AndAlso System.IO.File.Exists(sGaugeSettingsFile)
        End Function

    End Class

    ''' <summary>
    ''' Holds one gauge's scale, range and animation settings. It has no behaviour, and values are
    ''' stored as given, with no range or ordering checks.
    ''' </summary>
    <System.Serializable()> _
    Public Class clsDeviceMonitorGaugeProperties

#Region "Constants"

        Public Const sOVERRIDES_FILE As String = "GaugeRanges.xml"

#End Region ' constants

        Private fMin As Single
        Private fMax As Single
        Private fSLMajStepVal As Single
        Private iSLMinorNum As Integer
        Private iSNStart As Integer
        Private iSNStep As Integer
        ''' <summary>
        ''' Each of the two ranges has an enable flag and start and end values, while RangeScalar is
        ''' a single value beside them.
        ''' </summary>
        Private bRng1, bRng2 As Boolean
        Private fRng1St, fRng1End, fRng2St, fRng2End, fRngScalar As Single
        ''' <summary>
        ''' IOType is the key that clsDeviceMonitorGaugePropertiesList.Item matches on.
        ''' </summary>
        Private tIOType As DeviceOutputTypes
        Private bAnim As Boolean
        Private iAnimInt As Integer
        Private fAnimInc As Single

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property MinValue() As Single
            Get
                MinValue = fMin
            End Get
            Set(ByVal value As Single)
                fMin = value
            End Set
        End Property

        Public Property MaxValue() As Single
            Get
                MaxValue = fMax
            End Get
            Set(ByVal value As Single)
                fMax = value
            End Set
        End Property

        Public Property ScaleLinesMajorStepValue() As Single
            Get
                ScaleLinesMajorStepValue = fSLMajStepVal
            End Get
            Set(ByVal value As Single)
                fSLMajStepVal = value
            End Set
        End Property

        Public Property ScaleLinesMinorNumOf() As Integer
            Get
                ScaleLinesMinorNumOf = iSLMinorNum
            End Get
            Set(ByVal value As Integer)
                iSLMinorNum = value
            End Set
        End Property

        Public Property ScaleNumbersStartScaleLine() As Integer
            Get
                ScaleNumbersStartScaleLine = iSNStart
            End Get
            Set(ByVal value As Integer)
                iSNStart = value
            End Set
        End Property

        Public Property ScaleNumbersStepScaleLines() As Integer
            Get
                ScaleNumbersStepScaleLines = iSNStep
            End Get
            Set(ByVal value As Integer)
                iSNStep = value
            End Set
        End Property

        Public Property Range1Enabled() As Boolean
            Get
                Range1Enabled = bRng1
            End Get
            Set(ByVal value As Boolean)
                bRng1 = value
            End Set
        End Property

        Public Property Range2Enabled() As Boolean
            Get
                Range2Enabled = bRng2
            End Get
            Set(ByVal value As Boolean)
                bRng2 = value
            End Set
        End Property

        Public Property Range1Start() As Single
            Get
                Range1Start = fRng1St
            End Get
            Set(ByVal value As Single)
                fRng1St = value
            End Set
        End Property

        Public Property Range1End() As Single
            Get
                Range1End = fRng1End
            End Get
            Set(ByVal value As Single)
                fRng1End = value
            End Set
        End Property

        Public Property Range2Start() As Single
            Get
                Range2Start = fRng2St
            End Get
            Set(ByVal value As Single)
                fRng2St = value
            End Set
        End Property

        Public Property Range2End() As Single
            Get
                Range2End = fRng2End
            End Get
            Set(ByVal value As Single)
                fRng2End = value
            End Set
        End Property

        Public Property RangeScalar() As Single
            Get
                RangeScalar = fRngScalar
            End Get
            Set(ByVal value As Single)
                fRngScalar = value
            End Set
        End Property

        Public Property IOType() As DeviceOutputTypes
            Get
                IOType = tIOType
            End Get
            Set(ByVal value As DeviceOutputTypes)
                tIOType = value
            End Set
        End Property

        Public Property Animate() As Boolean
            Get
                Animate = bAnim
            End Get
            Set(ByVal value As Boolean)
                bAnim = value
            End Set
        End Property

        Public Property AnimateInterval() As Integer
            Get
                AnimateInterval = iAnimInt
            End Get
            Set(ByVal value As Integer)
                iAnimInt = value
            End Set
        End Property

        Public Property AnimateIncrement() As Single
            Get
                AnimateIncrement = fAnimInc
            End Get
            Set(ByVal value As Single)
                fAnimInc = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A list of gauge settings that adds a lookup by output type.
    ''' </summary>
    <System.Serializable()> _
    Public Class clsDeviceMonitorGaugePropertiesList

        Inherits System.Collections.Generic.List(Of clsDeviceMonitorGaugeProperties)

        Public Sub New()
            MyBase.New()

        End Sub

        ''' <summary>
        ''' A linear search returns the first entry whose IOType equals InType, so a later duplicate
        ''' is never returned, and it returns Nothing when none match. Overloads adds this beside
        ''' the integer Item of List without replacing it.
        ''' </summary>
        Public Overloads Function Item(ByVal InType As DeviceOutputTypes) As clsDeviceMonitorGaugeProperties
            For Each CProp As clsDeviceMonitorGaugeProperties In Me
                If CProp.IOType = InType Then Return CProp
            Next
            Return Nothing
        End Function
    End Class

End Namespace
