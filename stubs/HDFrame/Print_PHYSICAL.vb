''' <summary>
''' Stand-in for HDFrame's Print_PHYSICAL, an outside framework that can't be had: a print document
''' and its printable area in millimetres.
''' </summary>
Public Class Print_PHYSICAL
    Private mPrintDocument As New PrintDocument
    Private mMarginBounds As RectangleF

    Public ReadOnly Property PrintDocument() As PrintDocument
        Get
            Return mPrintDocument
        End Get
    End Property

    ''' <summary>
    ''' Empty until SetMarginBounds has run.
    ''' </summary>
    Public ReadOnly Property MarginBounds() As RectangleF
        Get
            Return mMarginBounds
        End Get
    End Property

    ''' <summary>
    ''' The page of the document's default settings, turned when Landscape, less the margins; all in
    ''' millimetres. The paper size is given in hundredths of an inch.
    ''' </summary>
    Public Sub SetMarginBounds(ByVal Document As PrintDocument, ByVal Left As Single, ByVal Right As Single, _
                               ByVal Top As Single, ByVal Bottom As Single)
        Dim Settings As PageSettings = Document.DefaultPageSettings
        Dim Width As Single = Settings.PaperSize.Width * 0.254F
        Dim Height As Single = Settings.PaperSize.Height * 0.254F
        If Settings.Landscape Then
            Dim Swap As Single = Width
            Width = Height
            Height = Swap
        End If
        mMarginBounds = New RectangleF(Left, Top, Width - Left - Right, Height - Top - Bottom)
    End Sub
End Class
