''' <summary>
''' Editing objects, groups and the whole picture, and the geometry beneath.
''' </summary>
Public Class EditTests

    <Fact> Public Sub MovesTurnsMirrorsAndClonesObjectsGroupsAndThePicture()
        Dim S As New Scene
        Dim L As New vp_Line(S.VP) : L.SetValue(0, 0, 10, 0) : S.Pic.Add(L)
        ' L runs from (0, 0) to (10, 0). Moving it by (5, 5) gives (5, 5) to (15, 5).
        L.Move(5, 5)
        ' Turning it 90 degrees about its start stands the end up at (5, 15).
        L.Drive(New vp_Point(5, 5), 90)
        Assert.Equal(5, L.EndPoint.X, 6) : Assert.Equal(15, L.EndPoint.Y, 6)
        ' Mirroring at the 45-degree axis through the origin swaps x and y. The end becomes (15,
        ' 5) and the start stays (5, 5).
        L.Mirror(New vp_Point(0, 0), 45)
        Assert.Equal(15, L.EndPoint.X, 4) : Assert.Equal(5, L.EndPoint.Y, 4)
        ' The copy moves on its own while the original's start stays at 5. The copy still shares
        ' the same viewport.
        Dim Copy As vp_Line = CType(L.Clone(), vp_Line)
        Copy.Move(1, 0)
        Assert.Equal(5, L.StartPoint.X, 4) : Assert.Equal(6, Copy.StartPoint.X, 4)
        Assert.Same(S.VP, Copy.Viewport)

        Dim Part As New vp_PartPicture(S.VP) : S.Pic.Add(Part)
        Dim A As New vp_Line, B As New vp_Line
        Part.Add(A) : Part.Add(B) : A.SetValue(0, 0, 0, 10) : B.SetValue(0, 0, 10, 0)
        ' A is (0, 0)-(0, 10) and B is (0, 0)-(10, 0). Moving both by (1, 1) gives bounds from (1,
        ' 1), 10 by 10.
        Part.Move(1, 1)
        Assert.Equal(New RectangleF(1, 1, 10, 10), Part.Bounds)
        ' A half turn about (1, 1) sends A's end to (1, -9) and B's end to (-9, 1). Bounds then
        ' start at (-9, -9).
        Part.Drive(New vp_Point(1, 1), 180)
        Assert.Equal(-9, A.EndPoint.Y, 6) : Assert.Equal(-9, B.EndPoint.X, 6)
        Assert.Equal(New RectangleF(-9, -9, 10, 10), Part.Bounds)
        ' An axis of 0 through the origin negates y, so A's end returns to y 9.
        Part.Mirror(New vp_Point(0, 0), 0)
        Assert.Equal(9, A.EndPoint.Y, 6)
        Assert.Equal(2, CType(Part.Clone(), vp_PartPicture).Collection.Count)

        ' Moving the picture moves every object, including those inside the part. L's start goes
        ' from 5 to 105, and A's start (1, -1) goes to (101, -1).
        S.Pic.Move(100, 0)
        Assert.Equal(105, L.StartPoint.X, 4) : Assert.Equal(101, A.StartPoint.X, 6)
        ' The upright axis at x 100 maps x to 200 - x, so 105 becomes 95 and 101 becomes 99.
        S.Pic.Mirror(New vp_Point(100, 0), 90)
        Assert.Equal(95, L.StartPoint.X, 4) : Assert.Equal(99, A.StartPoint.X, 6)
        ' The half turn about the origin negates x, so A's start reaches -99.
        S.Pic.Drive(New vp_Point(0, 0), 180)
        Assert.Equal(-99, A.StartPoint.X, 6)
    End Sub

    <Fact> Public Sub TurnedAndMirroredObjectsAreDrawnAndMeasuredAsTheyStand()
        Dim S As New Scene
        ' A mirror reverses an arc's sense: the quarter from 90 to 180 mirrored at its upright
        ' runs from 0 to 90.
        Dim A As New vp_Arc(S.VP) : A.SetValue(0, 0, 20, 0, 90) : S.Pic.Add(A)
        A.Move(10, 10) : A.Drive(New vp_Point(10, 10), 90) : A.Mirror(New vp_Point(10, 10), 90)
        Dim Arc = ExportDxf(S.Pic).Single()
        Assert.Equal(0, Num(Arc("50")), 3) : Assert.Equal(90, Num(Arc("51")), 3)
        ' Turned by 180, the arc from 10 to 120 spans 190 to 300, through the bottom of its circle.
        A.SetValue(0, 0, 20, 10, 120) : A.Drive(New vp_Point(0, 0), 180)
        S.Pic.Reset()
        ' Reset re-reads the extents. The lowest point is the circle's bottom at 270 degrees, and
        ' the highest is the end at 190 degrees, 20 sin 10° below the centre.
        Assert.Equal(-20, S.VP.Min.Y, 3) : Assert.Equal(-20 * Math.Sin(Math.PI / 18), S.VP.Max.Y, 3)
        Dim R As New vp_Rectangle(S.VP) : R.SetValue(20, -50, 50, -30) : R.FillColor = Color.Red : S.Pic.Add(R)
        ' The rectangle spans y -50 to -30, symmetric about y -40, so the horizontal mirror leaves
        ' it in place.
        R.Mirror(New vp_Point(0, -40), 0)
        S.Show()
        Dim Middle As PointF = S.Screen(35, -40)
        Assert.Equal(Color.Red.ToArgb, S.Bmp.GetPixel(CInt(Middle.X), CInt(Middle.Y)).ToArgb)

        ' An upright dimension shown too small for its text, turned by 90: its text turns too.
        Dim Small As New Scene
        Dim D As New vp_Dimensional_Line(Small.VP) : Small.Pic.Add(D) : D.SetValue(0, 0, 0, 1000, "")
        Small.VP.MinMaxXY(New vp_Point(100000, 0))
        D.Drive(New vp_Point(0, 0), 90) : Small.Show()
        ' D's first child is the text, and its angle after the 90-degree turn is π radians.
        Assert.Equal(Math.PI, CType(D.Collection(0), vp_Text).Angle, 6)
    End Sub

    <Fact> Public Sub VisibleResetAndClearDecideWhatIsDrawnAndMeasured()
        Dim S As New Scene
        Dim Near As New vp_Line(S.VP) : Near.SetValue(0, 0, 100, 100) : S.Pic.Add(Near)
        Dim Far As New vp_Line(S.VP) : Far.SetValue(0, 0, 1000, 0) : S.Pic.Add(Far)
        ' A hidden object is left out of both the extents and the drawing.
        Far.Visible = False
        S.Pic.Reset()
        ' Only Near's box, 0..100, is measured.
        Assert.Equal(New RectangleF(0, 0, 100, 100), S.Pic.Bounds)
        S.Show()
        ' Pixel (150, 190) would lie on Far, at model (77.8, 0), if it were drawn.
        Assert.True(S.Ink(100, 100)) : Assert.False(S.Ink(150, 190))

        Dim P As New vp_Polygon(S.VP) : P.NewPoint(0, 0) : P.NewPoint(1, 0) : P.NewPoint(1, 1)
        ' Clear empties a polygon's points. The next check shows a part's collection is emptied
        ' the same way.
        P.Clear()
        Assert.Equal(0, P.Count)
        Dim Part As New vp_PartPicture(S.VP) : Part.Add(New vp_Line)
        Part.Clear()
        Assert.Equal(0, Part.Collection.Count)

        ' Clearing the picture also zeroes S.VP.Max and leaves the bitmap without ink, with no
        ' Show in between.
        S.Pic.Clear()
        Assert.Equal(0, S.Pic.Count) : Assert.Equal(0, S.VP.Max.X)
        Assert.True(InkBounds(S.Bmp).IsEmpty)
    End Sub

    <Fact> Public Sub MirrorsAcrossAnyAxis()
        Dim P As New vp_Point(2, 0)
        ' The 45-degree axis through the origin swaps the coordinates: (2, 0) becomes (0, 2).
        Geo.Mirror(P, New vp_Point(0, 0), 45)
        Assert.Equal(0, P.X, 5) : Assert.Equal(2, P.Y, 5)
        P = New vp_Point(3, 1)
        ' Relative to (1, 1), the point is (2, 0). Across the 135-degree axis that becomes (0,
        ' -2), so the point is (1, -1).
        Geo.Mirror(P, New vp_Point(1, 1), 135)
        Assert.Equal(1, P.X, 5) : Assert.Equal(-1, P.Y, 5)
        P = New vp_Point(3, 5)
        ' The horizontal axis at y 2 maps 5 to -1.
        Geo.Mirror(P, New vp_Point(0, 2), 0)
        Assert.Equal(3, P.X) : Assert.Equal(-1, P.Y)
        ' The upright axis at x 1 maps 3 to -1.
        Geo.Mirror(P, New vp_Point(1, 0), 90)
        Assert.Equal(-1, P.X) : Assert.Equal(-1, P.Y)
    End Sub

    <Fact> Public Sub GeometryMeasuresTurnsCutsAndInterpolates()
        Assert.Equal(5, Geo.Distance(New vp_Point(0, 0), New vp_Point(3, 4)))
        Assert.Equal(5, Geo.Distance(1, 1, 4, 5))
        ' The angle is measured at the first point, between the rays to the second and third: 90
        ' here.
        Assert.Equal(90, New Geo().AngleBetweenThreePoints_DEG(New vp_Point(1, 1), New vp_Point(2, 1), New vp_Point(1, 3)), 6)
        ' A ray of zero length gives 0.
        Assert.Equal(0, New Geo().AngleBetweenThreePoints_DEG(New vp_Point(1, 1), New vp_Point(1, 1), New vp_Point(1, 3)))
        ' Rays on one line, whose cosine rounds just past one.
        Assert.Equal(0, New Geo().AngleBetweenThreePoints_DEG(New vp_Point(0, 0), New vp_Point(0.1, 0.7), New vp_Point(0.2, 1.4)))
        ' Opposite rays on one line give 180, even where rounding pushes the cosine past -1.
        Assert.Equal(180, New Geo().AngleBetweenThreePoints_DEG(New vp_Point(0, 0), New vp_Point(0.1, 0.7), New vp_Point(-0.2, -1.4)))

        Dim F As New PointF(1, 0)
        ' A quarter turn in radians about the origin takes (1, 0) to (0, 1). Another 90 degrees
        ' takes it to (-1, 0).
        Geo.DrivePoint_RAD(F, New PointF(0, 0), Math.PI / 2)
        Assert.Equal(0, F.X, 5) : Assert.Equal(1, F.Y, 5)
        Geo.DrivePoint_DEG(F, New PointF(0, 0), 90)
        Assert.Equal(-1, F.X, 5)
        Dim P As New vp_Point(2, 1)
        ' Half a turn about (1, 1) takes (2, 1) to (0, 1). A quarter turn then gives (1, 0).
        Geo.DrivePoint_DEG(P, New vp_Point(1, 1), 180)
        Assert.Equal(0, P.X, 6) : Assert.Equal(1, P.Y, 6)
        Geo.DrivePoint_RAD(P, New vp_Point(1, 1), Math.PI / 2)
        Assert.Equal(1, P.X, 6) : Assert.Equal(0, P.Y, 6)
        Geo.Move(P, 2, 3)
        Assert.Equal(3, P.X, 6) : Assert.Equal(3, P.Y, 6)

        ' The two diagonals of the 10 × 10 square cross at (5, 5).
        Dim Cut As vp_Point = Geo.CutLines(New vp_Point(0, 0), New vp_Point(10, 10), New vp_Point(0, 10), New vp_Point(10, 0))
        Assert.Equal(5, Cut.X, 6) : Assert.Equal(5, Cut.Y, 6)
        ' With the first flag set, the crossing (5, 5) lies beyond the first segment (0, 0)-(1,
        ' 1), so nothing is returned.
        Assert.Null(Geo.CutLines(New vp_Point(0, 0), New vp_Point(1, 1), New vp_Point(0, 10), New vp_Point(10, 0), True, False))
        ' The second segment ends at x 4, short of the crossing at (5, 5), so the second flag
        ' yields nothing.
        Assert.Null(Geo.CutLines(0, 0, 10, 10, 0, 10, 4, 6, False, True))
        ' Extended to (6, 4), the second segment reaches (5, 5), so a crossing is returned.
        Assert.NotNull(Geo.CutLines(0, 0, 10, 10, 0, 10, 6, 4, False, True))
        ' Parallel lines, both of slope 1, give no crossing.
        Assert.Null(Geo.CutLines(New vp_Point(0, 0), New vp_Point(10, 10), New vp_Point(0, 5), New vp_Point(10, 15)))

        ' The first call gives 10, halfway along 0..20 at 5 of 10.
        Assert.Equal(10, Geo.Interpolation(0, 0, 10, 20, 5))
        ' The second call's two x values are both 3, and it gives 0.
        Assert.Equal(0, Geo.Interpolation(3, 7, 3, 9, 3))
        Dim V1 As Double = 1, V2 As Double = 2
        Geo.SwapValues(V1, V2)
        Assert.Equal(2, V1) : Assert.Equal(1, V2)
    End Sub
End Class
