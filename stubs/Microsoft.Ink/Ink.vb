' Stand-in for the tablet ink platform (Microsoft.Ink): ink data, ink collection on a control,
' rendering, the handwriting recogniser and ink division. Written from this code's calls only.
' Ink is kept in ink space (0.01 mm, 2540 units an inch). The mouse on a control stands in for the
' pen. Ink is saved in this stand-in's own compact format (not the platform's), and this machine
' has no recogniser and no ink division.
Imports System.IO

Namespace Microsoft.Ink

    Public Enum PersistenceFormat
        InkSerializedFormat
    End Enum

    Public Enum BoundingBoxMode
        CurveFit
    End Enum

    Public Enum InkOverlayEditingMode
        Ink
        Delete
        [Select]
    End Enum

    Public Enum InkOverlayEraserMode
        StrokeErase
        PointErase
    End Enum

    Public Enum SystemGesture
        Tap
        DoubleTap
    End Enum

    Public Enum RecognitionStatus
        NoError
    End Enum

    Public Enum InkDivisionType
        Segment
        Line
        Paragraph
    End Enum

    ''' <summary>Converts between pixels and ink space at a resolution in dots per inch.</summary>
    Friend Module InkSpace
        Friend Const UnitsPerInch As Integer = 2540

        Friend Function ToInk(ByVal Pixel As Point, ByVal DpiX As Single, ByVal DpiY As Single) As Point
            Return New Point(CInt(Pixel.X * UnitsPerInch / DpiX), CInt(Pixel.Y * UnitsPerInch / DpiY))
        End Function

        Friend Function ToPixel(ByVal InkPoint As Point, ByVal DpiX As Single, ByVal DpiY As Single) As Point
            Return New Point(CInt(InkPoint.X * DpiX / UnitsPerInch), CInt(InkPoint.Y * DpiY / UnitsPerInch))
        End Function

        ''' <summary>Converts a point of the control's client area at the control's resolution.</summary>
        Friend Function ToInk(ByVal Control As Control, ByVal Pixel As Point) As Point
            Using G = Control.CreateGraphics()
                Return ToInk(Pixel, G.DpiX, G.DpiY)
            End Using
        End Function
    End Module

    Public Class DrawingAttributes
        Public Property Color As Color = Color.Black
        Public Property AntiAliased As Boolean = True
        Public Property FitToCurve As Boolean
        ''' <summary>Width of the drawn line, in ink space (53 is 2 pixels at 96 dpi).</summary>
        Public Property Width As Single = 53
        ''' <summary>0 draws opaque ink, 255 invisible ink.</summary>
        Public Property Transparency As Byte

        Friend Function Clone() As DrawingAttributes
            Return DirectCast(Me.MemberwiseClone(), DrawingAttributes)
        End Function
    End Class

    ''' <summary>One pen stroke: its points in ink space and how it is drawn.</summary>
    Public Class Stroke
        Friend ReadOnly Points As List(Of Point)

        Friend Sub New(ByVal Points As List(Of Point), ByVal Attributes As DrawingAttributes)
            Me.Points = Points
            Me.DrawingAttributes = Attributes
        End Sub

        Public ReadOnly Property DrawingAttributes As DrawingAttributes

        ''' <summary>The smallest rectangle, in ink space, holding every point of the stroke.</summary>
        Public Function GetBoundingBox(ByVal Mode As BoundingBoxMode) As Rectangle
            Dim Left = Integer.MaxValue, Top = Integer.MaxValue, Right = Integer.MinValue, Bottom = Integer.MinValue
            For Each P In Points
                Left = Math.Min(Left, P.X) : Top = Math.Min(Top, P.Y)
                Right = Math.Max(Right, P.X) : Bottom = Math.Max(Bottom, P.Y)
            Next
            Return Rectangle.FromLTRB(Left, Top, Right, Bottom)
        End Function

        ''' <summary>True when a segment of the stroke passes within Radius (ink space) of P.</summary>
        Friend Function IsNear(ByVal P As Point, ByVal Radius As Double) As Boolean
            For I = 0 To Points.Count - 1
                Dim A = Points(I), B = Points(Math.Min(I + 1, Points.Count - 1))
                Dim DX As Double = B.X - A.X, DY As Double = B.Y - A.Y, T As Double = 0
                If DX <> 0 OrElse DY <> 0 Then T = Math.Max(0, Math.Min(1, ((P.X - A.X) * DX + (P.Y - A.Y) * DY) / (DX * DX + DY * DY)))
                If Math.Sqrt((A.X + T * DX - P.X) ^ 2 + (A.Y + T * DY - P.Y) ^ 2) <= Radius Then Return True
            Next
            Return False
        End Function
    End Class

    Public Class Strokes
        Friend ReadOnly Items As New List(Of Stroke)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Sub Add(ByVal Strokes As Strokes)
            Items.AddRange(Strokes.Items)
        End Sub

        ''' <summary>Erases along the drag Path (ink space): each stroke passing within Radius of it, or,
        ''' with Split, only the ink within Radius, so a stroke cut in the middle becomes two.
        ''' True when any ink was erased.</summary>
        Friend Function EraseAlong(ByVal Path As List(Of Point), ByVal Radius As Double, ByVal Split As Boolean) As Boolean
            Dim Eraser As New Stroke(Dense(Path, Radius), Nothing)
            Dim Touched = Items.FindAll(Function(S) Eraser.Points.Exists(Function(P) S.IsNear(P, Radius)))
            For Each S In Touched
                Dim At = Items.IndexOf(S)
                Items.RemoveAt(At)
                If Not Split Then Continue For
                Dim Piece As New List(Of Point)
                For Each P In Dense(S.Points, Radius / 2)
                    If Not Eraser.IsNear(P, Radius) Then
                        Piece.Add(P)
                    ElseIf Piece.Count > 0 Then
                        Items.Insert(At, New Stroke(Piece, S.DrawingAttributes.Clone()))
                        At += 1
                        Piece = New List(Of Point)
                    End If
                Next
                If Piece.Count > 0 Then Items.Insert(At, New Stroke(Piece, S.DrawingAttributes.Clone()))
            Next
            Return Touched.Count > 0
        End Function

        ''' <summary>The points with more put between them, so that no two that follow are more than
        ''' Spacing apart.</summary>
        Private Shared Function Dense(ByVal Points As List(Of Point), ByVal Spacing As Double) As List(Of Point)
            Dim Result As New List(Of Point)
            For I = 0 To Points.Count - 1
                If I > 0 Then
                    Dim A = Points(I - 1), B = Points(I)
                    Dim Parts = CInt(Math.Ceiling(Math.Sqrt((B.X - A.X) ^ 2 + (B.Y - A.Y) ^ 2) / Spacing))
                    For K = 1 To Parts - 1
                        Result.Add(New Point(CInt(A.X + (B.X - A.X) * K / Parts), CInt(A.Y + (B.Y - A.Y) * K / Parts)))
                    Next
                End If
                Result.Add(Points(I))
            Next
            Return Result
        End Function

        ''' <summary>The strokes lying wholly inside the loop that Lasso draws (ink space).</summary>
        Friend Function Enclosed(ByVal Lasso As List(Of Point)) As List(Of Stroke)
            If Lasso.Count < 3 Then Return New List(Of Stroke)
            Using Area As New Drawing2D.GraphicsPath
                Area.AddPolygon(Lasso.ToArray())
                Return Items.FindAll(Function(S) S.Points.TrueForAll(Function(P) Area.IsVisible(P)))
            End Using
        End Function

        ''' <summary>Moves every stroke by the offset, in ink space.</summary>
        Public Sub Move(ByVal OffsetX As Integer, ByVal OffsetY As Integer)
            For Each S In Items
                For I = 0 To S.Points.Count - 1
                    S.Points(I) = New Point(S.Points(I).X + OffsetX, S.Points(I).Y + OffsetY)
                Next
            Next
        End Sub

        Public Function GetBoundingBox(ByVal Mode As BoundingBoxMode) As Rectangle
            Dim Box = Rectangle.Empty
            For Each S In Items
                Box = If(Box.IsEmpty, S.GetBoundingBox(Mode), Rectangle.Union(Box, S.GetBoundingBox(Mode)))
            Next
            Return Box
        End Function
    End Class

    ''' <summary>Holds the strokes. Saves and loads them in this stand-in's own format.</summary>
    Public Class Ink
        Private Const Magic As Integer = &H314B4E49 ' "INK1"

        Public ReadOnly Property Strokes As New Strokes

        Public Function Save(ByVal Format As PersistenceFormat) As Byte()
            Using Buffer As New MemoryStream, W As New BinaryWriter(Buffer)
                W.Write(Magic)
                W.Write(Strokes.Count)
                For Each S In Strokes.Items
                    W.Write(S.DrawingAttributes.Color.ToArgb())
                    W.Write(S.DrawingAttributes.AntiAliased)
                    W.Write(S.DrawingAttributes.FitToCurve)
                    W.Write(S.DrawingAttributes.Width)
                    W.Write(S.DrawingAttributes.Transparency)
                    W.Write(S.Points.Count)
                    For Each P In S.Points
                        W.Write(P.X)
                        W.Write(P.Y)
                    Next
                Next
                W.Flush()
                Return Buffer.ToArray()
            End Using
        End Function

        ''' <summary>Replaces the strokes with those in Data, which Save must have written.</summary>
        Public Sub Load(ByVal Data As Byte())
            Dim Loaded As New List(Of Stroke)
            Try
                Using R As New BinaryReader(New MemoryStream(Data))
                    If R.ReadInt32() <> Magic Then Throw New EndOfStreamException
                    For S = 1 To R.ReadInt32()
                        Dim Attributes As New DrawingAttributes With {.Color = Color.FromArgb(R.ReadInt32()), .AntiAliased = R.ReadBoolean(), .FitToCurve = R.ReadBoolean(), .Width = R.ReadSingle(), .Transparency = R.ReadByte()}
                        Dim Points As New List(Of Point)
                        For P = 1 To R.ReadInt32()
                            Points.Add(New Point(R.ReadInt32(), R.ReadInt32()))
                        Next
                        Loaded.Add(New Stroke(Points, Attributes))
                    Next
                    If R.BaseStream.Position <> Data.Length Then Throw New EndOfStreamException
                End Using
            Catch ex As EndOfStreamException
                Throw New ArgumentException("The data is not ink saved by Ink.Save.", NameOf(Data), ex)
            End Try
            Strokes.Items.Clear()
            Strokes.Items.AddRange(Loaded)
        End Sub
    End Class

    ''' <summary>Draws strokes and converts between ink space and a Graphics' pixels.</summary>
    Public Class Renderer
        Public Sub Draw(ByVal G As Graphics, ByVal Strokes As Strokes)
            For Each S In Strokes.Items
                Dim Pixels = S.Points.ConvertAll(Function(P) ToPixel(P, G.DpiX, G.DpiY))
                If Pixels.Count = 1 Then Pixels.Add(Pixels(0))
                Dim OldSmoothing = G.SmoothingMode
                If S.DrawingAttributes.AntiAliased Then G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Using Pen = CreatePen(S.DrawingAttributes, G.DpiX / UnitsPerInch)
                    If S.DrawingAttributes.FitToCurve AndAlso Pixels.Count > 2 Then
                        G.DrawCurve(Pen, Pixels.ToArray())
                    Else
                        G.DrawLines(Pen, Pixels.ToArray())
                    End If
                End Using
                G.SmoothingMode = OldSmoothing
            Next
        End Sub

        ''' <summary>The pen that draws ink of these attributes, Scale pixels to an ink-space unit.</summary>
        Friend Shared Function CreatePen(ByVal Attributes As DrawingAttributes, ByVal Scale As Single) As Pen
            Dim Ink = Color.FromArgb(255 - Attributes.Transparency, Attributes.Color)
            Return New Pen(Ink, Attributes.Width * Scale) With {.StartCap = Drawing2D.LineCap.Round, .EndCap = Drawing2D.LineCap.Round, .LineJoin = Drawing2D.LineJoin.Round}
        End Function

        Public Sub InkSpaceToPixel(ByVal G As Graphics, ByRef Pt As Point)
            Pt = ToPixel(Pt, G.DpiX, G.DpiY)
        End Sub

        Public Sub PixelToInkSpace(ByVal G As Graphics, ByRef Pt As Point)
            Pt = ToInk(Pt, G.DpiX, G.DpiY)
        End Sub
    End Class

    Public Class InkCollectorStrokeEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal Stroke As Stroke)
            Me.Stroke = Stroke
        End Sub

        Public ReadOnly Property Stroke As Stroke
    End Class

    Public Class CancelMouseEventArgs
        Inherits MouseEventArgs

        Friend Sub New(ByVal e As MouseEventArgs)
            MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        End Sub
    End Class

    ''' <summary>
    ''' Collects ink on a control. While enabled, a left-button drag in Ink mode becomes a stroke
    ''' added to Ink; in Delete mode the strokes passing under the drag are erased at mouse-up.
    ''' </summary>
    Public Class InkOverlay
        ' How close (in ink space, 1.5 mm) the eraser must pass to a stroke to erase it.
        Private Const EraserRadius As Double = 150

        Private ReadOnly Control As Control
        Private _Ink As New Ink
        ' Ink-space points of the drag under way; Nothing when no drag is under way.
        Private Path As List(Of Point)
        Private LastPixel As Point
        Private InputRectangle As Rectangle

        Public Event Stroke(ByVal sender As Object, ByVal e As InkCollectorStrokeEventArgs)
        Public Event StrokesDeleted(ByVal sender As Object, ByVal e As EventArgs)
        Public Event MouseUp(ByVal sender As Object, ByVal e As CancelMouseEventArgs)

        Public Sub New(ByVal Control As Control)
            Me.Control = Control
            AddHandler Control.MouseDown, AddressOf Control_MouseDown
            AddHandler Control.MouseMove, AddressOf Control_MouseMove
            AddHandler Control.MouseUp, AddressOf Control_MouseUp
            AddHandler Control.Paint, AddressOf Control_Paint
        End Sub

        Public Property Enabled As Boolean
        Public Property AutoRedraw As Boolean = True
        Public Property EditingMode As InkOverlayEditingMode
        Public ReadOnly Property DefaultDrawingAttributes As New DrawingAttributes
        Public ReadOnly Property Renderer As New Renderer

        Public Property Ink As Ink
            Get
                Return _Ink
            End Get
            Set(ByVal Value As Ink)
                If Enabled Then Throw New InvalidOperationException("The Ink can be replaced only while the overlay is disabled.")
                _Ink = Value
            End Set
        End Property

        Public ReadOnly Property CollectingInk As Boolean
            Get
                Return Path IsNot Nothing
            End Get
        End Property

        ''' <summary>Strokes may start only inside Rect (client pixels); an empty one allows the whole control.</summary>
        Public Sub SetWindowInputRectangle(ByVal Rect As Rectangle)
            InputRectangle = Rect
        End Sub

        Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            If Not Enabled OrElse e.Button <> MouseButtons.Left OrElse EditingMode = InkOverlayEditingMode.Select Then Return
            If EditingMode = InkOverlayEditingMode.Ink AndAlso Not InputRectangle.IsEmpty AndAlso Not InputRectangle.Contains(e.Location) Then Return
            Path = New List(Of Point) From {ToInk(Control, e.Location)}
            LastPixel = e.Location
        End Sub

        Private Sub Control_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            If Path Is Nothing Then Return
            Path.Add(ToInk(Control, e.Location))
            If EditingMode = InkOverlayEditingMode.Ink Then
                ' Wet ink: the new segment shows at once; the finished stroke is painted later.
                Using G = Control.CreateGraphics(), Pen = Global.Microsoft.Ink.Renderer.CreatePen(DefaultDrawingAttributes, G.DpiX / UnitsPerInch)
                    G.DrawLine(Pen, LastPixel, e.Location)
                End Using
            End If
            LastPixel = e.Location
        End Sub

        Private Sub Control_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            If Path IsNot Nothing Then
                Path.Add(ToInk(Control, e.Location))
                Dim Points = Path
                Path = Nothing
                If EditingMode = InkOverlayEditingMode.Ink Then
                    Dim NewStroke As New Stroke(Points, DefaultDrawingAttributes.Clone())
                    _Ink.Strokes.Items.Add(NewStroke)
                    RaiseEvent Stroke(Me, New InkCollectorStrokeEventArgs(NewStroke))
                ElseIf _Ink.Strokes.EraseAlong(Points, EraserRadius, False) Then
                    RaiseEvent StrokesDeleted(Me, EventArgs.Empty)
                End If
                Control.Invalidate()
            End If
            If Enabled Then RaiseEvent MouseUp(Me, New CancelMouseEventArgs(e))
        End Sub

        Private Sub Control_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
            If AutoRedraw Then Renderer.Draw(e.Graphics, _Ink.Strokes)
        End Sub
    End Class

    ''' <summary>The handwriting recognisers installed on this machine: there are none.</summary>
    Public Class Recognizers
        Public ReadOnly Property Count As Integer
            Get
                Return 0
            End Get
        End Property

        Public Function GetDefaultRecognizer() As Recognizer
            Throw New InvalidOperationException("No handwriting recogniser is installed on this machine.")
        End Function
    End Class

    ''' <summary>A handwriting recogniser. None exists on this machine, so none is ever made.</summary>
    Public Class Recognizer
        Private Sub New()
        End Sub

        Public Function CreateRecognizerContext() As RecognizerContext
            Return New RecognizerContext
        End Function
    End Class

    Public Class RecognizerContext
        Friend Sub New()
        End Sub

        Public Property Strokes As Strokes

        Public Function Recognize(ByRef Status As RecognitionStatus) As RecognitionResult
            Throw New NotSupportedException("No handwriting recogniser is installed on this machine.")
        End Function
    End Class

    Public Class RecognitionResult
        Private Sub New()
        End Sub

        Public ReadOnly Property TopString As String
    End Class

    ''' <summary>Ink layout analysis, which this machine does not have.</summary>
    Public Class Divider
        Public Sub New(ByVal Strokes As Strokes)
        End Sub

        Public Function Divide() As DivisionResult
            Throw New NotSupportedException("Ink division is not available on this machine.")
        End Function
    End Class

    Public Class DivisionResult
        Private Sub New()
        End Sub

        Public Function ResultByType(ByVal DivisionType As InkDivisionType) As DivisionUnits
            Return New DivisionUnits
        End Function
    End Class

    Public Class DivisionUnits
        Inherits List(Of DivisionUnit)
    End Class

    Public Class DivisionUnit
        Public ReadOnly Property Strokes As New Strokes
    End Class

End Namespace
