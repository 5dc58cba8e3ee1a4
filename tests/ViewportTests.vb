''' <summary>
''' Zoom and pan, click and hover, units, views and coordinates.
''' </summary>
Public Class ViewportTests

    ''' <summary>A 200 x 200 box showing a 100 x 100 model at 1.8 pixels a unit.</summary>
    Private Function Square() As Scene
        ' The Scene's box is 200 by 200 pixels, and Show fits the line from (0, 0) to (100, 100)
        ' into it. The fitted scale of 1.8 equals (200 - 20) / 100, so a 10 pixel border is left
        ' on each side.
        Dim S As New Scene
        Dim L As New vp_Line(S.VP) : L.SetValue(0, 0, 100, 100) : S.Pic.Add(L)
        S.Show()
        Return S
    End Function

    <Fact> Public Sub ZoomsPansAndFitsAgainAfterAResize()
        Dim S As Scene = Square()
        ' Each zoom step is measured against the fitted 1.8. ZoomPlus multiplies the scale by 4/3,
        ' ZoomMinus multiplies it by 0.8, and ZoomAll restores the fit. A 100 pixel window in the
        ' 200 pixel box doubles the scale, and so does ZoomCenter(0.5).
        S.VP.ZoomPlus() : Assert.Equal(1.8 * 4 / 3, S.Scale(), 3)
        S.VP.ZoomAll() : Assert.Equal(1.8, S.Scale(), 3)
        S.VP.ZoomMinus() : Assert.Equal(1.8 * 0.8, S.Scale(), 3)
        S.VP.ZoomAll()
        S.VP.ZoomFenster(10, 110, 110, 10) : Assert.Equal(1.8 * 2, S.Scale(), 3)
        S.VP.ZoomAll()
        S.VP.ZoomCenter(0.5) : Assert.Equal(1.8 * 2, S.Scale(), 3)
        S.VP.ZoomAll()

        ' A wheel delta of +120 zooms in like ZoomPlus and -120 zooms out like ZoomMinus. The
        ' steps compound, giving 1.8 * 4/3 * 0.8.
        S.Box.Wheel(100, 100, 120) : Assert.Equal(1.8 * 4 / 3, S.Scale(), 3)
        S.Box.Wheel(100, 100, -120) : Assert.Equal(1.8 * 4 / 3 * 0.8, S.Scale(), 3)
        S.VP.ZoomAll()

        ' A middle-button drag pans. The model x that was under pixel 100 before a 30 pixel move
        ' is under pixel 130 afterwards.
        Dim Before As Double = S.VP.X_phys(100)
        S.Box.MouseDownAt(MouseButtons.Middle, 100, 100)
        S.Box.MouseMoveTo(MouseButtons.Middle, 130, 100)
        Assert.Equal(Before, S.VP.X_phys(130), 3)
        S.VP.ZoomAll()

        ' In window mode the cursor becomes a cross. A left drag from (10, 10) to (60, 60) spans
        ' 50 pixels, so the scale goes from 1.8 to 7.2, four times larger. Releasing the button
        ' ends window mode.
        S.VP.ZoomWindow = True
        Assert.Equal(Cursors.Cross, S.Box.Cursor)
        S.Box.MouseDownAt(MouseButtons.Left, 10, 10)
        S.Box.MouseMoveTo(MouseButtons.Left, 60, 60)
        S.Box.MouseUpAt(MouseButtons.Left, 60, 60)
        Assert.Equal(1.8 * 4, S.Scale(), 3)
        Assert.False(S.VP.ZoomWindow)
        S.VP.ZoomAll()

        ' When the fit is not zoomed, a resize refits the extent: (300 - 20) / 100 gives 2.8.
        S.Box.Size = New Size(300, 300)
        Assert.Equal(2.8, S.Scale(), 3)
        ' Zoomed in, a resize keeps the scale and where the drawing stands, also once it is panned.
        S.VP.ZoomPlus()
        ' This is the model x at the box's old middle, 150. It must still sit at pixel 150 after
        ' the box grows to 320.
        Dim Middle As Double = S.VP.X_phys(150)
        S.Box.Size = New Size(320, 320)
        ' A press and move at the same point pans by zero pixels, so the kept position also has to
        ' survive the pan path.
        S.Box.MouseDownAt(MouseButtons.Middle, 0, 0) : S.Box.MouseMoveTo(MouseButtons.Middle, 0, 0)
        Assert.Equal(2.8 * 4 / 3, S.Scale(), 3) : Assert.Equal(Middle, S.VP.X_phys(150), 3)
        ' A window of no size zooms to the most there is, 500 times.
        S.VP.ZoomAll()
        ' In the 320 box the fitted scale is (320 - 20) / 100 = 3. A window of zero size is
        ' therefore limited to 3 * 500 = 1500.
        S.VP.ZoomFenster(50, 50, 50, 50)
        Assert.Equal(3 * 500, S.Scale(), 1)
    End Sub

    <Fact> Public Sub AResizeWhileZoomedRedrawsAtTheKeptScaleInAnyView()
        Dim S As New Scene
        Dim L As New vp_Line(S.VP) : L.SetValue(0, 0, 2000, 1000) : S.Pic.Add(L)
        ' The bitmap is cleared after zooming, so any ink found later can only come from the
        ' redraw that the resize triggers.
        Dim Blank = Sub() Graphics.FromImage(S.Bmp).Clear(Color.White)
        S.Show() : S.VP.ZoomPlus() : Blank()
        ' At 200 pixels the 2000 unit wide line fits at 180 / 2000 = 0.09. After ZoomPlus and the
        ' resize, the scale stays at 0.09 * 4/3.
        S.Box.Size = New Size(220, 220)
        Assert.Equal(0.09 * 4 / 3, S.Scale(), 4)
        Assert.True(S.Ink(S.Screen(1000, 500).X, S.Screen(1000, 500).Y))

        ' This view is 1000 units wide and has no margin. In the 220 box it fits at 220 / 1000 =
        ' 0.22, and the zoomed scale is kept when the box grows to 240.
        S.VP.AddView(New MyPointF With {.X = 1000, .Y = 500}, New MyPointF With {.X = 2000, .Y = 1000})
        S.VP.SetView(1) : S.Show() : S.VP.ZoomPlus() : Blank()
        S.Box.Size = New Size(240, 240)
        Assert.Equal(0.22 * 4 / 3, S.Scale(), 4)
        Assert.True(S.Ink(S.Screen(1500, 750).X, S.Screen(1500, 750).Y))
    End Sub

    ''' <summary>
    ''' Each key press moves the scale by exactly one step. Add zooms in, F2 refits, Subtract zooms
    ''' out, and Escape leaves window mode.
    ''' </summary>
    <Fact> Public Sub KeysOnThePictureBoxActOnce()
        Dim S As Scene = Square()
        S.Box.PressKey(Keys.Add) : Assert.Equal(1.8 * 4 / 3, S.Scale(), 3)
        S.Box.PressKey(Keys.F2) : Assert.Equal(1.8, S.Scale(), 3)
        S.Box.PressKey(Keys.Subtract) : Assert.Equal(1.8 * 0.8, S.Scale(), 3)
        S.VP.ZoomWindow = True
        S.Box.PressKey(Keys.Escape)
        Assert.False(S.VP.ZoomWindow)
        ' Once the viewport draws only into a bitmap, the old box no longer zooms it.
        S.VP.SetPictureControls(S.Bmp)
        ' If F2 still reached the viewport, the scale would jump back to 1.8.
        S.Box.PressKey(Keys.F2)
        Assert.Equal(1.8 * 0.8, S.Scale(), 3)
    End Sub

    ''' <summary>
    ''' Here the viewport draws straight onto the box. Painting and a window drag must both run, and
    ''' Escape in the middle of the drag still clears window mode.
    ''' </summary>
    <Fact> Public Sub ABoxWithoutABitmapPaintsAndZoomsByWindow()
        Dim S As New Scene
        S.VP.SetPictureControls(S.Box)
        Dim L As New vp_Line(S.VP) : L.SetValue(0, 0, 100, 100) : S.Pic.Add(L)
        S.Show()
        S.Box.PaintNow()
        S.VP.ZoomWindow = True
        S.Box.MouseDownAt(MouseButtons.Left, 10, 10)
        S.Box.MouseMoveTo(MouseButtons.Left, 60, 60)
        S.Box.PressKey(Keys.Escape)
        Assert.False(S.VP.ZoomWindow)
    End Sub

    <Fact> Public Sub ClickOnARegisteredObjectHandsItsIDToTheCaller()
        Dim S As New Scene
        Dim Handler As New ClickRecorder
        S.VP.ViewClickHandle = Handler
        Dim D As New vp_Dimensional_Line(S.VP) : S.Pic.Add(D) : D.SetValue(0, 1000, 2000, 1000, "D")
        Dim A As New vp_Arrow(S.VP) : S.Pic.Add(A) : A.SetValue(0, 0, 500, 0, "A", 1, 1)
        D.AddClickList("DL") : A.AddClickList("AR")
        S.Show()
        ' The dimension line is hit along its line, 300 below the measured points.
        Dim OnLine As PointF = S.Screen(1000, 700), OnShaft As PointF = S.Screen(250, 0), Away As PointF = S.Screen(1500, 300)

        ' This click falls before Enabled is set, so no ID is recorded.
        S.Box.MouseDownAt(MouseButtons.Left, OnLine.X, OnLine.Y)
        Assert.Empty(Handler.IDs)
        S.VP.Enabled = True
        ' Hovering sets the hand cursor only over a registered object and resets it to the default
        ' anywhere else.
        S.Box.MouseMoveTo(MouseButtons.None, OnLine.X, OnLine.Y)
        Assert.Equal(Cursors.Hand, S.Box.Cursor)
        S.Box.MouseMoveTo(MouseButtons.None, Away.X, Away.Y)
        Assert.Equal(Cursors.Default, S.Box.Cursor)
        ' Hits hand over their IDs in click order. The click away from both objects adds nothing.
        S.Box.MouseDownAt(MouseButtons.Left, OnLine.X, OnLine.Y)
        S.Box.MouseDownAt(MouseButtons.Left, OnShaft.X, OnShaft.Y)
        S.Box.MouseDownAt(MouseButtons.Left, Away.X, Away.Y)
        Assert.Equal(New String() {"DL", "AR"}, Handler.IDs.ToArray())
    End Sub

    <Fact> Public Sub TurnedLineLoadIsClickedInsideItsFrameOnly()
        Dim S As New Scene
        Dim Handler As New ClickRecorder
        S.VP.ViewClickHandle = Handler : S.VP.Enabled = True
        Dim Load As New vp_LineLoad(S.VP) : S.Pic.Add(Load)
        Load.SetValue(0, 0, 1000, 400, 90, "q", 1, 2)
        Load.AddClickList("LL")
        S.Show()
        ' Turned by 90, the load's frame lies on the negative x side, so (-200, 500) is inside it
        ' and the mirrored (200, 500) is not.
        Dim Inside As PointF = S.Screen(-200, 500), Outside As PointF = S.Screen(200, 500)
        S.Box.MouseMoveTo(MouseButtons.None, Inside.X, Inside.Y)
        Assert.Equal(Cursors.Hand, S.Box.Cursor)
        S.Box.MouseDownAt(MouseButtons.Left, Outside.X, Outside.Y)
        S.Box.MouseDownAt(MouseButtons.Left, Inside.X, Inside.Y)
        Assert.Equal(New String() {"LL"}, Handler.IDs.ToArray())
    End Sub

    <Fact> Public Sub ClickListRenamesOnAddAgainInsertsAndIgnoresAWrongRemove()
        Dim S As New Scene
        Dim A As New vp_Arrow(S.VP), B As New vp_Arrow(S.VP)
        Dim List As ViewClickObjectList = S.VP.ClickObjectList
        ' Adding an object that is already listed keeps a single entry and renames its ID.
        List.Add(A, "a") : List.Add(A, "a2")
        Assert.Equal(1, List.Count) : Assert.Equal("a2", A.ID)
        List.Insert(0, B, "b")
        Assert.Same(B, List(0)) : Assert.Equal("b", B.ID)
        ' An index beyond the list is ignored, and removing index 0 takes out B, leaving A first.
        List.Remove(5)
        Assert.Equal(2, List.Count)
        List.Remove(0)
        Assert.Same(A, List(0))
    End Sub

    <Fact> Public Sub ConvertsLengthsBetweenUnits()
        Dim MC As New MeasureConvert
        ' The value is rounded to three decimals before it is scaled.
        Assert.Equal(123.4568, MC.ConvL(1234.5678, vp_Viewport.eLongMeasure.e_MM, vp_Viewport.eLongMeasure.e_CM), 6)
        Assert.Equal(1234.568, MC.ConvL(1234.5678, vp_Viewport.eLongMeasure.e_M, vp_Viewport.eLongMeasure.e_M), 6)
        MC.Free_Scale = 2
        ' With the unit e_Scale, the rounded value is multiplied by Free_Scale: 1234.568 * 2 =
        ' 2469.136.
        Assert.Equal(2469.136, MC.ConvL(1234.5678, vp_Viewport.eLongMeasure.e_M, vp_Viewport.eLongMeasure.e_Scale), 6)
        MC.BasisMeasure_L = vp_Viewport.eLongMeasure.e_M : MC.Measure_L = vp_Viewport.eLongMeasure.e_CM
        ' With the basis in m and the measure in cm, 150 converts one way to 1.5 and 1.5 converts
        ' back to 150.
        Assert.Equal(1.5, MC.ConvL_M_T_BM(150), 6)
        Assert.Equal(150, MC.ConvL_BM_T_M(1.5), 6)

        Dim VP As New vp_Viewport
        ' PrinterMeasure sets PrimeLMeasure, and the secondary unit's string is trimmed before it
        ' is read. LConv then turns 250 cm into 2.5 m.
        VP.PrinterMeasure = vp_Viewport.eLongMeasure.e_CM
        VP.SecondaryLMeasure_Str = " m "
        Assert.Equal(vp_Viewport.eLongMeasure.e_CM, VP.PrimeLMeasure)
        Assert.Equal(vp_Viewport.eLongMeasure.e_M, VP.SecondaryLMeasure)
        Assert.Equal(2.5, VP.LConv(250), 6)
        ' "km" is not accepted, so the string keeps "m". A secondary unit of e_Scale has no string
        ' and reads as Nothing.
        VP.SecondaryLMeasure_Str = "km"
        Assert.Equal("m", VP.SecondaryLMeasure_Str)
        VP.SecondaryLMeasure = vp_Viewport.eLongMeasure.e_Scale
        Assert.Null(VP.SecondaryLMeasure_Str)
    End Sub

    <Fact> Public Sub ViewsChooseTheExtentTheBoxShows()
        Dim S As Scene = Square()
        Dim P As PointF = S.Screen(30, 40)
        ' x maps to 10 + 30 * 1.8 = 64. y is flipped, mapping to 10 + (100 - 40) * 1.8 = 118.
        Assert.Equal(64, P.X, 3) : Assert.Equal(118, P.Y, 3)
        Assert.Equal(30, S.VP.X_phys(P.X), 3) : Assert.Equal(40, S.VP.Y_phys(P.Y), 3)

        S.VP.AddView(New MyPointF, New MyPointF With {.X = 50, .Y = 50})
        ' A view added without a margin has none.
        S.VP.SetView(1) : S.Show()
        ' The view from (0, 0) to (50, 50) fills the box at 200 / 50 = 4. A margin of 20 leaves
        ' (200 - 40) / 50 = 3.2.
        Assert.Equal(4, S.Scale(), 3)
        S.VP.SetMargin(20, 20) : S.Show()
        Assert.Equal(3.2, S.Scale(), 3)
        ' Once view 1 is deleted, selecting index 1 gives 1.8 again, the scale of the viewport's
        ' own extent.
        S.VP.SetView(0) : S.VP.DelView(1) : S.VP.SetView(1) : S.Show()
        Assert.Equal(1.8, S.Scale(), 3)

        ' The default view is the viewport's own extent, which MinMaxXY widens.
        S.VP.MinMaxXY(New vp_Point(200, -100))
        Assert.Equal(200, S.VP.Max.X) : Assert.Equal(-100, S.VP.Min.Y)
        ' The widened extent runs 200 units each way, from 0 to 200 in x and -100 to 100 in y. It
        ' fits at (200 - 20) / 200 = 0.9.
        S.VP.ClearViews() : S.Show()
        Assert.Equal(0.9, S.Scale(), 3)
    End Sub
End Class
