Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports SolreTix.Drawing

''' <summary>The ink jobs of the library, driven with the mouse on shown controls.</summary>
Public Class InkTests

    ''' <summary>Shows the controls in a panel Width px wide on a form.</summary>
    Private Shared Function Host(ByVal Width As Integer, ByVal ParamArray Controls() As Control) As Form
        ' The panel is the parent whose width limits how far a HandwritingArea may widen, so each
        ' test chooses it through Width. The form's 500 px client width leaves room for any panel
        ' the tests ask for.
        Dim Parent As New Panel With {.Size = New Size(Width, 300)}
        Parent.Controls.AddRange(Controls)
        Dim F As New Form With {.ClientSize = New Size(500, 320)}
        F.Controls.Add(Parent)
        ' Showing the form and pumping pending messages lets the controls get handles and lay out
        ' before a test raises mouse events on them or snapshots them.
        F.Show()
        Application.DoEvents()
        Return F
    End Function

    ''' <summary>Raises a mouse event on the control as the mouse does.</summary>
    Private Shared Sub Mouse(ByVal C As Control, ByVal Name As String, ByVal Button As MouseButtons, ByVal At As Point)
        ' The protected OnMouseX method is called through reflection, so the control's overrides
        ' and handlers run as they would for real input, with a click count of 1 and a wheel delta
        ' of 0. Name is the event name without "On". With an unknown name GetMethod returns
        ' Nothing and Invoke throws.
        GetType(Control).GetMethod("On" & Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, New Object() {New MouseEventArgs(Button, 1, At.X, At.Y, 0)})
    End Sub

    ''' <summary>Moves onto the first point, presses, drags through the others and releases.</summary>
    Private Shared Sub Drag(ByVal C As Control, ByVal ParamArray Points() As Point)
        ' The hover with no button comes first, so the control sees the start point before the
        ' press, as with a real mouse. With a single point Skip(1) is empty, and the drag is a
        ' press and release at that point.
        Mouse(C, "MouseMove", MouseButtons.None, Points(0))
        Mouse(C, "MouseDown", MouseButtons.Left, Points(0))
        For Each P As Point In Points.Skip(1)
            Mouse(C, "MouseMove", MouseButtons.Left, P)
        Next
        Mouse(C, "MouseUp", MouseButtons.Left, Points.Last())
    End Sub

    ''' <summary>The darkest red value the control paints in column X between rows Top and Bottom.</summary>
    Private Shared Function Darkest(ByVal C As Control, ByVal X As Integer, ByVal Top As Integer, ByVal Bottom As Integer) As Integer
        Using Shot As New Bitmap(C.Width, C.Height)
            Using G As Graphics = Graphics.FromImage(Shot)
                ' A new Bitmap starts fully transparent with a red value of 0, so it is cleared to
                ' white first. Otherwise any pixel the control leaves unpainted would read as the
                ' darkest.
                G.Clear(Color.White)
            End Using
            C.DrawToBitmap(Shot, New Rectangle(Point.Empty, C.Size))
            ' Range(Top, Bottom - Top + 1) covers rows Top through Bottom inclusive, so 25 to 35
            ' is 11 rows. Only the red channel is read: 255 means nothing darker than white in
            ' that column, while black or dim gray ink reads low.
            Return Enumerable.Range(Top, Bottom - Top + 1).Min(Function(Y) CInt(Shot.GetPixel(X, Y).R))
        End Using
    End Function

    <Fact>
    Public Sub MouseOnSurfaceRaisesProjectMouseEventsWhereTheMouseWas()
        Dim S As New Surface With {.Bounds = New Rectangle(0, 0, 300, 200)}
        Dim Seen As New List(Of String)
        AddHandler S.Project.MouseDown, Sub(e) Seen.Add("Down " & e.Button.ToString() & " " & e.Location.ToString())
        AddHandler S.Project.MouseMove, Sub(e) Seen.Add("Move " & e.Button.ToString() & " " & e.Location.ToString())
        AddHandler S.Project.MouseUp, Sub(e) Seen.Add("Up " & e.Button.ToString() & " " & e.Location.ToString())
        AddHandler S.Project.MouseClick, Sub() Seen.Add("Click")
        Using Host(400, S)
            ' The drag gives the first five entries: the hover, the press, two moves with Left
            ' held and the release at the last point.
            Drag(S, New Point(10, 20), New Point(100, 50), New Point(250, 180))
            Mouse(S, "MouseDown", MouseButtons.Left, New Point(40, 40))
            ' The click raised between a separate press and release at (40, 40) shows that
            ' MouseClick is passed on in its own place in the sequence.
            Mouse(S, "MouseClick", MouseButtons.Left, New Point(40, 40))
            Mouse(S, "MouseUp", MouseButtons.Left, New Point(40, 40))
        End Using
        Assert.Equal({"Move None {X=10,Y=20}", "Down Left {X=10,Y=20}", "Move Left {X=100,Y=50}", "Move Left {X=250,Y=180}", "Up Left {X=250,Y=180}",
                      "Down Left {X=40,Y=40}", "Click", "Up Left {X=40,Y=40}"}, Seen)
    End Sub

    <Fact>
    Public Sub PenStrokeLeavesInkOnlyInputHoldingTheInk()
        Dim Area As New HandwritingArea With {.Bounds = New Rectangle(0, 0, 200, 60)}
        Using Host(400, Area)
            ' Pen mode is set once the form is shown and before any stroke. The handler is added
            ' afterwards, so only the stroke's changes are counted.
            Area.Mode = HandwritingArea.HandwritingModes.Pen
            Dim Changed As Integer
            AddHandler Area.HandwritingAreaChanged, Sub() Changed += 1
            Drag(Area, New Point(20, 30), New Point(60, 40), New Point(100, 30))
            ' A whole stroke made of several moves raises the changed event once.
            Assert.Equal(1, Changed)
            Assert.Equal(MultipleInput.InputTypes.InkOnly, Area.Input.InputType)
            ' Same rather than Equal: the input holds the area's own Ink object, not a copy.
            Assert.Same(Area.Ink, Area.Input.Ink)
            Assert.Equal(1, Area.Ink.Strokes.Count)
            Assert.Equal("", Area.Input.Text)
        End Using
    End Sub

    ' the widening rule, near the right edge and only while the parent has room.
    <Fact>
    Public Sub StrokeNearTheRightEdgeWidensWhileTheParentHasRoom()
        ' The area starts at x = 10, so its right edge sits at 210 inside a 300 px parent.
        Dim Area As New HandwritingArea With {.Bounds = New Rectangle(10, 0, 200, 60)}
        Using Host(300, Area)
            Area.Mode = HandwritingArea.HandwritingModes.Pen
            ' This stroke ends 80 px short of the 200 px right edge and leaves the width alone.
            Drag(Area, New Point(20, 30), New Point(120, 30))
            Assert.Equal(200, Area.Width)
            ' Ending 10 px from the edge widens the area by 50, from 200 to 250.
            Drag(Area, New Point(150, 30), New Point(190, 30))
            Assert.Equal(250, Area.Width)
            ' Ending 10 px from the new 250 edge adds another 50, giving 300.
            Drag(Area, New Point(200, 30), New Point(240, 30))
            Assert.Equal(300, Area.Width)
            ' Right edge 310 + 20 is past the parent's 300.
            Drag(Area, New Point(250, 30), New Point(290, 30))
            Assert.Equal(300, Area.Width)
            Assert.Equal(4, Area.Ink.Strokes.Count)
        End Using
    End Sub

    <Fact>
    Public Sub EraserRemovesTheStrokeUnderIt()
        Dim Area As New HandwritingArea With {.Bounds = New Rectangle(0, 0, 200, 80)}
        Using Host(400, Area)
            Area.Mode = HandwritingArea.HandwritingModes.Pen
            Drag(Area, New Point(20, 20), New Point(100, 20))
            Drag(Area, New Point(20, 60), New Point(100, 60))
            ' The box around both strokes has the bottom of the lower one. If that bottom is
            ' unchanged after the erase, the lower stroke survived.
            Dim Kept As Rectangle = Area.Ink.Strokes.GetBoundingBox(Microsoft.Ink.BoundingBoxMode.CurveFit)
            Area.Mode = HandwritingArea.HandwritingModes.Eraser
            Dim Changed As Integer
            AddHandler Area.HandwritingAreaChanged, Sub() Changed += 1
            ' A vertical pass at x = 60 from y = 10 to 30 crosses only the upper stroke at y = 20.
            ' The lower stroke at y = 60 is 30 px away.
            Drag(Area, New Point(60, 10), New Point(60, 20), New Point(60, 30))
            Assert.Equal(1, Changed)
            Assert.Equal(1, Area.Ink.Strokes.Count)
            Assert.Equal(Kept.Bottom, Area.Ink.Strokes.GetBoundingBox(Microsoft.Ink.BoundingBoxMode.CurveFit).Bottom)
            Assert.Equal(MultipleInput.InputTypes.InkOnly, Area.Input.InputType)
        End Using
    End Sub

    ' Text mode takes typed text; an ink input brings back Pen mode showing its ink, a text input Text mode showing its text.
    <Fact>
    Public Sub TextModeThenAnInkInputShowsTheInkInPenMode()
        ' The white fill makes Darkest read 255 wherever no ink is drawn. Source sits 100 px lower
        ' in the same panel and supplies the ink and input that Area takes later.
        Dim Area As New HandwritingArea With {.Bounds = New Rectangle(0, 0, 200, 60), .FillColor = Color.White}
        Dim Source As New HandwritingArea With {.Bounds = New Rectangle(0, 100, 200, 60)}
        Using Host(400, Area, Source)
            Source.Mode = HandwritingArea.HandwritingModes.Pen
            ' Column 60 between rows 25 and 35 crosses this stroke, which is the spot the Darkest
            ' checks below read on Area.
            Drag(Source, New Point(20, 30), New Point(100, 30))

            Area.Mode = HandwritingArea.HandwritingModes.Text
            ' Single fails unless text mode shows exactly one TextBox among the area's children.
            Dim Box As TextBox = Area.Controls.OfType(Of TextBox)().Single()
            Assert.True(Box.Visible)
            Assert.Equal(255, Darkest(Area, 60, 25, 35))
            Box.Text = "hello"
            Assert.Equal(MultipleInput.InputTypes.TextOnly, Area.Input.InputType)
            Assert.Equal("hello", Area.Input.Text)

            ' Taking another area's input switches the mode and hides the box. It also shares that
            ' area's Ink object, so the stroke drawn on Source now darkens Area at the same spot,
            ' to a red value of 60 or less.
            Area.Input = Source.Input
            Assert.Equal(HandwritingArea.HandwritingModes.Pen, Area.Mode)
            Assert.False(Box.Visible)
            Assert.Same(Source.Ink, Area.Ink)
            Assert.InRange(Darkest(Area, 60, 25, 35), 0, 60)

            Dim Typed As New MultipleInput With {.InputType = MultipleInput.InputTypes.TextOnly, .Text = "typed"}
            Area.Input = Typed
            Assert.Equal("typed", Box.Text)
            ' Filling the box from the input leaves the input's own Text as it was.
            Assert.Equal("typed", Typed.Text)
        End Using
    End Sub

    <Fact>
    Public Sub NotebookPageCollectsIntoItsNotepageInEachMode()
        Dim Page As New NotebookPage With {.Bounds = New Rectangle(0, 0, 300, 150)}
        Dim Note As New Notepage
        Using Host(400, Page)
            ' With no mode set, a drag on the page adds a stroke to the assigned Notepage's ink.
            Page.Notepage = Note
            Drag(Page, New Point(20, 70), New Point(120, 70))
            Assert.Equal(1, Note.Ink.Strokes.Count)

            Page.Mode = NotebookPage.Modes.Select
            Assert.Equal(NotebookPage.Modes.Select, Page.Mode)
            Drag(Page, New Point(20, 100), New Point(120, 100))
            Assert.Equal(1, Note.Ink.Strokes.Count)

            Page.Mode = NotebookPage.Modes.Eraser
            Assert.Equal(NotebookPage.Modes.Eraser, Page.Mode)
            ' The eraser crosses the stroke at x = 70, between y = 60 and 80, and removes it.
            Drag(Page, New Point(70, 60), New Point(70, 70), New Point(70, 80))
            Assert.Equal(0, Note.Ink.Strokes.Count)

            Page.Mode = NotebookPage.Modes.Pen
            Assert.Equal(NotebookPage.Modes.Pen, Page.Mode)
            ' Replacing the Notepage sends later ink to the new page, and the old page keeps its 0
            ' strokes.
            Page.Notepage = New Notepage
            Drag(Page, New Point(20, 70), New Point(120, 70))
            Assert.Equal(0, Note.Ink.Strokes.Count)
            Assert.Equal(1, Page.Notepage.Ink.Strokes.Count)
        End Using
    End Sub

    ' with no recogniser, new ink is dim gray only on a page that has recognized text.
    <Fact>
    Public Sub InkOnAPageWithRecognizedTextIsDimGray()
        Dim Page As New NotebookPage With {.Bounds = New Rectangle(0, 0, 300, 150), .BackColor = Color.White}
        Using Host(400, Page)
            ' A fresh Notepage has no recognised text, so the stroke paints near black, with a red
            ' value of 20 or less.
            Page.Notepage = New Notepage
            Drag(Page, New Point(20, 70), New Point(120, 70))
            Assert.InRange(Darkest(Page, 70, 65, 75), 0, 20)

            ' Another new Notepage replaces the first, so column 70 shows only the new stroke.
            ' With recognised text, that stroke paints within 5 of dim gray's red value of 105.
            Page.Notepage = New Notepage With {.RecognizedText = "sum"}
            Drag(Page, New Point(20, 70), New Point(120, 70))
            Assert.InRange(Darkest(Page, 70, 65, 75), Color.DimGray.R - 5, Color.DimGray.R + 5)
        End Using
    End Sub

    <Fact>
    Public Sub NotepagesAndTheirInputsSurviveTheProjectFile()
        Dim A As New Artist()
        A.AddWorkspace()
        ' Noteboards is keyed by workspace, and AddWorkspace leaves the board with a first page.
        Dim Board As Noteboard = A.Project.Notebook.Noteboards(A.Project.Workspaces(0))
        Dim Note As Notepage = Board.Pages(0)
        Dim Second As New Notepage
        Board.Pages.Add(Second)
        Board.Name.Text = "Board"
        Note.RecognizedText = "sum"

        Dim Page As New NotebookPage With {.Bounds = New Rectangle(0, 0, 300, 150)}
        Dim Area As New HandwritingArea With {.Bounds = New Rectangle(0, 200, 200, 60)}
        Using Host(400, Page, Area)
            Page.Notepage = Note
            Drag(Page, New Point(20, 70), New Point(120, 90))
            Area.Input = Second.Name
            Area.Mode = HandwritingArea.HandwritingModes.Pen
            Drag(Area, New Point(20, 20), New Point(100, 40))
        End Using
        ' Note.Name takes the area's Ink object itself, so both page names hold the same stroke
        ' before saving.
        With Note.Name
            .InputType = MultipleInput.InputTypes.InkWithRecognizedText
            .Ink = Area.Ink
            .Text = "Idea"
        End With

        Dim File As String = Path.Combine(Path.GetTempPath(), "inktests-" & Guid.NewGuid().ToString("N") & ".tif")
        Try
            A.SaveProject(File)
            ' A second Artist opens the file, so every value checked below comes from what was
            ' written.
            Dim B As New Artist()
            B.OpenProject(File)
            Dim R As Noteboard = B.Project.Notebook.Noteboards(B.Project.Workspaces(0))
            Assert.Equal(MultipleInput.InputTypes.TextOnly, R.Name.InputType)
            Assert.Equal("Board", R.Name.Text)
            Assert.Equal(Note.Ink.Strokes.GetBoundingBox(Microsoft.Ink.BoundingBoxMode.CurveFit), R.Pages(0).Ink.Strokes.GetBoundingBox(Microsoft.Ink.BoundingBoxMode.CurveFit))
            Assert.Equal("sum", R.Pages(0).RecognizedText)
            Assert.True(R.Pages(0).RecognizedTextAvailable)
            ' Page 0's name got the shared Ink and page 1's name was drawn into. Both reload with
            ' the same single stroke.
            For Each Name As MultipleInput In {R.Pages(0).Name, R.Pages(1).Name}
                Assert.Equal(1, Name.Ink.Strokes.Count)
                Assert.Equal(Area.Ink.Strokes.GetBoundingBox(Microsoft.Ink.BoundingBoxMode.CurveFit), Name.Ink.Strokes.GetBoundingBox(Microsoft.Ink.BoundingBoxMode.CurveFit))
            Next
            Assert.Equal(MultipleInput.InputTypes.InkWithRecognizedText, R.Pages(0).Name.InputType)
            Assert.Equal("Idea", R.Pages(0).Name.Text)
            ' Second's name reloads as ink only, and its page's own ink stays empty, so a name's
            ' ink is kept apart from the page ink.
            Assert.Equal(MultipleInput.InputTypes.InkOnly, R.Pages(1).Name.InputType)
            Assert.Equal(0, R.Pages(1).Ink.Strokes.Count)
        Finally
            IO.File.Delete(File)
        End Try
    End Sub

End Class
