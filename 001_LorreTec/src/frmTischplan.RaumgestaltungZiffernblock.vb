' Event handlers of the table-plan form cover four jobs: the room-layout tools (table height,
' rotation angle, text labels, bitmaps), buttons that leave the form for other functions, a
' numeric keypad, and a list for picking a table number. The layout tools mostly call
' Einstellungen_zurueckstellen first and then set form-wide mode flags such as Loeschen,
' lblLoeschen, lblVerschieben, pbVerschieben, pbVeraendern or Winkel. The picker and exit handlers
' call Datenbank_sichern, pass a number or a letter code to Tischnummer_uebergeben and then close
' the form. The decimal separator used by the keypad, "." or ",", depends throughout on
' Kultur_Schweiz.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports LorreTec.frmTischplan

Partial Public Class frmTischplan
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Normalises the typed table height when the box loses focus and stores it in
  ''' buttonMindestHeight and, except when raised to the minimum, in clsMaximieren.Tischhoehe.
  ''' </summary>
  Private Sub txtHoehe_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHoehe.LostFocus
    ' An empty box counts as the default height 25, so the CInt calls below get a number to work
    ' on.
    If txtHoehe.Text = "" Then txtHoehe.Text = "25"
    'neu - 03.11.2016
    If chkBezeichnung.CheckState = CheckState.Checked Then
      ' With chkBezeichnung checked the lower bound is 3; otherwise it is 25. A height at or above
      ' the panel height is cut to the panel height less 10 scaled by FaktorAufloesungY; for
      ' example, pnl1.Height 600 and factor 1.5 give 600 - 15 = 585.
      If CInt(txtHoehe.Text) < 3 Then
        txtHoehe.Text = "3"
        buttonMindestHeight = 3
      ElseIf CInt(txtHoehe.Text) >= pnl1.Height Then
        'neu:19.06.2024
        txtHoehe.Text = pnl1.Height - CInt(10 * FaktorAufloesungY)
        buttonMindestHeight = txtHoehe.Text
        'neu:19.06.2024
        clsMaximieren.Tischhoehe = txtHoehe.Text
      Else
        buttonMindestHeight = txtHoehe.Text
        'neu:19.06.2024
        clsMaximieren.Tischhoehe = txtHoehe.Text
      End If

    Else
      ' Same clamping as above but with the higher minimum of 25 used when chkBezeichnung is
      ' unchecked.
      If CInt(txtHoehe.Text) < 25 Then
        txtHoehe.Text = "25"
        buttonMindestHeight = 25
      ElseIf CInt(txtHoehe.Text) >= pnl1.Height Then
        'neu:19.06.2024
        txtHoehe.Text = pnl1.Height - CInt(10 * FaktorAufloesungY)
        buttonMindestHeight = txtHoehe.Text
        'neu:19.06.2024
        clsMaximieren.Tischhoehe = txtHoehe.Text
      Else
        buttonMindestHeight = txtHoehe.Text
        'neu:19.06.2024
        clsMaximieren.Tischhoehe = txtHoehe.Text
      End If
    End If

  End Sub

  ''' <summary>
  ''' Switches on rotate mode with a starting angle of 45 for both the target and the current angle
  ''' in clsRotieren. The flags are set after the reset call, so they are the values this handler
  ''' leaves behind.
  ''' </summary>
  Private Sub btnWinkel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWinkel.Click
    Einstellungen_zurueckstellen(True)
    txtWinkel.Enabled = True
    txtWinkel.Text = "45"
    clsRotieren.zuRotWinkel = 45
    clsRotieren.aktRotWinkel = 45
    Winkel = True
    Loeschen = False
  End Sub

  ''' <summary>
  ''' Selecting the whole content on focus or click lets a new value replace the old one instead of
  ''' being appended to it.
  ''' </summary>
  Private Sub txtLaenge_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLaenge.Enter
    txtLaenge.SelectAll()
  End Sub

  Private Sub txtHoehe_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHoehe.Enter
    txtHoehe.SelectAll()
  End Sub

  Private Sub txtHoehe_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHoehe.MouseDown
    txtHoehe.SelectAll()
  End Sub

  Private Sub txtLaenge_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtLaenge.MouseDown
    txtLaenge.SelectAll()
  End Sub

  Private Sub txtText_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtText.MouseDown
    txtText.SelectAll()
  End Sub

  ''' <summary>
  ''' Only backspace and digits get through, so no sign, separator or letter can be typed; the angle
  ''' is therefore a non-negative whole number.
  ''' </summary>
  Private Sub txtWinkel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtWinkel.KeyPress
    e.Handled = True
    If e.KeyChar = ControlChars.Back Or IsNumeric(e.KeyChar) Then
      e.Handled = False
    End If
  End Sub

  Private Sub txtWinkel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtWinkel.MouseDown
    txtWinkel.SelectAll()
  End Sub

  ''' <summary>
  ''' On leaving the box an empty angle becomes 0, and anything above 90 falls back to 45 and
  ''' re-arms rotate mode. The accepted range is therefore 0 to 90, and that value is copied to both
  ''' angles in clsRotieren.
  ''' </summary>
  Private Sub txtWinkel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWinkel.LostFocus
    If txtWinkel.Text = "" Then txtWinkel.Text = "0"


    If CInt(txtWinkel.Text) > 90 Then
      txtWinkel.Text = "45"
      clsRotieren.zuRotWinkel = 45
      clsRotieren.aktRotWinkel = 45
      Winkel = True
      Loeschen = False
    Else
      clsRotieren.zuRotWinkel = txtWinkel.Text
      clsRotieren.aktRotWinkel = txtWinkel.Text
    End If
  End Sub

  ''' <summary>
  ''' Enters label-creation mode. The room panel is moved onto the table panel's position, the
  ''' text-style options are enabled, delete modes are cleared and focus goes to the text box for
  ''' immediate typing.
  ''' </summary>
  Private Sub btnTextanlegen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTextanlegen.Click
    Einstellungen_zurueckstellen()
    pnlRaum.Left = pnlTisch.Left
    pnlRaum.Top = pnlTisch.Top
    lblAnlegen = True
    txtText.Enabled = True
    chkFett.Enabled = True
    chkTextdrehen.Enabled = True
    chkKursiv.Enabled = True
    Loeschen = False
    lblLoeschen = False
    txtText.Focus()
  End Sub

  ''' <summary>
  ''' Enters label-move mode: both panels turn the inactive caption colour, all three group boxes
  ''' are set to False and every delete mode is switched off.
  ''' </summary>
  Private Sub btnTextverschieben_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTextverschieben.Click
    Einstellungen_zurueckstellen()
    Zusatzelemente_disablen()
    pnlRaum.Left = pnlTisch.Left
    pnlRaum.Top = pnlTisch.Top
    lblVerschieben = True
    pnlRaum.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
    pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
    Groupbox1_bearbeiten(False)
    Groupbox2_bearbeiten(False)
    Groupbox3_bearbeiten(False)
    lblLoeschen = False
    Loeschen = False
    Raum_Loeschen = False
  End Sub

  ''' <summary>
  ''' Enters label-delete mode; unlike the move handler, it passes True to both the reset call and
  ''' Groupbox2_bearbeiten.
  ''' </summary>
  Private Sub btnTextloeschen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTextloeschen.Click
    Einstellungen_zurueckstellen(True)
    Zusatzelemente_disablen()
    pnlRaum.Left = pnlTisch.Left
    pnlRaum.Top = pnlTisch.Top
    lblLoeschen = True
    Groupbox2_bearbeiten(True)
  End Sub

  ''' <summary>
  ''' Lets the user pick an image, which must sit directly in the Bitmaps folder under the current
  ''' cash directory. It places the image at 0,0 on the active panel and stores it under the next
  ''' free ID through NeuesBitmap_speichern.
  ''' </summary>
  Private Sub btnBitmapanlegen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBitmapanlegen.Click
    Dim aktCaption As String
    Dim i As Integer = 1
    Dim newID As Integer = 1
    Dim rawbild As String
    Dim Bild, aktBildroot As String
    Dim zielPanel As Panel
    Dim aktBild As PictureBox
    Dim anfang, laenge, ende As Integer
    Dim mitkein As String

    Try
      ' Room number 0 means no room is chosen, so a message is shown and nothing is added.
      If AktuelleRaumnummer = 0 Then
        Dim mb As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1530), clsTransTischplan.clsTrans.TransText(1058).Trim, 3, 1)
        mb.ShowDialog()
        Exit Try
      End If

      zielPanel = aktPanel()
      Einstellungen_zurueckstellen()

      rawbild = clsKassenverzeichnis.aktKassenverzeichnis
      aktBildroot = Path.Combine(rawbild, "Bitmaps")
      OpenFileDialog.InitialDirectory = aktBildroot

      OpenFileDialog.Filter = "Bilddateien (*.bmp, *.gif, *.jpg, *.ico)|*.bmp;*.gif;*.jpg;*.ico"

      If OpenFileDialog.ShowDialog() = DialogResult.OK Then
        aktBild = New PictureBox

        ' anfang is the length of the Bitmaps folder path, used below to cut that folder off the
        ' chosen file name.
        Bild = Path.Combine(clsKassenverzeichnis.aktKassenverzeichnis, "Bitmaps")
        anfang = Bild.Length

        rawbild = OpenFileDialog.FileName
        ' Cutting from the last separator leaves only the folder. Example: folder C:\K\Bitmaps (12
        ' characters) and file C:\K\Bitmaps\a.bmp (18 characters) give ende 12 and, after
        ' Remove(12, 6), C:\K\Bitmaps. That folder is compared with the Bitmaps folder
        ' case-insensitively, so files from other or nested folders are refused.
        ende = rawbild.LastIndexOf(Path.DirectorySeparatorChar)
        laenge = rawbild.Length

        mitkein = rawbild
        mitkein = mitkein.Remove(ende, laenge - ende)  ' lässt nur den Pfad ohne Dateinamen übrig
        If Bild.ToUpper <> mitkein.ToUpper Then
          Dim Hinweis As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1533), clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
          Hinweis.ShowDialog()
          Exit Try
        End If

        mitkein = rawbild
        ' The count works out to anfang + 1, which removes the folder and its separator; in the
        ' example, Remove(0, 13) leaves a.bmp, the name that is stored.
        rawbild = mitkein.Remove(0, laenge - (laenge - anfang) + 1)

        Bild = Path.Combine(clsKassenverzeichnis.aktKassenverzeichnis, "Bitmaps", rawbild)

        aktBild.Image = Image.FromFile(Bild)
        ' AutoSize makes the box take the image's own size, so the Width and Height saved below
        ' are the image's natural size. StretchImage is set only after saving, so later resizing
        ' scales the picture.
        aktBild.SizeMode = PictureBoxSizeMode.AutoSize
        aktBild.Left = 0
        aktBild.Top = 0
        aktBild.Enabled = True
        ' Looks for an ID by walking bmpDT: each row whose ID is not above the counter pushes it
        ' up by one. With rows in ascending order 1, 2, 4 this yields 3, the first gap; with 1, 2,
        ' 3 it yields 4; and with an empty table, 1.
        For Each cRow In bmpDT.Rows
          If i >= CInt(cRow("ID")) Then
            i = i + 1
            newID = i
          ElseIf i < CInt(cRow("ID")) Then
            newID = i
          Else
            newID = i
            Exit For
          End If
        Next cRow

        ' The caption joins the new ID and the current room, for example Picture3Raum 2, and
        ' serves as both Tag and Name of the new PictureBox.
        aktCaption = "Picture" & newID & "Raum " & Aktueller_Raum & ""

        aktBild.Tag = aktCaption
        aktBild.Name = aktCaption
        ' The mouse handlers are attached to this one box, so it can be handled in the move,
        ' resize and delete modes.
        AddHandler aktBild.MouseUp, AddressOf Bitmap_MouseUp
        AddHandler aktBild.MouseMove, AddressOf Bitmap_MouseMove
        AddHandler aktBild.MouseDown, AddressOf Bitmap_MouseDown

        zielPanel.Controls.Add(aktBild)
        NeuesBitmap_speichern(newID, rawbild, 0, 0, aktBild.Width, aktBild.Height, aktCaption)
        Tischplan_geaendert = True
        aktBild.SizeMode = PictureBoxSizeMode.StretchImage
      End If
      Loeschen = False
      lblLoeschen = False
    Catch ex As Exception
      ' Any failure ends the form after a message and the code Fehler sent through
      ' Tischnummer_uebergeben. When Datenbank_nichtgefunden was set, the flag is cleared first
      ' and a different message text is used.
      If Datenbank_nichtgefunden Then
        Dim Hinweis As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1500) & ex.Message & "!", clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
        Hinweis.ShowDialog()
        Tischnummer_uebergeben("Fehler")
        Datenbank_nichtgefunden = False
        Me.Close()
        Exit Sub
      Else
        Dim Hinweis As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1501) & ex.Message & "!", clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
        Hinweis.ShowDialog()
        Tischnummer_uebergeben("Fehler")
        Me.Close()
        Exit Sub
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Enters bitmap-move mode, with the same colouring and group-box setup as label moving but using
  ''' the pb flags.
  ''' </summary>
  Private Sub btnBitmapverschieben_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBitmapverschieben.Click
    Einstellungen_zurueckstellen()
    pbVerschieben = True
    pnlRaum.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
    pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
    Groupbox1_bearbeiten(False)
    Groupbox2_bearbeiten(False)
    Groupbox3_bearbeiten(False)
    pbLoeschen = False
    Loeschen = False
    Raum_Loeschen = False
  End Sub

  Private Sub btnBitmaploeschen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBitmaploeschen.Click
    Einstellungen_zurueckstellen()

    pbLoeschen = True
    Groupbox1_bearbeiten(True)
  End Sub

  ''' <summary>
  ''' Enters bitmap-resize mode after setting both the minimum button size and clsMaximieren's table
  ''' size to 50 by 50.
  ''' </summary>
  Private Sub btnBitmapveraendern_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBitmapveraendern.Click
    clsMaximieren.Tischlaenge = 50
    clsMaximieren.Tischhoehe = 50
    buttonMindestWidth = 50
    buttonMindestHeight = 50
    Einstellungen_zurueckstellen()
    pbVeraendern = True
    pnlTisch.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
    Groupbox3_bearbeiten(False)
    pbLoeschen = False
    Loeschen = False
    Raum_Loeschen = False
  End Sub

  ''' <summary>
  ''' Saves the plan before handing control back through TischRetour.
  ''' </summary>
  Private Sub btnChip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChip.Click
    Datenbank_sichern()
    TischRetour()
  End Sub

  ''' <summary>
  ''' Leaves the plan for the Z function: assignment buttons are reset, any pending action is
  ''' cancelled, data is saved, the info button and Stammgast_info are reset, and Z is handed over.
  ''' When Tischzusammenaufheben is set, the buttons are additionally disabled after the cancel.
  ''' </summary>
  Private Sub btnZimmer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZimmer.Click
    Dim aktFarbe As Color
    btnAufheben.ForeColor = Color.Aqua

    Zuordnungsbuttons_zurueckstellen()

    If Tischzusammenaufheben Then
      cmdAbbrechen_Click(sender, e)
      Buttons_enablen(False)
    Else
      cmdAbbrechen_Click(sender, e)
    End If


    Datenbank_sichern()
    btnInfo.BackColor = Color.FromArgb(0, 78, 152)
    Stammgast_info = False
    Tischnummer_uebergeben("Z")

    ' Both branches close the form, with or without mitKellnerschloss.
    If mitKellnerschloss Then
      Me.Close()
    Else

      Me.Close()

    End If
  End Sub

  ''' <summary>
  ''' Same exit path as the Z button but hands over F. It also stops timerBelegteTische and resets
  ''' vglbelegteTischeDT.
  ''' </summary>
  Private Sub btnFunktionen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFunktionen.Click
    Dim aktFarbe As Color
    btnAufheben.ForeColor = Color.Aqua

    Datenbank_sichern()
    Tischnummer_ermitteln()
    Zuordnungsbuttons_zurueckstellen()
    If Tischzusammenaufheben Then
      cmdAbbrechen_Click(sender, e)
      Buttons_enablen(False)
    Else
      cmdAbbrechen_Click(sender, e)
    End If

    btnInfo.BackColor = Color.FromArgb(0, 78, 152)
    Stammgast_info = False

    Tischnummer_ermitteln()
    Tischnummer_uebergeben("F")
    timerBelegteTische.Enabled = False
    vglbelegteTischeDT = 0

    ' Without mitKellnerschloss, the form first runs belegteTisch_fokusieren(False) and
    ' Panel_loeschen(True) and gets the keypad button caption back, so it is left in its normal
    ' state before closing.
    If mitKellnerschloss Then
      Me.Close()
    Else
      belegteTisch_fokusieren(False)
      '08.04.19 - Funktionstasten nicht nur bei Z zur Verfügung stellen

      Panel_loeschen(True)
      btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1039)
      Me.Close()
    End If

  End Sub

  ''' <summary>
  ''' Exit path for the K function. Unlike F, it saves only after the cancel step and leaves the
  ''' timer running.
  ''' </summary>
  Private Sub btnKartei_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKartei.Click
    Dim aktFarbe As Color
    btnAufheben.ForeColor = Color.Aqua

    Zuordnungsbuttons_zurueckstellen()
    Tischnummer_ermitteln()
    If Tischzusammenaufheben Then
      cmdAbbrechen_Click(sender, e)
      Buttons_enablen(False)
    Else
      cmdAbbrechen_Click(sender, e)
    End If

    Datenbank_sichern()


    btnInfo.BackColor = Color.FromArgb(0, 78, 152)
    Stammgast_info = False
    Tischnummer_uebergeben("K")

    If mitKellnerschloss Then
      Me.Close()
    Else
      belegteTisch_fokusieren(False)
      Panel_loeschen(True)
      btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1039)
      Me.Close()
    End If

  End Sub

  ''' <summary>
  ''' Enters room-rename mode with the room panel at its stored position pnlRaumL and pnlRaumT.
  ''' </summary>
  Private Sub btnRAUMbenennen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRAUMbenennen.Click
    Einstellungen_zurueckstellen()
    pnlRaum.Left = pnlRaumL
    pnlRaum.Top = pnlRaumT
    Raumumbenennen = True
    pnlRaum.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
    Groupbox1_bearbeiten(False)
    Raum_Loeschen = False
    Dim Ctrl As System.Windows.Forms.Control

    ' When room numbers are restricted, the room buttons are rebuilt. The first button whose name
    ' starts with Raum and whose Tag equals origRaumnummer is then drawn black on white, and the
    ' search stops there.
    If Raumnummern_eingeschraenkt Then
      Zimmer_disablen()
      CreateRaum(True)
      For Each Ctrl In Me.Controls

        If TypeOf Ctrl Is Button Then
          If Ctrl.Name.Substring(0, 4) = "Raum" Then
            If CInt(CType(Ctrl, Button).Tag) = origRaumnummer Then
              Ctrl.ForeColor = Color.Black
              Ctrl.BackColor = Color.White
              Exit For
            End If
          End If
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' The keypad digit buttons each pass their digit to Ziffern_eingeben, which builds the number in
  ''' txtTischeingabe.
  ''' </summary>
  Private Sub btnTE0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE0.Click
    Ziffern_eingeben(0)
  End Sub

  Private Sub btnTEKomma_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTEKomma.Click
    ' The separator key sends "." when Kultur_Schweiz is set and "," otherwise, matching the zero
    ' text set elsewhere. Focus then goes back to the keypad panel.
    If Kultur_Schweiz Then
      Ziffern_eingeben(".")
    Else
      Ziffern_eingeben(",")
    End If
    pnlNummernblock.Focus()
  End Sub

  Private Sub btnTE1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE1.Click
    Ziffern_eingeben(1)
  End Sub

  Private Sub btnTE2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE2.Click
    Ziffern_eingeben(2)
  End Sub

  Private Sub btnTE3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE3.Click
    Ziffern_eingeben(3)
  End Sub

  Private Sub btnTE4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE4.Click
    Ziffern_eingeben(4)
  End Sub

  Private Sub btnTE5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE5.Click
    Ziffern_eingeben(5)
  End Sub

  Private Sub btnTE6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE6.Click
    Ziffern_eingeben(6)
  End Sub

  Private Sub btnTE7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE7.Click
    Ziffern_eingeben(7)
  End Sub

  Private Sub btnTE8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE8.Click
    Ziffern_eingeben(8)
  End Sub

  Private Sub btnTE9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTE9.Click
    Ziffern_eingeben(9)
  End Sub

  ''' <summary>
  ''' Clears the entry: both decimal-place flags, the separator-pressed flag and the entry lock are
  ''' reset, the separator key is re-enabled, and the box shows zero in the current separator style.
  ''' </summary>
  Private Sub btnTEloeschen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTEloeschen.Click
    ErsteNachkommastelle = False
    ZweiteNachkommastelle = False
    Kommabereitsgedrueckt = False
    Nummerneingabe_sperren = False
    btnTEKomma.Enabled = True
    If Kultur_Schweiz Then
      txtTischeingabe.Text = "0.00"
    Else
      txtTischeingabe.Text = "0,00"
    End If
    txtTischeingabe.Focus()
  End Sub

  ''' <summary>
  ''' Toggles the keypad. Opening it hides the pseudo-table list, cancels any pending action, resets
  ''' the entry state, builds the buttons for occupied tables and shows the operator name. Closing
  ''' cancels, clears the panel and restores the button caption.
  ''' </summary>
  Private Sub btnZiffernblock_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZiffernblock.Click

    Zuordnungsbuttons_zurueckstellen()

    If Not pnlNummernblock.Visible Then
      lstbPseudotische.Visible = False
      Kommatische_unsichtbar()
      If Tischzusammenaufheben Then
        cmdAbbrechen_Click(sender, e)
        Buttons_enablen(False)
      Else
        cmdAbbrechen_Click(sender, e)
      End If

      btnAufheben.ForeColor = Color.Aqua
      pnlNummernblock.Left = pnlTisch.Left
      pnlNummernblock.Top = pnlTisch.Top
      ErsteNachkommastelle = False
      ZweiteNachkommastelle = False
      Kommabereitsgedrueckt = False
      Nummerneingabe_sperren = False
      btnTEKomma.Enabled = True

      If Kultur_Schweiz Then
        txtTischeingabe.Text = "0.00"
        btnTEKomma.Text = "."
      Else
        txtTischeingabe.Text = "0,00"
        btnTEKomma.Text = ","
      End If

      ' While the keypad is open, the toggle button shows text 1058 and not its normal caption
      ' 1039.
      btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1058).Trim
      Belegtetischbuttons_erzeugen()
      aktbelegterTischpanel = 1
      lblBedienerbel.Text = lblBediener.Text
      lblBedienerbel.Visible = True
      pnlNummernblock.Visible = True
      Panel_loeschen(False)
      txtTischeingabe.Focus()

    Else
      cmdAbbrechen_Click(sender, e)

      Panel_loeschen(True)
      lblBedienerbel.Visible = False
      btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1039)

    End If

  End Sub

  ''' <summary>
  ''' Accepts the keypad number. It saves first, then ignores a zero entry by refocusing the box,
  ''' and resets the entry when a value below 1 such as 0.50 was typed. Otherwise it hands over the
  ''' number and a billing target, then closes the form.
  ''' </summary>
  Private Sub btnTEok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTEok.Click
    Dim pos As Integer
    Dim Zimmernummer As Double
    Dim tempStr As String
    Dim Eingabe As String
    Datenbank_sichern()
    If Kultur_Schweiz Then
      If txtTischeingabe.Text = "" Then
        txtTischeingabe.Text = "0.00"
      End If
      If txtTischeingabe.Text <> "0.00" Then
        ' A value starting with zero and a separator is below 1 and is cleared via the clear
        ' handler instead of being accepted.
        If txtTischeingabe.Text.StartsWith("0.", StringComparison.Ordinal) Then
          btnTEloeschen_Click(sender, e)
          Exit Sub
        End If

        Zimmernummer = CDbl(Trim(txtTischeingabe.Text))

        Tischnummer_uebergeben(Zimmernummer)

        ' A number known as a guest gets billing target 0. A number known as a room keeps or
        ' splits its value. Any other number goes through Tischnr_Zimmerauslesen, whose result "0"
        ' also means target 0.
        If Tischnummer_alsGastvorhanden(Trim(CStr(Zimmernummer))) Then
          Rechnungstraeger_uebergeben(0)
        ElseIf Tischnummer_alsZimmervorhanden(Trim(CStr(Zimmernummer))) Then
          Eingabe = Trim(CStr(Zimmernummer))
          ' When the text form of a room number has a separator, the full value and then its whole
          ' part are both handed over; for example, 12.5 passes 12.5 and then 12.
          If Eingabe.IndexOf(".") <> (-1) Then
            Rechnungstraeger_uebergeben(Zimmernummer)
            pos = Eingabe.IndexOf(".")
            Eingabe = Eingabe.Substring(0, pos)
            Rechnungstraeger_uebergeben(CDbl(Eingabe))

          Else
            Rechnungstraeger_uebergeben(Zimmernummer)

          End If
        Else
          ' außerplanmässiger Gast
          ButtonDataset_erstellen(0, 13)
          tempStr = Trim(CStr(Tischnr_Zimmerauslesen(Zimmernummer)))

          If tempStr = "0" Then
            Rechnungstraeger_uebergeben(0)
          Else
            Rechnungstraeger_uebergeben(CDbl(tempStr))
          End If

        End If

        Panel_loeschen(True)
        lblBedienerbel.Visible = False
        btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1039)
        cmdAbbrechen_Click(sender, e)
        If mitKellnerschloss Then
          cmdAbbrechen_Click(sender, e)
          Me.Close()

        Else
          Me.Close()
        End If
      Else
        txtTischeingabe.Focus()
      End If
    Else
      ' Same flow as the branch above, but with "," as separator and "0,00" as the zero entry.
      If txtTischeingabe.Text = "" Then
        txtTischeingabe.Text = "0,00"
      End If
      If txtTischeingabe.Text <> "0,00" Then
        If txtTischeingabe.Text.StartsWith("0,", StringComparison.Ordinal) Then
          btnTEloeschen_Click(sender, e)
          Exit Sub
        End If

        Zimmernummer = CDbl(Trim(txtTischeingabe.Text))

        Tischnummer_uebergeben(Zimmernummer)

        If Tischnummer_alsGastvorhanden(Trim(CStr(Zimmernummer))) Then
          Rechnungstraeger_uebergeben(0)
        ElseIf Tischnummer_alsZimmervorhanden(Trim(CStr(Zimmernummer))) Then
          Eingabe = Trim(CStr(Zimmernummer))
          ' For example, 12,5 passes 12,5 to Rechnungstraeger_uebergeben and then 12.
          If Eingabe.IndexOf(",") <> (-1) Then
            Rechnungstraeger_uebergeben(Zimmernummer)
            pos = Eingabe.IndexOf(",")
            Eingabe = Eingabe.Substring(0, pos)
            Rechnungstraeger_uebergeben(CDbl(Eingabe))

          Else
            Rechnungstraeger_uebergeben(Zimmernummer)

          End If
        Else
          ' außerplanmässiger Gast
          ButtonDataset_erstellen(0, 13)
          tempStr = Trim(CStr(Tischnr_Zimmerauslesen(Zimmernummer)))

          If tempStr = "0" Then
            Rechnungstraeger_uebergeben(0)
          Else
            Rechnungstraeger_uebergeben(CDbl(tempStr))
          End If

        End If

        Panel_loeschen(True)
        lblBedienerbel.Visible = False
        btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1039)
        cmdAbbrechen_Click(sender, e)
        If mitKellnerschloss Then
          cmdAbbrechen_Click(sender, e)
          Me.Close()

        Else
          Me.Close()
        End If
      Else
        txtTischeingabe.Focus()

      End If


    End If
  End Sub
  ''' <summary>
  ''' Toggles the pseudo-table list. Opening hides the keypad, cancels any pending action, places
  ''' the list on the table panel's position and clears any old selection; a second click only
  ''' cancels.
  ''' </summary>
  Private Sub btnPseudotische_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPseudotische.Click
    Zuordnungsbuttons_zurueckstellen()

    If Not lstbPseudotische.Visible Then
      Kommatische_unsichtbar()
      pnlNummernblock.Visible = False
      If Tischzusammenaufheben Then
        cmdAbbrechen_Click(sender, e)
        Buttons_enablen(False)
      Else
        cmdAbbrechen_Click(sender, e)
      End If

      btnAufheben.ForeColor = Color.Aqua
      lstbPseudotische.Left = pnlTisch.Left
      lstbPseudotische.Top = pnlTisch.Top
      lstbPseudotische.Visible = True
      lstbPseudotische.ClearSelected()

    Else
      cmdAbbrechen_Click(sender, e)
    End If
  End Sub

  ''' <summary>
  ''' The selected entry is read from the list box itself: alBelegte_Tische, which filled it, is read
  ''' anew after that (every tick of timerBelegteTische, every rebuild) and then holds other tables.
  ''' </summary>
  Private Sub lstbPseudotische_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstbPseudotische.Click
    ' The loop walks the items up to the selected index to read that entry's text, which is parsed
    ' with CDbl.
    Dim indexpt As Integer = 0
    Dim listBoxSelectedValue As String
    Dim aktpseudotische As Double
    Dim selectedIndex As Integer = lstbPseudotische.SelectedIndex
    If selectedIndex = -1 Then
      Exit Sub
    End If
    If Not lstbPseudotische.Items.Count = 0 Then
      For Each listBoxSelectedValue In lstbPseudotische.Items
        If indexpt = selectedIndex Then
          aktpseudotische = CDbl(Trim(listBoxSelectedValue))
          Exit For
        End If
        indexpt = indexpt + 1
      Next
    End If
    ' Values above 10,000,000 are refused with a message and the entry is deselected, so the
    ' MouseUp handler has no flag to act on.
    If aktpseudotische > 10000000 Then
      Dim mb As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1534), clsTransTischplan.clsTrans.TransText(1058).Trim, 4, 1)
      mb.ShowDialog()

      Me.lstbPseudotische.SetSelected(selectedIndex, False)
    Else
      Tischnummer_uebergeben(aktpseudotische)
      ' This flag connects the click to the MouseUp handler. In WinForms, Click is raised before
      ' MouseUp, so the flag is already set when MouseUp checks it.
      ausListboxausgewaehlt = True
    End If

  End Sub

  ''' <summary>
  ''' Completes a list pick: only after a valid selection is the data saved and the form closed.
  ''' With mitKellnerschloss, cmdAbbrechen_Click runs first and is passed fresh empty EventArgs.
  ''' </summary>
  Private Sub lstbPseudotische_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstbPseudotische.MouseUp

    If ausListboxausgewaehlt Then
      Datenbank_sichern()

      If mitKellnerschloss Then
        Dim leereArgs As System.EventArgs = New EventArgs()
        cmdAbbrechen_Click(sender, leereArgs)
        Me.Close()

      Else
        Me.Close()
      End If
    End If
  End Sub

End Class
