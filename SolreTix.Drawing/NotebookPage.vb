Imports System.ComponentModel
Imports Microsoft.Ink
Imports System.Windows.Forms
Imports System.Drawing.Imaging

''' <summary>
''' Ruled page hosting an InkOverlay. The header rule is at y=60, then a rule every 25 px, with the
''' ink drawn over them.
''' </summary>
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

        Me.Collector = New InkOverlay(Me)
        ' The overlay stays disabled while it is being configured and is enabled once the
        ' recognizer lookup is done.
        Me.Collector.Enabled = False
        ' The overlay does not repaint ink itself. RenderNotebookPage draws the strokes after the
        ' rules so ink sits on top.
        Me.Collector.AutoRedraw = False
        With Me.Collector.DefaultDrawingAttributes
            .AntiAliased = True
            .FitToCurve = True
            .Color = Color.Black
        End With

        Dim Recognizers As New Microsoft.Ink.Recognizers
        ' When no recognizer is installed, Recognizer stays Nothing and RecognizerAvailable
        ' reports False.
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
            ' Value must not be Nothing, because Value.Ink is read below.
            _Notepage = Value
            ' InkOverlay only accepts a new Ink object while disabled, so collection is switched
            ' off around the swap.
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
    Public Property Mode() As Modes
        Get
            ' Each of the three overlay editing modes maps back to its Modes value.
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
    ''' Runs only with more than 10 strokes. It splits the ink into paragraphs and then lines. For
    ''' each line whose pixel bounds pass the right edge, the segments beyond the edge are moved:
    ''' onto a new line below if it is the last line, otherwise to the start of the next line.
    ''' </summary>
    Private Sub ReflowInk(ByVal G As Graphics)
        If Me.Collector.Ink.Strokes.Count > 10 Then
            Dim D As New Divider(Me.Collector.Ink.Strokes)
            Dim D2 As DivisionUnits = D.Divide().ResultByType(InkDivisionType.Paragraph)
            For I As Integer = 0 To D2.Count - 1
                D = New Divider(D2(I).Strokes)
                Dim D3 As DivisionUnits = D.Divide().ResultByType(InkDivisionType.Line)
                For I3 As Integer = 0 To D3.Count - 1
                    ' Bounding boxes are in ink space, so they are converted to pixels before
                    ' comparing with Width.
                    Dim R3 As Rectangle = RectToPixel(G, D3(I3).Strokes.GetBoundingBox(BoundingBoxMode.CurveFit))
                    If R3.Right > Me.Width Then
                        D = New Divider(D3(I3).Strokes)
                        Dim D4 As DivisionUnits = D.Divide().ResultByType(InkDivisionType.Segment)
                        Dim Strokes As Strokes = Nothing
                        Dim LineCount As Integer = 0
                        For I4 As Integer = 0 To D4.Count - 1
                            Dim R4 As Rectangle = RectToPixel(G, D4(I4).Strokes.GetBoundingBox(BoundingBoxMode.CurveFit))
                            If R4.Right > Me.Width Then
                                If Strokes Is Nothing Then
                                    Strokes = D4(I4).Strokes
                                Else
                                    Strokes.Add(D4(I4).Strokes)
                                End If
                            End If
                        Next I4
                        Dim Rdel As Rectangle = RectToPixel(G, Strokes.GetBoundingBox(BoundingBoxMode.CurveFit))
                        If I3 = D3.Count - 1 Then
                            ' A zero-size rectangle only marks the target point: the current
                            ' line's left edge, 25 px below its bottom.
                            Dim Rbuffer As New Rectangle(R3.Left, R3.Bottom + Me.LineSeperation, 0, 0)
                            Dim movenext As New Point(Rbuffer.X - Rdel.X, Rbuffer.Y - Rdel.Y)
                            Me.Collector.Renderer.PixelToInkSpace(G, movenext)
                            Strokes.Move(movenext.X, movenext.Y)
                        Else
                            Dim R2 As Rectangle = RectToPixel(G, D3(I3 + 1).Strokes.GetBoundingBox(BoundingBoxMode.CurveFit))
                            Dim AddLoc As New Point(R2.X - Rdel.X, R2.Y - Rdel.Y)
                            ' The next line is pushed right by the moved width plus a 20 px gap
                            ' before the moved strokes take its old position. Moving 80 px of ink
                            ' shifts the next line by 100 px.
                            Dim first As New Point(Rdel.Width + 20, 0)
                            Me.Collector.Renderer.PixelToInkSpace(G, AddLoc)
                            Me.Collector.Renderer.PixelToInkSpace(G, first)
                            D3(I3 + 1).Strokes.Move(first.X, first.Y)
                            Strokes.Move(AddLoc.X, AddLoc.Y)
                            D3(I3 + 1).Strokes.Add(Strokes)
                        End If
                    End If
                Next I3
            Next I

        End If
    End Sub

    ''' <summary>
    ''' Location and size are converted as two separate points. The converted size point supplies
    ''' the pixel width and height.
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

        ' The first rule uses HeaderLineColor and the rest use LineColor, up to and including
        ' Height. With a height of 120, rules fall at 60, 85 and 110.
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
    ''' Hands every stroke on the page to the given context. The recognition status is discarded.
    ''' </summary>
    Public Function Recognize(ByVal Recognizer As RecognizerContext) As RecognitionResult
        Recognizer.Strokes = Me.Collector.Ink.Strokes
        Dim R As RecognitionStatus
        Return Recognizer.Recognize(R)
    End Function
    Public Function Recognize() As String
        ' Needs an installed recognizer, since Me.Recognizer is Nothing otherwise.
        Return Me.Recognize(Me.Recognizer).TopString
    End Function

    Private Sub Collector_Stroke(ByVal sender As Object, ByVal e As Microsoft.Ink.InkCollectorStrokeEventArgs) Handles Collector.Stroke
        ' New strokes turn dim gray only when no recognizer exists and the page already holds
        ' recognized text. Notepage must be set before any stroke arrives.
        If Not Me.RecognizerAvailable Then
            If Me.Notepage.RecognizedTextAvailable Then
                e.Stroke.DrawingAttributes.Color = Color.DimGray
            End If
        End If
    End Sub




End Class
