' A group box that draws its own frame in the BorderColor color and its caption on top, without
' calling the base painting. Double buffering and painting only in WM_PAINT keep the custom
' drawing from flickering.
Imports System.Drawing.Drawing2D
Public Class MyFrameBox
    Inherits GroupBox
    Private _borderColor As Color = Color.Black
    '   Constructor
    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub

    '   Property
    Property BorderColor() As Color
        Get
            Return _borderColor
        End Get
        Set(value As Color)
            _borderColor = value
        End Set
    End Property

    '   Paint
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim size As Size = TextRenderer.MeasureText(Text, Font)
        Dim rect As Rectangle = ClientRectangle
        Dim pen As Pen = New Pen(_borderColor)
        'Fix border
        pen.Alignment = Drawing2D.PenAlignment.Inset
        pen.LineJoin = Drawing2D.LineJoin.Round
        'Adjust rectangle
        rect.Y = CInt(rect.Y + size.Height / 2)
        rect.Height = CInt(rect.Height - size.Height / 2 - 1)
        rect.Width -= 1
        'Draw border
        e.Graphics.DrawRectangle(pen, rect)
        pen.Dispose()
        'Create rectangle for text
        Dim rect2 As Rectangle = ClientRectangle
        ' The caption box sits 6 pixels in and matches the measured text, so the back-color fill
        ' erases the frame line under the caption.
        rect2.X += 6
        rect2.Width = size.Width
        rect2.Height = size.Height
        'Remove border and fill with background color
        Using brush As New SolidBrush(BackColor)
            e.Graphics.FillRectangle(brush, rect2)
        End Using
        'Draw Text
        Using brush As New SolidBrush(ForeColor)
            e.Graphics.DrawString(Text, Font, brush, rect2)
        End Using
    End Sub

End Class
