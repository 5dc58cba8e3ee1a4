''' <summary>
''' A text label anchored at one world insertion point, with font, colour, angle, alignment and
''' writing direction, drawn through GDI+ and exported through clsDXF. Assigning Viewport subscribes
''' it to that viewport's FontSize and FontChanged events, through which the viewport later resizes
''' or replaces its font. Draw moves and turns the Graphics origin to the transformed insertion
''' point, offsets it by the measured text size according to the alignment, and restores the
''' Graphics state afterwards. Move, Drive and Mirror change only the insertion point and then
''' refresh the viewport extent and the zero-size Bounds.
''' </summary>
<Serializable()> _
Public NotInheritable Class vp_Text
    Inherits vp_ViewBase


#Region "Dim -------------------------------------------------------------------------------------"
    ' Dim --------------------------------------------------------------------------------------

    Private _InsertPoint As New vp_Point(0, 0)
    Private _Text As String = String.Empty
    ''' <summary>
    ''' Replaced as a whole by SetValue, OnFontSize and OnFontChanged; the last one stores the
    ''' viewport's own Font object.
    ''' </summary>
    Private _Font As New Font("Arial", 8)
    Private _DXFColor As Byte = clsDXF.DXF_Weiss

    Private _Color As Color = Color.Black

    Private _Angle As Double = 0.0
    Private _HorizontalAlignment As StringAlignment = StringAlignment.Near
    ''' <summary>
    ''' The defaults Near/Far put the insertion point at the lower left of the drawn text.
    ''' </summary>
    Private _VerticalAlignment As StringAlignment = StringAlignment.Far

    Public Enum DirectionTextAlign
        LeftToRight
        TopToBottom
        BottomToTop
    End Enum

    Private _DirectionAlignment As DirectionTextAlign = DirectionTextAlign.LeftToRight

#End Region    ' Dim --------------------------------------------------------------------------------------

#Region "Property -------------------------------------------------------------------------------"
    ' Property --------------------------------------------------------------------------------
    Public Overrides Property Viewport() As vp_Viewport
        Get
            Return MyBase.Viewport
        End Get
        Set(ByVal Value As vp_Viewport)
            ' Handlers are removed from the old viewport before being added to the new one. A text
            ' therefore never listens to two viewports, and reassigning the same viewport does not
            ' subscribe twice. vp_ViewBase.Clone sets this property to Nothing and back, which
            ' runs the same unhook and rehook.
            If MyBase.Viewport IsNot Nothing Then
                RemoveHandler MyBase.Viewport.FontSize, AddressOf OnFontSize
                RemoveHandler MyBase.Viewport.FontChanged, AddressOf OnFontChanged
            End If
            MyBase.Viewport = Value
            If Viewport IsNot Nothing Then
                AddHandler Viewport.FontSize, AddressOf OnFontSize
                AddHandler Viewport.FontChanged, AddressOf OnFontChanged
            End If
        End Set
    End Property

    Public Property DirectionAlignment() As DirectionTextAlign
        Get
            Return _DirectionAlignment
        End Get
        Set(ByVal Value As DirectionTextAlign)
            _DirectionAlignment = Value
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return _Color
        End Get
        Set(ByVal Value As Color)
            _Color = Value
        End Set
    End Property

    Public Property DXFColor() As Byte
        Get
            Return _DXFColor
        End Get
        Set(ByVal Value As Byte)
            _DXFColor = Value
        End Set
    End Property

    Public ReadOnly Property InsertPoint() As vp_Point
        Get
            Return _InsertPoint
        End Get
    End Property

    Public Property HorizontalAlignment() As StringAlignment
        Get
            Return _HorizontalAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _HorizontalAlignment = Value
        End Set
    End Property

    Public Property VerticalAlignment() As StringAlignment
        Get
            Return _VerticalAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _VerticalAlignment = Value
        End Set
    End Property

    Public Property Angle() As Double   ' in RAD
        Get
            Return _Angle
        End Get
        Set(ByVal Value As Double)        ' in RAD
            _Angle = Value
        End Set
    End Property

    Public Property Angle_DEG() As Double
        Get
            ' Conversion to degrees, so an Angle of π/2 reads as 90; Draw and DXF both work with
            ' this value.
            Return _Angle * 180 / System.Math.PI
        End Get
        Set(ByVal Value As Double)
            _Angle = Value * System.Math.PI / 180
        End Set
    End Property

#End Region    ' Property --------------------------------------------------------------------------

