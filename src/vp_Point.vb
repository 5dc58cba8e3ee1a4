''' <summary>
''' A mutable point holding world coordinates X and Y as Double and drawing coordinates XDraw and
''' YDraw as Single; the shapes hand it to the viewport for transformation before drawing.
''' </summary>
<Serializable()> _
Public Class vp_Point
    Private m_X As Double
    Private m_Y As Double
    Private m_XDraw As Single
    Private m_YDraw As Single

    Public Property X() As Double
        Get
            Return m_X
        End Get
        Set(ByVal Value As Double)
            m_X = Value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return m_Y
        End Get
        Set(ByVal Value As Double)
            m_Y = Value
        End Set
    End Property

    Public Property XDraw() As Single
        Get
            Return m_XDraw
        End Get
        Set(ByVal Value As Single)
            m_XDraw = Value
        End Set
    End Property

    Public Property YDraw() As Single
        Get
            Return m_YDraw
        End Get
        Set(ByVal Value As Single)
            m_YDraw = Value
        End Set
    End Property

    Public Sub New()
        m_X = 0
        m_Y = 0
    End Sub

    Public Sub New(ByVal X As Double, ByVal Y As Double)
        m_X = X
        m_Y = Y
    End Sub

    Public Function Clone() As vp_Point
        ' MemberwiseClone copies all four value fields, so the copy changes independently of the
        ' original.
        Clone = CType(Me.MemberwiseClone(), vp_Point)
    End Function
End Class
