Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports SolreTix.Drawing

''' <summary>The library's jobs that rest on the control suite, driven as a caller and a user would.</summary>
Public Class SuiteTests

    <Fact>
    Public Sub SaveACopyDialogListsTheFormatsLetsTheMultipageOptionFollowAndFoldsTheFormatBox()
        Dim artist As New Artist()
        artist.AddWorkspace()
        artist.AddWorkspace()
        Dim items As String() = Nothing
        Dim seen As New List(Of String)
        Dim sizes As New List(Of Size)
        Modal.Answer(Sub(d)
                         Dim dialog As SaveACopyDialog = CType(d, SaveACopyDialog)
                         Dim combo As ComboBox = CType(Find(d, "comboFormats"), ComboBox)
                         Dim options As Control = Find(d, "optionMultipage")
                         items = combo.Items.Cast(Of String)().ToArray()
                         For Each index As Integer In {3, 0, 1}
                             combo.SelectedIndex = index
                             seen.Add(options.Enabled & "/" & Checked(options) & "/" & dialog.UseMultiframe)
                         Next
                         ' Choosing TIFF again checks the multipage item again; the user may still pick separate files.
                         combo.SelectedIndex = 0
                         CType(options.Controls(1), RadioButton).PerformClick()
                         seen.Add(options.Enabled & "/" & Checked(options) & "/" & dialog.UseMultiframe)

                         ' The header folds the box away and the dialog shrinks with it; a second click undoes both.
                         Dim box As Control = Find(d, "expandFormat")
                         For i As Integer = 0 To 2
                             sizes.Add(New Size(d.Height - box.Height, box.Height))
                             If i < 2 Then Mouse(box, "MouseDown", 50, 5)
                         Next
                         Modal.ClickButton(d, "Cancel")
                     End Sub)
        artist.SaveACopy()

        Assert.Equal({"TIFF Image (recommended)", "JPEG Image", "GIF Image", "PNG Image", "BMP Image"}, items)
        Assert.Equal({"False/1/False", "True/0/True", "False/1/False", "True/1/False"}, seen)
        Assert.True(sizes(1).Height < 40, "collapsed to its header")
        Assert.Equal(sizes(0).Height, sizes(2).Height)
        ' The gap under the box is measured before the form's font scaling (a pixel or two here), then kept.
        Assert.InRange(sizes(1).Width, sizes(0).Width - 3, sizes(0).Width + 3)
        Assert.Equal(sizes(1).Width, sizes(2).Width)
    End Sub

    <Fact>
    Public Sub CoolMessageBoxShowsOnlyCaptionedButtonsAtTheRightGrowsToTheBodyAndReturnsTheClick()
        Dim seen As New List(Of String)
        Dim growth As New List(Of Integer)
        Dim answer As Func(Of String, Action(Of Form)) =
            Function(caption) Sub(f)
                                  Dim panel As Control = f.Controls("Panel1")
                                  Dim shown As Control() = panel.Controls.Cast(Of Control)().Where(Function(c) c.Visible).OrderBy(Function(c) c.Left).ToArray()
                                  ' One row, 5 px apart, ending 10 px from the panel's right edge, under the body.
                                  Dim x As Integer = panel.ClientSize.Width - 10
                                  Dim aligned As Boolean = True
                                  For Each b As Control In shown.Reverse()
                                      aligned = aligned AndAlso b.Right = x
                                      x = b.Left - 5
                                  Next
                                  Dim body As Control = f.Controls("labelBody")
                                  seen.Add(String.Join(",", shown.Select(Function(b) b.Text)) & "|" & aligned & "|" & (panel.Top >= body.Bottom))
                                  growth.Add(body.Height)
                                  Modal.ClickButton(f, caption)
                              End Sub
        Modal.Answer(answer("OK"))
        Dim ok As DialogResult = CoolMessageBox.ShowOKDialog("Saved.", "Done.")
        Modal.Answer(answer("No"))
        Dim no As DialogResult = CoolMessageBox.ShowYesNoDialog("Replace?", "The file exists.")
        Modal.Answer(answer("Keep"))
        Dim cancel As DialogResult = CoolMessageBox.ShowYesNoCancelDialog("Save changes?", String.Join(" ", Enumerable.Repeat("The drawing has changed since it was last saved.", 6)), "Save", "Discard", "Keep")

        Assert.Equal({"OK|True|True", "No,Yes|True|True", "Keep,Discard,Save|True|True"}, seen)
        Assert.Equal({DialogResult.OK, DialogResult.No, DialogResult.Cancel}, {ok, no, cancel})
        Assert.True(growth(2) > 3 * growth(0), "the long body takes several lines")
    End Sub

    <Fact>
    Public Sub HandwritingDropdownPaintsItsHeaderSelectsIconsTogglesAndStopsItsFader()
        Using form As New Form With {.ClientSize = New Size(300, 200)}
            Dim dropdown As New HandwritingDropdown With {.Size = New Size(200, 120), .Text = "Handwriting", .FillColor = Color.White, _
                                                          .DrawingIconSelectionColor = Color.Blue, .ShowStandardDrawingIcons = True}
            form.Controls.Add(dropdown)
            form.Show()
            dropdown.Refresh()
            Dim changes As Integer
            AddHandler dropdown.SelectedDrawingIconChanged, Sub() changes += 1
            Dim offThread As Boolean
            AddHandler dropdown.Invalidated, Sub() offThread = offThread OrElse dropdown.InvokeRequired

            ' Width 200: the arrow at x=181, the pointer, eraser and pen at 161, 141 and 121 (18 px highlight from x-1, y=1).
            Dim painted As Bitmap = Snap(dropdown)
            Assert.Equal(Color.Blue.ToArgb(), painted.GetPixel(161 + 8, 1).ToArgb())   ' the pointer (the first) is selected
            Assert.NotEqual(Color.Blue.ToArgb(), painted.GetPixel(141 + 8, 1).ToArgb())
            Assert.True(Enumerable.Range(20, 80).Any(Function(x) painted.GetPixel(x, 9).R < 100), "the title is drawn")

            ' Over the eraser the click picks it and leaves the box open; elsewhere on the header it folds and unfolds.
            Mouse(dropdown, "MouseMove", 145, 10)
            Mouse(dropdown, "MouseDown", 145, 10)
            Assert.Equal(HandwritingDropdown.StandardDrawingIcons.Eraser, dropdown.SelectedDrawingIcon)
            Assert.Equal(1, changes)
            Assert.True(dropdown.Expanded)
            painted = Snap(dropdown)
            Assert.Equal(Color.Blue.ToArgb(), painted.GetPixel(141 + 8, 1).ToArgb())
            Mouse(dropdown, "MouseMove", 60, 8)
            Mouse(dropdown, "MouseDown", 60, 8)
            Assert.False(dropdown.Expanded)
            Assert.True(dropdown.Height < 40)
            ' Hovering the folded box fades it in; the fader's repaints are made on the UI thread.
            Mouse(dropdown, "MouseEnter", 60, 8)
            Mouse(dropdown, "MouseDown", 60, 8)
            Assert.Equal(New Size(200, 120), dropdown.Size)
            Assert.Equal(1, changes)

            ' Disposing ends the fader, whether it waits suspended or, just made, is still fading in.
            ' An undisposed one would keep the process alive unless its thread is a background one.
            Dim fresh As New HandwritingDropdown()
            Dim faders As Thread() = {Fader(dropdown), Fader(fresh)}
            Assert.True(faders(1).IsBackground)
            ' Its fading repaints go through the UI thread, so the wait keeps the messages flowing.
            Assert.True(SpinWait.SpinUntil(Function()
                                               Application.DoEvents()
                                               Return faders(0).ThreadState.HasFlag(ThreadState.Suspended)
                                           End Function, 2000), "the fader waits suspended")
            Application.DoEvents()
            Assert.False(offThread, "the fader repaints on the UI thread")
            dropdown.Dispose()
            fresh.Dispose()
            Assert.True(faders.All(Function(t) t.Join(2000)), "the fader threads end")
        End Using
    End Sub

#Region " Helpers "

    Private Shared Function Find(ByVal form As Control, ByVal name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    ''' <summary>The index of the checked item of an option set, as its radio buttons show it.</summary>
    Private Shared Function Checked(ByVal options As Control) As Integer
        Return options.Controls.Cast(Of RadioButton)().ToList().FindIndex(Function(r) r.Checked)
    End Function

    Private Shared Function Fader(ByVal dropdown As HandwritingDropdown) As Thread
        Return CType(GetType(HandwritingDropdown).GetField("FaderThread", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dropdown), Thread)
    End Function

#End Region

End Class
