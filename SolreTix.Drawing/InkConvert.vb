Public Module InkConvert

    ''' <summary>
    ''' Converts a given point from InkSpace to pixel space using the provided DPI.
    ''' </summary>
    ''' <param name="InkSpace">The InkSpace point to be converted to pixel space.</param>
    ''' <param name="DPI">The DPI used to perform the conversion.</param>
    ''' <returns>A Point in pixelspace if successful.</returns>
    Public Function InkSpaceToPixel(ByVal InkSpace As Point, ByVal DPI As Point) As Point
        Dim retVal As Point
        ' One ink unit is 0.01 mm, so there are 2540 per inch: 1000 units at 96 DPI give
        ' 1000*96/2540 = 37.8, which rounds to 38. The product is Integer arithmetic, so it throws
        ' OverflowException past Integer.MaxValue, about 22.3 million units at 96 DPI.
        retVal.X = CInt(InkSpace.X * DPI.X / 2540)
        retVal.Y = CInt(InkSpace.Y * DPI.Y / 2540)
        Return retVal
    End Function

    ''' <summary>
    ''' Converts a given point from InkSpace to pixel space using 96dpi.
    ''' </summary>
    ''' <param name="InkSpace">The InkSpace point to be converted to pixel space.</param>
    ''' <returns>A Point in pixelspace if successful.</returns>
    Public Function InkSpaceToPixel(ByVal InkSpace As Point) As Point
        Dim DPI As New Point(96, 96)
        Return InkSpaceToPixel(InkSpace, DPI)
    End Function

    ''' <summary>
    ''' Converts a given point from InkSpace to pixel space using 96dpi.
    ''' </summary>
    ''' <param name="XInkSpace">The X coordinate representing a point in InkSpace to be converted to pixel space.</param>
    ''' <returns>A value in pixel space representing the X coordinate provided.</returns>
    Public Function InkSpaceToPixel(ByVal XInkSpace As Integer) As Integer
        ' Uses 96 DPI on both axes. Y is a placeholder 0 and its result is discarded.
        Dim Pt As New Point(XInkSpace, 0)
        Return InkSpaceToPixel(Pt).X
    End Function

    ''' <summary>
    ''' Converts a given rectangle from InkSpace to pixel space using the provided DPI.
    ''' </summary>
    ''' <param name="InkSpace">The InkSpace rectangle to be converted to pixel space.</param>
    ''' <param name="DPI">The DPI used to perform the conversion.</param>
    ''' <returns>A Rectangle in pixelspace if successful.</returns>
    Public Function InkSpaceToPixel(ByVal InkSpace As Rectangle, ByVal DPI As Point) As Rectangle
        Dim Pt1 As Point = InkSpace.Location
        ' Width and height are scaled as a separate point, so each is rounded on its own. The
        ' converted right edge can differ by one from a converted corner.
        Dim Pt2 As New Point(InkSpace.Width, InkSpace.Height)

        Pt1 = InkSpaceToPixel(Pt1, DPI)
        Pt2 = InkSpaceToPixel(Pt2, DPI)

        Return New Rectangle(Pt1, New Size(Pt2.X, Pt2.Y))
    End Function

    ''' <summary>
    ''' Converts a given rectangle from InkSpace to pixel space using 96dpi.
    ''' </summary>
    ''' <param name="InkSpace">The InkSpace rectangle to be converted to pixel space.</param>
    ''' <returns>A Rectangle in pixelspace if successful.</returns>
    Public Function InkSpaceToPixel(ByVal InkSpace As Rectangle) As Rectangle
        Dim DPI As New Point(96, 96)
        Return InkSpaceToPixel(InkSpace, DPI)
    End Function

    ''' <summary>
    ''' Converts a given point from pixel space to InkSpace using the provided DPI.
    ''' </summary>
    ''' <param name="InkSpace">The point in pixel space to be converted to InkSpace.</param>
    ''' <param name="DPI">The DPI used to perform the conversion.</param>
    ''' <returns>A Point in InkSpace if successful.</returns>
    Public Function PixelToInkSpace(ByVal InkSpace As Point, ByVal DPI As Point) As Point
        Dim retVal As Point
        ' Division happens in Double before rounding: 10 pixels at 96 DPI give 10/96*2540 =
        ' 264.58, which rounds to 265. A DPI of zero yields infinity or NaN, and CInt then throws
        ' OverflowException.
        retVal.X = CInt(CDbl(InkSpace.X) / CDbl(DPI.X) * 2540)
        retVal.Y = CInt(CDbl(InkSpace.Y) / CDbl(DPI.Y) * 2540)
        Return retVal
    End Function

    ''' <summary>
    ''' Converts a given point from pixel space to InkSpace using 96dpi.
    ''' </summary>
    ''' <param name="InkSpace">The point in pixel space to be converted to InkSpace.</param>
    ''' <returns>A Point in InkSpace if successful.</returns>
    Public Function PixelToInkSpace(ByVal InkSpace As Point) As Point
        Dim DPI As New Point(96, 96)
        Return PixelToInkSpace(InkSpace, DPI)
    End Function

    ''' <summary>
    ''' Converts a given point from pixel space to InkSpace using 96dpi.
    ''' </summary>
    ''' <param name="XInkSpace">The X coordinate in pixel space to be converted to InkSpace.</param>
    ''' <returns>A value in InkSpace representing the X coordinate provided.</returns>
    Public Function PixelToInkSpace(ByVal XInkSpace As Integer) As Integer
        Dim Pt As New Point(XInkSpace, 0)
        Return PixelToInkSpace(Pt).X
    End Function

    ''' <summary>
    ''' Converts a given rectangle from pixel space to InkSpace using the provided DPI.
    ''' </summary>
    ''' <param name="InkSpace">The rectangle in pixel space to be converted to InkSpace.</param>
    ''' <param name="DPI">The DPI used to perform the conversion.</param>
    ''' <returns>A Rectangle in InkSpace if successful.</returns>
    Public Function PixelToInkSpace(ByVal InkSpace As Rectangle, ByVal DPI As Point) As Rectangle
        Dim Pt1 As Point = InkSpace.Location
        Dim Pt2 As New Point(InkSpace.Width, InkSpace.Height)

        Pt1 = PixelToInkSpace(Pt1, DPI)
        Pt2 = PixelToInkSpace(Pt2, DPI)

        Return New Rectangle(Pt1, New Size(Pt2.X, Pt2.Y))
    End Function

    ''' <summary>
    ''' Converts a given rectangle from pixel space to InkSpace using 96dpi.
    ''' </summary>
    ''' <param name="InkSpace">The rectangle in pixel space to be converted to InkSpace.</param>
    ''' <returns>A Rectangle in InkSpace if successful.</returns>
    Public Function PixelToInkSpace(ByVal InkSpace As Rectangle) As Rectangle
        Dim DPI As New Point(96, 96)
        Return PixelToInkSpace(InkSpace, DPI)
    End Function

    ''' <summary>
    ''' Converts a set of given points from pixel space to InkSpace using the provided DPI.
    ''' </summary>
    ''' <param name="Points">The set of points represented by Point() to be converted to InkSpace.</param>
    ''' <param name="DPI">The DPI used to perform the conversion.</param>
    ''' <returns>An array of converted points represented by Point().</returns>
    Public Function PixelToInkSpace(ByVal Points() As Point, ByVal DPI As Point) As Point()
        ' Converts in place: the caller's array is overwritten and the same array is returned. An
        ' empty array skips the loop, and Nothing throws NullReferenceException.
        For i As Integer = 0 To Points.GetUpperBound(0)
            Points(i) = Drawing.InkConvert.PixelToInkSpace(Points(i), DPI)
        Next
        Return Points
    End Function

    ''' <summary>
    ''' Converts a set of given points from pixel space to InkSpace using 96dpi.
    ''' </summary>
    ''' <param name="Points">The set of points represented by Point() to be converted to InkSpace.</param>
    ''' <returns>An array of converted points represented by Point().</returns>
    Public Function PixelToInkSpace(ByVal Points() As Point) As Point()
        ' Same in-place conversion as the DPI overload, fixed at 96 DPI.
        For i As Integer = 0 To Points.GetUpperBound(0)
            Points(i) = Drawing.InkConvert.PixelToInkSpace(Points(i), New Point(96, 96))
        Next
        Return Points
    End Function

End Module
