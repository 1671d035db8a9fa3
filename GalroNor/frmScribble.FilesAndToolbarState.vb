' Gives the form its document file handling and toolbar syncing around the ink editor Scribble1:
' saving, opening, importing, exporting and printing its Agilix Ink document, and keeping toolbar1
' in step with the editor. Me.Tag holds the path of the current file, with Nothing meaning
' untitled. Save, Saveas, both Open overloads and DoImport share that path, and CheckSaved reads
' Scribble1.Modified before Open replaces a document. Open sends .mgln files to the native loader
' and .tif files through DoImport, which builds a fresh untitled document. Print fills
' fPrintPhysicalRectangles and resets fPrintPage and fPrintRectangle before calling
' PrintDocument1.Print, while the toolbar methods rebuild button state and icons from the editor's
' selection, flags and colours.
Imports System.IO
Imports System.Drawing.Printing

Partial Public Class frmScribble
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the caller may go on and replace the document: nothing is unsaved, the
    ''' user chose No, or Save succeeded. Cancel, a cancelled save dialog or a failed save all
    ''' return False, so the caller stops.
    ''' </summary>
    Private Function CheckSaved() As Boolean
        If Scribble1.Modified Then
            Dim answer As DialogResult = MessageBox.Show("Do you want to save this document?", _
             "Save document", _
             MessageBoxButtons.YesNoCancel)

            If answer = System.Windows.Forms.DialogResult.Yes Then
                Return Save()
            ElseIf answer = System.Windows.Forms.DialogResult.No Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Writes to the path in Me.Tag and asks for a path first only when the document is untitled.
    ''' FileMode.Create overwrites an existing file from the start. Modified is cleared only after
    ''' Document.Save returns, so a failed write leaves the document dirty, shows the error and
    ''' returns False.
    ''' </summary>
    Private Function Save() As Boolean
        Dim fstream As FileStream
        Try
            If (Me.Tag = Nothing) Then
                If (SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    ' Storing the chosen path means later saves go straight to this file without
                    ' asking again.
                    Me.Tag = SaveFileDialog1.FileName
                Else
                    Return False
                End If
            End If
            fstream = New FileStream(Me.Tag, FileMode.Create, FileAccess.ReadWrite)
            Me.Scribble1.Document.Save(fstream)
            Me.Scribble1.Modified = False
            Return True
        Catch ex As Exception
            MessageBox.Show(Me, "Unable to save file: " & Me.Tag & "" & Chr(10) & "" & ex.Message, "Error saving file", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Finally
            Try
                fstream.Dispose()
            Catch ex As Exception
            End Try
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Unlike Save, always asks for a path even when Me.Tag already holds one, and puts the new
    ''' file name in the window caption. A cancelled dialog returns False with Me.Tag unchanged.
    ''' </summary>
    Private Function Saveas() As Boolean

        Dim fstream As FileStream
        Try
            If (SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                Me.Tag = SaveFileDialog1.FileName
            Else
                Return False
            End If
            fstream = New FileStream(Me.Tag, FileMode.Create, FileAccess.ReadWrite)
            Me.Text = System.IO.Path.GetFileName(Me.Tag) & " -Galronor"
            Me.Scribble1.Document.Save(fstream)
            Me.Scribble1.Modified = False
            Return True

        Catch ex As Exception
            MessageBox.Show(Me, "Unable to save file: " & Me.Tag & "" & Chr(10) & "" & ex.Message, "Error saving file", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Finally
            Try
                fstream.Dispose()
            Catch ex As Exception
            End Try
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Offers to save pending changes first, then acts on the chosen file's extension: .mgln is
    ''' loaded as a native document, .tif is imported as images, and any other extension changes
    ''' nothing.
    ''' </summary>
    Private Sub Open()
        If Not CheckSaved() Then
            Exit Sub
        End If

        If (OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            If System.IO.Path.GetExtension(Me.OpenFileDialog1.FileName) = ".mgln" Then

                Dim fstream As FileStream
                Try
                    fstream = New FileStream(Me.OpenFileDialog1.FileName, FileMode.Open, FileAccess.Read)

                    ' The file is loaded into a new Document, which is assigned only after Load
                    ' returns, so a bad file leaves the current document, Me.Tag and the Modified
                    ' flag as they were.
                    Dim doc As New Agilix.Ink.Scribble.Document
                    doc.Load(fstream)
                    Me.Text = System.IO.Path.GetFileName(Me.OpenFileDialog1.FileName) & " - GalroNor"
                    Me.Scribble1.Document = doc
                    Me.Scribble1.Modified = False
                    ' Me.Tag now points at the opened file, so a later Save writes back to it
                    ' without a dialog.
                    Me.Tag = OpenFileDialog1.FileName

                Catch ex As Exception
                    MessageBox.Show(Me, "Unable to open file: " & Me.OpenFileDialog1.FileName & "" & Chr(10) & "" & ex.Message, "Error opening file", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Finally
                    If fstream IsNot Nothing Then fstream.Dispose()
                End Try
            ElseIf System.IO.Path.GetExtension(Me.OpenFileDialog1.FileName) = ".tif" Then
                ' Sets the editor's stationery to the stock college-rule kind, then imports the
                ' TIFF through the image case (3) of DoImport.
                Me.Scribble1.Stationery = Agilix.Ink.Stationery.CreateStockStationeryWithTitle(Agilix.Ink.StationeryStockType.CollegeRule, 19050)
                DoImport(Me.OpenFileDialog1.FileName, 3)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as the dialog overload for a path given by the caller. The file is not
    ''' checked for existence first, so a missing .mgln file reaches the catch and is reported
    ''' there.
    ''' </summary>
    Private Sub Open(ByVal filename As String)
        If Not CheckSaved() Then
            Exit Sub
        End If

        If System.IO.Path.GetExtension(filename) = ".mgln" Then

            Dim fstream As FileStream
            Try
                fstream = New FileStream(filename, FileMode.Open, FileAccess.Read)

                Dim doc As New Agilix.Ink.Scribble.Document
                doc.Load(fstream)
                Me.Text = System.IO.Path.GetFileName(filename) & " - GalroNor"
                Me.Scribble1.Document = doc
                Me.Scribble1.Modified = False
                Me.Tag = filename

            Catch ex As Exception
                MessageBox.Show(Me, "Unable to open file: " & filename & "" & Chr(10) & "" & ex.Message, "Error opening file", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Finally
                If fstream IsNot Nothing Then fstream.Dispose()
            End Try
        ElseIf System.IO.Path.GetExtension(filename) = ".tif" Then
            Me.Scribble1.Stationery = Agilix.Ink.Stationery.CreateStockStationeryWithTitle(Agilix.Ink.StationeryStockType.CollegeRule, 19050)
            DoImport(filename, 3)
        End If
    End Sub

    ''' <summary>
    ''' Shows a print dialog preset to all pages, works out how each selected page is cut to fit the
    ''' printable area, and stores the result in fPrintPhysicalRectangles before starting
    ''' PrintDocument1. Any exception, whether from the dialog or the renderer, is shown in a
    ''' Printing Error box.
    ''' </summary>
    Private Sub Print()
        Try

            ' Blocks until the document's background analysis finishes, before pages are counted
            ' and rendered.
            Me.Scribble1.Document.WaitForBackgroundAnalysis()

            ' edit this to customize what pages to print
            Me.PrintDocument1.PrinterSettings.FromPage = 1
            ' ToPage and MaximumPage both start at the page count, so the dialog offers pages 1 to
            ' Count and the default range covers all of them.
            Me.PrintDocument1.PrinterSettings.ToPage = Me.Scribble1.Document.Pages.Count
            Me.PrintDocument1.PrinterSettings.MaximumPage = Me.Scribble1.Document.Pages.Count

            Dim dlg As PrintDialog = New PrintDialog
            dlg.AllowSelection = False
            dlg.AllowSomePages = True
            dlg.ShowNetwork = True
            dlg.Document = Me.PrintDocument1

            If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

                Dim pageRenderer As Agilix.Ink.Scribble.Renderer

                Dim printPaperSize As PaperSize = dlg.Document.DefaultPageSettings.PaperSize
                Dim printResolution As PrinterResolution = dlg.Document.DefaultPageSettings.PrinterResolution

                ' calculated area for drawing:
                Dim printRect As Rectangle = New Rectangle(CInt(printResolution.X / 4), CInt(printResolution.Y / 4), CInt((printPaperSize.Width * printResolution.X / 100) - (printResolution.X / 2)), CInt((printPaperSize.Height * printResolution.Y / 100) - (printResolution.Y * 3 / 4)))

                ' printRect is in printer dots: PaperSize is in hundredths of an inch, so Width *
                ' X / 100 is the paper width in dots. The rectangle starts a quarter inch in from
                ' the left and top, and is half an inch narrower and three quarters of an inch
                ' shorter than the paper. For Letter (850 by 1100) at 600 dpi this gives 4800 by
                ' 6150 dots at (150, 150). Multiplying by 2540 per inch gives 20320 by 26035
                ' himetric units.
                Dim printHimetricWidth As Integer = CInt(printRect.Width * 2540 / printResolution.X)
                Dim printHimetricHeight As Integer = CInt(printRect.Height * 2540 / printResolution.Y)

                pageRenderer = New Agilix.Ink.Scribble.Renderer(Me.Scribble1.Document)

                fPrintPhysicalRectangles.Clear()
                ' The list is indexed by page, so the pages before FromPage hold Nothing.
                fPrintPhysicalRectangles.AddRange(New Object(dlg.PrinterSettings.FromPage - 2) {})
                ' AddRange adds FromPage - 1 Nothing entries, and none when FromPage is 1 because
                ' New Object(-1) {} is empty. Each Insert at i therefore lands at the end of the
                ' list, and entry i belongs to page i. The loop stops at the smaller of ToPage and
                ' the page count, using zero-based indices.
                Dim i As Integer = (dlg.PrinterSettings.FromPage - 1)
                Do While i < Math.Min(Me.Scribble1.Document.Pages.Count, dlg.PrinterSettings.ToPage)
                    Dim printRectangleWithMargins As Rectangle

                    ' center page if it has a fixed width
                    Dim centeredMarginX As Int32

                    ' Centres pages whose stationery has a minimum width: the margin is half the
                    ' spare himetric width, never negative and capped at 1905. With the 20320-wide
                    ' area above and MinWidth 18000, (20320 - 18000) / 2 = 1160, which is under
                    ' the cap, so 1160 is used.
                    centeredMarginX = Math.Min(Math.Max(printHimetricWidth - Me.Scribble1.Document.Pages(i).Stationery.MinWidth, 0) / 2, 1905)

                    Dim marginX As Int32
                    Dim marginY As Int32

                    ' The himetric margin is turned back into dots, so 1160 at 600 dpi becomes
                    ' 1160 * 600 / 2540, about 274. The vertical margin reuses the horizontal
                    ' value, so the area is inset by the same amount on all four sides.
                    marginX = centeredMarginX * printResolution.X / 2540
                    marginY = centeredMarginX * printResolution.Y / 2540

                    printRectangleWithMargins = printRect
                    printRectangleWithMargins.Inflate(-marginX, -marginY)

                    ' Inflate with negative values shrinks the rectangle on both sides, and the
                    ' shrunk size is converted back to himetric for the renderer.
                    Dim physicalPageSize As Size = New Size(CInt(printRectangleWithMargins.Width * 2540 / printResolution.X), CInt(printRectangleWithMargins.Height * 2540 / printResolution.Y))

                    ' The renderer's result for page i at this size is stored at index i, and the
                    ' same size is passed for both size arguments.
                    fPrintPhysicalRectangles.Insert(i, pageRenderer.GetPhysicalPages(i, physicalPageSize, physicalPageSize))
                    i += 1
                Loop

                ' With FromPage 1 and a document with no pages, the list stays empty and nothing
                ' is sent to the printer.
                If (fPrintPhysicalRectangles.Count > 0) Then

                    ' The print position is reset to the first selected page's zero-based index
                    ' and rectangle 0 before Print runs, so no position is carried over from an
                    ' earlier job.
                    fPrintPage = dlg.PrinterSettings.FromPage - 1
                    fPrintRectangle = 0



                    ' now that we've initialized the print vars, start printing

                    Me.PrintDocument1.Print()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Printing Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Reads filename into a new document with the converter chosen by filetype (1 Journal, 2 ISF,
    ''' 3 image, 4 rich text, 5 plain text, 6 print job), then puts it in the editor as untitled and
    ''' modified. Opening with FileShare.ReadWrite lets it read files that another process still
    ''' holds open for writing. Any failure, including opening the file, is shown in an error box
    ''' and leaves the current document in place.
    ''' </summary>
    Private Sub DoImport(ByVal filename As String, ByVal filetype As Integer)
        Dim newDoc As Agilix.Ink.Scribble.Document

        Try
            newDoc = Nothing

            Dim fstream As FileStream
            fstream = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Try


                Select Case filetype

                    Case 1
                        ' import journal
                        newDoc = Agilix.Ink.Converters.Journal.ImportScribble(fstream, Nothing)
                        Exit Select

                    Case 2
                        ' import ISF
                        newDoc = New Agilix.Ink.Scribble.Document
                        ' The ISF importer fills a page that already exists, so one empty page is
                        ' created first and the file lands on page 0.
                        newDoc.Pages.Add(New Agilix.Ink.Scribble.Page(newDoc))
                        Agilix.Ink.Converters.Isf.ImportPage(newDoc.Pages(0), fstream, Nothing)

                    Case 3
                        ' import image
                        Dim p As Bitmap = New Bitmap(fstream)
                        newDoc = New Agilix.Ink.Scribble.Document

                        ' Each frame of a multipage TIFF becomes its own page, and a single-frame
                        ' image gives one page. Each frame is selected, re-encoded as TIFF into a
                        ' memory stream and rewound to position 0, so the importer reads it from
                        ' the start.
                        For i As Integer = 0 To p.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page) - 1

                            newDoc.Pages.Add(New Agilix.Ink.Scribble.Page(newDoc))

                            p.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, i)
                            Dim memStream As MemoryStream = New MemoryStream

                            p.Save(memStream, System.Drawing.Imaging.ImageFormat.Tiff)
                            memStream.Position = 0
                            Agilix.Ink.Converters.Image.ImportPage(newDoc.Pages(i), memStream, Nothing)
                            memStream.Close()
                            memStream.Dispose()

                        Next
                        ' The bitmap is disposed before fstream is closed, because a GDI+ Bitmap
                        ' built from a stream needs that stream for its whole lifetime.
                        p.Dispose()

                    ' Both text importers are given the same fixed page size of 18850 by 25000.
                    Case 4
                        ' import RichText
                        newDoc = Agilix.Ink.Converters.RichText.ImportScribble(fstream, New Size(18850, 25000), Nothing)

                    Case 5
                        ' import PlainText
                        newDoc = Agilix.Ink.Converters.PlainText.ImportScribble(fstream, New Size(18850, 25000), Nothing)

                    Case 6
                        ' import EMF returns bitmap and only used when Print to valnotix
                        newDoc = Agilix.Ink.Converters.PrintJob.ImportScribble(fstream, Nothing)


                End Select

                fstream.Close()

                Me.Scribble1.Document = newDoc

                ' mark that we have a new, untitled file
                Me.Tag = Nothing
                ' fFileName keeps the source's base name, so scan.tif gives scan. Modified is set
                ' so that CheckSaved asks before the imported document is replaced.
                fFileName = Path.GetFileNameWithoutExtension(filename)

                Me.Scribble1.Modified = True
            Finally
                fstream.Dispose()
            End Try
        Catch ex As Exception
            MessageBox.Show(Me, "Unable to import file: " & filename & "" & Chr(10) & "" & ex.Message, "Error importing file", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Writes the editor's document to filename in the format picked by Filetype, and
    ''' FileMode.Create replaces any existing file. ISF (1) and image (3) write only the page at
    ''' Scribble1.PageIndex, while MHTML, rich text and plain text write the whole document. For 6
    ''' no converter runs, so the file is left created but empty. Errors are reported with the
    ''' save-file caption.
    ''' </summary>
    Private Sub DoExport(ByVal filename As String, ByVal Filetype As Integer)
        Try
            Dim fstream As FileStream
            fstream = New FileStream(filename, FileMode.Create, FileAccess.ReadWrite)
            Try
                Select Case Filetype
                    Case 1
                        ' save as ISF
                        Agilix.Ink.Converters.Isf.ExportPage(Me.Scribble1.Document, Me.Scribble1.PageIndex, fstream)
                        Exit Select

                    Case 2
                        ' export as MHTML
                        Agilix.Ink.Converters.Mhtml.ExportScribble(Me.Scribble1.Document, fstream)
                        Exit Select

                    Case 3
                        ' export as Image
                        Agilix.Ink.Converters.Image.ExportPage(Me.Scribble1.Document, Me.Scribble1.PageIndex, fstream)
                        Exit Select

                    Case 4
                        ' export as RichText
                        Agilix.Ink.Converters.RichText.ExportScribble(Me.Scribble1.Document, fstream)
                        Exit Select

                    Case 5
                        ' export as PlainText
                        Agilix.Ink.Converters.PlainText.ExportScribble(Me.Scribble1.Document, fstream)
                        Exit Select

                    Case 6
                        ' export for Print to valnotix so does not need
                        Exit Select

                End Select
                fstream.Close()

            Finally
                fstream.Dispose()
            End Try
        Catch ex As Exception
            MessageBox.Show(Me, "Unable to save file: " & filename & "" & Chr(10) & "" & ex.Message, "Error saving file", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the editor's current state onto toolbar1. The edit buttons are enabled from the Can
    ''' queries, and the format buttons take the selection's formatting from GetCommandStatus.
    ''' </summary>
    Private Sub ChangeToolBarState()

        ' The two toolbar handlers are detached while Checked and Value are set, so these changes
        ' made in code are not handled as user actions. They are attached again at the end.
        RemoveHandler toolbar1.ToolClick, AddressOf Me.toolbar1_ToolClick
        RemoveHandler toolbar1.ToolValueChanged, AddressOf Me.toolbar1_ToolValueChanged
        toolbar1.Tools("Undo").SharedProps.Enabled = Me.Scribble1.Scribble.CanUndo()
        toolbar1.Tools("Redo").SharedProps.Enabled = Me.Scribble1.Scribble.CanRedo()
        toolbar1.Tools("Copy").SharedProps.Enabled = Me.Scribble1.Scribble.CanCopy()
        toolbar1.Tools("Paste").SharedProps.Enabled = Me.Scribble1.Scribble.CanPaste()
        toolbar1.Tools("Cut").SharedProps.Enabled = Me.Scribble1.Scribble.CanCut()
        toolbar1.Tools("Delete").SharedProps.Enabled = Me.Scribble1.Scribble.CanDelete()
        Dim formatStatus As Agilix.Ink.FormatCommand
        formatStatus = New Agilix.Ink.FormatCommand
        Me.Scribble1.GetCommandStatus(formatStatus)

        CType(toolbar1.Tools("Bold"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = formatStatus.State.Bold
        CType(toolbar1.Tools("Italic"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = formatStatus.State.Italic
        CType(toolbar1.Tools("Underline"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = formatStatus.State.Underline
        ' Each alignment test only ever checks its own button, and an alignment outside these
        ' three leaves every alignment button as it was.
        If (formatStatus.State.Alignment = Agilix.Ink.Alignment.LeftJustified) Then
            CType(toolbar1.Tools("Left"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = True
        End If
        If (formatStatus.State.Alignment = Agilix.Ink.Alignment.RightJustified) Then
            CType(toolbar1.Tools("Right"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = True
        End If
        If (formatStatus.State.Alignment = Agilix.Ink.Alignment.Centered) Then
            CType(toolbar1.Tools("Center"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = True
        End If
        ' Bullets and NumberList are set as a pair, so at most one ends up checked here. Any other
        ' list format leaves both unchanged.
        If (formatStatus.State.ListFormat = Agilix.Ink.ListFormat.Bullet) Then
            CType(toolbar1.Tools("Bullets"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = True
            CType(toolbar1.Tools("NumberList"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = False
        End If
        If (formatStatus.State.ListFormat = Agilix.Ink.ListFormat.Numbered) Then
            CType(toolbar1.Tools("Bullets"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = False
            CType(toolbar1.Tools("NumberList"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = True

        End If
        CType(toolbar1.Tools("Fontname"), Infragistics.Win.UltraWinToolbars.FontListTool).Value = formatStatus.State.FontName
        CType(toolbar1.Tools("FoneSize"), Infragistics.Win.UltraWinToolbars.ComboBoxTool).Value = formatStatus.State.FontSize
        AddHandler toolbar1.ToolClick, AddressOf Me.toolbar1_ToolClick
        AddHandler toolbar1.ToolValueChanged, AddressOf Me.toolbar1_ToolValueChanged

    End Sub

    ''' <summary>
    ''' Rebuilds the Flags toolbar from ScribbleToolbar1.Flags: flag index i becomes a button keyed
    ''' by the string of i, so three flags give keys 0, 1 and 2, each with that flag's icon. A tool
    ''' is added to toolbar1's shared Tools collection only when its key is not there yet, so
    ''' repeated refreshes reuse the tool already registered under that key. The Flags toolbar then
    ''' gets an instance of it.
    ''' </summary>
    Private Sub RefreshInfraToolBar()
        toolbar1.Toolbars("Flags").Tools.Clear()
        For i As Integer = 0 To Me.ScribbleToolbar1.Flags.Count - 1
            Dim t As Infragistics.Win.UltraWinToolbars.ButtonTool
            t = New Infragistics.Win.UltraWinToolbars.ButtonTool(CStr(i))
            t.SharedProps.Category = "Flags"
            t.SharedProps.AppearancesSmall.Appearance.Image = Agilix.Ink.Scribble.FlagImages.GetImage(Me.ScribbleToolbar1.Flags(i).IconIndex)
            If Not toolbar1.Tools.Exists(t.Key) Then
                toolbar1.Tools.Add(t)
            End If
            toolbar1.Toolbars("Flags").Tools.AddTool(CStr(i))
        Next
    End Sub
    ''' <summary>
    ''' Imports an image file onto the first page of the current document instead of building a new
    ''' one, and leaves Me.Tag and Modified unchanged. Errors reach the caller after the stream is
    ''' closed.
    ''' </summary>
    Private Sub ImportImage(ByVal filename As String)

        Dim fstream As FileStream
        fstream = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Try
            Agilix.Ink.Converters.Image.ImportPage(Me.Scribble1.Document.Pages(0), fstream, Nothing)
        Finally
            fstream.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Redraws toolbar icons in the current colours. The Pen and Highlighter icons get a colour
    ''' band painted over a copy of their present image, and the six thickness buttons get fresh 16
    ''' by 16 images showing a centred horizontal line.
    ''' </summary>
    Private Sub UpdateToolBarButtons()
        Dim initimage As System.Drawing.Image = toolbar1.Tools("Pen").SharedProps.AppearancesSmall.Appearance.Image
        Dim initHimage As System.Drawing.Image = toolbar1.Tools("Highlighter").SharedProps.AppearancesSmall.Appearance.Image

        ' Create bitmap from image contained in image resource
        Dim p As Bitmap = New Bitmap(initimage)
        Dim g As Graphics = Graphics.FromImage(p)
        ' The rectangle starts at row 13, so on a 16-pixel icon it colours the bottom three rows
        ' and the rest falls outside the bitmap.
        g.FillRectangle(New SolidBrush(Me.selectedPenColor), 0, 13, 16, 16)
        toolbar1.Tools("Pen").SharedProps.AppearancesSmall.Appearance.Image = p

        Dim ph As Bitmap = New Bitmap(initHimage)
        g = Graphics.FromImage(ph)
        g.FillRectangle(New SolidBrush(Me.selectedBrushColor), 0, 13, 16, 16)
        toolbar1.Tools("Highlighter").SharedProps.AppearancesSmall.Appearance.Image = ph

        ' ========================== show different thickness of pens on toolbar button

        Dim fine As Bitmap = New Bitmap(16, 16)
        Dim medium As Bitmap = New Bitmap(16, 16)
        Dim thick As Bitmap = New Bitmap(16, 16)
        Dim pTfine As Bitmap = New Bitmap(16, 16)
        Dim pTmedium As Bitmap = New Bitmap(16, 16)
        Dim pTthick As Bitmap = New Bitmap(16, 16)

        Dim thickness As Int32 = 100
        Dim penWidth As Int32 = CInt(thickness / 100)
        ' thickness / 100 gives widths of 1, 3 and 5 pixels for 100, 300 and 500. The start row
        ' (16 - width) / 2 is a Double assigned to Int32, which rounds half to even: 7.5 becomes
        ' 8, 6.5 becomes 6 and 5.5 becomes 6.
        Dim centeredStartYPos As Int32 = (16 - penWidth) / 2

        g = Graphics.FromImage(fine)
        g.FillRectangle(New SolidBrush(Me.selectedPenColor), 0, centeredStartYPos, 16, penWidth)

        thickness = 300
        penWidth = CInt(thickness / 100)
        centeredStartYPos = (16 - penWidth) / 2

        g = Graphics.FromImage(medium)
        g.FillRectangle(New SolidBrush(Me.selectedPenColor), 0, centeredStartYPos, 16, penWidth)

        thickness = 500
        penWidth = CInt(thickness / 100)
        centeredStartYPos = (16 - penWidth) / 2

        g = Graphics.FromImage(thick)
        g.FillRectangle(New SolidBrush(Me.selectedPenColor), 0, centeredStartYPos, 16, penWidth)

        ' highlighter options 

        thickness = 100
        penWidth = CInt(thickness / 100)
        centeredStartYPos = (16 - penWidth) / 2

        ' The highlighter samples repeat the same three widths in selectedBrushColor instead of
        ' the pen colour.
        g = Graphics.FromImage(pTfine)
        g.FillRectangle(New SolidBrush(Me.selectedBrushColor), 0, centeredStartYPos, 16, penWidth)

        thickness = 300
        penWidth = CInt(thickness / 100)
        centeredStartYPos = (16 - penWidth) / 2

        g = Graphics.FromImage(pTmedium)
        g.FillRectangle(New SolidBrush(Me.selectedBrushColor), 0, centeredStartYPos, 16, penWidth)

        thickness = 500
        penWidth = CInt(thickness / 100)
        centeredStartYPos = (16 - penWidth) / 2

        g = Graphics.FromImage(pTthick)
        g.FillRectangle(New SolidBrush(Me.selectedBrushColor), 0, centeredStartYPos, 16, penWidth)

        ' Marker (2mm) is the key of the thickest pen button and receives the 5-pixel sample.
        toolbar1.Tools("Fine").SharedProps.AppearancesSmall.Appearance.Image = fine
        toolbar1.Tools("Medium").SharedProps.AppearancesSmall.Appearance.Image = medium
        toolbar1.Tools("Marker (2mm)").SharedProps.AppearancesSmall.Appearance.Image = thick
        toolbar1.Tools("HighLiteThin").SharedProps.AppearancesSmall.Appearance.Image = pTfine
        toolbar1.Tools("HighLiteMedium").SharedProps.AppearancesSmall.Appearance.Image = pTmedium
        toolbar1.Tools("HighLiteThick").SharedProps.AppearancesSmall.Appearance.Image = pTthick

    End Sub

End Class
