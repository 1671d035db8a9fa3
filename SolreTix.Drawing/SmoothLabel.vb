' Paints a label with anti-aliased text and an optional image drawn unscaled at the top-left
' corner, with the text placed to the image's right.
Imports System.Drawing.Drawing2D

Public Class SmoothLabel
    Inherits System.Windows.Forms.Control

    Public Sub New()
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    Private _Image As Bitmap
    Public Property Image() As Bitmap
        Get
            Return _Image
        End Get
        Set(ByVal Value As Bitmap)
            _Image = Value
            Me.Refresh()
        End Set
    End Property

    Private Sub SmoothLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim G As Graphics = e.Graphics

        G.SmoothingMode = SmoothingMode.AntiAlias
        G.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

        Dim F As New StringFormat

        ' TextLeft stays 0 without an image. With a 16-pixel-wide image, the text rectangle starts
        ' at x 16 and is 16 pixels narrower than the control.
        Dim TextLeft As Integer
        If Not Image Is Nothing Then
            G.DrawImage(Image, 0, 0)
            TextLeft = Image.Width
        End If
        Dim Rect As New RectangleF(TextLeft, 0, Width - TextLeft, Height)
        Using B As New SolidBrush(ForeColor)
            G.DrawString(Text, Font, B, Rect, F)
        End Using
        F.Dispose()
    End Sub
End Class
