Public Module DrawingEffects

    ''' <summary>
    ''' Creates a GraphicsPath of a rectangle with rounded corners.
    ''' </summary>
    Public Function CreateRoundedRectangle(ByVal BaseRect As Rectangle, ByVal Radius As Single) As Drawing2D.GraphicsPath
        Dim diameter As Single = 2 * Radius
        ' The Single diameter is rounded to an Integer size: a radius of 2.25 gives 4.5, which is
        ' stored as 4.
        Dim arcRect As New Rectangle(BaseRect.Location, New Size(diameter, diameter))

        ' top left corner
        Dim path As New Drawing2D.GraphicsPath
        With path ' for all of these, pick up where we left off
            ' Arcs run clockwise from the top left, and the path joins consecutive arcs with
            ' straight edges.
            .AddArc(arcRect, 180, 90)

            ' just reassign the location value to the other corners
            arcRect.X = BaseRect.Right - diameter ' move to the top right corner
            .AddArc(arcRect, 270, 90) 'pick up where we left off

            ' move to the bottom right
            arcRect.Y = BaseRect.Bottom - diameter
            .AddArc(arcRect, 0, 90)

            ' move to the bottom left 
            arcRect.X = BaseRect.Left
            .AddArc(arcRect, 90, 90)

            ' close the figure, so the left edge joins the first arc
            .CloseFigure()
        End With

        Return path
    End Function

End Module
