' Models one drawing page of a Project, along with the project's ordered list of pages. A
' Workspace owns its Layers, its background (solid colour, ruled lines or image) and its nominal
' size, and draws them onto a Graphics: the background first, then the layers, with the project's
' drawing events fired around the layer pass. A view matrix set through Transform or the Scale
' methods is kept in Transformed and pushed to every layer, while ScaledSize holds the page size
' after scaling. Changes to the name, the background and the selection call back into the Project
' to refresh or notify. Custom serialization writes the fields under fixed keys that the private
' constructor reads back, and Workspaces.Add gives each new page a noteboard in the project's
' notebook.
#Region " Imports "

Imports System.Runtime.Serialization

#End Region

<Serializable()> _
Public NotInheritable Class Workspace
    Implements ISerializable
    Implements IDisposable

#Region " Variables "

    ''' <summary>
    ''' Current view matrix; Transform replaces it by reference, and Draw applies it only to a
    ''' background image, not to the ruled lines.
    ''' </summary>
    Public Transformed As New Drawing2D.Matrix

    Private WithEvents _Project As Project
    Private _Layers As Layers
    Private _Size As Size
    Private _BackgroundStyle As BackgroundStyles
    Private _BackgroundImage As Bitmap
    Private _BackgroundColor As Color
    Private _ScaledSize As Size
    Private _Name As String
    Private _NameMultiInput As WorkspaceNameMultiInput

#End Region

