' Draws a line load as a blue rectangle with evenly spaced inner dividers, a V of short strokes at
' each grid point and a centered label, and takes part in viewport click handling. SetValue
' rebuilds all child shapes each time it is called. Drive turns the shapes and the label together.
' CheckClick hit-tests the drawn outline, and ShowMouseHover redraws the label underlined in blue
' by briefly swapping the viewport font.
Imports System.Drawing
Imports System.Windows.Forms
Imports UtilCSharp
Public Class vp_LineLoad
    Inherits vp_PartPicture
    Implements IViewClickObject
    Private _Text_String As String
    Private _Text_Number As String
    Private _DLText As vp_Text
    Private _Poly As vp_RectangleP
    Private _ID As String = String.Empty
    Private _Enabled As Boolean = True
    Sub New(ByRef _Viewport As vp_Viewport)
        MyBase.New(_Viewport)
        _Poly = New vp_RectangleP : Me.Add(_Poly)
        _DLText = New vp_Text : Me.Add(_DLText)
        _DLText.DXFColor = clsDXF.DXF_Weiss
    End Sub
    Public Sub SetValue(ByVal x0 As Double, ByVal y0 As Double, _
                        ByVal lenght As Double, _
                        ByVal height As Double, ByVal Angle As Double, _
                        ByVal Text As String, ByVal Number1 As Double, ByVal Number2 As Double)
        Dim lt As String
        Dim i As Integer
        Dim L As Double = Math.Abs(lenght)
        ' The target spacing is three quarters of the height, and dx (a tenth of the height) sets
        ' the size of the strokes.
        Dim StepLength As Double = (height / 4.0) * 3.0
        Dim dx As Double = height / 10.0
        ' Clearing and re-adding the rectangle and text first drops the lines from any earlier
        ' call, so repeated calls do not pile up lines.
        Me.Clear()
        Me.Add(_Poly)
        Me.Add(_DLText)
        Dim Grid As Integer
        If StepLength <> 0 Then
            ' For example, L = 10 and height = 2 give a target of 1.5 and CInt(6.67) - 1 = 6
            ' segments, so the real step becomes 10 / 6 ≈ 1.667.
            Grid = Math.Max(1, CInt(L / StepLength) - 1)
        Else
            ' A zero height has no usable target spacing, so the length is split into two
            ' segments.
            Grid = 2
        End If
        StepLength = L / Grid
        _Poly.SetValueC(x0, y0, L, height)
        _Poly.LineColor = Color.Blue : _Poly.DXFColor = clsDXF.DXF_blau
        Dim startX As Double
        startX = x0
        ' The loop visits Grid + 1 points, both ends included. Strokes go at every point, but
        ' dividers only at inner points, because the rectangle already draws the ends.
        For i = 0 To Grid
            If i <> 0 And i <> Grid Then
                Dim L4 As New vp_Line : Me.Add(L4) : L4.LineColor = Color.Blue : L4.DXFColor = clsDXF.DXF_blau
                L4.SetValue(startX, y0, startX, y0 + height)
            End If

            Dim L3 As New vp_Line : Me.Add(L3) : L3.LineColor = Color.Blue : L3.DXFColor = clsDXF.DXF_blau
            Dim L2 As New vp_Line : Me.Add(L2) : L2.LineColor = Color.Blue : L2.DXFColor = clsDXF.DXF_blau
            ' Each point gets two strokes that rise 2·dx from the baseline and spread dx to each
            ' side, forming a V.
            L3.SetValue(startX, y0, startX - dx, y0 + 2.0 * dx)
            L2.SetValue(startX, y0, startX + dx, y0 + 2.0 * dx)
            startX = startX + StepLength
        Next i
        _Text_String = Text
        _Text_Number = String.Format("{0} / {1}", Number1.ToString("N1"), Number2.ToString("N1"))
        If Viewport.TextPortrayal = vp_Viewport.eTextPortrayal.Number Then
            lt = Me._Text_Number
            ' In number mode the label is hidden when both numbers are zero.
            Me._DLText.Visible = (Number1 <> 0 Or Number2 <> 0)
        Else
            Me._DLText.Visible = True
            lt = Me._Text_String
        End If
        ' The label is centered between corners 0 and 1 and placed at the Y of corner 2.
        _DLText.SetValue((_Poly(0).X + _Poly(1).X) / 2, _Poly(2).Y, lt, Me.Viewport.Font)
        _DLText.Angle_DEG = Angle : _DLText.HorizontalAlignment = StringAlignment.Center
        If Angle <> 0 Then
            ' The whole figure turns about corner 0, and only when an angle is given.
            MyBase.Drive(_Poly(0), Angle)
        End If

    End Sub
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        MyBase.Drive(DrivePoint, Angle)
        ' The angle arrives in degrees and is added to the label in radians, so the label stays
        ' turned with the shapes.
        _DLText.Angle += Angle * Math.PI / 180
    End Sub
    Public Sub AddClickList(ByVal ID As String) Implements IViewClickObject.AddClickList
        Viewport.ClickObjectList.Add(Me, ID)
    End Sub
    Public Function CheckClick(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean Implements IViewClickObject.CheckClick
        If _Enabled And Visible Then
            ' The frame as last drawn, turned with Angle, is the area that counts for a click.
            Dim Pt(_Poly.Count - 1) As PointF
            For i As Integer = 0 To _Poly.Count - 1
                Pt(i) = New PointF(_Poly(i).XDraw, _Poly(i).YDraw)
            Next
            Using Frame As New Drawing2D.GraphicsPath
                Frame.AddPolygon(Pt)
                Return Frame.IsVisible(e.X, e.Y)
            End Using
        Else
            Return False
        End If
    End Function
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            _Enabled = Value
        End Set
    End Property
    Public Property ID() As String Implements IViewClickObject.ID
        Get
            Return _ID
        End Get
        Set(ByVal Value As String)
            _ID = Value
        End Set
    End Property
    Public Sub ShowMouseHover(ByVal objG As System.Drawing.Graphics) Implements IViewClickObject.ShowMouseHover
        Dim oldColor As Color = _DLText.Color
        Dim oldFont As Font = _DLText.Viewport.Font, NewFont As Font
        NewFont = New Font(oldFont.FontFamily, oldFont.SizeInPoints, FontStyle.Underline)
        ' The viewport font is shared, so the underlined font is only in place while the label
        ' draws. It is disposed afterwards, and the old font is put back.
        _DLText.Viewport.Font = NewFont
        _DLText.Color = Color.Blue
        _DLText.Draw(objG)
        _DLText.Color = oldColor
        _DLText.Viewport.Font.Dispose()
        _DLText.Viewport.Font = oldFont
    End Sub
End Class
