' Builds dimension annotations as part pictures: a straight dimension line with extension lines
' and 45-degree ticks, an angle dimension with radial lines, ticks and an arc, and a labelled
' arrow. The abstract base derives every drawing size from ML_Fakt and the viewport's primary
' length unit, and owns the text part that both dimension classes position. Each main SetValue
' works out geometry in a local frame, fills the child line, arc and text parts, picks the
' measured number or the caller's text from Viewport.TextPortrayal, and sets Visible. Draw and
' ShowMouseHover then read that stored state. The straight dimension and the arrow take part in
' the viewport's click list and hit-test a single line.
Imports System.Drawing
Imports System.Math
Public MustInherit Class vp_DimensionalObject
    Inherits vp_PartPicture
    ''' <summary>
    ''' eDLTyp_LeftOpen is the value that vp_Dimensional_Line.SetValue acts on, by reshaping the
    ''' start end of the dimension.
    ''' </summary>
    Public Enum DL_Typ
        eDLTyp_Standard                                     'Dimensionslinie Standard
        eDLTyp_LeftOpen                                     'Dimensionslinie an der linken Seite offen
        eDLTyp_RightOpen                                    'Dimensionslinie an der rechten Seite offen
    End Enum
    ''' <summary>
    ''' SetValue maps Left to StringAlignment.Far and Right to Near. vp_Dimensional_Line also moves
    ''' the anchor to the matching end. The numeric values are not read in this file.
    ''' </summary>
    Public Enum DL_TextAlign
        eDLText_Left = 2                                    'Text über dem linken Ende
        eDLText_Center = 6                                  'Text mittig
        eDLText_Right = 0                                   'Text über dem rechten endes
    End Enum
    '___Membervariable der Klasse____________________________________________________________
    Protected ML_lo As Single                               'Breite der Linie über der gemessen wird
    Protected ML_lu As Single                               'Breite der Linie unter der gemessen wird
    Protected ML_Abst As Single                             'Abstand zur gemessenen Strecke
    Protected ML_u As Single                                '1/4 lu
    Protected ML_ls As Single                               'Länge des Skt-Striches
    Protected ML_AbMt As Single                             'Abstand Maßtext zur Maßlinie
    ''' <summary>
    ''' After SetMLDimension this holds the caller's factor multiplied by the unit scale, and the
    ''' MLFakt getter returns that scaled value. For example, setting 2 with millimetres reads back
    ''' as 2000.
    ''' </summary>
    Protected ML_Fakt As Single = 1.0                       'Faktor für Dimengerechte Darstellgung
    Protected TP(1) As PointF                               'allgemeine Punkt-Array
    ''' <summary>
    ''' Holds radians in vp_Dimensional_Line and degrees in vp_DimensionalAngle, which converts it
    ''' only when copying it to the text angle.
    ''' </summary>
    Protected TextWinkel As Double
    Protected mText_Text As String = String.Empty           'Text des Dimensionalobjektes
    ''' <summary>
    ''' Formatted measurement, used as the label when TextPortrayal is Number.
    ''' </summary>
    Protected mText_Zahl As String = String.Empty           'Textdarstellung des Meßwertes
    Protected TextPunkt As New System.Drawing.PointF        'Punkt an dem die Textausgabe erfolgt
    Protected _DLText As vp_Text                            'Text der Dimensionallinie mit Meßzahl
    Protected _DL_TextAlign As DL_TextAlign = DL_TextAlign.eDLText_Center 'Parameter_Textausrichtung
    Protected _DL_Typ As DL_Typ = DL_Typ.eDLTyp_Standard    'Parameter_Typ der Dimensionslinie
    Protected _ID As String = String.Empty                  'Variable ID for Cick Methode
    Protected _Enabled As Boolean = True                    'Steuerung Click Methode über Progr. Code
    ''' <summary>
    ''' Read only by vp_DimensionalAngle, which puts this count in front of the number when it is
    ''' above zero.
    ''' </summary>
    Protected _Multiplier As Integer = 0                    'z.B. Syebenanzahl 
    Public ToolTipText As String = String.Empty             'ToolTipText
    '___Membervariable der Klasse____________________________________________________________
    Public Property MLFakt() As Single
        Get
            Return ML_Fakt
        End Get
        Set(ByVal Value As Single)
            ' The field is first reset to the raw value, because SetMLDimension multiplies the
            ' current value and would otherwise compound the unit scale.
            ML_Fakt = Value
            SetMLDimension()
        End Set
    End Property
    '_______________________________________________________________________________________
    Public ReadOnly Property Height() As Single
        Get
            ' Equals the length of each extension line of the straight dimension, e.g. 150 + 63.75
            ' = 213.75 with factor 1 in millimetres.
            Return ML_lo + ML_lu
        End Get
    End Property
    '_______________________________________________________________________________________
    Public Property Multiplier() As Integer
        Get
            Return _Multiplier
        End Get
        Set(ByVal Value As Integer)
            _Multiplier = Value
        End Set
    End Property
    '_______________________________________________________________________________________
    Public Sub New(ByRef _Viewport As vp_Viewport)
        ' SetMLDimension reads Viewport.PrimeLMeasure, which is why it follows the base
        ' constructor that receives the viewport.
        MyBase.New(_Viewport)
        SetMLDimension()
        ' The text part is added before any subclass parts; derived classes set its position,
        ' alignment and angle in SetValue.
        _DLText = New vp_Text
        Add(_DLText)
        _DLText.DXFColor = clsDXF.DXF_Weiss
    End Sub
    '_______________________________________________________________________________________
    Protected Sub SetMLDimension()
        ' Multiplies the current ML_Fakt by the primary unit's scale (1000 for mm, 100 for cm, 1
        ' for m, unchanged for any other unit). Each call must therefore start from the unscaled
        ' factor, as the constructor and the MLFakt setter do. All other sizes follow from the
        ' result.
        Select Case Viewport.PrimeLMeasure
            Case vp_Viewport.eLongMeasure.e_MM
                ML_Fakt = ML_Fakt * 1000
            Case vp_Viewport.eLongMeasure.e_CM
                ML_Fakt = ML_Fakt * 100
            Case vp_Viewport.eLongMeasure.e_M
                ML_Fakt = ML_Fakt * 1
        End Select
        ' With factor 1 in millimetres: ML_Fakt 1000, ML_lo 150, ML_lu 63.75, ML_Abst 150, ML_u
        ' 37.5, ML_ls 75, ML_AbMt 10.
        ML_lo = 0.15 * ML_Fakt
        ML_lu = 0.425 * ML_lo
        ML_Abst = ML_lo
        ML_u = ML_lo / 4
        ML_ls = ML_lo / 2
        ML_AbMt = 0.01 * ML_Fakt
    End Sub
    '_______________________________________________________________________________________
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        ' Angle arrives in degrees while the text angle is kept in radians, hence the conversion.
        MyBase.Drive(DrivePoint, Angle)
        _DLText.Angle += Angle * Math.PI / 180
    End Sub
    '_______________________________________________________________________________________
End Class
    ''' <summary>
    ''' Dimension for the straight distance between two points. SetValue builds fifteen points in a
    ''' frame where the segment runs along +X from its start, then rotates them by the segment
    ''' angle. Linie(0) is a hidden copy of the dimension line, used for hit-testing and for the
    ''' text-fit test in Draw. Linie(1) is the dimension line, Linie(2) and Linie(3) the extension
    ''' lines, and Linie(4) and Linie(5) the ticks.
    ''' </summary>
    Public Class vp_Dimensional_Line
        Inherits vp_DimensionalObject
        Implements IViewClickObject
        Private Linie() As vp_Line = New vp_Line(5) {}
        Public Sub New(ByRef _Viewport As vp_Viewport)
            MyBase.New(_Viewport)
            Dim K As Integer
            For K = 0 To Me.Linie.GetUpperBound(0)
                Linie(K) = New vp_Line
                Add(Linie(K))
                Linie(K).LineColor = Color.Red
                Linie(K).DXFColor = clsDXF.DXF_Rot
            Next
        End Sub
        '_______________________________________________________________________________________
        Public Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal EX As Double, ByVal EY As Double, ByVal Text As String)
            ' Defaults to centred text and the standard line type.
            SetValue(AX, AY, EX, EY, Text, DL_TextAlign.eDLText_Center, DL_Typ.eDLTyp_Standard)
        End Sub
        '_______________________________________________________________________________________
        Public Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal EX As Double, ByVal EY As Double, ByVal Text As String, ByVal TextAlign As DL_TextAlign)
            SetValue(AX, AY, EX, EY, Text, TextAlign, DL_Typ.eDLTyp_Standard)
        End Sub
        '_______________________________________________________________________________________
        Public Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal EX As Double, ByVal EY As Double, ByVal Text As String, ByVal TextAlign As DL_TextAlign, ByVal Typ As DL_Typ)
            Dim Kw As Double
            Dim PT(15) As PointF
            Dim lt As String
            Dim l As Double
            '____Text setzen_______________________________________________________________________
            mText_Text = Text
            _DL_Typ = Typ
            _DL_TextAlign = TextAlign
            '____Winkel lw_1 der Linie_____________________________________________________________
            Kw = Atan2(EY - AY, EX - AX)
            If Kw < 0 Then Kw = Kw + 2 * PI
            '____Winkel tw_1 des Textes___________________________________________________________
            TextWinkel = Atan2(EY - AY, EX - AX)
            If TextWinkel < 0 Then TextWinkel = TextWinkel + 2 * PI
            ' Angles over 90 up to 270 degrees, where the text's offset is reversed below, are
            ' turned by 180 so the text does not stand on its head, e.g. 135 becomes -45 and 225
            ' becomes 45. Other angles stay as they are.
            If TextWinkel > PI / 2 And TextWinkel <= 3 * PI / 2 Then TextWinkel = TextWinkel - PI
            '____Number = Länge von Punkt1 nach Punkt2_____________________________________________
            l = (((EX - AX) ^ 2 + (EY - AY) ^ 2) ^ 0.5)
            ' The number is the length converted by Viewport.LConv, shown with 0, 1 or 2 decimals
            ' for a secondary unit of mm, cm or m. For any other unit mText_Zahl keeps its
            ' previous value.
            Select Case Viewport.SecondaryLMeasure
                Case vp_Viewport.eLongMeasure.e_MM
                    mText_Zahl = Format(Viewport.LConv(l), "0")
                Case vp_Viewport.eLongMeasure.e_CM
                    mText_Zahl = Format(Viewport.LConv(l), "0.0")
                Case vp_Viewport.eLongMeasure.e_M
                    mText_Zahl = Format(Viewport.LConv(l), "0.00")
            End Select
            '____Punkte setzen_____________________________________________________________________
            PT(1).X = AX
            PT(1).Y = AY - ML_Abst - ML_lo
            PT(2).X = AX + l
            PT(2).Y = PT(1).Y
            PT(3).X = AX
            PT(3).Y = AY - ML_Abst
            PT(4).X = PT(2).X
            PT(4).Y = PT(3).Y
            PT(5).X = AX
            PT(5).Y = PT(1).Y - ML_lu
            PT(6).X = PT(2).X
            PT(6).Y = PT(5).Y
            ' PT(7) and PT(8) extend the dimension line ML_lu beyond each extension line.
            PT(7).X = AX - ML_lu
            PT(7).Y = PT(1).Y
            PT(8).X = PT(2).X + ML_lu
            PT(8).Y = PT(1).Y
            ' Each tick end sits ls/(2√2) off the dimension-line end in both X and Y. This gives a
            ' 45-degree tick of length ML_ls centred there; with ML_ls 75 the offset is about
            ' 26.5.
            PT(9).X = AX + ((ML_ls / 2) ^ 2 / 2) ^ 0.5
            PT(9).Y = PT(1).Y + ((ML_ls / 2) ^ 2 / 2) ^ 0.5
            PT(10).X = PT(2).X + ((ML_ls / 2) ^ 2 / 2) ^ 0.5
            PT(10).Y = PT(9).Y
            PT(11).X = AX - ((ML_ls / 2) ^ 2 / 2) ^ 0.5
            PT(11).Y = PT(1).Y - ((ML_ls / 2) ^ 2 / 2) ^ 0.5
            PT(12).X = PT(2).X - ((ML_ls / 2) ^ 2 / 2) ^ 0.5
            PT(12).Y = PT(11).Y
            ' For eDLTyp_LeftOpen the start tick PT(9)-PT(11) shifts 0.05 toward -X, and the start
            ' extension line takes the tick's former position. The start end is then drawn as two
            ' parallel ticks with no extension line. The 0.05 shift is not scaled by ML_Fakt.
            Select Case _DL_Typ
                Case DL_Typ.eDLTyp_LeftOpen
                    PT(9).X = PT(9).X - 0.05
                    PT(11).X = PT(11).X - 0.05
                    PT(3).X = PT(9).X + 0.05
                    PT(3).Y = PT(9).Y
                    PT(5).X = PT(11).X + 0.05
                    PT(5).Y = PT(11).Y
                Case DL_Typ.eDLTyp_RightOpen
            End Select
            '____Punkt für den Text festlegen_____________________________________________________
            PT(13).X = PT(1).X + l / 2
            Select Case _DL_TextAlign
                Case DL_TextAlign.eDLText_Left
                    _DLText.HorizontalAlignment = StringAlignment.Far
                    PT(13).X = PT(1).X
                Case DL_TextAlign.eDLText_Center
                    _DLText.HorizontalAlignment = StringAlignment.Center
                Case DL_TextAlign.eDLText_Right
                    _DLText.HorizontalAlignment = StringAlignment.Near
                    PT(13).X = PT(2).X
            End Select

            ' Segments pointing into (π/2, 3π/2] put the anchor ML_AbMt away from the segment
            ' instead of toward it; e.g. Kw = π gives PT(1).Y - ML_AbMt.
            If Kw > PI / 2 And Kw <= 3 * PI / 2 Then
                PT(13).Y = PT(1).Y - ML_AbMt
            Else
                PT(13).Y = PT(1).Y + ML_AbMt
            End If

            ' PT(14)-PT(15) spans the dimension line between the extension lines, without the
            ' ML_lu overhang, and becomes the hidden Linie(0).
            PT(14).X = PT(3).X
            PT(14).Y = PT(7).Y
            PT(15).X = PT(4).X
            PT(15).Y = PT(8).Y
            '____Punkte_Drehen____________________________________________________________________
            Dim Swap As Double
            Dim I As Byte
            ' Rotates each point about (AX, AY) by Kw. Swap keeps the old X because PT(I).X is
            ' overwritten before Y is computed. PT(0) is never set or used.
            For I = 1 To 15
                Swap = PT(I).X
                PT(I).X = AX + (PT(I).X - AX) * Cos(Kw) - (PT(I).Y - AY) * Sin(Kw)
                PT(I).Y = AY + (Swap - AX) * Sin(Kw) + (PT(I).Y - AY) * Cos(Kw)
            Next I
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            _DL_TextAlign = TextAlign
            TextPunkt.X = PT(13).X
            TextPunkt.Y = PT(13).Y
            'Klasse vp_Objekt Text mit Zahl oder Text Füllen
            If Viewport.TextPortrayal = vp_Viewport.eTextPortrayal.Number Then
                lt = mText_Zahl
            Else
                lt = mText_Text
            End If
            _DLText.SetValue(TextPunkt.X, TextPunkt.Y, lt, Viewport.Font)
            ' Both TextWinkel and _DLText.Angle are in radians here.
            _DLText.Angle = TextWinkel

            Linie(0).SetValue(PT(14).X, PT(14).Y, PT(15).X, PT(15).Y)
            ' Linie(0) stays hidden; CheckClick and Draw use it only as geometry.
            Linie(0).Visible = False
            Linie(1).SetValue(PT(7).X, PT(7).Y, PT(8).X, PT(8).Y)
            Linie(2).SetValue(PT(3).X, PT(3).Y, PT(5).X, PT(5).Y)
            Linie(3).SetValue(PT(4).X, PT(4).Y, PT(6).X, PT(6).Y)
            Linie(4).SetValue(PT(9).X, PT(9).Y, PT(11).X, PT(11).Y)
            Linie(5).SetValue(PT(10).X, PT(10).Y, PT(12).X, PT(12).Y)
            ' For the standard type the rotated extension-line starts coincide exactly when the
            ' length is zero, and the whole dimension is then hidden.
            If PT(3).X = PT(4).X And PT(3).Y = PT(4).Y Then
                Visible = False
            Else
                Visible = True
            End If
        End Sub
        '_______________________________________________________________________________________
        Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
            Dim SX As Boolean
            Dim TextSize As SizeF
            Viewport.TransformPoint(Linie(0).StartPoint)
            Viewport.TransformPoint(Linie(0).EndPoint)
            '_______________________
            TextSize = _DLText.MeasureString(objG)
            SX = False
            'Textdrehung
            If TextSize.Width > TextSize.Height And TextSize.Width > 1.05 * Math.Sqrt((Linie(0).StartPoint.XDraw - Linie(0).EndPoint.XDraw) ^ 2 + (Linie(0).StartPoint.YDraw - Linie(0).EndPoint.YDraw) ^ 2) Then
                ' When TextWinkel lies in [π/2, π], the text angle is turned back by π for this
                ' draw only. After SetValue alone that holds only for exactly π/2; other values
                ' arise once Drive has added to TextWinkel.
                If TextWinkel + (Math.PI / 2) >= Math.PI And TextWinkel + (Math.PI / 2) <= 3 * Math.PI / 2 Then
                    _DLText.Angle = TextWinkel - Math.PI
                    SX = True
                End If
                _DLText.DirectionAlignment = vp_Text.DirectionTextAlign.BottomToTop
            Else
                _DLText.DirectionAlignment = vp_Text.DirectionTextAlign.LeftToRight
            End If
            MyBase.Draw(objG)
            ' Restores the stored angle, so the temporary turn does not build up across draws.
            If SX Then _DLText.Angle = TextWinkel
        End Sub
        '_______________________________________________________________________________________
        Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
            MyBase.Drive(DrivePoint, Angle)
            ' The stored text angle turns with the text, so Draw restores the turned angle.
            TextWinkel += Angle * Math.PI / 180
        End Sub
        '_______________________________________________________________________________________
        Public Property Enabled() As Boolean
            Get
                Return _Enabled
            End Get
            Set(ByVal Value As Boolean)
                _Enabled = Value
            End Set
        End Property
        '___________________________________________________________________________________
        Public Property ID() As String Implements IViewClickObject.ID
            Get
                Return _ID
            End Get
            Set(ByVal Value As String)
                _ID = Value
            End Set
        End Property
        '_______________________________________________________________________________________
        Public Function CheckClick(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean Implements IViewClickObject.CheckClick
            '__Prüfung ob Viewobjekt angesprochen wurde|__________________________________________
            If _Enabled = True And Visible = True Then
                Return Linie(0).IsMouseOver(e)
            Else
                Return False
            End If
        End Function
        '_______________________________________________________________________________________
        Public Sub AddClickList(ByVal ID As String) Implements IViewClickObject.AddClickList
            ' The ID argument hides the ID property here, so the list receives the argument, not
            ' _ID.
            Viewport.ClickObjectList.Add(Me, ID)
        End Sub
        '_______________________________________________________________________________________
        Public Sub ShowMouseHover(ByVal objG As System.Drawing.Graphics) Implements IViewClickObject.ShowMouseHover
            ' Draws only the label, blue and underlined, on top of the current picture. The
            ' underline comes from swapping the viewport-wide font, so the original font is put
            ' back afterwards and the temporary one disposed. The direction test repeats Draw's
            ' and uses the XDraw/YDraw values that the last Draw computed for Linie(0).
            Dim lText As System.Drawing.Color = _DLText.Color
            Dim lFont As System.Drawing.Font = _DLText.Viewport.Font
            _DLText.Viewport.Font = New System.Drawing.Font(lFont.FontFamily, lFont.SizeInPoints, FontStyle.Underline)
            '_____________________________________________________________________
            _DLText.Color = System.Drawing.Color.Blue
            Dim TextSize As SizeF
            Dim SX As Boolean
            '_______________________
            TextSize = _DLText.MeasureString(objG)
            SX = False
            'Textdrehung
            If TextSize.Width > TextSize.Height And TextSize.Width > 1.05 * Math.Sqrt((Linie(0).StartPoint.XDraw - Linie(0).EndPoint.XDraw) ^ 2 + (Linie(0).StartPoint.YDraw - Linie(0).EndPoint.YDraw) ^ 2) Then
                If TextWinkel + (Math.PI / 2) >= Math.PI And TextWinkel + (Math.PI / 2) <= 3 * Math.PI / 2 Then
                    _DLText.Angle = TextWinkel - Math.PI
                    SX = True
                End If
                _DLText.DirectionAlignment = vp_Text.DirectionTextAlign.BottomToTop
            Else
                _DLText.DirectionAlignment = vp_Text.DirectionTextAlign.LeftToRight
            End If
            _DLText.Draw(objG)
            _DLText.Color = lText
            _DLText.Viewport.Font.Dispose()
            _DLText.Viewport.Font = lFont
            If SX Then _DLText.Angle = TextWinkel
        End Sub
    '_______________________________________________________________________________________
    End Class
'___________________________________________________________________________________________
    Public Class vp_DimensionalAngle
        Inherits vp_DimensionalObject

        ''' <summary>
        ''' Linie(0) and Linie(1) are the radial lines toward the start and end directions, Linie(2)
        ''' and Linie(3) the ticks on them, and ArcSweep the arc between them. This class does not
        ''' implement IViewClickObject.
        ''' </summary>
        Private Linie() As vp_Line = New vp_Line(3) {}
        Private ArcSweep As vp_Arc
        ''' <summary>
        ''' Numeric format for the angle before the degree sign; the default N1 gives one decimal,
        ''' e.g. 45.0°.
        ''' </summary>
        Private _FormatString As String = "N1"
        '___________________________________________________________________________________
        Public Property FormatString() As String
            Get
                Return _FormatString
            End Get
            Set(ByVal Value As String)
                _FormatString = Value
            End Set
        End Property
        '___________________________________________________________________________________
        Public Sub New(ByRef _Viewport As vp_Viewport)
            MyBase.New(_Viewport)
            Dim K As Integer
            For K = 0 To Me.Linie.GetUpperBound(0)
                Linie(K) = New vp_Line
                Add(Linie(K))
                Linie(K).LineColor = Color.Red
                Linie(K).DXFColor = clsDXF.DXF_Rot
            Next
            ArcSweep = New vp_Arc
            Add(ArcSweep)
            ArcSweep.LineColor = Color.Red
            ArcSweep.DXFColor = clsDXF.DXF_Rot
        End Sub
        '_______________________________________________________________________________________
        Public Sub SetValue(ByVal P0 As vp_Point, ByVal PStart As vp_Point, ByVal PEnd As vp_Point, ByVal BaseDistance As Double, ByVal Text As String)
            SetValue(P0, PStart, PEnd, BaseDistance, Text, DL_TextAlign.eDLText_Center, DL_Typ.eDLTyp_Standard)
        End Sub
        '_______________________________________________________________________________________
        Public Sub SetValue(ByVal P0 As vp_Point, ByVal PStart As vp_Point, ByVal PEnd As vp_Point, ByVal BaseDistance As Double, ByVal Text As String, ByVal TextAlign As DL_TextAlign)
            SetValue(P0, PStart, PEnd, BaseDistance, Text, TextAlign, DL_Typ.eDLTyp_Standard)
        End Sub
        '_______________________________________________________________________________________
        Public Sub SetValue(ByVal P0 As vp_Point, ByVal PStart As vp_Point, ByVal PEnd As vp_Point, ByVal BaseDistance As Double, ByVal Text As String, ByVal Typ As DL_Typ)
            ' Overload for choosing the line type with centred text.
            SetValue(P0, PStart, PEnd, BaseDistance, Text, DL_TextAlign.eDLText_Center, Typ)
        End Sub
        '_______________________________________________________________________________________
        Public Sub SetValue(ByVal P0 As vp_Point, ByVal PStart As vp_Point, ByVal PEnd As vp_Point, ByVal BaseDistance As Double, ByVal Text As String, ByVal TextAlign As DL_TextAlign, ByVal Typ As DL_Typ)
            Dim AS_Winkel As Double
            Dim lt As String
            Dim A As Double
            Dim Kw As Double
            Dim EW As Double
            '____f = Winkel_lo und _lu der Linie_____________________________________________
            Kw = Math.Atan2(PStart.Y - P0.Y, PStart.X - P0.X) * 180 / Math.PI
            EW = Math.Atan2(PEnd.Y - P0.Y, PEnd.X - P0.X) * 180 / Math.PI
            '____Text und Typ übergeben______________________________________________________
            mText_Text = Text
            _DL_Typ = Typ
            _DL_TextAlign = TextAlign
            '____Linien zeichnen_____________________________________________________________
            Linie(0).SetValue(P0.X + BaseDistance + ML_Abst, P0.Y, P0.X + BaseDistance + ML_Abst + ML_lo + ML_lu, P0.Y)
            Linie(0).Drive(P0, Kw)
            Linie(1).SetValue(P0.X + BaseDistance + ML_Abst, P0.Y, P0.X + BaseDistance + ML_Abst + ML_lo + ML_lu, P0.Y)
            Linie(1).Drive(P0, EW)
            ' Ticks are diagonals spanning ML_ls in X and Y, centred at radius BaseDistance +
            ' ML_Abst + ML_lo where the arc lies, and turned with their radial line.
            Linie(2).SetValue(P0.X + BaseDistance + ML_Abst + ML_lo - ML_ls / 2, P0.Y + ML_ls / 2, P0.X + BaseDistance + ML_Abst + ML_lo + ML_ls / 2, P0.Y - ML_ls / 2)
            Linie(2).Drive(P0, Kw)
            Linie(3).SetValue(P0.X + BaseDistance + ML_Abst + ML_lo - ML_ls / 2, P0.Y + ML_ls / 2, P0.X + BaseDistance + ML_Abst + ML_lo + ML_ls / 2, P0.Y - ML_ls / 2)
            Linie(3).Drive(P0, EW)
            Dim dist As Double = BaseDistance + ML_Abst + ML_lo
            ' A is the angle whose arc at radius dist has length ML_lu, so the arc overshoots each
            ' radial line by ML_lu, like the straight dimension line. For example, dist 300 with
            ' ML_lu 63.75 gives about 12.2 degrees.
            A = 180 * ML_lu / (Math.PI * dist)
            ' Both directions move into [0, 360). If the end is below the start, the start drops
            ' by 360, so EW - Kw is the sweep by increasing angle from start to end. For example,
            ' 350 and 10 become -10 and 10, a 20-degree sweep.
            If Kw < 0 Then Kw += 360
            If EW < 0 Then EW += 360
            If EW < Kw Then Kw -= 360
            ArcSweep.SetValue(P0.X, P0.Y, dist, Kw - A, EW + A)
            '
            '____Punkte der Darstellung und Text____________________________________________________________
            TextPunkt.X = P0.X + BaseDistance + ML_Abst + ML_lo + ML_AbMt
            TextPunkt.Y = P0.Y
            TextWinkel = (EW + Kw) / 2
            Geo.DrivePoint_DEG(TextPunkt, New PointF(P0.X, P0.Y), TextWinkel)
            ' Unlike the straight dimension, alignment only sets the string alignment here; the
            ' anchor stays on the bisector.
            Select Case _DL_TextAlign
                Case DL_TextAlign.eDLText_Left
                    _DLText.HorizontalAlignment = StringAlignment.Far
                Case DL_TextAlign.eDLText_Center
                    _DLText.HorizontalAlignment = StringAlignment.Center
                Case DL_TextAlign.eDLText_Right
                    _DLText.HorizontalAlignment = StringAlignment.Near
            End Select
            '
            AS_Winkel = EW - Kw
          ' Text mit Zahl oder direkter Textübergabe?
            mText_Zahl = Math.Abs(AS_Winkel).ToString(_FormatString) & "°"
            If Viewport.TextPortrayal = vp_Viewport.eTextPortrayal.Number Then
                lt = mText_Zahl
                ' A positive Multiplier puts the count in front, e.g. 3 and 45.0° give "3x 45.0°".
                ' Free text never gets the count.
                If (_Multiplier > 0) Then
                    lt = String.Format("{0}x {1}", _Multiplier, lt)
                End If

            Else
                lt = mText_Text
            End If
            _DLText.SetValue(TextPunkt.X, TextPunkt.Y, lt, Viewport.Font)
            ' TextWinkel - 90, converted to radians, sets the label across the bisector, i.e.
            ' along the arc.
            _DLText.Angle = (TextWinkel - 90) * Math.PI / 180

            'Linie die den Winkel darstellt Sichbarkeit
            If AS_Winkel = 0 Then
                Visible = False
            Else
                Visible = True
            End If
        End Sub
    '_______________________________________________________________________________________
    End Class
'_______________________________________________________________________________________
Public Class vp_Arrow
    Inherits vp_PartPicture
    Implements IViewClickObject
    ''' <summary>
    ''' _Line(0) is the shaft from tip to tail; _Line(1) and _Line(2) are the two barbs meeting at
    ''' the tip.
    ''' </summary>
    Private _Line(2) As vp_Line
    Private _Text_String As String
    Private _Text_Number As String
    Private _DLText As vp_Text
    Private _ID As String = String.Empty
    Private _Enabled As Boolean = True
    '_______________________________________________________________________________________
    Public Property LineColor() As Color
        Get
            Return _Line(0).LineColor
        End Get
        Set(ByVal Value As Color)
            For k As Integer = 0 To _Line.GetUpperBound(0)
                _Line(k).LineColor = Value
            Next
        End Set
    End Property
    Public Property LineWidth() As cLineWith
        Get
            Return _Line(0).LineWidth
        End Get
        Set(ByVal Value As cLineWith)
            For k As Integer = 0 To _Line.GetUpperBound(0)
                _Line(k).LineWidth = Value
            Next
        End Set
    End Property
    '_______________________________________________________________________________________
    Public ReadOnly Property StartPoint() As vp_Point
        Get
            ' StartPoint is the tip and EndPoint the tail, where the label is placed.
            Return _Line(0).StartPoint
        End Get
    End Property
    Public ReadOnly Property EndPoint() As vp_Point
        Get
            Return _Line(0).EndPoint
        End Get
    End Property
    '_______________________________________________________________________________________
    Public Sub New(ByRef _Viewport As vp_Viewport)
        MyBase.New(_Viewport)
        For k As Integer = 0 To 2
            _Line(k) = New vp_Line
            Add(_Line(k))
            _Line(k).LineColor = Color.Blue
            _Line(k).DXFColor = clsDXF.DXF_blau
        Next
        _DLText = New vp_Text
        Add(_DLText)
        _DLText.DXFColor = clsDXF.DXF_Weiss
    End Sub
    '_______________________________________________________________________________________
    Public Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal Lenght As Double, ByVal Angle As Double, ByVal Text As String, ByVal Number1 As Double, ByVal Number2 As Double)
        ' The head is a tenth of the length: barbs run from the tip to 2·lh along the shaft and lh
        ' to either side. For example, length 50 gives barbs to (AX+10, AY±5).
        Dim l As Double = Math.Abs(Lenght)
        Dim lh As Double = l / 10
        _Text_String = Text
        ' The number label shows both values with one decimal, e.g. "1.5 / -2.0". Text is used
        ' when TextPortrayal is not Number.
        _Text_Number = String.Format("{0} / {1}", Number1.ToString("N1"), Number2.ToString("N1"))

        _Line(0).SetValue(AX, AY, AX + l, AY)
        _Line(1).SetValue(AX, AY, AX + 2 * lh, AY - lh)
        _Line(2).SetValue(AX, AY, AX + 2 * lh, AY + lh)

        Dim lt As String
        If Viewport.TextPortrayal = vp_Viewport.eTextPortrayal.Number Then
            lt = _Text_Number
        Else
            lt = _Text_String
        End If
        ' The label is anchored at the tail before the picture is turned or moved.
        _DLText.SetValue(_Line(0).EndPoint.X, _Line(0).EndPoint.Y, lt, Viewport.Font)
        ' For a negative length the arrow is flipped about its tip and shifted by l, so the tail
        ' lands on (AX, AY) and the tip lies l away. It is then turned by Angle about that tail. A
        ' positive length is turned about the tip at (AX, AY). MyBase.Drive is called, so this
        ' class's extra text rotation in Drive is not applied here.
        If Lenght < 0 Then
            MyBase.Drive(_Line(0).StartPoint, 180)
            MyBase.Move(l, 0)
            MyBase.Drive(_Line(0).EndPoint, Angle)
        Else
            MyBase.Drive(_Line(0).StartPoint, Angle)
        End If
        ' Hidden when the absolute values of both numbers add up to at most 0.001, whatever the
        ' text mode.
        Visible = Math.Abs(Number1) + Math.Abs(Number2) > 0.001
    End Sub
    '_______________________________________________________________________________________
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        ' Degrees are converted to radians for the text angle.
        MyBase.Drive(DrivePoint, Angle)
        _DLText.Angle += Angle * Math.PI / 180
    End Sub
    '_______________________________________________________________________________________
    Public Sub AddClickList(ByVal ID As String) Implements IViewClickObject.AddClickList
        ' As in the dimension line, the ID argument is registered, not _ID.
        Viewport.ClickObjectList.Add(Me, ID)
    End Sub
    '_______________________________________________________________________________________
    Public Function CheckClick(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean Implements IViewClickObject.CheckClick
        '__Prüfung ob Viewobjekt angesprochen wurde|__________________________________________
        If _Enabled = True And Visible = True Then
            ' Only the shaft is hit-tested, and only while enabled and visible.
            Return _Line(0).IsMouseOver(e)
        Else
            Return False
        End If
    End Function
        '___________________________________________________________________________________
        Public Property Enabled() As Boolean
            Get
                Return _Enabled
            End Get
            Set(ByVal Value As Boolean)
                _Enabled = Value
            End Set
        End Property
        '___________________________________________________________________________________
        Public Property ID() As String Implements IViewClickObject.ID
            Get
                Return _ID
            End Get
            Set(ByVal Value As String)
                _ID = Value
            End Set
        End Property
    '_______________________________________________________________________________________
    Public Sub ShowMouseHover(ByVal objG As System.Drawing.Graphics) Implements IViewClickObject.ShowMouseHover
        ' Same font and colour swap as the dimension line's hover, without the direction check, so
        ' the label keeps its current angle and direction.
        Dim lText As System.Drawing.Color = _DLText.Color

        Dim lFont As System.Drawing.Font = _DLText.Viewport.Font
        _DLText.Viewport.Font = New System.Drawing.Font(lFont.FontFamily, lFont.SizeInPoints, FontStyle.Underline)
        '_____________________________________________________________________
        _DLText.Color = System.Drawing.Color.Blue
        _DLText.Draw(objG)
        _DLText.Color = lText
        _DLText.Viewport.Font.Dispose()
        _DLText.Viewport.Font = lFont
    End Sub
End Class
    '_______________________________________________________________________________________
