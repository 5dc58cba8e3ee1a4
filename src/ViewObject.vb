' Drawable shapes for a viewport: rectangle, polygon, circle and arc, plus a collection and a
' composite picture that groups them. Each shape keeps its geometry as vp_Point values in model
' coordinates. Move, Drive and Mirror change those points and then call SetMinMax, which feeds
' points to the viewport's MinMaxXY and then calls SetBounds to refresh _Bounds. Draw first has
' the viewport transform the points so that XDraw and YDraw hold draw positions, then paints with
' GDI+ pens and brushes built from the inherited colour, transparency, width and dash settings,
' and disposes them. DXF writes the same geometry in model coordinates through clsDXF.Obj on the
' viewport's DXF layer, while vp_PartPicture forwards every operation to its children and derives
' its bounds from theirs.
Option Explicit On 
Option Strict On
Imports BelleVia.Util

''' <summary>
''' Abstract base whose only addition is a constructor that stores the given viewport in the
''' inherited Viewport.
''' </summary>
<Serializable()> Public MustInherit Class vp_GraphicBasisClass
    Inherits vp_ViewBase
    Public Sub New(ByRef _Viewport As vp_Viewport)
        Viewport = _Viewport
    End Sub
End Class

#Region "LineBase Klassen"

''' <summary>
''' Axis-aligned rectangle kept as two opposite corners in model coordinates; it is drawn as fill
''' plus outline and exported as a four-vertex DXF polyline.
''' </summary>
<Serializable()> Public NotInheritable Class vp_Rectangle
    Inherits vp_AreaBasis

    ''' <summary>
    ''' Start corner: after SetValueC it holds the left x and the upper y (AY + cy) when cx and cy
    ''' are positive.
    ''' </summary>
    Private mStartPoint As vp_Point
    ''' <summary>
    ''' End corner: right x and lower y (AY) in that case; Drive and Mirror may leave the two
    ''' corners in any order.
    ''' </summary>
    Private mEndPoint As vp_Point

    ''' <summary>
    ''' Both corners start at the origin, so SetBounds and Draw have points to read before SetValue
    ''' is called.
    ''' </summary>
    Public Sub New()
        mStartPoint = New vp_Point(0D, 0D)
        mEndPoint = New vp_Point(0D, 0D)
    End Sub

    Public Sub New(ByRef _Viewport As vp_Viewport)
        Me.New()
        Viewport = _Viewport
    End Sub

    ''' <summary>
    ''' Converts a second corner into a width and height and hands over to SetValueC. Example:
    ''' SetValue(1, 2, 5, 7) gives cx = 4 and cy = 5, so the start corner becomes (1, 7) and the end
    ''' corner (5, 2).
    ''' </summary>
    Public Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal EX As Double, ByVal EY As Double)
        SetValueC(AX, AY, EX - AX, EY - AY)
    End Sub

    ''' <summary>
    ''' Negative cx or cy is accepted: the corners land on the other sides, and Draw, DXF and
    ''' SetBounds use Min, Max or Abs, or list the corners, so any corner order gives the same
    ''' rectangle.
    ''' </summary>
    Public Sub SetValueC(ByVal AX As Double, ByVal AY As Double, ByVal cx As Double, ByVal cy As Double)
        mStartPoint.X = AX
        mStartPoint.Y = AY + cy
        mEndPoint.X = AX + cx
        mEndPoint.Y = AY
        SetMinMax()
    End Sub

    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
        ' Pen and brush colours share the inherited Transparent value as alpha; both are disposed
        ' at the end of Draw.
        Dim GPen As New Drawing.Pen(Drawing.Color.FromArgb(Transparent, LineColor), CurrentLineWith)
        Dim BrushSolid As New Drawing.SolidBrush(Drawing.Color.FromArgb(Transparent, GetFillColor()))
        GPen.DashStyle = LineStyle
        ' TransformPoint fills XDraw and YDraw of each corner for the current viewport; the
        ' rectangle below is built only from those draw values.
        Viewport.TransformPoint(mStartPoint)
        Viewport.TransformPoint(mEndPoint)
        Dim Rect As New Drawing.RectangleF
        ' Min and Abs draw the same rectangle after Drive or Mirror has swapped the corners.
        Rect.Width = Math.Abs(mEndPoint.XDraw - mStartPoint.XDraw)
        Rect.Height = Math.Abs(mEndPoint.YDraw - mStartPoint.YDraw)
        Rect.X = Math.Min(mStartPoint.XDraw, mEndPoint.XDraw) : Rect.Y = Math.Min(mStartPoint.YDraw, mEndPoint.YDraw)
        ' Fill first, then outline, so the border is not covered by the fill.
        objG.FillRectangle(BrushSolid, Rect)
        objG.DrawRectangle(GPen, Rect.X, Rect.Y, Rect.Width, Rect.Height)
        GPen.Dispose() : BrushSolid.Dispose()
    End Sub

    Public Overrides Sub DXF()
        ' The polyline visits start, (end X, start Y), end, (start X, end Y), so the four edges
        ' follow the rectangle whichever corner is where.
        clsDXF.Obj.DXF_Polyline_Start(Viewport.DXFLayer, DXFColor)
        clsDXF.Obj.DXF_Polyline_InsertPunkt(Viewport.DXFLayer, DXFColor, mStartPoint.X, mStartPoint.Y)
        clsDXF.Obj.DXF_Polyline_InsertPunkt(Viewport.DXFLayer, DXFColor, mEndPoint.X, mStartPoint.Y)
        clsDXF.Obj.DXF_Polyline_InsertPunkt(Viewport.DXFLayer, DXFColor, mEndPoint.X, mEndPoint.Y)
        clsDXF.Obj.DXF_Polyline_InsertPunkt(Viewport.DXFLayer, DXFColor, mStartPoint.X, mEndPoint.Y)
        clsDXF.Obj.DXF_Polyline_Ende(Viewport.DXFLayer)
    End Sub

    ''' <summary>
    ''' Shifts both corners by the same offset and refreshes extents; the size is unchanged.
    ''' </summary>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double)
        mStartPoint.X += dx : mStartPoint.Y += dy
        mEndPoint.X += dx : mEndPoint.Y += dy
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Turns both corners about DrivePoint by Angle degrees via Geo.DrivePoint_DEG. Since only two
    ''' corners are stored, the result is again an axis-aligned rectangle spanned by them.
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
    ''' Hidden rectangles leave the viewport extents and bounds untouched.
    ''' </summary>
    Public Overrides Sub Reset()
        If Not Visible Then Exit Sub
        SetMinMax()
    End Sub

    ''' <summary>
    ''' _Bounds holds the min corner plus a non-negative width and height, in model coordinates as
    ''' Single. Example: corners (1, 7) and (5, 2) give X 1, Y 2, Width 4, Height 5.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        _Bounds.X = CSng(Math.Min(mStartPoint.X, mEndPoint.X))
        _Bounds.Y = CSng(Math.Min(mStartPoint.Y, mEndPoint.Y))
        _Bounds.Width = CSng(Math.Max(mStartPoint.X, mEndPoint.X)) - _Bounds.X
        _Bounds.Height = CSng(Math.Max(mStartPoint.Y, mEndPoint.Y)) - _Bounds.Y

    End Sub

    ''' <summary>
    ''' Feeds both corners to the viewport's running extents, then refreshes _Bounds; every geometry
    ''' change above ends here.
    ''' </summary>
    Protected Overrides Sub SetMinMax()
        Viewport.MinMaxXY(mStartPoint)
        Viewport.MinMaxXY(mEndPoint)
        SetBounds()
    End Sub
End Class

''' <summary>
''' Polygon held as an ordered list of points. Points are added absolutely or relative to the last
''' one, optionally inside a transformation matrix, and CreateCurve appends chord points along an
''' arc.
''' </summary>
<Serializable()> Public Class vp_Polygon
    Inherits vp_AreaBasis

    ''' <summary>
    ''' Untyped list of vp_Point; the default Point property casts on read.
    ''' </summary>
    Private mPoint As New ArrayList
    ''' <summary>
    ''' The point that the next delta or curve is measured from; set by every add and by SetPoint
    ''' and SetPointDelta, Nothing until then.
    ''' </summary>
    Private _LastPoint As vp_Point

    ''' <summary>
    ''' Index is zero-based; an out-of-range index raises the ArrayList's exception.
    ''' </summary>
    Default Public ReadOnly Property Point(ByVal Index As Integer) As vp_Point
        Get
            Return DirectCast(mPoint(Index), vp_Point)
        End Get
    End Property

    Public ReadOnly Property LastPoint() As vp_Point
        Get
            Return _LastPoint
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mPoint.Count
        End Get
    End Property

    Public Sub New()
        _LastPoint = Nothing
        mPoint.Clear()
    End Sub

    Public Sub New(ByRef _Viewport As vp_Viewport)
        Me.New()
        Viewport = _Viewport
    End Sub

    ''' <summary>
    ''' Appends n points at the origin so that SetPoint can fill them by index; n of zero or less
    ''' adds nothing, and _LastPoint is not changed.
    ''' </summary>
    Public Sub CreatePoints(ByVal n As Integer)
        For i As Integer = 1 To n
            mPoint.Add(New vp_Point(0D, 0D))
        Next
    End Sub

    ''' <summary>
    ''' Overwrites an existing point in place and makes it the base for later deltas; _LastPoint and
    ''' the list entry are then the same instance.
    ''' </summary>
    Public Sub SetPoint(ByVal Index As Integer, ByVal X As Double, ByVal Y As Double)
        Me.Point(Index).X = X
        Me.Point(Index).Y = Y

        SetMinMax()
        _LastPoint = Me.Point(Index)
    End Sub

    ''' <summary>
    ''' Places an existing point relative to _LastPoint. Example: last (2, 3) with dx 1 and dy -1
    ''' sets the point to (3, 2); with no last point nothing changes.
    ''' </summary>
    Public Sub SetPointDelta(ByVal Index As Integer, ByVal dx As Double, ByVal dy As Double)
        If _LastPoint IsNot Nothing Then
            Me.Point(Index).X = _LastPoint.X + dx
            Me.Point(Index).Y = _LastPoint.Y + dy
            SetMinMax()
            _LastPoint = Me.Point(Index)
        End If
    End Sub

    ''' <summary>
    ''' Appends a point offset from the last one, or at (dx, dy) itself when there is none, so a
    ''' chain of calls builds the outline step by step.
    ''' </summary>
    Public Sub NewPointDelta(ByVal dx As Single, ByVal dy As Single)
        If _LastPoint IsNot Nothing Then
            _LastPoint = New vp_Point(_LastPoint.X + dx, _LastPoint.Y + dy)
        Else
            _LastPoint = New vp_Point(dx, dy)
        End If
        mPoint.Add(_LastPoint)
        SetMinMax()
    End Sub

    ''' <summary>
    ''' The offset is applied in the space TMatrix maps to: the last point is mapped forward, moved
    ''' by dx and dy there, and mapped back with the inverse, so the new point is stored
    ''' untransformed. With no last point the origin is used, matching the plain overload.
    ''' </summary>
    Public Sub NewPointDelta(ByVal dx As Single, ByVal dy As Single, ByVal TMatrix As Drawing.Drawing2D.Matrix)
        If _LastPoint Is Nothing Then _LastPoint = New vp_Point(0, 0)
        ' Cloned first because Invert changes the matrix in place, and the caller's matrix is
        ' still needed for the forward step.
        Dim AMatrix = TMatrix.Clone
        AMatrix.Invert()
        'dx,dy height in real size
        'inverse matrix 
        Dim ipointF() As Drawing.PointF = {New Drawing.PointF(Convert.ToSingle(_LastPoint.X), _
                                           Convert.ToSingle(_LastPoint.Y))}
        TMatrix.TransformPoints(ipointF)
        ipointF(0).X += dx : ipointF(0).Y += dy
        AMatrix.TransformPoints(ipointF)
        ' The Single precision of PointF carries into the stored point.
        _LastPoint = New vp_Point(ipointF(0).X, ipointF(0).Y)
        mPoint.Add(_LastPoint)
        SetMinMax()

    End Sub

    ''' <summary>
    ''' Stores the given instance itself, so later changes to P move this vertex too.
    ''' </summary>
    Public Sub NewPoint(ByVal P As vp_Point)
        mPoint.Add(P)
        _LastPoint = P
        SetMinMax()
    End Sub

    Public Sub NewPoint(ByVal X As Single, ByVal Y As Single)
        _LastPoint = New vp_Point(X, Y)
        mPoint.Add(_LastPoint)
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Approximates an arc with nRad chord points. The centre is LastPoint offset by (x, y), and
    ''' the start point is turned about it in steps of Alfa / nRad degrees. Example: last (10, 0), x
    ''' = -10, y = 0, Alfa = 90 and nRad = 3 put the centre at (0, 0) and add points turned by 30,
    ''' 60 and 90 degrees. LastPoint must be set; with nRad of zero or less no point is added.
    ''' </summary>
    Public Sub CreateCurve(ByVal x As Double, ByVal y As Double, ByVal Alfa As Double, ByVal nRad As Integer)
        Dim deltaA As Double
        Dim K As vp_Point = Me.LastPoint.Clone
        Dim T As vp_Point
        Dim StartP As vp_Point = Me.LastPoint.Clone
        deltaA = Alfa / nRad
        K.X += x : K.Y += y
        For i As Integer = 1 To nRad
            ' Each step turns a fresh clone of the start, so rounding does not build up from step
            ' to step; NewPoint then moves LastPoint along the curve.
            T = StartP.Clone
            Geo.DrivePoint_DEG(T, K, deltaA * CDbl(i))
            NewPoint(T)
        Next
    End Sub

    ''' <summary>
    ''' Centre and start are mapped through TMatrix, and the (x, y) offset and the turning happen in
    ''' that space. Each new point is mapped back with the inverse before it is stored, so the curve
    ''' is circular in the transformed space.
    ''' </summary>
    Public Sub CreateCurve(ByVal x As Double, ByVal y As Double, ByVal Alfa As Double, _
                           ByVal nRad As Integer, ByVal TMatrix As Drawing.Drawing2D.Matrix)
        Dim deltaA As Double
        Dim K As vp_Point = Me.LastPoint.Clone
        Dim AMatrix As Drawing.Drawing2D.Matrix
        Dim T As vp_Point
        Dim StartP As vp_Point = Me.LastPoint.Clone
        deltaA = Alfa / nRad
        'inverse matrix 
        AMatrix = TMatrix.Clone : AMatrix.Invert()
        'dx,dy transform in real size
        Dim ipointF() As Drawing.PointF = {New Drawing.PointF(Convert.ToSingle(K.X), _
                                           Convert.ToSingle(K.Y)), _
                                           New Drawing.PointF(Convert.ToSingle(StartP.X), _
                                           Convert.ToSingle(StartP.Y))}
        TMatrix.TransformPoints(ipointF)
        ' The offset is added after the mapping, so x and y are measured in the transformed space.
        K.X = ipointF(0).X + x : K.Y = ipointF(0).Y + y
        StartP.X = ipointF(1).X : StartP.Y = ipointF(1).Y
        For i As Integer = 1 To nRad
            T = StartP.Clone
            Geo.DrivePoint_DEG(T, K, deltaA * CDbl(i))
            ' Slot 0 is reused to carry each turned point back through the inverse matrix.
            ipointF(0).X = Convert.ToSingle(T.X) : ipointF(0).Y = Convert.ToSingle(T.Y)
            AMatrix.TransformPoints(ipointF)
            T.X = ipointF(0).X : T.Y = ipointF(0).Y
            NewPoint(T)
        Next

    End Sub

    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
        Dim GPen As New Drawing.Pen(Drawing.Color.FromArgb(Transparent, LineColor), CurrentLineWith)
        Dim BrushSolid As New Drawing.SolidBrush(Drawing.Color.FromArgb(Transparent, GetFillColor()))
        Dim K As Integer
        Dim Pt() As Drawing.PointF = New Drawing.PointF(mPoint.Count - 1) {}
        ' Fewer than three points cannot be filled as a polygon. An empty list gives an upper
        ' bound of -1 and also leaves here, releasing the pen and brush.
        If Pt.GetUpperBound(0) < 2 Then GPen.Dispose() : BrushSolid.Dispose() : Exit Sub
        GPen.DashStyle = LineStyle
        For K = 0 To Pt.GetUpperBound(0)
            ' Each vertex is transformed for the current viewport before its XDraw and YDraw are
            ' copied.
            Viewport.TransformPoint(Me.Point(K))
            Pt(K) = New Drawing.PointF(Point(K).XDraw, Point(K).YDraw)
        Next
        ' FillPolygon uses GDI+'s default alternate fill mode, so overlapping parts of a
        ' self-crossing outline stay unfilled.
        objG.FillPolygon(BrushSolid, Pt)
        objG.DrawPolygon(GPen, Pt)
        GPen.Dispose() : BrushSolid.Dispose()
    End Sub

    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double)
        For i As Integer = 0 To mPoint.Count - 1
            Me.Point(i).X += dx
            Me.Point(i).Y += dy
        Next
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Exports every vertex in list order as one DXF polyline in model coordinates.
    ''' </summary>
    Public Overrides Sub DXF()
        clsDXF.Obj.DXF_Polyline_Start(Viewport.DXFLayer, DXFColor)
        For i As Integer = 0 To mPoint.Count - 1
            clsDXF.Obj.DXF_Polyline_InsertPunkt(Viewport.DXFLayer, DXFColor, Me.Point(i).X, Me.Point(i).Y)
        Next
        clsDXF.Obj.DXF_Polyline_Ende(Viewport.DXFLayer)
    End Sub

    ''' <summary>
    ''' Empties the vertex list before the base release.
    ''' </summary>
    Public Overrides Sub FreeObject()
        mPoint.Clear()
        MyBase.FreeObject()
    End Sub

    ''' <summary>
    ''' Turns every vertex about DrivePoint, then refreshes extents and bounds once.
    ''' </summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        For i As Integer = 0 To mPoint.Count - 1
            Geo.DrivePoint_DEG(Me.Point(i), DrivePoint, Angle)
        Next
        SetMinMax()
    End Sub

    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        For i As Integer = 0 To mPoint.Count - 1
            Geo.Mirror(Me.Point(i), BasisPoint, Angle)
        Next
        SetMinMax()
    End Sub

    Public Overrides Sub Reset()
        If Not Visible Then Exit Sub
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Scans all vertices for their min and max. An empty polygon returns early and keeps its
    ''' previous _Bounds. Example: (0, 0), (4, 1) and (2, 5) give X 0, Y 0, Width 4, Height 5.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        If mPoint.Count = 0 Then Exit Sub
        Dim MinP, MaxP As New Drawing.PointF(0.0F, 0.0F)
        MinP.X = CSng(Me.Point(0).X) : MinP.Y = CSng(Me.Point(0).Y)
        MaxP.X = CSng(Me.Point(0).X) : MaxP.Y = CSng(Me.Point(0).Y)
        For i As Integer = 1 To mPoint.Count - 1
            MinP.X = CSng(Math.Min(MinP.X, Point(i).X))
            MaxP.X = CSng(Math.Max(MaxP.X, Point(i).X))
            MinP.Y = CSng(Math.Min(MinP.Y, Point(i).Y))
            MaxP.Y = CSng(Math.Max(MaxP.Y, Point(i).Y))
        Next
        _Bounds.X = MinP.X
        _Bounds.Y = MinP.Y
        _Bounds.Width = MaxP.X - MinP.X
        _Bounds.Height = MaxP.Y - MinP.Y
    End Sub

    ''' <summary>
    ''' Every vertex goes to the viewport extents before the bounds are refreshed.
    ''' </summary>
    Protected Overrides Sub SetMinMax()
        For i As Integer = 0 To mPoint.Count - 1
            Viewport.MinMaxXY(Me.Point(i))
        Next
        SetBounds()
    End Sub

    ''' <summary>
    ''' Only the vertex list is emptied; _LastPoint and _Bounds keep their values, and no extents
    ''' are recomputed.
    ''' </summary>
    Public Overrides Sub Clear()
        mPoint.Clear()

    End Sub
