Namespace Global.ctlGauge

    ''' <summary>
    ''' A dial gauge that paints itself: the base arc, major, inter and minor scale lines, scale
    ''' numbers, the enabled ranges as coloured bands, and the needle. The scale sweeps 240 degrees
    ''' clockwise from the lower left.
    ''' </summary>
    Public Class AGauge
        Inherits Control

        Public Enum RangeNames
            Range1
            Range2
            Range3
            Range4
            Range5
        End Enum

        ''' <summary>
        ''' Angles are in degrees, measured clockwise from the positive x-axis because screen y
        ''' grows downward. MinValue sits at 150 (lower left) and MaxValue at 150+240=390, which is
        ''' 30 (lower right). With Min 0 and Max 100, a value of 50 gives 270, which points straight
        ''' up.
        ''' </summary>
        Private Const fSTART_ANGLE As Single = 150, fSWEEP As Single = 240
        ''' <summary>
        ''' Fixed band colours, indexed like RangeNames: Range1 is light green and Range5 is light
        ''' blue. No property changes them.
        ''' </summary>
        Private ReadOnly aRangeColors() As Color = {Color.LightGreen, Color.Red, Color.Orange, Color.Yellow, Color.LightBlue}
        Private fValue As Single
        Private iRange As Integer
        ''' <summary>
        ''' Five entries each (indices 0 to 4), all starting at 0. A range whose start and end are
        ''' both 0 paints nothing, because OnPaint needs end to be past start.
        ''' </summary>
        Private aRangeStart(4), aRangeEnd(4) As Single
        Private aRangeInner() As Integer = {70, 70, 70, 70, 70}
        Private aRangeOuter() As Integer = {75, 75, 75, 75, 75}

        ''' <summary>Where the needle points: Value at once, or stepped toward it while Animated.</summary>
        Friend fNeedle As Single
        ''' <summary>
        ''' While True, the Value setter leaves fNeedle alone, and ctlMultiGauge's timer steps it
        ''' toward Value.
        ''' </summary>
        Friend Animated As Boolean

        Public Sub New()
            ' ResizeRedraw repaints everything on resize. The drawing itself does not scale with
            ' size, because every shape is placed from Center and fixed radii.
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

#Region "Scale"
        ''' <summary>
        ''' These are auto-properties. Changing them does not invalidate, so new settings show at
        ''' the next repaint, for example after Value is set.
        ''' </summary>
        Public Property MinValue As Single = 0
        Public Property MaxValue As Single = 100
        Public Property ScaleLinesMajorStepValue As Single = 25
        ''' <summary>The number of minor lines between two major lines.</summary>
        Public Property ScaleLinesMinorNumOf As Integer = 4
        ''' <summary>The first major line that carries a number.</summary>
        Public Property ScaleNumbersStartScaleLine As Integer = 0
        ''' <summary>From that line on, numbers stand every so many scale units.</summary>
        Public Property ScaleNumbersStepScaleLines As Integer = 25
        ''' <summary>
        ''' OnPaint reads at most the first five entries. A shorter array leaves the remaining
        ''' ranges off.
        ''' </summary>
        Public Property RangesEnabled As Boolean() = {False, False, False, False, False}
        ''' <summary>
        ''' The point, in client pixels, that every radius below is measured from. It is not
        ''' recomputed when the control is resized.
        ''' </summary>
        Public Property Center As Point = New Point(104, 99)
        Public Property BaseArcRadius As Integer = 80
        Public Property NeedleRadius As Integer = 80
        Public Property NeedleWidth As Integer = 2
        Public Property ScaleLinesInterInnerRadius As Integer = 70
        Public Property ScaleLinesInterOuterRadius As Integer = 80
        Public Property ScaleLinesMajorInnerRadius As Integer = 70
        Public Property ScaleLinesMajorOuterRadius As Integer = 80
        Public Property ScaleLinesMinorInnerRadius As Integer = 76
        Public Property ScaleLinesMinorOuterRadius As Integer = 80
        Public Property ScaleNumbersRadius As Integer = 95
#End Region

        ''' <summary>The reading. The needle follows at once unless Animated.</summary>
        Public Property Value As Single
            Get
                Return fValue
            End Get
            Set(value As Single)
                ' Invalidate runs in both cases, so an animated gauge still repaints, with its
                ' needle where fNeedle already was.
                fValue = value
                If Not Animated Then fNeedle = value
                Invalidate()
            End Set
        End Property

