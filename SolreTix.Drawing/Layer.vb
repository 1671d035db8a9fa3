Imports System.Runtime.Serialization

''' <summary>A surface that can be drawn or written on in real-time. Can contain <see cref="TextLayer"/>, <see cref="Shape"/>, and <see cref="Stroke"/>.</summary>
<Serializable()> Public MustInherit Class Layer : Implements ISerializable, IDisposable
#Region " New "
    ''' <summary>
    ''' Both transforms start as identity matrices.
    ''' </summary>
    Protected Sub New(ByVal Workspace As Workspace)
        _Workspace = Workspace
        ViewTransform = New System.Drawing.Drawing2D.Matrix
        ObjectTransform = New System.Drawing.Drawing2D.Matrix
    End Sub
    ''' <summary>
    ''' Only the Workspace is restored here. ViewTransform and ObjectTransform stay Nothing
    ''' unless a derived deserializing constructor sets them. The key must match the one used in
    ''' GetObjectData.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        _Workspace = info.GetValue("Workspace", GetType(Workspace))
    End Sub
#End Region
#Region " Methods "
    Public Enum RenderDestinations
        Other = -1
        Screen
        Bitmap
    End Enum
    ''' <param name="G">The <see cref="System.Drawing.Graphics"/> object to render with. Usually the one returned from <see cref="System.Windows.Forms.PaintEventArgs"/>.</param>
    ''' <param name="Destination">The rendering destination.</param>
    Public MustOverride Overloads Sub Render(ByVal G As Graphics, ByVal Destination As RenderDestinations)
    ''' <summary>Converts this layer to a text layer containing the content present on this layer.</summary>
    Public Overridable Function ConvertToText() As Layer
        Return Nothing
    End Function
    ''' <summary>Gets a value indicating whether this layer can be converted to text.</summary>
    Public Overridable Function CanConvertToText() As Boolean
        Return False
    End Function
    ''' <param name="InitialBounds">Initial scaling bounds.</param>
    ''' <param name="NewBounds">New boundaries to scale to.</param>
    Public Overridable Overloads Sub Scale(ByVal InitialBounds As System.Drawing.Rectangle, ByVal NewBounds As System.Drawing.Rectangle, ByVal Translate As System.Drawing.Point)
        'Initial declarations.
        Dim Matrix As New System.Drawing.Drawing2D.Matrix
        ' Factors default to 1, so a zero or negative new width or height leaves that axis
        ' unscaled.
        Dim ScaleFactorX As Single = 1
        Dim ScaleFactorY As Single = 1
        'Define the actual scale factors.
        If NewBounds.Width > 0 Then ScaleFactorX = NewBounds.Width / InitialBounds.Width
        If NewBounds.Height > 0 Then ScaleFactorY = NewBounds.Height / InitialBounds.Height
        'This little calculation performs the scale transform about the specified point.
        Matrix.Translate(-Translate.X, -Translate.Y, Drawing2D.MatrixOrder.Append)
        Matrix.Scale(ScaleFactorX, ScaleFactorY, Drawing2D.MatrixOrder.Append)
        Matrix.Translate(Translate.X, Translate.Y, Drawing2D.MatrixOrder.Append)
        'Set the object transform. This implementation only scales the object, not the view.
        Me.SetObjectTransform(Matrix)
    End Sub
    ''' <param name="factorX">The factor to scale horizontally.</param>
    ''' <param name="factorY">The factor to scale vertically.</param>
    Public Overridable Overloads Sub Scale(ByVal factorX As Single, ByVal factorY As Single)
        ' Scales about the origin, unlike the bounds overload, which scales about a given
        ' point.
        Dim Matrix As New System.Drawing.Drawing2D.Matrix
        Matrix.Scale(factorX, factorY)
        Me.SetObjectTransform(Matrix)
    End Sub
    ''' <summary>
    ''' Not Overridable; it forwards to the Single overload, so derived classes override only
    ''' that one.
    ''' </summary>
    Public Overloads Sub Move(ByVal offsetX As Integer, ByVal offsetY As Integer)
        Me.Move(CSng(offsetX), CSng(offsetY))
    End Sub
    Public Overridable Overloads Sub Move(ByVal offsetX As Single, ByVal offsetY As Single)
        ' Like the Scale overloads, this passes a fresh matrix holding only this step to
        ' SetObjectTransform. How it combines with the current ObjectTransform is up to the
        ' derived class.
        Dim Matrix As New System.Drawing.Drawing2D.Matrix
        Matrix.Translate(offsetX, offsetY)
        Me.SetObjectTransform(Matrix)
    End Sub
