''' <summary>
''' Holds a pair of line widths, Screen (default 1) and Printer (default 0.2);
''' vp_LineBase.CurrentLineWith picks one depending on whether the viewport is printing.
''' </summary>
<Serializable()> _
Public Class cLineWith
    Private _Screen As Single = 1
    Private _Printer As Single = 0.2

    Public Property Screen() As Single
        Get
            Return _Screen
        End Get
        Set(ByVal Value As Single)
            _Screen = Value
        End Set
    End Property

    Public Property Printer() As Single
        Get
            Return _Printer
        End Get
        Set(ByVal Value As Single)
            _Printer = Value
        End Set
    End Property
End Class