End Class

''' <summary>
''' Circle held as centre and radius; a scratch point is moved to positions on the circle to reach
''' the viewport's extents and draw transform.
''' </summary>
<Serializable()> Public NotInheritable Class vp_Circle
    Inherits vp_AreaBasis

    Private mMPoint As vp_Point
    ''' <summary>
    ''' Scratch point shared by Draw, DXF and SetMinMax; its value between calls has no meaning.
    ''' </summary>
    Private mRadiusPoint As vp_Point
    Private _Radius As Double

    Public ReadOnly Property MPoint() As vp_Point
        Get
            Return mMPoint
        End Get
    End Property

    Public ReadOnly Property Radius() As Double
        Get
            Return _Radius
        End Get
    End Property

    Public Sub New()
        mMPoint = New vp_Point(0D, 0D)
        mRadiusPoint = New vp_Point(1D, 0D)
    End Sub

    Public Sub New(ByRef _Viewport As vp_Viewport)
        Me.New()
        Viewport = _Viewport
    End Sub

    ''' <summary>
    ''' The radius is stored as given; SetBounds and DXF derive the size from it.
    ''' </summary>
    Public Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal r As Double)
        mMPoint.X = X
        mMPoint.Y = Y
        _Radius = r
        SetMinMax()
    End Sub

    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
        Dim GPen As New Drawing.Pen(Drawing.Color.FromArgb(Transparent, LineColor), CurrentLineWith)
        Dim BrushSolid As New Drawing.SolidBrush(Drawing.Color.FromArgb(Transparent, GetFillColor()))
        GPen.DashStyle = LineStyle
        ' The scratch point is placed r above the centre, so after the transform the vertical draw
        ' distance d between centre and scratch point is the drawn radius. The square gets the
        ' corner (XDraw - d, YDraw - d) and side 2d, and the vertical distance serves for the
        ' horizontal size too.
        mRadiusPoint.X = mMPoint.X
        mRadiusPoint.Y = mMPoint.Y + _Radius
        Viewport.TransformPoint(mMPoint)
        Viewport.TransformPoint(mRadiusPoint)
        Dim DrawRect As Drawing.RectangleF = New Drawing.RectangleF(mMPoint.XDraw - (mMPoint.YDraw - mRadiusPoint.YDraw), mMPoint.YDraw - (mMPoint.YDraw - mRadiusPoint.YDraw), 2.0F * (mMPoint.YDraw - mRadiusPoint.YDraw), 2.0F * (mMPoint.YDraw - mRadiusPoint.YDraw))
        objG.FillEllipse(BrushSolid, DrawRect)
        objG.DrawEllipse(GPen, DrawRect)
        GPen.Dispose() : BrushSolid.Dispose()
    End Sub

    Public Overrides Sub DXF()
        ' The Abs of this vertical offset equals Abs(_Radius), so DXF always gets a non-negative
        ' radius in model units.
        mRadiusPoint.X = mMPoint.X : mRadiusPoint.Y = mMPoint.Y + _Radius
        clsDXF.Obj.DXF_Circle(Viewport.DXFLayer, DXFColor, mMPoint.X, mMPoint.Y, Math.Abs(mRadiusPoint.Y - mMPoint.Y))
    End Sub

    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double)
        mMPoint.X += dx
        mMPoint.Y += dy
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Only the centre is turned or mirrored; a circle looks the same at any angle, so the radius
    ''' needs no change.
    ''' </summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        Geo.DrivePoint_DEG(mMPoint, DrivePoint, Angle)
        SetMinMax()
    End Sub

    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        Geo.Mirror(mMPoint, BasisPoint, Angle)
        SetMinMax()
    End Sub

    Public Overrides Sub Reset()
        If Not Visible Then Exit Sub
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Square bounds of side 2r around the centre, in model coordinates as Single.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        _Bounds.X = CSng(mMPoint.X - _Radius)
        _Bounds.Y = CSng(mMPoint.Y - _Radius)
        _Bounds.Height = CSng(2.0 * _Radius)
        _Bounds.Width = _Bounds.Height

    End Sub

    ''' <summary>
    ''' The points with the lowest y, highest x, lowest x and highest y are fed to the viewport
    ''' extents in turn, all through the one scratch point.
    ''' </summary>
    Protected Overrides Sub SetMinMax()
        mRadiusPoint.X = mMPoint.X : mRadiusPoint.Y = mMPoint.Y - _Radius
        Viewport.MinMaxXY(mRadiusPoint)
        mRadiusPoint.X = mMPoint.X + _Radius : mRadiusPoint.Y = mMPoint.Y
        Viewport.MinMaxXY(mRadiusPoint)
        mRadiusPoint.X = mMPoint.X - _Radius : mRadiusPoint.Y = mMPoint.Y
        Viewport.MinMaxXY(mRadiusPoint)
        mRadiusPoint.X = mMPoint.X : mRadiusPoint.Y = mMPoint.Y + _Radius
        Viewport.MinMaxXY(mRadiusPoint)
        SetBounds()
    End Sub
