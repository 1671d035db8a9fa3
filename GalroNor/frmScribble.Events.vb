' Handles the ink editor form's startup, shutdown, toolbar events and printing. Load sets default
' colors and stationery, restores toolbar flags from the current user's registry key, and opens
' any file named on the command line. Closing writes the flags back and cancels if CheckSaved
' fails. A timer refreshes toolbar state and is paused while a dropdown is open. Printing walks a
' per-page list of rectangles through the shared counters fPrintPage and fPrintRectangle, one
' sheet per rectangle.
Imports System.ComponentModel
Imports Agilix.Ink
Imports Agilix.Ink.Scribble
Imports Agilix.Ink.Storage
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class frmScribble
    Inherits System.Windows.Forms.Form

#Region "Designer"



#End Region

    Public Enum ScribbleMode
        Prescription
        Template
        Document
    End Enum

    ' the _license instance of the LicenseProvider


#Region "Other Events"
    Private Sub frmScribble_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When doNotLoad is False, Close is requested and the rest of this handler, which needs
        ' the controls, is skipped.
        If Not doNotLoad Then Me.Close() : Return
        ' The title is the raw command line followed by "- GalroNor", or just "GalroNor" when
        ' there are no arguments.
        If Command().Length > 0 Then
            Me.Text = Command() + "- GalroNor"
        Else
            Me.Text = Command() + "GalroNor"
        End If

        selectedPenColor = Color.Black
        selectedBrushColor = Color.Yellow
        pencolorkey = "Color1"
        brushcolorkey = "Color1"

        ChangeToolBarState()
        Scribble1.Stationery = Stationery.CreateStockStationeryWithTitle(StationeryStockType.PrescriptionLetter, 19050)

        CType(Me.toolbar1.Tools("ZoomDropDown"), ComboBoxTool).SelectedIndex = 4

        CType(Me.toolbar1.Tools("FoneSize"), ComboBoxTool).SelectedIndex = 0

        Me.toolbar1.Tools("Undo").SharedProps.Enabled = False

        Dim r As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key or creates it, and a missing Flags value reads as an empty
        ' string.
        r = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Agilix\Ink\Scribble")

        ScribbleToolbar1.FlagsData = CType(r.GetValue("Flags", ""), String)
        r.Close()
        RefreshInfraToolBar()
        UpdateToolBarButtons()
        Scribble1.Modified = False

        ' Quote characters are stripped so that a path passed in quotes can be opened.
        If Command().Length > 0 Then Open(Command.Replace("""", ""))
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ChangeToolBarState()
    End Sub

    Private Sub toolbar1_BeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles toolbar1.BeforeToolDropdown
        ' The periodic toolbar refresh stops while a dropdown is open and restarts on close-up
        ' below.
        Me.Timer1.Enabled = False
    End Sub

    Private Sub toolbar1_AfterToolCloseup(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolDropdownEventArgs) Handles toolbar1.AfterToolCloseup
        Me.Timer1.Enabled = True
    End Sub

    Private Sub toolbar1_ToolValueChanged(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolEventArgs) Handles toolbar1.ToolValueChanged
        ' Each font or color change builds a FormatCommand with only that one property set and
        ' runs it on Scribble1.
        Select Case e.Tool.Key
            Case "Fontname"
                Dim command As FormatCommand
                command = New FormatCommand
                command.State.FontName = CType(CType(e.Tool, FontListTool).Value, String)
                Scribble1.ExecuteCommand(command)

            Case "FoneSize"
                Dim command As FormatCommand
                command = New FormatCommand
                command.State.FontSize = CType(CType(e.Tool, ComboBoxTool).Value, Single)
                Scribble1.ExecuteCommand(command)


            Case "Color"
                Dim command As FormatCommand
                command = New FormatCommand
                command.State.Color = CType(e.Tool, Infragistics.Win.UltraWinToolbars.PopupColorPickerTool).SelectedColor
                Scribble1.ExecuteCommand(command)

            Case "ZoomDropDown"
                ' The combo holds a percentage, so 150 becomes a zoom factor of 1.5.
                Scribble1.Zoom = CType(CType(e.Tool, ComboBoxTool).Value / 100, Single)

        End Select
    End Sub

    Private Sub frmScribble_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' When doNotLoad is False the close was requested from Load, so the flags and the
        ' unsaved-changes check are skipped.
        If Not doNotLoad Then Exit Sub
        Dim r As Microsoft.Win32.RegistryKey
        r = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Agilix\Ink\Scribble")
        r.SetValue("Flags", ScribbleToolbar1.FlagsData)
        r.Close()

        ' A False result from CheckSaved keeps the form open; otherwise Scribble1 is disposed and
        ' any exception is ignored.
        If (Not (CheckSaved)) Then
            e.Cancel = True
        Else
            Try
                Scribble1.Dispose()
                GC.Collect()
            Catch ex As Exception
            End Try
        End If

    End Sub

    Private Sub PrintDocument1_PrintPage( _
  ByVal sender As Object, _
  ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        ' Both values are read while the HDC is held, and it is released before any other Graphics
        ' call, since Graphics cannot be used meanwhile.
        Dim hdcPrinter As IntPtr = e.Graphics.GetHdc()
        Dim leftMargin As Integer =
            GetDeviceCaps(hdcPrinter, 112)
        Dim topMargin As Integer =
            GetDeviceCaps(hdcPrinter, 113)
        e.Graphics.ReleaseHdc(hdcPrinter)

        e.Graphics.PageUnit = GraphicsUnit.Pixel

        Dim rectangles As Rectangle()
        rectangles = CType(fPrintPhysicalRectangles(fPrintPage), Rectangle())
        Dim r As Rectangle = rectangles(fPrintRectangle)

        ' Offsets are in printer pixels, a quarter inch less the device value: at 600 DPI with
        ' leftMargin 100, printLeft is 150 - 100 = 50.
        Dim printLeft As Integer = CInt(e.Graphics.DpiX / 4 - leftMargin)
        Dim printTop As Integer = CInt(e.Graphics.DpiY / 4 - topMargin)
        ' PageBounds is in hundredths of an inch: 850 at 600 DPI gives 5100 pixels, less half an
        ' inch (300), so 4800.
        Dim printWidth As Integer = CInt(e.PageBounds.Width * e.Graphics.DpiX / 100 - e.Graphics.DpiX / 2)

        Dim printArea As Rectangle
        printArea = New Rectangle(printLeft, printTop, printWidth, CInt(e.PageBounds.Height * e.Graphics.DpiY / 100 - e.Graphics.DpiY * 3 / 4))

        ' Converts to units of 1/2540 inch, as used by the stationery width and the scale below;
        ' 4800 pixels at 600 DPI give 20320.
        Dim widthMM As Integer = CInt(printArea.Width * 2540 / e.Graphics.DpiX)
        Dim heightMM As Integer = CInt(printArea.Height * 2540 / e.Graphics.DpiY)

        ' Padding is half the width beyond the stationery minimum, kept between 0 and three
        ' quarters of an inch (1905).
        Dim stationeryPaddingMM As Integer = CInt(Math.Min(Math.Max(widthMM - Scribble1.Document.Pages(fPrintPage).Stationery.MinWidth, 0) / 2, 0.75 * 2540))
        Dim wide As Integer = CInt(stationeryPaddingMM * e.Graphics.DpiX / 2540)
        Dim high As Integer = CInt(stationeryPaddingMM * e.Graphics.DpiY / 2540)
        printArea.Inflate(-wide, -high)

        ' After these transforms one unit is 1/2540 inch from the padded area's corner, with
        ' rectangle r's top at that origin.
        e.Graphics.TranslateTransform(printArea.X, printArea.Y)
        e.Graphics.ScaleTransform(e.Graphics.DpiX / 2540, e.Graphics.DpiY / 2540)

        e.Graphics.TranslateTransform(0, -r.Top)

        Dim pageRenderer As Renderer
        pageRenderer = New Renderer(Scribble1.Document)
        pageRenderer.Draw(e.Graphics, fPrintPage, r, Scribble1.Document.Pages(fPrintPage).Size)

        ' fPrintRectangle steps through the page's rectangles; after the last it resets and
        ' fPrintPage advances, and after the last page both return to 0, so a page with two
        ' rectangles prints as two sheets.
        If Threading.Interlocked.Increment(fPrintRectangle) <> rectangles.Length Then
            e.HasMorePages = True
        Else
            fPrintRectangle = 0
            If Threading.Interlocked.Increment(fPrintPage) <> fPrintPhysicalRectangles.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
                fPrintPage = 0
            End If
        End If

    End Sub

    Public Function NewProject() As Boolean
        ' If CheckSaved returns False nothing changes; otherwise the editor gets a new one-page
        ' letter document.
        If CheckSaved() Then
            templateName = ""
            Dim document As Agilix.Ink.Scribble.Document
            document = New Agilix.Ink.Scribble.Document
            document.Pages.Add(New Agilix.Ink.Scribble.Page(document, Stationery.CreateStockStationeryWithTitle(StationeryStockType.Letter, 19050)))
            Scribble1.Document = document
            Return (True)
        End If
        Return (False)
    End Function

    Private Sub frmScribble_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not (Me.Scribble1 Is Nothing) Then Me.Scribble1.Dispose()

        ' this code cleans up _license if we are being disposed by the user
        If (Me.Disposing AndAlso (Not (Me._license) Is Nothing)) Then
            Me._license.Dispose()
            Me._license = Nothing
        End If
    End Sub

    Private Sub frmScribble_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseHover
    End Sub
#End Region

End Class