#Region "Ranges"
        ''' <summary>Selects the range that RangeStartValue ... RangeOuterRadius read and write.</summary>
        Public Property Range_Idx As RangeNames
            Get
                Return CType(iRange, RangeNames)
            End Get
            Set(value As RangeNames)
                ' The enum value is stored unchecked. A value outside 0 to 4 makes the Range*
                ' properties below index past their five-entry arrays.
                iRange = value
            End Set
        End Property
        Public Property RangeStartValue As Single
            Get
                Return aRangeStart(iRange)
            End Get
            Set(value As Single)
                aRangeStart(iRange) = value
            End Set
        End Property
        Public Property RangeEndValue As Single
            Get
                Return aRangeEnd(iRange)
            End Get
            Set(value As Single)
                aRangeEnd(iRange) = value
            End Set
        End Property
        Public Property RangeInnerRadius As Integer
            Get
                Return aRangeInner(iRange)
            End Get
            Set(value As Integer)
                aRangeInner(iRange) = value
            End Set
        End Property
        Public Property RangeOuterRadius As Integer
            Get
                Return aRangeOuter(iRange)
            End Get
            Set(value As Integer)
                aRangeOuter(iRange) = value
            End Set
        End Property
#End Region

#Region "Painting"
        ''' <summary>The angle in degrees of a value, clamped to the scale.</summary>
        Private Function AngleOf(fVal As Single) As Single
            ' An empty scale would divide by zero, so every value is put at the start angle
            ' instead.
            If MaxValue = MinValue Then Return fSTART_ANGLE
            ' The fraction is clamped to 0..1, so readings beyond the scale pin to its ends. With
            ' Min 0 and Max 100, 25 gives 150+240*0.25=210, and 130 gives 390.
            Return fSTART_ANGLE + fSWEEP * Math.Max(0, Math.Min(1, (fVal - MinValue) / (MaxValue - MinValue)))
        End Function

        ''' <summary>
        ''' Converts polar to screen coordinates around Center. Radius 0 gives Center itself, which
        ''' the needle and pie-shaped ranges use.
        ''' </summary>
        Private Function PointAt(fAngle As Single, iRadius As Integer) As PointF
            Dim dRad As Double = fAngle * Math.PI / 180
            Return New PointF(CSng(Center.X + iRadius * Math.Cos(dRad)), CSng(Center.Y + iRadius * Math.Sin(dRad)))
        End Function

        ''' <summary>
        ''' One radial tick at the angle of fVal, from iInner out to iOuter, in ForeColor.
        ''' </summary>
        Private Sub DrawLine(g As Graphics, fVal As Single, iInner As Integer, iOuter As Integer, fWidth As Single)
            Using p As New Pen(ForeColor, fWidth)
                g.DrawLine(p, PointAt(AngleOf(fVal), iInner), PointAt(AngleOf(fVal), iOuter))
            End Using
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' Ranges first, as bands between their inner and outer radii.
            For i As Integer = 0 To Math.Min(RangesEnabled.Length, 5) - 1
                If RangesEnabled(i) AndAlso aRangeOuter(i) > 0 Then
                    Dim fA As Single = AngleOf(aRangeStart(i)), fB As Single = AngleOf(aRangeEnd(i))
                    ' Both ends are clamped first. A reversed range, an empty one, or one lying
                    ' wholly beyond the same end of the scale draws nothing.
                    If fB > fA Then
                        Using gp As New Drawing2D.GraphicsPath
                            Dim o As Integer = aRangeOuter(i), n As Integer = Math.Max(0, aRangeInner(i))
                            ' The outer arc runs clockwise from start to end. The inner arc then
                            ' runs back with a negative sweep, so the path encloses a ring
                            ' segment. With no inner radius, a line to Center makes a pie slice.
                            ' The defaults give a band between radii 70 and 75.
                            gp.AddArc(Center.X - o, Center.Y - o, 2 * o, 2 * o, fA, fB - fA)
                            If n > 0 Then gp.AddArc(Center.X - n, Center.Y - n, 2 * n, 2 * n, fB, fA - fB) Else gp.AddLine(PointAt(fB, 0), PointAt(fA, 0))
                            gp.CloseFigure()
                            Using br As New SolidBrush(aRangeColors(i))
                                g.FillPath(br, gp)
                            End Using
                        End Using
                    End If
                End If
            Next
            ' Base arc.
            Dim r As Integer = BaseArcRadius
            ' A radius of 0 or less hides the arc.
            If r > 0 Then
                Using p As New Pen(ForeColor, 2)
                    g.DrawArc(p, Center.X - r, Center.Y - r, 2 * r, 2 * r, fSTART_ANGLE, fSWEEP)
                End Using
            End If
            ' Scale lines and numbers, one major step at a time (at most 200 of them).
            Dim fStep As Single = ScaleLinesMajorStepValue
            Dim iMajors As Integer = 1
            ' The 0.0001 absorbs float error in the division: range 100 with step 25 gives 4
            ' majors, and the loop below draws 5 lines at 0, 25, 50, 75 and 100. A step that does
            ' not divide the range leaves the top bare: with step 30, lines stop at 90.
            If fStep > 0 Then iMajors = CInt(Math.Min(200, Math.Floor((MaxValue - MinValue) / fStep + 0.0001)))
            ' With no usable step, iMajors stays 1, so the only major lines drawn are at Min and
            ' Max.
            If fStep <= 0 Then fStep = MaxValue - MinValue
            ' 7 points at the default radius of 80, scaled with the radius and never below 5.
            Using fnt As New Font(Font.FontFamily, Math.Max(5, 7.0F * BaseArcRadius / 80))
                For i As Integer = 0 To iMajors
                    Dim fVal As Single = MinValue + i * fStep
                    DrawLine(g, fVal, ScaleLinesMajorInnerRadius, ScaleLinesMajorOuterRadius, 2)
                    If i < iMajors Then
                        ' N minor lines split a major step into N+1 parts. Only an odd N has a
                        ' middle line (2*j = N+1), which is drawn with the inter radii. With the
                        ' default of 4, the minors for step 25 fall at 5, 10, 15 and 20, and there
                        ' is no inter line.
                        Dim iParts As Integer = ScaleLinesMinorNumOf + 1
                        For j As Integer = 1 To ScaleLinesMinorNumOf
                            If 2 * j = iParts Then
                                DrawLine(g, fVal + j * fStep / iParts, ScaleLinesInterInnerRadius, ScaleLinesInterOuterRadius, 1.5)
                            Else
                                DrawLine(g, fVal + j * fStep / iParts, ScaleLinesMinorInnerRadius, ScaleLinesMinorOuterRadius, 1)
                            End If
                        Next
                    End If
                    ' ScaleNumbersStepScaleLines is compared in scale units, not in line counts.
                    ' With step 25 and 50 here, only majors 0, 2 and 4 (values 0, 50 and 100) are
                    ' numbered. A value of 0 or less numbers every major from the start line on.
                    If i >= ScaleNumbersStartScaleLine AndAlso (ScaleNumbersStepScaleLines <= 0 OrElse ((i - ScaleNumbersStartScaleLine) * fStep) Mod ScaleNumbersStepScaleLines = 0) Then
                        Dim sNum As String = fVal.ToString("0.##")
                        ' The text is centred on the point at ScaleNumbersRadius.
                        Dim sz As SizeF = g.MeasureString(sNum, fnt)
                        Dim pt As PointF = PointAt(AngleOf(fVal), ScaleNumbersRadius)
                        Using br As New SolidBrush(ForeColor)
                            g.DrawString(sNum, fnt, br, pt.X - sz.Width / 2, pt.Y - sz.Height / 2)
                        End Using
                    End If
                Next
            End Using
            ' Needle and its hub.
            Using p As New Pen(Color.Firebrick, Math.Max(1, NeedleWidth))
                ' The needle is drawn at fNeedle, not Value, so an animation shows its current
                ' step. It runs from Center outward.
                g.DrawLine(p, PointAt(0, 0), PointAt(AngleOf(fNeedle), NeedleRadius))
            End Using
            ' The hub radius is twice the needle width, and at least 3. Width 2 gives an 8-pixel
            ' disc drawn over the needle's base.
            Dim h As Integer = Math.Max(3, NeedleWidth * 2)
            g.FillEllipse(Brushes.Black, Center.X - h, Center.Y - h, 2 * h, 2 * h)
        End Sub
#End Region

    End Class

    ''' <summary>A UserControl holding one AGauge, filling it.</summary>
    Public Class UctGaugeDial
        Inherits UserControl

        ''' <summary>
        ''' Fill makes the gauge follow the control's size, but its drawing stays placed by Center.
        ''' </summary>
        Private ReadOnly ctlG As New AGauge With {.Dock = DockStyle.Fill}

        Public Sub New()
            ' Matches the gauge's default Center of (104, 99), which puts the dial about midway
            ' across.
            Size = New Size(209, 165)
            Controls.Add(ctlG)
        End Sub

        Public ReadOnly Property Gauge As AGauge
            Get
                Return ctlG
            End Get
        End Property
    End Class

End Namespace