#Region " Indexing "

    Public Property NameMultiInput() As WorkspaceNameMultiInput
        Get
            Return _NameMultiInput
        End Get
        Set(ByVal Value As WorkspaceNameMultiInput)
            _NameMultiInput = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            ' An unset name is derived from position: the third workspace in Project.Workspaces
            ' reads as "Workspace 3", and the text changes when earlier workspaces are removed or
            ' reordered. Without a project it falls back to a number taken from Rnd.
            If _Name = "" Then
                If Project Is Nothing Then Return "Workspace " & CInt(Rnd())
                Return "Workspace " & (Project.Workspaces.IndexOf(Me) + 1)
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)
            ' Needs a Project. The comparison uses each other workspace's Name getter, so derived
            ' names count too: naming workspace 1 "workspace 2" throws while the second workspace
            ' is unnamed. The check runs before the assignment, so a throw leaves the name
            ' unchanged.
            For A As Integer = 0 To Me.Project.Workspaces.Count - 1
                If Not Me.Project.Workspaces(A) Is Me AndAlso _
                   Me.Project.Workspaces(A).Name.ToLower() = Value.ToLower() Then
                    Throw New DuplicateWorkspaceNameException(Value)
                End If
            Next

            _Name = Value
            Me.Project.FireWorkspaceNameChanged(Me)
        End Set
    End Property

    ''' <summary>
    ''' True as soon as one layer reports Selected; an empty layer list gives False.
    ''' </summary>
    Public ReadOnly Property AnythingSelected() As Boolean
        Get
            For A As Integer = 0 To Me.Layers.Count - 1
                If Me.Layers.Item(A).Selected Then Return True
            Next
            Return False
        End Get
    End Property

#End Region

#Region " Construct "

    Public Sub New(ByVal Project As Project)
        Me._Project = Project
        Me._Layers = New Layers()
        ' New pages start at 640x480 with a white background and SolidColor style (the enum's
        ' first value), at scale 1, so ScaledSize equals Size.
        Me._Size = New Size(640, 480)
        Me._ScaledSize = Me._Size
        Me._BackgroundColor = Color.White
        Me._Name = ""
        Me._NameMultiInput = New WorkspaceNameMultiInput(Me)
    End Sub

    ''' <summary>
    ''' Rebuilds the page from the keys written by GetObjectData; ScaledSize restarts at the
    ''' unscaled size and Transformed at identity, so a loaded page's own scaling state begins at
    ''' 1:1.
    ''' </summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Me._Project = info.GetValue("Project", GetType(Project))
        Me._Layers = info.GetValue("Layers", GetType(Layers))
        Me._Size = info.GetValue("Size", GetType(Size))
        Me._ScaledSize = Me._Size
        Me._BackgroundStyle = info.GetValue("Background Style", GetType(BackgroundStyles))
        Me._BackgroundImage = info.GetValue("Background Image", GetType(Bitmap))
        Me._BackgroundColor = info.GetValue("Background Color", GetType(Color))
        Me._Name = info.GetValue("Name", GetType(String))
        Me._NameMultiInput = info.GetValue("Name MultiInput", GetType(WorkspaceNameMultiInput))
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property Project() As Project
        Get
            Return _Project
        End Get
    End Property

    Public ReadOnly Property Layers() As Layers
        Get
            Return _Layers
        End Get
    End Property

    ''' <summary>
    ''' Raises PerformingWideSelection on the project's selected workspace around the loop; setting
    ''' it back to False fires FireLayerSelectionChanged once after all layers are cleared.
    ''' </summary>
    Public Sub DeselectAll()
        Me.Project.SelectedWorkspace.PerformingWideSelection = True
        For A As Integer = 0 To Me.Layers.Count - 1
            Me.Layers.Item(A).Selected = False
        Next
        Me.Project.SelectedWorkspace.PerformingWideSelection = False
    End Sub

    Public Property BackgroundColor() As Color
        Get
            Return _BackgroundColor
        End Get
        Set(ByVal Value As Color)
            _BackgroundColor = Value

            ' Refresh visuals
            Me.Project.Refresh(False)
        End Set
    End Property

    Public Property BackgroundImage() As Bitmap
        Get
            Return _BackgroundImage
        End Get
        Set(ByVal Value As Bitmap)
            _BackgroundImage = Value

            ' Setting an image switches the style to Image through the property, which refreshes
            ' and keeps the image. Clearing it writes _BackgroundStyle directly instead of using
            ' BackgroundStyle, whose setter clears the image again and would recurse; the refresh
            ' is done here instead.
            If Not Value Is Nothing Then
                Me.BackgroundStyle = BackgroundStyles.Image
            Else
                ' With its image gone, an Image page falls back to its solid colour.
                If _BackgroundStyle = BackgroundStyles.Image Then _BackgroundStyle = BackgroundStyles.SolidColor

                ' Refresh visuals
                Me.Project.Refresh(False)
            End If
        End Set
    End Property

    Public ReadOnly Property ScaledSize() As Size
        Get
            Return Me._ScaledSize
        End Get
    End Property

    Public Enum BackgroundStyles
        SolidColor
        Image
        Lined
    End Enum

    Public Property BackgroundStyle() As BackgroundStyles
        Get
            Return _BackgroundStyle
        End Get
        Set(ByVal Value As BackgroundStyles)
            ' For any style but Image, this path clears the image through BackgroundImage, whose
            ' Nothing branch refreshes once before the refresh below; switching back to Image
            ' later needs a new image to be assigned.
            _BackgroundStyle = Value

            ' Avoid "out of memory" errors and memory leaks by
            ' reclaiming the background image when no background
            ' image is being used
            If Value <> BackgroundStyles.Image Then Me.BackgroundImage = Nothing

            ' Refresh visuals
            Me.Project.Refresh(False)
        End Set
    End Property

    Public Property Size() As Size
        Get
            ' In Image style the page size is the image's own pixel size and _Size is ignored;
            ' this reads BackgroundImage, so that style expects an image to be present.
            Select Case Me.BackgroundStyle
                Case BackgroundStyles.Image
                    Return Me.BackgroundImage.Size
                Case Else
                    Return Me._Size
            End Select
        End Get
        Set(ByVal Value As Size)
            ' Only stores the nominal size; ScaledSize is not recomputed until the next
            ' ScaleTransform.
            Me._Size = Value
        End Set
    End Property

    Public Property PerformingWideSelection() As Boolean
        Get
            Return Me._PerformingWideSelection
        End Get
        Set(ByVal Value As Boolean)
            ' Only the change to False notifies the project, and it does so even when the flag was
            ' already False.
            Me._PerformingWideSelection = Value
            If Not Value = True Then Me.Project.FireLayerSelectionChanged()
        End Set
    End Property
    Dim _PerformingWideSelection As Boolean

    ''' <summary>
    ''' Binds a MultipleInput editor to the workspace name: reads come from Workspace.Name and
    ''' writes go through its setter, so the duplicate check and the project notification also apply
    ''' to edits made here.
    ''' </summary>
    <Serializable()> _
    Public Class WorkspaceNameMultiInput
        Inherits MultipleInput

        Private Workspace As Workspace
        Public Sub New(ByVal Workspace As Workspace)
            Me.Workspace = Workspace
        End Sub

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            Me.Workspace = info.GetValue("Workspace", GetType(Workspace))
        End Sub

        Public Overrides Property Text() As String
            Get
                Return Me.Workspace.Name
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
                Me.Workspace.Name = Value
            End Set
        End Property

        ''' <summary>
        ''' Stores the owning workspace alongside the base data so the back-reference survives
        ''' serialization.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("Workspace", Me.Workspace, GetType(Workspace))
        End Sub

    End Class