#Region "Public Function ------------------------------------------------------------------------------"
    ' Public Function --------------------------------------------------------------------------------

    Public Sub New()
    End Sub

    Public Sub New(ByRef _Viewport As vp_Viewport)
        Me.New()
        Me.Viewport = _Viewport
    End Sub

    ''' <summary>
    ''' Each SetValue updates the viewport extent and Bounds at the new insertion point.
    ''' </summary>
    Public Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal Text As String)
        _InsertPoint.X = X
        _InsertPoint.Y = Y
        _Text = Text
        SetMinMax()
    End Sub

    Public Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal Text As String, ByVal TextFont As Font)
        _InsertPoint.X = X
        _InsertPoint.Y = Y
        _Text = Text
        _Font = TextFont
        SetMinMax()
    End Sub

    Public Overloads Function MeasureString(ByVal g As Graphics) As System.Drawing.SizeF
        Return g.MeasureString(_Text, _Font)
    End Function

    ''' <summary>
    ''' Swaps the two alignments while inverting Near and Far: H=Far, V=Far becomes H=Near, V=Near,
    ''' and Center stays Center. Applying it twice restores the original pair, which Draw relies on
    ''' because it calls this before and after positioning vertical text.
    ''' </summary>
    Private Sub SwapHorizontalVerticalAlignment()
        Dim VAS As StringAlignment = _VerticalAlignment

        Select Case _HorizontalAlignment
            Case StringAlignment.Far
                _VerticalAlignment = StringAlignment.Near

            Case StringAlignment.Near
                _VerticalAlignment = StringAlignment.Far

            Case StringAlignment.Center
                _VerticalAlignment = StringAlignment.Center
        End Select

        Select Case VAS
            Case StringAlignment.Far
                _HorizontalAlignment = StringAlignment.Near

            Case StringAlignment.Near
                _HorizontalAlignment = StringAlignment.Far

            Case StringAlignment.Center
                _HorizontalAlignment = StringAlignment.Center
        End Select

    End Sub


#End Region    ' Public Function -----------------------------------------------------------------------------

#Region "Friend Function ------------------------------------------------------------------------------"
    ' Friend Function --------------------------------------------------------------------------------
#End Region    ' Friend Function --------------------------------------------------------------------------------

#Region "Private Function -----------------------------------------------------------------------------"
    ' Private Function -------------------------------------------------------------------------------
#End Region    ' Private Function -------------------------------------------------------------------------------

#Region "Protected Function ---------------------------------------------------------------------------"
    ' Protected Function -----------------------------------------------------------------------------

#End Region    ' Protected Function -----------------------------------------------------------------------------

#Region "Interface Function ---------------------------------------------------------------------------"
    ' Interface Function -----------------------------------------------------------------------------
#End Region    ' Interface Function ----------------------------------------------------------------------------

