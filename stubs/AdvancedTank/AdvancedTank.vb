' Stand-in for PerpetuumSoft.Widgets.AdvancedTank, a commercial level/tank control that can't be had
' here. Written from the library's calls only: a plain level bar, filled from Minimum to Value in
' ForeColor, with TicksCount major ticks each split into TicksSubDivisionsCount parts.
Namespace PerpetuumSoft.Widgets
Public Class AdvancedTank
    Inherits Control

    Private fMin As Single = 0, fMax As Single = 100, fValue As Single
    Private fWarn As Single = 75, fDanger As Single = 90
    Private iTicks As Integer = 5, iSubTicks As Integer = 1

    Public Sub New()
        DoubleBuffered = True
        ForeColor = Color.LimeGreen
    End Sub

    Public Property Minimum As Single
        Get
            Return fMin
        End Get
        Set(value As Single)
            fMin = value : Invalidate()
        End Set
    End Property
    Public Property Maximum As Single
        Get
            Return fMax
        End Get
        Set(value As Single)
            fMax = value : Invalidate()
        End Set
    End Property
    Public Property Value As Single
        Get
            Return fValue
        End Get
        Set(value As Single)
            fValue = value : Invalidate()
        End Set
    End Property
    Public Property WarningValue As Single
        Get
            Return fWarn
        End Get
        Set(value As Single)
            fWarn = value
        End Set
    End Property
    Public Property DangerValue As Single
        Get
            Return fDanger
        End Get
        Set(value As Single)
            fDanger = value
        End Set
    End Property
    Public Property TicksCount As Integer
        Get
            Return iTicks
        End Get
        Set(value As Integer)
            iTicks = value : Invalidate()
        End Set
    End Property
    Public Property TicksSubDivisionsCount As Integer
        Get
            Return iSubTicks
        End Get
        Set(value As Integer)
            iSubTicks = value : Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim iTick As Integer = 8
        Dim rBar As New Rectangle(iTick + 1, 2, Width - iTick - 3, Height - 5)
        If rBar.Width < 1 OrElse rBar.Height < 1 Then Return
        Dim fSpan As Single = fMax - fMin
        Dim fPart As Single = 0
        If fSpan <> 0 Then fPart = Math.Max(0, Math.Min(1, (fValue - fMin) / fSpan))
        Dim iLevel As Integer = CInt(rBar.Height * fPart)
        Using br As New SolidBrush(ForeColor)
            g.FillRectangle(br, rBar.X, rBar.Bottom - iLevel, rBar.Width, iLevel)
        End Using
        g.DrawRectangle(Pens.Black, rBar)
        ' Ticks down the left edge: a long one at each major step, short ones between.
        Dim iAll As Integer = Math.Max(1, iTicks) * Math.Max(1, iSubTicks)
        For i As Integer = 0 To iAll
            Dim y As Integer = rBar.Bottom - CInt(rBar.Height * i / iAll)
            Dim iLen As Integer = If(i Mod Math.Max(1, iSubTicks) = 0, iTick, iTick \ 2)
            g.DrawLine(Pens.Black, iTick - iLen, y, iTick, y)
        Next
    End Sub
End Class
End Namespace