#Region " Transforms "
    Public MustOverride Sub SetViewTransform(ByVal Matrix As System.Drawing.Drawing2D.Matrix)
    Public MustOverride Sub SetObjectTransform(ByVal Matrix As System.Drawing.Drawing2D.Matrix)
    Public MustOverride Function GetViewTransform() As System.Drawing.Drawing2D.Matrix
    Public MustOverride Function GetObjectTransform() As System.Drawing.Drawing2D.Matrix
#End Region
    ''' <param name="Test">The <see cref="System.Drawing.Point"/> to test.</param>
    ''' <returns><b>True</b> if the point is "<i>touching</i>" the <b>Layer</b>, otherwise <b>False</b>.</returns>
    Public MustOverride Overloads ReadOnly Property HitTest(ByVal Test As System.Drawing.Point) As Boolean
    ''' <summary>
    ''' Protected so derived classes can back the Get and Set transform methods. Only the normal
    ''' constructor sets them, to identity.
    ''' </summary>
    Protected ViewTransform As Drawing2D.Matrix
    Protected ObjectTransform As Drawing2D.Matrix
    Public MustOverride Overloads ReadOnly Property LassoHitTest(ByVal Points() As System.Drawing.Point) As Boolean
    Public MustOverride ReadOnly Property Bounds() As Rectangle
    Public MustOverride ReadOnly Property Measure() As Rectangle
#End Region
#Region " Events "
    Public Event EditingChanged()
    Public Event SelectedChanged()
#End Region
#Region " Properties "
    ''' <summary>The top-left location of the layer's bounds.</summary>
    ''' <remarks>This is a constant (not per-device) value.</remarks>
    Overridable ReadOnly Property Location() As Point
        Get
            ' Derived from Bounds, so Location and Size follow whatever transforms the derived
            ' Bounds applies.
            Return Bounds.Location
        End Get
    End Property
    ''' <value>Represents the width and height of the layer.
    ''' <i>This property takes in consideration the transformation matrices.</i></value>
    ''' <remarks>This is a constant (not per-device) value.</remarks>
    Overridable ReadOnly Property Size() As Size
        Get
            Return Bounds.Size
        End Get
    End Property
    ''' <value>Whether the Layer is the target of some action.</value>
    ''' <remarks>For example, if a shape is "<b>Selected</b>", then it is targetted, and when you modify a formatting option, it will apply to the shape.</remarks>
    Overridable Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal value As Boolean)
            ' Stored first so handlers raised below already read the new value.
            _Selected = value
            'If the layer is being selected as part of a wide selection event (such as a lasso)
            'the Selected event is fired by the lasso
            'otherwise the selection event is fired for each layer individually
            If Not Me.Workspace.PerformingWideSelection Then RaiseEvent SelectedChanged() : Me.Project.FireLayerSelectionChanged()
        End Set
    End Property
    Private _Selected As Boolean
    Overridable Property Editing() As Boolean
        Get
            Return _Editing
        End Get
        Set(ByVal Value As Boolean)
            ' EditingChanged fires on every assignment, even when the value does not change.
            _Editing = Value
            RaiseEvent EditingChanged()
        End Set
    End Property
    Private _Editing As Boolean
    ''' <value>The <see cref="Workspace"/> that the <see cref="Layer"/> belongs to.</value>
    ''' <see cref="Project"/>
    ''' <see cref="Surface"/>
    ReadOnly Property Workspace() As Workspace
        Get
            Return _Workspace
        End Get
    End Property
    Private _Workspace As Workspace
    ''' <summary>
    ''' Goes through Workspace, so a layer without one throws NullReferenceException here and in
    ''' Surface.
    ''' </summary>
    ReadOnly Property Project() As Project
        Get
            Return Workspace.Project
        End Get
    End Property
    ''' <value>The <see cref="Drawing.Surface"/> that the <see cref="Layer"/> is on. Same as <see cref="Layer.Project"/>.<see cref="Project.Surface">Surface</see>.</value>
    ReadOnly Property Surface() As Surface
        Get
            Return Project.Surface
        End Get
    End Property
    ReadOnly Property HasToolbars() As Boolean
        Get
            ' True when the concrete class implements IToolbarsProvider; Toolbars returns
            ' Nothing otherwise.
            Return TypeOf Me Is IToolbarsProvider
        End Get
    End Property
    ReadOnly Property Toolbars() As IToolbarsProvider
        Get
            If Me.HasToolbars Then Return CType(Me, IToolbarsProvider)
            Return Nothing
        End Get
    End Property
#End Region
#Region " Interfaces "
#Region " Serializable "
    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' Overrides must call this base, or the Workspace key is not written and the
        ' deserializing constructor throws on the missing key.
        info.AddValue("Workspace", Me._Workspace, GetType(Drawing.Workspace))
    End Sub
#End Region
#Region " Disposable "
    ''' <summary>
    ''' The base has nothing to release; derived layers override it.
    ''' </summary>
    Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub
#End Region
#End Region
End Class
