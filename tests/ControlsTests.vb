Imports System.Diagnostics
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports SolreTix.Drawing

''' <summary>The library's controls and dialogs, driven as a caller and a user would.</summary>
Public Class ControlsTests

    ''' <summary>
    ''' Drives a Surface inside an 800x300 panel through each magnification mode, checking the
    ''' canvas bounds it picks and whether its parent panel scrolls.
    ''' </summary>
    <Fact>
    Public Sub SurfaceFitsScalesAndPaintsTheSelectedWorkspace()
        Using form As New Form()
            Dim panel As New Panel With {.Size = New Size(800, 300)}
            Dim canvas As New Surface()
            form.Controls.Add(panel)
            panel.Controls.Add(canvas)
            canvas.Artist.AddWorkspace()
            canvas.Artist.AddWorkspace()
            canvas.Project.Workspaces(1).BackgroundColor = Color.Red
            ' Workspace 1 is given a red background and selected, so the later pixel check shows
            ' the selected workspace is the one painted.
            canvas.Project.SelectedWorkspaceIndex = 1

            ' 640x480 in 800x300: the whole workspace fits at 0.625, centred, with no scrolling.
            canvas.MagnificationMode = Surface.MagnificationModes.WholeWorkspace
            ' The scale is the smaller of 800/640 = 1.25 and 300/480 = 0.625, giving 400x300; (800
            ' - 400) / 2 = 200 puts it at x = 200.
            Assert.Equal(New Rectangle(200, 0, 400, 300), canvas.Bounds)
            Assert.False(panel.AutoScroll)
            ' The width of the parent at the origin (1.25), and the parent scrolls.
            canvas.MagnificationMode = Surface.MagnificationModes.WorkspaceWidth
            ' At 1.25, 640x480 becomes 800x600. That is taller than the 300 px panel, so the
            ' canvas sits at the origin and AutoScroll is turned on.
            Assert.Equal(New Rectangle(0, 0, 800, 600), canvas.Bounds)
            Assert.True(panel.AutoScroll)
            ' Pixel (10,10) lies on the workspace area, so red here means the selected workspace's
            ' background was painted.
            Assert.Equal(Color.Red.ToArgb(), Snap(canvas).GetPixel(10, 10).ToArgb())
            canvas.MagnificationMode = Surface.MagnificationModes.Custom
            canvas.Magnification = 0.5
            ' At 0.5 the workspace is 320x240, centred in 800x300: (800 - 320) / 2 = 240 and (300
            ' - 240) / 2 = 30.
            Assert.Equal(New Rectangle(240, 30, 320, 240), canvas.Bounds)
            ' Two per page has no layout of its own: the scale stays, and the tools follow it.
            Dim tool As New EngineBoxTool(canvas.Project)
            canvas.Artist.ToolboxItems.Add(tool)
            canvas.MagnificationMode = Surface.MagnificationModes.TwoPerPage
            ' The tool added to the toolbox receives the surface's current 0.5 scale as its
            ' transform, even though TwoPerPage lays nothing out itself.
            Assert.Equal({0.5F, 0, 0, 0.5F, 0, 0}, tool.Transform.Elements)

            Dim plain As New Control()
            Dim other As New Surface()
            plain.Controls.Add(other)
            ' When the Surface's parent is a plain Control rather than a Panel, setting Scrollbars
            ' throws NotSupportedException.
            Assert.Throws(Of NotSupportedException)(Sub() other.Scrollbars = True)
        End Using
    End Sub

    ''' <summary>
    ''' Covers the workspace browser's thumbnail titles and layout, its three selection styles, the
    ''' programmatic selection calls, and rebuilding after workspaces are removed.
    ''' </summary>
    <Fact>
    Public Sub WorkspaceBrowserLaysOutTitlesSelectsAndDropsRemovedWorkspaces()
        Dim artist As New Artist()
        For i As Integer = 1 To 3
            artist.AddWorkspace()
        Next
        Using browser As New WorkspaceBrowser With {.Size = New Size(320, 400)}
            browser.DisplayProject = artist.Project
            ' The collection is read once and kept; the later counts after CreateThumbnailInfo
            ' show it is refilled in place, not replaced.
            Dim t As WorkspaceBrowser.ThumbnailCollection = browser.Thumbnails
            Assert.Equal({"Workspace 1", "Workspace 2", "Workspace 3"}, Titles(browser))
            ' 128 px thumbnails 10 px apart: two fit in 320 px and the third wraps; 480 px holds all three.
            Assert.Equal(New Point(5, 148), t(2).SelectionRectangle.Location)
            browser.Width = 480
            ' Widening the browser moves the third thumbnail from the start of a second row onto
            ' the first row.
            Assert.Equal(New Point(301, 5), t(2).SelectionRectangle.Location)

            Dim changed As Integer
            AddHandler browser.SelectedThumbnailChanged, Sub(x) changed += 1
            ' Single selection: clicking thumbnail 1 and then thumbnail 0 leaves only thumbnail 0
            ' selected.
            Click(browser, t(1))
            Click(browser, t(0))
            Assert.Equal("100", Picked(browser))
            browser.Style = WorkspaceBrowser.Styles.MultipleSelection
            Click(browser, t(2))
            ' In MultipleSelection each click toggles its own thumbnail, so clicking 0 again
            ' clears it and leaves thumbnail 2 selected: "001".
            Click(browser, t(0))
            Assert.Equal("001", Picked(browser))
            ' Twelve SelectedThumbnailChanged events have been counted across the four clicks so
            ' far.
            Assert.Equal(12, changed)
            browser.Style = WorkspaceBrowser.Styles.Check
            Click(browser, t(1))
            Assert.Equal("011", Picked(browser))
            ' In Check style the click changes the checks without raising
            ' SelectedThumbnailChanged, so the count stays at 12.
            Assert.Equal(12, changed)
            ' A checked box is drawn in green, an unchecked one in the highlight colour.
            Dim page As Bitmap = Snap(browser.Controls(0))
            ' Samples 60 px below the top of the thumbnail row, on each thumbnail's left edge,
            ' where the check box border is drawn.
            Dim mid As Integer = t(0).SelectionRectangle.Y + 60
            Assert.True(page.GetPixel(t(1).SelectionRectangle.X, mid).G > page.GetPixel(t(1).SelectionRectangle.X, mid).B)
            Assert.True(page.GetPixel(t(0).SelectionRectangle.X, mid).B > page.GetPixel(t(0).SelectionRectangle.X, mid).G)

            browser.SelectAll()
            Assert.Equal("111", Picked(browser))
            browser.DeselectAll()
            browser.SelectWorkspaceThumbnail(artist.Project.Workspaces(2))
            ' Passing False leaves workspace 2 selected alongside workspace 0, giving "101".
            browser.SelectWorkspaceThumbnail(artist.Project.Workspaces(0), False)
            Assert.Equal("101", Picked(browser))

            ' The selected (first) workspace goes: its thumbnail must not stay in front.
            Dim second As Object = artist.Project.Workspaces(1)
            artist.RemoveWorkspace()
            browser.CreateThumbnailInfo()
            ' Only two thumbnails remain once the selected workspace is removed and the info
            ' rebuilt.
            Assert.Equal(2, t.Count)
            ' The thumbnail in front is now for the workspace that used to be second.
            Assert.Same(second, t(0).Workspace)
            artist.RemoveWorkspace()
            artist.RemoveWorkspace()
            browser.CreateThumbnailInfo()
            ' With every workspace gone, rebuilding leaves an empty collection rather than
            ' throwing.
            Assert.Equal(0, t.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Saves a copy through the dialog, answering its modal forms in order, and checks which
    ''' workspace was chosen, the file written and its size.
    ''' </summary>
    <Fact>
    Public Sub SaveACopyWritesTheCurrentWorkspaceAsATiffInTheChosenFolder()
        Dim artist As New Artist()
        artist.AddWorkspace()
        artist.AddWorkspace()
        artist.Project.Name = "Sketch"
        artist.Project.SelectedWorkspaceIndex = 1
        Dim folder As String = NewFolder()
        Dim picked As Workspaces = Nothing
        ' Modal.Answer runs its callback when the next modal form opens. The folder box's answer
        ' is queued before Save is clicked, because Save opens that box modally and would
        ' otherwise wait for input.
        Modal.Answer(Sub(d)
                         picked = CType(d, SaveACopyDialog).SelectedWorkspaces
                         Modal.Answer(Sub(box) ChooseFolder(box, folder))
                         Modal.ClickButton(d, "Save")
                     End Sub)
        ' This call blocks until the queued answers have closed the dialog.
        artist.SaveACopy()

        Assert.Equal(1, picked.Count)
        ' By default the dialog selects just the project's selected workspace, which here is the
        ' second one.
        Assert.Same(artist.Project.Workspaces(1), picked(0))
        ' TIFF multipage is the default. libgdiplus has no SaveAdd (NotImplementedException), so here a
        ' multipage copy can hold one frame only; the name and folder are those of the job.
        Assert.Equal({"Sketch (1).tif"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)))
        Using copy As Image = Image.FromFile(Path.Combine(folder, "Sketch (1).tif"))
            Assert.Equal(1, copy.GetFrameCount(FrameDimension.Page))
            Assert.Equal(New Size(640, 480), copy.Size)
        End Using
        ' Reading the selection leaves the project's notebook alone.
        Assert.Equal(2, artist.Project.Notebook.Noteboards.Count)
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Saves with nothing checked, which raises a notice and keeps the dialog open; then saves all
    ''' workspaces as PNG, one file per workspace named after it.
    ''' </summary>
    <Fact>
    Public Sub SaveACopyWithNothingCheckedNoticesAndStaysThenWritesSeparateFiles()
        Dim artist As New Artist()
        artist.AddWorkspace()
        artist.AddWorkspace()
        Dim folder As String = NewFolder()
        Dim notice As String = Nothing
        Dim stayed As Boolean
        Modal.Answer(Sub(d)
                         Modal.ClickButton(d, "Deselect All")
                         ' The notice's answer is queued before Save, since Save with nothing
                         ' selected shows that notice modally.
                         Modal.Answer(Sub(box)
                                          notice = box.Controls("labelTitle").Text
                                          Modal.ClickButton(box, "OK")
                                      End Sub)
                         Modal.ClickButton(d, "Save")
                         ' After the notice is dismissed the dialog is still visible, so the user
                         ' can change the selection and save again.
                         stayed = d.Visible
                         Modal.ClickButton(d, "Select All")
                         CType(Find(d, "comboFormats"), ComboBox).SelectedIndex = 3   ' PNG: one file each
                         Modal.Answer(Sub(box) ChooseFolder(box, folder))
                         Modal.ClickButton(d, "Save")
                     End Sub)
        artist.SaveACopy()

        Assert.Equal("There are no workspaces selected.", notice)
        Assert.True(stayed)
        ' The files are sorted before comparing, because Directory.GetFiles does not promise any
        ' order.
        Assert.Equal({"Workspace 1.png", "Workspace 2.png"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Runs the print path from the options dialog through preview and back, then prints a page
    ''' directly, then tries the real printer.
    ''' </summary>
    <Fact>
    Public Sub PrintShowsTheOptionsPreviewsAgainAndReachesThePrinter()
        ' No printer is installed here: the list is empty, Mono's preview shows "No printers are
        ' installed." where the page would be, and Print stops at the device (InvalidPrinterException).
        Dim artist As New Artist()
        artist.AddWorkspace()
        artist.Project.Name = "Sketch"
        Dim printer As New PagePrinter(artist.Project)
        ' The copy count set on the document should appear in the dialog; the first recorded entry
        ' checks it as "2".
        printer.Document.PrinterSettings.Copies = 2
        Dim seen As New List(Of String)
        Modal.Answer(Sub(d)
                         ' Records project name, copies box text and printer count as
                         ' "name/copies/count", which must match the first expected entry.
                         seen.Add(Find(d, "labelProjectName").Text & "/" & Find(d, "numCopies").Text & "/" & CType(Find(d, "comboPrinters"), ComboBox).Items.Count)
                         CType(Find(d, "numCopies"), NumericUpDown).Value = 3
                         CType(Find(d, "radioFitToPage"), RadioButton).Checked = True
                         Modal.Answer(Sub(preview) ClosePreview(preview, seen))
                         ' Show Preview opens the preview modally; ClosePreview closes it, and
                         ' then cancels the options dialog that reopens.
                         Modal.ClickButton(d, "Show Preview...")
                     End Sub)
        ' Print returns False because the reopened options dialog was cancelled.
        Assert.False(printer.Print())

        Assert.Equal({"Sketch/2/" & PrinterSettings.InstalledPrinters.Count, "PrintPreviewDialog", "No printers are installed.", "ProjectPrintDialog"}, seen)
        ' The 3 typed into the dialog still reached the printer settings, even though the print
        ' was cancelled.
        Assert.Equal(3, printer.Document.PrinterSettings.Copies)
        ' The page the preview or printer asks for is drawn as chosen: fit to page stretches to the page.
        Dim settings As PageSettings = printer.Document.DefaultPageSettings
        settings.PaperSize = New PaperSize("Letter", 850, 1100)
        ' Letter is 850x1100 in hundredths of an inch. With fit to page chosen, drawing the page
        ' scales the workspace to exactly those bounds.
        printer.PrintOnePage(settings)
        Assert.Equal(settings.Bounds.Size, artist.Project.SelectedWorkspace.ScaledSize)

        Modal.Answer(Sub(d) Modal.ClickButton(d, "Print"))
        ' Clicking Print goes on to the device, which fails here with InvalidPrinterException.
        Assert.Throws(Of InvalidPrinterException)(Function() printer.Print())
    End Sub

    ''' <summary>
    ''' Checks that Cancel returns no capture, which capture type each radio button picks, the
    ''' countdown before capturing, and how the selection form turns a drag into a rectangle.
    ''' </summary>
    <Fact>
    Public Sub ScreenCaptureCancelsOrCountsDownToTheCaptureAndSelectsByDragging()
        ' The owner stays unshown: with no window manager under Xvfb a shown window cannot be minimised.
        Using owner As New Form()
            Dim capturer As New ScreenCapturer With {.DelayTime = 0}
            Modal.Answer(Sub(d) Modal.ClickButton(d, "Cancel"))
            ' A cancelled capture dialog returns Nothing.
            Assert.Null(capturer.ShowDialog(owner))

            Dim types As New List(Of ScreenCaptureDialog.ScreenCaptureTypes)
            Modal.Answer(Sub(d)
                             For Each name As String In {"radioActiveApp", "radioCustom", "radioEntireScreen"}
                                 CType(d.Controls(name), RadioButton).PerformClick()
                                 ' Each radio is clicked in turn and the dialog's CaptureType read
                                 ' at once; the expected array gives the mapping.
                                 types.Add(CType(d, ScreenCaptureDialog).CaptureType)
                             Next
                             Modal.ClickButton(d, "Capture!")
                         End Sub)
            Dim clock As Stopwatch = Stopwatch.StartNew()
            ' The capture itself calls user32/gdi32, which do not exist here: the path ends there,
            ' after the owner was minimised and the one-second countdown ran.
            Assert.Throws(Of EntryPointNotFoundException)(Function() capturer.ShowDialog(owner))
            ' 900 ms leaves slack under the one-second countdown, so timer granularity cannot fail
            ' the test.
            Assert.True(clock.ElapsedMilliseconds >= 900)
            Assert.Equal(FormWindowState.Minimized, owner.WindowState)
            Assert.Equal(New ScreenCaptureDialog.ScreenCaptureTypes() {ScreenCaptureDialog.ScreenCaptureTypes.ActiveWindow, ScreenCaptureDialog.ScreenCaptureTypes.UserSelection, ScreenCaptureDialog.ScreenCaptureTypes.ActiveScreen}, types.ToArray())
        End Using

        Using selection As New ScreenCapturer.ScreenSelectionForm With {.BackgroundImage = New Bitmap(300, 200)}
            Modal.Answer(Sub(f)
                             ' The drag starts at (100,80) and ends at (40,120), so it runs up and
                             ' to the left.
                             Mouse(f, "MouseDown", 100, 80)
                             Mouse(f, "MouseMove", 40, 120)
                             Mouse(f, "MouseUp", 40, 120)
                         End Sub)
            selection.ShowDialog()
            ' Dragged up-left; released, the form closed.
            Assert.Equal(New Rectangle(40, 80, 60, 40), selection.SelectionRect)
            Assert.False(selection.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub NoticesShowTitleAndBodyAndTheExceptionsBuildTheirTexts()
        Dim seen As New List(Of String)
        ' Records each notice as "title|text|button" and presses the button. It is queued once for
        ' each dialog, since every Modal.Answer handles one modal form.
        Dim answer As Action(Of Form) = Sub(f)
                                            seen.Add(f.Controls("labelTitle").Text & "|" & f.Controls("textInfo").Text & "|" & f.Controls("buttonOK").Text)
                                            CType(f.Controls("buttonOK"), Button).PerformClick()
                                        End Sub
        Modal.Answer(answer)
        ExceptionNotifier.Show("It broke.", "Details", True)
        Dim duplicate As New DuplicateWorkspaceNameException("Page")
        Modal.Answer(answer)
        duplicate.ShowExceptionDialog()
        ' The notifier's button reads "Close" while the exception dialog's reads "OK".
        Assert.Equal({"It broke.|Details|Close", "Duplicate workspace name.|The workspace name 'Page' is being used already.|OK"}, seen)

        Dim missing As New SavedProjectDependencyNotFoundException("Tools, Version=1.0")
        Assert.Equal("This project depends on a file you don't have.", missing.Title)
        ' The message is built from fixed text, two CRLFs and the signature in quotes.
        Assert.Equal("The project you are trying to open was saved using an add-on or other library that you do not have." & vbCrLf & vbCrLf & "Signature of the missing dependency: 'Tools, Version=1.0'", missing.Message)
        Dim failed As New AddonLibraryLoadFailedException(GetType(Artist).Assembly, "Why.")
        Assert.Equal("An add-on failed to load.", failed.Title)
        ' Info joins the assembly's location, a fixed explanation and the given reason, each
        ' separated by a blank line.
        Assert.Equal("The add-on located at '" & GetType(Artist).Assembly.Location & "' failed to load." & vbCrLf & vbCrLf & "For advanced users a description of why the library failed to load is below." & vbCrLf & vbCrLf & "Why.", failed.Info)
    End Sub

    ''' <summary>
    ''' Checks that SmoothLabel draws its image and text, that FormPictureEffect blends into a
    ''' panel's corner and follows a resize, and that PDFBrowser shows its dialog.
    ''' </summary>
    <Fact>
    Public Sub SmoothLabelPictureEffectAndPDFBrowserDraw()
        Dim red As New Bitmap(16, 16)
        Graphics.FromImage(red).Clear(Color.Red)
        Using form As New Form With {.ClientSize = New Size(500, 400)}
            Dim label As New SmoothLabel With {.Size = New Size(120, 20), .BackColor = Color.White, .ForeColor = Color.Black, .Text = "WWW", .Image = red}
            Dim panel As New DoubleBufferedPanel With {.Size = New Size(300, 200), .BackColor = Color.White}
            Dim effect As New FormPictureEffect With {.Image = red, .Size = New Size(100, 100), .Blend = 0.5, .Effect = panel}
            form.Controls.Add(panel)
            form.Controls.Add(label)
            Dim text As Bitmap = Snap(label)
            ' The 16x16 red image is drawn at the label's left, so (8,8) is inside it.
            Assert.Equal(Color.Red.ToArgb(), text.GetPixel(8, 8).ToArgb())
            ' A dark pixel somewhere right of the image, from x = 16 to 115, shows the text was
            ' drawn.
            Assert.True(Enumerable.Range(16, 100).Any(Function(x) Enumerable.Range(0, 20).Any(Function(y) text.GetPixel(x, y).R < 100)))

            ' 100x100 at half opacity at the bottom right, pushed 10 px past the edges: from (210,110).
            Dim painted As Bitmap = Snap(panel)
            ' Half-opaque red over white gives R near 255 and G = B near 128, which is the range
            ' Pink accepts; (260,160) is inside the square starting at (210,110).
            Assert.True(Pink(painted.GetPixel(260, 160)))
            ' x = 205 is left of the square's edge at 210, so it is still white.
            Assert.Equal(Color.White.ToArgb(), painted.GetPixel(205, 160).ToArgb())
            form.Show()
            Dim paints As Integer
            AddHandler panel.Paint, Sub(s, e) paints += 1
            ' Once the form is shown, resizing repaints the panel. The square moves to start at
            ' (310,210), so (360,260) is pink.
            panel.Size = New Size(400, 300)
            Assert.True(paints > 0)
            Assert.True(Pink(Snap(panel).GetPixel(360, 260)))
        End Using

        Dim shown As String = Nothing
        Modal.Answer(Sub(f)
                         shown = f.Text & "|" & f.Controls("labelTitle").Text & "|" & (CType(f.Controls("pictureSymbol"), PictureBox).Image IsNot Nothing)
                         f.Close()
                     End Sub)
        Using browser As New PDFBrowser()
            browser.ShowDialog()
        End Using
        ' Expected form caption, title label text, and that a symbol image is set.
        Assert.Equal("PDF Browser|Acrobat PDF Browser|True", shown)
    End Sub

#Region " Helpers "

    ''' <summary>Reaches the printer's page handler, as the print controller would with a page.</summary>
    Private Class PagePrinter : Inherits ProjectPrinter
        ''' <summary>
        ''' Exposes ProjectPrinter's page handler, so a page can be drawn without a print
        ''' controller.
        ''' </summary>
        Public Sub New(ByVal project As Project)
            MyBase.New(project)
        End Sub
        Public Sub PrintOnePage(ByVal settings As PageSettings)
            ' The page bounds serve as both margin and page rectangle, on an 850x1100 bitmap that
            ' matches Letter in hundredths.
            PrintPage(Document, New PrintPageEventArgs(Graphics.FromImage(New Bitmap(850, 1100)), settings.Bounds, settings.Bounds, settings))
        End Sub
    End Class

    ''' <summary>Closes Mono's preview with its "no printer" box, and cancels the print dialog that opens again.</summary>
    Private Shared Sub ClosePreview(ByVal preview As Form, ByVal seen As List(Of String))
        ' Mono's message box may open before or after the preview. If it is not open yet, an
        ' answer is queued for it; otherwise it is handled at once.
        seen.Add(preview.GetType().Name)
        Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
        If box Is Nothing Then
            Modal.Answer(Sub(b) ClosePreview(preview, seen, b))
        Else
            ClosePreview(preview, seen, box)
        End If
    End Sub

    Private Shared Sub ClosePreview(ByVal preview As Form, ByVal seen As List(Of String), ByVal box As Form)
        ' Records the message text, closes the box, and queues a Cancel for the options dialog
        ' that opens again after the preview, before closing the preview.
        seen.Add(Modal.MessageText(box))
        box.Close()
        Modal.Answer(Sub(d)
                         seen.Add(d.GetType().Name)
                         Modal.ClickButton(d, "Cancel")
                     End Sub)
        preview.Close()
    End Sub

    ''' <summary>Mono's folder browser: the folder goes to the dialog the form belongs to, then OK.</summary>
    Private Shared Sub ChooseFolder(ByVal box As Form, ByVal folder As String)
        ' The folder box reaches its dialog only through the private "owner" field, read here by
        ' reflection. Setting SelectedPath there is what the caller sees once OK is clicked.
        Dim dialog As FolderBrowserDialog = CType(box.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box), FolderBrowserDialog)
        dialog.SelectedPath = folder
        Modal.ClickButton(box, "OK")
    End Sub

    Private Shared Function NewFolder() As String
        ' A GUID with no separators gives each test its own folder, so runs cannot see each
        ' other's files.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "copies-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    Private Shared Function Find(ByVal form As Control, ByVal name As String) As Control
        ' Searches nested controls and takes the first match; a missing name throws instead of
        ' returning Nothing.
        Return form.Controls.Find(name, True)(0)
    End Function

    Private Shared Sub Click(ByVal browser As WorkspaceBrowser, ByVal thumbnail As WorkspaceBrowser.ThumbnailInformation)
        Dim r As Rectangle = thumbnail.SelectionRectangle
        ' Only MouseDown is raised, at the thumbnail's centre, because the browser's selection
        ' responds to it.
        Mouse(browser, "MouseDown", r.X + r.Width \ 2, r.Y + r.Height \ 2)
    End Sub

    Private Shared Function Pink(ByVal c As Color) As Boolean
        ' Accepts a near-white red channel with equal green and blue between 100 and 160, which is
        ' red blended half over white.
        Return c.R > 240 AndAlso c.G > 100 AndAlso c.G < 160 AndAlso c.G = c.B
    End Function

    Private Shared Function Titles(ByVal browser As WorkspaceBrowser) As IEnumerable(Of String)
        Return browser.Thumbnails.Cast(Of WorkspaceBrowser.ThumbnailInformation)().Select(Function(x) x.Text)
    End Function

    Private Shared Function Picked(ByVal browser As WorkspaceBrowser) As String
        ' One character per thumbnail in collection order, "1" if selected, so "101" means the
        ' first and third.
        Return String.Concat(browser.Thumbnails.Cast(Of WorkspaceBrowser.ThumbnailInformation)().Select(Function(x) If(x.Selected, "1", "0")))
    End Function

#End Region

End Class
