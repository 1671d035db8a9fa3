' A drawing control that takes either pen ink or typed text for one entry and keeps a
' MultipleInput in step with it. An InkOverlay collects and erases strokes inside a rounded
' writing area, and a hidden TextBox replaces it in text mode. OnPaint draws the caption, then the
' writing area and mode icons, and that pass also sets InputRectangle and ModeRegions for the
' mouse handlers and the ink window. Each stroke, erase, text edit or mode change raises
' HandwritingAreaChanged, whose own handler copies ink and recognized text into Input, unless
' Updating is set.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.Ink

Public Class HandwritingArea
	Inherits Control

	Public Enum HandwritingModes
		Pen
		Eraser
		Text
	End Enum

	''' <summary>
	''' AutoRedraw is turned off below, so the ink is painted by RenderInk from OnPaint and not by
	''' the overlay itself.
	''' </summary>
	Private WithEvents Collector As InkOverlay
	Public Event HandwritingAreaChanged()
	Private WithEvents TextArea As TextBox

	Private _BorderColor As Color
	Private _FillColor As Color
	Private MinWidth As Integer

	Private Recognizer As Recognizer
	Private _Mode As HandwritingModes
	''' <summary>
	''' While True, mode changes, strokes, erasing and text edits do not raise
	''' HandwritingAreaChanged.
	''' </summary>
	Private _Updating As Boolean
	Private _Input As MultipleInput
	''' <summary>
	''' Three slots, one per mode icon, where the index equals the HandwritingModes value: Pen 0,
	''' Eraser 1, Text 2.
	''' </summary>
	Private ModeRegions(2) As Region
	Private InputRectangle As Rectangle
	Private TextFont As New Font("Tahoma", 11, FontStyle.Regular, GraphicsUnit.Point)

	Sub New()
		Me.SetStyle(ControlStyles.DoubleBuffer, True)
		Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

		Me.BackColor = Color.Transparent
		Me.MinWidth = -1

		Me._Input = New MultipleInput

		Me.Collector = New InkOverlay(Me)
		' The overlay stays disabled while it is configured; the last line of the constructor
		' enables it unless the mode is Text.
		Me.Collector.Enabled = False
		Me.Collector.AutoRedraw = False

		With Me.Collector.DefaultDrawingAttributes
			.AntiAliased = True
			.FitToCurve = True
			.Color = Color.Black
		End With

		Me.TextArea = New TextBox
		With Me.TextArea
			.Visible = False
			.BorderStyle = BorderStyle.None
		End With
		Me.Controls.Add(Me.TextArea)

		Dim Recognizers As New Recognizers
		If Recognizers.Count > 0 Then
			Me.Recognizer = Recognizers.GetDefaultRecognizer
		Else
			Me.Recognizer = Nothing
			' HandwritingAreaChanged is raised here, but the handler is only attached further
			' down, so nothing runs yet.
			Me.Mode = HandwritingModes.Text
		End If

		AddHandler HandwritingAreaChanged, AddressOf HandwritingChanged

		Me.Collector.Enabled = Me.Mode <> HandwritingModes.Text
	End Sub

	Private Sub HandwritingChanged()
		' Pen and eraser both work on ink, so each stores the ink, with recognized text only when
		' a recognizer exists.
		If ((Me.Mode = HandwritingModes.Eraser) Or (Me.Mode = HandwritingModes.Pen)) Then
			If Me.RecognizerAvailable Then
				Me.Input.InputType = MultipleInput.InputTypes.InkWithRecognizedText
			Else
				Me.Input.InputType = MultipleInput.InputTypes.InkOnly
			End If
		Else
			Me.Input.InputType = MultipleInput.InputTypes.TextOnly
		End If

		Me.Input.Ink = Me.Collector.Ink
		' The result of Recognize depends on the mode: recognized ink in Pen or Eraser, the
		' TextBox contents in Text.
		Me.Input.Text = Me.Recognize
	End Sub

	Property Updating() As Boolean
		Get
			Return Me._Updating
		End Get
		Set(ByVal Value As Boolean)
			Me._Updating = Value
		End Set
	End Property

	Property Ink() As Ink
		Get
			Return Me.Collector.Ink
		End Get
		Set(ByVal Value As Ink)
			' The overlay is disabled while its Ink is swapped and re-enabled only outside text
			' mode.
			Me.Collector.Enabled = False
			Me.Collector.Ink = Value
			Me.Collector.Enabled = Me.Mode <> HandwritingModes.Text
			Me.Refresh()
		End Set
	End Property

	Property Mode() As HandwritingModes
		Get
			Return Me._Mode
		End Get
		Set(ByVal Value As HandwritingModes)
			Select Case Value
				Case HandwritingModes.Eraser
					Me.TextArea.Visible = False
					Me.Collector.Enabled = True
					Me.Collector.EditingMode = InkOverlayEditingMode.Delete
				Case HandwritingModes.Pen
					Me.TextArea.Visible = False
					Me.Collector.Enabled = True
					Me.Collector.EditingMode = InkOverlayEditingMode.Ink
				Case HandwritingModes.Text
					Me.Collector.Enabled = False
					' The TextBox is inset 13 pixels on each side, the same as the corner radius
					' of the writing area, and 3 pixels from the top.
					Me.TextArea.Location = New Point(Me.InputRectangle.X + 13, Me.InputRectangle.Y + 3)
					Me.TextArea.Size = New Size(Me.InputRectangle.Width - 26, Me.InputRectangle.Height - 3)
					Me.TextArea.BackColor = Me.FillColor
					Me.TextArea.Font = Me.TextFont
					' Going to text mode seeds the box with the handwriting recognized so far, so
					' written text can be corrected by typing.
					If Me.RecognizerAvailable Then
						Me.TextArea.Text = Me.Recognize
					End If
					Me.TextArea.Visible = True
			End Select

			Dim OldValue = Me._Mode
			Me._Mode = Value

			' The event fires only on a real change, so assigning the current mode again just
			' repaints.
			If OldValue <> Value Then
				If Me.Updating = False Then
					RaiseEvent HandwritingAreaChanged()
				End If
			End If
			Me.Refresh()
		End Set
	End Property

	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Property Input() As MultipleInput
		Get
			Return Me._Input
		End Get
		Set(ByVal Value As MultipleInput)
			Me._Input = Value
			' Switching mode or setting the text here would raise HandwritingAreaChanged, which
			' rewrites this same Input, so Updating is set while assigning.
			Dim WasUpdating As Boolean = Me.Updating
			Me.Updating = True

			' A Nothing Ink is replaced by a new one and stored back into Value, so Input and the
			' overlay share one Ink object.
			If ((Value.InputType = MultipleInput.InputTypes.InkOnly) Or (Value.InputType = MultipleInput.InputTypes.InkWithRecognizedText)) Then
				Me.Collector.Enabled = False
				If Value.Ink Is Nothing Then
					Value.Ink = New Ink
				End If
				Me.Collector.Ink = Value.Ink
				Me.Collector.Enabled = True

				Me.Mode = HandwritingModes.Pen
			End If

			If Value.InputType = MultipleInput.InputTypes.TextOnly Then Me.Mode = HandwritingModes.Text
			' The text is copied in every input type while Updating is True, so TextChanged raises
			' no event here.
			Me.TextArea.Text = Value.Text
			Me.Updating = WasUpdating
		End Set
	End Property

	ReadOnly Property RecognizerAvailable() As Boolean
		Get
			Return (Me.Recognizer Is Nothing = False)
		End Get
	End Property

	Property BorderColor() As Color
		Get
			Return Me._BorderColor
		End Get
		Set(ByVal Value As Color)
			Me._BorderColor = Value
			Me.Refresh()
		End Set
	End Property

	Property FillColor() As Color
		Get
			Return Me._FillColor
		End Get
		Set(ByVal Value As Color)
			Me._FillColor = Value
			Me.Refresh()
		End Set
	End Property

	Private ReadOnly Property RightPadding() As Integer
		Get
			Return 50
		End Get
	End Property

	Private ReadOnly Property MinimumRightStrokeDistance() As Integer
		Get
			Return 20
		End Get
	End Property

	Private ReadOnly Property TextBoxImage() As Bitmap
		Get
			' Bitmap(Type, name) loads an embedded resource next to this type; each get returns a
			' new bitmap, which callers dispose with Using.
			Return New Bitmap(Me.GetType, "abcBox.png")
		End Get
	End Property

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

	Function Recognize() As String
		Select Case Me.Mode
			Case HandwritingModes.Pen, _
			 HandwritingModes.Eraser
				' Recognize(Recognizer) returns Nothing when there are no strokes, so this
				' check keeps TopString from being read on Nothing. With no recognizer the
				' text is "".
				If Me.Collector.Ink.Strokes.Count > 0 AndAlso Me.RecognizerAvailable Then
					' Only the best candidate string of the recognition result is returned.
					Return Me.Recognize(Me.Recognizer).TopString
				Else
					Return ""
				End If
			Case HandwritingModes.Text
				Return Me.TextArea.Text
		End Select
		Return Nothing
	End Function

	Function Recognize(ByVal UseRecognizer As Recognizer) As RecognitionResult
		If Me.Collector.Ink.Strokes.Count > 0 Then
			' A new context is made for each call and given all strokes, so the whole ink is
			' recognized again each time.
			Dim Context = UseRecognizer.CreateRecognizerContext()
			Context.Strokes = Me.Collector.Ink.Strokes

			Dim Status As RecognitionStatus
			Return Context.Recognize(Status)
		Else
			Return Nothing
		End If
	End Function

	Private Function RenderCaption(ByVal G As Graphics) As Rectangle
		Using Path As New Drawing2D.GraphicsPath, Format As New StringFormat, Fill As New SolidBrush(Me.ForeColor)
			' The caption is drawn as a filled path at the origin, and its bounds tell OnPaint
			' where the writing area starts.
			Path.AddString(Me.Text, Me.Font.FontFamily, Me.Font.Style, Me.Font.Size, New PointF(0, 0), Format)
			G.FillPath(Fill, Path)
			Return Rectangle.Round(Path.GetBounds)
		End Using
	End Function

	Private Sub RenderWritingArea(ByVal G As Graphics, ByVal Rect As Rectangle)
		Dim BorderPen As New Pen(Me.BorderColor, 2)
		With BorderPen
			.DashPattern = New Single() {2, 1}
			.MiterLimit = 0
		End With

		Dim Path = DrawingEffects.CreateRoundedRectangle(Rect, 13)
		Using Fill As New SolidBrush(Me.FillColor)
			G.FillPath(Fill, Path)
		End Using
		G.DrawPath(BorderPen, Path)
		BorderPen.Dispose()
		Path.Dispose()

		If Me.RecognizerAvailable Then
			' Icons are placed from right to left, 19 pixels in from the right edge. With Rect.X 0
			' and width 200: Pen at 181, Eraser at 164, Text at 147.
			Dim CurrentX As Integer = Rect.Right - 19
			Dim ImageSize As New Size(12, 12)
			Dim AreaSize As New Size(16, 16)

			For C = 0 To 2
				Dim CurrentMode = CType(C, HandwritingModes)

				Dim CurrentPoint As New Point(CurrentX, Rect.Top + ((Rect.Height / 2) - (AreaSize.Height / 2)))
				Dim AreaPoint As Point = CurrentPoint
				If Me.Mode = CurrentMode Then
					Path = DrawingEffects.CreateRoundedRectangle(New Rectangle(CurrentPoint, AreaSize), 4)
					G.FillPath(Brushes.LightGray, Path)
					Path.Dispose()
				End If

				' Adds 2 pixels on each axis so the 12-pixel icon sits centred in its 16-pixel
				' highlight square.
				CurrentPoint.X += (AreaSize.Width / 2) - (ImageSize.Width / 2)
				CurrentPoint.Y += (AreaSize.Height / 2) - (ImageSize.Height / 2)

				Select Case CurrentMode
					Case HandwritingModes.Pen
						Using Image As Bitmap = Me.PenImage
							G.DrawImage(Image, New Rectangle(CurrentPoint, ImageSize))
						End Using
					Case HandwritingModes.Eraser
						Using Image As Bitmap = Me.EraserImage
							G.DrawImage(Image, New Rectangle(CurrentPoint, ImageSize))
						End Using
					Case HandwritingModes.Text
						Using Image As Bitmap = Me.TextBoxImage
							G.DrawImage(Image, New Rectangle(CurrentPoint, ImageSize))
						End Using
				End Select

				' Regions are rebuilt on every paint and are what MouseMove and MouseDown hit-test
				' against.
				Me.ModeRegions(C) = New Region(New Rectangle(AreaPoint, AreaSize))
				If C <> 2 Then CurrentX -= (AreaSize.Width + 1)
			Next

			' The width works out to CurrentX, so ink input ends at the left edge of the last
			' icon; in the example above that is 147.
			Me.InputRectangle = New Rectangle(Rect.X, Rect.Y, Rect.Width - (Rect.Width - CurrentX), Rect.Height)
		Else
			Me.InputRectangle = Rect
		End If
	End Sub

	Private Sub RenderInk(ByVal G As Graphics, ByVal Clip As Rectangle)
		If Me.Collector.Enabled Then
			' In text mode the overlay is disabled, so the ink is not drawn and the TextBox shows
			' alone.
			Me.Collector.Renderer.Draw(G, Me.Collector.Ink.Strokes)
		End If
	End Sub

	Private Sub Collector_Stroke(ByVal sender As Object, ByVal e As InkCollectorStrokeEventArgs) Handles Collector.Stroke
		Dim Rect = e.Stroke.GetBoundingBox(BoundingBoxMode.CurveFit)

		Dim Location As Point = Rect.Location
		Dim Size As New Point(Rect.Width, Rect.Height)

		Dim G = Me.CreateGraphics
		' Stroke bounds are in ink space; both the corner and the size are turned into pixels so
		' they can be compared with the control.
		Me.Collector.Renderer.InkSpaceToPixel(G, Location)
		Me.Collector.Renderer.InkSpaceToPixel(G, Size)
		G.Dispose()

		Rect = New Rectangle(Location, New Size(Size.X, Size.Y))

		' The control widens only if the parent still has 20 pixels of room to its right. The
		' inner test compares with InputRectangle.Width: with width 147, a stroke ending at 130
		' gives 150, so the control grows by 50.
		If Me.Right + Me.MinimumRightStrokeDistance <= Me.Parent.Width Then
			If Rect.Right + Me.MinimumRightStrokeDistance > Me.Width - (Me.Width - Me.InputRectangle.Width) Then
				Me.Width += Me.RightPadding
			End If
		End If

		If Me.Updating = False Then
			RaiseEvent HandwritingAreaChanged()
		End If
		Me.Refresh()
	End Sub

	Overrides Property BackColor() As Color
		Get
			Return MyBase.BackColor
		End Get
		Set(ByVal Value As Color)
			MyBase.BackColor = Value
			Me.Refresh()
		End Set
	End Property

	Private Sub HandwritingArea_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
		' Refresh paints at once, and that paint recomputes InputRectangle before it is handed to
		' the overlay as its input window.
		Me.Refresh()
		Me.Collector.SetWindowInputRectangle(Me.InputRectangle)
	End Sub

	Overrides Property Text() As String
		Get
			Return MyBase.Text
		End Get
		Set(ByVal Value As String)
			MyBase.Text = Value
			Me.Refresh()
		End Set
	End Property

	Private Sub HandwritingArea_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove
		If Me.Collector.CollectingInk = False Then
			If Me.ModeRegions Is Nothing = False Then
				For C = 0 To Me.ModeRegions.GetUpperBound(0)
					' Over a mode icon the overlay is disabled so the click reaches this control
					' and not the ink.
					If Me.ModeRegions(C) Is Nothing = False AndAlso Me.ModeRegions(C).IsVisible(e.X, e.Y) Then
						Me.Collector.Enabled = False
						Me.Cursor = Cursors.Hand
						Return
					End If
				Next
				Me.Cursor = Cursors.Default
				' Assigning the current mode again re-enables the overlay for Pen or Eraser after
				' hovering an icon, without raising the change event.
				Me.Mode = Me.Mode
			End If
		End If
	End Sub

	Private Sub HandwritingArea_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
		For C = 0 To Me.ModeRegions.GetUpperBound(0)
			If Me.ModeRegions(C) Is Nothing = False AndAlso Me.ModeRegions(C).IsVisible(e.X, e.Y) Then
				Me.Cursor = Cursors.Hand
				' The region index is cast straight to the mode, which relies on the icon order
				' set in RenderWritingArea.
				Me.Mode = CType(C, HandwritingModes)
				Return
			End If
		Next
		Me.Cursor = Cursors.Default
	End Sub

	Private Sub HandwritingArea_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
		Me.Refresh()
		Me.Collector.SetWindowInputRectangle(Me.InputRectangle)
	End Sub

	Private Sub Collector_StrokesDeleted(ByVal sender As Object, ByVal e As EventArgs) Handles Collector.StrokesDeleted
	End Sub

	Private Sub TextArea_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextArea.TextChanged
		If Me.Mode = HandwritingModes.Text Then
			If Me.Updating = False Then
				RaiseEvent HandwritingAreaChanged()
			End If
		End If
	End Sub

	Private Sub Collector_MouseUp(ByVal sender As Object, ByVal e As CancelMouseEventArgs) Handles Collector.MouseUp
		' Erasing removes strokes without a Stroke event, so the change is reported when the
		' eraser is lifted.
		If Me.Collector.EditingMode = InkOverlayEditingMode.Delete Then
			If Me.Updating = False Then
				RaiseEvent HandwritingAreaChanged()
			End If
		End If
	End Sub

	Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
		e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

		Dim CaptionSize As Rectangle = Me.RenderCaption(e.Graphics)

		' The area starts 2 pixels below the caption; 3 pixels of width and 4 of height are kept
		' back for the 2-pixel dashed border.
		Dim WritingAreaSize As New Rectangle(New Point(0, CaptionSize.Bottom + 2), New Size(Me.Size.Width - 3, Me.Height - CaptionSize.Bottom - 4))
		Me.RenderWritingArea(e.Graphics, WritingAreaSize)

		' RenderWritingArea has just set InputRectangle, so the ink is drawn after the area that
		' it sits on.
		Me.RenderInk(e.Graphics, Me.InputRectangle)
		MyBase.OnPaint(e)
	End Sub
End Class
