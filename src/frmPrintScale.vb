''' <summary>
''' Dialog for choosing page orientation, print scale and black-and-white output for a picture.
''' Display stores the picture and printer, computes the page-frame scale, sets the radio buttons
''' from the printer's orientation and shows the form modally. Changing orientation resets the
''' margins and recomputes the scale; OK writes the scale and colour choice back into the viewport.
''' </summary>
Public Class frmPrintScale
    Inherits System.Windows.Forms.Form

    Private m_Printer As HDFrame.Print_PHYSICAL
    Dim m_Grafik As vp_Picture

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Use this rather than ShowDialog directly, because every handler reads the m_Grafik and
    ''' m_Printer fields set here.
    ''' </summary>
    Public Overloads Function Display(ByRef Grafik As vp_Picture, _
                                      ByRef Printer As HDFrame.Print_PHYSICAL) _
                    As System.Windows.Forms.DialogResult

        m_Grafik = Grafik
        m_Printer = Printer

        m_Grafik.Viewport.GetPrintScale_PageFrame(m_Printer)
        ' If this changes a button's state, its CheckedChanged handler resets the margins and the
        ' scale.
        Me.RB_HF.Checked = Not m_Printer.PrintDocument.DefaultPageSettings.Landscape
        Me.RB_QF.Checked = Not Me.RB_HF.Checked

        Return Me.ShowDialog()
    End Function

    Private Sub frmPrintScale_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Load runs inside ShowDialog, after Display has recomputed PrintScale.
        Me.NUD_Scale.Value = m_Grafik.Viewport.PrintScale

    End Sub

    Private Sub Btn_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_ok.Click

        m_Grafik.Viewport.ColorBlackWhite = cbox_blackwhite.Checked

        m_Grafik.Viewport.PrintScale = Me.NUD_Scale.Value

    End Sub

    Private Sub RB_HF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_HF.CheckedChanged

        If RB_HF.Checked Then
            m_Printer.PrintDocument.DefaultPageSettings.Landscape = False
            m_Printer.SetMarginBounds(m_Printer.PrintDocument, 30, 10, 5, 15)
            m_Grafik.Viewport.GetPrintScale_PageFrame(m_Printer)
            NUD_Scale.Value = m_Grafik.Viewport.PrintScale
        End If
    End Sub

    Private Sub RB_QF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_QF.CheckedChanged

        If RB_QF.Checked Then
            m_Printer.PrintDocument.DefaultPageSettings.Landscape = True
            ' Landscape margins are the portrait set rearranged: 30,10,5,15 becomes 10,30,15,5.
            m_Printer.SetMarginBounds(m_Printer.PrintDocument, 10, 30, 15, 5)
            m_Grafik.Viewport.GetPrintScale_PageFrame(m_Printer)
            NUD_Scale.Value = m_Grafik.Viewport.PrintScale
        End If
    End Sub
End Class
