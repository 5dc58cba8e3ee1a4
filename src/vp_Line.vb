''' <summary>
''' A straight line segment between two world points, drawn with the pen settings of vp_LineBase and
''' exported through clsDXF. SetValue, Move, Drive and Mirror each end in SetMinMax, which reports
''' both points to the viewport's MinMaxXY and then recomputes Bounds. Draw has the viewport
''' transform both points and then draws between their XDraw/YDraw values. IsMouseOver tests the
''' mouse against those same draw coordinates.
''' </summary>
<Serializable()> _
Public NotInheritable Class vp_Line
    Inherits vp_LineBase

#Region "Dim -------------------------------------------------------------------------------------"
    ' Dim --------------------------------------------------------------------------------------

    Private mStartPoint As New vp_Point(0, 0)
    Private mEndPoint As New vp_Point(0, 0)

#End Region    ' Dim --------------------------------------------------------------------------------------

#Region "Property -------------------------------------------------------------------------------"
    ' Property --------------------------------------------------------------------------------

    Public ReadOnly Property StartPoint() As vp_Point
        Get
            ' The returned object is the stored one. Changing its X or Y moves the line without
            ' updating Bounds until SetMinMax runs, for example through Reset.
            Return mStartPoint
        End Get
    End Property

    Public ReadOnly Property EndPoint() As vp_Point
        Get
            Return mEndPoint
        End Get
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

    Public Sub SetValue(ByVal AX As Double, ByVal AY As Double, _
                        ByVal EX As Double, ByVal EY As Double)
        mStartPoint.X = AX
        mStartPoint.Y = AY
        mEndPoint.X = EX
        mEndPoint.Y = EY
        SetMinMax()
    End Sub


#End Region    ' Public Function -----------------------------------------------------------------------------

#Region "Overridable Function -------------------------------------------------------------------------"
    ' Overridable Function --------------------------------------------------------------------------
    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
        ' Transparent becomes the alpha channel of the line colour, and the width depends on
        ' whether the viewport is printing.
        Dim pen As Pen = New Pen(Color.FromArgb(Transparent, LineColor), CurrentLineWith)
        pen.DashStyle = LineStyle

        Viewport.TransformPoint(mStartPoint)
        Viewport.TransformPoint(mEndPoint)

        objG.DrawLine(pen, mStartPoint.XDraw, mStartPoint.YDraw, mEndPoint.XDraw, mEndPoint.YDraw)

        pen.Dispose()
    End Sub

    Public Overrides Sub DXF()
        clsDXF.Obj.DXF_Line(Viewport.DXFLayer, DXFColor, mStartPoint.X, mStartPoint.Y, mEndPoint.X, mEndPoint.Y)
    End Sub

    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double)
        mStartPoint.X += dx
        mStartPoint.Y += dy
        mEndPoint.X += dx
        mEndPoint.Y += dy
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Angle is in degrees here; both end points turn about DrivePoint.
    ''' </summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        Geo.DrivePoint_DEG(mStartPoint, DrivePoint, Angle)
        Geo.DrivePoint_DEG(mEndPoint, DrivePoint, Angle)
        SetMinMax()
    End Sub

    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        Geo.Mirror(mStartPoint, BasisPoint, Angle)
        Geo.Mirror(mEndPoint, BasisPoint, Angle)
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Hidden lines skip the recalculation, so their extent is not refreshed.
    ''' </summary>
    Public Overrides Sub Reset()
        If Visible Then
            SetMinMax()
        End If
    End Sub
#End Region    ' Overridable Function ---------------------------------------------------------------------------------

#Region "Overridable Sub ------------------------------------------------------------------------------"
    ' Overridable Sub --------------------------------------------------------------------------------

    Protected Overrides Sub SetBounds()
        ' Min and Max make the rectangle independent of which end point lies further left or up;
        ' (5,1)-(2,4) gives X=2, Y=1, Width=3, Height=3.
        _Bounds.X = Math.Min(mStartPoint.X, mEndPoint.X)
        _Bounds.Y = Math.Min(mStartPoint.Y, mEndPoint.Y)
        _Bounds.Width = Math.Max(mStartPoint.X, mEndPoint.X) - _Bounds.X
        _Bounds.Height = Math.Max(mStartPoint.Y, mEndPoint.Y) - _Bounds.Y
    End Sub

    Protected Overrides Sub SetMinMax()
        Viewport.MinMaxXY(mStartPoint)
        Viewport.MinMaxXY(mEndPoint)

        SetBounds()
    End Sub
#End Region    ' Overridable Sub -----------------------------------------------------------------------------

    ''' <summary>
    ''' Hit tolerance for IsMouseOver, measured in draw coordinates.
    ''' </summary>
    Private maxAbstLine As Double = 3

    Public Overrides Function IsMouseOver(ByRef e As System.Windows.Forms.MouseEventArgs) As Boolean
        ' Works on XDraw/YDraw, the coordinates DrawLine used, and compares them with the mouse
        ' position e.X, e.Y.
        Dim ls As Double = Geo.Distance(mStartPoint.XDraw, mStartPoint.YDraw, mEndPoint.XDraw, mEndPoint.YDraw)
        Dim ms As Double = Geo.Distance(mStartPoint.XDraw, mStartPoint.YDraw, e.X, e.Y)
        Dim me_ As Double = Geo.Distance(mEndPoint.XDraw, mEndPoint.YDraw, e.X, e.Y)
        ' A drawn line of zero length can never be hit.
        If ls = 0 Then
            Return False
        Else
            ' By the law of cosines, p is the distance from the start point to the foot of the
            ' perpendicular from the mouse; outside 0 to ls the mouse is beyond an end. For a line
            ' (0,0)-(10,0) and the mouse at (4,2): ms²=20, me²=40, so p=(20-40+100)/20=4.
            Dim p As Double = (ms ^ 2 - me_ ^ 2 + ls ^ 2) / (2 * ls)
            If (p < 0) Or (p > ls) Then
                Return False
            Else
                ' q is the perpendicular distance, in the example Sqrt(20-16)=2, which is below 3
                ' and counts as a hit.
                Dim q As Double = Math.Sqrt(ms ^ 2 - p ^ 2)
                If q < maxAbstLine Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function
End Class