#Region "Overridable Function -------------------------------------------------------------------------"
    ' Overridable Function --------------------------------------------------------------------------
    Public Overrides Sub Draw(ByRef g As System.Drawing.Graphics)
        ' draw the text

        Dim textSize As SizeF
        Dim State As Drawing2D.GraphicsState

        ' The size is measured with the unrotated font and serves both as the layout box and for
        ' the alignment offsets.
        textSize = g.MeasureString(_Text, _Font)
        ' The state is saved before any transform, so the Restore at the end leaves the caller's
        ' Graphics unchanged.
        State = g.Save()
        Dim layoutRectangle As New RectangleF(0.0F, 0.0F, textSize.Width, textSize.Height)

        ' translate the origin of the world coordinate system to the
        ' location where the text is being displayed
        Viewport.TransformPoint(_InsertPoint)
        ' XDraw/YDraw are read only after TransformPoint, so the origin lands on the current draw
        ' position of the insertion point.
        g.TranslateTransform(_InsertPoint.XDraw, _InsertPoint.YDraw)
        ' then rotate correctly
        g.RotateTransform(-Angle_DEG)
        ' then translate to the actual location on the text
        If (_DirectionAlignment = DirectionTextAlign.BottomToTop) Then
            ' Vertical directions add a quarter turn on top of Angle. In GDI+ positive angles turn
            ' clockwise on screen, so -90 makes the text run upward.
            g.RotateTransform(-90)
        ElseIf (_DirectionAlignment = DirectionTextAlign.TopToBottom) Then
            g.RotateTransform(+90)
        End If

        ' For vertical directions the offsets below use the swapped alignments because they act in
        ' the turned coordinate system; the second swap after them restores the stored values.
        If _DirectionAlignment <> DirectionTextAlign.LeftToRight Then SwapHorizontalVerticalAlignment()

        Select Case _HorizontalAlignment
            Case StringAlignment.Center
                ' Offsets are applied in the turned system: Center shifts left by half the width,
                ' Far by the full width, Near not at all. For a 40×12 box with Center and Far, the
                ' origin moves by (-20, -12), putting the insertion point at the bottom middle of
                ' the text.
                g.TranslateTransform(-textSize.Width / 2.0F, 0.0F)

            Case StringAlignment.Far
                g.TranslateTransform(-textSize.Width, 0.0F)
        End Select

        ' adjust so the point is always below the text
        Select Case _VerticalAlignment
            Case StringAlignment.Far
                g.TranslateTransform(0.0F, -textSize.Height)

            Case StringAlignment.Center
                g.TranslateTransform(0.0F, -textSize.Height / 2.0F)
        End Select

        If _DirectionAlignment <> DirectionTextAlign.LeftToRight Then SwapHorizontalVerticalAlignment()

        ' draw the text with the correct brush
        g.DrawString(_Text, _Font, New SolidBrush(Viewport.ConvertColor(_Color)), layoutRectangle)

        ' and remember to restore the state of the graphics transform object
        g.Restore(State)
    End Sub

    Public Overrides Sub DXF()
        Dim hAlign As Byte
        Dim Angle As Double

        ' The DXF text height is 100 in e_MM converted to the viewport's SecondaryLMeasure; when
        ' that is e_Scale, it becomes 100 times Free_Scale.
        Dim TextHeight As Double = MeasureConvert.Obj.ConvL(100.0, vp_Viewport.eLongMeasure.e_MM, Viewport.SecondaryLMeasure)

        Select Case _HorizontalAlignment
            Case StringAlignment.Near
                ' hAlign is the code 0, 1 or 2 for Near, Center and Far, passed on to DXF_Text.
                hAlign = 0

            Case StringAlignment.Center
                hAlign = 1

            Case StringAlignment.Far
                hAlign = 2
        End Select

        Dim vAlign As Double
        Select Case _VerticalAlignment
            Case StringAlignment.Near
                ' Vertical alignment is not passed as a code but folded into the Y coordinate:
                ' with Y=500 and a height of 100, Near gives 400, Center 450 and Far 500.
                vAlign = _InsertPoint.Y - TextHeight

            Case StringAlignment.Center
                vAlign = _InsertPoint.Y - (TextHeight / 2)

            Case StringAlignment.Far
                vAlign = _InsertPoint.Y
        End Select

        Angle = Angle_DEG

        ' A single 360 is added to negative angles, so -30 becomes 330.
        If Angle < 0 Then Angle = Angle + 360

        clsDXF.Obj.DXF_Text(Viewport.DXFLayer, _DXFColor, _InsertPoint.X, vAlign, TextHeight, hAlign, Angle, _Text)
    End Sub

    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double)
        _InsertPoint.X += dx
        _InsertPoint.Y += dy
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Only the insertion point turns, by Angle in degrees; the text's own Angle stays unchanged.
    ''' </summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        Geo.DrivePoint_DEG(_InsertPoint, DrivePoint, Angle)
        SetMinMax()
    End Sub

    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        Geo.Mirror(_InsertPoint, BasisPoint, Angle)

        SetMinMax()
    End Sub

    Public Overrides Sub Reset()
        If Visible Then
            SetMinMax()
        End If
    End Sub
#End Region    ' Overridable Function ---------------------------------------------------------------------------------

#Region "Overridable Sub ------------------------------------------------------------------------------"
    ' Overridable Sub --------------------------------------------------------------------------------

    Protected Overrides Sub SetBounds()
        ' The drawn text is not part of Bounds; only the insertion point counts, as with MinMaxXY
        ' below.
        _Bounds.X = _InsertPoint.X
        _Bounds.Y = _InsertPoint.Y
        _Bounds.Width = 0.0
        _Bounds.Height = 0.0
    End Sub

    Protected Overrides Sub SetMinMax()
        Viewport.MinMaxXY(_InsertPoint)
        SetBounds()
    End Sub

    Private Sub OnFontSize(ByVal Sender As Object, ByVal deltaSize As Single)
        ' A delta below 0.001 in size resets the font to the viewport's BaseFontSize. Other deltas
        ' apply only if the result stays above 0 and at most 72, so 8 + 2 gives 10 but 71 + 2 is
        ' ignored. Name and style are kept either way.
        If (System.Math.Abs(deltaSize)) < 0.001 Then
            _Font = New Font(_Font.Name, Viewport.BaseFontSize, _Font.Style)
        Else
            If (_Font.Size + deltaSize > 0) And (_Font.Size + deltaSize <= 72.0F) Then
                _Font = New Font(_Font.Name, _Font.Size + deltaSize, _Font.Style)
            End If
        End If
    End Sub

    Private Sub OnFontChanged(ByVal Sender As Object, ByVal e As EventArgs)
        ' The text now shares the viewport's Font object instead of holding its own.
        _Font = Viewport.Font
    End Sub
#End Region    ' Overridable Sub -----------------------------------------------------------------------------
End Class
