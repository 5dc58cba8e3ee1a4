''' <summary>
''' DXF, image files and printing.
''' </summary>
Public Class ExportTests

    <Fact> Public Sub PictureWritesLimitsLayerTableAndAnEntityForEveryObject()
        Dim S As New Scene
        Dim L As New vp_Line(S.VP) : L.SetValue(0, 0, 10, 0) : S.Pic.Add(L)
        Dim R As New vp_RectangleP(S.VP) : R.SetValue(0, 0, 10, 5) : S.Pic.Add(R)
        Dim C As New vp_Circle(S.VP) : C.SetValue(5, 5, 2) : S.Pic.Add(C)
        Dim A As New vp_Arc(S.VP) : A.SetValue(5, 5, 3, 0, 90) : S.Pic.Add(A)
        Dim T As New vp_Text(S.VP) : T.SetValue(1, 1, "t") : S.Pic.Add(T)
        Dim FileName As String = IO.Path.GetTempFileName()
        ' DXF writes the whole picture to the file: header, layer table and one entity per object.
        S.Pic.DXF(FileName)

        Dim Pairs = DxfPairs(FileName)
        Dim Header = Function(Name As String) Pairs.Skip(Pairs.FindIndex(Function(P) P(1) = Name) + 1).Take(2).Select(Function(P) P(1)).ToArray()
        ' The header holds the pairs 0, 0 and 100, 100 for both the extents and the limits,
        ' although the objects reach only 10.
        Assert.Equal(New String() {"0", "0"}, Header("$EXTMIN"))
        Assert.Equal(New String() {"100", "100"}, Header("$EXTMAX"))
        Assert.Equal(New String() {"0", "0"}, Header("$LIMMIN"))
        Assert.Equal(New String() {"100", "100"}, Header("$LIMMAX"))
        ' All objects are written on the layer BRA, which the layer table declares.
        Assert.Contains(Pairs, Function(P) P(0) = "2" And P(1) = "BRA")
        Dim Entities = DxfEntities(FileName)
        ' The vp_RectangleP becomes a polyline of four vertices closed by SEQEND. The other
        ' objects each become one entity, in the order they were added.
        Assert.Equal(New String() {"LINE", "POLYLINE", "VERTEX", "VERTEX", "VERTEX", "VERTEX", "SEQEND", "CIRCLE", "ARC", "TEXT"},
                     Entities.Select(Function(E) E("0")).ToArray())
        Assert.True(Entities.All(Function(E) E("8") = "BRA"))
        ' Entity 7 is the circle, and its group 40 holds the radius 2.
        Assert.Equal("2", Entities(7)("40"))
        Assert.Equal("t", Entities(9)("1"))
    End Sub

    <Fact> Public Sub DimensionWriterPutsEveryEntityOnTheDeclaredLayer()
        Dim FileName As String = IO.Path.GetTempFileName()
        ' The writer calls run in order: start the file, write the limits, declare the layer,
        ' draw, then close.
        clsDXF.Obj.DXF_Start(FileName, 1)
        clsDXF.Obj.DXF_Limiten(0, 0, 100, 100)
        clsDXF.Obj.DXF_Layer("L")
        clsDXF.Obj.DXF_Maßlinie(1, 0, 0, 10, 0, "10")
        clsDXF.Obj.DXF_Close()

        Dim Entities = DxfEntities(FileName)
        ' The dimension writes six entities, all on the layer declared before it, one of them the
        ' text "10".
        Assert.Equal(6, Entities.Count)
        Assert.True(Entities.All(Function(E) E("8") = "L"))
        Assert.Equal("10", Entities.Single(Function(E) E("0") = "TEXT")("1"))
    End Sub

    <Fact> Public Sub TextAnglesFollowTheEdgeAndAreWrittenWithAPointInAnyCulture()
        Dim FileName As String = IO.Path.GetTempFileName()
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The German culture uses a decimal comma. Numbers must still be written with a point, as
        ' the final "22.5" shows.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            clsDXF.Obj.DXF_Start(FileName, 1)
            clsDXF.Obj.DXF_Limiten(-10, -10, 10, 10)
            clsDXF.Obj.DXF_Layer("L")
            clsDXF.Obj.DXF_Maßlinie(1, 0, 0, -10, 10, "left")
            clsDXF.Obj.DXF_Maßlinie(1, 0, 0, 10, -10, "down")
            clsDXF.Obj.DXF_Text("L", 0, 0, 0, 1, 0, 22.5, "t")
            clsDXF.Obj.DXF_Close()
        Finally
            ' The thread's culture is restored even if a writer throws.
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try

        Dim Angles = DxfEntities(FileName).Where(Function(E) E("0") = "TEXT").Select(Function(E) If(E.ContainsKey("50"), E("50"), "none")).ToArray()
        ' Both dimensions, one up-left and one down-right, get text at 315 degrees. The explicit
        ' text keeps its own angle of 22.5.
        Assert.Equal(New String() {"315", "315", "22.5"}, Angles)
    End Sub

    <Fact> Public Sub WritersDrawRectanglesPointsAndArcs()
        Dim FileName As String = IO.Path.GetTempFileName()
        clsDXF.Obj.DXF_Start(FileName, 0)
        ' DXF_Rechteck writes four LINE entities, one per side. Each carries colour 1, the colour
        ' given by DXF_Rot.
        clsDXF.Obj.DXF_Rechteck("R", clsDXF.DXF_Rot, 0, 0, 10, 5)
        clsDXF.Obj.DXF_Point("R", 0, 3, 4)
        clsDXF.Obj.DXF_ARC("R", clsDXF.DXF_blau, 1, 2, 3, 30, 60)
        clsDXF.Obj.DXF_Close()

        Dim Entities = DxfEntities(FileName)
        Dim Corners = Entities.Take(4).Select(Function(E) String.Join(",", E("10"), E("20"), E("11"), E("21"))).ToArray()
        Assert.Equal(New String() {"0,0,10,0", "10,0,10,5", "0,5,10,5", "0,0,0,5"}, Corners)
        Assert.True(Entities.Take(4).All(Function(E) E("62") = "1"))
        ' A point given colour 0 writes no colour group.
        Assert.False(Entities(4).ContainsKey("62"))
        Assert.Equal("3", Entities(4)("10"))
        Assert.Equal(New String() {"ARC", "30", "60"}, {Entities(5)("0"), Entities(5)("50"), Entities(5)("51")})
        ' Rotating (1, 0) about (0, 0) by 90 degrees gives (0, 1). The letter picks which
        ' coordinate is returned, in either case.
        Assert.Equal(0, clsDXF.Obj.Rotation(0, 0, 1, 0, 90, "x"), 6)
        Assert.Equal(1, clsDXF.Obj.Rotation(0, 0, 1, 0, 90, "Y"), 6)
        Assert.Equal(1, clsDXF.Obj.Rotation(0, 0, 0, 1, 0, "Y"), 6)
        ' Rotating (2, 5) about (2, 3) by 90 degrees gives (0, 3), so X is 0.
        Assert.Equal(0, clsDXF.Obj.Rotation(2, 3, 2, 5, 90, "X"), 6)
    End Sub

    <Fact> Public Sub SavesTheDrawingAsGifOrInTheGivenFormat()
        Dim S As New Scene
        Dim L As New vp_Line(S.VP) : L.SetValue(0, 0, 100, 100) : S.Pic.Add(L)
        S.Show()
        Dim Gif As String = IO.Path.GetTempFileName() & ".gif"
        ' Save without a format writes a GIF, whatever the file name's extension.
        S.Pic.Save(Gif)
        Using Saved As Image = Image.FromFile(Gif)
            Assert.Equal(Imaging.ImageFormat.Gif.Guid, Saved.RawFormat.Guid)
            ' The saved image has the box's pixel size.
            Assert.Equal(S.Box.Size, Saved.Size)
        End Using
        Dim Png As String = IO.Path.GetTempFileName() & ".png"
        S.Pic.Save(Png, Imaging.ImageFormat.Png)
        Using Saved As New Bitmap(Png)
            ' The diagonal from (0, 0) to (100, 100) passes pixel (100, 100). Pixel (50, 50) is
            ' model (22.2, 77.8), off the line.
            Assert.True(HasInk(Saved, 100, 100, 1))
            Assert.False(HasInk(Saved, 50, 50, 5))
        End Using
        ' Mono's X11 clipboard does not hand an image back, so only the copy itself is run here.
        S.Pic.CopyToClipboard()
    End Sub

    ''' <summary>A drawing 1000 wide and 100 high in mm.</summary>
    Private Function Wide() As Scene
        Dim S As New Scene
        ' The line's box is 1000 × 100, so its width decides the print scale.
        Dim L As New vp_Line(S.VP) : L.SetValue(0, 0, 1000, 100) : S.Pic.Add(L)
        Return S
    End Function

    <Fact> Public Sub PrintScaleFitsTheDrawingIntoThePageFrame()
        ' The PDF printer's page is A4, 210.058 x 296.926 mm.
        Dim S As Scene = Wide()
        Dim Printer As New HDFrame.Print_PHYSICAL
        Printer.SetMarginBounds(Printer.PrintDocument, 10, 10, 10, 10)
        ' 1000 over 190.058 less twice the view margin of 10 is 5.9, stepped up to 6.
        Assert.Equal(6, S.VP.GetPrintScale_PageFrame(Printer))
        ' In centimetres the same ratio comes out ten times larger, 58.8, and is stepped up to 59.
        S.VP.PrinterMeasure = vp_Viewport.eLongMeasure.e_CM
        Assert.Equal(59, S.VP.GetPrintScale_PageFrame(Printer))
    End Sub

    ''' <summary>Shows the print-scale dialog and answers it with OK as a user would.</summary>
    Private Function AnswerDialog(ByVal S As Scene, ByVal Printer As HDFrame.Print_PHYSICAL, ByRef Shown As Decimal) As DialogResult
        Dim Dialog As New frmPrintScale
        ' The timer fires once Display has opened the dialog and its message loop runs. Only then
        ' can the dialog's controls be read and its accept button clicked.
        Dim Clock As New Timer With {.Interval = 50}
        Dim Seen As Decimal
        AddHandler Clock.Tick, Sub()
                                   Clock.Stop()
                                   ' The scale the dialog proposes is captured before OK is
                                   ' clicked.
                                   Seen = CType(Dialog.Controls.Find("NUD_Scale", True)(0), NumericUpDown).Value
                                   CType(Dialog.Controls.Find("cbox_blackwhite", True)(0), CheckBox).Checked = True
                                   CType(Dialog.AcceptButton, Button).PerformClick()
                               End Sub
        Clock.Start()
        AnswerDialog = Dialog.Display(S.Pic, Printer)
        ' Seen is filled by the timer while Display runs, so it is ready once Display returns.
        Shown = Seen
    End Function

    <Fact> Public Sub PrintScaleDialogSetsPageMarginsAndScaleAndOKWritesThemBack()
        Dim S As Scene = Wide()
        Dim Printer As New HDFrame.Print_PHYSICAL
        Dim Shown As Decimal
        Assert.Equal(DialogResult.OK, AnswerDialog(S, Printer, Shown))
        Assert.False(Printer.PrintDocument.DefaultPageSettings.Landscape)
        ' In portrait the dialog sets left 30, top 5 and right 10. The width is 210.058 - 40 =
        ' 170.058.
        Assert.Equal(30, Printer.MarginBounds.X) : Assert.Equal(5, Printer.MarginBounds.Y)
        Assert.Equal(170.058, Printer.MarginBounds.Width, 2)
        ' 1000 over 170.058 less 20 is 6.66, stepped up to 7. OK writes that scale and the
        ' black-and-white choice back to S.VP.
        Assert.Equal(7D, Shown) : Assert.Equal(7, S.VP.PrintScale)
        Assert.True(S.VP.ColorBlackWhite)

        Printer.PrintDocument.DefaultPageSettings.Landscape = True
        AnswerDialog(S, Printer, Shown)
        Assert.True(Printer.PrintDocument.DefaultPageSettings.Landscape)
        ' In landscape the margins change to left 10 and top 15. The width is 296.926 - 40.
        Assert.Equal(10, Printer.MarginBounds.X) : Assert.Equal(15, Printer.MarginBounds.Y)
        Assert.Equal(256.926, Printer.MarginBounds.Width, 2)
        ' 1000 over 256.926 less 20 is 4.22, stepped up to 5.
        Assert.Equal(5, S.VP.PrintScale)
    End Sub

    <Fact> Public Sub PrintCentresTheDrawingOnThePageAtItsScaleWithPrinterLineWidths()
        Dim S As New Scene
        Dim R As New vp_Rectangle(S.VP) : R.SetValue(0, 0, 100, 50) : R.FillColor = Color.Black : S.Pic.Add(R)
        ' The screen width is 1. The printer width of 5 is the one the assertions below measure.
        R.SetLineWidth(1, 5)
        S.Show()
        Dim Printer As New HDFrame.Print_PHYSICAL
        Printer.SetMarginBounds(Printer.PrintDocument, 10, 10, 10, 10)
        ' At scale 2, the 100 × 50 rectangle prints as 50 × 25 mm.
        S.VP.PrintScale = 2
        ' At 96 dpi, 794 × 1123 pixels is the A4 page.
        Dim Page As New Bitmap(794, 1123)
        Page.SetResolution(96, 96)
        Using G As Graphics = Graphics.FromImage(Page)
            G.Clear(Color.White)
            S.Pic.Print(Printer, G)
        End Using

        ' The frame's middle, (105.03, 148.46) mm, is at pixel (397, 561); the 50 x 25 mm
        ' rectangle reaches 94.5 and 47.2 pixels from it. libgdiplus draws a pen's width in pixels
        ' whatever the page unit, so the printer width of 5 reaches 2.5 pixels past each edge.
        Assert.True(HasInk(Page, 397, 561) And HasInk(Page, 397 + 85, 561) And HasInk(Page, 397, 561 + 40))
        ' The pen spreads ink to 96 pixels either side, past the 94.5-pixel edge.
        Assert.True(HasInk(Page, 397 + 96, 561) And HasInk(Page, 397 - 96, 561))
        Assert.False(HasInk(Page, 397 + 99, 561) Or HasInk(Page, 397, 561 + 51) Or HasInk(Page, 397, 561 - 51))
        ' Printing leaves the screen scale unchanged.
        Assert.Equal(1.8, S.Scale(), 3)
    End Sub

    <Fact> Public Sub PrintToGraphicsDrawsAtZoomOneAndKeepsTheZoom()
        Dim S As New Scene
        Dim Top As New vp_Line(S.VP) : Top.SetValue(0, 100, 100, 100) : S.Pic.Add(Top)
        Dim Part As New vp_PartPicture(S.VP) : S.Pic.Add(Part)
        Dim Bottom As New vp_Line : Part.Add(Bottom) : Bottom.SetValue(0, 0, 100, 0)
        S.Show()

        Dim Whole As New Bitmap(200, 200), OnlyPart As New Bitmap(200, 200), Zoomed As New Bitmap(200, 200)
        Using G As Graphics = Graphics.FromImage(Whole)
            ' Print into a graphics draws the picture at zoom one, with the same mapping as on
            ' screen: the lines at rows 190 and 10.
            G.Clear(Color.White) : S.Pic.Print(G)
        End Using
        Using G As Graphics = Graphics.FromImage(OnlyPart)
            G.Clear(Color.White) : Part.Print(G)
        End Using
        Assert.True(HasInk(Whole, 100, 190, 1) And HasInk(Whole, 100, 10, 1))
        ' A part prints only its own line.
        Assert.True(HasInk(OnlyPart, 100, 190, 1)) : Assert.False(HasInk(OnlyPart, 100, 10, 1))
        ' Zoomed in, the zoom drops to 1 from the zoomed base, which puts the bottom line at 156.7.
        S.VP.ZoomPlus()
        Using G As Graphics = Graphics.FromImage(Zoomed)
            G.Clear(Color.White) : S.Pic.Print(G)
        End Using
        Assert.True(HasInk(Zoomed, 100, 157, 1)) : Assert.False(HasInk(Zoomed, 100, 190, 3))
        ' Printing leaves the screen scale at the zoomed value, 1.8 × 4/3 = 2.4.
        Assert.Equal(1.8 * 4 / 3, S.Scale(), 3)
    End Sub
End Class