#End Region

#Region " Drawing "

    Public Sub SetHighQuality(ByVal G As Graphics)
        G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        G.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        G.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
        G.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        G.InterpolationMode = Drawing2D.InterpolationMode.High
    End Sub

    ''' <summary>
    ''' Leaves InterpolationMode untouched, so after SetHighQuality a later low-quality pass still
    ''' interpolates at High.
    ''' </summary>
    Public Sub SetLowQuality(ByVal G As Graphics)
        G.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        G.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
        G.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighSpeed
        G.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
    End Sub

    ''' <summary>
    ''' Order of work: quality settings, background, the DrawingLayers event, quality settings
    ''' again, each layer, then the LayersDrawn event. Passing False for FireDrawingEvents skips
    ''' both events, as CreateCopy does.
    ''' </summary>
    Public Sub Draw(ByVal G As Graphics, Optional ByVal FireDrawingEvents As Boolean = True, _
                    Optional ByVal HighQuality As Boolean = True, _
                    Optional ByVal Destination As Layer.RenderDestinations = Layer.RenderDestinations.Screen)
        If HighQuality Then
            Me.SetHighQuality(G)
        Else
            Me.SetLowQuality(G)
        End If

        Select Case Me.BackgroundStyle
            Case BackgroundStyles.SolidColor
                G.Clear(Me.BackgroundColor)

            Case BackgroundStyles.Lined
                G.Clear(Me.BackgroundColor)

                ' Line spacing is 30 page units converted to scaled pixels: a 480-high page shown
                ' at 240 gives 30*240/480 = 15, so lines fall at 15, 30 and so on up to 240,
                ' sixteen in all. The lines use ScaledSize directly rather than the Transformed
                ' matrix.
                Dim InterlineSpace As Integer = (30 * Me.ScaledSize.Height) / Me.Size.Height

                Dim LinePen As New Pen(Color.LightSteelBlue)
                For A As Integer = 1 To Me.ScaledSize.Height / InterlineSpace
                    G.DrawLine(LinePen, 0, A * InterlineSpace, Me.ScaledSize.Width, A * InterlineSpace)
                Next
                LinePen.Dispose()

            Case BackgroundStyles.Image
                ' Only the image goes through the view matrix; G.Transform is then reset to
                ' identity, which also drops any transform the caller had set on G.
                G.Transform = Transformed
                G.DrawImage(Me.BackgroundImage, 0, 0, Me.BackgroundImage.Width, Me.BackgroundImage.Height)
                G.Transform = New Drawing2D.Matrix()
        End Select

        If FireDrawingEvents Then Me.Project.FireDrawingLayers(Me, G)

        ' Drawing handlers receive the same Graphics, so the quality settings are applied again
        ' before the layers render.
        If HighQuality Then
            Me.SetHighQuality(G)
        Else
            Me.SetLowQuality(G)
        End If

        For A As Integer = 0 To Me.Layers.Count - 1
            ' A layer that throws while rendering is skipped, so the remaining layers still draw.
            Try
                Me.Layers.Item(A).Render(G, Destination)
            Catch
            End Try
        Next

        If FireDrawingEvents Then Me.Project.FireLayersDrawn(Me, G)

    End Sub

    ''' <summary>
    ''' Low-quality screen render with the drawing events fired.
    ''' </summary>
    Public Sub DrawPreview(ByVal G As Graphics)
        Me.Draw(G, True, False)
    End Sub

