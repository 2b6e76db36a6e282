Imports System.Drawing.Drawing2D

Namespace Global.libMELNENO.Controls
''' <summary>
''' A Panel that paints its background as a linear gradient from PageStartColor to PageEndColor
''' in GradientMode, with BackgroundImage stretched over it.
''' </summary>
Public Class GradientPanel
    Inherits Panel

    Public Property GradientMode As LinearGradientMode = LinearGradientMode.Vertical
    Public Property PageStartColor As Color = Color.White
    Public Property PageEndColor As Color = Color.White

    Public Sub New()
        ResizeRedraw = True
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        If Width > 0 AndAlso Height > 0 Then
            Using brGradient As New LinearGradientBrush(ClientRectangle, PageStartColor, PageEndColor, GradientMode)
                e.Graphics.FillRectangle(brGradient, ClientRectangle)
            End Using
        End If
        If BackgroundImage IsNot Nothing Then e.Graphics.DrawImage(BackgroundImage, ClientRectangle)
    End Sub
End Class
End Namespace
