Partial Class frmPrintScale
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Btn_ok As System.Windows.Forms.Button
    Friend WithEvents Btn_Cancel As System.Windows.Forms.Button
    Friend WithEvents cbox_blackwhite As System.Windows.Forms.CheckBox
    Friend WithEvents Pbox_HF As System.Windows.Forms.PictureBox
    Friend WithEvents PBox_QF As System.Windows.Forms.PictureBox
    Friend WithEvents RB_HF As System.Windows.Forms.RadioButton
    Friend WithEvents RB_QF As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_Scale As System.Windows.Forms.Label
    Friend WithEvents lbl_1 As System.Windows.Forms.Label
    Friend WithEvents NUD_Scale As System.Windows.Forms.NumericUpDown

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPrintScale))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.NUD_Scale = New System.Windows.Forms.NumericUpDown
        Me.lbl_1 = New System.Windows.Forms.Label
        Me.lbl_Scale = New System.Windows.Forms.Label
        Me.RB_QF = New System.Windows.Forms.RadioButton
        Me.RB_HF = New System.Windows.Forms.RadioButton
        Me.PBox_QF = New System.Windows.Forms.PictureBox
        Me.Pbox_HF = New System.Windows.Forms.PictureBox
        Me.cbox_blackwhite = New System.Windows.Forms.CheckBox
        Me.Btn_ok = New System.Windows.Forms.Button
        Me.Btn_Cancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        CType(Me.NUD_Scale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.NUD_Scale)
        Me.GroupBox1.Controls.Add(Me.lbl_1)
        Me.GroupBox1.Controls.Add(Me.lbl_Scale)
        Me.GroupBox1.Controls.Add(Me.RB_QF)
        Me.GroupBox1.Controls.Add(Me.RB_HF)
        Me.GroupBox1.Controls.Add(Me.PBox_QF)
        Me.GroupBox1.Controls.Add(Me.Pbox_HF)
        Me.GroupBox1.Controls.Add(Me.cbox_blackwhite)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(248, 200)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'NUD_Scale
        '
        Me.NUD_Scale.Location = New System.Drawing.Point(129, 154)
        Me.NUD_Scale.Maximum = New Decimal(New Integer() {10000000, 0, 0, 0})
        Me.NUD_Scale.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NUD_Scale.Name = "NUD_Scale"
        Me.NUD_Scale.Size = New System.Drawing.Size(72, 20)
        Me.NUD_Scale.TabIndex = 8
        Me.NUD_Scale.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lbl_1
        '
        Me.lbl_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_1.Location = New System.Drawing.Point(97, 156)
        Me.lbl_1.Name = "lbl_1"
        Me.lbl_1.Size = New System.Drawing.Size(24, 16)
        Me.lbl_1.TabIndex = 6
        Me.lbl_1.Text = "1 :"
        '
        'lbl_Scale
        '
        Me.lbl_Scale.Location = New System.Drawing.Point(25, 156)
        Me.lbl_Scale.Name = "lbl_Scale"
        Me.lbl_Scale.Size = New System.Drawing.Size(56, 16)
        Me.lbl_Scale.TabIndex = 5
        Me.lbl_Scale.Text = "Maßstab :"
        '
        'RB_QF
        '
        Me.RB_QF.Location = New System.Drawing.Point(73, 104)
        Me.RB_QF.Name = "RB_QF"
        Me.RB_QF.TabIndex = 4
        Me.RB_QF.Text = "Querformat"
        '
        'RB_HF
        '
        Me.RB_HF.Location = New System.Drawing.Point(73, 64)
        Me.RB_HF.Name = "RB_HF"
        Me.RB_HF.TabIndex = 3
        Me.RB_HF.Text = "Hochformat"
        '
        'PBox_QF
        '
        Me.PBox_QF.Image = CType(resources.GetObject("PBox_QF.Image"), System.Drawing.Image)
        Me.PBox_QF.Location = New System.Drawing.Point(25, 103)
        Me.PBox_QF.Name = "PBox_QF"
        Me.PBox_QF.Size = New System.Drawing.Size(32, 32)
        Me.PBox_QF.TabIndex = 2
        Me.PBox_QF.TabStop = False
        '
        'Pbox_HF
        '
        Me.Pbox_HF.Image = CType(resources.GetObject("Pbox_HF.Image"), System.Drawing.Image)
        Me.Pbox_HF.Location = New System.Drawing.Point(25, 59)
        Me.Pbox_HF.Name = "Pbox_HF"
        Me.Pbox_HF.Size = New System.Drawing.Size(32, 32)
        Me.Pbox_HF.TabIndex = 1
        Me.Pbox_HF.TabStop = False
        '
        'cbox_blackwhite
        '
        Me.cbox_blackwhite.Location = New System.Drawing.Point(25, 23)
        Me.cbox_blackwhite.Name = "cbox_blackwhite"
        Me.cbox_blackwhite.Size = New System.Drawing.Size(200, 24)
        Me.cbox_blackwhite.TabIndex = 0
        Me.cbox_blackwhite.Text = "Alle Farben in Schwarz ausgeben"
        '
        'Btn_ok
        '
        Me.Btn_ok.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Btn_ok.Location = New System.Drawing.Point(25, 219)
        Me.Btn_ok.Name = "Btn_ok"
        Me.Btn_ok.Size = New System.Drawing.Size(88, 25)
        Me.Btn_ok.TabIndex = 1
        Me.Btn_ok.Text = "OK"
        '
        'Btn_Cancel
        '
        Me.Btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Btn_Cancel.Location = New System.Drawing.Point(153, 219)
        Me.Btn_Cancel.Name = "Btn_Cancel"
        Me.Btn_Cancel.Size = New System.Drawing.Size(88, 25)
        Me.Btn_Cancel.TabIndex = 2
        Me.Btn_Cancel.Text = "Abbrechen"
        '
        'frmPrintScale
        '
        Me.AcceptButton = Me.Btn_ok
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.Btn_Cancel
        Me.ClientSize = New System.Drawing.Size(266, 258)
        Me.Controls.Add(Me.Btn_Cancel)
        Me.Controls.Add(Me.Btn_ok)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmPrintScale"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmPrintScale"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.NUD_Scale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
