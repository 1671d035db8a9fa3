Option Strict On

Imports System.Text
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.StylusInput
Imports Microsoft.StylusInput.PluginData
Imports SolreTix.Drawing.TIFF
''' <summary>
''' Ties a drawing surface, its workspaces and notebook, and a real-time stylus into one document.
''' Stylus input is turned into mouse-style events, and surface paints draw the selected workspace.
''' The project saves as a multi-page TIFF with its own serialized data spliced in under a private
''' tag, and opening deserializes that data back into this same instance through a helper class.
''' </summary>
<Serializable()> _
Public NotInheritable Class Project
    Implements ISerializable, IDisposable, IStylusAsyncPlugin

#Region " Class Constants "

    ''' <summary>
    ''' TIFF tag number that Save(Filename) splices the serialized project under and that Open looks
    ''' for among the directory entries.
    ''' </summary>
    Private Const ProjectTIFFTagID As Integer = 10252

#End Region

    ''' <summary>
    ''' The stylus is attached to the surface, and the True argument also routes mouse input through
    ''' it. The project is added as an async plugin before the stylus is enabled, so no data arrives
    ''' before a handler is in place. Dispose undoes both steps in reverse.
    ''' </summary>
    Public Sub New(ByVal Surface As SolreTix.Drawing.Surface)
        _Surface = Surface
        _Notebook = New Notebook
        _Stylus = New RealTimeStylus(Surface, True)
        Me.Stylus.AsyncPluginCollection.Add(Me)
        Me.Stylus.Enabled = True
    End Sub

#Region " Private Instance Fields "
    ''' <summary>
    ''' WithEvents lets SurfacePaint handle the surface's Paint event. Clearing this field in
    ''' Dispose also turns Refresh, Invalidate and Cursor into no-ops.
    ''' </summary>
    Private WithEvents _Surface As Surface
    Private _Workspaces As New Workspaces
    ''' <summary>
    ''' Zero-based index into Workspaces. Only the property setter raises SelectedWorkspaceChanged
    ''' and repaints.
    ''' </summary>
    Private _SelectedWorkspaceIndex As Integer
    Private _Tool As ToolboxItem
    Private _Dirty As Boolean
    Private _Name As String = "Untitled"
    Private _Filename As String
    Private _Stylus As RealTimeStylus
    Private _Notebook As Notebook
    ''' <summary>
    ''' Set by Refresh or Invalidate and read by SurfacePaint, which clears it after one paint, so a
    ''' preview request affects a single paint only.
    ''' </summary>
    Private RedrawPreview As Boolean
#End Region

#Region " Public Properties "

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Notebook() As Notebook
        Get
            Return _Notebook
        End Get
        Set(ByVal Value As Notebook)
            _Notebook = Value
        End Set
    End Property

    Public Property Workspaces() As Workspaces
        Get
            Return _Workspaces
        End Get
        Set(ByVal Value As Workspaces)
            _Workspaces = Value
        End Set
    End Property

    Public ReadOnly Property Filename() As String
        Get
            Return _Filename
        End Get
    End Property

    Public ReadOnly Property Stylus() As RealTimeStylus
        Get
            Return _Stylus
        End Get
    End Property

    Public Property Dirty() As Boolean
        Get
            Return _Dirty
        End Get
        Set(ByVal Value As Boolean)
            _Dirty = Value
        End Set
    End Property

    Public Property Tool() As ToolboxItem
        Get
            Return _Tool
        End Get
        Set(ByVal Value As ToolboxItem)
            ' The previous tool is deactivated first. Value must not be Nothing, because its State
            ' and Cursor are read next. The surface cursor follows the new tool.
            If Not _Tool Is Nothing Then _Tool.State = ToolboxItem.States.Inactive
            _Tool = Value
            _Tool.State = ToolboxItem.States.Active
            Me.Cursor = Value.Cursor
        End Set
    End Property

    Public ReadOnly Property Surface() As Surface
        Get
            Return _Surface
        End Get
    End Property

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Looked up on every read from the current index, so it always reflects the latest
    ''' SelectedWorkspaceIndex.
    ''' </summary>
    Public ReadOnly Property SelectedWorkspace() As Workspace
        Get
            Return Me.Workspaces.Item(SelectedWorkspaceIndex)
        End Get
    End Property

    Public Property SelectedWorkspaceIndex() As Integer
        Get
            Return _SelectedWorkspaceIndex
        End Get
        Set(ByVal Value As Integer)
            ' The event is raised only when the new index yields a workspace, but the surface is
            ' refreshed in either case.
            _SelectedWorkspaceIndex = Value
            If Not SelectedWorkspace Is Nothing Then RaiseEvent SelectedWorkspaceChanged()
            Refresh()
        End Set
    End Property

    Public Sub SelectWorkspace(ByVal Name As String)
        ' Resolves the name to a workspace and then to its index, so the setter's event and
        ' repaint apply.
        SelectedWorkspaceIndex = Me.Workspaces.IndexOf(Me.Workspaces.Item(Name))
    End Sub

    ''' <summary>
    ''' The file is a multi-page TIFF with one frame per workspace. The bytes from Save() are
    ''' spliced in under ProjectTIFFTagID, so ordinary image viewers can show the pages while Open
    ''' can recover the full project. Dirty is cleared and the filename is stored only after the
    ''' file is written.
    ''' </summary>
    Public Sub Save(ByVal Filename As String)
        Dim ProjectData As Byte() = Save()

        Dim MS As New MemoryStream
        Dim TIFFFormat As ImageFormat = ImageFormat.Tiff
        ' The first workspace's copy becomes the frame container that every later page is added
        ' to. At least one workspace must exist.
        Dim FirstImageBitmap As Bitmap = Workspaces(0).CreateCopy
        'Next, loop through the workspaces, saving first the first image.

        Dim bmEncoder As ImageCodecInfo
        ' Finds the TIFF encoder by comparing its format GUID with ImageFormat.Tiff.
        For Each bmEncoder In ImageCodecInfo.GetImageEncoders
            If bmEncoder.FormatID.ToString = TIFFFormat.Guid.ToString Then Exit For
        Next
        For x As Integer = 0 To Workspaces.Count - 1
            'Then, for each additional page beyond that, we need to use
            'the bmp.savetiff routine, signalling to the routine that it's
            'not the first image that we're dealing with
            Dim params As EncoderParameters
            ' The last page needs a second parameter slot for Flush. With 3 workspaces: x=0 gets
            ' MultiFrame, x=1 gets FrameDimensionPage, and x=2 gets FrameDimensionPage plus Flush.
            ' With 1 workspace, x=0 gets MultiFrame and Flush together.
            If Workspaces.Count = 1 Or x = Workspaces.Count - 1 Then
                params = New EncoderParameters(2)
                'indicates the last page
                params.Param(1) = New EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, EncoderValue.Flush)
            Else
                params = New EncoderParameters(1)
            End If
            ' The first frame is written with Save into the memory stream. Later frames go through
            ' SaveAdd on that same bitmap.
            If x = 0 Then
                'for the first page
                params.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, EncoderValue.MultiFrame)
                FirstImageBitmap.Save(MS, bmEncoder, params)
            Else
                params.Param(0) = New EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                Dim PageBitmap As Bitmap = Workspaces(x).CreateCopy
                Try
                    FirstImageBitmap.SaveAdd(PageBitmap, params)
                Catch ex As NotImplementedException
                    'Mono's GDI+ cannot add frames: the image keeps the first page only
                    Exit For
                Finally
                    PageBitmap.Dispose()
                End Try
            End If
        Next
        ' Disposed only after every frame has been added, since SaveAdd writes through it.
        FirstImageBitmap.Dispose()
        'After we're done saving our pages, splice the data into the first image

        Dim spliceStream As New TIFFSplicer(MS)

        ' Inserts the project bytes as a tag into the TIFF held in MS. The result is read back
        ' from the splicer's Data stream below.
        spliceStream.SpliceData(ProjectData, Project.ProjectTIFFTagID)

        ' FileMode.Create replaces any existing file of that name.
        Dim fs As New FileStream(Filename, FileMode.Create)
        DirectCast(spliceStream.Data.BaseStream, IO.MemoryStream).WriteTo(fs)
        fs.Close()

        Me.Dirty = False
        _Filename = Filename

        RaiseEvent ProjectSaved()
    End Sub

    ''' <summary>
    ''' Serializes this project to bytes. GetObjectData stores only Workspaces, Notebook and Name,
    ''' so the tool, Dirty flag, filename, surface and stylus are not part of the data.
    ''' </summary>
    Public Function Save() As Byte()
        Dim MS As New MemoryStream

        Dim Formatter As New BinaryFormatter
        With Formatter
            ' Passing Me as the context mirrors Open, where the helper reads the project from the
            ' context.
            .Context = New StreamingContext(StreamingContextStates.File, Me)
            .Serialize(MS, Me)
        End With

        ' MemoryStream.ToArray still returns the contents after Close.
        MS.Close()

        Return MS.ToArray
    End Function

    ''' <summary>
    ''' PropertyItem cannot be constructed directly, so one is borrowed from a 1×1 bitmap
    ''' round-tripped through TIFF, then given the requested ID and bytes.
    ''' </summary>
    Private Function CreateBitmapPropertyItem(ByVal ID As Integer, ByVal Value As Byte()) As PropertyItem
        Dim MS As New MemoryStream
        Dim Bm As New Bitmap(1, 1)
        Bm.Save(MS, ImageFormat.Tiff)

        Bm = DirectCast(Image.FromStream(MS), Bitmap)


        ' Takes the first property that the TIFF encoder wrote on the 1×1 image as the template to
        ' overwrite.
        Dim p As PropertyItem = Bm.PropertyItems(0)
        With p
            .Id = ID
            .Type = TIFFParser.IFDTypes.SLong
            ' Len is the byte count of Value. The type is set to SLong whatever the bytes hold.
            .Len = Value.Length
            .Value = Value
        End With

        Return p
    End Function
    ''' <summary>
    ''' The string is stored as ASCII bytes, so non-ASCII characters do not survive.
    ''' </summary>
    Public Function CreateBitmapPropertyItem(ByVal ID As Integer, ByVal Value As String) As PropertyItem
        Dim Buffer As Byte() = ASCIIEncoding.ASCII.GetBytes(Value)
        Return CreateBitmapPropertyItem(ID, Buffer)
    End Function

    ''' <summary>
    ''' Yields an item with the given ID and zero-length value.
    ''' </summary>
    Public Function CreateBitmapPropertyItem(ByVal ID As Integer) As PropertyItem
        Return Me.CreateBitmapPropertyItem(ID, New Byte() {})
    End Function

    ''' <summary>
    ''' Decides which type each serialized type name maps to while a project is opened. The lookup
    ''' runs through the framework core, the drawing assembly and the supplied add-ons, in that
    ''' order. If none gives a type, it throws SavedProjectDependencyNotFoundException.
    ''' </summary>
    Private Class OpenProjectSerializationBinder
        Inherits SerializationBinder
        Private Addons As Addons
        Public Sub New(ByVal Addons As Addons)
            Me.Addons = Addons
        End Sub

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As System.Type
            ' Type.GetType with the bare type name finds core-library types and types of the
            ' calling assembly.
            Dim ReturnType As System.Type = System.Type.GetType(typeName)
            ' Of the framework's own types a project holds values and collections only; others
            ' (delegates, identities, ...) could run code while they are read.
            If ReturnType IsNot Nothing AndAlso ReturnType.Assembly Is GetType(Object).Assembly AndAlso _
                Not (ReturnType.IsValueType OrElse ReturnType.Namespace Like "System.Collections*") Then ReturnType = Nothing
            If ReturnType Is Nothing Then
                Try
                    ' No assembly is loaded by name: of the others only the drawing one, which holds
                    ' the sizes, colours and images, and the add-ons below are looked in.
                    Dim Assembly As System.Reflection.Assembly = GetType(Bitmap).Assembly
                    If New System.Reflection.AssemblyName(assemblyName).Name = Assembly.GetName.Name Then ReturnType = Assembly.GetType(typeName)
                Catch
                End Try
            End If
            If ReturnType Is Nothing Then
                ' Compares the simple assembly names, taken as the text before the first comma.
                ' Both names must contain a comma, or Substring is given a negative length and
                ' throws.
                For i As Integer = 0 To Addons.Count - 1
                    If Addons(i).FullName.Substring(0, Addons(i).FullName.IndexOf(",")) = _
                        assemblyName.Substring(0, assemblyName.IndexOf(",")) Then
                        ReturnType = Addons(i).GetType(typeName)
                        If Not ReturnType Is Nothing Then Exit For
                    End If
                Next
            End If
            ' Reports the assembly name from the stream, so the caller can tell which dependency
            ' is absent.
            If ReturnType Is Nothing Then Throw New SavedProjectDependencyNotFoundException(assemblyName)

            Return ReturnType
        End Function
    End Class

    ''' <summary>
    ''' The file stream is closed even when reading fails, and Filename is recorded only after a
    ''' successful open.
    ''' </summary>
    Public Sub Open(ByVal Filename As String, ByVal Addons As Addons)
        Dim FromStream As New FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read)
        Try
            Open(FromStream, Addons)
        Finally
            FromStream.Close()
        End Try
        _Filename = Filename
    End Sub

    ''' <summary>
    ''' Wraps the bytes, such as those returned by Save(), in a stream for the stream overload.
    ''' </summary>
    Public Sub Open(ByVal Data As Byte(), ByVal Addons As Addons)
        Dim FromStream As New MemoryStream(Data)
        Open(FromStream, Addons)
    End Sub

    ''' <summary>
    ''' Reads the TIFF directories, pulls out the spliced project bytes and deserializes them with
    ''' this project as context. Through ProjectSerializationHelper, that repopulates this instance
    ''' rather than building a new one.
    ''' </summary>
    Public Sub Open(ByVal FromStream As Stream, ByVal Addons As Addons)
        Dim TIFFReader As New TIFFParser(New BinaryReader(FromStream))

        Dim ImageFileDirectories As TIFFParser.IFDEntry() = TIFFReader.ReadIFDEntries
        Dim ProjectData As Byte() = New Byte() {}

        ' Exit For leaves only the inner loop, so if several directories carry the tag, the last
        ' one read wins.
        For i As Integer = 0 To ImageFileDirectories.GetUpperBound(0)
            For j As Integer = 0 To ImageFileDirectories(i).DirectoryEntries.GetUpperBound(0)
                If ImageFileDirectories(i).DirectoryEntries(j).ID = Project.ProjectTIFFTagID Then
                    ProjectData = ImageFileDirectories(i).DirectoryEntries(j).Value
                    Exit For
                End If
            Next
        Next

        ' Either no directory holds the tag or its value is empty.
        If ProjectData.Length = 0 Then Throw New TIFFImageLacksSerializedProjectMetadataException

        Dim Buffer As New MemoryStream(ProjectData)

        Dim Formatter As New BinaryFormatter

        Dim P As Project
        With Formatter
            ' The helper's constructor and GetRealObject both take the target project from this
            ' context.
            .Context = New StreamingContext(StreamingContextStates.File, Me)
            .Binder = New OpenProjectSerializationBinder(Addons)
            ' Because GetRealObject returns the context, the object returned here is this same
            ' project.
            P = DirectCast(Formatter.Deserialize(Buffer), Project)
        End With

        Buffer.Close()

        _Filename = Filename
        Refresh()
    End Sub

    <Serializable()> _
    Private Class ProjectSerializationHelper
        Implements ISerializable, IObjectReference

        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Dim P As Project = DirectCast(context.Context, Project)
            ' Reset disposes and removes the current workspaces and clears the filename and Dirty
            ' before the stored values replace them.
            P.Reset()
            P._Workspaces = DirectCast(info.GetValue("Workspaces", GetType(Workspaces)), Workspaces)
            P._Name = CStr(info.GetValue("Name", GetType(String)))
            P._Notebook = DirectCast(info.GetValue("Notebook", GetType(Notebook)), Notebook)
        End Sub

        ''' <summary>
        ''' Makes every reference to the deserialized object resolve to the existing project.
        ''' </summary>
        Public Function GetRealObject(ByVal context As System.Runtime.Serialization.StreamingContext) As Object Implements System.Runtime.Serialization.IObjectReference.GetRealObject
            Return context.Context
        End Function

        ''' <summary>
        ''' Empty because Project.ISerializable_GetObjectData writes the data; this type is only
        ''' ever read.
        ''' </summary>
        Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        End Sub
    End Class

    ''' <summary>
    ''' VB allows only the declaring class to raise its events, so the Fire methods below let
    ''' workspaces and layers raise them through the project.
    ''' </summary>
    Public Event DrawingLayers(ByVal sender As Workspace, ByVal G As Graphics)

    Public Event LayerSelectionChanged()
    Public Event LayersDrawn(ByVal sender As Workspace, ByVal g As Graphics)
    Public Event MouseClick()
    Public Event MouseDoubleClick()
    Public Event MouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event ProjectSaved()
    Public Event SelectedWorkspaceChanged()
    Public Event WorkspaceNameChanged(ByVal Workspace As Workspace)

    ''' <summary>
    ''' With no surface (after Dispose, for example), reads return the default cursor and writes are
    ''' ignored.
    ''' </summary>
    Public Property Cursor() As System.Windows.Forms.Cursor
        Get
            If Not Me.Surface Is Nothing Then Return Me.Surface.Cursor

            Return Cursors.Default
        End Get
        Set(ByVal Value As System.Windows.Forms.Cursor)
            If Not Me.Surface Is Nothing Then Me.Surface.Cursor = Value
        End Set
    End Property

    Public Sub FireDrawingLayers(ByVal sender As Workspace, ByVal G As Graphics)
        RaiseEvent DrawingLayers(sender, G)
    End Sub

    Public Sub FireLayersDrawn(ByVal sender As Workspace, ByVal G As Graphics)
        RaiseEvent LayersDrawn(sender, G)
    End Sub

    Public Sub FireWorkspaceNameChanged(ByVal Workspace As Workspace)
        RaiseEvent WorkspaceNameChanged(Workspace)
    End Sub

    Public Sub FireLayerSelectionChanged()
        RaiseEvent LayerSelectionChanged()
    End Sub

    ''' <summary>
    ''' Control.Refresh paints immediately. Invalidate below only queues a paint. Both pass the
    ''' preview choice to SurfacePaint through RedrawPreview.
    ''' </summary>
    Public Sub Refresh(Optional ByVal Preview As Boolean = False)
        If Not Me.Surface Is Nothing Then
            RedrawPreview = Preview
            Me.Surface.Refresh()
        End If
    End Sub

    Public Sub Invalidate(Optional ByVal Preview As Boolean = False)
        If Not Me.Surface Is Nothing Then
            RedrawPreview = Preview
            Me.Surface.Invalidate()
        End If
    End Sub

    Public Sub Reset()
        ' Walks backwards so that removing item x never shifts the indices still to be visited.
        For x As Integer = Me.Workspaces.Count - 1 To 0 Step -1
            Me.Workspaces.Item(x).Dispose()
            Me.Workspaces.Remove(Me.Workspaces.Item(x))
        Next
        ' Going through the property raises SelectedWorkspaceChanged when a workspace exists at
        ' index 0, and also repaints.
        Me.SelectedWorkspaceIndex = 0
        Me.Dirty = False
        _Filename = ""
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' The stylus stops and lets go of this project, so it raises no more of its events.
        Me.Stylus.Enabled = False
        Me.Stylus.AsyncPluginCollection.Remove(Me)
        ' Releases the surface reference, which also unhooks the WithEvents Paint handler.
        _Surface = Nothing
        _Tool = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Draws the selected workspace in full, or only its preview when RedrawPreview is set. Nothing
    ''' is drawn when there are no workspaces, and any exception while drawing is discarded so
    ''' painting never throws.
    ''' </summary>
    Private Sub SurfacePaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles _Surface.Paint
        Try
            If Workspaces.Count > 0 Then
                If Not RedrawPreview Then
                    SelectedWorkspace.Draw(e.Graphics, True, True, Layer.RenderDestinations.Screen)
                Else
                    SelectedWorkspace.DrawPreview(e.Graphics)
                End If
                RedrawPreview = False
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes the three persisted values and redirects the reader to ProjectSerializationHelper, so
    ''' deserializing never calls a Project constructor.
    ''' </summary>
    Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("Workspaces", Me._Workspaces, GetType(Workspaces))
        info.AddValue("Notebook", Me._Notebook, GetType(Notebook))
        info.AddValue("Name", Me._Name, GetType(String))

        info.SetType(GetType(ProjectSerializationHelper))
    End Sub

