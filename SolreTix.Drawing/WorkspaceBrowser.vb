' Shows a project's workspaces as a scrollable grid of thumbnails that are selected by clicking.
' CreateThumbnailInfo keeps the Thumbnails collection in step with the project's workspaces.
' RenderFinalThumbnailLayout wraps the entries into rows, stores each entry's areas, draws them
' all into one bitmap and sizes the inner surface to fit; the surface's Paint handler only copies
' that bitmap. Selection changes, style changes and resizes all end in a new layout pass. Clicks
' are tested against the regions stored by the last layout, so a layout must run after entries are
' added.
Imports System.Drawing.Drawing2D

Public Class WorkspaceBrowser : Inherits ScrollableControl

#Region " Variables + Enums "
    ''' <summary>
    ''' In SingleSelection and MultipleSelection styles this is raised for every thumbnail on each
    ''' click, whether or not its state changed; Check style raises nothing.
    ''' </summary>
    Public Event SelectedThumbnailChanged(ByVal Thumbnail As ThumbnailInformation)

    ''' <summary>
    ''' The scrolled content: a child that each layout pass sizes to at least the browser's size,
    ''' and whose Paint copies FinalThumbnailLayout.
    ''' </summary>
    Private WithEvents Surface As WorkspaceBrowserSurface
    Private _DisplayProject As Project
    Private _ThumbnailSize As Size
    Private _Style As Styles
    ''' <summary>
    ''' Gap in pixels used as the outer margin and between thumbnails, and (plus half again) between
    ''' rows; set to 10 by the constructor.
    ''' </summary>
    Private Separation As Integer
    Private _Thumbnails As ThumbnailCollection
    ''' <summary>
    ''' Drawing of all thumbnails; every layout pass disposes it and builds a new one. Reset sets it
    ''' to Nothing.
    ''' </summary>
    Private FinalThumbnailLayout As Bitmap

    ''' <summary>
    ''' SingleSelection: a click selects the hit thumbnail and clears the rest. MultipleSelection
    ''' and Check: a click toggles only the hit thumbnail; Check also draws a check mark.
    ''' </summary>
    Enum Styles
        SingleSelection
        MultipleSelection
        Check
    End Enum
#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = Color.White

        AutoScroll = True
        Separation = 10
        _Thumbnails = New ThumbnailCollection
        _ThumbnailSize = New Size(128, 128)
        _Style = Styles.SingleSelection

        Surface = New WorkspaceBrowserSurface
        Surface.Location = Point.Empty
        ' Starts at the browser's initial size; each layout pass resizes it afterwards.
        Surface.Size = Size
        Surface.Visible = True
        Me.Controls.Add(Surface)
    End Sub
#End Region

#Region " Properties "
    Public Property DisplayProject As Project
        Get
            Return _DisplayProject
        End Get
        Set(ByVal value As Project)
            ' Reset first drops the entries of the previous project. Assigning Nothing leaves the
            ' browser idle with no thumbnails, because CreateThumbnailInfo then returns at once.
            Reset()

            _DisplayProject = value
            CreateThumbnailInfo()
        End Set
    End Property

    Public ReadOnly Property Idle As Boolean
        Get
            Return (DisplayProject Is Nothing)
        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Thumbnails As ThumbnailCollection
        Get
            Return _Thumbnails
        End Get
        Set(ByVal value As ThumbnailCollection)
            ' A new collection is laid out at once; Nothing is allowed, and layout then does
            ' nothing.
            _Thumbnails = value
            RenderFinalThumbnailLayout()
        End Set
    End Property

    Public Property ThumbnailSize As Size
        Get
            Return _ThumbnailSize
        End Get
        Set(ByVal value As Size)
            ' The next layout pass places entries at this size. Entries store it on the next
            ' CreateThumbnailInfo, and their bitmaps are redrawn at it only when a cache update is
            ' requested.
            _ThumbnailSize = value
        End Set
    End Property

    Public Property Style As Styles
        Get
            Return _Style
        End Get
        Set(ByVal value As Styles)
            _Style = value
            ' Pens and the check mark differ per style, so the bitmap is redrawn.
            RenderFinalThumbnailLayout()
        End Set
    End Property

