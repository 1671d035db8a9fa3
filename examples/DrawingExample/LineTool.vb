Imports System.Runtime.Serialization

''' <summary>The example's layer: one straight line, kept in the project file.</summary>
<Serializable()> Public Class LineLayer : Inherits Layer
    ''' <summary>
    ''' Both ends are in the coordinates of the mouse events that set them, and Finish equals Start
    ''' until the first drag, so a fresh line has zero length.
    ''' </summary>
    Public Start, Finish As Point

    ''' <summary>
    ''' The layer starts as a single point at the press location, and LineTool then moves only
    ''' Finish while the mouse is dragged.
    ''' </summary>
    Public Sub New(ByVal Workspace As Workspace, ByVal Start As Point)
        MyBase.New(Workspace)
        Me.Start = Start
        Me.Finish = Start
    End Sub

    ''' <summary>
    ''' This is the deserialization constructor: after the base restores its own fields, it reads
    ''' back the two keys that GetObjectData writes.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        Start = CType(info.GetValue("Start", GetType(Point)), Point)
        Finish = CType(info.GetValue("Finish", GetType(Point)), Point)
    End Sub

    ''' <summary>
    ''' The key names must match the constructor above, or an opened project cannot restore its
    ''' lines.
    ''' </summary>
    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("Start", Start)
        info.AddValue("Finish", Finish)
    End Sub

    Public Overrides Sub Render(ByVal G As Graphics, ByVal Destination As RenderDestinations)
        Using LinePen As New Pen(Color.DarkBlue, 3)
            G.DrawLine(LinePen, Start, Finish)
        End Using
    End Sub

    Public Overrides ReadOnly Property Bounds() As Rectangle
        Get
            ' Min and Max normalise the box, so a drag toward the top left still gives a positive
            ' size; for example, Start (50,40) and Finish (10,90) give Left 10, Top 40, Right 50,
            ' Bottom 90.
            Return Rectangle.FromLTRB(Math.Min(Start.X, Finish.X), Math.Min(Start.Y, Finish.Y), Math.Max(Start.X, Finish.X), Math.Max(Start.Y, Finish.Y))
        End Get
    End Property
    Public Overrides ReadOnly Property Measure() As Rectangle
        Get
            Return Bounds
        End Get
    End Property
    Public Overrides ReadOnly Property HitTest(ByVal Test As Point) As Boolean
        Get
            ' The test uses the bounding box, not the distance to the line, so any point inside
            ' the rectangle counts; a horizontal or vertical line has an empty box, which Contains
            ' never matches.
            Return Bounds.Contains(Test)
        End Get
    End Property
    Public Overrides ReadOnly Property LassoHitTest(ByVal Points() As Point) As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides Sub SetViewTransform(ByVal Matrix As Drawing2D.Matrix)
        ViewTransform = Matrix
    End Sub
    Public Overrides Sub SetObjectTransform(ByVal Matrix As Drawing2D.Matrix)
        ObjectTransform = Matrix
    End Sub
    Public Overrides Function GetViewTransform() As Drawing2D.Matrix
        Return ViewTransform
    End Function
    Public Overrides Function GetObjectTransform() As Drawing2D.Matrix
        Return ObjectTransform
    End Function
End Class

''' <summary>The example's tool: while it is active, a mouse drag on the surface draws a line.</summary>
Public Class LineTool : Inherits DrawingTool
    ''' <summary>
    ''' Holds the layer being dragged: the press sets it, mouse up clears it, and it is Nothing
    ''' between drags.
    ''' </summary>
    Private Line As LineLayer

    Public Sub New(ByVal Project As Project)
        MyBase.New(Project)
        AddHandler Project.MouseDown, AddressOf Pressed
        AddHandler Project.MouseMove, AddressOf Dragged
        ' Clearing Line ends the drag, so later moves leave the finished layer as it is.
        AddHandler Project.MouseUp, Sub(e) Line = Nothing
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Line"
        End Get
    End Property
    Public Overrides ReadOnly Property Description() As String
        Get
            Return "Draws a straight line where the mouse is dragged."
        End Get
    End Property
    Public Overrides ReadOnly Property Cursor() As Cursor
        Get
            Return Cursors.Cross
        End Get
    End Property

    Private Sub Pressed(ByVal e As MouseEventArgs)
        ' Only an active tool starts a line; Dragged needs no state check because Line stays
        ' Nothing otherwise.
        If State <> States.Active Then Return
        Line = New LineLayer(Project.SelectedWorkspace, e.Location)
        CreateLayer(Line)
    End Sub

    Private Sub Dragged(ByVal e As MouseEventArgs)
        If Line Is Nothing Then Return
        ' Refresh repaints so the line follows the pointer during the drag.
        Line.Finish = e.Location
        Project.Refresh()
    End Sub
End Class
