Imports System.Data.SqlClient, System.Data.OleDb, System.Math, System.Threading, System.Net
Imports System.IO.File, System.Text, System.Drawing.Printing
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

#Region " Vom Windows Form-Designer generierter Code "

    'HINWEIS: Der folgende Prozeduraufruf ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten kann mit dem Windows Form-Designer erfolgen.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    ''' <summary>
    ''' DialogResult is Cancel, so a click closes the form when it is shown with ShowDialog and
    ''' returns Cancel.
    ''' </summary>
    Public WithEvents btnBeenden As System.Windows.Forms.Button
    ''' <summary>
    ''' Shares its position with btnAbbrechen, which starts hidden.
    ''' </summary>
    Public WithEvents btnAufheben As System.Windows.Forms.Button
    ''' <summary>
    ''' Docked at (0,0) and sized 132x394, it fills pnlTisch as its framed "Tisch" background; it is
    ''' added to pnlTisch last, so it sits behind every other control in that panel.
    ''' </summary>
    Public WithEvents GroupBox3 As GroupBox
    ''' <summary>
    ''' Arial 3.75 at only 8x13 pixels, it stays barely visible, and TabIndex 0 makes it first in
    ''' the form's tab order.
    ''' </summary>
    Public WithEvents TextBox1 As TextBox
    ''' <summary>
    ''' Same position as btnPseudotische; both start hidden.
    ''' </summary>
    Public WithEvents btnZiffernblock As Button
    Public WithEvents btnPseudotische As Button
    Public WithEvents Label4 As Label
    Public WithEvents btnbelTischevor As Button
    Public WithEvents btnbelTischezurueck As Button
    ''' <summary>
    ''' Starts hidden and sits at almost the same place as lstbZimmerzuordnung, so at most one of
    ''' the two should be shown at a time.
    ''' </summary>
    Public WithEvents lstbPseudotische As ListBox
    Public WithEvents btnHauptraum As Button
    ''' <summary>
    ''' Shares its position with btnSgzu.
    ''' </summary>
    Public WithEvents btnZizuaufheben As Button
    Public WithEvents btnZizu As Button
    Public WithEvents lstbZimmerzuordnung As ListBox
    Public WithEvents btnSgzu As Button
    ''' <summary>
    ''' Not placed in Controls, so it draws nothing until printing is triggered from code.
    ''' </summary>
    Public WithEvents printScreen As PrintDocument
    Public WithEvents lblBedienerbel As Label
    Public WithEvents txtbAusgabe As TextBox
    Public WithEvents lblBonst As Label
    ''' <summary>
    ''' AutoSize with no initial text, so it takes up no width until text is assigned.
    ''' </summary>
    Private WithEvents lblUhrz As Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnErzeugen = New System.Windows.Forms.Button
        Me.btnVerschieben = New System.Windows.Forms.Button
        Me.btnBeenden = New System.Windows.Forms.Button
        Me.btnRunderButton = New System.Windows.Forms.Button
        Me.btnVeraendern = New System.Windows.Forms.Button
        Me.cmdAbbrechen = New System.Windows.Forms.Button
        Me.rbNormal = New System.Windows.Forms.RadioButton
        Me.rbFlach = New System.Windows.Forms.RadioButton
        Me.chkBezeichnung = New System.Windows.Forms.CheckBox
        Me.cmdLoeschen = New System.Windows.Forms.Button
        Me.btnFarbauswahl = New System.Windows.Forms.Button
        Me.lblAktuelleFarbe = New System.Windows.Forms.Label
        Me.lblZweiteFarbe = New System.Windows.Forms.Label
        Me.btnTischnummer = New System.Windows.Forms.Button
        Me.btnRaumloeschen = New System.Windows.Forms.Button
        Me.btnRaumanlegen = New System.Windows.Forms.Button
        Me.pnlRaum = New System.Windows.Forms.Panel
        Me.btnBitmapverschieben = New System.Windows.Forms.Button
        Me.btnBitmaploeschen = New System.Windows.Forms.Button
        Me.chkTextdrehen = New System.Windows.Forms.CheckBox
        Me.chkFett = New System.Windows.Forms.CheckBox
        Me.chkKursiv = New System.Windows.Forms.CheckBox
        Me.txtText = New System.Windows.Forms.TextBox
        Me.btnTextloeschen = New System.Windows.Forms.Button
        Me.btnTextverschieben = New System.Windows.Forms.Button
        Me.btnTextanlegen = New System.Windows.Forms.Button
        Me.btnRaumbeenden = New System.Windows.Forms.Button
        Me.btnBitmapveraendern = New System.Windows.Forms.Button
        Me.btnRAUMbenennen = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdoRaumeinstellung = New System.Windows.Forms.RadioButton
        Me.rdoBitmapeinstellung = New System.Windows.Forms.RadioButton
        Me.btnBitmapanlegen = New System.Windows.Forms.Button
        Me.btnAufheben = New System.Windows.Forms.Button
        Me.btnKommatische = New System.Windows.Forms.Button
        Me.lblBediener = New System.Windows.Forms.Label
        Me.pnlTisch = New System.Windows.Forms.Panel
        Me.txtWinkel = New System.Windows.Forms.TextBox
        Me.btnWinkel = New System.Windows.Forms.Button
        Me.txtLaenge = New System.Windows.Forms.TextBox
        Me.txtHoehe = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.btnTischgestaltung = New System.Windows.Forms.Button
        Me.btnRaumgestaltung = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.btnKartei = New System.Windows.Forms.Button
        Me.btnZimmer = New System.Windows.Forms.Button
        Me.btnChip = New System.Windows.Forms.Button
        Me.btnFunktionen = New System.Windows.Forms.Button
        Me.btnZiffernblock = New System.Windows.Forms.Button
        Me.btnPseudotische = New System.Windows.Forms.Button
        Me.btnAbbrechen = New System.Windows.Forms.Button
        Me.pnlNummernblock = New System.Windows.Forms.Panel
        Me.btnF = New System.Windows.Forms.Button
        Me.btnZ = New System.Windows.Forms.Button
        Me.btnK = New System.Windows.Forms.Button
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.btnbelTischez = New System.Windows.Forms.Button
        Me.btnbelTischev = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnTEloeschen = New System.Windows.Forms.Button
        Me.txtTischeingabealt = New System.Windows.Forms.TextBox
        Me.btnTE9 = New System.Windows.Forms.Button
        Me.btnTE8 = New System.Windows.Forms.Button
        Me.btnTE6 = New System.Windows.Forms.Button
        Me.btnTE5 = New System.Windows.Forms.Button
        Me.btnTE4 = New System.Windows.Forms.Button
        Me.btnTE3 = New System.Windows.Forms.Button
        Me.btnTE2 = New System.Windows.Forms.Button
        Me.btnTE1 = New System.Windows.Forms.Button
        Me.btnTEKomma = New System.Windows.Forms.Button
        Me.btnTE0 = New System.Windows.Forms.Button
        Me.btnTE7 = New System.Windows.Forms.Button
        Me.btnTEok = New System.Windows.Forms.Button
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.btnS = New System.Windows.Forms.Button
        Me.btnC = New System.Windows.Forms.Button
        Me.btnbelTischevor = New System.Windows.Forms.Button
        Me.btnbelTischezurueck = New System.Windows.Forms.Button
        Me.lstbPseudotische = New System.Windows.Forms.ListBox
        Me.btnHauptraum = New System.Windows.Forms.Button
        Me.btnZizuaufheben = New System.Windows.Forms.Button
        Me.btnZizu = New System.Windows.Forms.Button
        Me.lstbZimmerzuordnung = New System.Windows.Forms.ListBox
        Me.btnSgzu = New System.Windows.Forms.Button
        Me.printScreen = New System.Drawing.Printing.PrintDocument
        Me.btnScreenshot = New System.Windows.Forms.Button
        Me.lblBedienerbel = New System.Windows.Forms.Label
        Me.btnTENC = New System.Windows.Forms.Button
        Me.txtTischeingabe = New System.Windows.Forms.TextBox
        Me.btnTEN9 = New System.Windows.Forms.Button
        Me.btnTEN8 = New System.Windows.Forms.Button
        Me.btnTEN6 = New System.Windows.Forms.Button
        Me.btnTEN5 = New System.Windows.Forms.Button
        Me.btnTEN4 = New System.Windows.Forms.Button
        Me.btnTEN3 = New System.Windows.Forms.Button
        Me.btnTEN2 = New System.Windows.Forms.Button
        Me.btnTEN1 = New System.Windows.Forms.Button
        Me.btnTENK = New System.Windows.Forms.Button
        Me.btnTEN0 = New System.Windows.Forms.Button
        Me.btnTEN7 = New System.Windows.Forms.Button
        Me.btnTENOK = New System.Windows.Forms.Button
        Me.pnlTEeingabe = New System.Windows.Forms.Panel
        Me.txtbAusgabe = New System.Windows.Forms.TextBox
        Me.btnInfo = New System.Windows.Forms.Button
        Me.timerBelegteTische = New System.Windows.Forms.Timer(Me.components)
        Me.btnBonst = New System.Windows.Forms.Button
        Me.lblBonst = New System.Windows.Forms.Label
        Me.btnName = New System.Windows.Forms.Button
        Me.chkTiBedG = New System.Windows.Forms.CheckBox
        Me.tmTw = New System.Windows.Forms.Timer(Me.components)
        Me.lblUhrz = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlRaum.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pnlTisch.SuspendLayout()
        Me.pnlNummernblock.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.pnlTEeingabe.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnErzeugen
        '
        Me.btnErzeugen.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnErzeugen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnErzeugen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnErzeugen.Location = New System.Drawing.Point(14, 64)
        Me.btnErzeugen.Name = "btnErzeugen"
        Me.btnErzeugen.Size = New System.Drawing.Size(100, 25)
        Me.btnErzeugen.TabIndex = 13
        Me.btnErzeugen.Text = "eckiger Button"
        Me.btnErzeugen.UseVisualStyleBackColor = False
        '
        'btnVerschieben
        '
        Me.btnVerschieben.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVerschieben.ForeColor = System.Drawing.Color.Aqua
        Me.btnVerschieben.Location = New System.Drawing.Point(350, 336)
        Me.btnVerschieben.Name = "btnVerschieben"
        Me.btnVerschieben.Size = New System.Drawing.Size(94, 25)
        Me.btnVerschieben.TabIndex = 5
        Me.btnVerschieben.Text = "Verschieben"
        '
        'btnBeenden
        '
        Me.btnBeenden.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnBeenden.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBeenden.ForeColor = System.Drawing.Color.Gold
        Me.btnBeenden.Location = New System.Drawing.Point(515, 368)
        Me.btnBeenden.Name = "btnBeenden"
        Me.btnBeenden.Size = New System.Drawing.Size(127, 25)
        Me.btnBeenden.TabIndex = 12
        Me.btnBeenden.Text = "Beenden"
        '
        'btnRunderButton
        '
        Me.btnRunderButton.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnRunderButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRunderButton.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnRunderButton.Location = New System.Drawing.Point(14, 96)
        Me.btnRunderButton.Name = "btnRunderButton"
        Me.btnRunderButton.Size = New System.Drawing.Size(100, 25)
        Me.btnRunderButton.TabIndex = 14
        Me.btnRunderButton.Text = "runder Button"
        Me.btnRunderButton.UseVisualStyleBackColor = False
        '
        'btnVeraendern
        '
        Me.btnVeraendern.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnVeraendern.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVeraendern.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnVeraendern.Location = New System.Drawing.Point(14, 296)
        Me.btnVeraendern.Name = "btnVeraendern"
        Me.btnVeraendern.Size = New System.Drawing.Size(100, 25)
        Me.btnVeraendern.TabIndex = 25
        Me.btnVeraendern.Text = "Verändern"
        Me.btnVeraendern.UseVisualStyleBackColor = False
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.cmdAbbrechen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAbbrechen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.cmdAbbrechen.Location = New System.Drawing.Point(14, 360)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.Size = New System.Drawing.Size(100, 25)
        Me.cmdAbbrechen.TabIndex = 27
        Me.cmdAbbrechen.Text = "Beenden"
        Me.cmdAbbrechen.UseVisualStyleBackColor = False
        '
        'rbNormal
        '
        Me.rbNormal.BackColor = System.Drawing.Color.CornflowerBlue
        Me.rbNormal.Checked = True
        Me.rbNormal.Enabled = False
        Me.rbNormal.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.rbNormal.ForeColor = System.Drawing.Color.Yellow
        Me.rbNormal.Location = New System.Drawing.Point(12, 126)
        Me.rbNormal.Name = "rbNormal"
        Me.rbNormal.Size = New System.Drawing.Size(112, 25)
        Me.rbNormal.TabIndex = 15
        Me.rbNormal.TabStop = True
        Me.rbNormal.Text = "normale Buttons"
        Me.rbNormal.UseVisualStyleBackColor = False
        '
        'rbFlach
        '
        Me.rbFlach.BackColor = System.Drawing.Color.CornflowerBlue
        Me.rbFlach.Enabled = False
        Me.rbFlach.ForeColor = System.Drawing.Color.Yellow
        Me.rbFlach.Location = New System.Drawing.Point(12, 149)
        Me.rbFlach.Name = "rbFlach"
        Me.rbFlach.Size = New System.Drawing.Size(112, 25)
        Me.rbFlach.TabIndex = 16
        Me.rbFlach.Text = "flache Buttons"
        Me.rbFlach.UseVisualStyleBackColor = False
        '
        'chkBezeichnung
        '
        Me.chkBezeichnung.BackColor = System.Drawing.Color.CornflowerBlue
        Me.chkBezeichnung.Enabled = False
        Me.chkBezeichnung.ForeColor = System.Drawing.Color.Yellow
        Me.chkBezeichnung.Location = New System.Drawing.Point(12, 172)
        Me.chkBezeichnung.Name = "chkBezeichnung"
        Me.chkBezeichnung.Size = New System.Drawing.Size(112, 25)
        Me.chkBezeichnung.TabIndex = 17
        Me.chkBezeichnung.Text = "Zusatzelement"
        Me.chkBezeichnung.UseVisualStyleBackColor = False
        '
        'cmdLoeschen
        '
        Me.cmdLoeschen.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.cmdLoeschen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdLoeschen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.cmdLoeschen.Location = New System.Drawing.Point(14, 328)
        Me.cmdLoeschen.Name = "cmdLoeschen"
        Me.cmdLoeschen.Size = New System.Drawing.Size(100, 25)
        Me.cmdLoeschen.TabIndex = 26
        Me.cmdLoeschen.Text = "Löschen"
        Me.cmdLoeschen.UseVisualStyleBackColor = False
        '
        'btnFarbauswahl
        '
        Me.btnFarbauswahl.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnFarbauswahl.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFarbauswahl.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnFarbauswahl.Location = New System.Drawing.Point(14, 230)
        Me.btnFarbauswahl.Name = "btnFarbauswahl"
        Me.btnFarbauswahl.Size = New System.Drawing.Size(50, 25)
        Me.btnFarbauswahl.TabIndex = 20
        Me.btnFarbauswahl.Text = "Farbe"
        Me.btnFarbauswahl.UseVisualStyleBackColor = False
        '
        'lblAktuelleFarbe
        '
        Me.lblAktuelleFarbe.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.lblAktuelleFarbe.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblAktuelleFarbe.Enabled = False
        Me.lblAktuelleFarbe.Location = New System.Drawing.Point(72, 234)
        Me.lblAktuelleFarbe.Name = "lblAktuelleFarbe"
        Me.lblAktuelleFarbe.Size = New System.Drawing.Size(16, 16)
        Me.lblAktuelleFarbe.TabIndex = 21
        '
        'lblZweiteFarbe
        '
        Me.lblZweiteFarbe.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.lblZweiteFarbe.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblZweiteFarbe.Enabled = False
        Me.lblZweiteFarbe.Location = New System.Drawing.Point(96, 234)
        Me.lblZweiteFarbe.Name = "lblZweiteFarbe"
        Me.lblZweiteFarbe.Size = New System.Drawing.Size(16, 16)
        Me.lblZweiteFarbe.TabIndex = 22
        '
        'btnTischnummer
        '
        Me.btnTischnummer.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTischnummer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTischnummer.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTischnummer.Location = New System.Drawing.Point(14, 32)
        Me.btnTischnummer.Name = "btnTischnummer"
        Me.btnTischnummer.Size = New System.Drawing.Size(100, 25)
        Me.btnTischnummer.TabIndex = 12
        Me.btnTischnummer.Text = "bearbeiten"
        Me.btnTischnummer.UseVisualStyleBackColor = False
        '
        'btnRaumloeschen
        '
        Me.btnRaumloeschen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRaumloeschen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnRaumloeschen.Location = New System.Drawing.Point(14, 296)
        Me.btnRaumloeschen.Name = "btnRaumloeschen"
        Me.btnRaumloeschen.Size = New System.Drawing.Size(100, 25)
        Me.btnRaumloeschen.TabIndex = 37
        Me.btnRaumloeschen.Text = "Löschen"
        '
        'btnRaumanlegen
        '
        Me.btnRaumanlegen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRaumanlegen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnRaumanlegen.Location = New System.Drawing.Point(14, 39)
        Me.btnRaumanlegen.Name = "btnRaumanlegen"
        Me.btnRaumanlegen.Size = New System.Drawing.Size(100, 25)
        Me.btnRaumanlegen.TabIndex = 36
        Me.btnRaumanlegen.Text = "Anlegen"
        '
        'pnlRaum
        '
        Me.pnlRaum.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.pnlRaum.Controls.Add(Me.btnBitmapverschieben)
        Me.pnlRaum.Controls.Add(Me.btnBitmaploeschen)
        Me.pnlRaum.Controls.Add(Me.chkTextdrehen)
        Me.pnlRaum.Controls.Add(Me.chkFett)
        Me.pnlRaum.Controls.Add(Me.chkKursiv)
        Me.pnlRaum.Controls.Add(Me.txtText)
        Me.pnlRaum.Controls.Add(Me.btnTextloeschen)
        Me.pnlRaum.Controls.Add(Me.btnTextverschieben)
        Me.pnlRaum.Controls.Add(Me.btnTextanlegen)
        Me.pnlRaum.Controls.Add(Me.btnRaumbeenden)
        Me.pnlRaum.Controls.Add(Me.btnRaumloeschen)
        Me.pnlRaum.Controls.Add(Me.btnBitmapveraendern)
        Me.pnlRaum.Controls.Add(Me.btnRAUMbenennen)
        Me.pnlRaum.Controls.Add(Me.GroupBox2)
        Me.pnlRaum.Controls.Add(Me.GroupBox1)
        Me.pnlRaum.Location = New System.Drawing.Point(370, 6)
        Me.pnlRaum.Name = "pnlRaum"
        Me.pnlRaum.Size = New System.Drawing.Size(128, 395)
        Me.pnlRaum.TabIndex = 18
        Me.pnlRaum.Visible = False
        '
        'btnBitmapverschieben
        '
        Me.btnBitmapverschieben.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnBitmapverschieben.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBitmapverschieben.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnBitmapverschieben.Location = New System.Drawing.Point(14, 296)
        Me.btnBitmapverschieben.Name = "btnBitmapverschieben"
        Me.btnBitmapverschieben.Size = New System.Drawing.Size(100, 25)
        Me.btnBitmapverschieben.TabIndex = 41
        Me.btnBitmapverschieben.Text = "Verschieben"
        Me.btnBitmapverschieben.UseVisualStyleBackColor = False
        Me.btnBitmapverschieben.Visible = False
        '
        'btnBitmaploeschen
        '
        Me.btnBitmaploeschen.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnBitmaploeschen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBitmaploeschen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnBitmaploeschen.Location = New System.Drawing.Point(14, 360)
        Me.btnBitmaploeschen.Name = "btnBitmaploeschen"
        Me.btnBitmaploeschen.Size = New System.Drawing.Size(100, 25)
        Me.btnBitmaploeschen.TabIndex = 43
        Me.btnBitmaploeschen.Text = "Löschen"
        Me.btnBitmaploeschen.UseVisualStyleBackColor = False
        Me.btnBitmaploeschen.Visible = False
        '
        'chkTextdrehen
        '
        Me.chkTextdrehen.BackColor = System.Drawing.Color.CornflowerBlue
        Me.chkTextdrehen.Enabled = False
        Me.chkTextdrehen.ForeColor = System.Drawing.Color.Yellow
        Me.chkTextdrehen.Location = New System.Drawing.Point(14, 114)
        Me.chkTextdrehen.Name = "chkTextdrehen"
        Me.chkTextdrehen.Size = New System.Drawing.Size(104, 25)
        Me.chkTextdrehen.TabIndex = 32
        Me.chkTextdrehen.Text = "Text drehen"
        Me.chkTextdrehen.UseVisualStyleBackColor = False
        '
        'chkFett
        '
        Me.chkFett.BackColor = System.Drawing.Color.CornflowerBlue
        Me.chkFett.Enabled = False
        Me.chkFett.ForeColor = System.Drawing.Color.Yellow
        Me.chkFett.Location = New System.Drawing.Point(14, 90)
        Me.chkFett.Name = "chkFett"
        Me.chkFett.Size = New System.Drawing.Size(48, 25)
        Me.chkFett.TabIndex = 30
        Me.chkFett.Text = "fett"
        Me.chkFett.UseVisualStyleBackColor = False
        '
        'chkKursiv
        '
        Me.chkKursiv.BackColor = System.Drawing.Color.CornflowerBlue
        Me.chkKursiv.Enabled = False
        Me.chkKursiv.ForeColor = System.Drawing.Color.Yellow
        Me.chkKursiv.Location = New System.Drawing.Point(62, 90)
        Me.chkKursiv.Name = "chkKursiv"
        Me.chkKursiv.Size = New System.Drawing.Size(56, 25)
        Me.chkKursiv.TabIndex = 31
        Me.chkKursiv.Text = "kursiv"
        Me.chkKursiv.UseVisualStyleBackColor = False
        '
        'txtText
        '
        Me.txtText.Enabled = False
        Me.txtText.Location = New System.Drawing.Point(14, 66)
        Me.txtText.MaxLength = 20
        Me.txtText.Name = "txtText"
        Me.txtText.Size = New System.Drawing.Size(100, 21)
        Me.txtText.TabIndex = 29
        '
        'btnTextloeschen
        '
        Me.btnTextloeschen.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTextloeschen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTextloeschen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTextloeschen.Location = New System.Drawing.Point(14, 178)
        Me.btnTextloeschen.Name = "btnTextloeschen"
        Me.btnTextloeschen.Size = New System.Drawing.Size(100, 25)
        Me.btnTextloeschen.TabIndex = 34
        Me.btnTextloeschen.Text = "Löschen"
        Me.btnTextloeschen.UseVisualStyleBackColor = False
        '
        'btnTextverschieben
        '
        Me.btnTextverschieben.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTextverschieben.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTextverschieben.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTextverschieben.Location = New System.Drawing.Point(14, 146)
        Me.btnTextverschieben.Name = "btnTextverschieben"
        Me.btnTextverschieben.Size = New System.Drawing.Size(100, 25)
        Me.btnTextverschieben.TabIndex = 33
        Me.btnTextverschieben.Text = "Verschieben"
        Me.btnTextverschieben.UseVisualStyleBackColor = False
        '
        'btnTextanlegen
        '
        Me.btnTextanlegen.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTextanlegen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTextanlegen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTextanlegen.Location = New System.Drawing.Point(14, 32)
        Me.btnTextanlegen.Name = "btnTextanlegen"
        Me.btnTextanlegen.Size = New System.Drawing.Size(100, 25)
        Me.btnTextanlegen.TabIndex = 28
        Me.btnTextanlegen.Text = "Anlegen"
        Me.btnTextanlegen.UseVisualStyleBackColor = False
        '
        'btnRaumbeenden
        '
        Me.btnRaumbeenden.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRaumbeenden.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnRaumbeenden.Location = New System.Drawing.Point(14, 360)
        Me.btnRaumbeenden.Name = "btnRaumbeenden"
        Me.btnRaumbeenden.Size = New System.Drawing.Size(100, 25)
        Me.btnRaumbeenden.TabIndex = 39
        Me.btnRaumbeenden.Text = "Beenden"
        '
        'btnBitmapveraendern
        '
        Me.btnBitmapveraendern.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnBitmapveraendern.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBitmapveraendern.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnBitmapveraendern.Location = New System.Drawing.Point(14, 328)
        Me.btnBitmapveraendern.Name = "btnBitmapveraendern"
        Me.btnBitmapveraendern.Size = New System.Drawing.Size(100, 25)
        Me.btnBitmapveraendern.TabIndex = 42
        Me.btnBitmapveraendern.Text = "Verändern"
        Me.btnBitmapveraendern.UseVisualStyleBackColor = False
        Me.btnBitmapveraendern.Visible = False
        '
        'btnRAUMbenennen
        '
        Me.btnRAUMbenennen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRAUMbenennen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnRAUMbenennen.Location = New System.Drawing.Point(14, 328)
        Me.btnRAUMbenennen.Name = "btnRAUMbenennen"
        Me.btnRAUMbenennen.Size = New System.Drawing.Size(100, 25)
        Me.btnRAUMbenennen.TabIndex = 47
        Me.btnRAUMbenennen.Text = "Bearbeiten"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.CornflowerBlue
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.GroupBox2.ForeColor = System.Drawing.Color.MediumSpringGreen
        Me.GroupBox2.Location = New System.Drawing.Point(1, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(124, 214)
        Me.GroupBox2.TabIndex = 52
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Textfeld"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.CornflowerBlue
        Me.GroupBox1.Controls.Add(Me.rdoRaumeinstellung)
        Me.GroupBox1.Controls.Add(Me.rdoBitmapeinstellung)
        Me.GroupBox1.Controls.Add(Me.btnBitmapanlegen)
        Me.GroupBox1.Controls.Add(Me.btnRaumanlegen)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.GroupBox1.ForeColor = System.Drawing.Color.Gold
        Me.GroupBox1.Location = New System.Drawing.Point(0, 224)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(124, 167)
        Me.GroupBox1.TabIndex = 53
        Me.GroupBox1.TabStop = False
        '
        'rdoRaumeinstellung
        '
        Me.rdoRaumeinstellung.BackColor = System.Drawing.Color.CornflowerBlue
        Me.rdoRaumeinstellung.Checked = True
        Me.rdoRaumeinstellung.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.rdoRaumeinstellung.ForeColor = System.Drawing.Color.MediumSpringGreen
        Me.rdoRaumeinstellung.Location = New System.Drawing.Point(5, 8)
        Me.rdoRaumeinstellung.Name = "rdoRaumeinstellung"
        Me.rdoRaumeinstellung.Size = New System.Drawing.Size(55, 25)
        Me.rdoRaumeinstellung.TabIndex = 50
        Me.rdoRaumeinstellung.TabStop = True
        Me.rdoRaumeinstellung.Text = "Raum"
        Me.rdoRaumeinstellung.UseVisualStyleBackColor = False
        '
        'rdoBitmapeinstellung
        '
        Me.rdoBitmapeinstellung.BackColor = System.Drawing.Color.CornflowerBlue
        Me.rdoBitmapeinstellung.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.rdoBitmapeinstellung.ForeColor = System.Drawing.Color.MediumSpringGreen
        Me.rdoBitmapeinstellung.Location = New System.Drawing.Point(61, 8)
        Me.rdoBitmapeinstellung.Name = "rdoBitmapeinstellung"
        Me.rdoBitmapeinstellung.Size = New System.Drawing.Size(61, 25)
        Me.rdoBitmapeinstellung.TabIndex = 51
        Me.rdoBitmapeinstellung.Text = "Bitmap"
        Me.rdoBitmapeinstellung.UseVisualStyleBackColor = False
        '
        'btnBitmapanlegen
        '
        Me.btnBitmapanlegen.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnBitmapanlegen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBitmapanlegen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnBitmapanlegen.Location = New System.Drawing.Point(14, 39)
        Me.btnBitmapanlegen.Name = "btnBitmapanlegen"
        Me.btnBitmapanlegen.Size = New System.Drawing.Size(100, 25)
        Me.btnBitmapanlegen.TabIndex = 40
        Me.btnBitmapanlegen.Text = "Anlegen"
        Me.btnBitmapanlegen.UseVisualStyleBackColor = False
        Me.btnBitmapanlegen.Visible = False
        '
        'btnAufheben
        '
        Me.btnAufheben.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAufheben.ForeColor = System.Drawing.Color.Aqua
        Me.btnAufheben.Location = New System.Drawing.Point(350, 368)
        Me.btnAufheben.Name = "btnAufheben"
        Me.btnAufheben.Size = New System.Drawing.Size(94, 25)
        Me.btnAufheben.TabIndex = 8
        Me.btnAufheben.Text = "Aufheben"
        '
        'btnKommatische
        '
        Me.btnKommatische.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnKommatische.ForeColor = System.Drawing.Color.Violet
        Me.btnKommatische.Location = New System.Drawing.Point(24, 376)
        Me.btnKommatische.Name = "btnKommatische"
        Me.btnKommatische.Size = New System.Drawing.Size(88, 16)
        Me.btnKommatische.TabIndex = 3
        Me.btnKommatische.Text = "Kommatische"
        Me.btnKommatische.Visible = False
        '
        'lblBediener
        '
        Me.lblBediener.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.lblBediener.ForeColor = System.Drawing.Color.Gold
        Me.lblBediener.Location = New System.Drawing.Point(5, 367)
        Me.lblBediener.Name = "lblBediener"
        Me.lblBediener.Size = New System.Drawing.Size(138, 20)
        Me.lblBediener.TabIndex = 0
        Me.lblBediener.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlTisch
        '
        Me.pnlTisch.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.pnlTisch.Controls.Add(Me.txtWinkel)
        Me.pnlTisch.Controls.Add(Me.btnWinkel)
        Me.pnlTisch.Controls.Add(Me.btnTischnummer)
        Me.pnlTisch.Controls.Add(Me.btnVeraendern)
        Me.pnlTisch.Controls.Add(Me.cmdAbbrechen)
        Me.pnlTisch.Controls.Add(Me.cmdLoeschen)
        Me.pnlTisch.Controls.Add(Me.btnErzeugen)
        Me.pnlTisch.Controls.Add(Me.btnRunderButton)
        Me.pnlTisch.Controls.Add(Me.rbNormal)
        Me.pnlTisch.Controls.Add(Me.rbFlach)
        Me.pnlTisch.Controls.Add(Me.chkBezeichnung)
        Me.pnlTisch.Controls.Add(Me.btnFarbauswahl)
        Me.pnlTisch.Controls.Add(Me.lblZweiteFarbe)
        Me.pnlTisch.Controls.Add(Me.lblAktuelleFarbe)
        Me.pnlTisch.Controls.Add(Me.txtLaenge)
        Me.pnlTisch.Controls.Add(Me.txtHoehe)
        Me.pnlTisch.Controls.Add(Me.GroupBox3)
        Me.pnlTisch.Location = New System.Drawing.Point(506, 6)
        Me.pnlTisch.Name = "pnlTisch"
        Me.pnlTisch.Size = New System.Drawing.Size(134, 394)
        Me.pnlTisch.TabIndex = 23
        Me.pnlTisch.Visible = False
        '
        'txtWinkel
        '
        Me.txtWinkel.Enabled = False
        Me.txtWinkel.Location = New System.Drawing.Point(73, 268)
        Me.txtWinkel.MaxLength = 2
        Me.txtWinkel.Name = "txtWinkel"
        Me.txtWinkel.Size = New System.Drawing.Size(40, 21)
        Me.txtWinkel.TabIndex = 24
        '
        'btnWinkel
        '
        Me.btnWinkel.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnWinkel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnWinkel.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnWinkel.Location = New System.Drawing.Point(14, 264)
        Me.btnWinkel.Name = "btnWinkel"
        Me.btnWinkel.Size = New System.Drawing.Size(50, 25)
        Me.btnWinkel.TabIndex = 23
        Me.btnWinkel.Text = "Winkel"
        Me.btnWinkel.UseVisualStyleBackColor = False
        '
        'txtLaenge
        '
        Me.txtLaenge.Enabled = False
        Me.txtLaenge.Location = New System.Drawing.Point(14, 200)
        Me.txtLaenge.MaxLength = 5
        Me.txtLaenge.Name = "txtLaenge"
        Me.txtLaenge.Size = New System.Drawing.Size(40, 21)
        Me.txtLaenge.TabIndex = 18
        '
        'txtHoehe
        '
        Me.txtHoehe.Enabled = False
        Me.txtHoehe.Location = New System.Drawing.Point(73, 200)
        Me.txtHoehe.MaxLength = 5
        Me.txtHoehe.Name = "txtHoehe"
        Me.txtHoehe.Size = New System.Drawing.Size(40, 21)
        Me.txtHoehe.TabIndex = 19
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.CornflowerBlue
        Me.GroupBox3.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.GroupBox3.ForeColor = System.Drawing.Color.MediumSpringGreen
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(132, 394)
        Me.GroupBox3.TabIndex = 53
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Tisch"
        '
        'btnTischgestaltung
        '
        Me.btnTischgestaltung.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTischgestaltung.ForeColor = System.Drawing.Color.Aqua
        Me.btnTischgestaltung.Location = New System.Drawing.Point(16, 336)
        Me.btnTischgestaltung.Name = "btnTischgestaltung"
        Me.btnTischgestaltung.Size = New System.Drawing.Size(50, 25)
        Me.btnTischgestaltung.TabIndex = 1
        Me.btnTischgestaltung.Text = "Tisch"
        '
        'btnRaumgestaltung
        '
        Me.btnRaumgestaltung.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRaumgestaltung.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnRaumgestaltung.ForeColor = System.Drawing.Color.Aqua
        Me.btnRaumgestaltung.Location = New System.Drawing.Point(70, 336)
        Me.btnRaumgestaltung.Name = "btnRaumgestaltung"
        Me.btnRaumgestaltung.Size = New System.Drawing.Size(50, 25)
        Me.btnRaumgestaltung.TabIndex = 2
        Me.btnRaumgestaltung.Text = "Raum"
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Arial", 3.75!)
        Me.TextBox1.Location = New System.Drawing.Point(72, 376)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(8, 13)
        Me.TextBox1.TabIndex = 0
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.RestoreDirectory = True
        '
        'btnKartei
        '
        Me.btnKartei.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnKartei.ForeColor = System.Drawing.Color.Lime
        Me.btnKartei.Location = New System.Drawing.Point(211, 336)
        Me.btnKartei.Name = "btnKartei"
        Me.btnKartei.Size = New System.Drawing.Size(78, 25)
        Me.btnKartei.TabIndex = 4
        Me.btnKartei.Text = "Kartei"
        '
        'btnZimmer
        '
        Me.btnZimmer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnZimmer.ForeColor = System.Drawing.Color.Lime
        Me.btnZimmer.Location = New System.Drawing.Point(136, 368)
        Me.btnZimmer.Name = "btnZimmer"
        Me.btnZimmer.Size = New System.Drawing.Size(69, 25)
        Me.btnZimmer.TabIndex = 6
        Me.btnZimmer.Text = "Zimmer"
        '
        'btnChip
        '
        Me.btnChip.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChip.ForeColor = System.Drawing.Color.Lime
        Me.btnChip.Location = New System.Drawing.Point(136, 336)
        Me.btnChip.Name = "btnChip"
        Me.btnChip.Size = New System.Drawing.Size(69, 25)
        Me.btnChip.TabIndex = 3
        Me.btnChip.Text = "Re-Korr"
        '
        'btnFunktionen
        '
        Me.btnFunktionen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFunktionen.ForeColor = System.Drawing.Color.Lime
        Me.btnFunktionen.Location = New System.Drawing.Point(211, 368)
        Me.btnFunktionen.Name = "btnFunktionen"
        Me.btnFunktionen.Size = New System.Drawing.Size(78, 25)
        Me.btnFunktionen.TabIndex = 7
        Me.btnFunktionen.Text = "Funktionen"
        '
        'btnZiffernblock
        '
        Me.btnZiffernblock.BackColor = System.Drawing.Color.Gold
        Me.btnZiffernblock.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnZiffernblock.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnZiffernblock.ForeColor = System.Drawing.Color.Black
        Me.btnZiffernblock.Location = New System.Drawing.Point(515, 172)
        Me.btnZiffernblock.Name = "btnZiffernblock"
        Me.btnZiffernblock.Size = New System.Drawing.Size(100, 25)
        Me.btnZiffernblock.TabIndex = 11
        Me.btnZiffernblock.Text = "belegte Tische"
        Me.btnZiffernblock.UseVisualStyleBackColor = False
        Me.btnZiffernblock.Visible = False
        '
        'btnPseudotische
        '
        Me.btnPseudotische.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPseudotische.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnPseudotische.ForeColor = System.Drawing.Color.MistyRose
        Me.btnPseudotische.Location = New System.Drawing.Point(515, 172)
        Me.btnPseudotische.Name = "btnPseudotische"
        Me.btnPseudotische.Size = New System.Drawing.Size(60, 25)
        Me.btnPseudotische.TabIndex = 10
        Me.btnPseudotische.Text = "Pseudo"
        Me.btnPseudotische.Visible = False
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAbbrechen.ForeColor = System.Drawing.Color.Plum
        Me.btnAbbrechen.Location = New System.Drawing.Point(350, 368)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(16, 25)
        Me.btnAbbrechen.TabIndex = 9
        Me.btnAbbrechen.Text = "R"
        Me.btnAbbrechen.Visible = False
        '
        'pnlNummernblock
        '
        Me.pnlNummernblock.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.pnlNummernblock.Controls.Add(Me.btnF)
        Me.pnlNummernblock.Controls.Add(Me.btnZ)
        Me.pnlNummernblock.Controls.Add(Me.btnK)
        Me.pnlNummernblock.Controls.Add(Me.GroupBox5)
        Me.pnlNummernblock.Controls.Add(Me.Label4)
        Me.pnlNummernblock.Controls.Add(Me.btnTEloeschen)
        Me.pnlNummernblock.Controls.Add(Me.txtTischeingabealt)
        Me.pnlNummernblock.Controls.Add(Me.btnTE9)
        Me.pnlNummernblock.Controls.Add(Me.btnTE8)
        Me.pnlNummernblock.Controls.Add(Me.btnTE6)
        Me.pnlNummernblock.Controls.Add(Me.btnTE5)
        Me.pnlNummernblock.Controls.Add(Me.btnTE4)
        Me.pnlNummernblock.Controls.Add(Me.btnTE3)
        Me.pnlNummernblock.Controls.Add(Me.btnTE2)
        Me.pnlNummernblock.Controls.Add(Me.btnTE1)
        Me.pnlNummernblock.Controls.Add(Me.btnTEKomma)
        Me.pnlNummernblock.Controls.Add(Me.btnTE0)
        Me.pnlNummernblock.Controls.Add(Me.btnTE7)
        Me.pnlNummernblock.Controls.Add(Me.btnTEok)
        Me.pnlNummernblock.Controls.Add(Me.GroupBox4)
        Me.pnlNummernblock.Controls.Add(Me.btnS)
        Me.pnlNummernblock.Controls.Add(Me.btnC)
        Me.pnlNummernblock.Location = New System.Drawing.Point(104, 8)
        Me.pnlNummernblock.Name = "pnlNummernblock"
        Me.pnlNummernblock.Size = New System.Drawing.Size(128, 302)
        Me.pnlNummernblock.TabIndex = 25
        Me.pnlNummernblock.Visible = False
        '
        'btnF
        '
        Me.btnF.BackColor = System.Drawing.Color.CornflowerBlue
        Me.btnF.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnF.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.btnF.Location = New System.Drawing.Point(58, 27)
        Me.btnF.Name = "btnF"
        Me.btnF.Size = New System.Drawing.Size(68, 26)
        Me.btnF.TabIndex = 64
        Me.btnF.Text = "Funktionen"
        Me.btnF.UseVisualStyleBackColor = False
        '
        'btnZ
        '
        Me.btnZ.BackColor = System.Drawing.Color.CornflowerBlue
        Me.btnZ.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnZ.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.btnZ.Location = New System.Drawing.Point(2, 27)
        Me.btnZ.Name = "btnZ"
        Me.btnZ.Size = New System.Drawing.Size(56, 26)
        Me.btnZ.TabIndex = 63
        Me.btnZ.Text = "Zimmer"
        Me.btnZ.UseVisualStyleBackColor = False
        '
        'btnK
        '
        Me.btnK.BackColor = System.Drawing.Color.CornflowerBlue
        Me.btnK.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnK.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.btnK.Location = New System.Drawing.Point(58, 1)
        Me.btnK.Name = "btnK"
        Me.btnK.Size = New System.Drawing.Size(68, 26)
        Me.btnK.TabIndex = 62
        Me.btnK.Text = "Kartei"
        Me.btnK.UseVisualStyleBackColor = False
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.Color.CornflowerBlue
        Me.GroupBox5.Controls.Add(Me.btnbelTischez)
        Me.GroupBox5.Controls.Add(Me.btnbelTischev)
        Me.GroupBox5.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.GroupBox5.ForeColor = System.Drawing.Color.Gold
        Me.GroupBox5.Location = New System.Drawing.Point(2, 53)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(124, 46)
        Me.GroupBox5.TabIndex = 56
        Me.GroupBox5.TabStop = False
        '
        'btnbelTischez
        '
        Me.btnbelTischez.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnbelTischez.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnbelTischez.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnbelTischez.Location = New System.Drawing.Point(8, 13)
        Me.btnbelTischez.Name = "btnbelTischez"
        Me.btnbelTischez.Size = New System.Drawing.Size(50, 25)
        Me.btnbelTischez.TabIndex = 69
        Me.btnbelTischez.Text = "<<"
        Me.btnbelTischez.UseVisualStyleBackColor = False
        '
        'btnbelTischev
        '
        Me.btnbelTischev.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnbelTischev.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnbelTischev.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnbelTischev.Location = New System.Drawing.Point(64, 13)
        Me.btnbelTischev.Name = "btnbelTischev"
        Me.btnbelTischev.Size = New System.Drawing.Size(50, 25)
        Me.btnbelTischev.TabIndex = 70
        Me.btnbelTischev.Text = ">>"
        Me.btnbelTischev.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.CornflowerBlue
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.Label4.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.Label4.Location = New System.Drawing.Point(13, 113)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(101, 16)
        Me.Label4.TabIndex = 54
        Me.Label4.Text = "Tisch/Konto"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnTEloeschen
        '
        Me.btnTEloeschen.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEloeschen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEloeschen.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnTEloeschen.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEloeschen.Location = New System.Drawing.Point(81, 132)
        Me.btnTEloeschen.Name = "btnTEloeschen"
        Me.btnTEloeschen.Size = New System.Drawing.Size(33, 25)
        Me.btnTEloeschen.TabIndex = 52
        Me.btnTEloeschen.Text = "C"
        Me.btnTEloeschen.UseVisualStyleBackColor = False
        '
        'txtTischeingabealt
        '
        Me.txtTischeingabealt.Location = New System.Drawing.Point(13, 135)
        Me.txtTischeingabealt.MaxLength = 20
        Me.txtTischeingabealt.Name = "txtTischeingabealt"
        Me.txtTischeingabealt.Size = New System.Drawing.Size(65, 21)
        Me.txtTischeingabealt.TabIndex = 53
        Me.txtTischeingabealt.Text = "0,00"
        Me.txtTischeingabealt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnTE9
        '
        Me.btnTE9.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE9.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnTE9.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE9.Location = New System.Drawing.Point(81, 160)
        Me.btnTE9.Name = "btnTE9"
        Me.btnTE9.Size = New System.Drawing.Size(33, 25)
        Me.btnTE9.TabIndex = 51
        Me.btnTE9.Text = "9"
        Me.btnTE9.UseVisualStyleBackColor = False
        '
        'btnTE8
        '
        Me.btnTE8.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE8.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnTE8.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE8.Location = New System.Drawing.Point(47, 160)
        Me.btnTE8.Name = "btnTE8"
        Me.btnTE8.Size = New System.Drawing.Size(33, 25)
        Me.btnTE8.TabIndex = 50
        Me.btnTE8.Text = "8"
        Me.btnTE8.UseVisualStyleBackColor = False
        '
        'btnTE6
        '
        Me.btnTE6.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE6.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE6.Location = New System.Drawing.Point(81, 186)
        Me.btnTE6.Name = "btnTE6"
        Me.btnTE6.Size = New System.Drawing.Size(33, 25)
        Me.btnTE6.TabIndex = 48
        Me.btnTE6.Text = "6"
        Me.btnTE6.UseVisualStyleBackColor = False
        '
        'btnTE5
        '
        Me.btnTE5.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE5.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE5.Location = New System.Drawing.Point(47, 186)
        Me.btnTE5.Name = "btnTE5"
        Me.btnTE5.Size = New System.Drawing.Size(33, 25)
        Me.btnTE5.TabIndex = 47
        Me.btnTE5.Text = "5"
        Me.btnTE5.UseVisualStyleBackColor = False
        '
        'btnTE4
        '
        Me.btnTE4.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE4.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE4.Location = New System.Drawing.Point(13, 186)
        Me.btnTE4.Name = "btnTE4"
        Me.btnTE4.Size = New System.Drawing.Size(33, 25)
        Me.btnTE4.TabIndex = 46
        Me.btnTE4.Text = "4"
        Me.btnTE4.UseVisualStyleBackColor = False
        '
        'btnTE3
        '
        Me.btnTE3.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE3.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE3.Location = New System.Drawing.Point(81, 212)
        Me.btnTE3.Name = "btnTE3"
        Me.btnTE3.Size = New System.Drawing.Size(33, 25)
        Me.btnTE3.TabIndex = 45
        Me.btnTE3.Text = "3"
        Me.btnTE3.UseVisualStyleBackColor = False
        '
        'btnTE2
        '
        Me.btnTE2.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE2.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE2.Location = New System.Drawing.Point(47, 212)
        Me.btnTE2.Name = "btnTE2"
        Me.btnTE2.Size = New System.Drawing.Size(33, 25)
        Me.btnTE2.TabIndex = 44
        Me.btnTE2.Text = "2"
        Me.btnTE2.UseVisualStyleBackColor = False
        '
        'btnTE1
        '
        Me.btnTE1.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE1.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE1.Location = New System.Drawing.Point(13, 212)
        Me.btnTE1.Name = "btnTE1"
        Me.btnTE1.Size = New System.Drawing.Size(33, 25)
        Me.btnTE1.TabIndex = 43
        Me.btnTE1.Text = "1"
        Me.btnTE1.UseVisualStyleBackColor = False
        '
        'btnTEKomma
        '
        Me.btnTEKomma.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEKomma.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEKomma.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEKomma.Location = New System.Drawing.Point(81, 238)
        Me.btnTEKomma.Name = "btnTEKomma"
        Me.btnTEKomma.Size = New System.Drawing.Size(33, 25)
        Me.btnTEKomma.TabIndex = 42
        Me.btnTEKomma.Text = ","
        Me.btnTEKomma.UseVisualStyleBackColor = False
        '
        'btnTE0
        '
        Me.btnTE0.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE0.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE0.Location = New System.Drawing.Point(47, 238)
        Me.btnTE0.Name = "btnTE0"
        Me.btnTE0.Size = New System.Drawing.Size(33, 25)
        Me.btnTE0.TabIndex = 41
        Me.btnTE0.Text = "0"
        Me.btnTE0.UseVisualStyleBackColor = False
        '
        'btnTE7
        '
        Me.btnTE7.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTE7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTE7.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnTE7.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTE7.Location = New System.Drawing.Point(13, 160)
        Me.btnTE7.Name = "btnTE7"
        Me.btnTE7.Size = New System.Drawing.Size(33, 25)
        Me.btnTE7.TabIndex = 49
        Me.btnTE7.Text = "7"
        Me.btnTE7.UseVisualStyleBackColor = False
        '
        'btnTEok
        '
        Me.btnTEok.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEok.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEok.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEok.Location = New System.Drawing.Point(13, 268)
        Me.btnTEok.Name = "btnTEok"
        Me.btnTEok.Size = New System.Drawing.Size(102, 25)
        Me.btnTEok.TabIndex = 39
        Me.btnTEok.Text = "OK"
        Me.btnTEok.UseVisualStyleBackColor = False
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.CornflowerBlue
        Me.GroupBox4.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.GroupBox4.ForeColor = System.Drawing.Color.MediumSpringGreen
        Me.GroupBox4.Location = New System.Drawing.Point(2, 102)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(124, 196)
        Me.GroupBox4.TabIndex = 55
        Me.GroupBox4.TabStop = False
        '
        'btnS
        '
        Me.btnS.BackColor = System.Drawing.Color.CornflowerBlue
        Me.btnS.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnS.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.btnS.Location = New System.Drawing.Point(2, 1)
        Me.btnS.Name = "btnS"
        Me.btnS.Size = New System.Drawing.Size(56, 26)
        Me.btnS.TabIndex = 65
        Me.btnS.Text = "Drucken"
        Me.btnS.UseVisualStyleBackColor = False
        '
        'btnC
        '
        Me.btnC.BackColor = System.Drawing.Color.CornflowerBlue
        Me.btnC.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnC.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.btnC.Location = New System.Drawing.Point(2, 1)
        Me.btnC.Name = "btnC"
        Me.btnC.Size = New System.Drawing.Size(56, 26)
        Me.btnC.TabIndex = 61
        Me.btnC.Text = "Chip"
        Me.btnC.UseVisualStyleBackColor = False
        '
        'btnbelTischevor
        '
        Me.btnbelTischevor.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnbelTischevor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnbelTischevor.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnbelTischevor.Location = New System.Drawing.Point(566, 136)
        Me.btnbelTischevor.Name = "btnbelTischevor"
        Me.btnbelTischevor.Size = New System.Drawing.Size(50, 25)
        Me.btnbelTischevor.TabIndex = 22
        Me.btnbelTischevor.Text = ">>"
        Me.btnbelTischevor.UseVisualStyleBackColor = False
        Me.btnbelTischevor.Visible = False
        '
        'btnbelTischezurueck
        '
        Me.btnbelTischezurueck.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnbelTischezurueck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnbelTischezurueck.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnbelTischezurueck.Location = New System.Drawing.Point(515, 136)
        Me.btnbelTischezurueck.Name = "btnbelTischezurueck"
        Me.btnbelTischezurueck.Size = New System.Drawing.Size(50, 25)
        Me.btnbelTischezurueck.TabIndex = 21
        Me.btnbelTischezurueck.Text = "<<"
        Me.btnbelTischezurueck.UseVisualStyleBackColor = False
        Me.btnbelTischezurueck.Visible = False
        '
        'lstbPseudotische
        '
        Me.lstbPseudotische.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lstbPseudotische.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstbPseudotische.Font = New System.Drawing.Font("Arial", 11.25!)
        Me.lstbPseudotische.ItemHeight = 17
        Me.lstbPseudotische.Location = New System.Drawing.Point(236, 8)
        Me.lstbPseudotische.Name = "lstbPseudotische"
        Me.lstbPseudotische.ScrollAlwaysVisible = True
        Me.lstbPseudotische.Size = New System.Drawing.Size(128, 308)
        Me.lstbPseudotische.TabIndex = 26
        Me.lstbPseudotische.Visible = False
        '
        'btnHauptraum
        '
        Me.btnHauptraum.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnHauptraum.Font = New System.Drawing.Font("Arial", 5.25!)
        Me.btnHauptraum.ForeColor = System.Drawing.Color.Lime
        Me.btnHauptraum.Location = New System.Drawing.Point(515, 309)
        Me.btnHauptraum.Name = "btnHauptraum"
        Me.btnHauptraum.Size = New System.Drawing.Size(41, 25)
        Me.btnHauptraum.TabIndex = 27
        Me.btnHauptraum.Text = "Raum"
        Me.btnHauptraum.Visible = False
        '
        'btnZizuaufheben
        '
        Me.btnZizuaufheben.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnZizuaufheben.ForeColor = System.Drawing.Color.Moccasin
        Me.btnZizuaufheben.Location = New System.Drawing.Point(449, 368)
        Me.btnZizuaufheben.Name = "btnZizuaufheben"
        Me.btnZizuaufheben.Size = New System.Drawing.Size(50, 25)
        Me.btnZizuaufheben.TabIndex = 31
        Me.btnZizuaufheben.Text = "TI-ZI"
        '
        'btnZizu
        '
        Me.btnZizu.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnZizu.ForeColor = System.Drawing.Color.Moccasin
        Me.btnZizu.Location = New System.Drawing.Point(450, 336)
        Me.btnZizu.Name = "btnZizu"
        Me.btnZizu.Size = New System.Drawing.Size(50, 25)
        Me.btnZizu.TabIndex = 30
        Me.btnZizu.Text = "ZI-TI"
        '
        'lstbZimmerzuordnung
        '
        Me.lstbZimmerzuordnung.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.lstbZimmerzuordnung.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstbZimmerzuordnung.Font = New System.Drawing.Font("Arial", 11.25!)
        Me.lstbZimmerzuordnung.ItemHeight = 17
        Me.lstbZimmerzuordnung.Location = New System.Drawing.Point(236, 9)
        Me.lstbZimmerzuordnung.Name = "lstbZimmerzuordnung"
        Me.lstbZimmerzuordnung.ScrollAlwaysVisible = True
        Me.lstbZimmerzuordnung.Size = New System.Drawing.Size(128, 342)
        Me.lstbZimmerzuordnung.TabIndex = 32
        Me.lstbZimmerzuordnung.Visible = False
        '
        'btnSgzu
        '
        Me.btnSgzu.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSgzu.ForeColor = System.Drawing.Color.Moccasin
        Me.btnSgzu.Location = New System.Drawing.Point(449, 368)
        Me.btnSgzu.Name = "btnSgzu"
        Me.btnSgzu.Size = New System.Drawing.Size(50, 25)
        Me.btnSgzu.TabIndex = 34
        Me.btnSgzu.Text = "SG-TI"
        '
        'btnScreenshot
        '
        Me.btnScreenshot.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnScreenshot.ForeColor = System.Drawing.Color.Orange
        Me.btnScreenshot.Location = New System.Drawing.Point(136, 312)
        Me.btnScreenshot.Name = "btnScreenshot"
        Me.btnScreenshot.Size = New System.Drawing.Size(69, 25)
        Me.btnScreenshot.TabIndex = 35
        Me.btnScreenshot.Text = "Drucken"
        Me.btnScreenshot.Visible = False
        '
        'lblBedienerbel
        '
        Me.lblBedienerbel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.lblBedienerbel.ForeColor = System.Drawing.Color.Lime
        Me.lblBedienerbel.Location = New System.Drawing.Point(512, 48)
        Me.lblBedienerbel.Name = "lblBedienerbel"
        Me.lblBedienerbel.Size = New System.Drawing.Size(104, 20)
        Me.lblBedienerbel.TabIndex = 36
        Me.lblBedienerbel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBedienerbel.Visible = False
        '
        'btnTENC
        '
        Me.btnTENC.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTENC.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTENC.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnTENC.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTENC.Location = New System.Drawing.Point(599, 205)
        Me.btnTENC.Name = "btnTENC"
        Me.btnTENC.Size = New System.Drawing.Size(40, 25)
        Me.btnTENC.TabIndex = 66
        Me.btnTENC.Text = "C"
        Me.btnTENC.UseVisualStyleBackColor = False
        '
        'txtTischeingabe
        '
        Me.txtTischeingabe.Location = New System.Drawing.Point(516, 207)
        Me.txtTischeingabe.MaxLength = 20
        Me.txtTischeingabe.Name = "txtTischeingabe"
        Me.txtTischeingabe.Size = New System.Drawing.Size(80, 21)
        Me.txtTischeingabe.TabIndex = 67
        Me.txtTischeingabe.Text = "0,00"
        Me.txtTischeingabe.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnTEN9
        '
        Me.btnTEN9.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN9.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnTEN9.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN9.Location = New System.Drawing.Point(86, 27)
        Me.btnTEN9.Name = "btnTEN9"
        Me.btnTEN9.Size = New System.Drawing.Size(40, 25)
        Me.btnTEN9.TabIndex = 65
        Me.btnTEN9.Text = "9"
        Me.btnTEN9.UseVisualStyleBackColor = False
        '
        'btnTEN8
        '
        Me.btnTEN8.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN8.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnTEN8.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN8.Location = New System.Drawing.Point(557, 231)
        Me.btnTEN8.Name = "btnTEN8"
        Me.btnTEN8.Size = New System.Drawing.Size(41, 25)
        Me.btnTEN8.TabIndex = 64
        Me.btnTEN8.Text = "8"
        Me.btnTEN8.UseVisualStyleBackColor = False
        '
        'btnTEN6
        '
        Me.btnTEN6.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN6.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN6.Location = New System.Drawing.Point(599, 257)
        Me.btnTEN6.Name = "btnTEN6"
        Me.btnTEN6.Size = New System.Drawing.Size(40, 25)
        Me.btnTEN6.TabIndex = 62
        Me.btnTEN6.Text = "6"
        Me.btnTEN6.UseVisualStyleBackColor = False
        '
        'btnTEN5
        '
        Me.btnTEN5.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN5.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN5.Location = New System.Drawing.Point(557, 257)
        Me.btnTEN5.Name = "btnTEN5"
        Me.btnTEN5.Size = New System.Drawing.Size(41, 25)
        Me.btnTEN5.TabIndex = 61
        Me.btnTEN5.Text = "5"
        Me.btnTEN5.UseVisualStyleBackColor = False
        '
        'btnTEN4
        '
        Me.btnTEN4.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN4.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN4.Location = New System.Drawing.Point(515, 257)
        Me.btnTEN4.Name = "btnTEN4"
        Me.btnTEN4.Size = New System.Drawing.Size(41, 25)
        Me.btnTEN4.TabIndex = 60
        Me.btnTEN4.Text = "4"
        Me.btnTEN4.UseVisualStyleBackColor = False
        '
        'btnTEN3
        '
        Me.btnTEN3.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN3.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN3.Location = New System.Drawing.Point(599, 283)
        Me.btnTEN3.Name = "btnTEN3"
        Me.btnTEN3.Size = New System.Drawing.Size(40, 25)
        Me.btnTEN3.TabIndex = 59
        Me.btnTEN3.Text = "3"
        Me.btnTEN3.UseVisualStyleBackColor = False
        '
        'btnTEN2
        '
        Me.btnTEN2.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN2.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN2.Location = New System.Drawing.Point(557, 283)
        Me.btnTEN2.Name = "btnTEN2"
        Me.btnTEN2.Size = New System.Drawing.Size(41, 25)
        Me.btnTEN2.TabIndex = 58
        Me.btnTEN2.Text = "2"
        Me.btnTEN2.UseVisualStyleBackColor = False
        '
        'btnTEN1
        '
        Me.btnTEN1.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN1.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN1.Location = New System.Drawing.Point(515, 283)
        Me.btnTEN1.Name = "btnTEN1"
        Me.btnTEN1.Size = New System.Drawing.Size(41, 25)
        Me.btnTEN1.TabIndex = 57
        Me.btnTEN1.Text = "1"
        Me.btnTEN1.UseVisualStyleBackColor = False
        '
        'btnTENK
        '
        Me.btnTENK.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTENK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTENK.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTENK.Location = New System.Drawing.Point(599, 309)
        Me.btnTENK.Name = "btnTENK"
        Me.btnTENK.Size = New System.Drawing.Size(40, 25)
        Me.btnTENK.TabIndex = 56
        Me.btnTENK.Text = ","
        Me.btnTENK.UseVisualStyleBackColor = False
        '
        'btnTEN0
        '
        Me.btnTEN0.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN0.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN0.Location = New System.Drawing.Point(557, 309)
        Me.btnTEN0.Name = "btnTEN0"
        Me.btnTEN0.Size = New System.Drawing.Size(41, 25)
        Me.btnTEN0.TabIndex = 55
        Me.btnTEN0.Text = "0"
        Me.btnTEN0.UseVisualStyleBackColor = False
        '
        'btnTEN7
        '
        Me.btnTEN7.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTEN7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTEN7.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.btnTEN7.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTEN7.Location = New System.Drawing.Point(515, 231)
        Me.btnTEN7.Name = "btnTEN7"
        Me.btnTEN7.Size = New System.Drawing.Size(41, 25)
        Me.btnTEN7.TabIndex = 63
        Me.btnTEN7.Text = "7"
        Me.btnTEN7.UseVisualStyleBackColor = False
        '
        'btnTENOK
        '
        Me.btnTENOK.BackColor = System.Drawing.Color.FromArgb(221, 222, 249)
        Me.btnTENOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTENOK.ForeColor = System.Drawing.Color.MidnightBlue
        Me.btnTENOK.Location = New System.Drawing.Point(515, 336)
        Me.btnTENOK.Name = "btnTENOK"
        Me.btnTENOK.Size = New System.Drawing.Size(125, 25)
        Me.btnTENOK.TabIndex = 54
        Me.btnTENOK.Text = "OK"
        Me.btnTENOK.UseVisualStyleBackColor = False
        '
        'pnlTEeingabe
        '
        Me.pnlTEeingabe.BackColor = System.Drawing.Color.CornflowerBlue
        Me.pnlTEeingabe.Controls.Add(Me.btnTEN9)
        Me.pnlTEeingabe.Location = New System.Drawing.Point(513, 204)
        Me.pnlTEeingabe.Name = "pnlTEeingabe"
        Me.pnlTEeingabe.Size = New System.Drawing.Size(129, 159)
        Me.pnlTEeingabe.TabIndex = 68
        '
        'txtbAusgabe
        '
        Me.txtbAusgabe.AcceptsReturn = True
        Me.txtbAusgabe.AcceptsTab = True
        Me.txtbAusgabe.AllowDrop = True
        Me.txtbAusgabe.Location = New System.Drawing.Point(8, 8)
        Me.txtbAusgabe.Multiline = True
        Me.txtbAusgabe.Name = "txtbAusgabe"
        Me.txtbAusgabe.Size = New System.Drawing.Size(88, 80)
        Me.txtbAusgabe.TabIndex = 70
        Me.txtbAusgabe.Visible = False
        '
        'btnInfo
        '
        Me.btnInfo.BackColor = System.Drawing.Color.FromArgb(0, 78, 152)
        Me.btnInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.btnInfo.Location = New System.Drawing.Point(8, 96)
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.Size = New System.Drawing.Size(84, 25)
        Me.btnInfo.TabIndex = 73
        Me.btnInfo.Text = "Gastinfo"
        Me.btnInfo.UseVisualStyleBackColor = False
        Me.btnInfo.Visible = False
        '
        'timerBelegteTische
        '
        Me.timerBelegteTische.Interval = 1000
        '
        'btnBonst
        '
        Me.btnBonst.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBonst.ForeColor = System.Drawing.Color.Lime
        Me.btnBonst.Location = New System.Drawing.Point(295, 336)
        Me.btnBonst.Name = "btnBonst"
        Me.btnBonst.Size = New System.Drawing.Size(49, 25)
        Me.btnBonst.TabIndex = 74
        Me.btnBonst.Text = "B-ST"
        '
        'lblBonst
        '
        Me.lblBonst.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.lblBonst.ForeColor = System.Drawing.Color.FloralWhite
        Me.lblBonst.Location = New System.Drawing.Point(5, 392)
        Me.lblBonst.Name = "lblBonst"
        Me.lblBonst.Size = New System.Drawing.Size(138, 20)
        Me.lblBonst.TabIndex = 75
        Me.lblBonst.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnName
        '
        Me.btnName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnName.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnName.ForeColor = System.Drawing.Color.Lime
        Me.btnName.Location = New System.Drawing.Point(295, 368)
        Me.btnName.Name = "btnName"
        Me.btnName.Size = New System.Drawing.Size(49, 25)
        Me.btnName.TabIndex = 76
        Me.btnName.Text = "Name"
        '
        'chkTiBedG
        '
        Me.chkTiBedG.AutoSize = True
        Me.chkTiBedG.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.chkTiBedG.ForeColor = System.Drawing.Color.Snow
        Me.chkTiBedG.Location = New System.Drawing.Point(3, 340)
        Me.chkTiBedG.Name = "chkTiBedG"
        Me.chkTiBedG.Size = New System.Drawing.Size(124, 18)
        Me.chkTiBedG.TabIndex = 77
        Me.chkTiBedG.Text = "nur eigene anzeigen"
        Me.chkTiBedG.UseVisualStyleBackColor = True
        Me.chkTiBedG.Visible = False
        '
        'tmTw
        '
        Me.tmTw.Interval = 2000
        '
        'lblUhrz
        '
        Me.lblUhrz.AutoSize = True
        Me.lblUhrz.ForeColor = System.Drawing.Color.PapayaWhip
        Me.lblUhrz.Location = New System.Drawing.Point(591, 396)
        Me.lblUhrz.Name = "lblUhrz"
        Me.lblUhrz.Size = New System.Drawing.Size(0, 15)
        Me.lblUhrz.TabIndex = 78
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'frmTischplan
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.BackColor = System.Drawing.Color.FromArgb(0, 78, 152)
        Me.ClientSize = New System.Drawing.Size(644, 411)
        Me.Controls.Add(Me.pnlTisch)
        Me.Controls.Add(Me.lblUhrz)
        Me.Controls.Add(Me.chkTiBedG)
        Me.Controls.Add(Me.btnName)
        Me.Controls.Add(Me.lstbZimmerzuordnung)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.txtbAusgabe)
        Me.Controls.Add(Me.pnlRaum)
        Me.Controls.Add(Me.pnlNummernblock)
        Me.Controls.Add(Me.btnZiffernblock)
        Me.Controls.Add(Me.btnZizuaufheben)
        Me.Controls.Add(Me.lstbPseudotische)
        Me.Controls.Add(Me.btnPseudotische)
        Me.Controls.Add(Me.btnZimmer)
        Me.Controls.Add(Me.lblBediener)
        Me.Controls.Add(Me.btnKommatische)
        Me.Controls.Add(Me.btnAufheben)
        Me.Controls.Add(Me.btnBeenden)
        Me.Controls.Add(Me.btnVerschieben)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnKartei)
        Me.Controls.Add(Me.btnFunktionen)
        Me.Controls.Add(Me.btnHauptraum)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnScreenshot)
        Me.Controls.Add(Me.btnChip)
        Me.Controls.Add(Me.lblBedienerbel)
        Me.Controls.Add(Me.txtTischeingabe)
        Me.Controls.Add(Me.btnTENC)
        Me.Controls.Add(Me.btnTEN7)
        Me.Controls.Add(Me.btnTEN8)
        Me.Controls.Add(Me.btnTEN4)
        Me.Controls.Add(Me.btnTEN5)
        Me.Controls.Add(Me.btnTEN6)
        Me.Controls.Add(Me.btnTEN1)
        Me.Controls.Add(Me.btnTEN2)
        Me.Controls.Add(Me.btnTEN3)
        Me.Controls.Add(Me.btnTEN0)
        Me.Controls.Add(Me.btnTENK)
        Me.Controls.Add(Me.btnTENOK)
        Me.Controls.Add(Me.pnlTEeingabe)
        Me.Controls.Add(Me.btnbelTischezurueck)
        Me.Controls.Add(Me.btnbelTischevor)
        Me.Controls.Add(Me.btnZizu)
        Me.Controls.Add(Me.btnSgzu)
        Me.Controls.Add(Me.btnRaumgestaltung)
        Me.Controls.Add(Me.btnTischgestaltung)
        Me.Controls.Add(Me.lblBonst)
        Me.Controls.Add(Me.btnBonst)
        Me.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTischplan"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "   Tischplan"
        Me.pnlRaum.ResumeLayout(False)
        Me.pnlRaum.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.pnlTisch.ResumeLayout(False)
        Me.pnlTisch.PerformLayout()
        Me.pnlNummernblock.ResumeLayout(False)
        Me.pnlNummernblock.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.pnlTEeingabe.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region
End Class
