''' <summary>
''' An axis-aligned rectangle stored as a four-point vp_Polygon, built from a start corner and its
''' extents. SetValue takes two opposite corners and hands their differences to SetValueC, which
''' creates the four points on first use and then fills them.
''' </summary>
<Serializable()> _
Public NotInheritable Class vp_RectangleP
    Inherits vp_Polygon

#Region "Dim -------------------------------------------------------------------------------------"
    ' Dim --------------------------------------------------------------------------------------

#End Region    ' Dim --------------------------------------------------------------------------------------

#Region "Property -------------------------------------------------------------------------------"
    ' Property --------------------------------------------------------------------------------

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
        ' Corner form to extent form: for (1,2) and (4,6), SetValueC gets AX=1, AY=2, cx=3, cy=4.
        ' An end corner left of or below the start gives negative extents, which are passed on
        ' unchanged.
        SetValueC(AX, AY, EX - AX, EY - AY)
    End Sub

    Public Sub SetValueC(ByVal AX As Double, ByVal AY As Double, _
                         ByVal cx As Double, ByVal cy As Double)

        ' Points are created only while the polygon is empty, so later calls overwrite the same
        ' four points instead of adding more.
        If Count = 0 Then CreatePoints(4)
        SetPoint(0, AX, AY)
        SetPointDelta(1, cx, 0)
        SetPointDelta(2, 0, cy)
        SetPointDelta(3, -cx, 0)
    End Sub

#End Region    ' Public Function -----------------------------------------------------------------------------

#Region "Overridable Function -------------------------------------------------------------------------"
    ' Overridable Function --------------------------------------------------------------------------
#End Region    ' Overridable Function ---------------------------------------------------------------------------------

#Region "Overridable Sub ------------------------------------------------------------------------------"
    ' Overridable Sub --------------------------------------------------------------------------------
#End Region    ' Overridable Sub -----------------------------------------------------------------------------

End Class
