''' <summary>
''' Adds a fill colour to line-based shapes. The stored colour passes through Viewport.ConvertColor
''' on every read. The protected GetFillColor returns white instead whenever the viewport's
''' OptimizedForFax flag is set.
''' </summary>
<Serializable()> _
Public MustInherit Class vp_AreaBasis
    Inherits vp_LineBase

#Region "Dim -------------------------------------------------------------------------------------"
    ' Dim --------------------------------------------------------------------------------------

    Private mFillColor As Color = Color.Transparent 'YYTTRRGGBB

#End Region    ' Dim --------------------------------------------------------------------------------------

#Region "Property -------------------------------------------------------------------------------"
    ' Property --------------------------------------------------------------------------------
    Public Property FillColor() As Color
        Get
            ' The getter returns the converted colour, so it may differ from the value last set.
            Return Viewport.ConvertColor(mFillColor)
        End Get
        Set(ByVal Value As Color)
            mFillColor = Value
        End Set
    End Property

    Protected ReadOnly Property GetFillColor() As Color
        Get
            If Viewport.OptimizedForFax Then
                Return Color.White
            Else
                Return Viewport.ConvertColor(mFillColor)
            End If
        End Get
    End Property
#End Region    ' Property --------------------------------------------------------------------------


End Class
