''' <summary>
''' Shows a panel that has anti-flicker double buffering built-in.
''' </summary>
Public Class DoubleBufferedPanel
    Inherits Panel

    Public Sub New()
        'To enable double buffering.
        ' For details, see the help topic titled "Control Styles."
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' DoubleBuffer only takes effect together with UserPaint and AllPaintingInWmPaint, so all
        ' three are set.
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
    End Sub
End Class
