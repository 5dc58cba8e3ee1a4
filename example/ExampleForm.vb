''' <summary>
''' The caller's part only: a beam drawn into a picture box; a click on its dimension line writes the
''' line's ID to standard output.
''' </summary>
Public Class ExampleForm
    Inherits Form
    Implements IViewClickHandle

    ''' <summary>
    ''' Box and VP are created with the form, so the constructor can wire them together before
    ''' anything is drawn.
    ''' </summary>
    Private Box As New PictureBox
    Private VP As New vp_Viewport
    Private Pic As vp_Picture

    Public Sub New()
        Text = "ViewGraphic example"
        ClientSize = New Size(480, 320)
        Box.Size = ClientSize
        Controls.Add(Box)
        ' The bitmap takes the box's current size, so Box.Size has to be set before this call.
        VP.SetPictureControls(Box, New Bitmap(Box.Width, Box.Height))
        Pic = New vp_Picture(VP)

        Dim Beam As New vp_RectangleP(VP) : Pic.Add(Beam) : Beam.SetValue(0, 0, 3000, 300)
        Beam.FillColor = Color.LightGray
        Dim Load As New vp_LineLoad(VP) : Pic.Add(Load) : Load.SetValue(0, 300, 3000, 400, 0, "q", 5, 5)
        Dim Left As New vp_Circle(VP) : Pic.Add(Left) : Left.SetValue(0, -100, 100)
        Dim Right As New vp_Circle(VP) : Pic.Add(Right) : Right.SetValue(3000, -100, 100)
        Dim Name As New vp_Text(VP) : Pic.Add(Name) : Name.SetValue(1500, 100, "Beam")
        Name.HorizontalAlignment = StringAlignment.Center
        Dim Span As New vp_Dimensional_Line(VP) : Pic.Add(Span) : Span.SetValue(0, -200, 3000, -200, "Span")
        ' The string "Span A-B" is what DoHandle receives once ViewClickHandle points at this
        ' form.
        Span.AddClickList("Span A-B")

        VP.ViewClickHandle = Me
        VP.Enabled = True
        ' Reset gathers the extents of the objects just added. Size then gets the box's whole
        ' pixel area to fit them into.
        Pic.Reset()
        Pic.Size(0, 0, Box.Width, Box.Height, True)
    End Sub

    Public Sub DoHandle(ByVal ID As String) Implements IViewClickHandle.DoHandle
        Console.WriteLine("Clicked: " & ID)
    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for the clipboard and other OLE services.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub
End Class
