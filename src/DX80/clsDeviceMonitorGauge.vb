' Configures the multi-part gauge controls of a device monitor and converts device register
' readings for display. Per-output-type scale and range properties are applied to a dial and to a
' thermometer or tank widget, either from a caller-supplied list or from the built-in defaults in
' GetFullRange. LoadGaugeRanges reads those properties from GaugeRanges.xml, writing the defaults
' there first when the file is absent. LoadGaugeSettings reads the saved per-gauge settings, then
' LoadGaugesFromSettings matches them by index to the caller's list of gauge controls, calls
' ChangeGauge and chooses which sub-controls show. The Get Data region turns raw integer register
' values into scaled numbers and unit-suffixed text, and every member is Shared, so no state is
' kept between calls.
Namespace DX80
Public Class clsDeviceMonitorGauge
    ''' <summary>
    ''' Prefix for control names; GetMultiGaugePanel appends the index, so index 3 gives
    ''' "UctMultiGauge3".
    ''' </summary>
    Private Const sGAUGE_NAME = "UctMultiGauge"

    ''' <summary>
    ''' Returns a new control with only its Name set; zero is accepted, and a negative index throws
    ''' before any name is assigned.
    ''' </summary>
    Public Shared Function GetMultiGaugePanel(ByVal iIndex As Integer) As libGauges.ctlMultiGauge
        Dim ret As New libGauges.ctlMultiGauge
        If iIndex >= 0 Then
            ret.Name = sGAUGE_NAME & iIndex.ToString
        Else
            Throw New Exception("Index for a multigauge panel cannot be negative")
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Resolves the properties for InType and applies them to a single dial. Layout on the parent
    ''' is suspended for the whole update, and the Finally resumes it even if setup fails part way.
    ''' </summary>
    Public Shared Sub ChangeGauge(pnlParent As System.Windows.Forms.Panel, InGauge As ctlGauge.UctGaugeDial, InType As DeviceOutputTypes, Optional CRanges As clsDeviceMonitorGaugePropertiesList = Nothing)
        pnlParent.SuspendLayout()
        Try
            Dim CGauge As clsDeviceMonitorGaugeProperties = Nothing
            If CRanges IsNot Nothing Then
                ' A Nothing result from the caller's list falls through to the built-in defaults
                ' below, so a partial list still yields a configured gauge.
                CGauge = CRanges.Item(InType)
            End If
            If CGauge Is Nothing Then
                ' GetFullRange returns Nothing only if building the defaults throws; the property
                ' reads in SetupGauge then fail, and its outer Catch leaves the dial as it was.
                CGauge = GetFullRange(InType)
            End If

            SetupGauge(InGauge, CGauge)

        Finally
            pnlParent.ResumeLayout()
        End Try
    End Sub
    ''' <summary>
    ''' Same range resolution as the dial-only overload, but the one property set drives both the
    ''' dial and the thermometer/tank widget, and CheckThermColor runs only after both are set up.
    ''' </summary>
    Public Shared Sub ChangeGauge(pnlParent As System.Windows.Forms.Panel, InGauge As libGauges.ctlMultiGauge, InType As DeviceOutputTypes, Optional CRanges As clsDeviceMonitorGaugePropertiesList = Nothing)
        'Set properties on the gauge
        pnlParent.SuspendLayout()
        Try

            Dim CGauge As clsDeviceMonitorGaugeProperties = Nothing
            If CRanges IsNot Nothing Then
                CGauge = CRanges.Item(InType)
            End If
            If CGauge Is Nothing Then
                CGauge = GetFullRange(InType)
            End If

            SetupGauge(InGauge.Dial, CGauge)
            SetupTherm(InGauge.Therm, CGauge)
            InGauge.CheckThermColor()

        Finally
            pnlParent.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Applies a subset of the properties to the thermometer/tank widget: min and max, the end of
    ''' range 1 as the warning level, the start of range 2 as the danger level, and the tick layout.
    ''' Range enable flags and scale-number settings are not used here. Every exception, including
    ''' overflow from the CInt conversions, is swallowed, so a bad property set can leave the widget
    ''' partly updated without the caller knowing.
    ''' </summary>
    Private Shared Sub SetupTherm(InTherm As PerpetuumSoft.Widgets.AdvancedTank, CProps As clsDeviceMonitorGaugeProperties, Optional bHideWhileModifying As Boolean = True)
        Try
            If InTherm IsNot Nothing Then
                With CProps
                    Dim MinValue As Integer = CInt(.MinValue)
                    Dim MaxValue As Integer = CInt(.MaxValue)
                    Dim iR1W2 As Integer = CInt(.Range1End)
                    Dim iR2W1 As Integer = CInt(.Range2Start)
                    Dim iMajStepVal As Integer = CInt(.ScaleLinesMajorStepValue)
                    Dim iMinNumOf As Integer = .ScaleLinesMinorNumOf
                    With InTherm
                        'Update the gauge
                        Dim bVis As Boolean = .Visible
                        If bHideWhileModifying Then
                            .Visible = False
                        End If
                        Try
                            ' The order of the two assignments keeps Minimum at or below Maximum
                            ' at every step. Going from 0..100 to 200..500 raises Maximum to 500
                            ' first, then sets Minimum to 200. Going from 0..6500 to 4..20 sets
                            ' Minimum to 4 first, which is still below 6500, then lowers Maximum
                            ' to 20.
                            If MinValue > .Maximum Then
                                .Maximum = MaxValue
                                .Minimum = MinValue
                            Else
                                .Minimum = MinValue
                                .Maximum = MaxValue
                            End If

                            ' Warning starts where range 1 ends and danger where range 2 starts;
                            ' for Analog defaults both are 5200.
                            .WarningValue = iR1W2
                            .DangerValue = iR2W1

                            Dim iTicks As Integer = 1

                            If iMajStepVal <> 0 Then
                                ' The tick count is the number of whole major steps across the
                                ' span, truncated by Int. Analog gives 6500/1300 = 5, TempC gives
                                ' 3200/800 = 4, and Discrete gives 1/1 = 1. A step larger than the
                                ' span, such as span 10 with step 20, truncates to 0 and falls
                                ' back to the absolute step value, 20. A negative step behaves the
                                ' same way: span 100 with step -25 gives -4, then 25.
                                iTicks = CInt(Int((MaxValue - MinValue) / iMajStepVal))
                                If iTicks < 1 Then iTicks = Math.Abs(iMajStepVal)
                            End If
                            ' Guards the zero-step path and any remaining non-positive result, so
                            ' the widget always gets at least one tick.
                            If iTicks < 1 Then iTicks = 1
                            .TicksCount = iTicks
                            .TicksSubDivisionsCount = iMinNumOf


                            'validate the current value
                            If .Value < .Minimum Then .Value = .Minimum
                            ' Together with the check above, this clamps the widget's current
                            ' value into the new range, so a value of 5000 after a switch to 4..20
                            ' becomes 20.
                            If .Value > .Maximum Then .Value = .Maximum
                        Catch
                        Finally
                            ' Visibility is only ever set back to True, so a widget that was
                            ' hidden beforehand stays hidden. With bHideWhileModifying False,
                            ' visibility is never touched.
                            If bHideWhileModifying Then
                                If bVis Then .Visible = True
                            End If
                            ' Refresh has its own Try, so a repaint failure cannot escape the
                            ' Finally and skip the rest of the cleanup.
                            Try
                                .Refresh()
                            Catch
                            End Try
                        End Try
                    End With
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Applies the full property set to the dial's inner gauge: min and max, scale lines,
    ''' scale-number placement, and the start, end and enable flag of both colored ranges. Unlike
    ''' SetupTherm, the final Refresh is not wrapped, so an exception there reaches the outer Catch.
    ''' </summary>
    Private Shared Sub SetupGauge(InGauge As ctlGauge.UctGaugeDial, CProps As clsDeviceMonitorGaugeProperties, Optional bHideWhileModifying As Boolean = True)
        Try
            If InGauge IsNot Nothing Then
                With CProps
                    Dim MinValue As Integer = CInt(.MinValue)
                    Dim MaxValue As Integer = CInt(.MaxValue)
                    Dim iR1W1 As Integer = CInt(.Range1Start)
                    Dim iR1W2 As Integer = CInt(.Range1End)
                    Dim iR2W1 As Integer = CInt(.Range2Start)
                    Dim iR2W2 As Integer = CInt(.Range2End)
                    Dim bUseR1 As Boolean = .Range1Enabled
                    Dim bUseR2 As Boolean = .Range2Enabled
                    Dim iMajStepVal As Integer = CInt(.ScaleLinesMajorStepValue)
                    Dim iMinNumOf As Integer = .ScaleLinesMinorNumOf
                    Dim iNum1stLine As Integer = .ScaleNumbersStartScaleLine
                    Dim iNumEveryNLines As Integer = .ScaleNumbersStepScaleLines
                    With InGauge.Gauge
                        'Update the gauge
                        Dim bVis As Boolean = .Visible
                        If bHideWhileModifying Then
                            .Visible = False
                        End If
                        Try
                            'turn off all ranges
                            .RangesEnabled = {False, False, False, False, False}

                            ' Same min/max ordering rule as SetupTherm: Maximum is raised first
                            ' whenever the new minimum is above the current maximum.
                            If MinValue > .MaxValue Then
                                .MaxValue = MaxValue
                                .MinValue = MinValue
                            Else
                                .MinValue = MinValue
                                .MaxValue = MaxValue
                            End If
                            ' The step and numbering values are copied as-is. Analog, for example,
                            ' draws a major line every 1300 with 10 minor divisions, and numbers
                            ' every 1300.
                            .ScaleLinesMajorStepValue = iMajStepVal
                            .ScaleLinesMinorNumOf = iMinNumOf
                            .ScaleNumbersStartScaleLine = iNum1stLine
                            .ScaleNumbersStepScaleLines = iNumEveryNLines
                            For n As Integer = 1 To 2 'for both ranges...
                                ' RangesEnabled is indexed by range slot: the first two follow the
                                ' properties and the remaining three are always off.
                                .RangesEnabled = {bUseR1, bUseR2, False, False, False}
                                ' Range_Idx selects which range the following RangeStartValue and
                                ' RangeEndValue write to, so each start/end pair must come after
                                ' its own Range_Idx assignment.
                                .Range_Idx = ctlGauge.AGauge.RangeNames.Range1
                                .RangeStartValue = iR1W1
                                .RangeEndValue = iR1W2
                                .Range_Idx = ctlGauge.AGauge.RangeNames.Range2
                                .RangeStartValue = iR2W1
                                .RangeEndValue = iR2W2
                            Next
                            'validate the current value
                            If .Value < .MinValue Then .Value = .MinValue
                            ' Together with the line above, this clamps the dial's current value
                            ' into the new min/max.
                            If .Value > .MaxValue Then .Value = .MaxValue
                        Catch
                        Finally
                            If bHideWhileModifying Then
                                If bVis Then .Visible = True
                            End If
                            .Refresh()
                        End Try
                    End With
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Get the hardcoded full ranges
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFullRanges() As clsDeviceMonitorGaugePropertiesList
        ' Builds one default entry per enum name, in the order Enum.GetNames returns them (sorted
        ' by underlying value). Names with no case in GetFullRange, such as None, still get the
        ' 0..100 defaults.
        Dim ret As New clsDeviceMonitorGaugePropertiesList
        'For each possible measurement ...
        Dim tVal As DeviceOutputTypes
        Dim sT As String
        For Each sT In [Enum].GetNames(GetType(DeviceOutputTypes))
            ' Each name is parsed back to its value. If two names share a value, both produce an
            ' entry with identical properties.
            tVal = CType([Enum].Parse(GetType(DeviceOutputTypes), sT), DeviceOutputTypes)
            ret.Add(GetFullRange(tVal))
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Starts from generic defaults and overrides them per output type. A worked case: mA_420 spans
    ''' 4..20 with range 1 from 4 to 16 and range 2 from 16 to 20, and a major step of 4 gives four
    ''' major divisions.
    ''' </summary>
    Private Shared Function GetFullRange(InType As DeviceOutputTypes) As clsDeviceMonitorGaugeProperties
        Try
            Dim ret As New clsDeviceMonitorGaugeProperties
            'Defaults for a discrete or analog value
            Dim iMin As Integer = 0, iMax As Integer = 100
            Dim iR1W1 As Integer = 0, iR1W2 As Integer = 75
            Dim iR2W1 As Integer = 75, iR2W2 As Integer = 100
            Dim bUseR1 As Boolean = True, bUseR2 As Boolean = True
            Dim iMajStepVal As Integer = 25, iMinNumOf As Integer = 4
            Dim iNum1stLine As Integer = 0, iNumEveryNLines As Integer = 25
            ' RangeScalar stays 1 for every type except Analog, which sets 10.
            Dim iScalar As Integer = 1
            ' The animation interval is 16 for every type. The increment is 1 except for Analog
            ' (100) and RawValue (1000).
            Dim iAnimateInterval As Integer = 16
            Dim sngAnimateInc As Single = 1
            Select Case InType
                Case DeviceOutputTypes.Analog
                    iMin = 0 : iMax = 6500
                    iR1W1 = 0 : iR1W2 = 5200
                    ' For each type that sets them, range 2 ends at the maximum and starts where
                    ' range 1 ends.
                    iR2W2 = iMax : iR2W1 = 5200
                    bUseR1 = True : bUseR2 = True
                    iMajStepVal = 1300 : iMinNumOf = 10
                    iNum1stLine = 0 : iNumEveryNLines = 1300
                    iScalar = 10
                    sngAnimateInc = 100
                Case DeviceOutputTypes.RawValue
                    iMin = 0 : iMax = 65000
                    iR1W1 = 0 : iR1W2 = 52000
                    iR2W2 = iMax : iR2W1 = 52000
                    bUseR1 = True : bUseR2 = True
                    iMajStepVal = 13000 : iMinNumOf = 10
                    iNum1stLine = 0 : iNumEveryNLines = 13000
                    sngAnimateInc = 1000
                Case DeviceOutputTypes.Discrete
                    ' Discrete spans 0..1 with one major line and both colored ranges disabled and
                    ' zeroed.
                    iMin = 0 : iMax = 1
                    iR1W1 = 0 : iR1W2 = 0
                    iR2W2 = 0 : iR2W1 = 0
                    bUseR1 = False : bUseR2 = False
                    iMajStepVal = 1 : iMinNumOf = 1
                    iNum1stLine = 0 : iNumEveryNLines = 1
                ' VB Select Case does not fall through, so DoubleType keeps the 0..100 defaults
                ' instead of taking the mA_420 values below.
                Case DeviceOutputTypes.DoubleType
                Case DeviceOutputTypes.mA_420
                    iMin = 4 : iMax = 20
                    iR1W1 = 4 : iR1W2 = 16
                    iR2W2 = iMax : iR2W1 = 16
                    bUseR1 = True : bUseR2 = True
                    iMajStepVal = 4 : iMinNumOf = 3
                    iNum1stLine = 0 : iNumEveryNLines = 4
                Case DeviceOutputTypes.mA_020
                    iMin = 0 : iMax = 20
                    iR1W1 = 0 : iR1W2 = 15
                    iR2W2 = iMax : iR2W1 = 15
                    bUseR1 = True : bUseR2 = True
                    iMajStepVal = 5 : iMinNumOf = 4
                    iNum1stLine = 0 : iNumEveryNLines = 5
                ' RelativeHumidity has an empty case too, so it also keeps the 0..100 defaults.
                Case DeviceOutputTypes.RelativeHumidity
                Case DeviceOutputTypes.TempC, DeviceOutputTypes.TempF
                    ' Both TempC and TempF share a symmetric -1600..1600 span. Range 1 starts at
                    ' the minimum, and an 800 step gives 3200/800 = 4 divisions.
                    iMin = -1600 : iMax = 1600
                    iR1W1 = iMin : iR1W2 = 800
                    iR2W2 = iMax : iR2W1 = 800
                    bUseR1 = True : bUseR2 = True
                    iMajStepVal = 800 : iMinNumOf = 3
                    iNum1stLine = 0 : iNumEveryNLines = 800
                Case DeviceOutputTypes.TempCLowRes, DeviceOutputTypes.TempFLowRes
                    ' The low-resolution temperature types use a span ten times wider than the
                    ' regular ones, with the same shape.
                    iMin = -16000 : iMax = 16000
                    iR1W1 = iMin : iR1W2 = 8000
                    iR2W2 = iMax : iR2W1 = 8000
                    bUseR1 = True : bUseR2 = True
                    iMajStepVal = 8000 : iMinNumOf = 3
                    iNum1stLine = 0 : iNumEveryNLines = 8000
                Case DeviceOutputTypes.Volts
                    iMin = 0 : iMax = 10
                    iR1W1 = 0 : iR1W2 = 7
                    iR2W2 = iMax : iR2W1 = 7
                    bUseR1 = True : bUseR2 = True
                    iMajStepVal = 5 : iMinNumOf = 4
                    iNum1stLine = 0 : iNumEveryNLines = 5
            End Select
            With ret
                .IOType = InType
                .MinValue = iMin : .MaxValue = iMax
                .Range1Enabled = bUseR1 : .Range2Enabled = bUseR2
                .ScaleLinesMajorStepValue = iMajStepVal
                .ScaleLinesMinorNumOf = iMinNumOf
                .ScaleNumbersStartScaleLine = iNum1stLine
                .ScaleNumbersStepScaleLines = iNumEveryNLines
                .Range1Start = iR1W1 : .Range1End = iR1W2
                .Range2Start = iR2W1 : .Range2End = iR2W2
                .RangeScalar = iScalar
                .AnimateIncrement = sngAnimateInc
                .AnimateInterval = iAnimateInterval
            End With
            ' Nothing is returned only when an exception was raised while building the properties.
            Return ret
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Shortcut into ResizeGauge with a fixed 554x357 target, the case traced in the scale comment
    ''' there.
    ''' </summary>
    Public Shared Sub GoBigOrGoHome(InGauge As libGauges.ctlMultiGauge)
        ResizeGauge(InGauge, 554, 357)
    End Sub

    Public Shared Sub ResizeGauge(InGauge As libGauges.ctlMultiGauge, InSize As System.Drawing.Size)
        ResizeGauge(InGauge, InSize.Width, InSize.Height)
    End Sub
    ''' <summary>
    ''' Fits the requested size to a 554:437 aspect box only to compute dScaleMult. The original
    ''' width and height are then used again to place the dial center and the on/off control and to
    ''' size the control. Each dial dimension is recomputed from a fixed default times the scale, so
    ''' repeated calls do not compound.
    ''' </summary>
    Public Shared Sub ResizeGauge(InGauge As libGauges.ctlMultiGauge, iInWidth As Integer, iInHeight As Integer)
        Dim Ratio As Double
        Dim dW As Double, dH As Double, dScaleMult As Double
        Dim t_font As Font
        Dim iFontSize As Integer = 8
        With InGauge
            Ratio = 554 / 437
            dW = iInWidth
            dH = iInHeight
            ' Another example, 800x400: 800/400 = 2.0 is at least 554/437 ≈ 1.268, so the box is
            ' too wide and dW becomes 400 × 1.268 ≈ 507.1. The scale is then max(507.1/209 ≈
            ' 2.426, 400/165 ≈ 2.424) ≈ 2.426.
            If dW / dH < Ratio Then
                'too tall.
                dH = dW / Ratio
            Else
                'too wide
                dW = dH * Ratio
            End If

            'Calculate a new scaling factor.
            ' Scale is measured against a 209x165 design size, and the larger of the two ratios
            ' wins. For the fitted 452.6x357 box that is max(2.166, 2.164) ≈ 2.166.
            dScaleMult = Math.Max(dW / 209, dH / 165)

            ' Restore the requested size; the fitted box above only feeds dScaleMult.
            dW = iInWidth
            dH = iInHeight

            With .Labels(libGauges.ctlMultiGauge.GaugeLabels.Value)
                ' One 8-point font in the Value label's current family is created here and shared
                ' by all five labels. This block must come first because the blocks below use
                ' t_font, and the font size does not follow the scale.
                t_font = New Font(.Font.FontFamily, iFontSize)
                .Font = t_font
                .Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
            End With
            With .Labels(libGauges.ctlMultiGauge.GaugeLabels.UnitsLow)
                .Font = t_font
                .Anchor = AnchorStyles.Bottom
            End With
            With .Labels(libGauges.ctlMultiGauge.GaugeLabels.Units)
                .Font = t_font
                .Anchor = AnchorStyles.Bottom
            End With

            With .Labels(libGauges.ctlMultiGauge.GaugeLabels.ThermTopValue)
                .Font = t_font
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left
            End With
            With .Labels(libGauges.ctlMultiGauge.GaugeLabels.ThermBottomValue)
                .Font = t_font
                .Anchor = AnchorStyles.Top Or AnchorStyles.Right
            End With
            'Gauge
            With .Dial
                With .Gauge
                    ' Adjust takes each property ByRef; VB copies a property passed ByRef back
                    ' after the call, so the new value lands on the gauge. At the 2.166 scale, for
                    ' example, BaseArcRadius 80 becomes 173 if the property is an Integer.
                    Adjust(.BaseArcRadius, dScaleMult, 80)
                    Adjust(.NeedleRadius, dScaleMult, 80)
                    Adjust(.NeedleWidth, dScaleMult, 2)
                    ' RangeInnerRadius and RangeOuterRadius apply to the range chosen by
                    ' Range_Idx, so each range is selected and sized in turn, and Range_Idx is set
                    ' back to Range1 before the scale-line radii.
                    .Range_Idx = ctlGauge.AGauge.RangeNames.Range1
                    Adjust(.RangeInnerRadius, dScaleMult, 70)
                    Adjust(.RangeOuterRadius, dScaleMult, 75)
                    .Range_Idx = ctlGauge.AGauge.RangeNames.Range2
                    Adjust(.RangeInnerRadius, dScaleMult, 70)
                    Adjust(.RangeOuterRadius, dScaleMult, 75)
                    .Range_Idx = ctlGauge.AGauge.RangeNames.Range1
                    Adjust(.ScaleLinesInterInnerRadius, dScaleMult, 70)
                    Adjust(.ScaleLinesInterOuterRadius, dScaleMult, 80)
                    Adjust(.ScaleLinesMajorInnerRadius, dScaleMult, 70)
                    Adjust(.ScaleLinesMajorOuterRadius, dScaleMult, 80)
                    Adjust(.ScaleLinesMinorInnerRadius, dScaleMult, 76)
                    Adjust(.ScaleLinesMinorOuterRadius, dScaleMult, 80)
                    Adjust(.ScaleNumbersRadius, dScaleMult, 95)
                    ' The center is the middle of the requested area, pushed down 17. For 554x357,
                    ' X is 277, and Y is CInt(178.5) + 17; CInt rounds halves to even, giving 178
                    ' + 17 = 195.
                    .Center = New Point(dW / 2, CInt(dH / 2) + 17)

                    ' Caps the scale-number radius 5 below the center height. In the 554x357 case
                    ' the scaled radius of about 205 exceeds 195 - 5 = 190, so it becomes 190.
                    If .ScaleNumbersRadius > (.Center.Y - 5) Then
                        .ScaleNumbersRadius = .Center.Y - 5
                    End If
                    .Dock = DockStyle.Fill
                End With
                .Dock = DockStyle.Fill
            End With

            'On/Off Value
            With .OnOff
                ' Centers the on/off control within the requested size, not the fitted box.
                .Location = New Point(CInt((dW - .Width) / 2), CInt((dH - .Height) / 2))
            End With

            ' The Double width and height convert implicitly to Integer here, as they do for the
            ' Point above.
            .Size = New Size(dW, dH)
        End With

    End Sub
    ''' <summary>
    ''' Adjust overloads are chosen by the property's type, and each result is built from the
    ''' default rather than the current value. The Integer form rounds with CInt (halves to even);
    ''' the Single and Double forms keep the fraction.
    ''' </summary>
    Private Shared Sub Adjust(ByRef iAtt As Integer, dMult As Double, iDefault As Integer)
        iAtt = CInt(iDefault * dMult)
    End Sub
    Private Shared Sub Adjust(ByRef fAtt As Single, dMult As Double, iDefault As Integer)
        fAtt = CSng(iDefault * dMult)
    End Sub
    Private Shared Sub Adjust(ByRef dAtt As Double, dMult As Double, iDefault As Integer)
        dAtt = iDefault * dMult
    End Sub

    ''' <summary>
    ''' Maps display text to an output type. Three labels are matched after trimming and
    ''' lowercasing, so "4-20 mA" and " 4-20 MA " both give mA_420. Any other text has its spaces
    ''' removed and is parsed case-sensitively, so "Raw Value" gives RawValue and "Temp C LowRes"
    ''' gives TempCLowRes, matching the text from the other overload. Unknown names make Enum.Parse
    ''' throw. A numeric string is parsed as the underlying value.
    ''' </summary>
    Public Shared Function GetGaugeType(ByVal sText As String, Optional _Default As DeviceOutputTypes = DeviceOutputTypes.None) As DeviceOutputTypes
        ' Every non-empty input returns or throws inside the Select, so this default is returned
        ' only for empty or Nothing text, for which Len gives 0.
        GetGaugeType = _Default
        If Len(sText) > 0 Then
            Select Case sText.ToLower.Trim
                Case "4-20 ma"
                    Return DeviceOutputTypes.mA_420
                Case "0-20 ma"
                    Return DeviceOutputTypes.mA_020
                Case "double"
                    Return DeviceOutputTypes.DoubleType
                Case Else
                    Return CType([Enum].Parse(GetType(DeviceOutputTypes), Replace(sText.Trim, " ", "")), DeviceOutputTypes)
            End Select
        End If
    End Function
    ''' <summary>
    ''' Reverse mapping to display text. None and any type without a case return sDefault; the
    ''' default "None" parses back to None through the overload above.
    ''' </summary>
    Public Shared Function GetGaugeType(ByVal InType As DeviceOutputTypes, Optional sDefault As String = "None") As String
        GetGaugeType = sDefault
        Select Case InType
            Case DeviceOutputTypes.RawValue
                Return "Raw Value"
            Case DeviceOutputTypes.mA_420
                Return "4-20 mA"
            Case DeviceOutputTypes.mA_020
                Return "0-20 mA"
            Case DeviceOutputTypes.Discrete
                Return "Discrete"
            Case DeviceOutputTypes.Volts
                Return "Volts"
            Case DeviceOutputTypes.RelativeHumidity
                Return "Relative Humidity"
            Case DeviceOutputTypes.TempC
                Return "Temp C"
            Case DeviceOutputTypes.TempF
                Return "Temp F"
            Case DeviceOutputTypes.TempCLowRes
                Return "Temp C LowRes"
            Case DeviceOutputTypes.TempFLowRes
                Return "Temp F LowRes"
            Case DeviceOutputTypes.DoubleType
                Return "Double"
            Case DeviceOutputTypes.Analog
                Return "Analog"
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Shows the settings dialog modally and wires the caller's four handlers to its events for as
    ''' long as it is open. The Finally detaches every handler and disposes the form, whether the
    ''' dialog closes normally or throws; the Catch rethrows unchanged.
    ''' </summary>
    Public Shared Sub ShowSettingsWindow(frmParent As Form, DeviceMonitorSettingsSaved As frmDX80GaugeSettings.SettingsSavedAllEventHandler, GaugeSettingsError As frmDX80GaugeSettings.ErrorEncounteredEventHandler, HandleGaugeSettingsRequest As frmDX80GaugeSettings.RequestingDeviceReadEventHandler, HandlePresetSaved As frmDX80GaugeSettings.PresetSavedEventHandler, bToolTipsEnabled As Boolean)
        Dim DX As New frmDX80GaugeSettings
        Try
            AddHandler DX.SettingsSavedAll, DeviceMonitorSettingsSaved
            AddHandler DX.ErrorEncountered, GaugeSettingsError
            AddHandler DX.RequestingDeviceRead, HandleGaugeSettingsRequest
            AddHandler DX.PresetSaved, HandlePresetSaved
            DX.EnableTooltips(bToolTipsEnabled)
            DX.Owner = frmParent
            DX.ShowDialog(frmParent)
        Catch ex As Exception
            Throw
        Finally
            If DX IsNot Nothing Then
                RemoveHandler DX.SettingsSavedAll, DeviceMonitorSettingsSaved
                RemoveHandler DX.ErrorEncountered, GaugeSettingsError
                RemoveHandler DX.RequestingDeviceRead, HandleGaugeSettingsRequest
                RemoveHandler DX.PresetSaved, HandlePresetSaved
                DX.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Index 0 is the gauge settings file and index 1 the I/O settings file. A non-empty version
    ''' replaces both with the preset paths for that version. Any index other than 0 or 1 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Shared Function GetSettingsFile(iVer As Integer, Optional sVersion As String = Nothing) As String
        Dim aRet() As String = New String(1) {}
        aRet(0) = clsDeviceMonitorGaugeSettings.SettingsFileGauges()
        aRet(1) = clsDeviceMonitorSettings.SettingsFileIO()
        If Len(sVersion) > 0 Then
            aRet(0) = clsDeviceMonitorPreset.GetGaugeSettingsFilePath(sVersion)
            aRet(1) = clsDeviceMonitorPreset.GetIOSettingsFilePath(sVersion)
        End If
        Return aRet(iVer)
    End Function
    Public Shared Function LoadIOSettings(Optional sVersion As String = Nothing) As clsDeviceMonitorSettingsList
        LoadIOSettings = Nothing
        ' Reads from index 1, the I/O settings path for the given version, or the default path
        ' when none is given.
        LoadIOSettings = Serialization.Deserialize(LoadIOSettings, GetSettingsFile(1, sVersion))
    End Function
    Public Shared Function LoadGaugeSettings(Optional sVersion As String = Nothing) As clsDeviceMonitorGaugeSettingsList
        Dim ret As New clsDeviceMonitorGaugeSettingsList
        ' Reads from index 0, the gauge settings path.
        LoadGaugeSettings = Serialization.Deserialize(ret, GetSettingsFile(0, sVersion))
    End Function

    ''' <summary>
    ''' The relative path resolves against the process's current directory. When the file is
    ''' missing, the built-in defaults are written there, so later loads read the file and edits to
    ''' it override GetFullRange. A type missing from an edited file still gets defaults in
    ''' ChangeGauge.
    ''' </summary>
    Public Shared Function LoadGaugeRanges() As clsDeviceMonitorGaugePropertiesList
        Dim sPath As String = "GaugeRanges.xml"
        LoadGaugeRanges = Nothing
        If IO.File.Exists(sPath) Then
            LoadGaugeRanges = Serialization.Deserialize(LoadGaugeRanges, sPath)
        Else
            'Create if necessary
            LoadGaugeRanges = GetFullRanges()
            Serialization.Serialize(LoadGaugeRanges, sPath)
        End If
    End Function
    ''' <summary>
    ''' Overwrites PropDump.txt with nine property values per entry, one per line. Because the
    ''' description passed is empty, each line starts with a single space.
    ''' </summary>
    Private Shared Sub DebugDevMonGProps(CList As clsDeviceMonitorGaugePropertiesList)
        If CList IsNot Nothing Then
            'Dump the list
            Using SW As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter("PropDump.txt", False)
                For Each CRange As clsDeviceMonitorGaugeProperties In CList
                    WriteProp(SW, "", CRange.Animate.ToString)
                    WriteProp(SW, "", CRange.AnimateIncrement.ToString)
                    WriteProp(SW, "", CRange.AnimateInterval.ToString)
                    WriteProp(SW, "", CRange.MinValue.ToString)
                    WriteProp(SW, "", CRange.MaxValue.ToString)
                    WriteProp(SW, "", CRange.ScaleLinesMajorStepValue.ToString)
                    WriteProp(SW, "", CRange.ScaleLinesMinorNumOf.ToString)
                    WriteProp(SW, "", CRange.ScaleNumbersStartScaleLine.ToString)
                    WriteProp(SW, "", CRange.ScaleNumbersStepScaleLines.ToString)
                Next
            End Using
        End If
    End Sub
    Private Shared Sub WriteProp(SW As System.IO.StreamWriter, sDesc As String, sVal As String)
        SW.WriteLine(sDesc & Space(1) & sVal)
    End Sub
    ''' <summary>
    ''' Loads the saved gauge settings, loads ranges and applies them only when at least one setting
    ''' exists, and returns the loaded list, which is empty or Nothing when there is nothing to
    ''' apply.
    ''' </summary>
    Public Shared Function LoadGaugeSettings(pnlParent As System.Windows.Forms.Panel, UctGauges As List(Of libGauges.ctlMultiGauge), Optional sVersion As String = Nothing) As clsDeviceMonitorGaugeSettingsList
        Dim CGauges As clsDeviceMonitorGaugeSettingsList = LoadGaugeSettings(sVersion)
        If CGauges IsNot Nothing Then
            If CGauges.Count >= 1 Then
                Dim CRanges As clsDeviceMonitorGaugePropertiesList = LoadGaugeRanges()

                LoadGaugesFromSettings(CGauges, pnlParent, UctGauges, CRanges)
            End If
        End If
        Return CGauges
    End Function

    ''' <summary>
    ''' Pairs setting n with control n. Settings beyond the number of controls are skipped, and
    ''' controls beyond the number of settings are left unchanged. CGauges must not be Nothing,
    ''' since Count is read first.
    ''' </summary>
    Public Shared Sub LoadGaugesFromSettings(CGauges As clsDeviceMonitorGaugeSettingsList, pnlParent As System.Windows.Forms.Panel, UctGauges As List(Of libGauges.ctlMultiGauge), CRanges As clsDeviceMonitorGaugePropertiesList)
        For n As Integer = 0 To CGauges.Count - 1
            With CGauges.Item(n)
                If UctGauges IsNot Nothing AndAlso UctGauges.Count > n Then
                    Dim sDevice As String

                    ' The device label is written only when both the device text and a positive
                    ' I/O number are present, for example ", I/O 2" appended to the device text.
                    ' Otherwise both labels keep their earlier text.
                    If Len(.Device) > 0 AndAlso .IONumber > 0 Then
                        sDevice = .Device & ", I/O " & .IONumber.ToString
                        'Set the device name
                        UctGauges.Item(n).SetLabel(libGauges.ctlMultiGauge.GaugeLabels.UnitsLow, sDevice)
                        UctGauges.Item(n).SetLabel(libGauges.ctlMultiGauge.GaugeLabels.ThermTopValue, sDevice)
                    End If


                    'update visibility
                    ChangeGauge(pnlParent, UctGauges.Item(n), .Style, CRanges)
                    ' The .Style argument is read from the current gauge setting before the inner
                    ' With takes over. The animation values inside come from the range list keyed
                    ' by output type, not from the gauge setting. A Nothing CRanges, or a lookup
                    ' that fails, lands in the Catch and turns animation off.
                    Try

                        With CRanges.Item(.Style)
                            UctGauges.Item(n).Animate = .Animate
                            UctGauges.Item(n).AnimateInterval = .AnimateInterval
                            UctGauges.Item(n).AnimateIncrement = .AnimateIncrement
                            UctGauges.Item(n).CheckAnimation()
                        End With
                    Catch
                        UctGauges.Item(n).Animate = False
                    End Try

                    'clear stale output
                    UctGauges.Item(n).Labels(libGauges.ctlMultiGauge.GaugeLabels.Units).Text = ""
                    ' Units and Value text are blanked so a reading from the previous
                    ' configuration does not stay on screen.
                    UctGauges.Item(n).Labels(libGauges.ctlMultiGauge.GaugeLabels.Value).Text = ""
                    'Get the correct gauge type
                    Dim bIsThermOrTank As Boolean = IsThermOrTank(.GaugeStyle)

                    ' Bar and Tank styles show the Value and ThermTopValue labels; every other
                    ' style shows Units and UnitsLow instead.
                    UctGauges.Item(n).Labels(libGauges.ctlMultiGauge.GaugeLabels.Units).Visible = Not bIsThermOrTank
                    UctGauges.Item(n).Labels(libGauges.ctlMultiGauge.GaugeLabels.UnitsLow).Visible = Not bIsThermOrTank
                    UctGauges.Item(n).Labels(libGauges.ctlMultiGauge.GaugeLabels.Value).Visible = bIsThermOrTank
                    UctGauges.Item(n).Labels(libGauges.ctlMultiGauge.GaugeLabels.ThermTopValue).Visible = bIsThermOrTank
                    ' An output type of None hides the whole control, whatever its style.
                    UctGauges.Item(n).Visible = .Style <> DeviceOutputTypes.None
                    UctGauges.Item(n).OnOff.Visible = .GaugeStyle = clsDeviceMonitorGaugeSettings.GaugeStyles.OnOff
                    With UctGauges.Item(n).Therm
                        '2011-06-23: Move this up here so that if something fails, we'll at least get a BAR
                        Select Case CGauges.Item(n).GaugeStyle
                            ' Only Bar and Tank configure the thermometer widget; for other styles
                            ' it is left as it was and hidden just below.
                            Case clsDeviceMonitorGaugeSettings.GaugeStyles.Bar
                                UctGauges.Item(n).SetThermometerParams(False)
                            Case clsDeviceMonitorGaugeSettings.GaugeStyles.Tank
                                UctGauges.Item(n).SetTankParams()
                        End Select
                        .Visible = bIsThermOrTank
                    End With
                    ' Only the Dial style shows the dial. The OnOff style therefore shows neither
                    ' dial nor thermometer, only the on/off control.
                    If .GaugeStyle = clsDeviceMonitorGaugeSettings.GaugeStyles.Dial Then
                        With UctGauges.Item(n).Dial
                            .Visible = True
                            .Gauge.Visible = True
                            .Refresh()
                        End With
                    Else
                        UctGauges.Item(n).Dial.Visible = False
                    End If
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' True only for Bar and Tank; every other style, including OnOff, gives False.
    ''' </summary>
    Private Shared Function IsThermOrTank(ByVal InStyle As clsDeviceMonitorGaugeSettings.GaugeStyles) As Boolean
        Select Case InStyle
            Case clsDeviceMonitorGaugeSettings.GaugeStyles.Bar, clsDeviceMonitorGaugeSettings.GaugeStyles.Tank
                Return True
        End Select
        Return False
    End Function