#End Region

#Region " Methods "
    ''' <summary>
    ''' With DeselectRest True the whole list is walked: entries of Workspace are selected and all
    ''' others cleared. With False the loop stops at the first match, so only that entry changes.
    ''' </summary>
    Public Sub SelectWorkspaceThumbnail(ByVal Workspace As Workspace, Optional ByVal DeselectRest As Boolean = True)

        If Thumbnails IsNot Nothing Then

            For i As Integer = 0 To Thumbnails.Count - 1
                If Thumbnails(i).Workspace Is Workspace Then
                    Thumbnails(i).Selected = True
                    If DeselectRest = False Then Exit For
                Else
                    If DeselectRest = True Then Thumbnails(i).Selected = False
                End If
            Next

            RenderFinalThumbnailLayout()
        End If
    End Sub

    ''' <summary>
    ''' Thumbnails must not be Nothing here, unlike in SelectWorkspaceThumbnail.
    ''' </summary>
    Public Sub SelectAll()
        ' Select all the thumbnails
        For i As Integer = 0 To Thumbnails.Count - 1
            Thumbnails(i).Selected = True
        Next

        RenderFinalThumbnailLayout()
    End Sub

    Public Sub DeselectAll()
        ' Deselect all the thumbnails
        For i As Integer = 0 To Thumbnails.Count - 1
            Thumbnails(i).Selected = False
        Next

        RenderFinalThumbnailLayout()
    End Sub

    Public Sub Reset()
        _DisplayProject = Nothing
        ' The property setter can leave the collection Nothing, so it is recreated before
        ' clearing.
        If _Thumbnails Is Nothing Then _Thumbnails = New ThumbnailCollection
        _Thumbnails.Clear()
        FinalThumbnailLayout = Nothing
    End Sub

    Public Sub CreateThumbnailInfo()
        ' This default lays out again without rebuilding the cached workspace bitmaps; only the
        ' three-argument form can rebuild them.
        Me.CreateThumbnailInfo(True, False)
    End Sub

    Public Sub CreateThumbnailInfo(ByVal RenderFinal As Boolean)
        Me.CreateThumbnailInfo(RenderFinal, False)
    End Sub

    Public Sub CreateThumbnailInfo(ByVal RenderFinal As Boolean, ByVal UpdateThumbnailCache As Boolean)
        If Me.Idle Then Exit Sub
        ' With no workspace left the loop below never runs, so every entry goes here.
        If DisplayProject.Workspaces.Count = 0 Then Thumbnails.Clear()

        ' True means an entry for workspace i already exists, so no new one is added.
        Dim CanCreate As Boolean
        Dim j As Integer
        For i As Integer = 0 To DisplayProject.Workspaces.Count - 1
            CanCreate = False

            ' Check if this workspace has not already been processed
            j = 0
            ' Runs backwards so removing an entry does not shift the indices still to be visited.
            ' The whole list is visited, so entries of removed workspaces drop out wherever they are.
            For j = Thumbnails.Count - 1 To 0 Step -1
                If Not DisplayProject.Workspaces.Contains(Thumbnails(j).Workspace) Then
                    Thumbnails.Remove(Thumbnails(j))
                Else
                    If Thumbnails(j).Workspace Is DisplayProject.Workspaces(i) Then
                        CanCreate = True
                        ' Existing entries take the current ThumbnailSize, but keep their cached
                        ' bitmap until a cache update.
                        _Thumbnails(j).ThumbnailSize = Me.ThumbnailSize
                    End If
                End If
            Next

            If CanCreate = False Then
                ' New entries go to the end, so a newly added workspace appears after all existing
                ' thumbnails, wherever it sits in Workspaces.
                _Thumbnails.Add(New ThumbnailInformation(DisplayProject.Workspaces(i), ThumbnailSize))
            End If

        Next

        ' With RenderFinal False, new entries have no layout regions until a later pass.
        If RenderFinal Then Me.RenderFinalThumbnailLayout(UpdateThumbnailCache)
    End Sub

#End Region

#Region " Methods "
    Private Sub RenderThumbnail(ByVal G As Graphics, ByVal Thumbnail As ThumbnailInformation, ByVal UpdateCachedThumbnail As Boolean)
        If Thumbnail Is Nothing Then Exit Sub

        G.SmoothingMode = SmoothingMode.AntiAlias
        G.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

        ' Both rectangles come from the regions stored by the last layout pass.
        Dim ThumbnailRect As RectangleF = Thumbnail.ThumbnailArea.GetBounds(G)
        Dim SelectionRect As RectangleF = Thumbnail.SelectionRectangleArea.GetBounds(G)


        ' Draw the thumbnail
        G.DrawImage(Thumbnail.Thumbnail(UpdateCachedThumbnail), ThumbnailRect)

        ' Draw the selection rectangle
        Dim BlueSelectionPen As New Pen(SystemColors.Highlight, 3)
        Dim LightSelectionPen As New Pen(Color.FromArgb(200, SystemColors.Highlight), 1)
        ' Unselected thumbnails get the 1-pixel highlight pen at alpha 200; selected ones in the
        ' selection styles get the 3-pixel pen.
        Dim SelectionPen As Pen = LightSelectionPen

        Select Case Me.Style
            Case Styles.MultipleSelection, Styles.SingleSelection
                If Thumbnail.Selected = True Then SelectionPen = BlueSelectionPen
            Case Styles.Check
                ' In Check style the thin pen is recoloured dark green instead of being thickened.
                If Thumbnail.Selected = True Then SelectionPen.Color = Color.DarkGreen
        End Select

        ' Corner arcs use 8×8 boxes, so the corners curve with radius 4.
        Dim SelectionPath As GraphicsPath = CreateRoundedRectangle(Rectangle.Round(SelectionRect), 8)
        G.DrawPath(SelectionPen, SelectionPath)
        SelectionPath.Dispose() : BlueSelectionPen.Dispose() : LightSelectionPen.Dispose()

        ' Draw the 'checked' image if we are in check style
        Select Case Me.Style
            Case Styles.Check
                ' Loaded from the assembly's embedded resources under this control type's
                ' namespace, once for each thumbnail drawn in Check style.
                Dim CheckImg As New Bitmap(Me.GetType, "GreenCheck.png")
                ' The 30×30 mark starts 27 pixels in from the selection rectangle's right and
                ' bottom edges, so it overhangs them by 3 pixels.
                If Thumbnail.Selected = True Then G.DrawImage(CheckImg, New Rectangle(CInt(SelectionRect.Right - 27), CInt(SelectionRect.Bottom - 27), 30, 30))
                CheckImg.Dispose()
        End Select

        ' Draw the thumbnail title
        Dim StringFormat As New StringFormat
        ' The workspace name is centred along the bottom edge of the selection rectangle, inside
        ' it.
        StringFormat.LineAlignment = StringAlignment.Far
        StringFormat.Alignment = StringAlignment.Center
        Dim TitleFont As New Font("Tahoma", 7.5, FontStyle.Regular, GraphicsUnit.Point)
        G.DrawString(Thumbnail.Text, TitleFont, Brushes.Black, SelectionRect, StringFormat)
        TitleFont.Dispose() : StringFormat.Dispose()

    End Sub

    Private Sub RenderFinalThumbnailLayout()
        RenderFinalThumbnailLayout(False)
    End Sub

    Private Sub RenderFinalThumbnailLayout(ByVal UpdateCachedThumbnail As Boolean)
        If Thumbnails Is Nothing Then Exit Sub

        ' First, we calculate the layout of the 
        ' thumbnails in the least amount of space possible
        Dim Ptn As Point = New Point(Me.Separation, Me.Separation)
        ' Starts as the empty rectangle at (0, 0), so the union always reaches back to the origin
        ' and keeps the top-left margin in the bitmap.
        Dim UnionRect As Rectangle
        Dim SelectRect As Rectangle
        For i As Integer = 0 To Thumbnails.Count - 1
            If Thumbnails(i) Is Nothing Then Continue For

            ' Do we start a new line?
            If Ptn.X + Me.ThumbnailSize.Width > Me.Width Then Ptn = New Point(Me.Separation, CInt(Ptn.Y + Me.ThumbnailSize.Height + Me.Separation + Me.Separation / 2))
            Thumbnails(i).ThumbnailArea = New Region(New Rectangle(Ptn, Me.ThumbnailSize))
            SelectRect = New Rectangle(CInt(Ptn.X - Me.Separation / 2), CInt(Ptn.Y - Me.Separation / 2), Me.ThumbnailSize.Width + Me.Separation, Me.ThumbnailSize.Height + Me.Separation)

            ' Create the entire thumbnail rectangle
            Thumbnails(i).SelectionRectangleArea = New Region(SelectRect)
            Thumbnails(i).SelectionRectangle = SelectRect

            UnionRect = Rectangle.Union(UnionRect, SelectRect)
            Ptn.X += SelectRect.Width + Me.Separation
        Next
        ' Adds 2 pixels per side, 4 to each dimension. With no thumbnails the bitmap is 4×4, so
        ' Bitmap never gets a zero size.
        UnionRect.Inflate(2, 2)

        If FinalThumbnailLayout IsNot Nothing Then FinalThumbnailLayout.Dispose()
        FinalThumbnailLayout = New Bitmap(UnionRect.Width, UnionRect.Height)

        ' Create the layout
        Dim G As Graphics = Graphics.FromImage(Me.FinalThumbnailLayout)
        G.SmoothingMode = SmoothingMode.AntiAlias
        For i As Integer = 0 To Thumbnails.Count - 1
            If Thumbnails(i) Is Nothing Then Continue For
            RenderThumbnail(G, Thumbnails(i), UpdateCachedThumbnail)
        Next
        G.Dispose()


        ' Resize to the appropriate amount of space needed
        Me.AutoScroll = Not (UnionRect.Width < Me.Width And UnionRect.Height < Me.Height)
        ' The surface is made at least as large as the browser, so it fills the client area and
        ' receives clicks anywhere in it.
        If UnionRect.Width < Me.Width Then UnionRect.Width = Me.Width
        If UnionRect.Height < Me.Height Then UnionRect.Height = Me.Height

        ' Resize the surface control
        Me.Surface.Size = UnionRect.Size
        Me.Surface.Refresh()
    End Sub

    Public Sub ScrollThumbnailIntoView(ByVal Thumbnail As ThumbnailInformation)
        Dim Ptn As Point = New Point(Thumbnail.SelectionRectangle.X + Me.Surface.Location.X, Thumbnail.SelectionRectangle.Y + Me.Surface.Location.Y)
        If Ptn.X < 0 Or Ptn.X > Me.Height Or Ptn.Y < 0 Or Ptn.Y > Me.Width Then
        End If
    End Sub

    Private Function CreateRoundedRectangle(ByVal OrginRect As Rectangle, ByVal radius As Integer) As GraphicsPath
        Dim rectPath As New GraphicsPath()
        rectPath.AddArc(OrginRect.X, OrginRect.Y, radius, radius, 180, 90)
        rectPath.AddArc(OrginRect.Right - radius, OrginRect.Y, radius, radius, 270, 90)
        rectPath.AddArc(OrginRect.Right - radius, OrginRect.Bottom - radius, radius, radius, 0, 90)
        rectPath.AddArc(OrginRect.X, OrginRect.Bottom - radius, radius, radius, 90, 90)
        rectPath.CloseFigure()
        Return rectPath
    End Function

    Private Sub Surface_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Surface.Paint
        ' The bitmap is drawn at the surface origin, so surface coordinates equal layout
        ' coordinates.
        If FinalThumbnailLayout IsNot Nothing Then e.Graphics.DrawImage(FinalThumbnailLayout, 0, 0)
    End Sub

    Private Sub WorkspaceBrowser_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The width decides where rows wrap, so every resize lays out and redraws again.
        RenderFinalThumbnailLayout()
    End Sub

    ''' <summary>
    ''' Clicks on the browser are tested in the browser's own coordinates; clicks on the surface use
    ''' the surface's coordinates.
    ''' </summary>
    Private Sub Surface_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, Surface.MouseDown
        If Thumbnails IsNot Nothing Then
            Dim Selected As Boolean
            For i As Integer = 0 To Thumbnails.Count - 1
                ' The test covers the whole selection rectangle, margin included. Rectangles are
                ' spaced apart, so at most one contains the point.
                Selected = Thumbnails(i).SelectionRectangleArea.IsVisible(e.X, e.Y)

                Select Case Style
                    Case Styles.SingleSelection
                        Thumbnails(i).Selected = Selected
                        RaiseEvent SelectedThumbnailChanged(Thumbnails(i))
                    Case Styles.MultipleSelection
                        If Selected = True Then Thumbnails(i).Selected = Not Thumbnails(i).Selected
                        RaiseEvent SelectedThumbnailChanged(Thumbnails(i))
                    Case Styles.Check
                        If Selected = True Then Thumbnails(i).Selected = Not Thumbnails(i).Selected
                End Select
            Next

            RenderFinalThumbnailLayout()
        End If
    End Sub
#End Region


    ''' <summary>
    ''' One entry per displayed workspace: its cached bitmap, selection state and the areas from the
    ''' last layout.
    ''' </summary>
    Public Class ThumbnailInformation
        ''' <summary>
        ''' Created in the constructor; only Thumbnail with UpdateCached True replaces it, disposing
        ''' the old bitmap first.
        ''' </summary>
        Private CachedThumbnail As Bitmap

        Public Selected As Boolean
        ''' <summary>
        ''' The two regions and SelectionRectangle are written by the layout pass and stay unset
        ''' until one runs.
        ''' </summary>
        Public ThumbnailArea As Region
        Public SelectionRectangleArea As Region
        Public SelectionRectangle As Rectangle
        Public Workspace As Workspace
        Public ThumbnailSize As Size

        Public ReadOnly Property Thumbnail(Optional ByVal UpdateCached As Boolean = False) As Bitmap
            Get
                If UpdateCached = True Then
                    CachedThumbnail.Dispose()
                    CachedThumbnail = Workspace.CreateThumbnail(Me.ThumbnailSize)
                End If

                Return CachedThumbnail
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                Return Workspace.Name
            End Get
        End Property

        Public Sub New(ByVal Workspace As Workspace, ByVal ThumbnailSize As Size)
            Me.Workspace = Workspace
            Me.ThumbnailSize = ThumbnailSize

            Me.CachedThumbnail = Workspace.CreateThumbnail(ThumbnailSize)
        End Sub
    End Class
    ''' <summary>
    ''' The scrolled child; being double-buffered and user-painted, it leaves all drawing to
    ''' Surface_Paint in the browser.
    ''' </summary>
    Private Class WorkspaceBrowserSurface : Inherits Control

        Public Sub New()
            MyBase.New()

            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.UserPaint, True)
            Me.SetStyle(ControlStyles.DoubleBuffer, True)
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub
    End Class
    Public Class ThumbnailCollection : Inherits ArrayList

        ''' <summary>
        ''' Typed Add and Item spare callers a cast; Item casts whatever the underlying ArrayList
        ''' holds.
        ''' </summary>
        Public Overloads Function Add(ByVal Thumbnail As WorkspaceBrowser.ThumbnailInformation) As Integer
            Return MyBase.Add(Thumbnail)
        End Function

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As WorkspaceBrowser.ThumbnailInformation
            Get
                Return CType(MyBase.Item(Index), WorkspaceBrowser.ThumbnailInformation)
            End Get
        End Property

        ''' <summary>
        ''' ArrayList.Remove drops the first entry equal to Thumbnail; ThumbnailInformation keeps
        ''' reference equality, so only that exact object is removed.
        ''' </summary>
        Public Overloads Sub Remove(ByVal Thumbnail As WorkspaceBrowser.ThumbnailInformation)
            MyBase.Remove(Thumbnail)
        End Sub

    End Class
End Class
