' Shows a ruled notebook page on which the user writes with a pen, erases strokes or selects them,
' with the paint handler drawing both the ruling and the ink. An ink overlay attached to the
' control collects strokes into the Ink of the bound Notepage, and Mode switches what the overlay
' does with pen input. Handwriting can be turned into text with the recognizer found at
' construction or with one passed in. ReflowInk moves words that run past the right edge onto the
' following line.
Imports System.ComponentModel
Imports Microsoft.Ink
Imports System.Windows.Forms
Imports System.Drawing.Imaging

Public Class NotebookPage
    Inherits System.Windows.Forms.Control

    Enum Modes
        Pen
        [Select]
        Eraser
    End Enum

    Private WithEvents Collector As InkOverlay

    Public Sub New()
        ' To prevent flicker/tearing
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.ResizeRedraw = True

        ' The overlay stays disabled while it is configured and is enabled last. AutoRedraw is
        ' off, so strokes appear only when RenderNotebookPage draws them over the ruling.
        Me.Collector = New InkOverlay(Me)
        Me.Collector.Enabled = False
        Me.Collector.AutoRedraw = False
        With Me.Collector.DefaultDrawingAttributes
            .AntiAliased = True
            .FitToCurve = True
            .Color = Color.Black
        End With

        ' The default recognizer's context is used when any recognizer is installed. Otherwise
        ' Recognizer stays Nothing, which RecognizerAvailable and the Stroke handler check.
        Dim Recognizers As New Microsoft.Ink.Recognizers
        If Recognizers.Count > 0 Then
            Me.Recognizer = Recognizers.GetDefaultRecognizer.CreateRecognizerContext
        Else
            Me.Recognizer = Nothing
        End If

        Me.Collector.Enabled = True
    End Sub

    Private _Notepage As Notepage
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Notepage() As Notepage
        Get
            Return _Notepage
        End Get
        Set(ByVal Value As Notepage)
            _Notepage = Value
            Me.Collector.Enabled = False
            Me.Collector.Ink = Value.Ink
            Me.Collector.Enabled = True
            Me.Refresh()
        End Set
    End Property


    Private _HeaderLineColor As Color
    Public Property HeaderLineColor() As Color
        Get
            Return _HeaderLineColor
        End Get
        Set(ByVal Value As Color)
            _HeaderLineColor = Value
            Me.Refresh()
        End Set
    End Property
    Private _LineColor As Color
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As Color)
            _LineColor = Value
            Me.Refresh()
        End Set
    End Property
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Ruling starts 60 pixels down and repeats every 25 pixels. LineSeperation also sets the gap
    ''' used when reflowed ink is moved below the last line.
    ''' </summary>
    Private ReadOnly Property LinesBegin() As Integer
        Get
            Return 60
        End Get
    End Property
    Private ReadOnly Property LineSeperation() As Integer
        Get
            Return 25
        End Get
    End Property
    ''' <summary>
    ''' An editing mode other than the three mapped ones falls through the Select, and the getter
    ''' then returns the default value, Pen.
    ''' </summary>
    Public Property Mode() As Modes
        Get
            Select Case Me.Collector.EditingMode
                Case InkOverlayEditingMode.Ink
                    Return Modes.Pen
                Case InkOverlayEditingMode.Delete
                    Return Modes.Eraser
                Case InkOverlayEditingMode.Select
                    Return Modes.Select
            End Select
        End Get
        Set(ByVal Value As Modes)
            Select Case Value
                Case Modes.Eraser
                    Me.Collector.EditingMode = InkOverlayEditingMode.Delete
                Case Modes.Pen
                    Me.Collector.EditingMode = InkOverlayEditingMode.Ink
                Case Modes.Select
                    Me.Collector.EditingMode = InkOverlayEditingMode.Select
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Runs only when the ink holds more than 10 strokes. The ink is split into paragraphs and each
    ''' paragraph into lines. For a line whose pixel bounds pass the control's right edge, the
    ''' segments reaching past the edge are gathered and moved. On the last line they go 25 pixels
    ''' below it, at its left edge. Otherwise they go to the start of the next line, which is first
    ''' pushed right by their width plus 20 pixels, and they join that line's strokes.
    ''' </summary>
    Private Sub ReflowInk(ByVal G As Graphics)
        If Me.Collector.Ink.Strokes.Count > 10 Then
            Dim InkDivider As New Divider(Me.Collector.Ink.Strokes)
            Dim Paragraphs As DivisionUnits = InkDivider.Divide().ResultByType(InkDivisionType.Paragraph)
            For ParagraphIndex As Integer = 0 To Paragraphs.Count - 1
                InkDivider = New Divider(Paragraphs(ParagraphIndex).Strokes)
                Dim Lines As DivisionUnits = InkDivider.Divide().ResultByType(InkDivisionType.Line)
                For LineIndex As Integer = 0 To Lines.Count - 1
                    Dim LineBounds As Rectangle = RectToPixel(G, Lines(LineIndex).Strokes.GetBoundingBox(BoundingBoxMode.CurveFit))
                    If LineBounds.Right > Me.Width Then
                        InkDivider = New Divider(Lines(LineIndex).Strokes)
                        Dim Segments As DivisionUnits = InkDivider.Divide().ResultByType(InkDivisionType.Segment)
                        Dim Strokes As Strokes = Nothing
                        For SegmentIndex As Integer = 0 To Segments.Count - 1
                            Dim SegmentBounds As Rectangle = RectToPixel(G, Segments(SegmentIndex).Strokes.GetBoundingBox(BoundingBoxMode.CurveFit))
                            If SegmentBounds.Right > Me.Width Then
                                If Strokes Is Nothing Then
                                    Strokes = Segments(SegmentIndex).Strokes
                                Else
                                    Strokes.Add(Segments(SegmentIndex).Strokes)
                                End If
                            End If
                        Next SegmentIndex
                        Dim MovedBounds As Rectangle = RectToPixel(G, Strokes.GetBoundingBox(BoundingBoxMode.CurveFit))
                        If LineIndex = Lines.Count - 1 Then
                            ' For example, a last line spanning y 100 to 130 from x 40 sends the
                            ' moved segments to (40, 155).
                            Dim Target As New Rectangle(LineBounds.Left, LineBounds.Bottom + Me.LineSeperation, 0, 0)
                            Dim MoveBelow As New Point(Target.X - MovedBounds.X, Target.Y - MovedBounds.Y)
                            ' Offsets are computed in pixels and converted to ink-space units
                            ' before Move, which works in ink space.
                            Me.Collector.Renderer.PixelToInkSpace(G, MoveBelow)
                            Strokes.Move(MoveBelow.X, MoveBelow.Y)
                        Else
                            Dim NextLineBounds As Rectangle = RectToPixel(G, Lines(LineIndex + 1).Strokes.GetBoundingBox(BoundingBoxMode.CurveFit))
                            Dim MoveToNextLine As New Point(NextLineBounds.X - MovedBounds.X, NextLineBounds.Y - MovedBounds.Y)
                            Dim NextLineShift As New Point(MovedBounds.Width + 20, 0)
                            Me.Collector.Renderer.PixelToInkSpace(G, MoveToNextLine)
                            Me.Collector.Renderer.PixelToInkSpace(G, NextLineShift)
                            Lines(LineIndex + 1).Strokes.Move(NextLineShift.X, NextLineShift.Y)
                            Strokes.Move(MoveToNextLine.X, MoveToNextLine.Y)
                            Lines(LineIndex + 1).Strokes.Add(Strokes)
                        End If
                    End If
                Next LineIndex
            Next ParagraphIndex

        End If
    End Sub

    ''' <summary>
    ''' Converts the location and, separately, the width and height taken as a point, from ink space
    ''' to pixels with the overlay's renderer and the given Graphics.
    ''' </summary>
    Private Function RectToPixel(ByVal G As Graphics, ByVal Rect As Rectangle) As Rectangle
        Dim P1 As Point = Rect.Location
        Dim P2 As Point = New Point(Rect.Width, Rect.Height)
        Me.Collector.Renderer.InkSpaceToPixel(G, P1)
        Me.Collector.Renderer.InkSpaceToPixel(G, P2)
        Return New Rectangle(P1, New Size(P2.X, P2.Y))
    End Function
    Private Sub RenderNotebookPage(ByVal G As Graphics)
        G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' With Height 130, lines are drawn at 60, 85 and 110; the first uses HeaderLineColor and
        ' the rest LineColor.
        For Y As Integer = Me.LinesBegin To Me.Height Step Me.LineSeperation
            Dim C As Color
            If Y = Me.LinesBegin Then
                C = Me.HeaderLineColor
            Else
                C = Me.LineColor
            End If
            Using P As New Pen(C, 1)
                G.DrawLine(P, 0, Y, Me.Width, Y)
            End Using
        Next

        ' Strokes are drawn after the ruling, so the ink sits on top of the lines.
        Me.Collector.Renderer.Draw(G, Me.Collector.Ink.Strokes)
    End Sub

    Private Sub NotebookPage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Me.RenderNotebookPage(e.Graphics)
    End Sub

    Private ReadOnly Property RecognizerAvailable() As Boolean
        Get
            Return Not Me.Recognizer Is Nothing
        End Get
    End Property
    Private Recognizer As RecognizerContext
    ''' <summary>
    ''' The parameter shadows the field, so this overload uses only the context passed in. That
    ''' context is given every stroke in the ink, and the status from Recognize is not returned.
    ''' </summary>
    Public Function Recognize(ByVal Recognizer As RecognizerContext) As RecognitionResult
        Recognizer.Strokes = Me.Collector.Ink.Strokes
        Dim R As RecognitionStatus
        Return Recognizer.Recognize(R)
    End Function
    ''' <summary>
    ''' Uses the context found in the constructor, so RecognizerAvailable must be true; only the top
    ''' candidate's text is returned.
    ''' </summary>
    Public Function Recognize() As String
        Return Me.Recognize(Me.Recognizer).TopString
    End Function

    ''' <summary>
    ''' After each stroke, when no recognizer is installed and the bound page reports recognized
    ''' text available, the new stroke is drawn dim gray. This reads Notepage, so a page must be
    ''' bound.
    ''' </summary>
    Private Sub Collector_Stroke(ByVal sender As Object, ByVal e As Microsoft.Ink.InkCollectorStrokeEventArgs) Handles Collector.Stroke
        If Not Me.RecognizerAvailable Then
            If Me.Notepage.RecognizedTextAvailable Then
                e.Stroke.DrawingAttributes.Color = Color.DimGray
            End If
        End If
    End Sub




End Class
