''' <summary>
''' Paints a bitmap as a semi-transparent overlay near the bottom-right corner of the control
''' assigned to Effect, by handling that control's Paint and Resize events. Every property setter
''' calls Refresh, so a change to the image, its drawn size or its opacity repaints the host control
''' at once. With no control assigned, Refresh does nothing.
''' </summary>
Public Class FormPictureEffect
    Inherits System.ComponentModel.Component

    ''' <summary>
    ''' WithEvents moves the Paint and Resize handlers to whichever control is assigned here.
    ''' </summary>
    Private WithEvents _Effect As Control
    Private _Image As Bitmap
    Private _Size As New Size(128, 128)
    Private _Blend As Single = 0.5
    Public Sub Refresh()
        If Not _Effect Is Nothing Then _Effect.Refresh()
    End Sub

    Public Property Effect() As Control
        Get
            Return _Effect
        End Get
        Set(ByVal Value As Control)
            _Effect = Value
            Refresh()
        End Set
    End Property

    Public Property Image() As Bitmap
        Get
            Return _Image
        End Get

        Set(ByVal Value As Bitmap)
            _Image = Value
            Refresh()
        End Set
    End Property
    Public Property Size() As Size
        Get
            Return _Size
        End Get

        Set(ByVal Value As Size)
            _Size = Value
            Refresh()
        End Set
    End Property
    Public Property Blend() As Single
        Get
            Return _Blend
        End Get

        Set(ByVal Value As Single)
            _Blend = Value
            Refresh()
        End Set
    End Property
    Private Sub Effect_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles _Effect.Paint
        Dim g As System.Drawing.Graphics = e.Graphics
        If Not Me.Image Is Nothing Then
            Dim m As System.Drawing.Imaging.ColorMatrix = New System.Drawing.Imaging.ColorMatrix
            With m
                .Matrix00 = 1
                .Matrix11 = 1
                .Matrix22 = 1
                ' Matrix33 scales each pixel's alpha and leaves the colours as they are, so a
                ' Blend of 0.5 halves the image's opacity.
                .Matrix33 = Me.Blend
                .Matrix44 = 1
            End With
            Dim ia As System.Drawing.Imaging.ImageAttributes = New System.Drawing.Imaging.ImageAttributes
            ia.SetColorMatrix(m)
            Dim p As New System.Drawing.Size(10, 10)
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            ' The whole source image is scaled to Size and offset 10 pixels toward the
            ' bottom-right. For a 400 by 300 control and the default 128 by 128 size, it lands at
            ' (282, 182).
            g.DrawImage(Me.Image, New Rectangle(Me.Effect.Width - Me.Size.Width + p.Width, Me.Effect.Height - Me.Size.Height + p.Height, Me.Size.Width, Me.Size.Height), 0, 0, Me.Image.Width, Me.Image.Height, System.Drawing.GraphicsUnit.Pixel, ia)
            ia.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' The overlay's position depends on the control's width and height, so every resize must
    ''' repaint it.
    ''' </summary>
    Private Sub _Effect_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Effect.Resize
        Me.Refresh()
    End Sub
End Class