#Region "Get Data"
    ''' <summary>
    ''' Converts a raw register value into display units. Discrete keeps only bit 0, so 5 gives 1
    ''' and 4 gives 0. The current types scale the percentage from Shares.AsPercentage: a percentage
    ''' of 50 gives 10 for 0-20 mA and 4 + 8 = 12 for 4-20 mA. Volts divides the percentage by 10,
    ''' so 50 gives 5. Humidity divides the raw value by 100, so 4550 gives 45.5. Temperatures
    ''' divide the Shares.ToSigned16 result by 20, or by 2 for LowRes, so 500 gives 25 or 250. All
    ''' other types pass the raw value through.
    ''' </summary>
    Public Shared Function ConvertRegisterValue(ByVal InType As DeviceOutputTypes, ByVal iValue As Integer) As Single
        Dim dRet As Double = 0
        ' The percentage is computed for every type, including those that never use it.
        Dim dPercent As Double = Shares.AsPercentage(iValue, 16)
        Select Case InType
            Case DeviceOutputTypes.Discrete
                If (iValue And 1) Then
                    Return 1
                Else
                    Return 0
                End If
            Case DeviceOutputTypes.mA_020
                dRet = dPercent * 0.2
            Case DeviceOutputTypes.mA_420
                dRet = 4 + (dPercent * 0.16)
            Case DeviceOutputTypes.RelativeHumidity
                dRet = iValue / 100
            Case DeviceOutputTypes.TempC, DeviceOutputTypes.TempF
                dRet = Shares.ToSigned16(iValue) / 20
            Case DeviceOutputTypes.TempCLowRes, DeviceOutputTypes.TempFLowRes
                dRet = Shares.ToSigned16(iValue) / 2
            Case DeviceOutputTypes.Volts
                dRet = dPercent / 10
            Case Else
                dRet = iValue
        End Select

        ' Narrowing to Single can drop precision for large raw values.
        Return CSng(dRet)
    End Function
    ''' <summary>
    ''' Unit suffix per output type. RawValue, DoubleType, Analog, None and any unlisted type get an
    ''' empty string. Chr maps through the current ANSI code page, where 176 is the degree sign
    ''' under the usual Western page.
    ''' </summary>
    Public Shared Function GetGaugeLabelUnits(ByVal InType As DeviceOutputTypes, Optional ByVal bLeadingSpace As Boolean = True) As String
        GetGaugeLabelUnits = ""
        Select Case InType
            Case DeviceOutputTypes.RawValue
            Case DeviceOutputTypes.DoubleType
            Case DeviceOutputTypes.Analog
            Case DeviceOutputTypes.mA_420, DeviceOutputTypes.mA_020
                GetGaugeLabelUnits = "mA"
            Case DeviceOutputTypes.RelativeHumidity
                GetGaugeLabelUnits = "%"
            Case DeviceOutputTypes.TempC, DeviceOutputTypes.TempCLowRes
                GetGaugeLabelUnits = Chr(176) & "C"
            Case DeviceOutputTypes.TempF, DeviceOutputTypes.TempFLowRes
                GetGaugeLabelUnits = Chr(176) & "F"
            Case DeviceOutputTypes.Volts
                GetGaugeLabelUnits = "V"
        End Select
        ' The leading space is added only to a non-empty suffix, so unitless types never get a
        ' trailing space when concatenated.
        If bLeadingSpace AndAlso Len(GetGaugeLabelUnits) > 0 Then GetGaugeLabelUnits = Space(1) & GetGaugeLabelUnits
    End Function
    ''' <summary>
    ''' Converts the register value through ConvertRegisterValue, then formats it; a 4-20 mA
    ''' percentage of 50 ends up as "12 mA".
    ''' </summary>
    Public Shared Function FormatValueWithUnits(ByVal iRegisterValue As Integer, ByVal IOType As DeviceOutputTypes) As String
        Dim fVal As Single = clsDeviceMonitorGauge.ConvertRegisterValue(IOType, iRegisterValue)
        Return clsDeviceMonitorGauge.FormatValueWithUnits(fVal, IOType)
    End Function
    ''' <summary>
    ''' Formats with the current culture's number format, so 12.5 in mA becomes "12.5 mA" (or "12,5
    ''' mA" under a comma-decimal culture). Types without units return the bare number, such as
    ''' "1234" for a raw value.
    ''' </summary>
    Public Shared Function FormatValueWithUnits(ByVal fVal As Single, ByVal IOType As DeviceOutputTypes) As String
        Dim sVal As String = fVal.ToString
        Dim sUnits As String = clsDeviceMonitorGauge.GetGaugeLabelUnits(IOType, False)
        If Len(sUnits) > 0 Then
            Select Case sUnits
                Case "K"
                    sVal = CInt(fVal * 1000).ToString
                Case Else
                    sVal &= Space(1) & sUnits
            End Select
        End If
        Return sVal
    End Function
#End Region 'Get Data
End Class
End Namespace
