<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBestand
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblBestand1 = New System.Windows.Forms.Label()
        Me.txtBestand1 = New System.Windows.Forms.TextBox()
        Me.btnBestand1 = New System.Windows.Forms.Button()
        Me.lblBestand2 = New System.Windows.Forms.Label()
        Me.txtBestand2 = New System.Windows.Forms.TextBox()
        Me.btnBestand2 = New System.Windows.Forms.Button()
        Me.lblProduktSchluessel = New System.Windows.Forms.Label()
        Me.txtProduktSchluessel = New System.Windows.Forms.TextBox()
        Me.btnProduktSchluessel = New System.Windows.Forms.Button()
        Me.cboArt = New System.Windows.Forms.ComboBox()
        Me.chkBarwert = New System.Windows.Forms.CheckBox()
        Me.rbProdukt = New System.Windows.Forms.RadioButton()
        Me.rbPerson = New System.Windows.Forms.RadioButton()
        Me.btnBerechnen = New System.Windows.Forms.Button()
        Me.lblDebug = New System.Windows.Forms.Label()
        Me.grdErgebnis = New System.Windows.Forms.DataGridView()
        Me.colBezeichnung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProzent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVorjahr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAktuell = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDifferenz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusStripInfo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStripDatenbank = New System.Windows.Forms.ToolStripStatusLabel()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        CType(Me.grdErgebnis, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblBestand1
        '
        Me.lblBestand1.AutoSize = True
        Me.lblBestand1.Location = New System.Drawing.Point(12, 15)
        Me.lblBestand1.Name = "lblBestand1"
        Me.lblBestand1.Text = "Bestand Vorjahr"
        '
        'txtBestand1
        '
        Me.txtBestand1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBestand1.Location = New System.Drawing.Point(130, 12)
        Me.txtBestand1.Name = "txtBestand1"
        Me.txtBestand1.Size = New System.Drawing.Size(600, 20)
        '
        'btnBestand1
        '
        Me.btnBestand1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBestand1.Location = New System.Drawing.Point(740, 10)
        Me.btnBestand1.Name = "btnBestand1"
        Me.btnBestand1.Size = New System.Drawing.Size(32, 23)
        Me.btnBestand1.Text = "..."
        '
        'lblBestand2
        '
        Me.lblBestand2.AutoSize = True
        Me.lblBestand2.Location = New System.Drawing.Point(12, 44)
        Me.lblBestand2.Name = "lblBestand2"
        Me.lblBestand2.Text = "Bestand aktuell"
        '
        'txtBestand2
        '
        Me.txtBestand2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBestand2.Location = New System.Drawing.Point(130, 41)
        Me.txtBestand2.Name = "txtBestand2"
        Me.txtBestand2.Size = New System.Drawing.Size(600, 20)
        '
        'btnBestand2
        '
        Me.btnBestand2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBestand2.Location = New System.Drawing.Point(740, 39)
        Me.btnBestand2.Name = "btnBestand2"
        Me.btnBestand2.Size = New System.Drawing.Size(32, 23)
        Me.btnBestand2.Text = "..."
        '
        'lblProduktSchluessel
        '
        Me.lblProduktSchluessel.AutoSize = True
        Me.lblProduktSchluessel.Location = New System.Drawing.Point(12, 73)
        Me.lblProduktSchluessel.Name = "lblProduktSchluessel"
        Me.lblProduktSchluessel.Text = "Produktschlüssel"
        '
        'txtProduktSchluessel
        '
        Me.txtProduktSchluessel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProduktSchluessel.Location = New System.Drawing.Point(130, 70)
        Me.txtProduktSchluessel.Name = "txtProduktSchluessel"
        Me.txtProduktSchluessel.Size = New System.Drawing.Size(600, 20)
        '
        'btnProduktSchluessel
        '
        Me.btnProduktSchluessel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnProduktSchluessel.Location = New System.Drawing.Point(740, 68)
        Me.btnProduktSchluessel.Name = "btnProduktSchluessel"
        Me.btnProduktSchluessel.Size = New System.Drawing.Size(32, 23)
        Me.btnProduktSchluessel.Text = "..."
        '
        'cboArt
        '
        Me.cboArt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboArt.Items.AddRange(New Object() {prText, beihilfeText})
        Me.cboArt.Location = New System.Drawing.Point(130, 100)
        Me.cboArt.Name = "cboArt"
        Me.cboArt.Size = New System.Drawing.Size(200, 21)
        '
        'chkBarwert
        '
        Me.chkBarwert.AutoSize = True
        Me.chkBarwert.Location = New System.Drawing.Point(350, 102)
        Me.chkBarwert.Name = "chkBarwert"
        Me.chkBarwert.Text = "Barwert"
        '
        'rbProdukt
        '
        Me.rbProdukt.AutoSize = True
        Me.rbProdukt.Location = New System.Drawing.Point(130, 130)
        Me.rbProdukt.Name = "rbProdukt"
        Me.rbProdukt.Text = "Verteilung nach Produkt"
        '
        'rbPerson
        '
        Me.rbPerson.AutoSize = True
        Me.rbPerson.Location = New System.Drawing.Point(330, 130)
        Me.rbPerson.Name = "rbPerson"
        Me.rbPerson.Text = "Verteilung nach Person"
        '
        'btnBerechnen
        '
        Me.btnBerechnen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBerechnen.Location = New System.Drawing.Point(652, 126)
        Me.btnBerechnen.Name = "btnBerechnen"
        Me.btnBerechnen.Size = New System.Drawing.Size(120, 25)
        Me.btnBerechnen.Text = "Berechnen"
        '
        'lblDebug
        '
        Me.lblDebug.AutoSize = True
        Me.lblDebug.ForeColor = System.Drawing.Color.Red
        Me.lblDebug.Location = New System.Drawing.Point(450, 104)
        Me.lblDebug.Name = "lblDebug"
        Me.lblDebug.Visible = False
        '
        'grdErgebnis
        '
        Me.grdErgebnis.AllowUserToAddRows = False
        Me.grdErgebnis.AllowUserToDeleteRows = False
        Me.grdErgebnis.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdErgebnis.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colBezeichnung, Me.colProzent, Me.colVorjahr, Me.colAktuell, Me.colDifferenz})
        Me.grdErgebnis.Location = New System.Drawing.Point(12, 160)
        Me.grdErgebnis.Name = "grdErgebnis"
        Me.grdErgebnis.ReadOnly = True
        Me.grdErgebnis.Size = New System.Drawing.Size(760, 370)
        '
        'colBezeichnung
        '
        Me.colBezeichnung.HeaderText = "Bezeichnung"
        Me.colBezeichnung.Name = "colBezeichnung"
        Me.colBezeichnung.Width = 280
        '
        'colProzent
        '
        Me.colProzent.HeaderText = "Prozent"
        Me.colProzent.Name = "colProzent"
        Me.colProzent.Width = 70
        '
        'colVorjahr
        '
        Me.colVorjahr.DefaultCellStyle.Format = "N2"
        Me.colVorjahr.HeaderText = "Vorjahr"
        Me.colVorjahr.Name = "colVorjahr"
        Me.colVorjahr.Width = 120
        '
        'colAktuell
        '
        Me.colAktuell.DefaultCellStyle.Format = "N2"
        Me.colAktuell.HeaderText = "Aktuell"
        Me.colAktuell.Name = "colAktuell"
        Me.colAktuell.Width = 120
        '
        'colDifferenz
        '
        Me.colDifferenz.DefaultCellStyle.Format = "N2"
        Me.colDifferenz.HeaderText = "Differenz"
        Me.colDifferenz.Name = "colDifferenz"
        Me.colDifferenz.Width = 120
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusStripInfo, Me.StatusStripDatenbank})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 539)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(784, 22)
        '
        'StatusStripInfo
        '
        Me.StatusStripInfo.Name = "StatusStripInfo"
        Me.StatusStripInfo.Spring = True
        Me.StatusStripInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusStripDatenbank
        '
        Me.StatusStripDatenbank.Name = "StatusStripDatenbank"
        '
        'frmBestand
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.lblBestand1)
        Me.Controls.Add(Me.txtBestand1)
        Me.Controls.Add(Me.btnBestand1)
        Me.Controls.Add(Me.lblBestand2)
        Me.Controls.Add(Me.txtBestand2)
        Me.Controls.Add(Me.btnBestand2)
        Me.Controls.Add(Me.lblProduktSchluessel)
        Me.Controls.Add(Me.txtProduktSchluessel)
        Me.Controls.Add(Me.btnProduktSchluessel)
        Me.Controls.Add(Me.cboArt)
        Me.Controls.Add(Me.chkBarwert)
        Me.Controls.Add(Me.rbProdukt)
        Me.Controls.Add(Me.rbPerson)
        Me.Controls.Add(Me.btnBerechnen)
        Me.Controls.Add(Me.lblDebug)
        Me.Controls.Add(Me.grdErgebnis)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "frmBestand"
        CType(Me.grdErgebnis, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblBestand1 As System.Windows.Forms.Label
    Friend WithEvents txtBestand1 As System.Windows.Forms.TextBox
    Friend WithEvents btnBestand1 As System.Windows.Forms.Button
    Friend WithEvents lblBestand2 As System.Windows.Forms.Label
    Friend WithEvents txtBestand2 As System.Windows.Forms.TextBox
    Friend WithEvents btnBestand2 As System.Windows.Forms.Button
    Friend WithEvents lblProduktSchluessel As System.Windows.Forms.Label
    Friend WithEvents txtProduktSchluessel As System.Windows.Forms.TextBox
    Friend WithEvents btnProduktSchluessel As System.Windows.Forms.Button
    Friend WithEvents cboArt As System.Windows.Forms.ComboBox
    Friend WithEvents chkBarwert As System.Windows.Forms.CheckBox
    Friend WithEvents rbProdukt As System.Windows.Forms.RadioButton
    Friend WithEvents rbPerson As System.Windows.Forms.RadioButton
    Friend WithEvents btnBerechnen As System.Windows.Forms.Button
    Friend WithEvents lblDebug As System.Windows.Forms.Label
    Friend WithEvents grdErgebnis As System.Windows.Forms.DataGridView
    Friend WithEvents colBezeichnung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProzent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colVorjahr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAktuell As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDifferenz As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusStripInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStripDatenbank As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
