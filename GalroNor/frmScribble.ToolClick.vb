' Handles clicks on the form's Infragistics toolbar by turning each one into a change on the
' Scribble1 ink control. The method first redirects a click on a checked Pen, Highlighter or
' Eraser popup to the sub-button last chosen in that group. It then dispatches on the clicked
' tool's category: "tools" sets the stylus mode and the group check marks, "Colors" recolours the
' pen or highlighter, "Flags" applies a flag, and every other category is matched by key to an
' edit, format, shape, page, file, zoom or dialog command. The fields selectedpen, selectedbrush,
' selectederaser, pencolorkey, brushcolorkey, selectedPenColor, selectedBrushColor, penmode and
' highmode carry choices from one click to the next. The handler detaches itself on entry and
' reattaches itself on exit.
Imports System.IO
Imports Infragistics.Win.UltraWinToolbars
Imports Agilix.Ink

Partial Public Class frmScribble
    Inherits Form


    Private Sub toolbar1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) _
    Handles toolbar1.ToolClick

        ' While the handler is detached, none of the Checked assignments made below can run this
        ' method again in the middle of a click.
        RemoveHandler toolbar1.ToolClick, AddressOf toolbar1_ToolClick

        ' tag and key start as the clicked tool's values, but the first Select may replace both
        ' with those of a remembered sub-button; category is never re-read, so the second Select
        ' still routes on the clicked tool's own category.
        Dim tag As Object = e.Tool.SharedProps.Tag
        Dim category As String = e.Tool.SharedProps.Category

        Dim key As String = e.Tool.Key

        'Auto check buttons so click both group and button to activate mode
        Select Case e.Tool.Key
            Case "Pen"

                If (CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = True) Then
                    If selectedpen Is Nothing Then
                        CType(toolbar1.Tools("Fine"), StateButtonTool).Checked = True
                        key = "Fine"
                        tag = toolbar1.Tools("Fine").SharedProps.Tag
                    Else
                        CType(toolbar1.Tools(selectedpen), StateButtonTool).Checked = True
                        key = selectedpen
                        tag = toolbar1.Tools(key).SharedProps.Tag
                    End If
                End If

            Case "Highlighter"

                If (CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = True) Then

                    If selectedbrush Is Nothing Then
                        CType(toolbar1.Tools("HighLiteThin"), StateButtonTool).Checked = True
                        key = "HighLiteThin"
                        tag = toolbar1.Tools("HighLiteThin").SharedProps.Tag
                    Else
                        CType(toolbar1.Tools(selectedbrush), StateButtonTool).Checked = True
                        key = selectedbrush
                        tag = toolbar1.Tools(key).SharedProps.Tag
                    End If

                End If

            Case "Eraser"

                ' Only key is redirected here because the eraser cases below take no size from
                ' tag.
                If (CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = True) Then
                    If selectederaser Is Nothing Then

                        CType(toolbar1.Tools("Eraser1"), StateButtonTool).Checked = True
                        key = "Eraser1"
                    Else

                        CType(toolbar1.Tools(selectederaser), StateButtonTool).Checked = True
                        key = selectederaser
                    End If
                End If


        End Select


        Select Case category
            Case "tools"

                Select Case key
                    ' Each highlighter width unchecks the other groups, builds highmode from the
                    ' stored brush colour, and makes it the active stylus mode.
                    Case "HighLiteThin", "HighLiteMedium", "HighLiteThick"
                        CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = True
                        CType(toolbar1.Tools("Lasso"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Mouse"), StateButtonTool).Checked = False
                        highmode.Attributes.AntiAliased = True
                        highmode.Attributes.Color = selectedBrushColor
                        ' tag is an Object, so the button's Tag must convert to a number; both
                        ' sides of the tip use the same value, so a Tag of 3 gives a 3 by 3 tip.
                        highmode.Size = New System.Drawing.Size(tag, tag)

                        Scribble1.StylusMode = highmode
                        ' Storing the key lets a later click on the Highlighter popup restore this
                        ' width.
                        selectedbrush = key

                        ' brushcolorkey is set in the Colors branch, so the colour button that
                        ' matches the highlighter's colour is checked again.
                        CType(toolbar1.Tools(brushcolorkey), StateButtonTool).Checked = True

                    ' This mirrors the highlighter case for penmode, selectedPenColor, selectedpen
                    ' and pencolorkey.
                    Case "Fine", "Medium", "Marker (2mm)"
                        CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = True
                        CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Lasso"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Mouse"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                        penmode.Size = New System.Drawing.Size(tag, tag)
                        penmode.Attributes.AntiAliased = True
                        penmode.Attributes.Color = selectedPenColor
                        Scribble1.StylusMode = penmode
                        selectedpen = key
                        CType(toolbar1.Tools(pencolorkey), StateButtonTool).Checked = True
                    ' The three point-erase buttons differ only in size: 200, 400 and 700. Each
                    ' click builds a new EraserMode.
                    Case "Eraser1"
                        Dim em As New EraserMode
                        em.Mode = Microsoft.Ink.InkOverlayEraserMode.PointErase
                        em.Size = 200
                        Scribble1.StylusMode = em
                        selectederaser = key
                        CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = True
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Lasso"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Mouse"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False

                    Case "Eraser2"
                        Dim em As New EraserMode
                        em.Mode = Microsoft.Ink.InkOverlayEraserMode.PointErase
                        em.Size = 400
                        Scribble1.StylusMode = em
                        selectederaser = key
                        CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = True
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Lasso"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Mouse"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                    Case "Eraser3"
                        Dim em As New EraserMode
                        em.Mode = Microsoft.Ink.InkOverlayEraserMode.PointErase
                        em.Size = 700
                        Scribble1.StylusMode = em
                        selectederaser = key

                        CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = True
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Lasso"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Mouse"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                    ' StrokeErase removes whole strokes, so no size is set. The key is still
                    ' stored so that the Eraser popup can bring this choice back.
                    Case "EraseStroke"
                        Dim em As New EraserMode
                        em.Mode = Microsoft.Ink.InkOverlayEraserMode.StrokeErase
                        Scribble1.StylusMode = em
                        selectederaser = key
                        CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = True
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Lasso"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Mouse"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                    ' Lasso installs a new LassoMode and unchecks the other group popups.
                    Case "Lasso"

                        Dim lm As New LassoMode
                        Scribble1.StylusMode = lm
                        CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False

                        CType(toolbar1.Tools("Mouse"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                    Case "Mouse"

                        ' This reads the current format state from the control and writes its
                        ' colour to the console. The value is not used anywhere else.
                        Dim mm As New MouseMode
                        Scribble1.StylusMode = mm
                        Dim fc As New FormatCommand
                        Scribble1.GetCommandStatus(fc)
                        Console.WriteLine(fc.State.Color)
                        CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Lasso"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Mouse"), StateButtonTool).Checked = True
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False

                    ' Shape only clears the other check marks. The stylus mode stays as it was.
                    Case "Shape"
                        CType(toolbar1.Tools("Pen"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Eraser"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False
                        CType(toolbar1.Tools("Lasso"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Mouse"), StateButtonTool).Checked = False
                        CType(toolbar1.Tools("Highlighter"), PopupMenuTool).Checked = False

                End Select
            Case "Colors"

                ' "Custome" opens a colour picker. OK stores the chosen colour in both back
                ' colours of Color14, which acts as the custom swatch; Cancel returns at once, so
                ' no colour is changed.
                If e.Tool.Key = "Custome" Then
                    Dim result As System.Windows.Forms.DialogResult
                    result = Me.ColorDialog1.ShowDialog()


                    If result = Windows.Forms.DialogResult.OK Then
                        toolbar1.Tools("Color14").SharedProps.AppearancesSmall.Appearance.BackColor = Me.ColorDialog1.Color
                        toolbar1.Tools("Color14").SharedProps.AppearancesSmall.Appearance.BackColor2 = Me.ColorDialog1.Color
                        CType(toolbar1.Tools("Color14"), StateButtonTool).Checked = True
                    Else
                        Return
                    End If
                End If
                Dim tool As StateButtonTool
                Dim key2 As String


                ' From here on the custom colour is handled as if Color14 had been clicked.
                If e.Tool.Key = "Custome" Then
                    key2 = "Color14"
                    tool = CType(toolbar1.Tools("Color14"), StateButtonTool)
                Else
                    key2 = e.Tool.Key
                    tool = CType(e.Tool, StateButtonTool)
                End If


                If TypeOf (Scribble1.StylusMode) Is PenMode Then

                    pencolorkey = key2
                    selectedPenColor = tool.SharedProps.AppearancesSmall.Appearance.BackColor2
                    penmode.Attributes.Color = selectedPenColor

                    Scribble1.StylusMode = penmode

                Else
                    brushcolorkey = key2
                    selectedBrushColor = tool.SharedProps.AppearancesSmall.Appearance.BackColor2
                    highmode.Attributes.Color = selectedBrushColor

                    Scribble1.StylusMode = highmode

                End If
                UpdateToolBarButtons()
            Case "Flags"
                ' For flag buttons, the key must be the decimal index of the flag in
                ' ScribbleToolbar1.Flags. A key of "2" applies Flags(2); a key that is not a
                ' number makes Integer.Parse throw.
                Dim index As Integer = Integer.Parse(e.Tool.Key)
                Scribble1.Scribble.ApplyFlag(ScribbleToolbar1.Flags(index))

            Case Else

                ' Every other category is matched by key alone, so a key must match exactly,
                ' spaces included.
                Select Case e.Tool.Key
                    Case "Cut"
                        Scribble1.Scribble.Cut()
                    Case "Copy"
                        Scribble1.Scribble.Copy()
                    Case "Paste"
                        Scribble1.Scribble.Paste()
                    Case "Delete"
                        Scribble1.Scribble.Delete()
                    Case "Undo"
                        Scribble1.Scribble.Undo()
                    Case "Redo"
                        Scribble1.Scribble.Redo()
                    Case "Find"
                        Scribble1.Scribble.Find()
                    Case "Find next"
                        Scribble1.Scribble.FindNext()
                    Case "Copy as text"
                        Scribble1.Scribble.CopyAsText()
                    Case "Convert to text"
                        Scribble1.Scribble.ConvertToText()
                    Case "Define Flags"
                        ' The dialog is given the toolbar's Flags collection. Only on OK are the
                        ' flags toolbar and this form's toolbar rebuilt.
                        Dim dialog As New Dialogs.DefineFlags
                        dialog.Flags = ScribbleToolbar1.Flags
                        If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                            ScribbleToolbar1.RefreshFlagsToolbar()
                            Me.RefreshInfraToolBar()
                        End If
                    Case "Bring to front"
                        ' These two calls act on Scribble1 itself, while the calls around them go
                        ' through Scribble1.Scribble.
                        Scribble1.BringToFront()
                    Case "Send to back"
                        Scribble1.SendToBack()
                    Case "Group"
                        Scribble1.Scribble.Group()
                    Case "Ungroup"
                        Scribble1.Scribble.Ungroup()
                    Case "Blank"
                        ' Each stationery button swaps in a new stock stationery; all six pass the
                        ' same second argument, 19050.
                        Scribble1.Stationery = Stationery.CreateStockStationeryWithTitle(StationeryStockType.Blank, 19050)
                    Case "Narrow"
                        Scribble1.Stationery = Stationery.CreateStockStationeryWithTitle(StationeryStockType.Narrow, 19050)
                    Case "College"
                        Scribble1.Stationery = Stationery.CreateStockStationeryWithTitle(StationeryStockType.College, 19050)
                    Case "Wide"
                        Scribble1.Stationery = Stationery.CreateStockStationeryWithTitle(StationeryStockType.Wide, 19050)
                    Case "Small grid"
                        Scribble1.Stationery = Stationery.CreateStockStationeryWithTitle(StationeryStockType.SmallHorizontalHiddenMarginGridLines, 19050)
                    Case "Grid"
                        Scribble1.Stationery = Stationery.CreateStockStationeryWithTitle(StationeryStockType.HorizontalHiddenMarginGridLines, 19050)
                    Case "Rectangle"
                        ' Each click builds a new element, so repeated clicks insert separate
                        ' shapes.
                        InsertShape(New RectangleElement)
                    Case "Ellipse"
                        InsertShape(New EllipseElement)
                    Case "Triangle"
                        InsertShape(New TriangleElement(TriangleType.Equilateral))
                    Case "Yield Sign"
                        InsertShape(New TriangleElement(TriangleType.Yield))
                    Case "Diamond"
                        InsertShape(New DiamondElement)
                    Case "Star"
                        InsertShape(New StarElement)
                    Case "Line"
                        InsertShape(New LineElement)
                    Case "Arrow"
                        ' Arrow is a LineElement with EndArrow set, and is inserted the same way
                        ' as Line.
                        Dim line As New LineElement
                        line.EndArrow = True
                        InsertShape(line)
                    Case "Picture"
                        Scribble1.Scribble.InsertPicture()
                    Case "Bold"
                        ' Bold is a toggle: the current state is read into oldcmd, and a fresh
                        ' command carrying the opposite value is executed. Italic and Underline
                        ' work the same way.
                        Dim cmd As New FormatCommand
                        Dim oldcmd As New FormatCommand


                        Scribble1.GetCommandStatus(oldcmd)

                        cmd.State.Bold = Not oldcmd.State.Bold

                        Scribble1.ExecuteCommand(cmd)
                    Case "Italic"
                        Dim cmd As New FormatCommand
                        Dim oldcmd As New FormatCommand


                        Scribble1.GetCommandStatus(oldcmd)

                        cmd.State.Italic = Not oldcmd.State.Italic

                        Scribble1.ExecuteCommand(cmd)


                    Case "Underline"
                        Dim cmd As New FormatCommand
                        Dim oldcmd As New FormatCommand


                        Scribble1.GetCommandStatus(oldcmd)

                        cmd.State.Underline = Not oldcmd.State.Underline

                        Scribble1.ExecuteCommand(cmd)

                    ' Alignment is set outright rather than toggled, so clicking Left twice leaves
                    ' the text left-aligned.
                    Case "Left"
                        Dim cmd As New FormatCommand
                        cmd.State.Alignment = Alignment.Left
                        Scribble1.ExecuteCommand(cmd)
                    Case "Right"
                        Dim cmd As New FormatCommand
                        cmd.State.Alignment = Alignment.Right
                        Scribble1.ExecuteCommand(cmd)
                    Case "Center"
                        Dim cmd As New FormatCommand
                        cmd.State.Alignment = Alignment.Center
                        Scribble1.ExecuteCommand(cmd)
                    Case "Bullets"
                        Dim oldcmd As New FormatCommand
                        Dim cmd As New FormatCommand


                        Scribble1.GetCommandStatus(oldcmd)

                        ' Bullets switches off when bullets are already on. From any other list
                        ' state, including numbers, it switches to bullets; the Mask marks
                        ' ListFormat as the field this command sets.
                        If oldcmd.State.ListFormat = ListFormat.Bullets Then

                            cmd.State.ListFormat = ListFormat.None

                        Else
                            cmd.State.ListFormat = ListFormat.Bullets

                        End If

                        cmd.State.Mask = FormatFlags.ListFormat

                        Scribble1.ExecuteCommand(cmd)

                    Case "NumberList"
                        Dim cmd As New FormatCommand
                        Dim oldcmd As New FormatCommand


                        Scribble1.GetCommandStatus(oldcmd)

                        ' NumberList follows the same rule with Numbers in place of Bullets.
                        If oldcmd.State.ListFormat = ListFormat.Numbers Then

                            cmd.State.ListFormat = ListFormat.None

                        Else
                            cmd.State.ListFormat = ListFormat.Numbers

                        End If
                        cmd.State.Mask = FormatFlags.ListFormat

                        Scribble1.ExecuteCommand(cmd)

                    Case "ZoomIn"
                        ' Zoom moves the drop-down one step and stops at either end. With five
                        ' zoom levels and index 4 selected, ZoomIn does nothing; at index 0,
                        ' ZoomOut does nothing.
                        If CType(toolbar1.Tools("ZoomDropDown"), ComboBoxTool).SelectedIndex < CType(toolbar1.Tools("ZoomDropDown"), ComboBoxTool).ValueList.ValueListItems.Count - 1 Then
                            CType(toolbar1.Tools("ZoomDropDown"), ComboBoxTool).SelectedIndex += 1
                        End If

                    Case "ZoomOut"
                        If CType(toolbar1.Tools("ZoomDropDown"), ComboBoxTool).SelectedIndex > 0 Then
                            CType(toolbar1.Tools("ZoomDropDown"), ComboBoxTool).SelectedIndex -= 1
                        End If
                    Case "Print"
                        Me.Print()


                    Case "Print Preview"
                        Me.PrintPreviewDialog1.ShowDialog()

                    Case "Save"
                        Save()
                    Case "Open"
                        Open()
                    Case "Save As..."
                        Saveas()
                    Case "new"
                        NewProject()
                    Case "Exit"
                        Close()
                    Case "Import"

                        ' FilterIndex is 1-based, so DoImport receives 1 for .jnt, 2 for .isf, 3
                        ' for images, 4 for .rtf and 5 for .txt. Reordering the filter string
                        ' changes which importer is used.
                        Dim dialog As New OpenFileDialog
                        dialog.Title = "Import File"
                        dialog.CheckFileExists = True
                        dialog.Filter = "Windows Journal Note (*.jnt)|*.jnt|Ink Serialized Format (*.isf)|*.isf|Image|*.tif;*.bmp;*.gif;*.png;*.jpg;*.wmf|Rich text (*.rtf)|*.rtf|Plain text (*.txt)|*.txt"
                        If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                            Me.DoImport(dialog.FileName, dialog.FilterIndex)
                        End If
                    Case "Export"
                        ' The same 1-based rule applies here: 1 is .isf, 2 is .mht, 3 is .png, 4
                        ' is .rtf and 5 is .txt.
                        Dim dialog As New SaveFileDialog
                        dialog.Title = "Export File"
                        dialog.Filter = "Ink Serialized Format (*.isf)|*.isf|Mhtml|*.mht|*.Png|*.png|Rich text (*.rtf)|*.rtf|Plain text (*.txt)|*.txt"
                        If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                            Me.DoExport(dialog.FileName, dialog.FilterIndex)
                        End If
                    Case "use screen  capture"
                        Dim capture As New SolreTix.Drawing.ScreenCapturer
                        ' The capturer returns Nothing when no image is taken, and then no page is
                        ' added.
                        Dim image As System.Drawing.Bitmap = capture.ShowDialog(Me)

                        If image Is Nothing Then
                            Return
                        End If
                        ' The capture always goes onto a new page appended to the end, which is
                        ' why the import below targets Pages(Count - 1).
                        Me.Scribble1.Document.Pages.Add(New Agilix.Ink.Scribble.Page(Me.Scribble1.Document))
                        Dim memstream As New MemoryStream

                        ' The bitmap is encoded as BMP into memory and disposed once encoded. The
                        ' stream is then rewound to 0 so the importer reads from the first byte.
                        image.Save(memstream, System.Drawing.Imaging.ImageFormat.Bmp)
                        image.Dispose()
                        memstream.Position = 0

                        ' The stream is closed only after ImportPage returns, because the importer
                        ' reads from it during the call.
                        Agilix.Ink.Converters.Image.ImportPage(Me.Scribble1.Document.Pages(Me.Scribble1.Document.Pages.Count - 1), memstream, Nothing)
                        memstream.Close()


                    Case "About"
                        ' The About form is modal, so this click is not finished until the form is
                        ' closed.
                        Dim newform As New frmAbout
                        newform.ShowDialog()

                End Select
        End Select

        ' Reattached once the clicked tool has been handled; removed first because the timer's
        ' ChangeToolBarState may already have reattached it while a dialog was open.
        RemoveHandler toolbar1.ToolClick, AddressOf toolbar1_ToolClick
        AddHandler toolbar1.ToolClick, AddressOf toolbar1_ToolClick

    End Sub

End Class
