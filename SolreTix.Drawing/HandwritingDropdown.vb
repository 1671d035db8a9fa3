' Draws a collapsible header panel for handwriting tools: it paints its own translucent rounded
' background, a title, an expand arrow and an optional row of three tool icons, and the user picks
' a tool by clicking an icon. A background thread eases the background opacity toward a target. It
' steps the value and posts repaints, then suspends itself until BeginFading sets a new target and
' resumes it. Mouse enter, mouse leave and expansion changes choose the target, so the panel
' brightens only while hovered and collapsed. Painting builds the icon hit regions that the mouse
' handlers later test, so clicks and cursor changes follow the last painted layout.
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports System.ComponentModel
Imports SolreTix
Imports System.Drawing.Drawing2D
Imports System.Threading

Public Class HandwritingDropdown
    Inherits UltraExpandableGroupBox

    Public Sub New()
        MyBase.New()

        Me.ResizeRedraw = True
        Me.BackColor = Color.Transparent
        Me.ExpansionIndicator = GroupBoxExpansionIndicator.None

        Me.FaderThread = New Thread(AddressOf Fader)
        Me.FaderThread.Name = "Handwriting Dropdown Fader"
        ' A background thread, so one left waiting keeps no application from exiting.
        Me.FaderThread.IsBackground = True
        ' The new thread is Unstarted, so BeginFading starts it here. CurrentOpacity begins at 0,
        ' so the panel fades in from fully clear to 0.3 in about ten 0.03 steps of roughly 10 ms
        ' each.
        Me.BeginFading(Me.InactiveOpacity)
    End Sub

    Enum StandardDrawingIcons
        Pointer
        Eraser
        Pen
    End Enum
    Private _DrawingIconSelectionColor As Color
    ''' <summary>
    ''' Fill colour of the rounded highlight drawn behind the selected tool icon; setting it
    ''' repaints at once.
    ''' </summary>
    Public Property DrawingIconSelectionColor() As Color
        Get
            Return Me._DrawingIconSelectionColor
        End Get
        Set(ByVal Value As Color)
            Me._DrawingIconSelectionColor = Value
            Me.Refresh()
        End Set
    End Property
    Private _SelectedDrawingIcon As StandardDrawingIcons
    Public Event SelectedDrawingIconChanged()
    ''' <summary>
    ''' SelectedDrawingIconChanged is raised on every assignment, even when the value is unchanged,
    ''' and before the repaint.
    ''' </summary>
    Public Property SelectedDrawingIcon() As StandardDrawingIcons
        Get
            Return Me._SelectedDrawingIcon
        End Get
        Set(ByVal Value As StandardDrawingIcons)
            Me._SelectedDrawingIcon = Value
            RaiseEvent SelectedDrawingIconChanged()
            Me.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Each image property decodes a new bitmap from an embedded resource on every read, so callers
    ''' own the result and dispose it, as RenderHeader does with Using blocks.
    ''' </summary>
    Private ReadOnly Property PenImage() As Bitmap
        Get
            Return New Bitmap(Me.GetType, "Pen.png")
        End Get
    End Property
    Private ReadOnly Property EraserImage() As Bitmap
        Get
            Return New Bitmap(Me.GetType, "EraserIcon.png")
        End Get
    End Property
    Private ReadOnly Property PointerImage() As Bitmap
        Get
            Return New Bitmap(Me.GetType, "PointerIcon.png")
        End Get
    End Property
    Private _ShowStandardDrawingIcons As Boolean
    Public Property ShowStandardDrawingIcons() As Boolean
        Get
            Return Me._ShowStandardDrawingIcons
        End Get
        Set(ByVal Value As Boolean)
            Me._ShowStandardDrawingIcons = Value
            Me.Refresh()
        End Set
    End Property
    Private _LineColor As Color
    Public Property LineColor() As Color
        Get
            Return Me._LineColor
        End Get
        Set(ByVal Value As Color)
            Me._LineColor = Value
            Me.Refresh()
        End Set
    End Property
    Private _FillColor As Color
    Public Property FillColor() As Color
        Get
            Return Me._FillColor
        End Get
        Set(ByVal Value As Color)
            Me._FillColor = Value
            Me.Refresh()
        End Set
    End Property
    ''' <summary>
    ''' The header strip is 17 pixels tall across the full width, and the collapsed area adds 4
    ''' pixels below it, so it spans 21 pixels. Both are recomputed from Width on every read.
    ''' </summary>
    Private ReadOnly Property CollapsedBounds() As Rectangle
        Get
            Return New Rectangle(Me.HeaderBounds.X, Me.HeaderBounds.Y, Me.HeaderBounds.Width, Me.HeaderBounds.Height + 4)
        End Get
    End Property
    Private ReadOnly Property HeaderBounds() As Rectangle
        Get
            Return New Rectangle(0, 0, Me.Width, 17)
        End Get
    End Property
    Private ReadOnly Property UpArrowImage() As Bitmap
        Get
            Return New Bitmap(Me.GetType, "up.png")
        End Get
    End Property
    Private ReadOnly Property DownArrowImage() As Bitmap
        Get
            Return New Bitmap(Me.GetType, "down.png")
        End Get
    End Property
    Private ReadOnly Property HandwritingImage() As Bitmap
        Get
            Return New Bitmap(Me.GetType, "Handwriting.png")
        End Get
    End Property
    ''' <summary>
    ''' Hides each Label directly inside the first child control, which must be a Panel, and draws
    ''' its text onto G instead. The panel's position is added so the text lands where the label
    ''' sat, and other children are left as they are.
    ''' </summary>
    Private Sub RenderContentAreaLabels(ByVal G As Graphics)
        Dim ContentPanel As Panel = CType(MyBase.Controls(0), Panel)

        For Each Control As Control In ContentPanel.Controls
            If TypeOf Control Is Label Then
                Control.Visible = False
                G.DrawString(Control.Text, Control.Font, New SolidBrush(Control.ForeColor), Control.Left + ContentPanel.Left, _
                Control.Top + ContentPanel.Top)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Opacities are fractions of full alpha: 0.3 while idle or expanded, and 0.7 while hovered and
    ''' collapsed.
    ''' </summary>
    Private ReadOnly Property InactiveOpacity() As Single
        Get
            Return 0.3
        End Get
    End Property
    Private ReadOnly Property ActiveOpacity() As Single
        Get
            Return 0.7
        End Get
    End Property
    ''' <summary>
    ''' CurrentOpacity is written only by the fader thread and read when painting. TargetOpacity is
    ''' written by BeginFading on the UI thread and polled by the fader on every step.
    ''' </summary>
    Private CurrentOpacity As Single
    Private TargetOpacity As Single
    ''' <summary>
    ''' Sizes are in pixels: each icon is 16 by 16, its selection highlight is 18 by 18, and 2
    ''' pixels separate highlight slots, so icons sit 20 pixels apart.
    ''' </summary>
    Private ReadOnly Property DrawingIconBorderSize() As Size
        Get
            Return New Size(18, 18)
        End Get
    End Property
    Private ReadOnly Property DrawingIconSize() As Size
        Get
            Return New Size(16, 16)
        End Get
    End Property
    Private ReadOnly Property DrawingIconSpacing() As Integer
        Get
            Return 2
        End Get
    End Property
    Private Sub RenderBorder(ByVal G As Graphics, ByVal Rect As Rectangle)

        ' Alpha is 255 times the current opacity, so 0.3 gives about 76 and 0.7 about 178, and the
        ' control behind shows through the fill.
        Using P As GraphicsPath = DrawingEffects.CreateRoundedRectangle(Rect, 4), Fill As New SolidBrush(Color.FromArgb(255 * Me.CurrentOpacity, Me.FillColor))
            G.FillPath(Fill, P)
        End Using

    End Sub
    ''' <summary>
    ''' Holds one hit region per tool icon, indexed by the enum value. It is rebuilt on each paint,
    ''' read by the mouse handlers, and empty when icons are hidden.
    ''' </summary>
    Private DrawingIconRegions() As Region
    Private Sub RenderHeader(ByVal G As Graphics)
        Using Image As Bitmap = Me.HandwritingImage
            G.DrawImage(Image, Me.CollapsedBounds.Left + 3, Me.CollapsedBounds.Top + 3)
        End Using

        ' The title is filled as a path at size 11, starting 20 pixels in from the left, just
        ' right of the header image drawn at (3, 3).
        Dim header_path As New GraphicsPath()
        header_path.AddString(Me.Text, Me.Font.FontFamily, Me.Font.Style, 11, _
                        New PointF(Me.CollapsedBounds.Left + 20, Me.CollapsedBounds.Top + 3), _
                        New StringFormat())
        G.FillPath(Brushes.Black, header_path)
        header_path.Dispose()

        ' The arrow sits 19 pixels in from the right edge; it points up while expanded and down
        ' while collapsed.
        Dim P As New Point(Me.CollapsedBounds.Right - 19, Me.CollapsedBounds.Top + 3)
        If Me.Expanded Then
            Using Image As Bitmap = Me.UpArrowImage
                G.DrawImage(Image, P)
            End Using
        Else
            Using Image As Bitmap = Me.DownArrowImage
                G.DrawImage(Image, P)
            End Using
        End If

        ' Regions from the previous paint are disposed before being replaced, since every paint
        ' creates new ones.
        If Not Me.DrawingIconRegions Is Nothing Then
            For Each Old As Region In Me.DrawingIconRegions
                Old.Dispose()
            Next
        End If
        If Me.ShowStandardDrawingIcons Then
            Me.DrawingIconRegions = New Region(2) {}

            ' Icons are laid out right to left, starting one slot left of the arrow. With Width
            ' 200 the arrow is at x 181, so Pointer is at 161, Eraser at 141 and Pen at 121.
            Dim CurrentRightBound As Integer = P.X - Me.DrawingIconSpacing - Me.DrawingIconBorderSize.Width

            For I As Integer = 0 To StandardDrawingIcons.Pen
                Dim Icon As StandardDrawingIcons = I
                If Me.SelectedDrawingIcon = Icon Then
                    ' The highlight box starts one pixel left of the icon and at y 1, while the
                    ' icon sits at y 3 (9 minus 8 plus 2), so the 18-pixel box surrounds the
                    ' 16-pixel icon.
                    Using Fill As New SolidBrush(Me.DrawingIconSelectionColor), Highlight As GraphicsPath = DrawingEffects.CreateRoundedRectangle(New Rectangle(CurrentRightBound + Me.DrawingIconSize.Width / 2 - Me.DrawingIconBorderSize.Width / 2, Me.DrawingIconSize.Height / 2 - Me.DrawingIconBorderSize.Height / 2 + 2, Me.DrawingIconBorderSize.Width, Me.DrawingIconBorderSize.Height), 4)
                        G.FillPath(Fill, Highlight)
                    End Using
                End If
                Dim IconBounds As New Rectangle(CurrentRightBound, Me.DrawingIconBorderSize.Height / 2 - Me.DrawingIconSize.Height / 2 + 2, Me.DrawingIconSize.Width, Me.DrawingIconSize.Height)
                Select Case Icon
                    Case StandardDrawingIcons.Pen
                        Using Image As Bitmap = Me.PenImage
                            G.DrawImage(Image, IconBounds)
                        End Using
                    Case StandardDrawingIcons.Eraser
                        Using Image As Bitmap = Me.EraserImage
                            G.DrawImage(Image, IconBounds)
                        End Using
                    Case StandardDrawingIcons.Pointer
                        Using Image As Bitmap = Me.PointerImage
                            G.DrawImage(Image, IconBounds)
                        End Using
                End Select
                ' The region covers only the 16-pixel icon, not its highlight, in control
                ' coordinates that MouseDown and MouseMove test directly.
                Me.DrawingIconRegions(I) = New Region(IconBounds)

                CurrentRightBound -= Me.DrawingIconBorderSize.Width + Me.DrawingIconSpacing
            Next
        Else
            ' An empty array rather than Nothing lets the mouse handlers' loops run zero times
            ' when icons are hidden.
            Me.DrawingIconRegions = New Region() {}
        End If
    End Sub
    ''' <summary>
    ''' Anti-aliasing is set before the rounded background and the header are drawn over the whole
    ''' client area; child controls are not painted here.
    ''' </summary>
    Private Sub Render(ByVal G As Graphics)
        G.SmoothingMode = SmoothingMode.AntiAlias
        G.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

        Me.RenderBorder(G, Me.ClientRectangle)
        Me.RenderHeader(G)
    End Sub
    Private _Text As String
    ''' <summary>
    ''' The text is kept in a private field and is not passed to the base control; RenderHeader
    ''' reads it from here when drawing the title.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return Me._Text
        End Get
        Set(ByVal Value As String)
            Me._Text = Value
            Me.Refresh()
        End Set
    End Property
    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            MyBase.Font = Value
            Me.Refresh()
        End Set
    End Property
    Private FaderThread As Thread
    ''' <summary>
    ''' Sets the target and wakes the fader. IsBackground makes the Background flag part of every
    ''' thread state, so it is masked out for Suspended and Unstarted to match. While the thread is
    ''' still fading neither case applies, and the running loop heads for the new target on its next
    ''' step.
    ''' </summary>
    Private Sub BeginFading(ByVal Opacity As Single)
        Me.TargetOpacity = Opacity
        Select Case Me.FaderThread.ThreadState And Not Threading.ThreadState.Background
            Case Threading.ThreadState.Suspended
                Me.FaderThread.Resume()
            Case Threading.ThreadState.Unstarted
                Me.FaderThread.Start()
        End Select
    End Sub
    ''' <summary>
    ''' Runs on the fader thread for the control's whole life. Each pass moves CurrentOpacity 0.03
    ''' toward the target, snapping to the target once a further step would reach or pass it, then
    ''' posts a repaint and waits 10 ms. Going from 0.7 to 0.3 takes about 14 steps, roughly 140 ms.
    ''' The thread then suspends itself until BeginFading resumes it.
    ''' </summary>
    Private Sub Fader()
        Try
            While True
                If Me.TargetOpacity <> Me.CurrentOpacity Then
                    Dim Increment As Single = 0.03
                    Do
                        If Me.TargetOpacity > Me.CurrentOpacity And Me.CurrentOpacity + Increment < Me.TargetOpacity Then
                            Me.CurrentOpacity += Increment
                        ElseIf Me.TargetOpacity < Me.CurrentOpacity And Me.CurrentOpacity - Increment > Me.TargetOpacity Then
                            Me.CurrentOpacity -= Increment
                        Else
                            Me.CurrentOpacity = Me.TargetOpacity
                        End If
                        ' Painting belongs to the UI thread, so the repaint is posted to it.
                        If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(AddressOf Me.Refresh))

                        Thread.Sleep(10)
                    Loop Until Me.CurrentOpacity = Me.TargetOpacity
                    Me.CurrentOpacity = Me.TargetOpacity
                    If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(AddressOf Me.Refresh))
                End If
                Me.FaderThread.Suspend()
                Thread.Sleep(10)
            End While
        Catch thex As ThreadAbortException
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Records whether the pointer is over the control, so collapsing can decide whether to fade
    ''' back up.
    ''' </summary>
    Private MouseEntered As Boolean

    Private Sub HandwritingDropdown_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        Me.MouseEntered = True
        ' While expanded the panel stays at the inactive opacity, so hover fading applies only
        ' when collapsed.
        If Not Expanded Then Me.BeginFading(Me.ActiveOpacity)
    End Sub

    Private Sub HandwritingDropdown_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        Me.MouseEntered = False
        If Not Expanded Then Me.BeginFading(Me.InactiveOpacity)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        If disposing Then
            ' A suspended thread cannot be aborted, so it is resumed first; one still fading is not.
            If (Me.FaderThread.ThreadState And Not Threading.ThreadState.Background) = Threading.ThreadState.Suspended Then Me.FaderThread.Resume()
            ' Abort raises ThreadAbortException inside Fader, which catches it so the thread ends
            ' quietly.
            Me.FaderThread.Abort()
        End If
    End Sub
    ''' <summary>
    ''' Replaces the group box's child drawing with the outer control's Render; as a nested class it
    ''' can call that Private method.
    ''' </summary>
    Public Class HandwritingDropdownUIElement
        Inherits UltraGroupBoxUIElement

        Public Sub New(ByVal Parent As HandwritingDropdown)
            MyBase.New(Parent)
        End Sub

        Protected Overrides Sub DrawChildElements(ByRef drawParams As UIElementDrawParams)
            CType(MyBase.GroupBox, HandwritingDropdown).Render(drawParams.Graphics)
        End Sub
    End Class
    ''' <summary>
    ''' VB runs field initializers right after MyBase.New in the constructor, so this element exists
    ''' before the rest of the constructor runs. ControlUIElement hands it to the base control.
    ''' </summary>
    Private MyUIElement As New HandwritingDropdownUIElement(Me)

    Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
        Get
            Return Me.MyUIElement
        End Get
    End Property

    Private Sub HandwritingDropdown_ExpandedStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ExpandedStateChanged
        ' Expanding drops to the inactive opacity. Collapsing returns to the active one only if
        ' the pointer is still over the control; otherwise the opacity is left as it is.
        If Expanded Then
            Me.BeginFading(Me.InactiveOpacity)
        ElseIf MouseEntered Then
            Me.BeginFading(Me.ActiveOpacity)
        End If
    End Sub

    ''' <summary>
    ''' Set by MouseMove while the pointer is over a tool icon, so the click that selects an icon
    ''' does not also toggle expansion.
    ''' </summary>
    Private CancelExpansion As Boolean
    Private Sub HandwritingDropdown_ExpandedStateChanging(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ExpandedStateChanging
        e.Cancel = Me.CancelExpansion
    End Sub

    Private Sub HandwritingDropdown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Selects the first icon whose region contains the click, converting the index to the tool
        ' enum; clicks elsewhere change nothing.
        For I As Integer = 0 To Me.DrawingIconRegions.GetUpperBound(0)
            If Me.DrawingIconRegions(I).IsVisible(e.X, e.Y) Then
                Me.SelectedDrawingIcon = I
                Exit For
            End If
        Next
    End Sub

    Private Sub HandwritingDropdown_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Shows a hand cursor and blocks expansion while the pointer is over an icon; any other
        ' position restores both.
        For I As Integer = 0 To Me.DrawingIconRegions.GetUpperBound(0)
            If Me.DrawingIconRegions(I).IsVisible(e.X, e.Y) Then
                Me.CancelExpansion = True
                Me.Cursor = Cursors.Hand
                Exit Sub
            End If
        Next
        Me.CancelExpansion = False
        Me.Cursor = Cursors.Default
    End Sub
End Class
