''' <summary>
''' Plane-geometry helpers for the drawing objects: distances, the angle at a vertex, moving,
''' turning and mirroring points about a base point, crossing points of lines or segments, linear
''' interpolation and a grey conversion for colours. Point-changing routines act in place. vp_Point
''' is a class, so its fields change even when it is passed ByVal, while the PointF structure needs
''' ByRef. Degree variants convert to radians and call the radian ones, and the three shorter
''' CutLines overloads call the ten-argument one.
''' </summary>
Public Class Geo

    '---------------------------------------------------------------------------------------
    ' Module:   Distance
    ' Type:     Function
    ' Descript: Berechnet die Distanz zwischen Punkt1 und Punkt2 
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Function Distance(ByVal P1 As vp_Point, ByVal P2 As vp_Point) As Double
        ' Euclidean distance by Pythagoras; for (0,0) and (3,4) it gives Sqrt(9 + 16) = 5. The
        ' order of the points does not matter because each difference is squared.
        Return System.Math.Sqrt(System.Math.Pow(P2.X - P1.X, 2) + System.Math.Pow(P2.Y - P1.Y, 2))
    End Function

    '---------------------------------------------------------------------------------------
    ' Module:   Distance
    ' Type:     Function
    ' Descript: Berechnet die Distanz zwischen Punkt1 und Punkt2 
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Function Distance(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Return System.Math.Sqrt(System.Math.Pow(X2 - X1, 2) + System.Math.Pow(Y2 - Y1, 2))
    End Function

    '---------------------------------------------------------------------------------------
    ' Module:   AngleBetweenThreePoints
    ' Type:     Function
    ' Descript: Berechnet den Winkel zwischen drei Punkten. Ergebnis ist in Deg.
    '---------------------------------------------------------------------------------------
    Public Function AngleBetweenThreePoints_DEG(ByVal P0 As vp_Point, _
                                                ByVal P1 As vp_Point, _
                                                ByVal P2 As vp_Point) As Double

        ' Both rays are shifted so that the vertex P0 becomes the origin; the angle is then the
        ' one between the vectors P0→P1 and P0→P2.
        Dim PA1 As New vp_Point(P1.X - P0.X, P1.Y - P0.Y)
        Dim PA2 As New vp_Point(P2.X - P0.X, P2.Y - P0.Y)

        Dim z As Double = Math.Sqrt(Math.Pow(PA1.X, 2) + Math.Pow(PA1.Y, 2)) * Math.Sqrt(Math.Pow(PA2.X, 2) + Math.Pow(PA2.Y, 2))

        ' If P1 or P2 coincides with P0, the product of the lengths is zero and 0 is returned
        ' instead of dividing by zero. Rounding can push the cosine of rays on one line just past
        ' 1 or -1, so it is kept within them.
        If z = 0 Then
            Return 0.0
        Else
            ' The dot product divided by the length product is the cosine, and Acos turns it into
            ' 0 to π, scaled to 0 to 180 degrees. For P0=(0,0), P1=(1,0) and P2=(0,1) the cosine
            ' is 0/1, so the result is 90. The angle has no sign, so swapping P1 and P2 gives the
            ' same value.
            Return Math.Acos(Math.Max(-1.0, Math.Min(1.0, (PA1.X * PA2.X + PA1.Y * PA2.Y) / z))) / Math.PI * 180
        End If
    End Function

    ''' <summary>
    ''' Changes the fields of the caller's object rather than replacing it.
    ''' </summary>
    Public Shared Sub Move(ByRef P As vp_Point, ByVal dx As Double, ByVal dy As Double)
        P.X += dx
        P.Y += dy
    End Sub

    '---------------------------------------------------------------------------------------
    ' Module:   DrivePoint
    ' Type:     Sub
    ' Descript: Dreht einen Punkt um einen Winkel Angle um einen Punkt P_Basis
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Sub DrivePoint_RAD(ByRef P As System.Drawing.PointF, _
                                           ByVal P_Basis As System.Drawing.PointF, _
                                           ByVal Angle As Double)

        ' P.X is overwritten on the next line before P.Y is computed, so the original X is kept in
        ' St for the second formula. Without it, Y would be computed from the already turned X.
        Dim St As Double = P.X

        ' Rotation about P_Basis: the offset from the base is turned by Angle radians and added
        ' back. For P=(2,1), P_Basis=(1,1) and Angle=π/2, the offset (1,0) becomes (0,1), giving
        ' (1,2), so a positive angle turns from +X toward +Y.
        P.X = P_Basis.X + (P.X - P_Basis.X) * Math.Cos(Angle) - (P.Y - P_Basis.Y) * Math.Sin(Angle)
        P.Y = P_Basis.Y + (St - P_Basis.X) * Math.Sin(Angle) + (P.Y - P_Basis.Y) * Math.Cos(Angle)
    End Sub

    '---------------------------------------------------------------------------------------
    ' Module:   DrivePoint
    ' Type:     Sub
    ' Descript: Dreht einen Punkt um einen Winkel Angle um einen Punkt P_Basis
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Sub DrivePoint_RAD(ByVal P As vp_Point, _
                                           ByVal P_Basis As vp_Point, _
                                           ByVal Angle As Double)

        Dim St As Double = P.X

        P.X = P_Basis.X + (P.X - P_Basis.X) * Math.Cos(Angle) - (P.Y - P_Basis.Y) * Math.Sin(Angle)
        P.Y = P_Basis.Y + (St - P_Basis.X) * Math.Sin(Angle) + (P.Y - P_Basis.Y) * Math.Cos(Angle)
    End Sub

    '---------------------------------------------------------------------------------------
    ' Module:   DrivePoint
    ' Type:     Sub
    ' Descript: Dreht einen Punkt um einen Winkel Angle um einen Punkt P_Basis
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Sub DrivePoint_DEG(ByRef P As System.Drawing.PointF, _
                                               ByVal P_Basis As System.Drawing.PointF, _
                                               ByVal Angle As Double)

        ' Degrees become radians (90 → π/2) and the radian overload does the work; P stays ByRef
        ' so the caller's PointF receives the result.
        Geo.DrivePoint_RAD(P, P_Basis, Angle * Math.PI / 180)
    End Sub

    '---------------------------------------------------------------------------------------
    ' Module:   DrivePoint
    ' Type:     Sub
    ' Descript: Dreht einen Punkt um einen Winkel Angle um einen Punkt P_Basis
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Sub DrivePoint_DEG(ByVal P As vp_Point, _
                                               ByVal P_Basis As vp_Point, _
                                               ByVal Angle As Double)

        Geo.DrivePoint_RAD(P, P_Basis, Angle * Math.PI / 180)
    End Sub

    ''' <summary>
    ''' Reflects P in place about a line through P_Basis. An Angle within ±0.001 of 0 or of 90 is
    ''' handled directly; any other value goes through a ViewGraphic.Zoom.Transformation.
    ''' </summary>
    Public Shared Sub Mirror(ByRef P As vp_Point, ByVal P_Basis As vp_Point, ByVal Angle As Double)
        Select Case Angle
            Case -0.001 To 0.001
                ' With an Angle of about 0 the mirror line is horizontal through P_Basis, so only
                ' Y is reflected. For P.Y=5 and P_Basis.Y=2 the offset 3 becomes -3 and P.Y
                ' becomes -1.
                Dim F As Double = P.Y - P_Basis.Y
                F = -F + P_Basis.Y
                P.Y = F

            Case 89.999 To 90.001
                ' With an Angle of about 90 the mirror line is vertical through P_Basis, so only X
                ' is reflected in the same way.
                Dim F As Double = P.X - P_Basis.X
                F = -F + P_Basis.X
                P.X = F

            Case Else
                Dim TF As New ViewGraphic.Zoom.Transformation

                ' The calls are made in this order: move by the base point, RotZ by Angle,
                ' Mirror(1, -1, 1), RotZ by -Angle, move by the negated base point. SetPoint then
                ' applies the result to P.
                TF.Move(P_Basis.X, P_Basis.Y)
                TF.RotZ(Angle)
                TF.Mirror(1, -1, 1)
                TF.RotZ(-Angle)
                TF.Move(-P_Basis.X, -P_Basis.Y)

                Dim ptOut As New System.Drawing.PointF
                Dim ptIn As New System.Drawing.PointF(CSng(P.X), CSng(P.Y))
                TF.SetPoint(ptIn, ptOut)
                P.X = ptOut.X
                P.Y = ptOut.Y
        End Select
    End Sub

    '---------------------------------------------------------------------------------------
    ' Module:   CutLines
    ' Type:     Function
    ' Descript: Schnittpunkt zweier Linien
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Function CutLines(ByVal PA1 As vp_Point, ByVal PE1 As vp_Point, _
                                              ByVal PA2 As vp_Point, ByVal PE2 As vp_Point) As vp_Point
        CutLines = CutLines(PA1.X, PA1.Y, PE1.X, PE1.Y, PA2.X, PA2.Y, PE2.X, PE2.Y, False, False)

    End Function

    '---------------------------------------------------------------------------------------
    ' Module:   CutLines
    ' Type:     Function
    ' Descript: Schnittpunkt zweier Linien
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Function CutLines(ByVal PA1 As vp_Point, ByVal PE1 As vp_Point, _
                                              ByVal PA2 As vp_Point, ByVal PE2 As vp_Point, _
                                              ByVal CutPointOnLine1 As Boolean, _
                                              ByVal CutPointOnLine2 As Boolean) As vp_Point

        CutLines = CutLines(PA1.X, PA1.Y, PE1.X, PE1.Y, PA2.X, PA2.Y, PE2.X, PE2.Y, _
                            CutPointOnLine1, CutPointOnLine2)
    End Function

    '---------------------------------------------------------------------------------------
    ' Module:   CutLines
    ' Type:     Function
    ' Descript: Schnittpunkt zweier Linien
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Function CutLines(ByVal X11 As Double, ByVal Y11 As Double, _
                                              ByVal X12 As Double, ByVal Y12 As Double, _
                                              ByVal X21 As Double, ByVal Y21 As Double, _
                                              ByVal X22 As Double, ByVal Y22 As Double) As vp_Point

        CutLines = CutLines(X11, Y11, X12, Y12, X21, Y21, X22, Y22, False, False)
    End Function

    '---------------------------------------------------------------------------------------
    ' Module:   CutLines
    ' Type:     Function
    ' Descript: Schnittpunkt zweier Linien
    '---------------------------------------------------------------------------------------
    Public Overloads Shared Function CutLines(ByVal X11 As Double, ByVal Y11 As Double, _
                                              ByVal X12 As Double, ByVal Y12 As Double, _
                                              ByVal X21 As Double, ByVal Y21 As Double, _
                                              ByVal X22 As Double, ByVal Y22 As Double, _
                                              ByVal CutPointOnLine1 As Boolean, _
                                              ByVal CutPointOnLine2 As Boolean) As vp_Point

        Dim Xc As Double
        Dim Yc As Double
        Dim a As Double
        Dim Q As Double
        Dim b As Double

        Try
            a = X22 - X21
            b = Y22 - Y21

            ' The cross product of the two direction vectors is near zero for parallel lines, and
            ' then Nothing is returned.
            If Math.Abs(a * (Y12 - Y11) - b * (X12 - X11)) > 0.0001 Then
                Q = (b * (X11 - X21) - a * (Y11 - Y21)) / (a * (Y12 - Y11) - b * (X12 - X11))
                Xc = X11 + Q * (X12 - X11)
                Yc = Y11 + Q * (Y12 - Y11)

                If CutPointOnLine1 And (Q < 0 Or Q > 1) Then
                    Return Nothing
                End If

                If CutPointOnLine2 Then
                    Dim Q2 As Double

                    If Math.Abs(X22 - X21) > 0.0001 Then
                        Q2 = (Xc - X21) / (X22 - X21)
                    ElseIf Math.Abs(Y22 - Y21) > 0.0001 Then
                        Q2 = (Yc - Y21) / (Y22 - Y21)
                    Else
                        Return Nothing
                    End If

                    If Q2 < 0 Or Q2 > 1 Then
                        Return Nothing
                    End If
                End If
            Else
                Return Nothing
            End If

        Catch
            Return Nothing
        End Try

        Return New vp_Point(Xc, Yc)
    End Function

    '---------------------------------------------------------------------------------------
    ' Module:   Interpolation
    ' Type:     Function
    ' Descript: Interplation zweier Punkte
    '---------------------------------------------------------------------------------------
    Public Shared Function Interpolation(ByVal X1 As Double, ByVal Y1 As Double, _
                                         ByVal X2 As Double, ByVal Y2 As Double, _
                                         ByVal X As Double) As Double
        ' Straight-line interpolation, or extrapolation outside X1..X2, of Y at X through (X1,Y1)
        ' and (X2,Y2); for (0,0), (10,20) and X=5 it gives 10. Equal X1 and X2 return 0 instead of
        ' dividing by zero.
        If X2 - X1 <> 0 Then
            Return (Y2 - Y1) * (X - X1) / (X2 - X1) + Y1
        Else
            Return 0.0
        End If
    End Function

    '---------------------------------------------------------------------------------------
    ' Module:   ConvertColorToBlackWhite
    ' Type:     Function
    ' Descript: Konvertiert eine Farbe in Schwarz-Weiß
    '---------------------------------------------------------------------------------------
    Public Shared Function ConvertColorToBlackWhite(ByVal CurrentColor As System.Drawing.Color) As System.Drawing.Color
        ' Weighted sum 0.3·R + 0.59·G + 0.11·B. The weights add up to 1, so the grey level stays
        ' within 0 to 255. CInt rounds halves to even, so pure red gives 76.5, which becomes 76.
        Dim c As Integer = CInt(CurrentColor.R * 0.3 + CurrentColor.G * 0.59 + CurrentColor.B * 0.11)

        ' Alpha is always 255, so any transparency of the input colour is dropped.
        Return System.Drawing.Color.FromArgb(255, c, c, c)
    End Function

    Public Shared Sub SwapValues(ByRef Value1 As Double, ByRef Value2 As Double)
        Dim ValueS As Double = Value1

        Value1 = Value2
        Value2 = ValueS
    End Sub

End Class