#End Region

#Region " Copying & Transform "

    ''' <summary>
    ''' Renders a full-size copy and resamples it to newSize, stretching it without keeping the
    ''' aspect ratio; the caller owns the returned bitmap.
    ''' </summary>
    Public Function CreateThumbnail(ByVal newSize As Size) As Bitmap
        Dim OriginalBitmap As Bitmap = Me.CreateCopy()
        Dim ThumbnailBitmap As New Bitmap(OriginalBitmap, newSize.Width, newSize.Height)
        OriginalBitmap.Dispose()
        Return ThumbnailBitmap
    End Function

    Public Function CreateCopy() As Bitmap
        ' Rendering happens at 1:1 and the saved view matrix and scaled size are put back afterwards.
        Dim OriginalTransform As Drawing2D.Matrix = Me.Transformed.Clone()
        Dim OriginalScaledSize As Size = Me._ScaledSize
        Me.ScaleTransform(1, 1)

        ' The bitmap takes the unscaled page size, which in Image style is the image's size.
        Dim Bitmap As New Bitmap(Me.Size.Width, Me.Size.Height)
        Dim G As Graphics = Graphics.FromImage(Bitmap)

        ' Renders without drawing events and at high quality, passing the Bitmap destination to
        ' each layer's Render.
        Me.Draw(G, False, True, Layer.RenderDestinations.Bitmap)
        G.Dispose()

        ' Transform reapplies the saved matrix to every layer but does not touch ScaledSize, which
        ' is why ScaledSize is restored directly below.
        Me.Transform(OriginalTransform)
        Me._ScaledSize = OriginalScaledSize

        Return Bitmap
    End Function

    ''' <summary>
    ''' Stores the matrix by reference and hands the same object to every layer's SetViewTransform;
    ''' ScaledSize is left as it was.
    ''' </summary>
    Public Sub Transform(ByVal Matrix As Drawing2D.Matrix)
        Me.Transformed = Matrix
        For A As Integer = 0 To Me.Layers.Count - 1
            Me.Layers.Item(A).SetViewTransform(Matrix)
        Next
    End Sub

    Public Function ScaleTransform(ByVal scaleX As Single, ByVal scaleY As Single) As Drawing2D.Matrix
        Dim M As New Drawing2D.Matrix()
        M.Scale(scaleX, scaleY)
        Me.Transform(M)

        ' The scale factors multiply the nominal Size: 640x480 at 0.5 and 0.5 gives a ScaledSize
        ' of 320x240, with non-integer products rounded to whole pixels.
        Me._ScaledSize = New Size(Me.Size.Width * scaleX, Me.Size.Height * scaleY)

        Return M
    End Function

    ''' <summary>
    ''' Fits the page inside ScaleWithin without enlarging it. For a 640x480 page and 320x480
    ''' bounds, the first factors are X = 480/480 = 1 and Y = 320/640 = 0.5, and neither is capped;
    ''' 640*1 exceeds 320, so X becomes 0.5, while 480*0.5 = 240 fits, giving a 0.5 by 0.5 scale.
    ''' </summary>
    Public Function ScaleToFit(ByVal ScaleWithin As Size) As Drawing2D.Matrix
        Dim ScaleAmount As New PointF(ScaleWithin.Height / Me.Size.Height, _
                                      ScaleWithin.Width / Me.Size.Width)
        If ScaleAmount.X > 1 Then ScaleAmount.X = 1
        If ScaleAmount.Y > 1 Then ScaleAmount.Y = 1
        If Me.Size.Width * ScaleAmount.X > ScaleWithin.Width Then ScaleAmount.X = ScaleWithin.Width / Me.Size.Width
        If Me.Size.Height * ScaleAmount.Y > ScaleWithin.Height Then ScaleAmount.Y = ScaleWithin.Height / Me.Size.Height

        Return Me.ScaleTransform(ScaleAmount.X, ScaleAmount.Y)
    End Function

    ''' <summary>
    ''' Uniform scale taken from width alone: 320 on a 640-wide page gives 0.5 on both axes, so the
    ''' height follows in proportion.
    ''' </summary>
    Public Function ScaleToWidth(ByVal Width As Integer) As Drawing2D.Matrix
        Dim ScaleAmount As New PointF(Width / Me.Size.Width, Width / Me.Size.Width)
        Return Me.ScaleTransform(ScaleAmount.X, ScaleAmount.Y)
    End Function

    ''' <summary>
    ''' Uses an independent factor for each axis, so the page is stretched to exactly newSize.
    ''' </summary>
    Public Function ScaleToSize(ByVal newSize As Size) As Drawing2D.Matrix
        Dim ScaleAmount As New PointF(newSize.Width / Me.Size.Width, newSize.Height / Me.Size.Height)
        Return Me.ScaleTransform(ScaleAmount.X, ScaleAmount.Y)
    End Function

