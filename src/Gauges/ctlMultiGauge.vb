Namespace Global.libGauges

    ''' <summary>
    ''' The device monitor's gauge panel: a dial (Dial), a bar or tank (Therm), an on/off lamp for
    ''' a discrete output (OnOff) and five labels. Laid out for 209x165; clsDeviceMonitorGauge
    ''' chooses which parts show and resizes it.
    ''' </summary>
    Public Class ctlMultiGauge
        Inherits UserControl

        Public Enum GaugeLabels
            Value
            Units
            UnitsLow
            ThermTopValue
            ThermBottomValue
        End Enum

        Private ReadOnly aLabels(4) As Label
        Private WithEvents tmrAnimate As New Timer

        Public ReadOnly Property Dial As New ctlGauge.UctGaugeDial
        Public ReadOnly Property Therm As New PerpetuumSoft.Widgets.AdvancedTank
        ''' <summary>Lit (checked) while the discrete output is on.</summary>
        Public ReadOnly Property OnOff As New CheckBox With {.Appearance = Appearance.Button, .AutoCheck = False,
            .FlatStyle = FlatStyle.Flat, .Text = "ON", .TextAlign = ContentAlignment.MiddleCenter,
            .Size = New Size(60, 30), .BackColor = Color.DimGray, .Visible = False}
        Public Property Animate As Boolean
        ''' <summary>Milliseconds between two animation steps.</summary>
        Public Property AnimateInterval As Integer = 16
        ''' <summary>How far the needle moves toward the reading at each step.</summary>
        Public Property AnimateIncrement As Single = 1

        Public Sub New()
            Size = New Size(209, 165)
            OnOff.Location = New Point((Width - OnOff.Width) \ 2, (Height - OnOff.Height) \ 2)
            ' Value and ThermTopValue go with the bar; Units and UnitsLow go with the dial.
            Dim aBounds() As Rectangle = {New Rectangle(3, 147, 70, 15), New Rectangle(55, 127, 100, 15),
                New Rectangle(45, 147, 120, 15), New Rectangle(3, 3, 120, 15), New Rectangle(136, 3, 70, 15)}
            For i As Integer = 0 To 4
                aLabels(i) = New DialLabel With {.Bounds = aBounds(i), .BackColor = Color.Transparent}
                If i = GaugeLabels.Units OrElse i = GaugeLabels.UnitsLow Then aLabels(i).TextAlign = ContentAlignment.MiddleCenter
                Controls.Add(aLabels(i))
            Next
            SetThermometerParams(False)
            Therm.Visible = False
            Controls.Add(OnOff)
            Controls.Add(Therm)
            Dial.Dock = DockStyle.Fill
            AddHandler OnOff.CheckedChanged, AddressOf OnOff_CheckedChanged
            AddHandler Dial.Gauge.Invalidated, AddressOf Gauge_Invalidated
            Controls.Add(Dial)
        End Sub

        ''' <summary>The labels show the dial under them, so they repaint with it.</summary>
        Private Sub Gauge_Invalidated(sender As Object, e As InvalidateEventArgs)
            For Each lbl As Label In aLabels
                lbl.Invalidate()
            Next
        End Sub

        ''' <summary>
        ''' A label over the dial. Under its text it paints the part of the dial that it covers, so
        ''' an empty label hides nothing.
        ''' </summary>
        Private Class DialLabel
            Inherits Label

            Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
                MyBase.OnPaintBackground(e)
                Dim ctlDial As ctlGauge.UctGaugeDial = CType(Parent, ctlMultiGauge).Dial
                If ctlDial.Visible Then
                    e.Graphics.TranslateTransform(ctlDial.Left - Left, ctlDial.Top - Top)
                    InvokePaint(ctlDial.Gauge, e)
                    e.Graphics.ResetTransform()
                End If
            End Sub
        End Class

        Private Sub OnOff_CheckedChanged(sender As Object, e As EventArgs)
            OnOff.BackColor = If(OnOff.Checked, Color.LimeGreen, Color.DimGray)
        End Sub

        Public ReadOnly Property Labels(eLabel As GaugeLabels) As Label
            Get
                Return aLabels(eLabel)
            End Get
        End Property

        Public Sub SetLabel(eLabel As GaugeLabels, sText As String)
            aLabels(eLabel).Text = sText
        End Sub

        ''' <summary>Green below WarningValue, orange from it, red from DangerValue on.</summary>
        Public Sub CheckThermColor()
            With Therm
                If .Value >= .DangerValue Then
                    .ForeColor = Color.Red
                ElseIf .Value >= .WarningValue Then
                    .ForeColor = Color.Orange
                Else
                    .ForeColor = Color.LimeGreen
                End If
            End With
        End Sub

        ''' <summary>The bar look (narrow, centred), or the tank look (wide) when bTank.</summary>
        Public Sub SetThermometerParams(bTank As Boolean)
            Dim iW As Integer = If(bTank, 75, 35)
            Therm.Bounds = New Rectangle((Width - iW) \ 2, 20, iW, Math.Max(10, Height - 40))
            Therm.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom
            Therm.BackColor = If(bTank, Color.LightSteelBlue, Color.WhiteSmoke)
        End Sub

        Public Sub SetTankParams()
            SetThermometerParams(True)
        End Sub

        ''' <summary>Starts or stops the animation timer; stopped, the needle jumps to the reading.</summary>
        Public Sub CheckAnimation()
            tmrAnimate.Interval = Math.Max(1, AnimateInterval)
            Dial.Gauge.Animated = Animate
            tmrAnimate.Enabled = Animate
            If Not Animate Then Dial.Gauge.Value = Dial.Gauge.Value
        End Sub

        Private Sub tmrAnimate_Tick(sender As Object, e As EventArgs) Handles tmrAnimate.Tick
            With Dial.Gauge
                Dim fGap As Single = .Value - .fNeedle
                If fGap = 0 Then Return
                If Math.Abs(fGap) <= AnimateIncrement OrElse AnimateIncrement <= 0 Then
                    .fNeedle = .Value
                Else
                    .fNeedle += Math.Sign(fGap) * AnimateIncrement
                End If
                .Invalidate()
            End With
        End Sub

    End Class

End Namespace
