''' <summary>
''' Base for shapes drawn with a line. It holds colour, dash style, alpha, DXF colour number and a
''' pair of screen/printer widths, which subclasses such as vp_Line read when drawing or exporting.
''' The colour passes through the viewport on every read, and the width used depends on whether the
''' viewport is printing.
''' </summary>
<Serializable()> _
Public MustInherit Class vp_LineBase
    Inherits vp_ViewBase

#Region "Dim -------------------------------------------------------------------------------------"
    ' Dim --------------------------------------------------------------------------------------

    Private mLineColor As Color = Color.Black 'YYTTRRGGBB
    Private mLineStyle As Drawing.Drawing2D.DashStyle
    ''' <summary>
    ''' Each object starts with its own cLineWith, but the LineWidth setter stores the given object
    ''' itself. Shapes handed the same instance therefore share later width changes, including those
    ''' made by SetLineWidth.
    ''' </summary>
    Private mLineWidth As New cLineWith
    Private mDXFColor As Byte = clsDXF.DXF_Weiss 'DXF Farb-Byte
    ''' <summary>
    ''' Used as the alpha channel of the pen: 255 is fully opaque, 0 fully transparent.
    ''' </summary>
    Private mTransparent As Byte = 255

#End Region    ' Dim --------------------------------------------------------------------------------------

#Region "Property -------------------------------------------------------------------------------"
    ' Property --------------------------------------------------------------------------------

    Public Property LineColor() As Color
        Get
            ' Returns the colour after Viewport.ConvertColor, not necessarily the value set, and
            ' needs a viewport to be assigned.
            Return Viewport.ConvertColor(mLineColor)
        End Get
        Set(ByVal Value As Color)
            mLineColor = Value
        End Set
    End Property

    Public Property LineWidth() As cLineWith
        Get
            Return mLineWidth
        End Get
        Set(ByVal Value As cLineWith)
            mLineWidth = Value
        End Set
    End Property

    Protected ReadOnly Property CurrentLineWith() As Single
        Get
            If Viewport.IsPrinting Then
                Return LineWidth.Printer
            Else
                Return LineWidth.Screen
            End If
        End Get
    End Property

    Public Property LineStyle() As Drawing.Drawing2D.DashStyle
        Get
            Return mLineStyle
        End Get
        Set(ByVal Value As Drawing.Drawing2D.DashStyle)
            mLineStyle = Value
        End Set
    End Property

    Public Property DXFColor() As Byte
        Get
            Return mDXFColor
        End Get
        Set(ByVal Value As Byte)
            mDXFColor = Value
        End Set
    End Property

    Public Property Transparent() As Byte
        Get
            Return mTransparent
        End Get
        Set(ByVal Value As Byte)
            mTransparent = Value
        End Set
    End Property

#End Region    ' Property --------------------------------------------------------------------------

#Region "Public Function ------------------------------------------------------------------------------"
    ' Public Function --------------------------------------------------------------------------------

    Public Sub SetLineWidth(ByVal ScreenWidth As Single, ByVal PrinterWidth As Single)
        LineWidth.Screen = ScreenWidth
        LineWidth.Printer = PrinterWidth
    End Sub

#End Region    ' Public Function -----------------------------------------------------------------------------

End Class