#End Region

#Region " Layer Mgmt "

    ''' <summary>
    ''' Returns the first layer in list order whose HitTest accepts the point; Nothing entries are
    ''' skipped, and any exception during the search yields Nothing, just as a miss does.
    ''' </summary>
    Public Function LayerFromPoint(ByVal Test As Point) As Layer
        Try
            For A As Integer = 0 To Me.Layers.Count - 1
                If Not Me.Layers.Item(A) Is Nothing AndAlso Me.Layers.Item(A).HitTest(Test) Then Return Me.Layers.Item(A)
            Next
        Catch
        End Try
        Return Nothing
    End Function

#End Region

#Region " Serialization & Disposal "

    ''' <summary>
    ''' These keys must match the ones read by the private constructor; ScaledSize, Transformed and
    ''' the wide-selection flag are not stored.
    ''' </summary>
    Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Project", Me._Project, GetType(Project))
        info.AddValue("Layers", Me._Layers, GetType(Layers))
        info.AddValue("Background Style", Me._BackgroundStyle, GetType(BackgroundStyles))
        info.AddValue("Background Image", Me._BackgroundImage, GetType(Bitmap))
        info.AddValue("Size", Me._Size, GetType(Size))
        info.AddValue("Background Color", Me._BackgroundColor, GetType(Color))
        info.AddValue("Name", Me._Name, GetType(String))
        info.AddValue("Name MultiInput", Me._NameMultiInput, GetType(WorkspaceNameMultiInput))
    End Sub

    ''' <summary>
    ''' Empty; Workspaces.Dispose calls it for each page.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose

    End Sub

#End Region

End Class

<Serializable()> _
Public NotInheritable Class Workspaces
    Inherits ArrayList
    Implements IDisposable

#Region " Construct "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Besides listing the workspace, gives it its own noteboard in the project's notebook, holding
    ''' one page titled "Untitled Note"; the workspace must already have a Project. The workspace is
    ''' listed first, so a failure in the notebook step leaves it in the list.
    ''' </summary>
    Public Overloads Function Add(ByVal Workspace As Workspace) As Integer
        Dim Index As Integer = MyBase.Add(Workspace)

        Dim NewNoteboard As New Noteboard()
        Dim NewNotepage As New Notepage()

        NewNoteboard.AssociateWithWorkspace = Workspace
        NewNotepage.Name.Text = "Untitled Note"
        NewNoteboard.Pages.Add(NewNotepage)
        Workspace.Project.Notebook.Noteboards.Add(NewNoteboard)

        Return Index
    End Function

    ''' <summary>
    ''' Any failure, such as an index out of range, returns Nothing instead of throwing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As Workspace
        Get
            Try
                Return CType(MyBase.Item(Index), Workspace)
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive match on Name, including derived names such as "Workspace 2"; returns
    ''' Nothing when no workspace matches.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As Workspace
        Get
            For A As Integer = 0 To Me.Count - 1
                If Me.Item(A).Name.ToLower() = Name.ToLower() Then Return Me.Item(A)
            Next
        End Get
    End Property

    ''' <summary>
    ''' Later workspaces shift down one index, so their derived names are renumbered.
    ''' </summary>
    Public Overloads Sub Remove(ByVal Workspace As Workspace)
        MyBase.Remove(Workspace)
    End Sub

#End Region

#Region " Disposing "

    ''' <summary>
    ''' Calls Dispose on each workspace in index order.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For i As Integer = 0 To Count - 1
            Item(i).Dispose()
        Next
    End Sub

#End Region

End Class
