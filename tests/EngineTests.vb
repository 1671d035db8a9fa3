Imports System.IO
Imports System.Linq
Imports System.Runtime.Serialization
Imports SolreTix.Drawing
Imports SolreTix.Drawing.TIFF

''' <summary>A layer as an add-on supplies one: a filled box.</summary>
<Serializable()> Public Class EngineBoxLayer : Inherits Layer
    ''' <summary>
    ''' The filled rectangle, in workspace coordinates; it serves as bounds, measure and hit area
    ''' too.
    ''' </summary>
    Public Box As Rectangle
    ''' <summary>
    ''' When set, Render throws. It is not serialized, so a loaded layer never fails.
    ''' </summary>
    Public Fails As Boolean
    Public Sub New(ByVal Workspace As Workspace, ByVal Box As Rectangle)
        MyBase.New(Workspace)
        Me.Box = Box
    End Sub
    ''' <summary>
    ''' Deserialization constructor: the base restores its own state first, then the box is read
    ''' back under the key GetObjectData wrote.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        Box = CType(info.GetValue("Box", GetType(Rectangle)), Rectangle)
    End Sub
    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("Box", Box)
    End Sub
    Public Overrides Sub Render(ByVal G As Graphics, ByVal Destination As RenderDestinations)
        If Fails Then Throw New InvalidOperationException()
        G.FillRectangle(Brushes.Red, Box)
    End Sub
    Public Overrides ReadOnly Property HitTest(ByVal Test As Point) As Boolean
        Get
            ' A point hits only if it lies inside the box.
            Return Box.Contains(Test)
        End Get
    End Property
    Public Overrides ReadOnly Property LassoHitTest(ByVal Points() As Point) As Boolean
        Get
            ' A lasso never selects this layer.
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property Bounds() As Rectangle
        Get
            Return Box
        End Get
    End Property
    Public Overrides ReadOnly Property Measure() As Rectangle
        Get
            Return Box
        End Get
    End Property
    ''' <summary>
    ''' The transforms are only stored in the base fields and read back by the getters.
    ''' </summary>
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

''' <summary>A tool as an add-on supplies one: it puts a box layer on a workspace.</summary>
Public Class EngineBoxTool : Inherits DrawingTool
    Public Sub New(ByVal Project As Project)
        MyBase.New(Project)
    End Sub
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Box Tool"
        End Get
    End Property
    Public Overrides ReadOnly Property Description() As String
        Get
            Return "Draws a box."
        End Get
    End Property
    Public Overrides ReadOnly Property Cursor() As Cursor
        Get
            Return Cursors.Cross
        End Get
    End Property
    ''' <summary>
    ''' CreateLayer registers the new layer with its workspace; the layer counts in the drawing
    ''' tests depend on it.
    ''' </summary>
    Public Function Draw(ByVal Workspace As Workspace, ByVal Box As Rectangle) As EngineBoxLayer
        Dim Layer As New EngineBoxLayer(Workspace, Box)
        CreateLayer(Layer)
        Return Layer
    End Function
End Class

''' <summary>A tool type the library cannot create: it has no constructor taking a Project.</summary>
Public Class EngineToolWithoutProject : Inherits EngineBoxTool
    ''' <summary>
    ''' Only a parameterless constructor exists, so the library's loader cannot create this tool
    ''' from a Project and reports the add-on as failed.
    ''' </summary>
    Public Sub New()
        MyBase.New(Nothing)
    End Sub
End Class

