' Stands in for a commercial ink note editor control and its converters: here the core types
' (stationery, format commands, stylus modes and shapes). Written from this code's calls (GalroNor's
' frmScribble), holding only the members it calls or sets. Lengths on a page are in 0.01 mm
' (2540 to the inch).
Imports System.Drawing.Drawing2D
Imports System.IO

Namespace Agilix.Ink

    Public Enum StationeryStockType
        Blank
        Narrow
        College
        CollegeRule
        Wide
        Letter
        PrescriptionLetter
        SmallHorizontalHiddenMarginGridLines
        HorizontalHiddenMarginGridLines
    End Enum

    ''' <summary>The ruling of a page: a stock type and the least width (0.01 mm) the page needs.</summary>
    Public Class Stationery
        Private Const TitleHeight As Integer = 2000
        Private Const MarginX As Integer = 3175

        Private ReadOnly fStockType As StationeryStockType
        Private ReadOnly fMinWidth As Integer

        Private Sub New(ByVal stockType As StationeryStockType, ByVal minWidth As Integer)
            fStockType = stockType
            fMinWidth = minWidth
        End Sub

        Public Shared Function CreateStockStationeryWithTitle(ByVal stockType As StationeryStockType, ByVal minWidth As Integer) As Stationery
            Return New Stationery(stockType, minWidth)
        End Function

        Friend ReadOnly Property StockType() As StationeryStockType
            Get
                Return fStockType
            End Get
        End Property

        Public ReadOnly Property MinWidth() As Integer
            Get
                Return fMinWidth
            End Get
        End Property

        ''' <summary>Draws the ruling on a page of that size: a title line, then lines (or a grid) at
        ''' the stock type's spacing; ruled papers have a margin line, grids hide it.</summary>
        Friend Sub Draw(ByVal g As Graphics, ByVal size As Size)
            Dim spacing As Integer
            Dim grid As Boolean
            Select Case fStockType
                Case StationeryStockType.Blank
                    Return
                Case StationeryStockType.Narrow
                    spacing = 635
                Case StationeryStockType.Wide
                    spacing = 873
                Case StationeryStockType.SmallHorizontalHiddenMarginGridLines
                    spacing = 500
                    grid = True
                Case StationeryStockType.HorizontalHiddenMarginGridLines
                    spacing = 1000
                    grid = True
                Case Else
                    spacing = 711
            End Select
            Using rule As New Pen(Color.LightSteelBlue, 15)
                g.DrawLine(rule, 0, TitleHeight, size.Width, TitleHeight)
                For y As Integer = TitleHeight + spacing To size.Height Step spacing
                    g.DrawLine(rule, 0, y, size.Width, y)
                Next
                If grid Then
                    For x As Integer = spacing To size.Width Step spacing
                        g.DrawLine(rule, x, TitleHeight, x, size.Height)
                    Next
                Else
                    g.DrawLine(Pens.LightCoral, MarginX, 0, MarginX, size.Height)
                End If
            End Using
        End Sub
    End Class

    ' One value may go by two names.
    Public Enum Alignment
        Left = 0
        LeftJustified = 0
        Right = 1
        RightJustified = 1
        Center = 2
        Centered = 2
    End Enum

    Public Enum ListFormat
        None = 0
        Bullet = 1
        Bullets = 1
        Numbered = 2
        Numbers = 2
    End Enum

    ''' <summary>The fields of a format state that a command carries.</summary>
    <Flags()> _
    Public Enum FormatFlags
        None = 0
        Bold = 1
        Italic = 2
        Underline = 4
        Alignment = 8
        ListFormat = 16
        FontName = 32
        FontSize = 64
        Color = 128
        All = 255
    End Enum

    ''' <summary>A text format. Setting a field marks it in Mask, so a command carries the fields
    ''' its caller set.</summary>
    Public Class FormatState
        Private fMask As FormatFlags
        Private fBold As Boolean
        Private fItalic As Boolean
        Private fUnderline As Boolean
        Private fAlignment As Alignment = Alignment.Left
        Private fListFormat As ListFormat = ListFormat.None
        Private fFontName As String = "Arial"
        Private fFontSize As Single = 10
        Private fColor As Color = Color.Black
        Private fColorValid As Boolean

        Public Property Mask() As FormatFlags
            Get
                Return fMask
            End Get
            Set(ByVal value As FormatFlags)
                fMask = value
            End Set
        End Property

        Public Property Bold() As Boolean
            Get
                Return fBold
            End Get
            Set(ByVal value As Boolean)
                fBold = value
                fMask = fMask Or FormatFlags.Bold
            End Set
        End Property

        Public Property Italic() As Boolean
            Get
                Return fItalic
            End Get
            Set(ByVal value As Boolean)
                fItalic = value
                fMask = fMask Or FormatFlags.Italic
            End Set
        End Property

        Public Property Underline() As Boolean
            Get
                Return fUnderline
            End Get
            Set(ByVal value As Boolean)
                fUnderline = value
                fMask = fMask Or FormatFlags.Underline
            End Set
        End Property

        Public Property Alignment() As Alignment
            Get
                Return fAlignment
            End Get
            Set(ByVal value As Alignment)
                fAlignment = value
                fMask = fMask Or FormatFlags.Alignment
            End Set
        End Property

        Public Property ListFormat() As ListFormat
            Get
                Return fListFormat
            End Get
            Set(ByVal value As ListFormat)
                fListFormat = value
                fMask = fMask Or FormatFlags.ListFormat
            End Set
        End Property

        Public Property FontName() As String
            Get
                Return fFontName
            End Get
            Set(ByVal value As String)
                fFontName = value
                fMask = fMask Or FormatFlags.FontName
            End Set
        End Property

        Public Property FontSize() As Single
            Get
                Return fFontSize
            End Get
            Set(ByVal value As Single)
                fFontSize = value
                fMask = fMask Or FormatFlags.FontSize
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return fColor
            End Get
            Set(ByVal value As Color)
                fColor = value
                fMask = fMask Or FormatFlags.Color
            End Set
        End Property

        ''' <summary>True when Color holds the current colour (set by a status request).</summary>
        Public Property ColorValid() As Boolean
            Get
                Return fColorValid
            End Get
            Set(ByVal value As Boolean)
                fColorValid = value
            End Set
        End Property

        ''' <summary>Takes from source the fields that mask names, leaving this state's mask.</summary>
        Friend Sub CopyFrom(ByVal source As FormatState, ByVal mask As FormatFlags)
            If (mask And FormatFlags.Bold) <> 0 Then fBold = source.fBold
            If (mask And FormatFlags.Italic) <> 0 Then fItalic = source.fItalic
            If (mask And FormatFlags.Underline) <> 0 Then fUnderline = source.fUnderline
            If (mask And FormatFlags.Alignment) <> 0 Then fAlignment = source.fAlignment
            If (mask And FormatFlags.ListFormat) <> 0 Then fListFormat = source.fListFormat
            If (mask And FormatFlags.FontName) <> 0 Then fFontName = source.fFontName
            If (mask And FormatFlags.FontSize) <> 0 Then fFontSize = source.fFontSize
            If (mask And FormatFlags.Color) <> 0 Then fColor = source.fColor
        End Sub

        Friend Sub Write(ByVal w As BinaryWriter)
            w.Write(fBold)
            w.Write(fItalic)
            w.Write(fUnderline)
            w.Write(CInt(fAlignment))
            w.Write(CInt(fListFormat))
            w.Write(fFontName)
            w.Write(fFontSize)
            w.Write(fColor.ToArgb())
        End Sub

        Friend Sub Read(ByVal r As BinaryReader)
            fBold = r.ReadBoolean()
            fItalic = r.ReadBoolean()
            fUnderline = r.ReadBoolean()
            fAlignment = CType(r.ReadInt32(), Alignment)
            fListFormat = CType(r.ReadInt32(), ListFormat)
            fFontName = r.ReadString()
            fFontSize = r.ReadSingle()
            fColor = Color.FromArgb(r.ReadInt32())
        End Sub
    End Class

    ''' <summary>A format request: ExecuteCommand applies the fields set in State, GetCommandStatus
    ''' fills State with the current format.</summary>
    Public Class FormatCommand
        Public ReadOnly Property State As New FormatState
    End Class

#Region "Stylus modes"

    ''' <summary>What a press of the pen or mouse on the editor does.</summary>
    Public MustInherit Class StylusMode
        ''' <summary>How a drag in this mode draws ink; Nothing when it draws none.</summary>
        Friend Overridable Function StrokeAttributes() As Global.Microsoft.Ink.DrawingAttributes
            Return Nothing
        End Function
    End Class

    Public Class InkAttributes
        Public Property Color As Color = Color.Black
        Public Property AntiAliased As Boolean
    End Class

    Public Class PenMode
        Inherits StylusMode
        ''' <summary>Width and height of the pen tip, in 0.01 mm.</summary>
        Public Property Size As Size = New Size(50, 50)
        Public ReadOnly Property Attributes As New InkAttributes

        Friend Overrides Function StrokeAttributes() As Global.Microsoft.Ink.DrawingAttributes
            Return New Global.Microsoft.Ink.DrawingAttributes With {.Color = Attributes.Color, .AntiAliased = Attributes.AntiAliased, .Width = Size.Width}
        End Function
    End Class

    Public Class HighlighterMode
        Inherits StylusMode
        Public Property Size As Size = New Size(250, 250)
        Public ReadOnly Property Attributes As New InkAttributes With {.Color = Color.Yellow}

        ''' <summary>Half transparent, so what lies under it stays readable.</summary>
        Friend Overrides Function StrokeAttributes() As Global.Microsoft.Ink.DrawingAttributes
            Return New Global.Microsoft.Ink.DrawingAttributes With {.Color = Attributes.Color, .AntiAliased = Attributes.AntiAliased, .Width = Size.Width, .Transparency = 128}
        End Function
    End Class

    Public Class EraserMode
        Inherits StylusMode
        Public Property Mode As Global.Microsoft.Ink.InkOverlayEraserMode = Global.Microsoft.Ink.InkOverlayEraserMode.StrokeErase
        ''' <summary>How far from the drag the eraser reaches, in 0.01 mm.</summary>
        Public Property Size As Integer = 200
    End Class

    Public Class LassoMode
        Inherits StylusMode
    End Class

    Public Class MouseMode
        Inherits StylusMode
    End Class

    ''' <summary>The next press on the editor places Shape there.</summary>
    Public Class InsertShapeMode
        Inherits StylusMode
        Private ReadOnly fShape As ShapeElement

        Public Sub New(ByVal shape As ShapeElement)
            fShape = shape
        End Sub

        Friend ReadOnly Property Shape() As ShapeElement
            Get
                Return fShape
            End Get
        End Property
    End Class

#End Region

#Region "Shapes"

    Public Enum TriangleType
        Equilateral
        Yield
    End Enum

    ''' <summary>A shape on a page, outlined in LineColor within Bounds (0.01 mm).</summary>
    Public MustInherit Class ShapeElement
        Private Const LineWidth As Single = 35

        Public Property LineColor As Color = Color.Black
        Friend Property Bounds As Rectangle
        ''' <summary>Shapes grouped together share a group number; 0 is no group.</summary>
        Friend Property Group As Integer

        ''' <summary>A kind-specific value kept in the document file.</summary>
        Friend Overridable ReadOnly Property Extra As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>The outline as a closed polygon within Bounds.</summary>
        Protected Overridable Function Outline() As PointF()
            Dim b As Rectangle = Bounds
            Return New PointF() {New PointF(b.Left, b.Top), New PointF(b.Right, b.Top), New PointF(b.Right, b.Bottom), New PointF(b.Left, b.Bottom)}
        End Function

        Friend Overridable Sub Draw(ByVal g As Graphics, ByVal pen As Pen)
            g.DrawPolygon(pen, Outline())
        End Sub

        Friend Sub Draw(ByVal g As Graphics)
            Using pen As New Pen(LineColor, LineWidth)
                Draw(g, pen)
            End Using
        End Sub

        Friend Shared Function Create(ByVal kind As String, ByVal extra As Integer) As ShapeElement
            Select Case kind
                Case "RectangleElement"
                    Return New RectangleElement
                Case "EllipseElement"
                    Return New EllipseElement
                Case "TriangleElement"
                    Return New TriangleElement(CType(extra, TriangleType))
                Case "DiamondElement"
                    Return New DiamondElement
                Case "StarElement"
                    Return New StarElement
                Case "LineElement"
                    Return New LineElement With {.EndArrow = extra <> 0}
            End Select
            Throw New InvalidDataException("Unknown shape: " & kind)
        End Function
    End Class

    Public Class RectangleElement
        Inherits ShapeElement
    End Class

    Public Class EllipseElement
        Inherits ShapeElement

        Friend Overrides Sub Draw(ByVal g As Graphics, ByVal pen As Pen)
            g.DrawEllipse(pen, Bounds)
        End Sub
    End Class

    Public Class TriangleElement
        Inherits ShapeElement

        Public Sub New(ByVal type As TriangleType)
            Me.TriangleType = type
        End Sub

        Public Property TriangleType As TriangleType

        Friend Overrides ReadOnly Property Extra As Integer
            Get
                Return CInt(TriangleType)
            End Get
        End Property

        ''' <summary>Point up, or point down for a yield sign.</summary>
        Protected Overrides Function Outline() As PointF()
            Dim b As Rectangle = Bounds
            Dim mid As Single = b.Left + b.Width / 2.0F
            If TriangleType = TriangleType.Yield Then
                Return New PointF() {New PointF(b.Left, b.Top), New PointF(b.Right, b.Top), New PointF(mid, b.Bottom)}
            End If
            Return New PointF() {New PointF(mid, b.Top), New PointF(b.Right, b.Bottom), New PointF(b.Left, b.Bottom)}
        End Function
    End Class

    Public Class DiamondElement
        Inherits ShapeElement

        Protected Overrides Function Outline() As PointF()
            Dim b As Rectangle = Bounds
            Dim midX As Single = b.Left + b.Width / 2.0F
            Dim midY As Single = b.Top + b.Height / 2.0F
            Return New PointF() {New PointF(midX, b.Top), New PointF(b.Right, midY), New PointF(midX, b.Bottom), New PointF(b.Left, midY)}
        End Function
    End Class

    ''' <summary>A five-pointed star.</summary>
    Public Class StarElement
        Inherits ShapeElement

        Protected Overrides Function Outline() As PointF()
            Dim b As Rectangle = Bounds
            Dim points(9) As PointF
            For i As Integer = 0 To 9
                Dim radius As Double = If(i Mod 2 = 0, 0.5, 0.2)
                Dim angle As Double = -Math.PI / 2 + i * Math.PI / 5
                points(i) = New PointF(CSng(b.Left + b.Width * (0.5 + radius * Math.Cos(angle))), CSng(b.Top + b.Height * (0.5 + radius * Math.Sin(angle))))
            Next
            Return points
        End Function
    End Class

    ''' <summary>A line from the top left to the bottom right of Bounds, with an arrowhead at its end
    ''' when EndArrow is set.</summary>
    Public Class LineElement
        Inherits ShapeElement

        Public Property EndArrow As Boolean

        Friend Overrides ReadOnly Property Extra As Integer
            Get
                Return If(EndArrow, 1, 0)
            End Get
        End Property

        Friend Overrides Sub Draw(ByVal g As Graphics, ByVal pen As Pen)
            If EndArrow Then pen.CustomEndCap = New AdjustableArrowCap(5, 5)
            g.DrawLine(pen, Bounds.Left, Bounds.Top, Bounds.Right, Bounds.Bottom)
        End Sub
    End Class

#End Region

End Namespace
