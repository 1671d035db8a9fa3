Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports Agilix.Ink
Imports Agilix.Ink.Scribble
Imports Infragistics.Win.UltraWinToolbars
Imports Microsoft.Win32

''' <summary>GalroNor's jobs, behind the licence check, through frmScribble's own handlers.</summary>
Public Class ScribbleTests

    ''' <summary>
    ''' frmScribble in the state a granted licence leaves: built with its real constructor (the
    ''' refusal closed), then InitializeComponent run and doNotLoad set by reflection, and shown,
    ''' which raises Load. Click does what the dock area does on a user's click; the form's timer
    ''' then runs, as it does between a user's clicks. PickFile and PickColor answer the next Mono
    ''' file or colour dialog as a user fills and confirms it.
    ''' </summary>
    Private NotInheritable Class Scribble
        Implements IDisposable

        ''' <summary>
        ''' These flags reach private and Friend instance members; Item, Run, Click and the dialog
        ''' helpers all use them.
        ''' </summary>
        Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Public ReadOnly Form As GalroNor.frmScribble
        ''' <summary>
        ''' The toolbar manager and the editor are looked up once, after Show, and kept for the life
        ''' of the fixture.
        ''' </summary>
        Public ReadOnly Bars As UltraToolbarsManager
        Public ReadOnly Editor As ScribbleContainer

        ''' <summary>
        ''' The flags string is written to the registry before the form is built, so Load reads it.
        ''' The default empty string leaves the Flags toolbar with no buttons, which the flag
        ''' definition test relies on.
        ''' </summary>
        Public Sub New(Optional ByVal registryFlags As String = "")
            ' The key is under the current user and outlasts the test, so each fixture overwrites
            ' the value rather than inheriting the previous test's flags.
            Registry.CurrentUser.CreateSubKey("Software\Agilix\Ink\Scribble").SetValue("Flags", registryFlags)
            ' Mono's file dialogs open on the desktop folder and stop on a warning where it is missing.
            Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
            ' The answer must be queued before the constructor runs. The constructor shows the
            ' licence refusal modally and does not return until that box is closed.
            Modal.Answer(Sub(box) box.Close())
            Form = New GalroNor.frmScribble()
            ' Both steps must come before Show, which raises Load. The refused constructor leaves
            ' the form with no controls, so InitializeComponent builds them here.
            GetType(GalroNor.frmScribble).GetMethod("InitializeComponent", Hidden).Invoke(Form, Nothing)
            GetType(GalroNor.frmScribble).GetField("doNotLoad", Hidden).SetValue(Form, True)
            Form.Show()
            ' Item resolves these names only after the controls exist, so a wrong name throws here
            ' rather than inside a test.
            Bars = CType(Me("toolbar1"), UltraToolbarsManager)
            Editor = CType(Me("Scribble1"), ScribbleContainer)
        End Sub

        ''' <summary>A private field or a Friend control of the form.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                ' A field of that name wins; otherwise the property is read. If neither exists,
                ' GetProperty returns Nothing and the call throws.
                Dim field As FieldInfo = GetType(GalroNor.frmScribble).GetField(name, Hidden)
                If field IsNot Nothing Then Return field.GetValue(Form)
                Return GetType(GalroNor.frmScribble).GetProperty(name, Hidden).GetValue(Form, Nothing)
            End Get
        End Property

        ''' <summary>Calls a private method of the form that takes one String.</summary>
        Public Sub Run(ByVal name As String, ByVal argument As String)
            ' Matching on a single String parameter selects that overload, so a private method
            ' that has other overloads is still found without an ambiguity error.
            GetType(GalroNor.frmScribble).GetMethod(name, Hidden, Nothing, {GetType(String)}, Nothing).Invoke(Form, {argument})
        End Sub

        ''' <summary>What the dock area does when the user clicks the tool (on a bar or in a menu).</summary>
        Public Sub Click(ByVal key As String)
            ' The top dock area is passed both as the target and as the source argument of
            ' ClickTool, the same path a user's click takes.
            Dim area As Object = Me("_frmScribble_Toolbars_Dock_Area_Top")
            GetType(UltraToolbarsDockArea).GetMethod("ClickTool", Hidden).Invoke(area, {Bars.Tools(key), area})
            ' The click handler detaches itself while it runs and attaches itself again at its end.
            Dim handler As FieldInfo = GetType(UltraToolbarsManager).GetField("ToolClickEvent", Hidden)
            ' When the handler's delegate field is set again, its run has ended, so Click returns
            ' only after the command is done. A disposed form also ends the wait, as when Exit
            ' closes it. After three seconds Wait gives up, and the test's next assertion reports
            ' the failure.
            Wait(Function() Form.IsDisposed OrElse handler.GetValue(Bars) IsNot Nothing)
        End Sub

        ''' <summary>Lets the form run until the condition holds (3 s at most).</summary>
        Public Shared Sub Wait(ByVal condition As Func(Of Boolean))
            ' The condition is checked before any pumping, so Wait returns at once if it already
            ' holds.
            Dim until As Date = Date.Now.AddSeconds(3)
            While Not condition() AndAlso Date.Now < until
                ' DoEvents lets timers run while the test waits, including queued Modal answers
                ' and the form's own timer. The short sleep keeps the loop from spinning.
                Application.DoEvents()
                Threading.Thread.Sleep(5)
            End While
        End Sub

        ''' <summary>Fills the next file dialog (file type, file name) and clicks Open or Save; then
        ''' thenAnswer answers the window that follows, if given.</summary>
        Public Shared Sub PickFile(ByVal path As String, Optional ByVal filterIndex As Integer = 1, Optional ByVal thenAnswer As Action(Of Form) = Nothing)
            ' The answered window is the dialog's form. Its owner field holds the FileDialog,
            ' whose private controls are then filled as a user would fill them.
            Modal.Answer(Sub(d)
                             Dim dialog As Object = d.GetType().GetField("owner", Hidden).GetValue(d)
                             Dim part As Func(Of String, Control) = Function(n) CType(GetType(FileDialog).GetField(n, Hidden).GetValue(dialog), Control)
                             ' filterIndex counts file types from 1 while the combo box counts
                             ' from 0, so a filterIndex of 5 selects entry 4.
                             CType(part("fileTypeComboBox"), ComboBox).SelectedIndex = filterIndex - 1
                             part("fileNameComboBox").Text = path
                             ' The follow-up answer is queued before the click, because the button
                             ' may open a modal box, an error or a confirmation, and PerformClick
                             ' does not return until that box closes.
                             If thenAnswer IsNot Nothing Then Modal.Answer(thenAnswer)
                             CType(part("openSaveButton"), Button).PerformClick()
                         End Sub)
        End Sub

        ''' <summary>Sets the colour in the next colour dialog and clicks OK.</summary>
        Public Shared Sub PickColor(ByVal color As Color)
            Modal.Answer(Sub(d)
                             ' The colour is set on the ColorDialog behind the answered form
                             ' before OK is clicked, so the dialog returns it as the user's
                             ' choice.
                             CType(d.GetType().GetField("owner", Hidden).GetValue(d), ColorDialog).Color = color
                             Modal.ClickButton(d, "OK")
                         End Sub)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not Form.IsDisposed Then
                ' Clearing Modified first keeps Close from asking whether to save, which would
                ' leave an unanswered modal box. A form that Exit already closed is skipped.
                Editor.Modified = False
                Form.Close()
                Form.Dispose()
            End If
        End Sub
    End Class

    Private Shared Function NewFolder() As String
        ' A GUID in N form makes the folder name unique, and each test removes the folder
        ' recursively at its end.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "scribble-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Private Shared Function SavedNote(ByVal file As String, ByVal ParamArray texts As String()) As String
        Dim doc As New Document
        ' One page is added per text, in order, and each text goes on the page just added. The
        ' note is then written with Document.Save.
        For Each text As String In texts
            doc.Pages.Add(New Page(doc))
            doc.Pages(doc.Pages.Count - 1).Text = text
        Next
        ' FileMode.Create truncates an existing file. The path is returned so the call can be
        ' passed straight to Open or PickFile.
        Using stream As New FileStream(file, FileMode.Create)
            doc.Save(stream)
        End Using
        Return file
    End Function

    Private Shared Function Reopened(ByVal file As String) As Document
        ' Loading into a fresh Document checks the bytes on disk, apart from the editor's copy.
        Dim doc As New Document
        Using stream As New FileStream(file, FileMode.Open)
            doc.Load(stream)
        End Using
        Return doc
    End Function

    Private Shared Function Pixel(ByVal tool As ToolBase, ByVal x As Integer, ByVal y As Integer) As Integer
        ' Reads one pixel of the tool's small icon as ARGB, which the tests use to check that
        ' icons are repainted in the current colours. It throws if the image is not a Bitmap.
        Return CType(tool.SharedProps.AppearancesSmall.Appearance.Image, Bitmap).GetPixel(x, y).ToArgb()
    End Function

    <Fact>
    Public Sub LoadSetsTitleColoursPaperZoomRegistryFlagsAndImages_AndOpensANamedFile()
        Dim folder As String = NewFolder()
        ' Flags are given as number:name pairs joined by semicolons. The assertions below show
        ' that %20 in a name comes back as a space.
        Using s As New Scribble("1:Urgent;4:Call%20back")
            ' Under the test host Command() holds the host's own arguments, which name no note.
            Assert.Equal(If(Command().Length > 0, Command() & "- GalroNor", "GalroNor"), s.Form.Text)
            ' Load starts with a black pen and a yellow highlighter brush, and the icon pixels
            ' checked below show those colours.
            Assert.Equal(Color.Black, s("selectedPenColor"))
            Assert.Equal(Color.Yellow, s("selectedBrushColor"))
            ' Load sets prescription letter paper, whereas New gives plain Letter.
            Assert.Equal(StationeryStockType.PrescriptionLetter, s.Editor.Stationery.StockType)
            ' Drop-down index 4 matches a zoom of 1.0. The zoom test shows each step is 0.25, so
            ' index 5 is 1.25 and index 3 is 0.75.
            Assert.Equal(4, CType(s.Bars.Tools("ZoomDropDown"), ComboBoxTool).SelectedIndex)
            Assert.Equal(1.0F, s.Editor.Zoom)
            ' Only the names are kept, in registry order, and each flag gets one button on the
            ' Flags toolbar.
            Assert.Equal({"Urgent", "Call back"}, CType(s("ScribbleToolbar1"), ScribbleToolbar).Flags.Select(Function(f) f.Name))
            Assert.Equal(2, s.Bars.Toolbars("Flags").Tools.Count)
            Assert.Equal(Color.Black.ToArgb(), Pixel(s.Bars.Tools("Pen"), 0, 15))
            Assert.Equal(Color.Yellow.ToArgb(), Pixel(s.Bars.Tools("Highlighter"), 0, 15))
            Assert.Equal(Color.Black.ToArgb(), Pixel(s.Bars.Tools("Marker (2mm)"), 8, 6))
            Assert.False(s.Editor.Modified)

            ' Load hands a file named on the command line to Open(filename); the host's command
            ' line names none, so that call is made here with a note's path.
            s.Run("Open", SavedNote(Path.Combine(folder, "visit.mgln"), "one", "two"))
            ' The title names the file without its folder, followed by " - GalroNor".
            Assert.Equal("visit.mgln - GalroNor", s.Form.Text)
            Assert.Equal("two", s.Editor.Document.Pages(1).Text)

            ' A missing file is reported and leaves the open note.
            Dim shown As String = Nothing
            ' Queued before Open, because the error box is modal and Open returns only once it is
            ' closed.
            Modal.Answer(Sub(box)
                             shown = Modal.MessageText(box)
                             box.Close()
                         End Sub)
            s.Run("Open", Path.Combine(folder, "gone.mgln"))
            ' The message starts with the full path, and the unchanged title shows the open note
            ' was kept.
            Assert.StartsWith("Unable to open file: " & Path.Combine(folder, "gone.mgln"), shown)
            Assert.Equal("visit.mgln - GalroNor", s.Form.Text)
        End Using
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub NewGivesOneLetterPage()
        Using s As New Scribble()
            Dim old As Document = s.Editor.Document
            s.Click("new")
            ' New replaces the Document object instead of clearing it, and Single requires exactly
            ' one page.
            Assert.NotSame(old, s.Editor.Document)
            Assert.Equal(StationeryStockType.Letter, s.Editor.Document.Pages.Single().Stationery.StockType)
        End Using
    End Sub

    <Fact>
    Public Sub OpenReadsANoteOrATiff_AndKeepsTheNoteOnABadFile()
        Dim folder As String = NewFolder()
        Using s As New Scribble()
            ' The dialog answer must be queued before the click. Filter 1 is the Open dialog's
            ' first file type.
            Scribble.PickFile(SavedNote(Path.Combine(folder, "chart.mgln"), "a", "b"))
            s.Click("Open")
            Assert.Equal("chart.mgln - GalroNor", s.Form.Text)
            ' Pages come back in their saved order, and a freshly opened note is not marked
            ' modified.
            Assert.Equal({"a", "b"}, s.Editor.Document.Pages.Select(Function(p) p.Text))
            Assert.False(s.Editor.Modified)

            File.WriteAllText(Path.Combine(folder, "bad.mgln"), "not a note")
            Dim shown As String = Nothing
            ' The third argument catches the error box that follows the dialog.
            Scribble.PickFile(Path.Combine(folder, "bad.mgln"), 1, Sub(box)
                                                                      shown = Modal.MessageText(box)
                                                                      box.Close()
                                                                  End Sub)
            s.Click("Open")
            Assert.StartsWith("Unable to open file: " & Path.Combine(folder, "bad.mgln"), shown)
            Assert.Equal("chart.mgln - GalroNor", s.Form.Text)

            ' A page per frame: libgdiplus writes every frame of a multi-frame TIFF when one frame is
            ' saved, and into a stream with broken offsets, so here the scan has a single frame.
            Using scan As New Bitmap(8, 6)
                scan.Save(Path.Combine(folder, "scan.tif"), Imaging.ImageFormat.Tiff)
            End Using
            Scribble.PickFile(Path.Combine(folder, "scan.tif"))
            s.Click("Open")
            ' The single-frame 8 by 6 TIFF, picked under the first file type, opens as one page
            ' whose image keeps that size.
            Assert.Equal(New Size(8, 6), s.Editor.Document.Pages.Single().Image.Size)
        End Using
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub SaveAndSaveAsWriteTheNoteAndClearModified()
        Dim folder As String = NewFolder()
        Using s As New Scribble()
            s.Editor.Document.Pages(0).Text = "first"
            ' The second page is left empty, so the saved note must keep an empty page.
            s.Editor.Document.Pages.Add(New Page(s.Editor.Document))
            ' An untitled note's first Save asks for a file name through the dialog.
            Scribble.PickFile(Path.Combine(folder, "a.mgln"))
            s.Click("Save")
            Assert.False(s.Editor.Modified)
            Assert.Equal({"first", ""}, Reopened(Path.Combine(folder, "a.mgln")).Pages.Select(Function(p) p.Text))
            ' Saved again to the same file without asking.
            s.Editor.Document.Pages(0).Text = "second"
            s.Click("Save")
            Assert.Equal("second", Reopened(Path.Combine(folder, "a.mgln")).Pages(0).Text)

            s.Editor.Document.Pages(1).Text = "copy"
            ' Save As always asks, and afterwards Save writes to the newly chosen file.
            Scribble.PickFile(Path.Combine(folder, "b.mgln"))
            s.Click("Save As...")
            Assert.Equal("b.mgln -Galronor", s.Form.Text)
            Assert.False(s.Editor.Modified)
            Assert.Equal({"second", "copy"}, Reopened(Path.Combine(folder, "b.mgln")).Pages.Select(Function(p) p.Text))
            ' A shorter note saved over the file leaves none of the old bytes behind.
            s.Editor.Document.Pages(1).Text = ""
            ' This Save goes to b.mgln, the file Save As chose.
            s.Click("Save")
            Dim written As New MemoryStream
            ' The editor's own serialisation into memory gives the expected content. Had the
            ' shorter note been written without truncating, the old tail would make the file
            ' longer than these bytes.
            s.Editor.Document.Save(written)
            Assert.Equal(written.ToArray(), File.ReadAllBytes(Path.Combine(folder, "b.mgln")))
        End Using
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub ImportReadsTextRichTextImageAndInk_AndShowsTheJournalError()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "n.txt"), "plain words")
        ' A RichTextBox produces valid RTF markup for the text "rich words".
        Using box As New RichTextBox With {.Text = "rich words"}
            File.WriteAllText(Path.Combine(folder, "n.rtf"), box.Rtf)
        End Using
        Using picture As New Bitmap(20, 10)
            picture.Save(Path.Combine(folder, "n.png"), Imaging.ImageFormat.Png)
        End Using
        Dim ink As New Global.Microsoft.Ink.Ink
        ' One stroke, saved in ink serialized format, is the content of the .isf file.
        ink.Strokes.Items.Add(New Global.Microsoft.Ink.Stroke(New List(Of Point) From {New Point(0, 0), New Point(500, 500)}, New Global.Microsoft.Ink.DrawingAttributes))
        File.WriteAllBytes(Path.Combine(folder, "n.isf"), ink.Save(Global.Microsoft.Ink.PersistenceFormat.InkSerializedFormat))
        ' Plain text under the journal extension is the import that fails.
        File.WriteAllText(Path.Combine(folder, "n.jnt"), "journal")
        Using s As New Scribble()
            ' A titled note is opened first so that the end of the test can show the import did
            ' not write over it.
            s.Run("Open", SavedNote(Path.Combine(folder, "kept.mgln"), "kept"))
            ' The Import dialog's file types are numbered 5 text, 4 rich text, 3 image, 2 ink and
            ' 1 journal.
            Scribble.PickFile(Path.Combine(folder, "n.txt"), 5)
            s.Click("Import")
            ' Each import replaces the note with a single page and marks it modified.
            Assert.Equal("plain words", s.Editor.Document.Pages.Single().Text)
            Assert.True(s.Editor.Modified)
            Scribble.PickFile(Path.Combine(folder, "n.rtf"), 4)
            s.Click("Import")
            ' TrimEnd allows for a trailing line end in the imported rich text.
            Assert.Equal("rich words", s.Editor.Document.Pages.Single().Text.TrimEnd())
            Scribble.PickFile(Path.Combine(folder, "n.png"), 3)
            s.Click("Import")
            Assert.Equal(New Size(20, 10), s.Editor.Document.Pages.Single().Image.Size)
            Scribble.PickFile(Path.Combine(folder, "n.isf"), 2)
            s.Click("Import")
            Assert.Equal(1, s.Editor.Document.Pages.Single().Ink.Strokes.Count)

            Dim shown As String = Nothing
            Dim before As Document = s.Editor.Document
            Scribble.PickFile(Path.Combine(folder, "n.jnt"), 1, Sub(box)
                                                                   shown = Modal.MessageText(box)
                                                                   box.Close()
                                                               End Sub)
            s.Click("Import")
            Assert.StartsWith("Unable to import file: " & Path.Combine(folder, "n.jnt"), shown)
            ' A failed import keeps the same Document object, not just the same content.
            Assert.Same(before, s.Editor.Document)

            ' An import is a new, untitled note: Save asks for a name and leaves the opened file.
            Scribble.PickFile(Path.Combine(folder, "imported.mgln"))
            s.Click("Save")
            ' The saved file holds the last successful import, the single ISF stroke, while
            ' kept.mgln still has its own text.
            Assert.Equal(1, Reopened(Path.Combine(folder, "imported.mgln")).Pages.Single().Ink.Strokes.Count)
            Assert.Equal("kept", Reopened(Path.Combine(folder, "kept.mgln")).Pages.Single().Text)
        End Using
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub ExportWritesInkMhtmlPngRichTextAndText()
        Dim folder As String = NewFolder()
        Using s As New Scribble()
            Dim page As Page = s.Editor.Document.Pages(0)
            page.Text = "export me"
            page.Ink.Strokes.Items.Add(New Global.Microsoft.Ink.Stroke(New List(Of Point) From {New Point(0, 0), New Point(900, 300)}, New Global.Microsoft.Ink.DrawingAttributes))
            ' The names follow the Export dialog's file types in order: index i + 1 is ISF, MHTML,
            ' PNG, RTF and then text.
            Dim names As String() = {"n.isf", "n.mht", "n.png", "n.rtf", "n.txt"}
            For i As Integer = 0 To 4
                Scribble.PickFile(Path.Combine(folder, names(i)), i + 1)
                s.Click("Export")
            Next
            Dim ink As New Global.Microsoft.Ink.Ink
            ink.Load(File.ReadAllBytes(Path.Combine(folder, "n.isf")))
            Assert.Equal(1, ink.Strokes.Count)
            Assert.StartsWith("MIME-Version: 1.0", File.ReadAllText(Path.Combine(folder, "n.mht")))
            Assert.Contains("export me", File.ReadAllText(Path.Combine(folder, "n.mht")))
            Using picture As New Bitmap(Path.Combine(folder, "n.png"))
                ' RawFormat is the format of the decoded file, so this checks PNG content rather
                ' than just the .png name.
                Assert.Equal(Imaging.ImageFormat.Png.Guid, picture.RawFormat.Guid)
            End Using
            Using box As New RichTextBox With {.Rtf = File.ReadAllText(Path.Combine(folder, "n.rtf"))}
                Assert.Equal("export me", box.Text.TrimEnd())
            End Using
            Assert.Equal("export me", File.ReadAllText(Path.Combine(folder, "n.txt")))
            page.Text = "short"
            ' n.txt already exists, so OK answers the window that follows the dialog. The result
            ' "short", with nothing after it, shows the file is replaced whole: writing 5
            ' characters over the 9 of "export me" without truncating would leave "shortt me".
            Scribble.PickFile(Path.Combine(folder, "n.txt"), 5, Sub(box) Modal.ClickButton(box, "OK"))
            s.Click("Export")
            Assert.Equal("short", File.ReadAllText(Path.Combine(folder, "n.txt")))
        End Using
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub PrintOffersEveryPageAndReportsThatNoPrinterIsInstalled()
        ' Print Preview is not driven: with no printer Mono's preview controller throws while the
        ' preview paints and the dialog never returns, before the page handler's GetDeviceCaps.
        Using s As New Scribble()
            s.Editor.Document.Pages.Add(New Page(s.Editor.Document))
            Dim caption As String = Nothing
            Dim shown As String = Nothing
            ' The error box answer is queued from inside the print dialog's answer, before OK,
            ' because OK leads straight to the modal error.
            Modal.Answer(Sub(d)
                             Modal.Answer(Sub(box)
                                              caption = box.Text
                                              shown = Modal.MessageText(box)
                                              box.Close()
                                          End Sub)
                             Modal.ClickButton(d, "OK")
                         End Sub)
            s.Click("Print")
            ' The print dialog offered pages 1 to 2 of the two-page note.
            Dim settings As Printing.PrinterSettings = CType(s("PrintDocument1"), Printing.PrintDocument).PrinterSettings
            Assert.Equal({1, 2, 2}, {settings.FromPage, settings.ToPage, settings.MaximumPage})
            Assert.Equal("Printing Error", caption)
            Assert.Equal("No printers are installed.", shown)
        End Using
    End Sub

    <Fact>
    Public Sub ScreenCaptureCancelledAddsNoPage()
        ' Capture! minimises the form, counts down and then calls gdi32/user32, which cannot run here.
        Using s As New Scribble()
            Dim asked As Form = Nothing
            ' Cancel on the capture dialog stops before any capture, so the page count stays at 1.
            Modal.Answer(Sub(d)
                             asked = d
                             Modal.ClickButton(d, "Cancel")
                         End Sub)
            ' The tool key is used exactly as defined, double space included.
            s.Click("use screen  capture")
            Assert.IsType(Of SolreTix.Drawing.ScreenCaptureDialog)(asked)
            Assert.Equal(1, s.Editor.Document.Pages.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ExitAsksToSaveUnsavedChangesAndKeepsTheFlagsInTheRegistry()
        Using s As New Scribble("2:Later")
            ' One flag comes from the registry and one is added on the toolbar, so the value
            ' checked below holds both.
            CType(s("ScribbleToolbar1"), ScribbleToolbar).Flags.Add(New Flag("Kept", 3))
            s.Editor.Document.Pages(0).Text = "unsaved"
            Dim shown As String = Nothing
            ' Cancel at the save prompt keeps the form open.
            Modal.Answer(Sub(box)
                             shown = Modal.MessageText(box)
                             Modal.ClickButton(box, "Cancel")
                         End Sub)
            s.Click("Exit")
            Assert.Equal("Do you want to save this document?", shown)
            Assert.False(s.Form.IsDisposed)
            ' After the cancelled Exit, the registry holds both flags as number:name pairs joined
            ' by a semicolon: the added Flag("Kept", 3) appears as 3:Kept after 2:Later.
            Assert.Equal("2:Later;3:Kept", Registry.CurrentUser.OpenSubKey("Software\Agilix\Ink\Scribble").GetValue("Flags"))
            ' No closes the form without saving. Dispose then finds the form disposed and skips
            ' its own close.
            Modal.Answer(Sub(box) Modal.ClickButton(box, "No"))
            s.Click("Exit")
            Assert.True(s.Form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub PensHighlightersErasersLassoAndMouseSetTheMode_AndAGroupRecallsItsLastTool()
        Using s As New Scribble()
            ' The pen sizes are 50, 250 and 500, each in the default black.
            For Each pen As KeyValuePair(Of String, Integer) In New Dictionary(Of String, Integer) From {{"Fine", 50}, {"Medium", 250}, {"Marker (2mm)", 500}}
                s.Click(pen.Key)
                Dim mode As PenMode = Assert.IsType(Of PenMode)(s.Editor.StylusMode)
                Assert.Equal(New Size(pen.Value, pen.Value), mode.Size)
                Assert.Equal(Color.Black, mode.Attributes.Color)
            Next
            ' The highlighters use the same three sizes in the default yellow.
            For Each marker As KeyValuePair(Of String, Integer) In New Dictionary(Of String, Integer) From {{"HighLiteThin", 50}, {"HighLiteMedium", 250}, {"HighLiteThick", 500}}
                s.Click(marker.Key)
                Dim mode As HighlighterMode = Assert.IsType(Of HighlighterMode)(s.Editor.StylusMode)
                Assert.Equal(New Size(marker.Value, marker.Value), mode.Size)
                Assert.Equal(Color.Yellow, mode.Attributes.Color)
            Next
            ' The numbered erasers erase by point, with sizes 200, 400 and 700. EraseStroke
            ' switches to whole-stroke erasing.
            For Each eraser As KeyValuePair(Of String, Integer) In New Dictionary(Of String, Integer) From {{"Eraser1", 200}, {"Eraser2", 400}, {"Eraser3", 700}}
                s.Click(eraser.Key)
                Dim mode As EraserMode = Assert.IsType(Of EraserMode)(s.Editor.StylusMode)
                Assert.Equal(Global.Microsoft.Ink.InkOverlayEraserMode.PointErase, mode.Mode)
                Assert.Equal(eraser.Value, mode.Size)
            Next
            s.Click("EraseStroke")
            Assert.Equal(Global.Microsoft.Ink.InkOverlayEraserMode.StrokeErase, Assert.IsType(Of EraserMode)(s.Editor.StylusMode).Mode)
            s.Click("Lasso")
            Assert.IsType(Of LassoMode)(s.Editor.StylusMode)
            s.Click("Mouse")
            Assert.IsType(Of MouseMode)(s.Editor.StylusMode)

            ' Pen, Highlighter and Eraser recall the last size picked in their group, even with
            ' Mouse picked in between: Medium gives 250, HighLiteThin 50 and Eraser2 400.
            s.Click("Medium")
            s.Click("HighLiteThin")
            s.Click("Eraser2")
            s.Click("Mouse")
            s.Click("Pen")
            Assert.Equal(New Size(250, 250), Assert.IsType(Of PenMode)(s.Editor.StylusMode).Size)
            s.Click("Highlighter")
            Assert.Equal(New Size(50, 50), Assert.IsType(Of HighlighterMode)(s.Editor.StylusMode).Size)
            s.Click("Eraser")
            Assert.Equal(400, Assert.IsType(Of EraserMode)(s.Editor.StylusMode).Size)
            ' The recalled eraser's button is shown checked.
            Assert.True(CType(s.Bars.Tools("Eraser2"), StateButtonTool).Checked)
        End Using
    End Sub

    ''' <summary>A left-button drag on the control, through its own mouse handlers.</summary>
    Private Shared Sub Drag(ByVal c As Control, ByVal ParamArray points As Point())
        ' Unlike the ink tests' drag, there is no hover move before the press, and Modal.Mouse
        ' reports Left held on every event, moves included.
        Mouse(c, "MouseDown", points(0).X, points(0).Y)
        For Each p As Point In points.Skip(1)
            Mouse(c, "MouseMove", p.X, p.Y)
        Next
        Mouse(c, "MouseUp", points.Last().X, points.Last().Y)
    End Sub

    <Fact>
    Public Sub ADragWritesWithThePenOrHighlighter_ErasesWholeStrokesOrCutsThem_AndLassoThenDeleteRemovesTheEnclosed()
        Using s As New Scribble()
            s.Editor.Refresh()
            ' The assertion below shows that Color7 gives this red.
            Dim red As Color = Color.FromArgb(255, 1, 1)
            s.Click("Color7")
            s.Click("Medium")
            ' Reset here so the check below proves that the stroke itself marked the note
            ' modified.
            s.Editor.Modified = False
            Drag(s.Editor, New Point(100, 100), New Point(200, 100), New Point(300, 100))
            Dim written As Global.Microsoft.Ink.Stroke = s.Editor.Document.Pages(0).Ink.Strokes.Items.Single()
            Assert.Equal(red, written.DrawingAttributes.Color)
            ' A width of 250 is the Medium pen size.
            Assert.Equal(250, written.DrawingAttributes.Width)
            Assert.True(s.Editor.Modified)

            s.Click("EraseStroke")
            ' A vertical pass at x = 200 crosses the middle of the stroke. Stroke erase removes
            ' the stroke whole, and Undo brings it back.
            Drag(s.Editor, New Point(200, 60), New Point(200, 140))
            Assert.Equal(0, s.Editor.Document.Pages(0).Ink.Strokes.Count)
            s.Editor.Scribble.Undo()
            Assert.Equal(250, s.Editor.Document.Pages(0).Ink.Strokes.Items.Single().DrawingAttributes.Width)

            s.Click("Eraser3")
            ' Point erase of size 700 cuts a gap at x = 200 and leaves two pieces, both still red.
            Drag(s.Editor, New Point(200, 60), New Point(200, 140))
            Dim pieces As List(Of Global.Microsoft.Ink.Stroke) = s.Editor.Document.Pages(0).Ink.Strokes.Items
            Assert.Equal(2, pieces.Count)
            Assert.All(pieces, Sub(piece) Assert.Equal(red, piece.DrawingAttributes.Color))
            ' The second piece is the one to the right of the gap.
            Dim right As Global.Microsoft.Ink.Stroke = pieces(1)

            s.Click("Lasso")
            ' The lasso box runs from x = 80 to 205 and surrounds only the left piece, up to the
            ' gap. Delete then removes that piece and leaves the right piece as the same object.
            Drag(s.Editor, New Point(80, 80), New Point(205, 80), New Point(205, 120), New Point(80, 120))
            s.Click("Delete")
            Assert.Same(right, s.Editor.Document.Pages(0).Ink.Strokes.Items.Single())

            s.Click("HighLiteThick")
            Drag(s.Editor, New Point(100, 200), New Point(300, 200))
            Dim marked As Global.Microsoft.Ink.DrawingAttributes = s.Editor.Document.Pages(0).Ink.Strokes.Items.Last().DrawingAttributes
            Assert.Equal(500, marked.Width)
            ' The highlighter stroke is partly transparent: neither opaque at 0 nor fully clear at
            ' 255.
            Assert.InRange(marked.Transparency, 1, 254)
        End Using
    End Sub

    <Fact>
    Public Sub AColourRecoloursThePenInPenModeElseTheHighlighter_AndCustomTakesTheDialogsColour()
        Using s As New Scribble()
            Dim red As Color = Color.FromArgb(255, 1, 1)
            s.Click("Fine")
            ' In pen mode a colour button recolours the pen and repaints both the Pen and Fine
            ' icons.
            s.Click("Color7")
            Assert.Equal(red, Assert.IsType(Of PenMode)(s.Editor.StylusMode).Attributes.Color)
            Assert.Equal(red.ToArgb(), Pixel(s.Bars.Tools("Pen"), 0, 15))
            Assert.Equal(red.ToArgb(), Pixel(s.Bars.Tools("Fine"), 8, 8))

            Dim blue As Color = Color.FromArgb(1, 1, 255)
            ' Lasso is not pen mode, so the colour goes to the highlighter and the stylus switches
            ' to it, while the pen keeps its red.
            s.Click("Lasso")
            s.Click("Color4")
            Assert.Equal(blue, Assert.IsType(Of HighlighterMode)(s.Editor.StylusMode).Attributes.Color)
            Assert.Equal(blue.ToArgb(), Pixel(s.Bars.Tools("Highlighter"), 0, 15))
            Assert.Equal(red.ToArgb(), Pixel(s.Bars.Tools("Pen"), 0, 15))

            Dim custom As Color = Color.FromArgb(10, 200, 30)
            ' Queued before the click. Custome opens the colour dialog, the chosen colour is
            ' applied to the highlighter like a palette colour, and Color14 is shown checked.
            Scribble.PickColor(custom)
            s.Click("Custome")
            Assert.Equal(custom.ToArgb(), Assert.IsType(Of HighlighterMode)(s.Editor.StylusMode).Attributes.Color.ToArgb())
            Assert.True(CType(s.Bars.Tools("Color14"), StateButtonTool).Checked)
        End Using
    End Sub

    <Fact>
    Public Sub EditCommandsActOnTheEditor()
        Dim folder As String = NewFolder()
        Using s As New Scribble()
            Dim pages As PageCollection = s.Editor.Document.Pages
            pages(0).Text = "alpha"
            ' Copy and the other edit commands act on the current page's text through the system
            ' clipboard, which the test reads back.
            s.Click("Copy")
            Assert.Equal("alpha", Clipboard.GetText())
            s.Click("Cut")
            Assert.Equal("", pages(0).Text)
            s.Click("Paste")
            ' Two pastes append the text twice. Undo takes back only the last paste, and Redo
            ' repeats it.
            s.Click("Paste")
            Assert.Equal("alphaalpha", pages(0).Text)
            s.Click("Undo")
            Assert.Equal("alpha", pages(0).Text)
            s.Click("Redo")
            Assert.Equal("alphaalpha", pages(0).Text)

            pages.Add(New Page(s.Editor.Document))
            pages.Add(New Page(s.Editor.Document))
            pages(1).Text = "beta"
            pages(2).Text = "beta too"
            ' The find prompt is answered with "beta". The first match is page index 1, and Find
            ' next moves on to page 2, whose "beta too" also contains it.
            Modal.Answer(Sub(prompt)
                             prompt.Controls("txtText").Text = "beta"
                             Modal.ClickButton(prompt, "OK")
                         End Sub)
            s.Click("Find")
            Assert.Equal(1, s.Editor.PageIndex)
            s.Click("Find next")
            Assert.Equal(2, s.Editor.PageIndex)
            ' Copy as text copies the current page, which is now page 2.
            s.Click("Copy as text")
            Assert.Equal("beta too", Clipboard.GetText())

            ' Group gives both shapes group 1, Ungroup resets them to 0, and Delete empties the
            ' page's shapes.
            pages(2).Shapes.AddRange({New RectangleElement, New StarElement})
            s.Click("Group")
            Assert.Equal({1, 1}, pages(2).Shapes.Select(Function(shape) shape.Group))
            s.Click("Ungroup")
            Assert.Equal({0, 0}, pages(2).Shapes.Select(Function(shape) shape.Group))
            s.Click("Delete")
            Assert.Empty(pages(2).Shapes)

            Using picture As New Bitmap(12, 7)
                picture.Save(Path.Combine(folder, "p.png"), Imaging.ImageFormat.Png)
            End Using
            Scribble.PickFile(Path.Combine(folder, "p.png"))
            ' The picture goes onto the current page and keeps its 12 by 7 size.
            s.Click("Picture")
            Assert.Equal(New Size(12, 7), pages(2).Image.Size)
        End Using
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub DefineFlagsRebuildsTheFlagsToolbar_AndAFlagButtonMarksThePage()
        Using s As New Scribble()
            ' The flag dialog is answered by adding a flag named Urgent with icon 2.
            Modal.Answer(Sub(d)
                             Modal.ClickButton(d, "Add")
                             d.Controls("txtName").Text = "Urgent"
                             CType(d.Controls("numIcon"), NumericUpDown).Value = 2
                             Modal.ClickButton(d, "OK")
                         End Sub)
            s.Click("Define Flags")
            Dim button As ToolBase = s.Bars.Toolbars("Flags").Tools.Cast(Of ToolBase)().Single()
            ' The only button is keyed "0", and its icon matches icon 2 from FlagImages at the
            ' sampled pixel.
            Assert.Equal("0", button.Key)
            Assert.Equal(CType(FlagImages.GetImage(2), Bitmap).GetPixel(8, 4), CType(button.SharedProps.AppearancesSmall.Appearance.Image, Bitmap).GetPixel(8, 4))
            ' Clicking that key marks the current page with the flag, including its name and icon
            ' index.
            s.Click("0")
            Dim flag As Flag = s.Editor.Document.Pages(0).Flags.Single()
            Assert.Equal("Urgent", flag.Name)
            Assert.Equal(2, flag.IconIndex)
        End Using
    End Sub

    <Fact>
    Public Sub ShapesBecomeTheInsertModeInTheCurrentColour_AndArrowHasAnArrowhead()
        Using s As New Scribble()
            Dim green As Color = Color.FromArgb(0, 128, 0)
            ' The colour is chosen before any shape tool, and every shape tool then builds its
            ' shape with that line colour.
            Scribble.PickColor(green)
            s.Click("Color")
            ' Triangle and Yield Sign share TriangleElement and differ by TriangleType. Line and
            ' Arrow share LineElement and differ only by EndArrow.
            Dim kinds As New Dictionary(Of String, Type) From {{"Rectangle", GetType(RectangleElement)}, {"Ellipse", GetType(EllipseElement)}, {"Triangle", GetType(TriangleElement)}, {"Yield Sign", GetType(TriangleElement)}, {"Diamond", GetType(DiamondElement)}, {"Star", GetType(StarElement)}, {"Line", GetType(LineElement)}, {"Arrow", GetType(LineElement)}}
            Dim shapes As New Dictionary(Of String, ShapeElement)
            For Each kind As KeyValuePair(Of String, Type) In kinds
                s.Click(kind.Key)
                shapes(kind.Key) = Assert.IsType(Of InsertShapeMode)(s.Editor.StylusMode).Shape
                Assert.IsType(kind.Value, shapes(kind.Key))
                Assert.Equal(green.ToArgb(), shapes(kind.Key).LineColor.ToArgb())
            Next
            Assert.Equal(TriangleType.Equilateral, CType(shapes("Triangle"), TriangleElement).TriangleType)
            Assert.Equal(TriangleType.Yield, CType(shapes("Yield Sign"), TriangleElement).TriangleType)
            Assert.False(CType(shapes("Line"), LineElement).EndArrow)
            Assert.True(CType(shapes("Arrow"), LineElement).EndArrow)
        End Using
    End Sub

    <Fact>
    Public Sub PapersSetTheStationery()
        Using s As New Scribble()
            ' Each paper tool sets the editor's stationery. The two grid tools map to the
            ' hidden-margin grid types.
            Dim papers As New Dictionary(Of String, StationeryStockType) From {{"Blank", StationeryStockType.Blank}, {"Narrow", StationeryStockType.Narrow}, {"College", StationeryStockType.College}, {"Wide", StationeryStockType.Wide}, {"Small grid", StationeryStockType.SmallHorizontalHiddenMarginGridLines}, {"Grid", StationeryStockType.HorizontalHiddenMarginGridLines}}
            For Each paper As KeyValuePair(Of String, StationeryStockType) In papers
                s.Click(paper.Key)
                Assert.Equal(paper.Value, s.Editor.Stationery.StockType)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub FormatButtonsToggleAndSet_AndFontNameSizeAndColourApply()
        Using s As New Scribble()
            Dim format As FormatState = s.Editor.Document.Format
            ' The closures all read the same FormatState object, so each toggle's effect shows
            ' without a new lookup.
            Dim read As New Dictionary(Of String, Func(Of Boolean)) From {{"Bold", Function() format.Bold}, {"Italic", Function() format.Italic}, {"Underline", Function() format.Underline}}
            For Each style As KeyValuePair(Of String, Func(Of Boolean)) In read
                s.Click(style.Key)
                Assert.True(style.Value.Invoke())
                s.Click(style.Key)
                Assert.False(style.Value.Invoke())
            Next
            ' The alignment buttons set a value rather than toggle it. Bullets and NumberList turn
            ' their list format off again on a second click.
            s.Click("Right")
            Assert.Equal(Alignment.Right, format.Alignment)
            s.Click("Center")
            Assert.Equal(Alignment.Center, format.Alignment)
            s.Click("Left")
            Assert.Equal(Alignment.Left, format.Alignment)
            s.Click("Bullets")
            Assert.Equal(ListFormat.Bullets, format.ListFormat)
            s.Click("Bullets")
            Assert.Equal(ListFormat.None, format.ListFormat)
            s.Click("NumberList")
            Assert.Equal(ListFormat.Numbers, format.ListFormat)
            s.Click("NumberList")
            Assert.Equal(ListFormat.None, format.ListFormat)

            ' The dock area sets a list tool's value when the user picks from it.
            CType(s.Bars.Tools("Fontname"), FontListTool).Value = "Serif"
            Assert.Equal("Serif", format.FontName)
            ' Drop-down index 4 is 12 point.
            CType(s.Bars.Tools("FoneSize"), ComboBoxTool).SelectedIndex = 4
            Assert.Equal(12.0F, format.FontSize)
            Scribble.PickColor(Color.FromArgb(200, 0, 100))
            ' Here Color applies the picked colour to the text format.
            s.Click("Color")
            Assert.Equal(Color.FromArgb(200, 0, 100).ToArgb(), format.Color.ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub ZoomInAndOutStepTheDropDownAndSetTheZoom()
        Using s As New Scribble()
            Dim zoom As ComboBoxTool = CType(s.Bars.Tools("ZoomDropDown"), ComboBoxTool)
            ' Quick clicks, with no timer tick between them, each count.
            CType(s("Timer1"), Timer).Enabled = False
            ' One ZoomIn moves from index 4 at 1.0 to index 5 at 1.25. Two ZoomOuts then reach
            ' index 3 at 0.75, at 0.25 per step.
            s.Click("ZoomIn")
            Assert.Equal(5, zoom.SelectedIndex)
            Assert.Equal(1.25F, s.Editor.Zoom)
            s.Click("ZoomOut")
            s.Click("ZoomOut")
            Assert.Equal(3, zoom.SelectedIndex)
            Assert.Equal(0.75F, s.Editor.Zoom)
        End Using
    End Sub

    <Fact>
    Public Sub AboutOpensTheAboutBox()
        Using s As New Scribble()
            Dim shown As Form = Nothing
            Modal.Answer(Sub(about)
                             shown = about
                             Modal.ClickButton(about, "OK")
                         End Sub)
            ' The About tool opens frmAbout modally, and the queued answer closes it with OK.
            s.Click("About")
            Assert.IsType(Of GalroNor.frmAbout)(shown)
        End Using
    End Sub

    <Fact>
    Public Sub TheTimerRefreshesEnabledAndCheckedStates()
        Using s As New Scribble()
            Dim copy As ToolBase = s.Bars.Tools("Copy")
            ' With an empty page, Copy starts disabled.
            Assert.False(copy.SharedProps.Enabled)
            s.Editor.Document.Pages(0).Text = "typed"
            Dim bold As New FormatCommand
            bold.State.Bold = True
            ' A bold FormatCommand run on the editor makes Bold checked and Undo enabled once the
            ' timer refreshes the tools.
            s.Editor.ExecuteCommand(bold)
            ' Nothing is clicked, so only the form's timer can enable Copy. Wait pumps messages
            ' until it does.
            Scribble.Wait(Function() copy.SharedProps.Enabled)
            Assert.True(s.Bars.Tools("Cut").SharedProps.Enabled)
            Assert.True(s.Bars.Tools("Undo").SharedProps.Enabled)
            ' Redo stays disabled because nothing has been undone.
            Assert.False(s.Bars.Tools("Redo").SharedProps.Enabled)
            Assert.True(CType(s.Bars.Tools("Bold"), StateButtonTool).Checked)
        End Using
    End Sub

End Class
