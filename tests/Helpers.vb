''' <summary>
''' A picture box whose key and mouse events a test raises as a user's keys and mouse would.
''' </summary>
Public Class TestBox
    Inherits PictureBox

    Public Sub PressKey(ByVal Key As Keys)
        OnKeyDown(New KeyEventArgs(Key))
    End Sub

    Public Sub MouseDownAt(ByVal Button As MouseButtons, ByVal X As Single, ByVal Y As Single)
        OnMouseDown(New MouseEventArgs(Button, 1, CInt(X), CInt(Y), 0))
    End Sub

    Public Sub MouseMoveTo(ByVal Button As MouseButtons, ByVal X As Single, ByVal Y As Single)
        OnMouseMove(New MouseEventArgs(Button, 0, CInt(X), CInt(Y), 0))
    End Sub

    Public Sub MouseUpAt(ByVal Button As MouseButtons, ByVal X As Single, ByVal Y As Single)
        OnMouseUp(New MouseEventArgs(Button, 1, CInt(X), CInt(Y), 0))
    End Sub

    Public Sub PaintNow()
        Using G As Graphics = CreateGraphics()
            OnPaint(New PaintEventArgs(G, ClientRectangle))
        End Using
    End Sub

    Public Sub Wheel(ByVal X As Integer, ByVal Y As Integer, ByVal Delta As Integer)
        OnMouseWheel(New MouseEventArgs(MouseButtons.None, 0, X, Y, Delta))
    End Sub
End Class

''' <summary>
''' The caller's side: a picture box with its off-screen bitmap, a viewport on both and a picture.
''' </summary>
Public Class Scene
    Public Box As New TestBox
    Public Bmp As Bitmap
    Public VP As New vp_Viewport
    Public Pic As vp_Picture

    Public Sub New(Optional ByVal Width As Integer = 200, Optional ByVal Height As Integer = 200)
        Box.Size = New Size(Width, Height)
        Bmp = New Bitmap(Width, Height)
        VP.SetPictureControls(Box, Bmp)
        Pic = New vp_Picture(VP)
    End Sub

    ''' <summary>Fits the extents into the box and redraws, as the caller does after adding.</summary>
    Public Sub Show()
        Pic.Size(0, 0, Box.Width, Box.Height, True)
    End Sub

    ''' <summary>Pixels per model unit, read through X_phys.</summary>
    Public Function Scale() As Double
        Return 1 / (VP.X_phys(1) - VP.X_phys(0))
    End Function

    ''' <summary>Where the model point is drawn.</summary>
    Public Function Screen(ByVal X As Double, ByVal Y As Double) As PointF
        Dim P As New vp_Point(X, Y)
        VP.TransformPoint(P)
        Return New PointF(P.XDraw, P.YDraw)
    End Function

    Public Function Ink(ByVal X As Single, ByVal Y As Single, Optional ByVal Radius As Integer = 1) As Boolean
        Return HasInk(Bmp, CInt(X), CInt(Y), Radius)
    End Function
End Class

Public Module Helpers
    ''' <summary>True when a pixel within Radius of (X, Y) is not white.</summary>
    Public Function HasInk(ByVal Bmp As Bitmap, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Radius As Integer = 0) As Boolean
        For i As Integer = Math.Max(0, X - Radius) To Math.Min(Bmp.Width - 1, X + Radius)
            For j As Integer = Math.Max(0, Y - Radius) To Math.Min(Bmp.Height - 1, Y + Radius)
                If Bmp.GetPixel(i, j).ToArgb <> Color.White.ToArgb Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>The smallest rectangle holding every pixel that is not white.</summary>
    Public Function InkBounds(ByVal Bmp As Bitmap) As Rectangle
        Dim R As Rectangle = Rectangle.Empty
        For i As Integer = 0 To Bmp.Width - 1
            For j As Integer = 0 To Bmp.Height - 1
                If Bmp.GetPixel(i, j).ToArgb <> Color.White.ToArgb Then
                    R = If(R.IsEmpty, New Rectangle(i, j, 1, 1), Rectangle.Union(R, New Rectangle(i, j, 1, 1)))
                End If
            Next
        Next
        Return R
    End Function

    ''' <summary>A DXF file as its group code and value pairs, trimmed.</summary>
    Public Function DxfPairs(ByVal FileName As String) As List(Of String())
        Dim Lines() As String = IO.File.ReadAllLines(FileName)
        Dim Pairs As New List(Of String())
        For i As Integer = 0 To Lines.Length - 2 Step 2
            Pairs.Add(New String() {Lines(i).Trim, Lines(i + 1).Trim})
        Next
        Return Pairs
    End Function

    ''' <summary>The entities of a DXF file, each with its type under group code "0".</summary>
    Public Function DxfEntities(ByVal FileName As String) As List(Of Dictionary(Of String, String))
        Dim Entities As New List(Of Dictionary(Of String, String))
        Dim Inside As Boolean = False
        For Each Pair As String() In DxfPairs(FileName)
            If Pair(0) = "2" And Pair(1) = "ENTITIES" Then
                Inside = True
            ElseIf Inside And Pair(0) = "0" Then
                If Pair(1) = "ENDSEC" Then Exit For
                Entities.Add(New Dictionary(Of String, String) From {{"0", Pair(1)}})
            ElseIf Inside Then
                Entities(Entities.Count - 1)(Pair(0)) = Pair(1)
            End If
        Next
        Return Entities
    End Function

    ''' <summary>Writes the picture as DXF to a temporary file and reads its entities back.</summary>
    Public Function ExportDxf(ByVal Pic As vp_Picture) As List(Of Dictionary(Of String, String))
        Dim FileName As String = IO.Path.GetTempFileName()
        Pic.DXF(FileName)
        Return DxfEntities(FileName)
    End Function

    ''' <summary>The texts of all TEXT entities.</summary>
    Public Function Texts(ByVal Entities As List(Of Dictionary(Of String, String))) As List(Of String)
        Return Entities.Where(Function(E) E("0") = "TEXT").Select(Function(E) E("1")).ToList()
    End Function

    Public Function Num(ByVal Value As String) As Double
        Return Double.Parse(Value, Globalization.CultureInfo.InvariantCulture)
    End Function
End Module

''' <summary>The caller's click handler: records each ID it is handed.</summary>
Public Class ClickRecorder
    Implements IViewClickHandle
    Public IDs As New List(Of String)

    Public Sub DoHandle(ByVal ID As String) Implements IViewClickHandle.DoHandle
        IDs.Add(ID)
    End Sub
End Class