End Class

''' <summary>
''' Circular arc held as centre, radius and three points on the circle: start, middle and end.
''' Angles are not stored; Draw, DXF and SetMinMax derive them from the points with Atan2, so Move,
''' Drive and Mirror only need to move points.
''' </summary>
<Serializable()> Public NotInheritable Class vp_Arc
    Inherits vp_LineBase

    Private mMPoint As vp_Point
    ''' <summary>
    ''' Scratch point for Draw's radius in draw space.
    ''' </summary>
    Private mRadiusPoint As vp_Point
    Private mStartAnglePoint As vp_Point
    Private mMidAnglePoint As vp_Point
    Private mEndAnglePoint As vp_Point
    Private _Radius As Double

    Public ReadOnly Property MPoint() As vp_Point
        Get
            Return mMPoint
        End Get
    End Property

    Public ReadOnly Property Radius() As Double
        Get
            Return _Radius
        End Get
    End Property

    Public Sub New()
        mMPoint = New vp_Point(0D, 0D) : Me.mRadiusPoint = New vp_Point(1D, 0D)
        mStartAnglePoint = New vp_Point(1D, 0D) : Me.mMidAnglePoint = New vp_Point(1D, 1D)
        mEndAnglePoint = New vp_Point(0D, 1D)
    End Sub

    Public Sub New(ByRef _Viewport As vp_Viewport)
        Me.New()
        Viewport = _Viewport
    End Sub

    Public Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal r As Double, _
                    ByVal StartAngle As Double, ByVal EndAngle As Double)
        mMPoint.X = X : mMPoint.Y = Y : _Radius = r
        ' Each point starts at angle 0, r to the right of the centre, and is turned about the
        ' centre by its angle in degrees.
        mStartAnglePoint = New vp_Point(X + r, Y)
        Geo.DrivePoint_DEG(mStartAnglePoint, mMPoint, StartAngle)
        ' Mid angle examples: start 30 and end 90 give 60; start 300 and end 60 give 180 + 180 =
        ' 360, the 0 direction inside that arc.
        mMidAnglePoint = New vp_Point(X + r, Y)
        ' The mid point halfway round the arc gives SetBounds a third point on the arc between
        ' its ends; an end below the start runs through 0, so its mid point is turned by 180.
        Geo.DrivePoint_DEG(mMidAnglePoint, mMPoint, (StartAngle + EndAngle) / 2 + If(EndAngle < StartAngle, 180.0, 0.0))
        mEndAnglePoint = New vp_Point(X + r, Y)
        Geo.DrivePoint_DEG(mEndAnglePoint, mMPoint, EndAngle)
        SetMinMax()
    End Sub

    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
        Dim StartAngle, EndAngle As Double
        Dim GPen As New Drawing.Pen(Drawing.Color.FromArgb(Transparent, LineColor), CurrentLineWith)
        GPen.DashStyle = LineStyle
        mRadiusPoint.X = mMPoint.X : mRadiusPoint.Y = mMPoint.Y + _Radius
        ' GDI+ measures angles clockwise, so the model angles are negated. Both are moved into
        ' (-360, 0], and if the end is then above the start the start gains 360, which keeps the
        ' sweep End - Start in (-360, 0]. Example: model start 90 and end 0 give -90 and 0, then
        ' start 270 and sweep -270. Equal angles give a zero sweep.
        StartAngle = -CSng(Math.Atan2(mStartAnglePoint.Y - MPoint.Y, mStartAnglePoint.X - MPoint.X) * 180.0 / Math.PI)
        EndAngle = -CSng(Math.Atan2(mEndAnglePoint.Y - MPoint.Y, mEndAnglePoint.X - MPoint.X) * 180.0 / Math.PI)
        If StartAngle > 0.0 Then StartAngle -= 360.0
        If EndAngle > 0.0 Then EndAngle -= 360.0
        If EndAngle > StartAngle Then StartAngle += 360.0
        Viewport.TransformPoint(mMPoint)
        Viewport.TransformPoint(mRadiusPoint)
        ' The bounding square is built as in vp_Circle, from the vertical draw distance between
        ' centre and radius point.
        Dim DrawRect As Drawing.RectangleF = New Drawing.RectangleF(mMPoint.XDraw - (mMPoint.YDraw - mRadiusPoint.YDraw), mMPoint.YDraw - (mMPoint.YDraw - mRadiusPoint.YDraw), 2.0F * (mMPoint.YDraw - mRadiusPoint.YDraw), 2.0F * (mMPoint.YDraw - mRadiusPoint.YDraw))
        objG.DrawArc(GPen, DrawRect, CSng(StartAngle), CSng(EndAngle - StartAngle))
        GPen.Dispose()
    End Sub

    ''' <summary>
    ''' DXF angles stay in model degrees, moved into [0, 360); if the end is then below the start,
    ''' the start loses 360 so the end lies above it. Example: start 300 and end 60 become -60 and
    ''' 60.
    ''' </summary>
    Public Overrides Sub DXF()
        Dim StartAngle, EndAngle As Single
        StartAngle = CSng(Math.Atan2(mStartAnglePoint.Y - MPoint.Y, mStartAnglePoint.X - MPoint.X) * 180.0 / Math.PI)
        EndAngle = CSng(Math.Atan2(mEndAnglePoint.Y - MPoint.Y, mEndAnglePoint.X - MPoint.X) * 180.0 / Math.PI)
        If StartAngle < 0.0F Then StartAngle += 360.0F
        If EndAngle < 0.0F Then EndAngle += 360.0F
        If EndAngle < StartAngle Then StartAngle -= 360.0F
        clsDXF.Obj.DXFARC(Viewport.DXFLayer, DXFColor, mMPoint.X, mMPoint.Y, _Radius, StartAngle, EndAngle)
    End Sub

    ''' <summary>
    ''' All four points move together, so the angles derived from them and the radius keep their
    ''' values.
    ''' </summary>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double)
        mMPoint.X += dx : mMPoint.Y += dy
        mStartAnglePoint.X += dx : mStartAnglePoint.Y += dy
        mMidAnglePoint.X += dx : mMidAnglePoint.Y += dy
        mEndAnglePoint.X += dx : mEndAnglePoint.Y += dy
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Turning all four points about DrivePoint shifts the derived start and end angles by the same
    ''' amount.
    ''' </summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        Geo.DrivePoint_DEG(mMPoint, DrivePoint, Angle)
        Geo.DrivePoint_DEG(mStartAnglePoint, DrivePoint, Angle)
        Geo.DrivePoint_DEG(mMidAnglePoint, DrivePoint, Angle)
        Geo.DrivePoint_DEG(mEndAnglePoint, DrivePoint, Angle)
        SetMinMax()
    End Sub

    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        Geo.Mirror(mMPoint, BasisPoint, Angle)
        Geo.Mirror(mStartAnglePoint, BasisPoint, Angle)
        Geo.Mirror(mMidAnglePoint, BasisPoint, Angle)
        Geo.Mirror(mEndAnglePoint, BasisPoint, Angle)
        ' A mirror reverses the sense of the arc, so start and end change roles.
        Dim Swap As vp_Point = mStartAnglePoint : mStartAnglePoint = mEndAnglePoint : mEndAnglePoint = Swap
        SetMinMax()
    End Sub

    Public Overrides Sub Reset()
        If Not Visible Then Exit Sub
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Bounds come from the three stored points only. Example: an arc from 0 to 270 degrees has its
    ''' mid point at 135, so the box spans x from -0.707r to r and y from -r to 0.707r.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        Dim minX, minY As Double
        Dim maxX, maxY As Double
        minX = mStartAnglePoint.X
        maxX = mStartAnglePoint.X
        minY = mStartAnglePoint.Y
        maxY = mStartAnglePoint.Y
        minX = Math.Min(minX, mMidAnglePoint.X)
        maxX = Math.Max(maxX, mMidAnglePoint.X)
        minY = Math.Min(minY, mMidAnglePoint.Y)
        maxY = Math.Max(maxY, mMidAnglePoint.Y)
        minX = Math.Min(minX, mEndAnglePoint.X)
        maxX = Math.Max(maxX, mEndAnglePoint.X)
        minY = Math.Min(minY, mEndAnglePoint.Y)
        maxY = Math.Max(maxY, mEndAnglePoint.Y)
        _Bounds.X = CSng(minX)
        _Bounds.Y = CSng(minY)
        _Bounds.Height = CSng(maxY - minY)
        _Bounds.Width = CSng(maxX - minX)
    End Sub

    Protected Overrides Sub SetMinMax()
        Viewport.MinMaxXY(mStartAnglePoint) : Viewport.MinMaxXY(mMidAnglePoint)
        Viewport.MinMaxXY(mEndAnglePoint)
        Dim TP As New vp_Point(0.0R, 0.0R)
        ' An arc's extent can reach past its three stored points. When the arc as drawn, from
        ' the start point's angle S in [0, 360) counter-clockwise to E below S + 360, crosses 0,
        ' 90, 180 or 270 degrees, the matching extreme point of the full circle is fed to the
        ' viewport extents. TP is reused for each test.
        Dim S As Double = Math.Atan2(mStartAnglePoint.Y - mMPoint.Y, mStartAnglePoint.X - mMPoint.X) * 180.0 / Math.PI
        Dim E As Double = Math.Atan2(mEndAnglePoint.Y - mMPoint.Y, mEndAnglePoint.X - mMPoint.X) * 180.0 / Math.PI
        If S < 0.0 Then S += 360.0
        If E < 0.0 Then E += 360.0
        If E < S Then E += 360.0
        ' Example: S 300 and E 60 become E 420, so only E > 360 holds and only the 0-degree point
        ' is added. S 0 and E 270 add the 0, 90 and 180 degree points; 270 needs E above 270.
        If (S <= 0.0 And E > 0.0) Or E > 360.0 Then
            TP.X = mMPoint.X + _Radius
            TP.Y = mMPoint.Y
            Viewport.MinMaxXY(TP)
        End If
        If (S <= 90.0 And E > 90.0) Or E > 450.0 Then
            TP.X = mMPoint.X
            TP.Y = mMPoint.Y + _Radius
            Viewport.MinMaxXY(TP)
        End If
        If (S <= 180.0 And E > 180.0) Or E > 540.0 Then
            TP.X = mMPoint.X - _Radius
            TP.Y = mMPoint.Y
            Viewport.MinMaxXY(TP)
        End If
        If (S <= 270.0 And E > 270.0) Or E > 630.0 Then
            TP.X = mMPoint.X
            TP.Y = mMPoint.Y - _Radius
            Viewport.MinMaxXY(TP)
        End If
        SetBounds()
    End Sub

