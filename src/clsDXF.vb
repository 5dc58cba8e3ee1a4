''' <summary>
''' Writes a drawing as an ASCII DXF file through one file number held in the instance, each method
''' appending group-code/value line pairs with PrintLine. Calls must follow the file's structure:
''' DXF_Start opens the file and a section; with the header option, DXF_Limiten writes the header
''' variables, and DXF_Layer then writes the layer table and opens the ENTITIES section. Entity
''' methods can then be called in any order, and DXF_Close ends the section and the file. Every
''' writer ends with a "0" group code so the next record name can follow it directly. DXF_Maßlinie
''' builds dimension lines from DXF_Line and DXF_Text on the layer stored by DXF_Layer.
''' </summary>
Public Class clsDXF

    ''' <summary>
    ''' DXF colour index numbers for the Farbe parameters; passing 0 omits group 62, so the entity
    ''' takes its layer's colour.
    ''' </summary>
    Public Const DXF_Rot As Byte = 1
    Public Const DXF_Gelb As Byte = 2
    Public Const DXF_Grun As Byte = 3
    Public Const DXF_Cyan As Byte = 4
    Public Const DXF_blau As Byte = 5
    Public Const DXF_Magenta As Byte = 6
    Public Const DXF_Weiss As Byte = 7
    Public Const DXF_Grau As Byte = 8
    Public Const DXF_HGrau As Byte = 9

    Public Const DXF_ML_Abst As Byte = 7


    ''' <summary>
    ''' File number from FreeFile, shared by every writer; valid only between DXF_Start and
    ''' DXF_Close.
    ''' </summary>
    Private m_FileNum As Integer
    Private DXF_BemassHohe As Single
    ''' <summary>
    ''' Set by DXF_Layer and used as the layer of every line and text that DXF_Maßlinie writes.
    ''' </summary>
    Private DXF_LayerName As String

    ''' <summary>
    ''' One shared instance, so callers using Obj all write to the same open file.
    ''' </summary>
    Public Shared Obj As New clsDXF

    ''' <summary>
    ''' Returns True unless opening or the first writes throw. Kennung 0 opens ENTITIES directly for
    ''' entity-only files; Kennung 1 opens HEADER and expects DXF_Limiten next.
    ''' </summary>
    Public Function DXF_Start(ByVal FileName As String, ByVal Kennung As Byte) As Boolean
        m_FileNum = FreeFile()
        DXF_Start = True
        Try

            FileOpen(m_FileNum, FileName, OpenMode.Output, OpenAccess.Write)

            PrintLine(m_FileNum, "0")
            PrintLine(m_FileNum, "SECTION")
            PrintLine(m_FileNum, "2")
            ' Any Kennung other than 0 or 1 leaves the section name as the last line written.
            If Kennung = 0 Then
                PrintLine(m_FileNum, "ENTITIES")
                PrintLine(m_FileNum, "0")
            ElseIf Kennung = 1 Then
                PrintLine(m_FileNum, "HEADER")
                PrintLine(m_FileNum, "9")
            End If


        Catch ex As Exception
            ' On failure the file number is closed, the message is shown, and False tells the
            ' caller not to continue writing.
            FileClose(m_FileNum)
            MessageBox.Show(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Needs the header opened by DXF_Start with Kennung 1, whose trailing "9" introduces $EXTMIN
    ''' here. Each variable ends with "9" for the next one. Extents carry Z 0.0, and limits are 2D.
    ''' Str always uses a period as the decimal separator and puts a leading space before
    ''' non-negative numbers.
    ''' </summary>
    Public Sub DXF_Limiten(ByVal MinX As Single, ByVal MinY As Single, ByVal MaxX As Single, ByVal MaxY As Single)

        PrintLine(m_FileNum, "$EXTMIN")
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(MinX))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(MinY))
        PrintLine(m_FileNum, "30")
        PrintLine(m_FileNum, "0.0")
        PrintLine(m_FileNum, "9")

        PrintLine(m_FileNum, "$EXTMAX")
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(MaxX))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(MaxY))
        PrintLine(m_FileNum, "30")
        PrintLine(m_FileNum, "0.0")
        PrintLine(m_FileNum, "9")

        PrintLine(m_FileNum, "$LIMMIN")
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(MinX))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(MinY))
        PrintLine(m_FileNum, "9")

        PrintLine(m_FileNum, "$LIMMAX")
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(MaxX))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(MaxY))
        PrintLine(m_FileNum, "9")

        ' The "0" after this last variable is the group code that ENDSEC needs, and the "0" after
        ' ENDSEC introduces the SECTION that DXF_Layer writes.
        PrintLine(m_FileNum, "$PSLTSCALE")
        PrintLine(m_FileNum, "70")
        PrintLine(m_FileNum, "1")
        PrintLine(m_FileNum, "0")

        PrintLine(m_FileNum, "ENDSEC")
        PrintLine(m_FileNum, "0")

    End Sub

    ''' <summary>
    ''' Writes a TABLES section whose layer table holds layer "0" and NewLayer, both white and
    ''' CONTINUOUS. It then opens ENTITIES, so it must be called after DXF_Limiten and before any
    ''' entity.
    ''' </summary>
    Public Sub DXF_Layer(ByVal NewLayer As String)
        DXF_LayerName = NewLayer
        PrintLine(m_FileNum, "SECTION")
        PrintLine(m_FileNum, "2")
        PrintLine(m_FileNum, "TABLES")
        PrintLine(m_FileNum, "0")

        PrintLine(m_FileNum, "TABLE")
        PrintLine(m_FileNum, "2")
        PrintLine(m_FileNum, "LAYER")
        ' Group 70 gives the table's entry count, 2, matching the two LAYER records below.
        PrintLine(m_FileNum, "70")
        PrintLine(m_FileNum, "2")
        PrintLine(m_FileNum, "0")

        PrintLine(m_FileNum, "LAYER")
        PrintLine(m_FileNum, "2")
        PrintLine(m_FileNum, "0")
        PrintLine(m_FileNum, "70")
        PrintLine(m_FileNum, "0")
        PrintLine(m_FileNum, "62")
        PrintLine(m_FileNum, "7")
        PrintLine(m_FileNum, "6")
        PrintLine(m_FileNum, "CONTINUOUS")
        PrintLine(m_FileNum, "0")

        PrintLine(m_FileNum, "LAYER")
        PrintLine(m_FileNum, "2")
        PrintLine(m_FileNum, NewLayer)
        PrintLine(m_FileNum, "70")
        PrintLine(m_FileNum, "0")
        PrintLine(m_FileNum, "62")
        PrintLine(m_FileNum, "7")
        PrintLine(m_FileNum, "6")
        PrintLine(m_FileNum, "CONTINUOUS")
        PrintLine(m_FileNum, "0")


        PrintLine(m_FileNum, "ENDTAB")
        PrintLine(m_FileNum, "0")

        PrintLine(m_FileNum, "ENDSEC")
        PrintLine(m_FileNum, "0")


        ' Leaves ENTITIES open; DXF_Close writes its ENDSEC.
        PrintLine(m_FileNum, "SECTION")
        PrintLine(m_FileNum, "2")
        PrintLine(m_FileNum, "ENTITIES")
        PrintLine(m_FileNum, "0")

    End Sub

    ''' <summary>
    ''' Writes a 2D LINE with no Z groups. Start is groups 10/20 and end is 11/21.
    ''' </summary>
    Public Sub DXF_Line(ByVal Layer As String, ByVal Farbe As Byte, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)

        PrintLine(m_FileNum, "LINE")
        PrintLine(m_FileNum, "8")
        PrintLine(m_FileNum, Layer)
        ' Colour 0 means no group 62, so the line follows its layer colour.
        If Farbe > 0 Then
            PrintLine(m_FileNum, "62")
            PrintLine(m_FileNum, Farbe)
        End If
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(x1))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(y1))
        PrintLine(m_FileNum, "11")
        PrintLine(m_FileNum, Str(x2))
        PrintLine(m_FileNum, "21")
        PrintLine(m_FileNum, Str(y2))
        PrintLine(m_FileNum, "0")

    End Sub

    ''' <summary>
    ''' Draws an axis-aligned rectangle as four separate LINEs, with (x1, y1) as one corner, l along
    ''' X and b along Y. Example: (0,0,4,2) gives edges to (4,0), (4,2) and (0,2).
    ''' </summary>
    Public Sub DXF_Rechteck(ByVal Layer As String, ByVal Farbe As Byte, ByVal x1 As Single, ByVal y1 As Single, ByVal l As Single, ByVal b As Single)

        DXF_Line(Layer, Farbe, x1, y1, x1 + l, y1 + 0)
        DXF_Line(Layer, Farbe, x1 + l, y1, x1 + l, y1 + b)
        DXF_Line(Layer, Farbe, x1, y1 + b, x1 + l, y1 + b)
        DXF_Line(Layer, Farbe, x1, y1, x1, y1 + b)

    End Sub

    ''' <summary>
    ''' The Z value "0" is followed by the second "0", which is the group code ending the record.
    ''' </summary>
    Public Sub DXF_Point(ByVal Layer As String, ByVal Farbe As Byte, ByVal x1 As Double, ByVal y1 As Double)

        PrintLine(m_FileNum, "POINT")
        PrintLine(m_FileNum, "8")
        PrintLine(m_FileNum, Layer)
        If Farbe > 0 Then
            PrintLine(m_FileNum, "62")
            PrintLine(m_FileNum, Farbe)
        End If
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(x1))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(y1))
        PrintLine(m_FileNum, "30")
        PrintLine(m_FileNum, "0")
        PrintLine(m_FileNum, "0")

    End Sub

    ''' <summary>
    ''' Circle centre at Z 0 with radius in group 40.
    ''' </summary>
    Public Sub DXF_Circle(ByVal Layer As String, ByVal Farbe As Byte, ByVal x1 As Double, ByVal y1 As Double, ByVal r As Double)

        PrintLine(m_FileNum, "CIRCLE")
        PrintLine(m_FileNum, "8")
        PrintLine(m_FileNum, Layer)
        If Farbe > 0 Then
            PrintLine(m_FileNum, "62")
            PrintLine(m_FileNum, Farbe)
        End If
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(x1))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(y1))
        PrintLine(m_FileNum, "30")
        PrintLine(m_FileNum, "0")
        PrintLine(m_FileNum, "40")
        PrintLine(m_FileNum, Str(r))
        PrintLine(m_FileNum, "0")

    End Sub

    ''' <summary>
    ''' Turns point P counterclockwise about P0 by Winkel degrees and returns only the coordinate
    ''' chosen by Kennung: "X" in either case, anything else gives Y. Example: P0 = (0,0), P =
    ''' (1,0), Winkel = 90 gives X about 0 and Y = 1.
    ''' </summary>
    Public Function Rotation(ByVal P0x As Double, ByVal P0y As Double, ByVal Px As Double, ByVal Py As Double, ByVal Winkel As Double, ByVal Kennung As String) As Double
        Dim Temp As Double

        Temp = (Winkel * Math.PI) / 180

        If UCase(Kennung) = "X" Then
            Rotation = P0x - ((P0x - Px) * Math.Cos(Temp)) + ((P0y - Py) * Math.Sin(Temp))
        Else
            Rotation = P0y - ((P0x - Px) * Math.Sin(Temp)) - ((P0y - Py) * Math.Cos(Temp))
        End If

    End Function

    ''' <summary>
    ''' Kennung 0 writes a left-aligned text at (x1, y1). Kennungs 1 and 2 centre it or right-align
    ''' it on (x1, y1). The first point is estimated as 0.91 × TextHohe per character to the left of
    ''' (x1, y1), turned by Winkel around it.
    ''' </summary>
    Public Sub DXF_Text(ByVal Layer As String, ByVal Farbe As Byte, ByVal x1 As Double, ByVal y1 As Double, ByVal TextHohe As Double, ByVal Kennung As Byte, ByVal Winkel As Double, ByVal StrText As String)
        Dim Temp As Double

        PrintLine(m_FileNum, "TEXT")
        PrintLine(m_FileNum, "8")
        PrintLine(m_FileNum, Layer)
        If Farbe > 0 Then
            PrintLine(m_FileNum, "62")
            PrintLine(m_FileNum, Farbe)
        End If
        PrintLine(m_FileNum, "10")
        If Kennung = 0 Then
            PrintLine(m_FileNum, Str(x1))
        ElseIf Kennung = 1 Then
            ' Example: "ABCD" with height 2 gives an offset of 0.91 × 4 / 2 × 2 = 3.64 for Kennung
            ' 1, and 7.28 for Kennung 2.
            Temp = Rotation(x1, y1, (x1 - (0.91 * Len(StrText) / 2 * TextHohe)), y1, Winkel, "X")
            PrintLine(m_FileNum, Str(Temp))
        ElseIf Kennung = 2 Then
            Temp = Rotation(x1, y1, (x1 - (0.91 * Len(StrText) * TextHohe)), y1, Winkel, "X")
            PrintLine(m_FileNum, Str(Temp))
        End If

        PrintLine(m_FileNum, "20")
        If Kennung = 0 Then
            PrintLine(m_FileNum, Str(y1))
        ElseIf Kennung = 1 Then
            Temp = Rotation(x1, y1, (x1 - (0.91 * Len(StrText) / 2 * TextHohe)), y1, Winkel, "Y")
            PrintLine(m_FileNum, Str(Temp))
        ElseIf Kennung = 2 Then
            Temp = Rotation(x1, y1, (x1 - (0.91 * Len(StrText) * TextHohe)), y1, Winkel, "Y")
            PrintLine(m_FileNum, Str(Temp))
        End If

        PrintLine(m_FileNum, "40")
        PrintLine(m_FileNum, Str(TextHohe))
        PrintLine(m_FileNum, "1")
        PrintLine(m_FileNum, StrText)
        ' Group 72 carries Kennung as the horizontal justification, and groups 11/21/31 carry the
        ' alignment point, which programs use instead of the estimated first point.
        If Kennung = 1 Or Kennung = 2 Then
            PrintLine(m_FileNum, "72")
            PrintLine(m_FileNum, Kennung)
            PrintLine(m_FileNum, "11")
            PrintLine(m_FileNum, Str(x1))
            PrintLine(m_FileNum, "21")
            PrintLine(m_FileNum, Str(y1))
            PrintLine(m_FileNum, "31")
            PrintLine(m_FileNum, "0.0")
        End If
        ' Angles of 0.01 degrees or less write no group 50, so the text lies at 0 degrees.
        If Winkel > 0.01 Then
            PrintLine(m_FileNum, "50")
            PrintLine(m_FileNum, Str(Winkel))
        End If
        PrintLine(m_FileNum, "0")
    End Sub

    ''' <summary>
    ''' Starts a closed polyline (group 70 = 1). Group 66 = 1 announces the VERTEX records that
    ''' follow, and the 0,0,0 location is only a placeholder. DXF_Polyline_InsertPunkt must follow
    ''' for each vertex, then DXF_Polyline_Ende.
    ''' </summary>
    Public Sub DXF_Polyline_Start(ByVal Layer As String, ByVal Farbe As Byte)

        PrintLine(m_FileNum, "POLYLINE")
        PrintLine(m_FileNum, "8")
        PrintLine(m_FileNum, Layer)
        If Farbe > 0 Then
            PrintLine(m_FileNum, "62")
            PrintLine(m_FileNum, Farbe)
        End If
        PrintLine(m_FileNum, "66")
        PrintLine(m_FileNum, "1")
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, "0.0")
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, "0.0")
        PrintLine(m_FileNum, "30")
        PrintLine(m_FileNum, "0.0")
        PrintLine(m_FileNum, "70")
        PrintLine(m_FileNum, "1")
        PrintLine(m_FileNum, "0")

    End Sub

    ''' <summary>
    ''' Appends one vertex at Z 0.0 to the polyline opened by DXF_Polyline_Start.
    ''' </summary>
    Public Sub DXF_Polyline_InsertPunkt(ByVal Layer As String, ByVal Farbe As Byte, ByVal x1 As Double, ByVal y1 As Double)

        PrintLine(m_FileNum, "VERTEX")
        PrintLine(m_FileNum, "8")
        PrintLine(m_FileNum, Layer)
        If Farbe > 0 Then
            PrintLine(m_FileNum, "62")
            PrintLine(m_FileNum, Farbe)
        End If
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(x1))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(y1))
        PrintLine(m_FileNum, "30")
        PrintLine(m_FileNum, "0.0")
        PrintLine(m_FileNum, "0")

    End Sub

    ''' <summary>
    ''' SEQEND closes the vertex list; without it, the entities that follow would be read as part of
    ''' the polyline.
    ''' </summary>
    Public Sub DXF_Polyline_Ende(ByVal Layer As String)

        PrintLine(m_FileNum, "SEQEND")
        PrintLine(m_FileNum, "8")
        PrintLine(m_FileNum, Layer)
        PrintLine(m_FileNum, "0")

    End Sub

    'ARC (Bogen) wird über Kreisbogen offen realisiert
    'x1 = X-Mittelpunkt, y1 = Y-Mittelpunkt, r = Radius
    Public Sub DXF_ARC(ByVal Layer As String, ByVal Farbe As Byte, ByVal x1 As Double, ByVal y1 As Double, ByVal r As Double, ByVal Alfa1 As Double, ByVal Alfa2 As Double)


        ' Start and end angles (groups 50/51) are in degrees, and the arc runs counterclockwise
        ' from Alfa1 to Alfa2.
        PrintLine(m_FileNum, "ARC")
        PrintLine(m_FileNum, "8")
        PrintLine(m_FileNum, Layer)
        If Farbe > 0 Then
            PrintLine(m_FileNum, "62")
            PrintLine(m_FileNum, Farbe)
        End If
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(x1))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(y1))
        PrintLine(m_FileNum, "30")
        PrintLine(m_FileNum, "0")
        PrintLine(m_FileNum, "40")
        PrintLine(m_FileNum, Str(r))
        PrintLine(m_FileNum, "50")
        PrintLine(m_FileNum, Str(Alfa1))
        PrintLine(m_FileNum, "51")
        PrintLine(m_FileNum, Str(Alfa2))

        PrintLine(m_FileNum, "0")

    End Sub

    ''' <summary>
    ''' Draws a dimension for the edge P1→P2 on the layer set by DXF_Layer. The points are laid out
    ''' as if the edge lay along +X from P1, and the loop below moves them onto the real edge. The
    ''' output is a dimension line, two extension lines, two 45-degree ticks and the text mText
    ''' centred at the middle.
    ''' </summary>
    Public Sub DXF_Maßlinie(ByVal ML_Fakt As Double, ByVal P1x As Double, ByVal P1y As Double, ByVal P2x As Double, ByVal P2y As Double, ByVal mText As String)
        Dim Winkel As Double
        Dim Lange As Double
        Dim Pix As Byte
        Dim X(13) As Double, Y(13) As Double
        Dim Hmass As Double, Hpfeil As Double, Htext As Double
        Dim Lmass2 As Double, ML_Abst As Double
        Dim Facha1 As Double

        ' Sizes scale with ML_Fakt. Example: factor 1 gives arrow 7, extension overrun 2.975,
        ' dimension-line overhang 1.75, tick length 3.5 and text gap 1.
        Hpfeil = 7 * ML_Fakt
        Hmass = Hpfeil * 0.425
        Htext = Hpfeil
        Lmass2 = Hpfeil / 4
        ML_Abst = Hpfeil / 2
        Facha1 = 1 * ML_Fakt

        Winkel = Math.Atan2(P2y - P1y, P2x - P1x)
        Lange = Math.Sqrt(((P2x - P1x) ^ 2) + ((P2y - P1y) ^ 2))

        ' Points 1/2 are the dimension-line ends, Htext + Hpfeil above the edge. Points 3/4 and
        ' 5/6 are the extension-line ends. Points 7/8 are the dimension line extended by Lmass2 at
        ' both ends.
        X(1) = P1x
        Y(1) = P1y + Htext + Hpfeil
        X(2) = P1x + Lange
        Y(2) = Y(1)
        X(3) = P1x
        Y(3) = P1y + Htext
        X(4) = X(2)
        Y(4) = Y(3)
        X(5) = P1x
        Y(5) = Y(1) + Hmass
        X(6) = X(2)
        Y(6) = Y(5)
        X(7) = P1x - Lmass2
        Y(7) = Y(1)
        X(8) = X(2) + Lmass2
        Y(8) = Y(1)
        ' Points 9–12 form two slashes of length ML_Abst through the dimension-line ends. Each
        ' coordinate offset is sqrt((ML_Abst/2)^2/2), which is 1.237 for factor 1.
        X(9) = P1x + Math.Sqrt((ML_Abst / 2) ^ 2 / 2)
        Y(9) = Y(1) - (Math.Sqrt((ML_Abst / 2) ^ 2 / 2))
        X(10) = X(2) + (Math.Sqrt((ML_Abst / 2) ^ 2 / 2))
        Y(10) = Y(9)
        X(11) = P1x - (Math.Sqrt((ML_Abst / 2) ^ 2 / 2))
        Y(11) = Y(1) + (Math.Sqrt((ML_Abst / 2) ^ 2 / 2))
        X(12) = X(2) - (Math.Sqrt((ML_Abst / 2) ^ 2 / 2))
        Y(12) = Y(11)
        X(13) = X(1) + (Lange / 2)

        'Damit die Maßlinie immer nach oben aufgetragen werden kann
        If ((Winkel >= (-4.7123889) And Winkel < (-1.5708)) Or (Winkel <= 4.7123889 And Winkel > 1.5708)) Then
            ' Atan2 stays within ±π, so the ±4.71 bounds always hold and this branch means the
            ' edge points leftward (|angle| > about π/2).
            Y(13) = Y(1) + Facha1
        Else
            Y(13) = Y(1) - Facha1
        End If

        For Pix = 1 To 13
            Dim TX As Double = X(Pix)

            ' Mirrors each construction point's offset from P1 in Y and turns it about P1 by the
            ' edge angle, so the dimension laid out above the edge lands on its right-hand side.
            ' TX keeps the unrotated X because X(Pix) is overwritten before Y(Pix) is computed from
            ' it.
            X(Pix) = P1x - ((P1x - X(Pix)) * Math.Cos(Winkel)) - ((P1y - Y(Pix)) * Math.Sin(Winkel))
            Y(Pix) = P1y - ((P1x - TX) * Math.Sin(Winkel)) + ((P1y - Y(Pix)) * Math.Cos(Winkel))
        Next

        ' Example: P1 = (0,0), P2 = (10,0), factor 1 gives a dimension line from (-1.75,-14) to
        ' (11.75,-14), extension lines at x = 0 and x = 10 from y = -7 to -16.975, and text at
        ' (5,-13).
        DXF_Line(DXF_LayerName, 0, X(7), Y(7), X(8), Y(8))
        DXF_Line(DXF_LayerName, 0, X(3), Y(3), X(5), Y(5))
        DXF_Line(DXF_LayerName, 0, X(4), Y(4), X(6), Y(6))
        DXF_Line(DXF_LayerName, 0, X(9), Y(9), X(11), Y(11))
        DXF_Line(DXF_LayerName, 0, X(10), Y(10), X(12), Y(12))

        ' For leftward edges the text angle is turned by 180° so it does not read upside down.
        ' Otherwise Mod 360 maps negative angles into 0–360, so -45 becomes 315.
        If ((Winkel >= (-4.7123889) And Winkel < (-1.5708)) Or (Winkel <= 4.7123889 And Winkel > 1.5708)) Then
            DXF_Text(DXF_LayerName, 0, X(13), Y(13), DXF_BemassHohe * ML_Fakt, 1, ((Winkel * 180) / Math.PI) + 180, mText)
        Else
            DXF_Text(DXF_LayerName, 0, X(13), Y(13), DXF_BemassHohe * ML_Fakt, 1, ((Winkel * 180) / Math.PI + 360) Mod 360, mText)
        End If

    End Sub

    ''' <summary>
    ''' Writes the same ARC record as DXF_ARC, with angles in degrees counterclockwise.
    ''' </summary>
    Public Sub DXFARC(ByVal Layer As String, ByVal Farbe As Byte, ByVal X1 As Double, ByVal Y1 As Double, ByVal r As Double, ByVal Alfa1 As Double, ByVal Alfa2 As Double)
        'x1 = X-Mittelpunkt, y1 = Y-Mittelpunkt, r = Radius

        PrintLine(m_FileNum, "ARC")
        PrintLine(m_FileNum, "8")
        PrintLine(m_FileNum, Layer)
        If Farbe > 0 Then
            PrintLine(m_FileNum, "62")
            PrintLine(m_FileNum, Farbe)
        End If
        PrintLine(m_FileNum, "10")
        PrintLine(m_FileNum, Str(X1))
        PrintLine(m_FileNum, "20")
        PrintLine(m_FileNum, Str(Y1))
        PrintLine(m_FileNum, "30")
        PrintLine(m_FileNum, "0")
        PrintLine(m_FileNum, "40")
        PrintLine(m_FileNum, Str(r))
        PrintLine(m_FileNum, "50")
        PrintLine(m_FileNum, Str(Alfa1))
        PrintLine(m_FileNum, "51")
        PrintLine(m_FileNum, Str(Alfa2))
        PrintLine(m_FileNum, "0")
    End Sub

    ''' <summary>
    ''' ENDSEC follows the "0" left by the last entity or by DXF_Layer, which closes ENTITIES.
    ''' Closing the file number ends the use of this instance until DXF_Start is called again.
    ''' </summary>
    Public Sub DXF_Close()

        PrintLine(m_FileNum, "ENDSEC")
        PrintLine(m_FileNum, "0")
        PrintLine(m_FileNum, "EOF")
        FileClose(m_FileNum)
    End Sub

End Class