''' <summary>The add-on's provider: a good tool, then one that cannot be created.</summary>
Public Class EngineAddon : Implements IAddonProvider
    Public ReadOnly Property Name() As String Implements IAddonProvider.Name
        Get
            Return "Engine tests"
        End Get
    End Property
    Public ReadOnly Property Description() As String Implements IAddonProvider.Description
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property ToolboxItems() As Type() Implements IAddonProvider.ToolboxItems
        Get
            ' The good tool comes first, so it is registered before the second type fails.
            Return New Type() {GetType(EngineBoxTool), GetType(EngineToolWithoutProject)}
        End Get
    End Property
End Class

Public Class EngineTests

    ''' <summary>
    ''' Each call makes a fresh folder, so the returned file name never clashes with another test's.
    ''' </summary>
    Private Shared Function TempFile(ByVal Name As String) As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "enginetests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Path.Combine(Folder, Name)
    End Function

    ''' <summary>
    ''' Checks adding, navigating, moving, renaming and removing workspaces through the Artist, and
    ''' the note each new workspace gets.
    ''' </summary>
    <Fact>
    Public Sub WorkspacesThroughTheArtist()
        Dim A As New Artist()
        For i As Integer = 1 To 3 : A.AddWorkspace() : Next
        Dim W As Workspace() = CType(A.Project.Workspaces.ToArray(GetType(Workspace)), Workspace())
        Assert.Equal({"Workspace 1", "Workspace 2", "Workspace 3"}, W.Select(Function(x) x.Name).ToArray())
        Assert.Equal("1 of 3", A.WorkspacePosition)
        For Each x As Workspace In W
            Dim Board As Noteboard = A.Project.Notebook.Noteboards(x)
            Assert.Equal(1, Board.Pages.Count)
            ' Each new workspace gets a noteboard with a single note named "Untitled Note".
            Assert.Equal("Untitled Note", Board.Pages(0).Name.Text)
        Next

        ' Already at the first workspace, moving back does not wrap and stays at index 0.
        A.PreviousWorkspace()
        Assert.Equal(0, A.Project.SelectedWorkspaceIndex)
        ' Three steps forward from index 0 stop at the last workspace, so the position reads "3 of
        ' 3".
        For i As Integer = 1 To 3 : A.NextWorkspace() : Next
        Assert.Equal("3 of 3", A.WorkspacePosition)
        A.MoveWorkspaceLeft()
        ' Moving left swaps the selected workspace with its left neighbour, and it stays selected.
        Assert.Same(W(2), A.Project.Workspaces(1))
        Assert.Same(W(2), A.Project.SelectedWorkspace)
        A.MoveWorkspaceRight()
        Assert.Same(W(2), A.Project.Workspaces(2))
        Assert.Same(W(2), A.Project.SelectedWorkspace)

        ' Names are matched without regard to case.
        A.Project.SelectWorkspace("WORKSPACE 2")
        Assert.Same(W(1), A.Project.SelectedWorkspace)

        Dim Renamed As Workspace = Nothing
        AddHandler A.Project.WorkspaceNameChanged, Sub(x) Renamed = x
        W(0).Name = "Cover"
        Assert.Same(W(0), Renamed)
        ' Names must be unique regardless of case, against names set by the user and default names
        ' alike.
        Assert.Throws(Of DuplicateWorkspaceNameException)(Sub() W(1).Name = "cOVER")
        Assert.Throws(Of DuplicateWorkspaceNameException)(Sub() W(1).Name = "workspace 3")
        ' A rejected rename leaves the old name in place.
        Assert.Equal("Workspace 2", W(1).Name)

        ' RemoveWorkspace removes the selected workspace (W(1), picked by name above), and
        ' selection falls to W(0).
        A.RemoveWorkspace()
        Assert.Equal(2, A.Project.Workspaces.Count)
        Assert.DoesNotContain(W(1), A.Project.Workspaces.Cast(Of Workspace))
        Assert.Same(W(0), A.Project.SelectedWorkspace)
    End Sub

    ''' <summary>
    ''' Saves a project with a renamed, coloured, resized, lined workspace, an add-on layer and a
    ''' note, then opens it from bytes and from the file on two other artists.
    ''' </summary>
    <Fact>
    Public Sub SaveProjectThenOpenItOnAnotherArtist()
        Dim A As New Artist()
        A.Project.Name = "Sketch"
        A.AddWorkspace() : A.AddWorkspace()
        Dim W0 As Workspace = A.Project.Workspaces(0), W1 As Workspace = A.Project.Workspaces(1)
        W0.Name = "Cover"
        W0.BackgroundColor = Color.Blue
        W1.Size = New Size(200, 100)
        W1.BackgroundStyle = Workspace.BackgroundStyles.Lined
        Call New EngineBoxTool(A.Project).Draw(W1, New Rectangle(10, 20, 30, 40))
        A.Project.Notebook.Noteboards(W1).Pages(0).Name.Text = "Idea"
        A.Project.Dirty = True
        Dim Saved As Boolean
        AddHandler A.Project.ProjectSaved, Sub() Saved = True

        Dim File As String = TempFile("sketch.tif")
        A.SaveProject(File)
        Assert.True(Saved)
        ' Saving clears Dirty, raises ProjectSaved and records the file name.
        Assert.False(A.Project.Dirty)
        Assert.Equal(File, A.Project.Filename)

        Dim Bytes As Byte() = IO.File.ReadAllBytes(File)
        ' The box layer's add-on must be loaded first: no other assembly is looked up by name.
        Assert.Throws(Of SavedProjectDependencyNotFoundException)(Sub() Call New Artist().OpenProject(Bytes))
        Dim B As New Artist(), C As New Artist()
        ' Both artists are told about the layer's assembly before opening.
        B.Addons.Add(GetType(EngineBoxLayer).Assembly) : C.Addons.Add(GetType(EngineBoxLayer).Assembly)
        C.OpenProject(Bytes)
        B.OpenProject(File)
        ' Opening from the path does not change the file.
        Assert.Equal(Bytes.Length, New FileInfo(File).Length)
        For Each P As Project In {B.Project, C.Project}
            Assert.Equal("Sketch", P.Name)
            Assert.Equal(2, P.Workspaces.Count)
            Dim R0 As Workspace = P.Workspaces(0), R1 As Workspace = P.Workspaces(1)
            Assert.Equal("Cover", R0.Name)
            Assert.Equal(Color.Blue.ToArgb(), R0.BackgroundColor.ToArgb())
            Assert.Equal("Workspace 2", R1.Name)
            Assert.Equal(New Size(200, 100), R1.Size)
            Assert.Equal(Workspace.BackgroundStyles.Lined, R1.BackgroundStyle)
            Dim L As EngineBoxLayer = Assert.IsType(Of EngineBoxLayer)(Assert.Single(R1.Layers.Cast(Of Layer)))
            Assert.Equal(New Rectangle(10, 20, 30, 40), L.Box)
            Assert.Same(R1, L.Workspace)
            ' After loading, each layer points back to its workspace and each workspace to its
            ' project.
            Assert.Same(P, R1.Project)
            Assert.Equal("Idea", P.Notebook.Noteboards(R1).Pages(0).Name.Text)
        Next
        ' Opening from a path sets Filename; C opened bytes, so only B is checked.
        Assert.Equal(File, B.Project.Filename)
    End Sub

    ''' <summary>
    ''' Checks that opening fails on a TIFF without project data, on bytes that are not a TIFF, and
    ''' on a project whose add-on assembly is not loaded.
    ''' </summary>
    <Fact>
    Public Sub OpenRefusesWhatIsNotAProjectOrLacksItsAddon()
        Dim A As New Artist()
        Dim Plain As New MemoryStream
        Using B As New Bitmap(4, 4)
            B.Save(Plain, Imaging.ImageFormat.Tiff)
        End Using
        Assert.Throws(Of TIFFImageLacksSerializedProjectMetadataException)(Sub() A.OpenProject(Plain.ToArray()))
        Assert.ThrowsAny(Of Exception)(Sub() A.OpenProject(Text.Encoding.ASCII.GetBytes("not a TIFF image at all")))

        A.AddWorkspace()
        Call New EngineBoxTool(A.Project).Draw(A.Project.Workspaces(0), New Rectangle(1, 1, 2, 2))
        Dim File As String = TempFile("addon.tif")
        A.SaveProject(File)
        ' The same file as saved by an add-on this process does not have.
        Dim Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)
        ' Latin-1 maps each byte to one character and back, so this is a byte-level replace.
        ' "Tests" and "Testz" have the same length, so no offsets in the file move.
        Dim Data As Byte() = Latin1.GetBytes(Latin1.GetString(IO.File.ReadAllBytes(File)).Replace("Tests, Version", "Testz, Version"))
        Dim Missing = Assert.Throws(Of SavedProjectDependencyNotFoundException)(Sub() Call New Artist().OpenProject(Data))
        ' Info names the missing assembly signature in quotes.
        Assert.Contains("'Testz, Version=", Missing.Info)
    End Sub

    ''' <summary>
    ''' Checks that copies draw the background, then the layers, for solid, lined and image
    ''' backgrounds.
    ''' </summary>
    <Fact>
    Public Sub DrawPaintsBackgroundThenLayers()
        Dim A As New Artist()
        A.AddWorkspace()
        Dim W As Workspace = A.Project.Workspaces(0)
        W.BackgroundColor = Color.Blue
        Dim Tool As New EngineBoxTool(A.Project)
        ' The first layer throws when rendered, yet the later asserts show the second still draws,
        ' so one failing layer does not stop the rest.
        Tool.Draw(W, New Rectangle(0, 0, 50, 50)).Fails = True
        Tool.Draw(W, New Rectangle(10, 10, 20, 20))
        Assert.Equal(2, W.Layers.Count)
        Using Copy As Bitmap = W.CreateCopy(), Thumbnail As Bitmap = W.CreateThumbnail(New Size(64, 48))
            Assert.Equal(New Size(640, 480), Copy.Size)
            Assert.Equal(New Size(64, 48), Thumbnail.Size)
            ' (100,30) lies outside both boxes, so it shows the background colour.
            Assert.Equal(Color.Blue.ToArgb(), Copy.GetPixel(100, 30).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), Copy.GetPixel(15, 15).ToArgb())
        End Using

        W.BackgroundStyle = Workspace.BackgroundStyles.Lined
        Using Copy As Bitmap = W.CreateCopy()
            Dim Ruled As Integer() = Enumerable.Range(0, 480).Where(Function(y) Copy.GetPixel(100, y).ToArgb() <> Color.Blue.ToArgb()).ToArray()
            Assert.Equal(Enumerable.Range(1, 15).Select(Function(n) n * 30).ToArray(), Ruled)
            Assert.Equal(Color.Red.ToArgb(), Copy.GetPixel(15, 15).ToArgb())
        End Using

        Dim Picture As New Bitmap(100, 50)
        Using G As Graphics = Graphics.FromImage(Picture)
            G.Clear(Color.Green)
        End Using
        W.BackgroundImage = Picture
        Assert.Equal(Workspace.BackgroundStyles.Image, W.BackgroundStyle)
        Using Copy As Bitmap = W.CreateCopy()
            ' With a background image the copy takes the image's size, 100x50, not the workspace's
            ' 640x480.
            Assert.Equal(New Size(100, 50), Copy.Size)
            Assert.Equal(Color.Green.ToArgb(), Copy.GetPixel(90, 40).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), Copy.GetPixel(15, 15).ToArgb())
        End Using
        ' Without its image the page is plain again.
        W.BackgroundImage = Nothing
        Assert.Equal(Workspace.BackgroundStyles.SolidColor, W.BackgroundStyle)
        ' Clearing the image restores the 640x480 size.
        Assert.Equal(New Size(640, 480), W.Size)
    End Sub

    ''' <summary>
    ''' Checks the scale matrices the workspace computes, hit testing between layers, and the
    ''' selection change events.
    ''' </summary>
    <Fact>
    Public Sub ScalesHitsAndSelection()
        Dim A As New Artist()
        A.AddWorkspace()
        Dim W As Workspace = A.Project.Workspaces(0)
        ' Fit takes the smaller ratio: 320/640 = 0.5 against 480/480 = 1, so 0.5 on both axes.
        Assert.Equal({0.5F, 0, 0, 0.5F, 0, 0}, W.ScaleToFit(New Size(320, 480)).Elements)
        Assert.Equal(New Size(320, 240), W.ScaledSize)
        ' 1280x960 would allow 2, but the result is 1, so fitting never enlarges.
        Assert.Equal({1.0F, 0, 0, 1.0F, 0, 0}, W.ScaleToFit(New Size(1280, 960)).Elements)
        Assert.Equal({0.25F, 0, 0, 0.25F, 0, 0}, W.ScaleToWidth(160).Elements)
        ' ScaleToSize scales each axis on its own: 320/640 = 0.5 and 120/480 = 0.25.
        Assert.Equal({0.5F, 0, 0, 0.25F, 0, 0}, W.ScaleToSize(New Size(320, 120)).Elements)
        ' A copy is drawn at 1:1 and leaves the view as it was.
        W.CreateCopy().Dispose()
        Assert.Equal(New Size(320, 120), W.ScaledSize)

        Dim Tool As New EngineBoxTool(A.Project)
        Dim Under As EngineBoxLayer = Tool.Draw(W, New Rectangle(0, 0, 50, 50))
        Dim Over As EngineBoxLayer = Tool.Draw(W, New Rectangle(10, 10, 20, 20))
        ' (15,15) lies inside both boxes, and the layer drawn first is returned.
        Assert.Same(Under, W.LayerFromPoint(New Point(15, 15)))
        Assert.Null(W.LayerFromPoint(New Point(60, 60)))

        Dim Changes As Integer
        AddHandler A.Project.LayerSelectionChanged, Sub() Changes += 1
        Under.Selected = True : Over.Selected = True
        Assert.Equal(2, Changes)
        Assert.True(W.AnythingSelected)
        W.DeselectAll()
        ' DeselectAll raises a single LayerSelectionChanged for both layers.
        Assert.Equal(3, Changes)
        Assert.False(W.AnythingSelected)
    End Sub

    ''' <summary>
    ''' Copies this test assembly into a folder as an add-on, loads it, and checks which tools load,
    ''' the notice for the one that fails, and tool switching.
    ''' </summary>
    <Fact>
    Public Sub LoadToolsFromAnAddonFolder()
        Dim Folder As String = Path.GetDirectoryName(TempFile("x"))
        IO.File.Copy(GetType(EngineTests).Assembly.Location, Path.Combine(Folder, "EngineAddon.dll"))
        Dim S As New Surface()
        Dim A As Artist = S.Artist
        Dim Shown As String = Nothing
        Modal.Answer(Sub(f)
                         Shown = f.Controls.Find("labelTitle", True)(0).Text
                         Modal.ClickButton(f, "OK")
                     End Sub)
        A.LoadTools(Folder)
        ' The provider's second tool has no constructor taking a Project.
        Assert.Equal("An add-on failed to load.", Shown)
        Dim Tool As ToolboxItem = Assert.Single(A.ToolboxItems.Cast(Of ToolboxItem))
        ' Toolbox items are found by name without regard to case.
        Assert.Same(Tool, A.ToolboxItems.Item("BOX tool"))
        Assert.Same(A.Project, Tool.Project)

        Dim Before As New EngineBoxTool(A.Project)
        A.Project.Tool = Before
        A.Project.Tool = Tool
        ' Setting a new Project.Tool deactivates the previous one; the surface then shows the
        ' active tool's cursor.
        Assert.Equal(ToolboxItem.States.Inactive, Before.State)
        Assert.Equal(ToolboxItem.States.Active, Tool.State)
        Assert.Same(Cursors.Cross, S.Cursor)
    End Sub

    <Fact>
    Public Sub InkConvertAndRoundedRectangle()
        ' At 96 dpi, 1000 × 96 / 2540 = 37.8 rounds to 38, and 2540 is exactly one inch, 96 px.
        Assert.Equal(New Point(38, 96), InkConvert.InkSpaceToPixel(New Point(1000, 2540)))
        ' With 192 dpi across, 1000 × 192 / 2540 = 75.6 rounds to 76; Y still uses 96.
        Assert.Equal(New Point(76, 96), InkConvert.InkSpaceToPixel(New Point(1000, 2540), New Point(192, 96)))
        Assert.Equal(New Rectangle(38, 0, 96, 38), InkConvert.InkSpaceToPixel(New Rectangle(1000, 0, 2540, 1000)))
        ' 23,000,000 × 96 = 2,208,000,000, which exceeds Int32.MaxValue, so the conversion
        ' overflows rather than wrapping.
        Assert.Throws(Of OverflowException)(Sub() InkConvert.InkSpaceToPixel(New Point(23000000, 0)))
        ' 10 × 2540 / 96 = 264.6 rounds to 265.
        Assert.Equal(New Point(265, 2540), InkConvert.PixelToInkSpace(New Point(10, 96)))
        Assert.Equal(New Rectangle(2540, 0, 265, 1270), InkConvert.PixelToInkSpace(New Rectangle(96, 0, 10, 48)))
        Dim Points As Point() = {New Point(96, 48)}
        ' The array is converted in place and the same array is returned.
        Assert.Same(Points, InkConvert.PixelToInkSpace(Points))
        Assert.Equal(New Point(2540, 1270), Points(0))

        Using Rounded As Drawing2D.GraphicsPath = DrawingEffects.CreateRoundedRectangle(New Rectangle(10, 20, 100, 50), 10)
            Assert.Equal(New Rectangle(10, 20, 100, 50), Rectangle.Round(Rounded.GetBounds()))
            ' Points just inside the corners of the bounding box fall outside the 10-radius arcs.
            Assert.False(Rounded.IsVisible(11, 21))
            Assert.False(Rounded.IsVisible(108, 68))
            Assert.True(Rounded.IsVisible(60, 45))
            Assert.True(Rounded.IsVisible(11, 45))
            ' The figure is closed, so its outline has the left edge too.
            Assert.NotEqual(0, Rounded.PathTypes.Last() And &H80)
        End Using
    End Sub

    ' TIFF: one IFD at 8 holding one entry (tag 10252), 26 bytes in all
    Private Shared Function Parse(ByVal Identifier As Short, ByVal Count As Integer, ByVal ValueOffset As Integer, ByVal NextIFD As Integer, Optional ByVal Type As Short = 7) As TIFFParser
        Dim MS As New MemoryStream
        Dim W As New BinaryWriter(MS)
        ' Little-endian "II" marker, the identifier under test (42 is TIFF's), then the first IFD
        ' at offset 8.
        W.Write(CShort(&H4949)) : W.Write(Identifier) : W.Write(8)
        ' One entry: tag, type (7 by default, one byte per value), count and value offset. This
        ' ends at byte 22, and the next-IFD offset brings the data to 26 bytes.
        W.Write(CShort(1)) : W.Write(CShort(10252)) : W.Write(Type) : W.Write(Count) : W.Write(ValueOffset)
        W.Write(NextIFD)
        Return New TIFFParser(New BinaryReader(MS))
    End Function

    <Fact>
    Public Sub TIFF_ParserRejectsBadIdentifierOutsideValueAndLoop_AndSizesValuesByType()
        ' An identifier other than 42 is rejected when the parser is created.
        Assert.Throws(Of Exception)(Sub() Parse(43, 4, 0, 0))
        ' Six one-byte values at offset 20 end exactly at byte 26, so they are read.
        Dim Good As TIFFParser.IFDEntry = Assert.Single(Parse(42, 6, 20, 0).ReadIFDEntries())
        Assert.Equal(6, Good.DirectoryEntries(0).Value.Length)
        ' Seven bytes from offset 20 would run to 27, past the end, so the entry is rejected.
        Assert.Throws(Of Exception)(Sub() Parse(42, 7, 20, 0).ReadIFDEntries())
        ' Two bytes fit inline in the entry, but the next-IFD offset 8 points back at this IFD,
        ' and the loop is rejected.
        Assert.Throws(Of Exception)(Sub() Parse(42, 2, 0, 8).ReadIFDEntries())
        ' Three shorts take 6 bytes: they lie at the offset, and are written there whole.
        Assert.Equal(6, Parse(42, 3, 20, 0, 3).ReadIFDEntries()(0).DirectoryEntries(0).Value.Length)
        Dim MS As New MemoryStream
        Dim Shorts As New TIFFParser.DirectoryEntry(300, TIFFParser.IFDTypes.Short, New Byte() {1, 0, 2, 0, 3, 0}, 3)
        Shorts.Write(MS, 0) : Shorts.WriteValue(MS)
        MS.Position = 0
        ' The entry written and then read back from the stream gives the same six value bytes.
        Assert.Equal(New Byte() {1, 0, 2, 0, 3, 0}, TIFFParser.DirectoryEntry.FromStream(MS).Value)
    End Sub

End Class