End Class

#End Region

''' <summary>
''' Typed wrapper over CollectionBase for view objects.
''' </summary>
<Serializable()> Public Class GraphicCollection
    Inherits CollectionBase

    ''' <summary>
    ''' Casts on read; an out-of-range index raises the list's exception.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As vp_ViewBase
        Get
            Return DirectCast(List(index), vp_ViewBase)
        End Get
    End Property


    ''' <summary>
    ''' Disposes each item first, since the base Clear only removes the references.
    ''' </summary>
    Public Sub ClearList()
        For i As Integer = 0 To Me.Count - 1
            Me.Item(i).Dispose()
        Next
        MyBase.Clear()
    End Sub

    Public Sub Add(ByVal objViewBase As vp_ViewBase)
        List.Add(objViewBase)
    End Sub

    ''' <summary>
    ''' Any exception from RemoveAt, such as a bad index, is caught and ignored, so the call reports
    ''' no failure.
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        Try
            List.RemoveAt(Index)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the inner ArrayList directly; the comparer receives vp_ViewBase items.
    ''' </summary>
    Public Sub Sort(ByVal comparer As System.Collections.IComparer)
        Me.InnerList.Sort(comparer)
    End Sub
End Class

''' <summary>
''' Composite picture whose children share its viewport; drawing, export and geometry changes are
''' forwarded to each child in list order.
''' </summary>
<Serializable()> Public Class vp_PartPicture
    Inherits vp_ViewBase

    ''' <summary>
    ''' Owned children; Clear disposes them through ClearList.
    ''' </summary>
    Private m_ObjList As New GraphicCollection

    Public ReadOnly Property Collection() As GraphicCollection
        Get
            Return m_ObjList
        End Get
    End Property


    Public Sub New()
        m_ObjList.Clear()
    End Sub

    Public Sub New(ByRef _Viewport As vp_Viewport)
        Viewport = _Viewport
        m_ObjList.Clear()
    End Sub

    ''' <summary>
    ''' Disposes and removes every child.
    ''' </summary>
    Public Overrides Sub Clear()
        m_ObjList.ClearList()

    End Sub

    ''' <summary>
    ''' Binds the child to this picture's viewport before storing it, so a child made for another
    ''' viewport draws and reports extents here.
    ''' </summary>
    Public Sub Add(ByVal ViewObj As vp_ViewBase)
        ViewObj.Viewport = Viewport
        m_ObjList.Add(ViewObj)
    End Sub

    ''' <summary>
    ''' A hidden picture draws nothing; otherwise only visible children draw, in list order, so
    ''' later children paint over earlier ones.
    ''' </summary>
    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
        If Not Visible Then Exit Sub

        For i As Integer = 0 To m_ObjList.Count - 1
            If m_ObjList.Item(i).Visible Then
                m_ObjList.Item(i).Draw(objG)
            End If
        Next

    End Sub

    Public Overrides Sub DXF()
        If Not Visible Then Exit Sub
        For i As Integer = 0 To m_ObjList.Count - 1
            If m_ObjList.Item(i).Visible Then
                m_ObjList.Item(i).DXF()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each child moves and refreshes its own extents; SetMinMax then runs Reset on every child and
    ''' rebuilds the union bounds.
    ''' </summary>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double)
        For i As Integer = 0 To m_ObjList.Count - 1
            m_ObjList.Item(i).Move(dx, dy)
        Next
        SetMinMax()
    End Sub

    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        For i As Integer = 0 To m_ObjList.Count - 1
            m_ObjList.Item(i).Drive(DrivePoint, Angle)
        Next
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Creates the runtime type through its parameterless constructor, then adds a clone of each
    ''' child, which binds the clones to the viewport. Only the viewport and the children are set
    ''' here.
    ''' </summary>
    Public Overrides Function Clone() As vp_ViewBase
        Dim Obj As vp_PartPicture = DirectCast(Activator.CreateInstance(Me.GetType), vp_PartPicture)
        Obj.Viewport = Viewport
        For i As Integer = 0 To m_ObjList.Count - 1
            Obj.Add(Me.m_ObjList.Item(i).Clone)
        Next
        Return Obj
    End Function

    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        For i As Integer = 0 To m_ObjList.Count - 1
            m_ObjList.Item(i).Mirror(BasisPoint, Angle)
        Next
        SetMinMax()
    End Sub

    Public Overrides Sub Reset()
        If Not Visible Then Exit Sub
        SetMinMax()
    End Sub

    ''' <summary>
    ''' Union of the visible children's bounds: the first loop seeds min and max with the first
    ''' visible child's corner, the second widens them with each visible child's far edges. Example:
    ''' children (0, 0, 2, 3) and (5, -1, 1, 1) give (0, -1, 6, 4). With children but none visible
    ''' the result is (0, 0, 0, 0); with no child the old bounds stay.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        If m_ObjList.Count = 0 Then Exit Sub
        Dim MinP, MaxP As New Drawing.PointF(0.0F, 0.0F)
        For i As Integer = 0 To m_ObjList.Count - 1
            If m_ObjList.Item(i).Visible Then
                MinP.X = m_ObjList.Item(i).Bounds.X
                MinP.Y = m_ObjList.Item(i).Bounds.Y
                MaxP.X = m_ObjList.Item(i).Bounds.X
                MaxP.Y = m_ObjList.Item(i).Bounds.Y
                Exit For
            End If
        Next

        For i As Integer = 0 To m_ObjList.Count - 1
            If m_ObjList.Item(i).Visible Then
                MinP.X = Math.Min(MinP.X, m_ObjList.Item(i).Bounds.X)
                MaxP.X = Math.Max(MaxP.X, ((m_ObjList.Item(i).Bounds.X) + (m_ObjList.Item(i).Bounds.Width)))
                MinP.Y = Math.Min(MinP.Y, m_ObjList.Item(i).Bounds.Y)
                MaxP.Y = Math.Max(MaxP.Y, ((m_ObjList.Item(i).Bounds.Y) + (m_ObjList.Item(i).Bounds.Height)))
            End If
        Next

        _Bounds.X = MinP.X
        _Bounds.Y = MinP.Y
        _Bounds.Width = MaxP.X - MinP.X
        _Bounds.Height = MaxP.Y - MinP.Y

    End Sub

    ''' <summary>
    ''' A child's Reset refreshes its extents only when it is visible; SetBounds follows so it reads
    ''' the fresh child bounds.
    ''' </summary>
    Protected Overrides Sub SetMinMax()
        For i As Integer = 0 To m_ObjList.Count - 1
            m_ObjList.Item(i).Reset()
        Next
        SetBounds()
    End Sub

    ''' <summary>
    ''' Runs an ordinary Draw between the viewport's StartDoc and EndDoc, so whatever state those
    ''' calls set applies during this pass.
    ''' </summary>
    Public Sub Print(ByRef objG As System.Drawing.Graphics)
        Viewport.StartDoc()
        Draw(objG)
        Viewport.EndDoc()
    End Sub

End Class
