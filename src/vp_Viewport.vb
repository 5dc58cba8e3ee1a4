' Maps physical drawing coordinates onto a PictureBox or a printer page, and handles zooming,
' panning, print setup and clickable regions. The caller feeds every point to MinMaxXY to find the
' extents, then calls Size. Size and each later zoom or pan change m_ZoomValue and m_Base and call
' SetScale, which derives m_GlobalScale and the offset m_P_help. TransformPoint and X_phys/Y_phys
' use those two values to convert coordinates. Changes raise Change so the owner redraws into
' m_UnderCover, which the Paint handler copies onto the control. StartDoc saves the screen state
' and sets up the page, and EndDoc restores it.
Option Explicit On 
Option Strict On
Imports System.Drawing.Pen
Imports System.Drawing.Image
Imports System.Drawing.SystemColors
Imports System.Drawing.Imaging
Imports System.Windows.Forms.PictureBox
Imports System.Windows.Forms.Control
Imports System.Windows.Forms.BindingContext

<Serializable()> _
Public Class vp_Viewport
    ''' <summary>
    ''' Mouse mode: ZoomWindow makes a left drag draw a rubber band that becomes the new view on
    ''' release.
    ''' </summary>
    Private Enum eStatus As Integer
        Null = 0
        ZoomWindow = 1
    End Enum
    Enum eTextPortrayal As Integer
        Text = 1
        Number = 2
    End Enum
    Enum eRepresentation As Integer
        e_2D = 1
        e_3D = 2
    End Enum
    ''' <summary>
    ''' The first three values set m_PrintScaleFactor in PrinterMeasure; e_Scale has no factor there
    ''' and leaves the previous one in place.
    ''' </summary>
    Enum eLongMeasure As Integer
        e_MM = 0
        e_CM = 1
        e_M = 2
        e_Scale = 3
    End Enum
    Enum eForceMeasure As Integer
        e_N = 1
        e_kN = 2
        e_MN = 3
    End Enum
    Public Event MouseDown As MouseDownDelegate

    Delegate Sub MouseDownDelegate(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    ''' <summary>
    ''' Raised after any change of scale, base or zoom so the owner can redraw the drawing with the
    ''' new transform.
    ''' </summary>
    Public Event Change()

    Private Const MinZoom As Single = 0.01  'Minimo Zoomwert
    Private Const MaxZoom As Single = 500   'Maximo Zoomwert

    ''' <summary>
    ''' Grey weights for red, green and blue used by ConvertColor; they sum to 1, so white stays
    ''' 255.
    ''' </summary>
    Private fColor() As Single = {0.3, 0.59, 0.11}
    ''' <summary>
    ''' Finished drawing; it is copied onto the control on Paint and redrawn to erase the zoom
    ''' rubber band.
    ''' </summary>
    Private m_UnderCover As Bitmap 'Gesamtzeichnung
    Private m_ZoomRectangle As Boolean 'ZoomFenster
    Private m_MouseStart As New Point 'Die letzte Maus-Position
    Private m_Status As eStatus 'Der aktuelle Zustand
    ''' <summary>
    ''' Screen position of the physical origin, set by SetScale; the screen-to-physical conversions
    ''' all start from it.
    ''' </summary>
    Private m_P_help As PointF
    Private m_GlobalScale As Double 'Eigentlich ein int oder double
    Private m_ZoomValue As Double
    ''' <summary>
    ''' Screen offset of the drawing; zoom and pan move it, while m_FirstBase keeps the value from
    ''' Size for ZoomAll and Reset.
    ''' </summary>
    Private m_Base As New PointF
    Private m_FirstBase As New PointF
    Private m_Width As Double
    Private m_Height As Double
    Private m_Margin As New MyPointF
    Private m_Min As New MyPointF()
    Private m_Max As New MyPointF()

    Private mM0_graf As PointF = New PointF
    Private mM0_phys As PointF = New PointF
    Private m_PrintScaleFactor As Integer = 1
    ''' <summary>
    ''' While True, the next MinMaxXY point replaces the extents instead of widening them.
    ''' </summary>
    Private m_Change As Boolean 'Ist min/Max zum ersten Mal bestimmt worden??
    Private m_IsSelect As Boolean = False
    Private m_TextPortrayal As eTextPortrayal 'Die Art wie Texte gezeichnet werden sollen
    Private m_PrinterScale As Double
    Private m_CurrentFontSize As Single
    Private m_BaseFontSize As Single = 10

    Private m_Empty As Boolean
    Private m_DXFLayer As String
    Private m_ColorBlackWhite As Boolean
    Private m_Representation As eRepresentation

    Private m_Printer As HDFrame.Print_PHYSICAL
    Private m_PrintScale As Single

    Private m_IsPrinting As Boolean = False
    Private m_PrimeLMeasure As eLongMeasure = eLongMeasure.e_MM
    Private m_SecondaryLMeasure As eLongMeasure = eLongMeasure.e_MM

    ''' <summary>
    ''' Screen state saved by StartDoc and put back by EndDoc, so printing does not disturb the
    ''' on-screen zoom.
    ''' </summary>
    Private m_OLD_ZoomValue As Double
    Private m_OLD_Base As New PointF
    Private m_OLD_Width As Double
    Private m_OLD_Height As Double

    Private _Font As Font
    Private _ClickObjectList As New ViewClickObjectList()
    Private _CurrentViewClickObject As IViewClickObject
    Private _ViewClickHandle As IViewClickHandle
    Private _Enabled As Boolean = False

#Region " Little class to handle different views "

    ''' <summary>
    ''' One set of extents and margin. SetScale and the print methods read the view that is current.
    ''' </summary>
    Private Class View
        Private _Min As MyPointF
        Private _Max As MyPointF
        Private _Margin As MyPointF

        Public ReadOnly Property Min() As MyPointF
            Get
                Return _Min
            End Get
        End Property

        Public ReadOnly Property Max() As MyPointF
            Get
                Return _Max
            End Get
        End Property

        Public ReadOnly Property Margin() As MyPointF
            Get
                Return _Margin
            End Get
        End Property

        Public Sub New(ByVal Min As MyPointF, ByVal Max As MyPointF, ByVal Margin As MyPointF)
            _Min = Min
            _Max = Max
            _Margin = Margin
        End Sub
    End Class

    ''' <summary>
    ''' Typed wrapper over CollectionBase; the indexer casts each stored entry back to View.
    ''' </summary>
    Private Class ViewCollection
        Inherits CollectionBase

        Public Sub New()
            MyBase.New()
        End Sub

        Default Public Property Item(ByVal index As Integer) As View
            Get
                Return CType(List(index), View)
            End Get
            Set(ByVal Value As View)
                List(index) = Value
            End Set
        End Property

        Public Sub Add(ByVal objViewBase As View)
            List.Add(objViewBase)
        End Sub
    End Class
#End Region

    Private WithEvents m_Cover As PictureBox 'Hier wird gezeichnet
    Private _ViewList As New ViewCollection
    Private _CurrentView As View
    Private _OptimizedForFax As Boolean = False

#Region " Properties "

    Public Property ColorBlackWhite() As Boolean
        Get
            Return m_ColorBlackWhite
        End Get
        Set(ByVal value As Boolean)
            m_ColorBlackWhite = value
        End Set
    End Property

    Public Property OptimizedForFax() As Boolean
        Get
            Return _OptimizedForFax
        End Get
        Set(ByVal value As Boolean)
            _OptimizedForFax = value
        End Set
    End Property

    Public Property ViewClickHandle() As IViewClickHandle
        Get
            Return _ViewClickHandle
        End Get
        Set(ByVal Value As IViewClickHandle)
            _ViewClickHandle = Value
        End Set
    End Property

    Public Event FontChanged As FontChangedEventHandler

    Public Delegate Sub FontChangedEventHandler(ByVal Sender As Object, ByVal e As EventArgs)

    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal Value As Font)
            ' A Nothing value makes the next line throw. FontChanged is raised only here, not when
            ' CurrentFontSize builds a new font.
            _Font = Value
            m_CurrentFontSize = _Font.Size
            RaiseEvent FontChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Event FontSize As FontSizeEventHandler
    Public Delegate Sub FontSizeEventHandler(ByVal Sender As Object, ByVal deltaSize As Single)

    Public Property CurrentFontSize() As Single
        Get
            Return m_CurrentFontSize
        End Get
        Set(ByVal Value As Single)
            ' Clamps to 1..72 points; for example 80 becomes 72. A new Font is built because a
            ' Font's size is fixed once created.
            If Value < 1 Then
                Value = 1
            ElseIf Value > 72 Then
                Value = 72
            End If
            m_CurrentFontSize = Value
            _Font = New Font(_Font.Name, m_CurrentFontSize, _Font.Style)
        End Set
    End Property

    Public ReadOnly Property BaseFontSize() As Single
        Get
            Return m_BaseFontSize
        End Get
    End Property

    Public Property IsSelect() As Boolean
        Get
            Return m_IsSelect
        End Get
        Set(ByVal value As Boolean)
            m_IsSelect = value
        End Set
    End Property

    Public ReadOnly Property IsPrinting() As Boolean
        Get
            Return m_IsPrinting
        End Get
    End Property

    Public Property PrintScale() As Single
        Get
            Return m_PrintScale
        End Get
        Set(ByVal value As Single)
            m_PrintScale = value
        End Set
    End Property

    Public Property Printer() As HDFrame.Print_PHYSICAL
        Get
            Return m_Printer
        End Get
        Set(ByVal value As HDFrame.Print_PHYSICAL)
            m_Printer = value
        End Set
    End Property


    'Status setzen
    Public Property ZoomWindow() As Boolean
        Get
            Return (m_Status = eStatus.ZoomWindow)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                m_Status = eStatus.ZoomWindow
                m_Cover.Cursor = System.Windows.Forms.Cursors.Cross
            Else
                ' Needs m_Cover to be set, since it draws straight onto the control.
                With m_Cover.CreateGraphics
                    ' Repaints the stored bitmap, where there is one, over the control to erase
                    ' any rubber band.
                    If m_UnderCover IsNot Nothing Then .DrawImage(m_UnderCover, 0, 0, New System.Drawing.Rectangle(0, 0, m_Cover.Width, m_Cover.Height), System.Drawing.GraphicsUnit.Pixel)
                    .Dispose()
                End With
                m_Cover.Cursor = Cursors.Default
                m_Status = eStatus.Null
                m_ZoomRectangle = False
            End If
        End Set
    End Property

    'Wandelt Werte von Grafikeinheit in physische Einheit
    Default Public ReadOnly Property X_phys(ByVal X As Double) As Double
        Get
            ' Inverse of TransformPoint. With m_P_help.X = 10 and scale 7.8, screen x 790 gives
            ' (790-10)/7.8 = 100.
            X_phys = (X - m_P_help.X) / m_GlobalScale
        End Get
    End Property

    Public ReadOnly Property Y_phys(ByVal Y As Double) As Double
        Get
            ' Screen y grows downward, so the difference is reversed; this undoes the flip in
            ' TransformPoint.
            Y_phys = (m_P_help.Y - Y) / m_GlobalScale
        End Get
    End Property

    Public ReadOnly Property Cover() As PictureBox
        Get
            Return m_Cover
        End Get
    End Property

    Public ReadOnly Property UnderCover() As Bitmap
        Get
            Return m_UnderCover
        End Get
    End Property

    Public ReadOnly Property PrimeLMeasure() As eLongMeasure
        Get
            Return m_PrimeLMeasure
        End Get
    End Property

    Public WriteOnly Property PrinterMeasure() As eLongMeasure
        Set(ByVal value As eLongMeasure)
            ' The factor multiplies view extents before they are divided by the page size. With
            ' e_CM an extent of 10 counts as 100.
            Select Case value
                Case eLongMeasure.e_MM
                    m_PrintScaleFactor = 1
                Case eLongMeasure.e_CM
                    m_PrintScaleFactor = 10
                Case eLongMeasure.e_M
                    m_PrintScaleFactor = 1000
            End Select
            m_PrimeLMeasure = value
        End Set
    End Property

    Public Property SecondaryLMeasure() As eLongMeasure
        Get
            Return m_SecondaryLMeasure
        End Get
        Set(ByVal value As eLongMeasure)
            m_SecondaryLMeasure = value
        End Set
    End Property
    Public Property SecondaryLMeasure_Str() As String
        Get
            ' e_Scale has no unit text, so the getter falls through to Nothing.
            Select Case m_SecondaryLMeasure
                Case eLongMeasure.e_MM
                    Return "mm"
                Case eLongMeasure.e_CM
                    Return "cm"
                Case eLongMeasure.e_M
                    Return "m"
            End Select
            Return Nothing
        End Get
        Set(ByVal value As String)
            ' The match is exact after trimming, so "MM" or any other text leaves the unit
            ' unchanged. A Nothing value makes Trim throw.
            Select Case value.Trim
                Case "mm"
                    m_SecondaryLMeasure = eLongMeasure.e_MM
                Case "cm"
                    m_SecondaryLMeasure = eLongMeasure.e_CM
                Case "m"
                    SecondaryLMeasure = eLongMeasure.e_M
            End Select
        End Set
    End Property

    Public Property DXFLayer() As String
        Get
            Return m_DXFLayer
        End Get
        Set(ByVal Value As String)
            m_DXFLayer = Value
        End Set
    End Property

    Public ReadOnly Property Min() As MyPointF 'Fenster-Kordinaten fuer's Zoomen
        Get
            Return m_Min
        End Get
    End Property
    Public ReadOnly Property Max() As MyPointF 'Fenster-Kordinaten fuer's Zoomen
        Get
            Return m_Max
        End Get
    End Property

    Public Property TextPortrayal() As eTextPortrayal
        Get
            Return m_TextPortrayal
        End Get
        Set(ByVal Value As eTextPortrayal)
            m_TextPortrayal = Value
        End Set
    End Property

    Public ReadOnly Property ClickObjectList() As ViewClickObjectList
        Get
            Return _ClickObjectList
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            _Enabled = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Sets a unit box as the extents, a 10-unit margin and zoom 1. It then creates the default
    ''' view from these same fields.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_Status = eStatus.Null
        m_Margin.X = 10
        m_Margin.Y = 10
        m_ZoomValue = 1
        m_Max.X = 1
        m_Min.X = 0
        m_Max.Y = 1
        m_Min.Y = 0
        m_TextPortrayal = eTextPortrayal.Number
        m_Change = True
        m_ZoomRectangle = False
        m_PrinterScale = 0
        ' Assigned through the property so m_CurrentFontSize is set and CurrentFontSize has a font
        ' to copy the name and style from.
        Font = New Font("Arial", 10)
        m_Empty = True
        m_DXFLayer = "BRA"
        m_IsSelect = False
        m_ColorBlackWhite = False
        m_Representation = eRepresentation.e_2D
        ClearViews()
    End Sub

    ''' <summary>
    ''' The default view is built from m_Min, m_Max and m_Margin themselves. SetMargin writes into
    ''' the view's Margin in place, so MyPointF is a reference type, and MinMaxXY's changes to m_Min
    ''' and m_Max show in this view.
    ''' </summary>
    Public Sub ClearViews()
        _ViewList.Clear()
        AddView(m_Min, m_Max, m_Margin)
        _CurrentView = _ViewList.Item(0)
    End Sub

    Public Sub DelView(ByVal ViewNr As Integer)
        ' Only the upper bound is checked; a negative number reaches RemoveAt, which throws.
        ' Removing the current view does not change _CurrentView, which stays in use.
        If ViewNr <= _ViewList.Count - 1 Then _ViewList.RemoveAt(ViewNr)
    End Sub

    Public Sub SetView(ByVal ViewNr As Integer)
        ' An index past the end is ignored and the current view stays as it was.
        If ViewNr <= _ViewList.Count - 1 Then _CurrentView = _ViewList.Item(ViewNr)
    End Sub

    Public Sub AddView(ByVal Min As Viewgraphic.MyPointF, ByVal Max As Viewgraphic.MyPointF)
        ' Gives the view a new MyPointF as its margin rather than sharing m_Margin.
        _ViewList.Add(New View(Min, Max, New MyPointF))
    End Sub

    Public Sub AddView(ByVal Min As Viewgraphic.MyPointF, ByVal Max As Viewgraphic.MyPointF, ByVal Margin As Viewgraphic.MyPointF)
        _ViewList.Add(New View(Min, Max, Margin))
    End Sub

    Public Sub SetPictureControls(ByVal VPUnderCover As Bitmap)
        ' Setting the WithEvents field to Nothing unhooks the mouse, paint, resize and key
        ' handlers from the previous control.
        m_Cover = Nothing
        m_UnderCover = VPUnderCover
    End Sub

    Public Sub SetPictureControls(ByVal VPCover As PictureBox, Optional ByVal VPUnderCover As Bitmap = Nothing)
        ' Assigning the WithEvents field hooks every m_Cover handler below onto this control.
        m_Cover = VPCover
        m_UnderCover = VPUnderCover
    End Sub

    Public Sub Escape()
        Select Case m_Status
            Case eStatus.ZoomWindow
                ZoomWindow = False
        End Select
    End Sub

    'Hoehe und Breite sowie Base muessen bereits feststehen
    Public Sub SetScale()
        ' Needs m_Width, m_Height, m_Base and the current view already set. Example: 800x600 area,
        ' margin 10, view 0..100 by 0..50, zoom 1. The X scale is 780/100 = 7.8 and the Y scale
        ' 580/50 = 11.6, so 7.8 is used and the whole view fits.
        Dim dyTemp As Double

        Try
            m_GlobalScale = (m_Width - 2 * _CurrentView.Margin.X) / (_CurrentView.Max.X - _CurrentView.Min.X) * m_ZoomValue
            dyTemp = (m_Height - 2 * _CurrentView.Margin.Y) / (_CurrentView.Max.Y - _CurrentView.Min.Y) * m_ZoomValue
            If m_GlobalScale > dyTemp Then    'Minimum der beiden Scales nehmen
                m_GlobalScale = dyTemp
            End If

            ' mM0_graf is the screen point the view centre lands on. In the example, base 0,0
            ' gives 400,300, the centre is 50,25, and m_P_help becomes 400-50*7.8 = 10 and
            ' 300+25*7.8 = 495.
            mM0_graf.X = CSng(m_Base.X + m_Width / 2 * m_ZoomValue)
            mM0_graf.Y = CSng(m_Base.Y + m_Height / 2 * m_ZoomValue)
            mM0_phys.X = (_CurrentView.Max.X + _CurrentView.Min.X) / 2
            mM0_phys.Y = (_CurrentView.Max.Y + _CurrentView.Min.Y) / 2
            m_P_help.X = CSng(mM0_graf.X - mM0_phys.X * m_GlobalScale)
            m_P_help.Y = CSng(mM0_graf.Y + mM0_phys.Y * m_GlobalScale)
        Finally
        End Try
    End Sub

    'Setzt einen Punkt in die Grafik um; Rueckgabe keine
    Public Sub TransformPoint(ByRef TPoint As vp_Point)
        ' Y is subtracted so that physical up is screen up. With the example values, point 0,0
        ' draws at 10,495 and point 100,50 at 790,105.
        TPoint.XDraw = CSng(m_P_help.X + TPoint.X * m_GlobalScale)
        TPoint.YDraw = CSng(m_P_help.Y - TPoint.Y * m_GlobalScale)
    End Sub

    Public Sub MinMaxXY(ByVal TPoint As vp_Point)
        ' The first point after construction, Reset or Clear sets both corners; later points only
        ' widen them.
        If m_Change Then
            m_Min.X = CSng(TPoint.X)
            m_Max.X = CSng(TPoint.X)
            m_Min.Y = CSng(TPoint.Y)
            m_Max.Y = CSng(TPoint.Y)
            m_Change = False
        Else
            If TPoint.X < m_Min.X Then
                m_Min.X = CSng(TPoint.X)
            End If
            If TPoint.X > m_Max.X Then
                m_Max.X = CSng(TPoint.X)
            End If
            If TPoint.Y < m_Min.Y Then
                m_Min.Y = CSng(TPoint.Y)
            End If
            If TPoint.Y > m_Max.Y Then
                m_Max.Y = CSng(TPoint.Y)
            End If
        End If
    End Sub

    'Es wird einfach so viel wie moeglich in die Seite hineingezwaengt !!!
    Public Function GetPrintScale_PageFrame(ByRef Printer As HDFrame.Print_PHYSICAL) As Single
        ' Finds the whole-number scale that fits the current view inside the printer margins.
        ' Example: a 1000-wide view in mm on a 780-wide area after margins gives 1.28. If that is
        ' the larger ratio, Int(1.28)+1 = 2. An exact 2.0 would also become 3.
        Dim PrintScaleX As Single
        Dim PrintScaleY As Single

        PrintScaleX = (_CurrentView.Max.X - _CurrentView.Min.X) * m_PrintScaleFactor / (Printer.MarginBounds.Width - 2 * _CurrentView.Margin.X)
        PrintScaleY = (_CurrentView.Max.Y - _CurrentView.Min.Y) * m_PrintScaleFactor / (Printer.MarginBounds.Height - 2 * _CurrentView.Margin.Y)
        If PrintScaleX > PrintScaleY Then
            m_PrintScale = Int(PrintScaleX) + 1
        Else
            m_PrintScale = Int(PrintScaleY) + 1
        End If
        GetPrintScale_PageFrame = m_PrintScale
    End Function

    'Grafik im Fenster positionieren !!! / Nur zu Beginn; alles neu !!!
    Public Sub Size(ByVal BaseX As Single, ByVal BaseY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Refresh As Boolean)
        ' Also records the base in m_FirstBase, which ZoomAll and Reset return to; Refresh decides
        ' whether Change is raised.
        m_Base.X = BaseX
        m_Base.Y = BaseY
        m_FirstBase.X = BaseX
        m_FirstBase.Y = BaseY
        m_Width = Width
        m_Height = Height
        m_ZoomValue = 1
        SetScale()
        If Refresh Then
            RaiseEvent Change()
        End If
    End Sub

    'Grafik im Fenster verschieben !!!
    Private Sub Move(ByVal DeltaX As Single, ByVal DeltaY As Single)
        ' Deltas are start minus current position, so dragging 10 pixels right gives -10 and moves
        ' the base, and the drawing, 10 right.
        m_Base.X = m_Base.X - DeltaX
        m_Base.Y = m_Base.Y - DeltaY
        SetScale()
        RaiseEvent Change()
    End Sub

    'Grafik vergroessern !!! mit Hilfe eines ZoomFenster_s
    Public Sub ZoomFenster(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        ' x1,y1 is the lower-left and x2,y2 the upper-right corner in screen pixels, so y1 > y2.
        ' The smaller of the two fit ratios keeps the whole window visible. Example: an 800x600
        ' area with window x 200..600, y 150..450 gives a ratio of 2. From base 0,0 the base
        ' becomes -400 and (0-450)*2+600 = -300. A zero-sized window divides to infinity, and the
        ' cap then sets the zoom to MaxZoom.
        Dim ZoomFenster As Double
        Dim CalScale As Double
        ZoomFenster = m_Width / (x2 - x1)
        CalScale = m_Height / (y1 - y2)
        If CalScale < ZoomFenster Then
            ZoomFenster = CalScale
        End If
        If m_ZoomValue * ZoomFenster > MaxZoom Then
            ZoomFenster = MaxZoom / m_ZoomValue
        End If
        m_ZoomValue = m_ZoomValue * ZoomFenster
        m_Base.X = CSng((m_Base.X - x1) * ZoomFenster)
        m_Base.Y = CSng((m_Base.Y - y1) * ZoomFenster + m_Height)
        SetScale()
        RaiseEvent Change()
    End Sub

    Public Sub ZoomAll()
        'Unbedingt auf !!! m_FirstBase !!! zurueckgreifen !!!
        m_Base.X = m_FirstBase.X
        m_Base.Y = m_FirstBase.Y
        m_ZoomValue = 1
        SetScale()
        RaiseEvent Change()
    End Sub
    ''' <summary>
    ''' With an 800x600 control, ZoomCenter(0.25) passes the window 100..700 by 75..525, which is a
    ''' factor 800/600 = 1.333.
    ''' </summary>
    Public Sub ZoomPlus()
        ZoomCenter(0.25)
    End Sub
    ''' <summary>
    ''' ZoomCenter(-0.25) passes a window larger than the control, -100..900, which is a factor 0.8.
    ''' One plus then one minus leaves zoom 1.333*0.8 = 1.067, not 1.
    ''' </summary>
    Public Sub ZoomMinus()
        ZoomCenter(-0.25)
    End Sub
    Public Sub ZoomCenter(ByVal DeltaZoom As Single)
        ZoomFenster(DeltaZoom * m_Cover.Width / 2, (1 - DeltaZoom / 2) * m_Cover.Height, (1 - DeltaZoom / 2) * m_Cover.Width, DeltaZoom * m_Cover.Height / 2)
    End Sub
    ''' <summary>
    ''' Shifts the centred window by the mouse's offset from the control centre times DeltaZoom. A
    ''' mouse at x 600 on an 800-wide control with 0.25 moves the window 50 pixels right, toward the
    ''' pointer.
    ''' </summary>
    Public Sub ZoomCenter(ByVal DeltaZoom As Single, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dxMouse As Single, ByVal dyMouse As Single)
        Dim ZPosX As Single
        Dim ZPosY As Single
        ZPosX = CSng((e.X - dxMouse - m_Cover.Width / 2) * DeltaZoom)
        ZPosY = CSng((e.Y - dyMouse - m_Cover.Height / 2) * DeltaZoom)
        ZoomFenster(DeltaZoom * m_Cover.Width / 2 + ZPosX, (1 - DeltaZoom / 2) * m_Cover.Height + ZPosY, (1 - DeltaZoom / 2) * m_Cover.Width + ZPosX, DeltaZoom * m_Cover.Height / 2 + ZPosY)
    End Sub


    ''' <summary>
    ''' Returns to the Size layout and re-arms MinMaxXY without raising Change. Click objects and
    ''' views are kept.
    ''' </summary>
    Public Sub Reset()
        m_Base.X = m_FirstBase.X
        m_Base.Y = m_FirstBase.Y
        m_ZoomValue = 1
        m_Change = True
        m_IsSelect = False
        SetScale()
    End Sub

    ''' <summary>
    ''' Unlike Reset, also drops click objects, rebuilds the default view and zeroes the extents. It
    ''' neither calls SetScale nor raises Change, so the next MinMaxXY pass and Size must follow.
    ''' </summary>
    Public Sub Clear()
        m_Base.X = m_FirstBase.X
        m_Base.Y = m_FirstBase.Y
        m_ZoomValue = 1
        m_Change = True
        m_IsSelect = False
        _ClickObjectList.Clear()
        ClearViews()
        m_Max.X = 0
        m_Max.Y = 0
        m_Min.X = 0
        m_Min.Y = 0
    End Sub

#Region " Definiert den Rand fuer die Grafik zum Viewport-Rand "
    Public Sub SetMargin(ByVal RandX As Single, ByVal RandY As Single)
        ' Writes into the current view's margin object; for the default view that is m_Margin.
        _CurrentView.Margin.X = RandX
        _CurrentView.Margin.Y = RandY
    End Sub
#End Region

    Public Sub Refresh()
        RaiseEvent Change()
    End Sub

    Public Sub SetCoverFree()
        m_Cover = Nothing
    End Sub

    ''' <summary>
    ''' Print setup that keeps the screen size and base and only resets zoom to 1. EndDoc must
    ''' follow to restore the saved zoom.
    ''' </summary>
    Public Sub StartDoc()
        m_OLD_ZoomValue = m_ZoomValue
        m_OLD_Base.X = m_Base.X
        m_OLD_Base.Y = m_Base.Y
        m_OLD_Width = m_Width
        m_OLD_Height = m_Height
        m_ZoomValue = 1
        SetScale()
        m_IsPrinting = True
    End Sub

    ''' <summary>
    ''' Sizes the drawing for the page at the scale from PrintScale, which GetPrintScale_PageFrame
    ''' can set, and centres it in the margin bounds. EndDoc must follow, since it restores the
    ''' values saved here.
    ''' </summary>
    Public Sub StartDoc(ByRef Printer As HDFrame.Print_PHYSICAL)
        'Save all settings
        m_OLD_ZoomValue = m_ZoomValue
        m_OLD_Base.X = m_Base.X
        m_OLD_Base.Y = m_Base.Y
        m_OLD_Width = m_Width
        m_OLD_Height = m_Height
        'Compute new size
        m_Width = (_CurrentView.Max.X - _CurrentView.Min.X) * m_PrintScaleFactor / m_PrintScale + 2 * _CurrentView.Margin.X
        ' Example: 1000 units in mm at scale 2 with margin 10 gives 1000/2+20 = 520, and SetScale
        ' then finds (520-20)/1000 = 0.5.
        m_Height = (_CurrentView.Max.Y - _CurrentView.Min.Y) * m_PrintScaleFactor / m_PrintScale + 2 * _CurrentView.Margin.Y
        'Place on middle of the page
        m_Base.X = CSng(Printer.MarginBounds.X + (Printer.MarginBounds.Width - m_Width) / 2)
        ' In the example, a margin area 800 wide gives base X = MarginBounds.X + (800-520)/2 =
        ' MarginBounds.X + 140.
        m_Base.Y = CSng(Printer.MarginBounds.Y + (Printer.MarginBounds.Height - m_Height) / 2)
        'Set Scale and signal start of printing
        m_ZoomValue = 1
        SetScale()
        m_IsPrinting = True
    End Sub

    ''' <summary>
    ''' Restores the values that StartDoc saved; called without StartDoc, it restores the initial
    ''' zeros.
    ''' </summary>
    Public Sub EndDoc()
        m_IsPrinting = False
        m_ZoomValue = m_OLD_ZoomValue
        m_Base.X = m_OLD_Base.X
        m_Base.Y = m_OLD_Base.Y
        m_Width = m_OLD_Width
        m_Height = m_OLD_Height
        SetScale()
    End Sub

    ' Copy the entire view to the Clipboard
    Public Sub CopyToClipboard()
        ' The bitmap has the control's size, and m_UnderCover is drawn unscaled at 0,0 on it.
        ' Passing True to SetDataObject keeps the image on the clipboard after the program exits.
        Dim bmpTemp As Bitmap

        If m_Cover Is Nothing Then Return

        ' Copy the image and all the graphics.
        If m_UnderCover IsNot Nothing Then
            bmpTemp = New Bitmap(m_Cover.Width, m_Cover.Height)
            With Graphics.FromImage(bmpTemp)
                .DrawImage(m_UnderCover, 0, 0)
                Clipboard.SetDataObject(bmpTemp, True)
                .Dispose()
            End With
        Else
            If m_Cover.Image IsNot Nothing Then
                Clipboard.SetDataObject(m_Cover.Image, True)
            End If
        End If
    End Sub

    ' Save the contents in a form file.
    Public Sub Save(ByVal FileName As String, ByVal ImageFormat As ImageFormat)
        ' Builds the same control-sized copy as CopyToClipboard; without a stored bitmap it saves
        ' the control's Image, if any.
        Dim bmpTemp As Bitmap

        If m_Cover Is Nothing Then Return

        ' Save the image and all the graphics.
        If m_UnderCover IsNot Nothing Then
            bmpTemp = New Bitmap(m_Cover.Width, m_Cover.Height)
            With Graphics.FromImage(bmpTemp)
                .DrawImage(m_UnderCover, 0, 0)
                bmpTemp.Save(FileName, ImageFormat)
                .Dispose()
            End With
            bmpTemp.Dispose()
        Else
            If m_Cover.Image IsNot Nothing Then
                m_Cover.Image.Save(FileName, ImageFormat)
            End If
        End If
    End Sub

#Region " Big methods to convert between different units "
    Public Function LConv(ByVal value As Double) As Double
        ' Converts a length from the primary unit to the secondary unit through the shared
        ' MeasureConvert object.
        Return MeasureConvert.Obj.ConvL(value, m_PrimeLMeasure, m_SecondaryLMeasure)
    End Function

    Public Sub SetFontSize(ByVal deltaSize As Single)
        ' A delta near zero resets to the base size of 10. Other deltas go through the 1..72
        ' clamp, so 70 + 5 gives 72. The event carries the delta, not the resulting size.
        If Math.Abs(deltaSize) < 0.001 Then
            CurrentFontSize = m_BaseFontSize
        Else
            CurrentFontSize = CurrentFontSize + deltaSize
        End If
        RaiseEvent FontSize(Me, deltaSize)
    End Sub
#End Region

    Public Function ConvertColor(ByVal CurrentColor As Color) As Color
        If m_ColorBlackWhite Then
            ' Weighted grey value; pure red gives 255*0.3 = 76.5, which CInt rounds to the even
            ' 76.
            Dim cResult As Integer = CInt(CurrentColor.R * fColor(0) + CurrentColor.G * fColor(1) + CurrentColor.B * fColor(2))
            ConvertColor = Color.FromArgb(255, cResult, cResult, cResult)
        Else
            ConvertColor = CurrentColor
        End If

    End Function

    Private Sub m_Cover_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Cover.MouseDown
        m_MouseStart.X = e.X
        m_MouseStart.Y = e.Y
        ' Gives the control focus so the KeyDown handler receives Escape, F2 and the keypad keys.
        m_Cover.Select()
        Select Case m_Status
            Case eStatus.ZoomWindow
                m_ZoomRectangle = True
            Case Else
                If _Enabled Then
                    ' Only the first object hit by the click is handled. The hover highlight is
                    ' cleared, and the control is invalidated before the handler runs.
                    For i As Integer = 0 To _ClickObjectList.Count - 1
                        If _ClickObjectList(i).CheckClick(e) Then
                            m_Cover.Cursor = Cursors.Default
                            _CurrentViewClickObject = Nothing
                            If _ViewClickHandle IsNot Nothing Then
                                m_Cover.Invalidate()
                                _ViewClickHandle.DoHandle(_ClickObjectList.Item(i).ID)
                            End If
                            Exit For
                        End If
                    Next
                End If
        End Select
    End Sub

    Private Sub m_Cover_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Cover.MouseMove
        Dim Frame As Rectangle
        Dim dxFrame As Integer
        Dim dyFrame As Integer
        Dim DrawFrame As Graphics
        Dim PenBlack As Pen
        Dim gCover As Graphics
        Dim i As Integer
        Dim g As Graphics

        ' Rubber band while a zoom window is being dragged; otherwise the middle button pans and
        ' the rest is hover tracking.
        If m_ZoomRectangle Then  'ParameterZustaende
            dxFrame = Math.Min(m_MouseStart.X, e.X)
            dyFrame = Math.Min(m_MouseStart.Y, e.Y)
            DrawFrame = m_Cover.CreateGraphics
            Frame = New Rectangle(0, 0, m_Cover.Width, m_Cover.Height)
            ' The stored bitmap, where there is one, is redrawn first to erase the previous rubber
            ' band. The new rectangle is then drawn from whichever corner is upper-left.
            If m_UnderCover IsNot Nothing Then DrawFrame.DrawImage(m_UnderCover, 0, 0, Frame, GraphicsUnit.Pixel)
            DrawFrame.Dispose()
            gCover = m_Cover.CreateGraphics
            PenBlack = New Pen(Color.Black)
            gCover.DrawRectangle(PenBlack, dxFrame, dyFrame, Math.Abs(e.X - m_MouseStart.X), Math.Abs(e.Y - m_MouseStart.Y))
            gCover.Dispose()
            PenBlack.Dispose()
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            Move(m_MouseStart.X - e.X, m_MouseStart.Y - e.Y)
            ' The start point moves with each event, so every MouseMove pans only by the step
            ' since the last one.
            m_MouseStart.X = e.X
            m_MouseStart.Y = e.Y
        ElseIf _Enabled Then
            If _CurrentViewClickObject IsNot Nothing Then
                ' Still over the same object, so the highlight stays and nothing is redrawn.
                ' Leaving it invalidates the control to erase the old highlight.
                If _CurrentViewClickObject.CheckClick(e) Then
                    Exit Sub
                Else
                    m_Cover.Invalidate()
                End If
            End If
            ' The first object under the pointer gets the hand cursor and its highlight is drawn
            ' directly on the control.
            For i = 0 To _ClickObjectList.Count - 1
                If _ClickObjectList(i).CheckClick(e) Then
                    m_Cover.Cursor = Cursors.Hand
                    _CurrentViewClickObject = _ClickObjectList(i)
                    g = m_Cover.CreateGraphics
                    _CurrentViewClickObject.ShowMouseHover(g)
                    g.Dispose()
                    Exit Sub
                End If
            Next
            If _CurrentViewClickObject IsNot Nothing Then
                m_Cover.Cursor = Cursors.Default
                _CurrentViewClickObject = Nothing
            End If
        End If
    End Sub

    Private Sub m_Cover_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Cover.MouseUp
        If m_ZoomRectangle Then
            ' Clears the rubber band and the zoom mode first. The corners are then passed as
            ' lower-left and upper-right, as ZoomFenster expects, whatever the drag direction.
            ZoomWindow = False
            ZoomFenster(Math.Min(m_MouseStart.X, e.X), Math.Max(m_MouseStart.Y, e.Y), Math.Max(m_MouseStart.X, e.X), Math.Min(m_MouseStart.Y, e.Y))
        End If
    End Sub

    Private Sub m_Cover_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles m_Cover.Paint
        If m_UnderCover IsNot Nothing Then e.Graphics.DrawImage(m_UnderCover, 0, 0, New Rectangle(0, 0, m_Cover.Width, m_Cover.Height), GraphicsUnit.Pixel)
    End Sub

    Private Sub m_Cover_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Cover.Resize
        ' At zoom 1 the layout is redone from scratch at origin 0,0. Otherwise the zoom is
        ' recomputed from the current view so m_GlobalScale stays the same at the new size, the
        ' base is moved so the centre mM0_graf stays put, and the drawing is redrawn.
        If Math.Abs(m_ZoomValue - 1) < 0.0001 Then
            Size(0, 0, m_Cover.Width, m_Cover.Height, True)
        Else
            m_Width = m_Cover.Width
            m_Height = m_Cover.Height
            ' SetScale uses the smaller of the two axis fits. Keeping the same scale therefore
            ' needs the larger of the two zoom candidates.
            m_ZoomValue = Math.Max(m_GlobalScale * (_CurrentView.Max.X - _CurrentView.Min.X) / (m_Width - 2 * _CurrentView.Margin.X), m_GlobalScale * (_CurrentView.Max.Y - _CurrentView.Min.Y) / (m_Height - 2 * _CurrentView.Margin.Y))
            m_Base.X = CSng(mM0_graf.X - m_Width / 2 * m_ZoomValue)
            m_Base.Y = CSng(mM0_graf.Y - m_Height / 2 * m_ZoomValue)
            SetScale()
            RaiseEvent Change()
        End If
    End Sub

    Private Sub m_Cover_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Cover.MouseWheel
        ' A delta of zero counts as zoom in; each notch zooms by 0.25 toward the pointer.
        Select Case e.Delta
            Case Is >= 0
                ZoomCenter(0.25, e, 0, 0)
            Case Is < 0
                ZoomCenter(-0.25, e, 0, 0)
        End Select
    End Sub

    Private Sub m_Cover_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_Cover.KeyDown
        ' KeyData includes modifier keys, so Shift or Ctrl with these keys matches no case. Add
        ' and Subtract are the keypad plus and minus keys.
        Select Case e.KeyData
            Case Keys.Escape
                Escape()
            Case Keys.F2
                ZoomAll()
            Case Keys.Add '+ Key = +25%
                ZoomPlus()
            Case Keys.Subtract '- Key = -25%
                ZoomMinus()
        End Select
    End Sub

End Class
