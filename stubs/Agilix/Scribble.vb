' Stands in for a commercial ink note editor control and its converters: here the note document,
' its renderer, the editor control and the flags toolbar. Written from this code's calls (GalroNor's
' frmScribble), holding only the members it calls or sets. A page is kept in 0.01 mm (2540 to the
' inch). There is no handwriting recogniser here, and a page's text is plain text.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

<Assembly: InternalsVisibleTo("Tests")>

Namespace Agilix.Ink.Scribble

    ''' <summary>A note of pages with one text format. Saved in this stand-in's own format.</summary>
    Public Class Document
        Private Shared ReadOnly Magic As Byte() = Encoding.ASCII.GetBytes("SCRIBBLE-DOCUMENT-1")

        Private ReadOnly fPages As PageCollection
        Private fLoading As Boolean
        Friend ReadOnly Format As New FormatState

        ''' <summary>Raised by every change to the document or its pages (not while loading).</summary>
        Friend Event Changed As EventHandler

        Public Sub New()
            fPages = New PageCollection(Me)
        End Sub

        Public ReadOnly Property Pages() As PageCollection
            Get
                Return fPages
            End Get
        End Property

        Friend Sub OnChanged()
            If Not fLoading Then RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Nothing is analysed in the background here, so this returns at once.</summary>
        Public Sub WaitForBackgroundAnalysis()
        End Sub

        Public Sub Save(ByVal stream As Stream)
            Dim w As New BinaryWriter(stream)
            w.Write(Magic)
            Format.Write(w)
            w.Write(fPages.Count)
            For Each page As Page In fPages
                page.Write(w)
            Next
            w.Flush()
        End Sub

        ''' <summary>Replaces the pages and format with those Save wrote; anything else throws.
        ''' Bytes after the document are not read.</summary>
        Public Sub Load(ByVal stream As Stream)
            Dim r As New BinaryReader(stream)
            Dim head As Byte() = r.ReadBytes(Magic.Length)
            If Convert.ToBase64String(head) <> Convert.ToBase64String(Magic) Then
                Throw New InvalidDataException("The file is not a Scribble document.")
            End If
            fLoading = True
            Try
                Format.Read(r)
                fPages.Clear()
                For i As Integer = 1 To r.ReadInt32()
                    fPages.Add(Page.Read(Me, r))
                Next
            Finally
                fLoading = False
            End Try
        End Sub
    End Class

    ''' <summary>The pages of a document; adding or removing one is a change of the document.</summary>
    Public Class PageCollection
        Inherits Collection(Of Page)

        Private ReadOnly fDocument As Document

        Friend Sub New(ByVal document As Document)
            fDocument = document
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Page)
            MyBase.InsertItem(index, item)
            fDocument.OnChanged()
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As Page)
            MyBase.SetItem(index, item)
            fDocument.OnChanged()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            fDocument.OnChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            fDocument.OnChanged()
        End Sub
    End Class

    ''' <summary>One page: stationery, size, text, an optional background image, ink, shapes and
    ''' flags. Each setter is a change of the document.</summary>
    Public Class Page
        Private ReadOnly fDocument As Document
        Private fStationery As Stationery
        Private fSize As Size
        Private fText As String = ""
        Private fImage As System.Drawing.Image
        Private fInk As New Global.Microsoft.Ink.Ink
        Friend ReadOnly Shapes As New List(Of ShapeElement)
        Friend ReadOnly Flags As New List(Of Flag)

        Public Sub New(ByVal document As Document)
            Me.New(document, Stationery.CreateStockStationeryWithTitle(StationeryStockType.Blank, 19050))
        End Sub

        Public Sub New(ByVal document As Document, ByVal stationery As Stationery)
            fDocument = document
            fStationery = stationery
            fSize = New Size(stationery.MinWidth, 25400)
        End Sub

        Friend ReadOnly Property Document() As Document
            Get
                Return fDocument
            End Get
        End Property

        Public Property Stationery() As Stationery
            Get
                Return fStationery
            End Get
            Set(ByVal value As Stationery)
                fStationery = value
                Changed()
            End Set
        End Property

        Public Property Size() As Size
            Get
                Return fSize
            End Get
            Set(ByVal value As Size)
                fSize = value
                Changed()
            End Set
        End Property

        Friend Property Text() As String
            Get
                Return fText
            End Get
            Set(ByVal value As String)
                fText = value
                Changed()
            End Set
        End Property

        ''' <summary>The background image, drawn at its own resolution; the page grows to hold it.</summary>
        Friend Property Image() As System.Drawing.Image
            Get
                Return fImage
            End Get
            Set(ByVal value As System.Drawing.Image)
                fImage = value
                If value IsNot Nothing Then
                    fSize = New Size(Math.Max(fSize.Width, Renderer.ImageSize(value).Width), Math.Max(fSize.Height, Renderer.ImageSize(value).Height))
                End If
                Changed()
            End Set
        End Property


        Friend Property Ink() As Global.Microsoft.Ink.Ink
            Get
                Return fInk
            End Get
            Set(ByVal value As Global.Microsoft.Ink.Ink)
                fInk = value
                Changed()
            End Set
        End Property

        ''' <summary>Tells the document that this page changed (for edits of Shapes and Flags).</summary>
        Friend Sub Changed()
            If fDocument IsNot Nothing Then fDocument.OnChanged()
        End Sub

        Friend Sub Write(ByVal w As BinaryWriter)
            w.Write(CInt(fStationery.StockType))
            w.Write(fStationery.MinWidth)
            w.Write(fSize.Width)
            w.Write(fSize.Height)
            w.Write(fText)
            Dim picture As Byte() = New Byte() {}
            If fImage IsNot Nothing Then
                Using buffer As New MemoryStream
                    fImage.Save(buffer, System.Drawing.Imaging.ImageFormat.Png)
                    picture = buffer.ToArray()
                End Using
            End If
            w.Write(picture.Length)
            w.Write(picture)
            Dim inkData As Byte() = fInk.Save(Global.Microsoft.Ink.PersistenceFormat.InkSerializedFormat)
            w.Write(inkData.Length)
            w.Write(inkData)
            w.Write(Shapes.Count)
            For Each shape As ShapeElement In Shapes
                w.Write(shape.GetType().Name)
                w.Write(shape.Extra)
                w.Write(shape.LineColor.ToArgb())
                w.Write(shape.Bounds.X)
                w.Write(shape.Bounds.Y)
                w.Write(shape.Bounds.Width)
                w.Write(shape.Bounds.Height)
                w.Write(shape.Group)
            Next
            w.Write(Flags.Count)
            For Each f As Flag In Flags
                w.Write(f.Name)
                w.Write(f.IconIndex)
            Next
        End Sub

        Friend Shared Function Read(ByVal document As Document, ByVal r As BinaryReader) As Page
            Dim stockType As StationeryStockType = CType(r.ReadInt32(), StationeryStockType)
            Dim page As New Page(document, Stationery.CreateStockStationeryWithTitle(stockType, r.ReadInt32()))
            page.fSize = New Size(r.ReadInt32(), r.ReadInt32())
            page.fText = r.ReadString()
            Dim picture As Byte() = r.ReadBytes(r.ReadInt32())
            If picture.Length > 0 Then page.fImage = New Bitmap(New MemoryStream(picture))
            page.fInk.Load(r.ReadBytes(r.ReadInt32()))
            For i As Integer = 1 To r.ReadInt32()
                Dim shape As ShapeElement = ShapeElement.Create(r.ReadString(), r.ReadInt32())
                shape.LineColor = Color.FromArgb(r.ReadInt32())
                shape.Bounds = New Rectangle(r.ReadInt32(), r.ReadInt32(), r.ReadInt32(), r.ReadInt32())
                shape.Group = r.ReadInt32()
                page.Shapes.Add(shape)
            Next
            For i As Integer = 1 To r.ReadInt32()
                page.Flags.Add(New Flag(r.ReadString(), r.ReadInt32()))
            Next
            Return page
        End Function
    End Class

    ''' <summary>Draws a document's pages, in 0.01 mm, for printing.</summary>
    Public Class Renderer
        Private ReadOnly fDocument As Document

        Public Sub New(ByVal document As Document)
            fDocument = document
        End Sub

        ''' <summary>Cuts the page's height into rectangles: the first of firstSize, the others of
        ''' nextSize, down to the page's bottom.</summary>
        Public Function GetPhysicalPages(ByVal pageIndex As Integer, ByVal firstSize As Size, ByVal nextSize As Size) As Rectangle()
            Dim height As Integer = fDocument.Pages(pageIndex).Size.Height
            Dim parts As New List(Of Rectangle)
            Dim top As Integer = 0
            Dim part As Size = firstSize
            Do
                parts.Add(New Rectangle(0, top, part.Width, part.Height))
                top += part.Height
                part = nextSize
            Loop While top < height AndAlso part.Height > 0
            Return parts.ToArray()
        End Function

        ''' <summary>Draws the part of the page within rectangle, the page being size large.</summary>
        Public Sub Draw(ByVal g As Graphics, ByVal pageIndex As Integer, ByVal rectangle As Rectangle, ByVal size As Size)
            Dim state As Drawing2D.GraphicsState = g.Save()
            g.IntersectClip(rectangle)
            DrawPage(g, fDocument.Pages(pageIndex), size)
            g.Restore(state)
        End Sub

        ''' <summary>Draws a page at the origin, one unit being 0.01 mm.</summary>
        Friend Shared Sub DrawPage(ByVal g As Graphics, ByVal page As Page, ByVal size As Size)
            g.FillRectangle(Brushes.White, 0, 0, size.Width, size.Height)
            page.Stationery.Draw(g, size)
            If page.Image IsNot Nothing Then
                Dim pictureSize As Size = ImageSize(page.Image)
                g.DrawImage(page.Image, 0, 0, pictureSize.Width, pictureSize.Height)
            End If
            DrawText(g, page, size)
            For Each shape As ShapeElement In page.Shapes
                shape.Draw(g)
            Next
            If page.Ink.Strokes.Count > 0 Then
                ' The ink renderer draws in pixels at the Graphics' resolution: scale back to 0.01 mm.
                Dim state As Drawing2D.GraphicsState = g.Save()
                g.ScaleTransform(2540 / g.DpiX, 2540 / g.DpiY)
                Dim inkRenderer As New Global.Microsoft.Ink.Renderer
                inkRenderer.Draw(g, page.Ink.Strokes)
                g.Restore(state)
            End If
            For i As Integer = 0 To page.Flags.Count - 1
                g.DrawImage(FlagImages.GetImage(page.Flags(i).IconIndex), size.Width - (i + 1) * 500, 300, 400, 400)
            Next
        End Sub

        ''' <summary>The size of a picture in 0.01 mm (96 dpi when it tells none).</summary>
        Friend Shared Function ImageSize(ByVal picture As System.Drawing.Image) As Size
            Dim dpiX As Single = If(picture.HorizontalResolution > 0, picture.HorizontalResolution, 96)
            Dim dpiY As Single = If(picture.VerticalResolution > 0, picture.VerticalResolution, 96)
            Return New Size(CInt(picture.Width * 2540 / dpiX), CInt(picture.Height * 2540 / dpiY))
        End Function

        ''' <summary>Draws the page's text in the document's format below the title line.</summary>
        Private Shared Sub DrawText(ByVal g As Graphics, ByVal page As Page, ByVal size As Size)
            If page.Text.Length = 0 Then Return
            Dim f As FormatState = page.Document.Format
            Dim style As FontStyle = FontStyle.Regular
            If f.Bold Then style = style Or FontStyle.Bold
            If f.Italic Then style = style Or FontStyle.Italic
            If f.Underline Then style = style Or FontStyle.Underline
            Dim lines As String() = page.Text.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
            For i As Integer = 0 To lines.Length - 1
                If f.ListFormat = ListFormat.Bullet Then lines(i) = ChrW(&H2022) & " " & lines(i)
                If f.ListFormat = ListFormat.Numbered Then lines(i) = CStr(i + 1) & ". " & lines(i)
            Next
            Using font As New Font(f.FontName, f.FontSize * 2540.0F / 72, style, GraphicsUnit.Pixel), brush As New SolidBrush(f.Color), layout As New StringFormat
                Select Case f.Alignment
                    Case Alignment.Center
                        layout.Alignment = StringAlignment.Center
                    Case Alignment.Right
                        layout.Alignment = StringAlignment.Far
                End Select
                g.DrawString(String.Join(vbLf, lines), font, brush, New RectangleF(3500, 2100, size.Width - 4000, size.Height - 2200), layout)
            End Using
        End Sub
    End Class

    ''' <summary>The editor control: paints the current page at Zoom, with a tab per page down its
    ''' right edge, and places a shape where the mouse is pressed in InsertShapeMode. A left-button
    ''' drag writes with the pen or highlighter, erases, or selects with the lasso.</summary>
    Public Class ScribbleContainer
        Inherits ScrollableControl

        Private Const PageMargin As Integer = 12
        Private Const TabWidth As Integer = 28
        Private Const TabHeight As Integer = 22

        Private ReadOnly fEditor As ScribbleEditor
        Private fDocument As Document
        Private fPageIndex As Integer
        Private fZoom As Single = 1
        Private fScaleX As Single = 1
        Private fScaleY As Single = 1
        Private fStylusMode As StylusMode = New PenMode
        ' The drag under way, in page units; Nothing when there is none.
        Private fDrag As List(Of Point)
        Private fLastPixel As Point
        Private ReadOnly fSelection As New Global.Microsoft.Ink.Strokes

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            AutoScroll = True
            fEditor = New ScribbleEditor(Me)
            Dim doc As New Document
            doc.Pages.Add(New Page(doc))
            Document = doc
        End Sub

        Public Property ActionButtonColor As Color = SystemColors.Control
        Public Property HighlightElementColor As Color = SystemColors.Highlight
        Public Property TabColor As Color = SystemColors.ControlDark

        ''' <summary>Choosing a mode drops the lasso's selection.</summary>
        Public Property StylusMode() As StylusMode
            Get
                Return fStylusMode
            End Get
            Set(ByVal value As StylusMode)
                fStylusMode = value
                fSelection.Items.Clear()
                Invalidate()
            End Set
        End Property

        ''' <summary>Set by every change of the document; the caller clears it.</summary>
        Public Property Modified As Boolean

        ''' <summary>The editor's commands, acting on the current page.</summary>
        Public ReadOnly Property Scribble() As ScribbleEditor
            Get
                Return fEditor
            End Get
        End Property

        ''' <summary>Showing another document starts at its first page, unmodified, with no undo.</summary>
        Public Property Document() As Document
            Get
                Return fDocument
            End Get
            Set(ByVal value As Document)
                If fDocument IsNot Nothing Then RemoveHandler fDocument.Changed, AddressOf DocumentChanged
                fDocument = value
                If fDocument IsNot Nothing Then AddHandler fDocument.Changed, AddressOf DocumentChanged
                fPageIndex = 0
                Modified = False
                fEditor.Reset()
                Invalidate()
            End Set
        End Property

        Public Property PageIndex() As Integer
            Get
                Return fPageIndex
            End Get
            Set(ByVal value As Integer)
                fPageIndex = value
                Invalidate()
            End Set
        End Property

        Public Property Zoom() As Single
            Get
                Return fZoom
            End Get
            Set(ByVal value As Single)
                fZoom = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The current page's stationery.</summary>
        Public Property Stationery() As Stationery
            Get
                Return CurrentPage.Stationery
            End Get
            Set(ByVal value As Stationery)
                CurrentPage.Stationery = value
            End Set
        End Property

        Public Sub GetCommandStatus(ByVal command As FormatCommand)
            fEditor.GetCommandStatus(command)
        End Sub

        Public Sub ExecuteCommand(ByVal command As FormatCommand)
            fEditor.ExecuteCommand(command)
        End Sub

        ''' <summary>The page at PageIndex, or Nothing when there is none.</summary>
        Friend ReadOnly Property CurrentPage() As Page
            Get
                If fDocument Is Nothing OrElse fPageIndex < 0 OrElse fPageIndex >= fDocument.Pages.Count Then Return Nothing
                Return fDocument.Pages(fPageIndex)
            End Get
        End Property

        ''' <summary>The strokes the lasso selected that are still on the current page.</summary>
        Friend ReadOnly Property Selection() As Global.Microsoft.Ink.Strokes
            Get
                Dim page As Page = CurrentPage
                fSelection.Items.RemoveAll(Function(s) page Is Nothing OrElse Not page.Ink.Strokes.Items.Contains(s))
                Return fSelection
            End Get
        End Property

        Private Sub DocumentChanged(ByVal sender As Object, ByVal e As EventArgs)
            fEditor.Record()
            Modified = True
            Invalidate()
        End Sub

        Private Function TabBounds(ByVal index As Integer) As Rectangle
            Return New Rectangle(ClientSize.Width - TabWidth, 4 + index * (TabHeight + 2), TabWidth, TabHeight)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            Dim page As Page = CurrentPage
            If page IsNot Nothing Then
                fScaleX = fZoom * g.DpiX / 2540
                fScaleY = fZoom * g.DpiY / 2540
                Dim wanted As New Size(CInt(page.Size.Width * fScaleX) + 2 * PageMargin + TabWidth, CInt(page.Size.Height * fScaleY) + 2 * PageMargin)
                If AutoScrollMinSize <> wanted Then AutoScrollMinSize = wanted
                Dim state As Drawing2D.GraphicsState = g.Save()
                g.TranslateTransform(AutoScrollPosition.X + PageMargin, AutoScrollPosition.Y + PageMargin)
                g.ScaleTransform(fScaleX, fScaleY)
                Renderer.DrawPage(g, page, page.Size)
                If Selection.Count > 0 Then
                    ' A dashed frame a little outside the selected ink.
                    Dim frame As Rectangle = Selection.GetBoundingBox(Global.Microsoft.Ink.BoundingBoxMode.CurveFit)
                    Dim reach As Integer = CInt(Selection.Items.Max(Function(s) s.DrawingAttributes.Width) / 2 + 4 / fScaleX)
                    frame.Inflate(reach, reach)
                    Using dashes As New Pen(HighlightElementColor, 2 / fScaleX) With {.DashStyle = Drawing2D.DashStyle.Dash}
                        g.DrawRectangle(dashes, frame)
                    End Using
                End If
                g.Restore(state)
            End If
            If fDocument Is Nothing Then Return
            For i As Integer = 0 To fDocument.Pages.Count - 1
                Using b As New SolidBrush(If(i = fPageIndex, HighlightElementColor, TabColor))
                    g.FillRectangle(b, TabBounds(i))
                End Using
                g.DrawString(CStr(i + 1), Font, Brushes.Black, TabBounds(i))
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If fDocument Is Nothing Then Return
            For i As Integer = 0 To fDocument.Pages.Count - 1
                If TabBounds(i).Contains(e.Location) Then
                    PageIndex = i
                    Return
                End If
            Next
            Dim insert As InsertShapeMode = TryCast(StylusMode, InsertShapeMode)
            Dim page As Page = CurrentPage
            If page Is Nothing Then Return
            If insert IsNot Nothing Then
                insert.Shape.Bounds = New Rectangle(PagePoint(e.Location), New Size(2540, 2540))
                ' The shape is placed once; the next press only points.
                StylusMode = New MouseMode
                page.Shapes.Add(insert.Shape)
                page.Changed()
            ElseIf e.Button = MouseButtons.Left AndAlso Not TypeOf StylusMode Is MouseMode Then
                fDrag = New List(Of Point) From {PagePoint(e.Location)}
                fLastPixel = e.Location
            End If
        End Sub

        ''' <summary>A point of the control in page units (0.01 mm).</summary>
        Private Function PagePoint(ByVal pixel As Point) As Point
            Return New Point(CInt((pixel.X - AutoScrollPosition.X - PageMargin) / fScaleX), CInt((pixel.Y - AutoScrollPosition.Y - PageMargin) / fScaleY))
        End Function

        ''' <summary>The drag shows as it goes: as the ink it writes, or dotted for an eraser or lasso.</summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If fDrag Is Nothing Then Return
            fDrag.Add(PagePoint(e.Location))
            Dim attributes As Global.Microsoft.Ink.DrawingAttributes = StylusMode.StrokeAttributes()
            Using g As Graphics = CreateGraphics(), trail As Pen = If(attributes Is Nothing, New Pen(Color.Gray) With {.DashStyle = Drawing2D.DashStyle.Dot}, Global.Microsoft.Ink.Renderer.CreatePen(attributes, fScaleX))
                g.DrawLine(trail, fLastPixel, e.Location)
            End Using
            fLastPixel = e.Location
        End Sub

        ''' <summary>Ends the drag: adds the stroke, erases, or selects the strokes the loop encloses.</summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim page As Page = CurrentPage
            If fDrag Is Nothing OrElse page Is Nothing Then Return
            fDrag.Add(PagePoint(e.Location))
            Dim path As List(Of Point) = fDrag
            fDrag = Nothing
            Dim attributes As Global.Microsoft.Ink.DrawingAttributes = StylusMode.StrokeAttributes()
            Dim eraser As EraserMode = TryCast(StylusMode, EraserMode)
            If attributes IsNot Nothing Then
                page.Ink.Strokes.Items.Add(New Global.Microsoft.Ink.Stroke(path, attributes))
                page.Changed()
            ElseIf eraser IsNot Nothing Then
                If page.Ink.Strokes.EraseAlong(path, eraser.Size, eraser.Mode = Global.Microsoft.Ink.InkOverlayEraserMode.PointErase) Then page.Changed()
            ElseIf TypeOf StylusMode Is LassoMode Then
                fSelection.Items.Clear()
                fSelection.Items.AddRange(page.Ink.Strokes.Enclosed(path))
            End If
            Invalidate()
        End Sub
    End Class

    ''' <summary>The editor's commands. The selection is the current page: its text is what is
    ''' copied, cut, pasted and found. Undo and Redo step through snapshots of the document.</summary>
    Public Class ScribbleEditor
        Private ReadOnly fContainer As ScribbleContainer
        Private ReadOnly fUndo As New Stack(Of Byte())
        Private ReadOnly fRedo As New Stack(Of Byte())
        Private fLast As Byte()
        Private fFindText As String = ""

        Friend Sub New(ByVal container As ScribbleContainer)
            fContainer = container
        End Sub

        Private ReadOnly Property CurrentPage() As Page
            Get
                Return fContainer.CurrentPage
            End Get
        End Property

#Region "Undo"

        Private Function Snapshot() As Byte()
            If fContainer.Document Is Nothing Then Return Nothing
            Using buffer As New MemoryStream
                fContainer.Document.Save(buffer)
                Return buffer.ToArray()
            End Using
        End Function

        ''' <summary>Forgets the history; the document as it is now is the first snapshot.</summary>
        Friend Sub Reset()
            fUndo.Clear()
            fRedo.Clear()
            fLast = Snapshot()
        End Sub

        ''' <summary>Called after each change: the state before it goes on the undo stack.</summary>
        Friend Sub Record()
            If fLast IsNot Nothing Then fUndo.Push(fLast)
            fRedo.Clear()
            fLast = Snapshot()
        End Sub

        Private Sub Restore(ByVal state As Byte())
            fLast = state
            Dim doc As Document = fContainer.Document
            doc.Load(New MemoryStream(state))
            If fContainer.PageIndex >= doc.Pages.Count Then fContainer.PageIndex = Math.Max(doc.Pages.Count - 1, 0)
            fContainer.Modified = True
            fContainer.Invalidate()
        End Sub

        Public Function CanUndo() As Boolean
            Return fUndo.Count > 0
        End Function

        Public Sub Undo()
            If fUndo.Count = 0 Then Return
            fRedo.Push(fLast)
            Restore(fUndo.Pop())
        End Sub

        Public Function CanRedo() As Boolean
            Return fRedo.Count > 0
        End Function

        Public Sub Redo()
            If fRedo.Count = 0 Then Return
            fUndo.Push(fLast)
            Restore(fRedo.Pop())
        End Sub

#End Region

#Region "Clipboard"

        Public Function CanCopy() As Boolean
            Return CurrentPage IsNot Nothing AndAlso CurrentPage.Text.Length > 0
        End Function

        Public Function CanCut() As Boolean
            Return CanCopy()
        End Function

        Public Function CanPaste() As Boolean
            Return CurrentPage IsNot Nothing AndAlso Clipboard.ContainsText()
        End Function

        ''' <summary>True when the page has shapes or ink to delete.</summary>
        Public Function CanDelete() As Boolean
            Return CurrentPage IsNot Nothing AndAlso (CurrentPage.Shapes.Count > 0 OrElse CurrentPage.Ink.Strokes.Count > 0)
        End Function

        Public Sub Copy()
            If CanCopy() Then Clipboard.SetText(CurrentPage.Text)
        End Sub

        Public Sub CopyAsText()
            Copy()
        End Sub

        Public Sub Cut()
            If Not CanCut() Then Return
            Clipboard.SetText(CurrentPage.Text)
            CurrentPage.Text = ""
        End Sub

        ''' <summary>Adds the clipboard's text to the end of the page's text.</summary>
        Public Sub Paste()
            If CanPaste() Then CurrentPage.Text &= Clipboard.GetText()
        End Sub

        ''' <summary>Deletes the strokes the lasso selected; with none selected, clears the page's
        ''' shapes and ink.</summary>
        Public Sub Delete()
            If Not CanDelete() Then Return
            Dim selected As Global.Microsoft.Ink.Strokes = fContainer.Selection
            If selected.Count > 0 Then
                CurrentPage.Ink.Strokes.Items.RemoveAll(AddressOf selected.Items.Contains)
                selected.Items.Clear()
                CurrentPage.Changed()
                Return
            End If
            CurrentPage.Shapes.Clear()
            CurrentPage.Ink = New Global.Microsoft.Ink.Ink
        End Sub

#End Region

#Region "Find"

        ''' <summary>Asks for a text, then shows the first page from the current one that holds it.</summary>
        Public Sub Find()
            Dim text As String = PromptDialog.Ask(fContainer.FindForm(), "Find", fFindText)
            If String.IsNullOrEmpty(text) Then Return
            fFindText = text
            Search(fContainer.PageIndex)
        End Sub

        ''' <summary>Shows the next page holding the text last found; asks for one if there is none.</summary>
        Public Sub FindNext()
            If fFindText.Length = 0 Then
                Find()
            Else
                Search(fContainer.PageIndex + 1)
            End If
        End Sub

        Private Sub Search(ByVal first As Integer)
            Dim pages As PageCollection = fContainer.Document.Pages
            For i As Integer = 0 To pages.Count - 1
                Dim index As Integer = (first + i) Mod pages.Count
                If pages(index).Text.IndexOf(fFindText, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                    fContainer.PageIndex = index
                    Return
                End If
            Next
        End Sub

#End Region

        ''' <summary>Marks the current page with the flag (once).</summary>
        Public Sub ApplyFlag(ByVal flag As Flag)
            Dim page As Page = CurrentPage
            If page Is Nothing Then Return
            For Each f As Flag In page.Flags
                If f.Name = flag.Name AndAlso f.IconIndex = flag.IconIndex Then Return
            Next
            page.Flags.Add(New Flag(flag.Name, flag.IconIndex))
            page.Changed()
        End Sub

        ''' <summary>Groups the page's shapes under one new group number.</summary>
        Public Sub Group()
            Dim page As Page = CurrentPage
            If page Is Nothing OrElse page.Shapes.Count < 2 Then Return
            Dim number As Integer = 0
            For Each shape As ShapeElement In page.Shapes
                number = Math.Max(number, shape.Group)
            Next
            For Each shape As ShapeElement In page.Shapes
                shape.Group = number + 1
            Next
            page.Changed()
        End Sub

        Public Sub Ungroup()
            Dim page As Page = CurrentPage
            If page Is Nothing Then Return
            Dim grouped As Boolean = False
            For Each shape As ShapeElement In page.Shapes
                grouped = grouped OrElse shape.Group <> 0
                shape.Group = 0
            Next
            If grouped Then page.Changed()
        End Sub

        ''' <summary>Sets the page's image from a picture file the user picks.</summary>
        Public Sub InsertPicture()
            If CurrentPage Is Nothing Then Return
            Using dialog As New OpenFileDialog
                dialog.Title = "Insert Picture"
                dialog.Filter = "Pictures|*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.tif;*.tiff;*.wmf;*.emf|All files|*.*"
                If dialog.ShowDialog(fContainer.FindForm()) <> DialogResult.OK Then Return
                Using stream As New FileStream(dialog.FileName, FileMode.Open, FileAccess.Read)
                    Converters.Image.ImportPage(CurrentPage, stream, Nothing)
                End Using
            End Using
        End Sub

        ''' <summary>Turning handwriting into text needs a recogniser, which this machine lacks: the
        ''' page is left as it is.</summary>
        Public Sub ConvertToText()
        End Sub

        Public Sub GetCommandStatus(ByVal command As FormatCommand)
            command.State.CopyFrom(fContainer.Document.Format, FormatFlags.All)
            command.State.ColorValid = True
        End Sub

        ''' <summary>Applies the fields marked in the command's mask to the document's format.</summary>
        Friend Sub ExecuteCommand(ByVal command As FormatCommand)
            If command.State.Mask = FormatFlags.None Then Return
            fContainer.Document.Format.CopyFrom(command.State, command.State.Mask)
            fContainer.Document.OnChanged()
        End Sub
    End Class

    ''' <summary>A small dialog that asks for one line of text.</summary>
    Friend Class PromptDialog
        Inherits Form

        Private ReadOnly fAnswer As New TextBox

        Private Sub New(ByVal title As String, ByVal text As String)
            Me.Text = title
            FormBorderStyle = FormBorderStyle.FixedDialog
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(300, 72)
            fAnswer.Name = "txtText"
            fAnswer.Text = text
            fAnswer.SetBounds(10, 10, 280, 20)
            Dim ok As New Button With {.Name = "btnOK", .Text = "OK", .DialogResult = System.Windows.Forms.DialogResult.OK}
            ok.SetBounds(134, 40, 75, 23)
            Dim cancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = System.Windows.Forms.DialogResult.Cancel}
            cancel.SetBounds(215, 40, 75, 23)
            Controls.AddRange(New Control() {fAnswer, ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        ''' <summary>The text entered, or Nothing when the user cancels.</summary>
        Friend Shared Function Ask(ByVal owner As IWin32Window, ByVal title As String, ByVal text As String) As String
            Using dialog As New PromptDialog(title, text)
                If dialog.ShowDialog(owner) = System.Windows.Forms.DialogResult.OK Then Return dialog.fAnswer.Text
            End Using
            Return Nothing
        End Function
    End Class

#Region "Flags"

    ''' <summary>A named flag with an icon (an index into FlagImages).</summary>
    Public Class Flag
        Public Sub New(ByVal name As String, ByVal iconIndex As Integer)
            Me.Name = name
            Me.IconIndex = iconIndex
        End Sub

        Public Property Name As String
        Public Property IconIndex As Integer
    End Class

    ''' <summary>Draws the flag icons: a small flag in one colour per index.</summary>
    Public NotInheritable Class FlagImages
        Private Shared ReadOnly Palette As Color() = {Color.Red, Color.Orange, Color.Gold, Color.Green, Color.RoyalBlue, Color.Purple, Color.Gray, Color.Black}

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property Count() As Integer
            Get
                Return Palette.Length
            End Get
        End Property

        Public Shared Function GetImage(ByVal index As Integer) As System.Drawing.Image
            Dim picture As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(picture), cloth As New SolidBrush(Palette(((index Mod Count) + Count) Mod Count))
                g.FillRectangle(Brushes.DimGray, 2, 1, 2, 14)
                g.FillRectangle(cloth, 4, 2, 10, 7)
            End Using
            Return picture
        End Function
    End Class

    ''' <summary>The editor's own toolbar; it keeps the flags and shows a button per flag.</summary>
    Public Class ScribbleToolbar
        Inherits ToolStrip

        Public Sub New()
            MyBase.New(New ToolStripItem() {})
        End Sub

        Public ReadOnly Property Flags As New List(Of Flag)
        Public Property ShowEdit As Boolean = True
        Public Property ShowFont As Boolean = True
        Public Property ShowFormat As Boolean = True
        Public Property ShowPen As Boolean = True
        Public Property ShowZoom As Boolean = True

        ''' <summary>The flags as one string, "icon:name" joined by ";" with the names escaped; an
        ''' empty string is no flags.</summary>
        Public Property FlagsData() As String
            Get
                Dim parts As New List(Of String)
                For Each f As Flag In Flags
                    parts.Add(f.IconIndex.ToString() & ":" & Uri.EscapeDataString(f.Name))
                Next
                Return String.Join(";", parts.ToArray())
            End Get
            Set(ByVal value As String)
                Flags.Clear()
                If Not String.IsNullOrEmpty(value) Then
                    For Each part As String In value.Split(";"c)
                        Dim colon As Integer = part.IndexOf(":"c)
                        Flags.Add(New Flag(Uri.UnescapeDataString(part.Substring(colon + 1)), Integer.Parse(part.Substring(0, colon))))
                    Next
                End If
                RefreshFlagsToolbar()
            End Set
        End Property

        Public Sub RefreshFlagsToolbar()
            Items.Clear()
            For Each f As Flag In Flags
                Items.Add(New ToolStripButton(f.Name, FlagImages.GetImage(f.IconIndex)))
            Next
        End Sub
    End Class

#End Region

End Namespace
