' Holds a list of drawable objects tied to one viewport and forwards drawing, printing, DXF export
' and geometric changes to them in list order. Each added object is given this picture's viewport.
' The viewport's Change event triggers a full repaint into its UnderCover bitmap followed by a
' refresh of Cover. Reset restores the viewport, resets every object and then takes the bounds
' from the viewport's extents.
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Drawing

<Serializable()> _
Public NotInheritable Class vp_Picture
    Inherits vp_GraphicBasisClass
    ''' <summary>
    ''' Declared WithEvents so that mViewPort_Change handles its Change event.
    ''' </summary>
    Private WithEvents mViewPort As vp_Viewport
    Private m_ObjList As New GraphicCollection
    ''' <summary>
    ''' Colour used to clear the back buffer before each repaint.
    ''' </summary>
    Private m_BackColor As System.Drawing.Color = Color.White
    '___________________________________________________________________________________
    Public Property BackColor() As Color
        Get
            Return m_BackColor
        End Get
        Set(ByVal BackgroundColor As Color)
            m_BackColor = BackgroundColor
        End Set
    End Property
    '___________________________________________________________________________________
    Public ReadOnly Property Count() As Integer
        Get
            Return m_ObjList.Count
        End Get
    End Property
    '_______________________________________________________________________________________
    Public Sub New(ByRef _Viewport As vp_Viewport)
        MyBase.New(_Viewport)
        mViewPort = _Viewport
        ' Collection Clear neccessary 
        m_ObjList.Clear()
    End Sub
    '_______________________________________________________________________________________
    Public Sub Add(ByVal ViewObj As vp_ViewBase)
        ' Objects are bound to this picture's viewport on insertion, whatever viewport they were
        ' created with.
        ViewObj.Viewport = mViewPort
        m_ObjList.Add(ViewObj)
    End Sub
    '_______________________________________________________________________________________
    Public Overrides Sub Clear()
        ' Empties the list and clears the viewport, refreshing it only when a Cover control is
        ' attached.
        m_ObjList.ClearList()
        mViewPort.Clear()
        If mViewPort.Cover IsNot Nothing Then mViewPort.Refresh()
    End Sub
    '_______________________________________________________________________________________
    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)
        ' Hidden objects are skipped; later objects paint over earlier ones.
        Dim lP As Integer
        For lP = 0 To m_ObjList.Count - 1
            If m_ObjList.Item(lP).Visible Then
                m_ObjList.Item(lP).Draw(objG)
            End If
        Next
    End Sub
    '_____GDI Printer______________________________________________________________________
    Public Sub Print(ByRef Printer As HDFrame.Print_PHYSICAL, ByRef objG As System.Drawing.Graphics)
        ' Switches to millimetres and saves the visible clip in those units. The drawing is then
        ' clipped to the printer's margins between StartDoc and EndDoc, and the saved clip is put
        ' back.
        objG.PageUnit = GraphicsUnit.Millimeter
        objG.PageScale = 1
        Dim RectF1 As System.Drawing.RectangleF = objG.VisibleClipBounds
        objG.SetClip(Printer.MarginBounds)
        mViewPort.StartDoc(Printer)
        Draw(objG)
        mViewPort.EndDoc()
        objG.SetClip(RectF1)
    End Sub
    '_____nur GDI__________________________________________________________________________
    Public Sub Print(ByRef objG As System.Drawing.Graphics)
        mViewPort.StartDoc()
        Draw(objG)
        mViewPort.EndDoc()
    End Sub
    '_____DXF______________________________________________________________________________
    Public Sub DXF(ByVal FileName As String)
        Dim lP As Integer
        ' Writes every object, hidden ones included, between DXF_Start and DXF_Close. If DXF_Start
        ' returns False nothing is written and DXF_Close is not called.
        If clsDXF.Obj.DXF_Start(FileName, 1) Then
            clsDXF.Obj.DXF_Limiten(0, 0, 100, 100)
            clsDXF.Obj.DXF_Layer(mViewPort.DXFLayer)
            For lP = 0 To m_ObjList.Count - 1
                m_ObjList.Item(lP).DXF()
            Next lP
            clsDXF.Obj.DXF_Close()
        End If
    End Sub
    '_______________________________________________________________________________________
    Private Sub mViewPort_Change() Handles mViewPort.Change
        ' jedes mal nessesary wenn ein Bild geaendert wurde || verschoben 
        Dim objG1 As System.Drawing.Graphics
        ' Without an UnderCover bitmap nothing is drawn. The Graphics is disposed after the
        ' repaint, and Cover is refreshed only if present.
        If Viewport.UnderCover Is Nothing Then Exit Sub
        objG1 = System.Drawing.Graphics.FromImage(Viewport.UnderCover)
        objG1.Clear(m_BackColor)
        Draw(objG1)
        objG1.Dispose()
        If Viewport.Cover IsNot Nothing Then Viewport.Cover.Refresh()
    End Sub
    '_______________________________________________________________________________________
    Public Sub Size(ByVal BasisX As Single, ByVal BasisY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Refresh As Boolean)
        mViewPort.Size(BasisX, BasisY, Width, Height, Refresh)
    End Sub
    '_______________________________________________________________________________________
    Public Sub CopyToClipboard()
        mViewPort.CopyToClipboard()
    End Sub
    '_______________________________________________________________________________________
    Public Sub Save(ByVal FileName As String)
        ' GIF is the default format.
        Save(FileName, Imaging.ImageFormat.Gif)
    End Sub
    '_____________________________________________________________________
    Public Sub Save(ByVal FileName As String, ByVal ImageFormat As Imaging.ImageFormat)
        mViewPort.Save(FileName, ImageFormat)
    End Sub
    '_____________________________________________________________________
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double)
        Dim lLauf As Integer
        For lLauf = 0 To m_ObjList.Count - 1
            m_ObjList.Item(lLauf).Move(dx, dy)
        Next lLauf
    End Sub
    '_______________________________________________________________________________________
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        Dim lLauf As Integer
        For lLauf = 0 To m_ObjList.Count - 1
            m_ObjList.Item(lLauf).Drive(DrivePoint, Angle)
        Next lLauf
    End Sub
    '_______________________________________________________________________________________
    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        Dim lLauf As Integer
        For lLauf = 0 To m_ObjList.Count - 1
            m_ObjList.Item(lLauf).Mirror(BasisPoint, Angle)
        Next lLauf
    End Sub
    '_______________________________________________________________________________________
    Public Overrides Sub Reset()
        ' The viewport is reset first; SetMinMax then resets each object and takes the bounds.
        mViewPort.Reset()
        SetMinMax()
    End Sub
    '_______________________________________________________________________________________
    Protected Overrides Sub SetBounds()
        ' Bounds span the viewport's Min to Max rather than a union of the objects' own bounds.
        _Bounds.X = Viewport.Min.X
        _Bounds.Y = Viewport.Min.Y
        _Bounds.Width = Viewport.Max.X - Viewport.Min.X
        _Bounds.Height = Viewport.Max.Y - Viewport.Min.Y
    End Sub
    '_______________________________________________________________________________________
    Protected Overrides Sub SetMinMax()
        Dim lLauf As Integer
        ' Objects are reset before SetBounds reads the viewport extents.
        For lLauf = 0 To m_ObjList.Count - 1
            m_ObjList.Item(lLauf).Reset()
        Next lLauf
        SetBounds()
    End Sub
    '_______________________________________________________________________________________
End Class