#Region " IStylusAsyncPlugin Members "

    Private Sub IStylusAsyncPlugin_CustomStylusDataAdded(ByVal sender As RealTimeStylus, ByVal data As CustomStylusData) Implements IStylusAsyncPlugin.CustomStylusDataAdded

    End Sub

    ''' <summary>
    ''' Requests every kind of stylus notification, including those whose handlers here are empty.
    ''' </summary>
    Private ReadOnly Property IStylusAsyncPlugin_DataInterest() As DataInterestMask Implements IStylusAsyncPlugin.DataInterest
        Get
            Return DataInterestMask.AllData
        End Get
    End Property

    Private Sub IStylusAsyncPlugin_Error(ByVal sender As RealTimeStylus, ByVal data As ErrorData) Implements IStylusAsyncPlugin.Error

    End Sub

    ''' <summary>
    ''' Only the first point of each batch is used: the first two packet values, taken as X and Y in
    ''' ink space and converted to pixels. Hover movement becomes MouseMove with no button pressed.
    ''' </summary>
    Private Sub IStylusAsyncPlugin_InAirPackets(ByVal sender As RealTimeStylus, ByVal data As InAirPacketsData) Implements IStylusAsyncPlugin.InAirPackets
        Dim Pt As Point = New Point(data(0), data(1))
        Dim ConvertedPt As Point = InkConvert.InkSpaceToPixel(Pt)
        RaiseEvent MouseMove(New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.None, 1, ConvertedPt.X, ConvertedPt.Y, 0))
    End Sub

    ''' <summary>
    ''' Pen-down movement becomes MouseMove with the left button, so listeners treat it as a drag.
    ''' </summary>
    Private Sub IStylusAsyncPlugin_Packets(ByVal sender As RealTimeStylus, ByVal data As PacketsData) Implements IStylusAsyncPlugin.Packets
        Dim Pt As Point = New Point(data(0), data(1))
        Dim ConvertedPt As Point = InkConvert.InkSpaceToPixel(Pt)
        RaiseEvent MouseMove(New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, ConvertedPt.X, ConvertedPt.Y, 0))
    End Sub

    Private Sub IStylusAsyncPlugin_RealTimeStylusDisabled(ByVal sender As RealTimeStylus, ByVal data As RealTimeStylusDisabledData) Implements IStylusAsyncPlugin.RealTimeStylusDisabled

    End Sub

    Private Sub IStylusAsyncPlugin_RealTimeStylusEnabled(ByVal sender As RealTimeStylus, ByVal data As RealTimeStylusEnabledData) Implements IStylusAsyncPlugin.RealTimeStylusEnabled

    End Sub

    Private Sub IStylusAsyncPlugin_StylusButtonDown(ByVal sender As RealTimeStylus, ByVal data As StylusButtonDownData) Implements IStylusAsyncPlugin.StylusButtonDown

    End Sub

    Private Sub IStylusAsyncPlugin_StylusButtonUp(ByVal sender As RealTimeStylus, ByVal data As StylusButtonUpData) Implements IStylusAsyncPlugin.StylusButtonUp

    End Sub

    ''' <summary>
    ''' Touching down is reported as a left MouseDown at the first packet's converted position.
    ''' </summary>
    Private Sub IStylusAsyncPlugin_StylusDown(ByVal sender As RealTimeStylus, ByVal data As StylusDownData) Implements IStylusAsyncPlugin.StylusDown
        Dim Pt As Point = New Point(data(0), data(1))
        Dim ConvertedPt As Point = InkConvert.InkSpaceToPixel(Pt)
        RaiseEvent MouseDown(New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, ConvertedPt.X, ConvertedPt.Y, 0))
    End Sub


    Private Sub IStylusAsyncPlugin_StylusInRange(ByVal sender As RealTimeStylus, ByVal data As StylusInRangeData) Implements IStylusAsyncPlugin.StylusInRange

    End Sub

    Private Sub IStylusAsyncPlugin_StylusOutOfRange(ByVal sender As RealTimeStylus, ByVal data As StylusOutOfRangeData) Implements IStylusAsyncPlugin.StylusOutOfRange

    End Sub

    ''' <summary>
    ''' Lifting the pen is reported as a left MouseUp at the first packet's converted position.
    ''' </summary>
    Private Sub IStylusAsyncPlugin_StylusUp(ByVal sender As RealTimeStylus, ByVal data As StylusUpData) Implements IStylusAsyncPlugin.StylusUp
        Dim Pt As Point = New Point(data(0), data(1))
        Dim ConvertedPt As Point = InkConvert.InkSpaceToPixel(Pt)
        RaiseEvent MouseUp(New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, ConvertedPt.X, ConvertedPt.Y, 0))
    End Sub

    ''' <summary>
    ''' Only Tap and DoubleTap are mapped, to MouseClick and MouseDoubleClick, and those events
    ''' carry no position. Other gestures raise nothing.
    ''' </summary>
    Private Sub IStylusAsyncPlugin_SystemGesture(ByVal sender As RealTimeStylus, ByVal data As SystemGestureData) Implements IStylusAsyncPlugin.SystemGesture
        Dim Pt As Point = InkConvert.InkSpaceToPixel(data.Point)
        Select Case data.Id
            Case Microsoft.Ink.SystemGesture.Tap
                RaiseEvent MouseClick()
            Case Microsoft.Ink.SystemGesture.DoubleTap
                RaiseEvent MouseDoubleClick()
        End Select
    End Sub


    Private Sub IStylusAsyncPlugin_TabletAdded(ByVal sender As RealTimeStylus, ByVal data As TabletAddedData) Implements IStylusAsyncPlugin.TabletAdded

    End Sub

    Private Sub IStylusAsyncPlugin_TabletRemoved(ByVal sender As RealTimeStylus, ByVal data As TabletRemovedData) Implements IStylusAsyncPlugin.TabletRemoved

    End Sub

#End Region

End Class
