''' <summary>
''' Objects drawn into the viewport's bitmap, dimension objects, fonts and colour modes.
''' </summary>
Public Class DrawingTests

    <Fact> Public Sub ShowsEveryObjectFittedIntoTheBitmapAndTheBox()
        Dim S As New Scene
        Dim L As New vp_Line(S.VP) : L.SetValue(0, 0, 100, 0) : S.Pic.Add(L)
        Dim R As New vp_Rectangle(S.VP) : R.SetValue(5, 5, 25, 25) : R.FillColor = Color.Red : S.Pic.Add(R)
        Dim P As New vp_Polygon(S.VP) : P.FillColor = Color.Lime : S.Pic.Add(P)
        P.NewPoint(40, 5) : P.NewPointDelta(20, 0) : P.NewPointDelta(0, 20) : P.CreateCurve(-10, 0, 90, 3)
        Dim RP As New vp_RectangleP(S.VP) : RP.SetValue(70, 5, 95, 25) : RP.FillColor = Color.Blue : S.Pic.Add(RP)
        Dim C As New vp_Circle(S.VP) : C.SetValue(20, 60, 10) : C.FillColor = Color.Yellow : S.Pic.Add(C)
        Dim A As New vp_Arc(S.VP) : A.SetValue(60, 60, 15, 0, 90) : S.Pic.Add(A)
        Dim T As New vp_Text(S.VP) : T.SetValue(80, 60, "T") : S.Pic.Add(T)
        Dim Part As New vp_PartPicture(S.VP) : S.Pic.Add(Part)
        Dim Top As New vp_Line : Part.Add(Top) : Top.SetValue(0, 100, 100, 100)
        S.Show()

        ' The model spans 0..100 on a 200-pixel bitmap. A scale of 1.8 leaves 10 pixels at each
        ' edge: model x maps to 10 + 1.8x, and model y maps to 190 - 1.8y.
        Assert.Equal(1.8, S.Scale(), 3)
        ' Model point (50, 0) on L maps to pixel (100, 190). Point (50, 100) on the part's line
        ' maps to (100, 10). This shows a line inside the vp_PartPicture is measured and drawn
        ' too.
        Assert.True(S.Ink(100, 190)) : Assert.True(S.Ink(100, 10))
        ' The rectangle's middle (15, 15) maps to 10 + 27 = 37 and 190 - 27 = 163.
        Assert.Equal(Color.Red.ToArgb, S.Bmp.GetPixel(37, 163).ToArgb)
        ' CreateCurve adds three points to the three given. The curve ends at (50, 35), 10 left of
        ' and 10 above the corner (60, 25).
        Assert.Equal(6, P.Count) : Assert.Equal(50, P.LastPoint.X, 3) : Assert.Equal(35, P.LastPoint.Y, 3)
        ' Pixel (113, 172) is model (57.2, 10), inside the lime polygon.
        Assert.Equal(Color.Lime.ToArgb, S.Bmp.GetPixel(113, 172).ToArgb)
        ' The middle (82.5, 15) of the vp_RectangleP maps to (158.5, 163).
        Assert.Equal(Color.Blue.ToArgb, S.Bmp.GetPixel(158, 163).ToArgb)
        ' Pixel (46, 82) is the circle's centre (20, 60).
        Assert.Equal(Color.Yellow.ToArgb, S.Bmp.GetPixel(46, 82).ToArgb)
        Dim ArcMid As PointF = S.Screen(60 + 15 * Math.Cos(Math.PI / 4), 60 + 15 * Math.Sin(Math.PI / 4))
        Assert.True(S.Ink(ArcMid.X, ArcMid.Y))
        ' The point opposite ArcMid, mirrored through the centre (60, 60), lies in the third
        ' quadrant. The 0..90 arc does not reach it.
        Assert.False(S.Ink(2 * S.Screen(60, 60).X - ArcMid.X, 2 * S.Screen(60, 60).Y - ArcMid.Y))
        ' The text inserted at (80, 60) maps to pixel (154, 82). Its ink is looked for within 6
        ' pixels of (160, 74).
        Assert.True(HasInk(S.Bmp, 160, 74, 6))

        Dim Shown As New Bitmap(200, 200)
        ' Drawing the box itself shows the same red pixel, so the box displays the bitmap as
        ' drawn.
        S.Box.DrawToBitmap(Shown, New Rectangle(0, 0, 200, 200))
        Assert.Equal(Color.Red.ToArgb, Shown.GetPixel(37, 163).ToArgb)
    End Sub

    ''' <summary>Draws one text at the middle of a 0..100 model and returns where its ink lies.</summary>
    Private Function DrawText(ByVal Setup As Action(Of vp_Text)) As Rectangle
        Dim S As New Scene
        ' Fixing the extents to 0..100 puts the text's point (50, 50) at the bitmap's middle.
        S.VP.MinMaxXY(New vp_Point(0, 0)) : S.VP.MinMaxXY(New vp_Point(100, 100))
        Dim T As New vp_Text(S.VP) : T.SetValue(50, 50, "Wide text") : S.Pic.Add(T)
        Setup(T)
        S.Show()
        Return InkBounds(S.Bmp)
    End Function

    <Fact> Public Sub TextFollowsAlignmentAngleAndDirection()
        ' The insertion point is drawn at (100, 100).
        Dim Plain As Rectangle = DrawText(Sub(T) Return)
        ' With the default alignment, the ink starts at the insertion point and stays above it,
        ' wider than high.
        Assert.True(Plain.Left >= 99 And Plain.Bottom <= 101 And Plain.Width > Plain.Height)
        Dim Far As Rectangle = DrawText(Sub(T) T.HorizontalAlignment = StringAlignment.Far)
        Assert.True(Far.Right <= 101 And Far.Width > Far.Height)
        Dim Centered As Rectangle = DrawText(Sub(T) T.HorizontalAlignment = StringAlignment.Center)
        ' Centred text reaches past the insertion point on both sides.
        Assert.True(Centered.Left < 95 And Centered.Right > 105)
        Dim Turned As Rectangle = DrawText(Sub(T) T.Angle_DEG = 90)
        ' At 90 degrees the text stands upright and still ends at the insertion point's row.
        Assert.True(Turned.Height > Turned.Width And Turned.Bottom <= 101)
        Dim Upward As Rectangle = DrawText(Sub(T) T.DirectionAlignment = vp_Text.DirectionTextAlign.BottomToTop)
        ' Running bottom to top also makes the ink taller than wide.
        Assert.True(Upward.Height > Upward.Width)
    End Sub

    <Fact> Public Sub DimensionalLineTextFollowsSecondaryUnitPortrayalAndAlignment()
        Dim S As New Scene
        Dim Lines(4) As vp_Dimensional_Line
        For i As Integer = 0 To 4
            Lines(i) = New vp_Dimensional_Line(S.VP) : S.Pic.Add(Lines(i))
        Next
        ' SecondaryLMeasure is read at each SetValue, so each line keeps the unit set just before
        ' it. A length of 1234 is shown as 1234 in mm, 123.4 in cm and 1.23 in m.
        S.VP.SecondaryLMeasure = vp_Viewport.eLongMeasure.e_MM : Lines(0).SetValue(0, 0, 1234, 0, "A")
        S.VP.SecondaryLMeasure = vp_Viewport.eLongMeasure.e_CM : Lines(1).SetValue(0, 2000, 1234, 2000, "B")
        S.VP.SecondaryLMeasure = vp_Viewport.eLongMeasure.e_M : Lines(2).SetValue(0, 4000, 1234, 4000, "C")
        S.VP.TextPortrayal = vp_Viewport.eTextPortrayal.Text
        ' With TextPortrayal set to Text, the label is the given name rather than the length.
        Lines(3).SetValue(5000, 0, 6000, 0, "Span", vp_DimensionalObject.DL_TextAlign.eDLText_Left, vp_DimensionalObject.DL_Typ.eDLTyp_LeftOpen)
        Lines(4).SetValue(5500, 1500, 4500, 2500, "Up")
        Dim Entities = ExportDxf(S.Pic)

        Assert.Equal(New String() {"1234", "123.4", "1.23", "Span", "Up"}, Texts(Entities).ToArray())
        ' A line at 135 degrees has its text turned over, to 315, so it does not stand on its head.
        Assert.Equal(315, Num(Entities.Last(Function(E) E("0") = "TEXT")("50")), 3)
        Dim Span = Entities.Last(Function(E) E("0") = "TEXT" AndAlso E("1") = "Span")
        ' The left-aligned text is written with horizontal justification 2 (right) and its
        ' alignment point at x 5000, the line's start. So the text ends where the line begins.
        Assert.Equal("2", Span("72")) : Assert.Equal(5000, Num(Span("11")), 3)
        ' An extension line stands upright at the start of the standard dimension; the left-open
        ' one has none there.
        Dim Upright = Function(X As Double) Entities.Any(Function(E) E("0") = "LINE" AndAlso Math.Abs(Num(E("10")) - X) < 0.001 AndAlso Math.Abs(Num(E("11")) - X) < 0.001)
        Assert.True(Upright(0)) : Assert.False(Upright(5000))
    End Sub

    <Fact> Public Sub AngleDimensionShowsItsAngleWithMultiplierAtItsVertex()
        Dim S As New Scene
        Dim D As New vp_DimensionalAngle(S.VP) : S.Pic.Add(D)
        D.Multiplier = 3
        ' The rays from the vertex (500, 500) run right and up, enclosing 90 degrees. Multiplier 3
        ' is written before the angle.
        D.SetValue(New vp_Point(500, 500), New vp_Point(1000, 500), New vp_Point(500, 1000), 0, "alpha")
        Dim Entities = ExportDxf(S.Pic)

        Dim Text = Entities.Single(Function(E) E("0") = "TEXT")
        Assert.StartsWith("3x 90.0", Text("1"))
        ' The text sits on the bisector, 310 from the vertex; the first extension line starts 150
        ' right of it.
        Assert.Equal(500 + 310 * Math.Sqrt(0.5), Num(Text("21")), 1)
        Assert.Contains(Entities, Function(E) E("0") = "LINE" AndAlso Num(E("10")) = 650 AndAlso Num(E("20")) = 500)
        Dim Arc = Entities.Single(Function(E) E("0") = "ARC")
        ' The arc is centred on the vertex's y of 500 and has radius 300.
        Assert.Equal(500, Num(Arc("20")), 3) : Assert.Equal(300, Num(Arc("40")), 3)
    End Sub

    <Fact> Public Sub ArcOffTheXAxisLiesOnItsCircle()
        Dim S As New Scene
        Dim A As New vp_Arc(S.VP) : A.SetValue(500, 500, 300, 0, 90) : S.Pic.Add(A)
        ' Bounds covers only the swept quarter, from (500, 500) to (800, 800), not the whole
        ' circle.
        Assert.Equal(New RectangleF(500, 500, 300, 300), A.Bounds)
        Dim Arc = ExportDxf(S.Pic).Single()
        ' The DXF arc keeps the given start and end angles, 0 and 90.
        Assert.Equal(0, Num(Arc("50")), 3) : Assert.Equal(90, Num(Arc("51")), 3)
        S.Show()
        ' The point at 45 degrees on the circle carries ink. Its row is taken from a model point
        ' with the same y.
        Assert.True(S.Ink(S.Screen(500 + 300 * Math.Sqrt(0.5), 500 + 300 * Math.Sqrt(0.5)).X, S.Screen(0, 500 + 300 * Math.Sqrt(0.5)).Y))
    End Sub

    <Fact> Public Sub ArcEndingBelowItsStartRunsThroughZeroAndIsFitted()
        Dim S As New Scene
        ' An end angle below the start, 90 to 0, makes the arc run counter-clockwise through 0. It
        ' sweeps 270 degrees, covering the left and bottom of the circle.
        Dim A As New vp_Arc(S.VP) : A.SetValue(0, 0, 60, 90, 0) : S.Pic.Add(A)
        S.Show()
        ' Both minima reach -60, the radius, because the sweep passes 180 and 270 degrees.
        Assert.Equal(-60, S.VP.Min.X, 3) : Assert.Equal(-60, S.VP.Min.Y, 3)
        Dim P As PointF = S.Screen(-60 * Math.Sqrt(0.5), -60 * Math.Sqrt(0.5))
        ' The point at 225 degrees lies on the swept part.
        Assert.True(S.Ink(P.X, P.Y))
    End Sub

    <Fact> Public Sub ArrowShowsItsNumbersPointsBackWhenNegativeAndHidesAtZero()
        Dim S As New Scene
        ' The arguments after the position are a length, an angle in degrees, a name and two
        ' numbers. A length of 500 at 90 degrees ends straight above the start.
        Dim Forward As New vp_Arrow(S.VP) : S.Pic.Add(Forward) : Forward.SetValue(0, 0, 500, 90, "F", 2.5, 3)
        ' A negative length puts the start 500 out along the angle and the end at the given point,
        ' so the arrow points back.
        Dim Back As New vp_Arrow(S.VP) : S.Pic.Add(Back) : Back.SetValue(0, 0, -500, 0, "B", 1, 0)
        Dim Zero As New vp_Arrow(S.VP) : S.Pic.Add(Zero) : Zero.SetValue(0, 0, 500, 0, "Z", 0, 0)
        S.VP.TextPortrayal = vp_Viewport.eTextPortrayal.Text
        ' Only this arrow is made after TextPortrayal changes. The three made before keep their
        ' numeric texts.
        Dim Named As New vp_Arrow(S.VP) : S.Pic.Add(Named) : Named.SetValue(0, 0, 500, 0, "N", 1, 0)

        Assert.Equal(500, Forward.EndPoint.Y, 6)
        Assert.Equal(500, Back.StartPoint.X, 6) : Assert.Equal(0, Back.EndPoint.X, 6)
        ' With both numbers zero the arrow is hidden.
        Assert.False(Zero.Visible)
        ' The hidden arrow writes no text. Numbers are shown with one decimal joined by " / ".
        Assert.Equal(New String() {"2.5 / 3.0", "1.0 / 0.0", "N"}, Texts(ExportDxf(S.Pic)).ToArray())
    End Sub

    <Fact> Public Sub LineLoadDrawsItsArrowGridInsideItsFrameAndItsLabel()
        Dim S As New Scene
        Dim Load As New vp_LineLoad(S.VP) : S.Pic.Add(Load)
        Load.SetValue(0, 0, 30, 4, 0, "q", 1, 2)
        Load.SetValue(0, 0, 30, 4, 0, "q", 1, 2)
        Dim Entities = ExportDxf(S.Pic)

        ' Spacing 3 gives 10 arrows: 20 head strokes and 8 inner shafts; the frame sides are the
        ' outer ones. A second SetValue does not add to them.
        Assert.Equal(28, Entities.Where(Function(E) E("0") = "LINE").Count())
        ' Every line runs from y 0 up to at most 4, the load's height, so the arrow grid stays
        ' inside the frame.
        Assert.True(Entities.Where(Function(E) E("0") = "LINE").All(Function(E) Num(E("20")) = 0 And Num(E("21")) <= 4))
        ' The frame is written as one polyline with four vertices.
        Assert.Equal(4, Entities.Where(Function(E) E("0") = "VERTEX").Count())
        Assert.Equal(New String() {"1.0 / 2.0"}, Texts(Entities).ToArray())
    End Sub

    <Fact> Public Sub EveryTextFollowsTheViewportFont()
        Dim S As New Scene
        Dim T As New vp_Text(S.VP) : T.SetValue(0, 0, "Size")
        Dim G As Graphics = Graphics.FromImage(S.Bmp)
        ' Each measurement uses the same graphics. Only the viewport's font changes between them.
        Dim Small As Single = T.MeasureString(G).Height
        S.VP.Font = New Font("DejaVu Sans", 20)
        Dim Big As Single = T.MeasureString(G).Height
        S.VP.SetFontSize(4)
        ' After the 20-point font, a size of 4 gives a current size of 24.
        Assert.Equal(24, S.VP.CurrentFontSize)
        Dim Bigger As Single = T.MeasureString(G).Height
        Assert.True(Small < Big And Big < Bigger)
        ' A size of 0 returns to BaseFontSize, which measures smaller than the 20-point font.
        S.VP.SetFontSize(0)
        Assert.Equal(S.VP.BaseFontSize, S.VP.CurrentFontSize)
        Assert.True(T.MeasureString(G).Height < Big)
        ' Sizes above 72 are held at 72.
        S.VP.CurrentFontSize = 100
        Assert.Equal(72, S.VP.CurrentFontSize)
    End Sub

    <Fact> Public Sub BlackWhiteDrawsGreyAndFaxFillsWhite()
        Dim S As New Scene
        Dim R As New vp_Rectangle(S.VP) : R.SetValue(0, 0, 100, 100) : R.FillColor = Color.Red : S.Pic.Add(R)
        Dim T As New vp_Text(S.VP) : T.SetValue(10, 80, "Red") : T.Color = Color.Red : S.Pic.Add(T)
        S.VP.ColorBlackWhite = True
        S.Show()
        ' Red drawn in black-and-white becomes grey 76. This matches the common luma weight of
        ' 0.299 × 255 for red.
        Assert.Equal(Color.FromArgb(76, 76, 76).ToArgb, S.Bmp.GetPixel(100, 100).ToArgb)
        Dim Grey = Function(C As Color) C.R = C.G And C.G = C.B
        ' Every pixel of the 200 × 200 bitmap has equal red, green and blue, text included.
        Assert.True(Enumerable.Range(0, 200 * 200).All(Function(i) Grey(S.Bmp.GetPixel(i Mod 200, i \ 200))))
        S.VP.ColorBlackWhite = False : S.VP.OptimizedForFax = True
        ' Refresh redraws with the new modes, without another Show.
        S.VP.Refresh()
        Assert.Equal(Color.White.ToArgb, S.Bmp.GetPixel(100, 100).ToArgb)
        ' Pixel (10, 100) lies on the rectangle's left edge at model x 0. In fax mode that edge is
        ' black while the fill is white.
        Assert.Equal(Color.Black.ToArgb, S.Bmp.GetPixel(10, 100).ToArgb)
        ' Green weighted by 0.587 rounds to 150, and the result comes back fully opaque whatever
        ' the input's alpha.
        Assert.Equal(Color.FromArgb(255, 150, 150, 150), Geo.ConvertColorToBlackWhite(Color.FromArgb(10, 0, 255, 0)))
    End Sub
End Class
