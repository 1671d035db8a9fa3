''' <summary>
''' Captures bitmaps of the screen under the cursor, of the foreground window, or of a rectangle the
''' user drags on a frozen full-screen copy, all by copying pixels from the desktop's device
''' context. ShowDialog ties these together: it asks which capture to make, minimizes the owner
''' form, runs a countdown shown as a number in a tray icon, and only then captures. The countdown
''' is a one-second Timers.Timer whose Elapsed handler lowers TimeLeft while BeginTimer pumps
''' messages until the timer stops. Each click on the tray icon skips one second.
''' </summary>
Public Class ScreenCapturer
    Private Declare Function BitBlt Lib "gdi32" Alias "BitBlt" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
    Private Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As IntPtr
    Private Declare Function GetWindowDC Lib "user32" Alias "GetWindowDC" (ByVal hwnd As IntPtr) As IntPtr
    Private Declare Function ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As IntPtr, ByRef lpRect As RECT) As IntPtr
    Private Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As IntPtr
    Private Const SRCCOPY = &HCC0020
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    Private WithEvents NotifyTimer As NotifyIcon
    Private WithEvents CaptureTimer As Timers.Timer
    Public Sub New()
        NotifyTimer = New NotifyIcon
        NotifyTimer.Text = "Screen Capture"
        ' A 1000 millisecond interval makes TimeLeft count in seconds; only BeginTimer starts this
        ' timer.
        CaptureTimer = New Timers.Timer(1000)
    End Sub
    Public Function CaptureActiveScreen() As Bitmap
        ' On several monitors, this picks the one the pointer is on.
        Return CaptureScreen(Screen.FromPoint(Cursor.Position))
    End Function
    Private _DelayTime As Integer = 5
    Public Property DelayTime() As Integer
        Get
            Return _DelayTime
        End Get
        Set(ByVal Value As Integer)
            ' The countdown stops on the tick that takes TimeLeft below zero, so a negative value
            ' stops it on the first tick.
            _DelayTime = Value
        End Set
    End Property
    Public Function CaptureScreen(ByVal ActiveScreen As Screen) As Bitmap
        ' The desktop window's DC spans every monitor, so BitBlt reads from this screen's Bounds
        ' offset, e.g. X 1920 for a monitor to the right of a 1920-wide primary.
        Dim hDesk As IntPtr = GetWindowDC(GetDesktopWindow)
        Dim B As Bitmap = New Bitmap(ActiveScreen.Bounds.Width, ActiveScreen.Bounds.Height)
        Dim IGr As Graphics = Graphics.FromImage(B)
        Dim hDest As IntPtr = IGr.GetHdc
        BitBlt(hDest, 0, 0, B.Width, B.Height, hDesk, ActiveScreen.Bounds.X, ActiveScreen.Bounds.Y, SRCCOPY)
        ' The GDI+ DC is handed back before the Graphics is disposed, and the desktop DC is
        ' released once copying is done.
        IGr.ReleaseHdc(hDest)
        IGr.Dispose()
        ReleaseDC(GetDesktopWindow, hDesk)
        Return B
    End Function
    Public Function CaptureActiveWindow() As Bitmap
        Dim Window As IntPtr = GetForegroundWindow()
        Dim ActiveScreen As Screen = Screen.FromHandle(Window)
        Dim ImageSource As Bitmap = CaptureScreen(ActiveScreen)
        Dim r As New RECT
        GetWindowRect(Window, r)
        Dim selectionRectangle As Rectangle = Rectangle.FromLTRB(r.Left, r.Top, r.Right, r.Bottom)
        ' GetWindowRect gives virtual-screen coordinates, but the captured bitmap starts at the
        ' screen's corner, so the origin is shifted. A window at Left 2020 on a screen whose
        ' Bounds.Left is 1920 is cut from column 100. Setting X and Y keeps Width and Height
        ' unchanged.
        selectionRectangle.X = selectionRectangle.Left - ActiveScreen.Bounds.Left
        selectionRectangle.Y = selectionRectangle.Top - ActiveScreen.Bounds.Top

        Dim B As Bitmap = New Bitmap(selectionRectangle.Width, selectionRectangle.Height)
        Dim IGr As Graphics = Graphics.FromImage(B)

        IGr.DrawImage(ImageSource, 0, 0, selectionRectangle, GraphicsUnit.Pixel)
        IGr.Dispose()
        Return B
    End Function
    Public Function CaptureSelection() As Bitmap
        Dim ActiveScreen As Screen = Screen.FromPoint(Cursor.Position)
        Dim selectionForm As ScreenSelectionForm = New ScreenSelectionForm
        Dim ImageSource As Bitmap = CaptureScreen(ActiveScreen)
        ' Setting the background also sizes the borderless form to the bitmap, and placing it at
        ' the screen's corner lines its client pixels up with the bitmap. As a result,
        ' SelectionRect works directly as a source rectangle.
        selectionForm.BackgroundImage = ImageSource
        selectionForm.Location = ActiveScreen.Bounds.Location
        selectionForm.ShowDialog()
        Dim selectionRectangle As Rectangle = selectionForm.SelectionRect
        ' Without width or height when no left-button drag across both axes happened before the
        ' mouse was released; no bitmap can have that size.
        If selectionRectangle.Width = 0 Or selectionRectangle.Height = 0 Then Return Nothing
        Dim B As Bitmap = New Bitmap(selectionRectangle.Width, selectionRectangle.Height)
        Dim IGr As Graphics = Graphics.FromImage(B)
        IGr.DrawImage(ImageSource, 0, 0, selectionRectangle, GraphicsUnit.Pixel)
        IGr.Dispose()
        Return B
    End Function
    Public Function ShowDialog(ByVal Owner As Form) As Bitmap
        Dim d As New ScreenCaptureDialog
        Dim result As Bitmap = Nothing
        If d.ShowDialog(Owner) = DialogResult.OK Then
            ' Minimizing the owner keeps it out of the picture. The capture runs only after
            ' BeginTimer returns, once the countdown has finished.
            Owner.WindowState = FormWindowState.Minimized
            BeginTimer()
            Select Case d.CaptureType
                Case ScreenCaptureDialog.ScreenCaptureTypes.ActiveScreen
                    result = Me.CaptureActiveScreen()
                Case ScreenCaptureDialog.ScreenCaptureTypes.ActiveWindow
                    result = Me.CaptureActiveWindow()
                Case ScreenCaptureDialog.ScreenCaptureTypes.UserSelection
                    result = Me.CaptureSelection()
            End Select
            Owner.WindowState = FormWindowState.Normal
            Owner.BringToFront()
            Return result
        Else
            Return Nothing
        End If
    End Function
    Private TimeLeft As Integer
    Private Sub BeginTimer()
        ' With the default of 5, ticks take TimeLeft 5, 4, 3, 2, 1, 0, -1, and the timer stops on
        ' the sixth tick, about six seconds in unless clicks shorten it.
        TimeLeft = DelayTime
        NotifyTimer.Visible = True
        CaptureTimer.Start()
        ' Elapsed is raised on a thread-pool thread, so this loop keeps the UI thread handling
        ' messages, tray icon clicks included, until the tick handler stops the timer.
        While CaptureTimer.Enabled()
            Application.DoEvents()
        End While
        NotifyTimer.Visible = False
    End Sub
    Private Sub SetNotifyIcon()
        ' Renders the current TimeLeft as bold text on a 16 by 16 bitmap and turns that bitmap
        ' into the tray icon.
        Dim b As New Bitmap(16, 16)
        Dim g As System.Drawing.Graphics = Graphics.FromImage(b)
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        Using f As New Font("Tahoma", 9, FontStyle.Bold, GraphicsUnit.Point)
            g.DrawString(TimeLeft, f, Brushes.Black, 0, 0)
        End Using
        NotifyTimer.Icon = Icon.FromHandle(b.GetHicon)
        g.Dispose()
        b.Dispose()
    End Sub
    Private Sub CaptureTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles CaptureTimer.Elapsed
        ' The icon is drawn before the decrement, so the first tick shows the starting value and
        ' the stopping tick shows 0.
        SetNotifyIcon()
        TimeLeft -= 1
        If TimeLeft < 0 Then CaptureTimer.Stop()
    End Sub
    Private Sub NotifyTimer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyTimer.Click
        ' The > 0 guard keeps a click from taking TimeLeft below zero; only a tick ends the
        ' countdown, even when a click and a tick cross.
        If CaptureTimer.Enabled AndAlso TimeLeft > 0 Then
            TimeLeft -= 1
            SetNotifyIcon()
        End If
    End Sub

    ''' <summary>
    ''' A borderless, topmost form that shows the captured screen and lets the user drag a rectangle
    ''' on it with the left button. It closes on the first mouse release.
    ''' </summary>
    Public Class ScreenSelectionForm
        Inherits Form
        Dim DownPoint As Point
        Public SelectionRect As Rectangle

        Public Sub New()
            FormBorderStyle = Windows.Forms.FormBorderStyle.None
            TopMost = True
            Cursor = Cursors.Cross
            StartPosition = FormStartPosition.Manual
            SelectionRect = Rectangle.Empty
        End Sub
        Public Overrides Property BackgroundImage() As System.Drawing.Image
            Get
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                MyBase.BackgroundImage = Value
                ' The form's size follows the image, so a full-screen capture covers the whole
                ' screen.
                Size = Value.Size
            End Set
        End Property
        Private Sub ScreenSelectionForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
            If Not SelectionRect.IsEmpty Then e.Graphics.DrawRectangle(Pens.Red, SelectionRect)
        End Sub
        Private Sub ScreenSelectionForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
            ' Any button sets the drag anchor, but only left-button moves build a rectangle from
            ' it.
            DownPoint = New Point(e.X, e.Y)
        End Sub

        Private Sub ScreenSelectionForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim MinX, MinY, MaxX, MaxY As Integer
                ' Ordering the corners gives a positive width and height whatever the drag
                ' direction. Pressing at (200, 150) and moving to (120, 180) gives left 120, top
                ' 150, width 80 and height 30.
                If e.X < DownPoint.X Then
                    MinX = e.X
                    MaxX = DownPoint.X
                Else
                    MinX = DownPoint.X
                    MaxX = e.X
                End If
                If e.Y < DownPoint.Y Then
                    MinY = e.Y
                    MaxY = DownPoint.Y
                Else
                    MinY = DownPoint.Y
                    MaxY = e.Y
                End If
                SelectionRect = Rectangle.FromLTRB(MinX, MinY, MaxX, MaxY)
                Refresh()
            End If
        End Sub
        Private Sub ScreenSelectionForm_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
            ' Closing ends ShowDialog in CaptureSelection. SelectionRect keeps the last rectangle
            ' drawn, or stays Empty if there was none.
            Close()
        End Sub
    End Class
End Class
