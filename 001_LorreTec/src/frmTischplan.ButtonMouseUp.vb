' Mouse handlers for a table-plan form: table buttons are dragged or resized while the mouse
' moves, and on release they are kept inside the plan area and their changes saved, or, with no
' edit mode active, the clicked table is opened. Room buttons switch, delete or rename rooms. The
' handlers share form state: MoveMouseDown, MoveX/MoveY and bWidth/bHeight, which this file only
' reads, mode flags such as Buttons_verschieben and Buttons_veraendern, and the saved colors in
' origBackColor and origRaum*. Every handler catches any exception, shows a message, passes
' "Fehler" to Tischnummer_uebergeben and closes the form.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.threading
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Dragging and resizing can both run in one event if both flags are set. For resizing, the new
    ''' size is the starting size plus the cursor offset from the grab point, e.g. bHeight 40, MoveY
    ''' 35, e.Y 50 gives a height of 55.
    ''' </summary>
    Private Sub Button_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim bname As Button = CType(sender, Button)

        Try
            If MoveMouseDown Then
                ' e.X and e.Y are relative to the button, which moves with the cursor, so adding
                ' the offset from MoveX/MoveY keeps the grab point under the cursor, e.g. Left
                ' 100, MoveX 10, e.X 14 gives Left 104.
                bname.Left = CSng(bname.Left + (e.X - MoveX))
                bname.Top = CSng(bname.Top + (e.Y - MoveY))
            End If

            If Buttons_veraendern Then

                'sicherstellen, dass nur links der Button verändert werden kann
                If Not e.Button = Windows.Forms.MouseButtons.Left Then
                    Return
                End If

                'die nicht änderbaren Button überspringen
                If zusammengelegteTische_ausgeben(Trim(bname.Name)) Then
                    Return
                End If

                ' Names need at least four characters here, otherwise Substring throws and the
                ' Catch block closes the form. Buttons starting with "Zusa" get a fixed minimum of
                ' 3 pixels instead of buttonMindestWidth/Height.
                If bname.Name.Substring(0, 4) = "Zusa" Then
                    Dim bmindestWidth As Integer = 3
                    Dim bmindestHeight As Integer = 3

                    ' The test is bHeight + offset > minimum, rewritten. With bHeight 20 and
                    ' minimum 3, an offset of -15 gives height 5, while -18 leaves the height at
                    ' its last value and only raises it to 3 if it is already below 3.
                    If CInt(CSng(e.Y - MoveY)) > bmindestHeight - bHeight Then
                        bname.Height = CInt(bHeight + (e.Y - MoveY))
                    Else
                        If bname.Height < bmindestHeight Then
                            bname.Height = bmindestHeight
                        End If
                    End If
                    If CInt(CSng(e.X - MoveX)) > bmindestWidth - bWidth Then
                        bname.Width = CInt(bWidth + (e.X - MoveX))
                    Else
                        If bname.Width < bmindestWidth Then
                            bname.Width = bmindestWidth
                        End If
                    End If
                Else
                    ' The same rule as above, using the form-wide minimum sizes for ordinary table
                    ' buttons.
                    If CInt(CSng(e.Y - MoveY)) > buttonMindestHeight - bHeight Then
                        bname.Height = CInt(bHeight + (e.Y - MoveY))
                    Else
                        If bname.Height < buttonMindestHeight Then
                            bname.Height = buttonMindestHeight
                        End If
                    End If
                    If CInt(CSng(e.X - MoveX)) > buttonMindestWidth - bWidth Then
                        bname.Width = CInt(bWidth + (e.X - MoveX))
                    Else
                        If bname.Width < buttonMindestWidth Then
                            bname.Width = buttonMindestWidth
                        End If
                    End If
                End If


            End If
        Catch ex As Exception
            ' Datenbank_nichtgefunden only chooses between message texts 1500 and 1501 and is
            ' reset. Both branches report "Fehler" as the table number and close the form.
            If Datenbank_nichtgefunden Then
                Dim frmMessagebox As New frmMessagebox((TransText(1500) + ex.Message + "!"), (TransText(1058).Trim), 2, 1)
                frmMessagebox.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
            Else
                Dim frmMessagebox As New frmMessagebox((TransText(1501) + ex.Message + "!"), (TransText(1058).Trim), 2, 1)
                frmMessagebox.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Ends a drag or resize and keeps the button inside 0..maxXPosition/maxYPosition. It then
    ''' checks and stores the new geometry, resets the mode flags and saves the database. If no mode
    ''' flag is set, the click opens the table whose number comes from the Tag.
    ''' </summary>
    Private Sub Button_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim RaumS As String
        Dim bname As Button
        Try
            If Buttons_verschieben Then
                ' Clearing MoveMouseDown stops Button_MouseMove from moving the button any
                ' further.
                MoveMouseDown = False
            End If

            bname = CType(sender, Button)

            ' tagstring is the table number used for the position check, the room lookups and the
            ' hand-over below.
            Dim tagstring As String = ButtonTag_Bezeichnungauslesen(Trim(bname.Tag))

            If bname.Left < 0 Then

                bname.Left = 0
            End If

            If bname.Top < 0 Then
                bname.Top = 0
            End If
            ' In resize mode the button is cut back to the edge. Otherwise it is shifted left.
            ' With maxXPosition 800, Left 760 and Width 60, resizing gives Width 40 and Left 760,
            ' while moving gives Left 740.
            If bname.Left + bname.Width >= maxXPosition Then
                If Buttons_veraendern Then
                    bname.Width = maxXPosition - bname.Left
                End If
                bname.Left = maxXPosition - bname.Width
            End If
            ' Same clamping for the bottom edge, with maxYPosition and Height.
            If bname.Top + bname.Height >= maxYPosition Then
                If Buttons_veraendern Then
                    bname.Height = maxYPosition - bname.Top
                End If
                bname.Top = maxYPosition - bname.Height
            End If

            'Button muss verschoben werden
            If bname.Name = "" Then

            ElseIf bname.Name.Substring(0, 4) = "Zusa" Then
            Else
                ' Buttons with an empty name or a "Zusa" prefix skip the check. A "/" in the text
                ' passes 1 as the last argument, otherwise 0.
                If bname.Text.IndexOf("/") = -1 Then
                    ButtonPosition_pruefen(bname.Left, bname.Top, bname.Width, bname.Height, bname.Name, sender, False, tagstring, 0)
                Else
                    ButtonPosition_pruefen(bname.Left, bname.Top, bname.Width, bname.Height, bname.Name, sender, False, tagstring, 1)
                End If
            End If

            ' While Tischzusammen is set, nothing is saved: the button snaps back to
            ' BXAnfang/BYAnfang.
            If Not Tischzusammen Then
                If Buttons_verschieben Then
                    ' The moved table is saved first, then Kommatische_verschieben is called with
                    ' its Tag.
                    PositionsaenderungSpeichern(bname.Left, bname.Top, CStr(bname.Tag))
                    Kommatische_verschieben(Trim(bname.Tag), False)
                End If
                If Buttons_veraendern Then
                    GroessenaenderungSpeichern(bname.Width, bname.Height, CStr(bname.Tag), 0)
                    Kommatische_verschieben(Trim(bname.Tag), False)
                    Tischplan_geaendert = True
                End If
            Else
                bname.Left = BXAnfang
                bname.Top = BYAnfang
                Buttons_enablen(False)
            End If

            ' Both Tischzusammen and Tisch_nichtzusammengelegt are cleared in either branch, so a
            ' merge state lasts for one release only. If a merge happened, move mode ends and
            ' Zusatzelemente_disablen runs.
            If Not Tischzusammen Then
                If Buttons_verschieben Then
                    Buttons_verschieben = True
                    Verschieben = True
                    Buttons_enablen(True)
                ElseIf Buttons_veraendern Then
                    Buttons_veraendern = True
                    Veraendern = True

                End If
            Else
                If Not Tisch_nichtzusammengelegt Then
                    If Buttons_verschieben Then
                        Buttons_verschieben = False
                        Verschieben = False
                        Buttons_enablen(False)
                    ElseIf Buttons_veraendern Then
                        Buttons_veraendern = True
                        Veraendern = True
                    End If
                    Zusatzelemente_disablen()
                    Tischzusammen = False
                    Tisch_nichtzusammengelegt = False
                Else
                    If Buttons_verschieben Then
                        Buttons_verschieben = True
                        Verschieben = True
                        Buttons_enablen(True)
                    ElseIf Buttons_veraendern Then
                        Buttons_veraendern = True
                        Veraendern = True
                        Buttons_enablen(True)
                    End If
                    Tischzusammen = False
                    Tisch_nichtzusammengelegt = False
                End If
            End If
            ' The colors saved by ZButton_MouseDown are restored only when none of the listed
            ' modes is active.
            If Not Tischnummer And Not Einfaerben And Not Tisch_Komma And Not Winkel And Not Buttons_veraendern And Not Einfaerben_beginn And Not Tisch_nicht_oeffnen Then
                bname.BackColor = origBackColor
                bname.ForeColor = origForecolor
            End If
            ' Runs on every release that gets this far, including the path that opens a table.
            Datenbank_sichern()

            ' The table is opened only when every edit and display mode flag is off.
            If Not Tischnummer And Not Loeschen And Not Einfaerben And Not Tisch_Komma And Not Tischzusammenaufheben And Not Winkel And Not Buttons_verschieben And Not Buttons_veraendern And Not Kommatisch_sichtbar And Not Einfaerben_beginn And Not Tisch_nicht_oeffnen Then
                ButtonDataset_erstellen(0, 13)

                ' The room part lies between the slash and one character before the hyphen. For
                ' "7/Zi 12 -x" the slash is at 1 and the hyphen at 8, so RaumS is Substring(2, 5)
                ' = "Zi 12". If the hyphen is missing or lies within two characters of the slash,
                ' RaumS is left without a value.
                If bname.Text.IndexOf("/") <> -1 Then
                    Dim intposslash As Integer = bname.Text.IndexOf("/")
                    Dim intposbindestrich As Integer = bname.Text.IndexOf("-")
                    If intposslash + 2 >= intposbindestrich Then
                    Else
                        RaumS = bname.Text.Substring(intposslash + 1, intposbindestrich - intposslash - 2)
                    End If
                Else
                    RaumS = Trim(bname.Text)
                End If

                ' A text equal to the table number is a plain table and opens only if
                ' Tischnr_Zimmerauslesen returns 0. Otherwise the text holds a room number, taken
                ' from the fourth character on ("Zi 12" gives 12), and it must map back to this
                ' table.
                If RaumS = tagstring Then
                    If Tischnr_Zimmerauslesen(CLng(tagstring)) = 0 Then
                        Rechnungstraeger_uebergeben(Nothing)
                    Else
                        Dim frmMessagebox As New frmMessagebox((TransText(1504) + tagstring + TransText(1505)), (TransText(1058).Trim), 4, 1)
                        frmMessagebox.ShowDialog()
                        Tisch_nicht_oeffnen = False
                        ' When the table may not be opened, the buttons of Aktueller_Raum and the
                        ' room list are rebuilt and the handler exits before the hand-over.
                        ButtonDataset_erstellen(Aktueller_Raum, 1)
                        nurButtons_neuaufbauen()
                        ZimmerListbox_auslesen()
                        Exit Sub
                    End If
                Else
                    Dim strZimmernr As String = RaumS
                    strZimmernr = strZimmernr.Substring(3)
                    If Zimmernr_Tischauslesen(CLng(strZimmernr)) = CLng(tagstring) Then
                        Rechnungstraeger_uebergeben(CDbl(strZimmernr))
                    Else
                        Dim frmMessagebox As New frmMessagebox((TransText(1506) + tagstring + TransText(1507)), (TransText(1058).Trim), 4, 1)
                        frmMessagebox.ShowDialog()
                        Tisch_nicht_oeffnen = False
                        ButtonDataset_erstellen(Aktueller_Raum, 1)
                        nurButtons_neuaufbauen()
                        ZimmerListbox_auslesen()
                        Exit Sub
                    End If
                End If
                ' The table number is handed over and the cancel handler runs before the form
                ' closes. Both mitKellnerschloss branches close the form.
                Tischnummer_uebergeben(tagstring)
                cmdAbbrechen_Click(sender, e)
                bname.BackColor = origBackColor
                bname.ForeColor = origForecolor

                If mitKellnerschloss Then

                    Me.Close()
                Else
                    Me.Close()
                End If

            End If
            ' Reset after each release that does not leave early.
            Tisch_nicht_oeffnen = False
        Catch ex As Exception
            If Datenbank_nichtgefunden Then
                Dim frmMessagebox As New frmMessagebox((TransText(1500) + ex.Message + "!"), (TransText(1058).Trim), 2, 1)
                frmMessagebox.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
            Else
                Dim frmMessagebox As New frmMessagebox((TransText(1501) + ex.Message + "!"), (TransText(1058).Trim), 2, 1)
                frmMessagebox.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves the button's colors into origBackColor/origForecolor, which Button_MouseUp restores.
    ''' It then toggles the highlight: white becomes yellow and any other color becomes white,
    ''' always with black text.
    ''' </summary>
    Private Sub ZButton_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim bname As Button = CType(sender, Button)

        origBackColor = bname.BackColor
        origForecolor = bname.ForeColor
        If bname.BackColor.Equals(Color.White) Then
            bname.BackColor = Color.Yellow
            bname.ForeColor = Color.Black
        Else
            bname.BackColor = Color.White
            bname.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Room buttons act in one of three ways. With Raum_Loeschen the room is deleted after
    ''' confirmation, with Raum_umbenennen a property dialog opens, and otherwise the plan switches
    ''' to the room in the button's Tag. The shared prelude first resets the info button, the panel
    ''' and the input focus.
    ''' </summary>
    Private Sub Raum_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim bname As Button = CType(sender, Button)
        Dim PosY = bname.Top
        Try
            vglZimmeraktiv = False
            Panel_loeschen(True)
            belegteTisch_fokusieren(False)

            btnZiffernblock.Text = TransText(1039)
            If Tischzusammenaufheben Then
                Einstellungen_zurueckstellen()
                Buttons_enablen(False)
            End If
            AktuellerPanel.Visible = False
            aktuellgedrueckterZimmerbutton = 0
            btnInfo.BackColor = Color.FromArgb(&H0, &H4E, &H98)
            btnInfo.Visible = False
            btnName.Visible = True
            chkTiBedG.Visible = False
            Stammgast_info = False
            txtTischeingabe.Focus()

            ' Answering No leaves everything unchanged. Otherwise the room's tables, labels,
            ' bitmaps and records are removed and its button is hidden.
            If Raum_Loeschen Then
                Dim frmMessagebox As New frmMessagebox(TransText(1502), (TransText(1058).Trim), 5, 2)
                If frmMessagebox.ShowDialog = Windows.Forms.DialogResult.No Then
                    Exit Sub
                Else

                    Zimmerauswahlbutton_sichtbar(False, False, False)
                    ButtonDataset_erstellen(bname.Tag, 1)
                    Raum_ZimmerTischloeschen(bname.Tag)
                    Dim paktuell As Panel = aktPanel()
                    Dim psAnzahl As Panel = aktPanel(bname.Tag)
                    ' If the deleted room's panel is the current one, it is emptied and hidden.
                    ' Otherwise the current panel is hidden and shown again further down.
                    If paktuell Is psAnzahl Then
                        psAnzahl.Controls.Clear()
                        psAnzahl.Visible = False
                    Else
                        paktuell.Visible = False
                    End If
                    Label_loeschen(bname.Tag)
                    Bitmap_loeschen(bname.Tag)
                    Raeume_loeschen(bname.Tag, 1, "Raum")
                    Tischplan_geaendert = True
                    bname.Visible = False
                    ' Panels are rebuilt for Aktueller_Raum only when Panel_aufgebaut reports that
                    ' none is built.
                    If Not Panel_aufgebaut() Then
                        BelegteTische_einlesen()
                        ButtonDataset_erstellen(Aktueller_Raum, 1)

                        CreateButtons()
                        CreateLabel()
                        CreateBitmap()
                        Panel_aktivieren()
                    End If

                    Dim p As Panel = aktPanel()
                    p.Visible = True
                    Dim intzaehler As Integer = dtRaumAuslesen.Rows.Count
                    ' The parity of the remaining rows in dtRaumAuslesen decides which room
                    ' selection buttons are shown.
                    If intzaehler Mod 2 = 0 Then
                        Zimmerauswahlbutton_sichtbar(True, False, False)
                    Else
                        Zimmerauswahlbutton_sichtbar(True, True, True)
                    End If
                    Raumnummer_uebergeben(Aktueller_Raum)
                    GleicherRaum = Aktueller_Raum
                    ' Highlights the first room button whose Tag matches Aktueller_Raum and stores
                    ' its colors, so the next room switch can restore them.
                    For Each ctrl As Control In Me.Controls
                        If TypeOf ctrl Is Button Then
                            If ctrl.Name.Substring(0, 4) = "Raum" Then
                                If CInt(ctrl.Tag) = Aktueller_Raum Then
                                    origRaumBackcolor = ctrl.BackColor
                                    origRaumForecolor = ctrl.ForeColor
                                    origRaumnummer = Aktueller_Raum
                                    ctrl.BackColor = Color.White
                                    ctrl.ForeColor = Color.Black
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    Exit Sub
                End If

            ElseIf Raum_umbenennen Then

                ' A highlighted (white) button first gets its stored colors back, so the dialog
                ' receives the room's own colors.
                Dim frm As New frmProperty
                If bname.BackColor.Equals(Color.White) Then
                    bname.BackColor = origRaumBackcolor
                    bname.ForeColor = origRaumForecolor
                End If
                ' The Tag is converted implicitly. A non-numeric Tag throws and ends in the Catch
                ' block.
                Dim intTag As Integer = Trim(bname.Tag)
                Dim intIndex As Integer = Raumnummer_Indexausgeben(intTag)
                Dim intBackcolor As Integer = Color.FromArgb(bname.BackColor.ToArgb).ToArgb
                Dim intForecolor As Integer = Color.FromArgb(bname.ForeColor.ToArgb).ToArgb
                Dim strFont As String = bname.Font.Name
                ' Dividing by FaktorAufloesungX removes the resolution scaling from the font size
                ' passed to the dialog.
                Dim sngSize As Single = CSng(bname.Font.Size / FaktorAufloesungX)
                Dim strText As String = bname.Text
                Dim intMaxAnzahl As Integer = Raumhoechstanzahl_ausgeben()
                ' The dialog offset is scaled by clsFaktor and uses different base values when
                ' clsMaximieren.POSmax is set.
                If Not clsMaximieren.POSmax Then
                    frm.Left = Me.Left + CInt(414 * clsFaktor.FaktorX)
                    frm.Top = Me.Top + CInt(153 * clsFaktor.FaktorY)
                Else
                    frm.Left = Me.Left + CInt(411 * clsFaktor.FaktorX)
                    frm.Top = Me.Top + CInt(134 * clsFaktor.FaktorY)
                End If
                frm.Show_Raum(intTag, strText, intBackcolor, intForecolor, strFont, sngSize, intIndex, intMaxAnzahl)
            Else
                'Tag die Raum-ZimmernummerAnzeigen
                If Not Zimmernrgedrueckt Then
                    ' Clicking the room that is already shown does nothing, unless
                    ' Zimmernrgedrueckt is set.
                    If GleicherRaum = CInt(Trim(bname.Tag)) Then

                        Exit Sub
                    End If

                End If
                'Kommatische wieder unsichtbar machen
                If Komma_Tischname <> "" Then
                    'mit Kommatischnamen als Parameter
                    Kommatische_sichtbar(Komma_Tischname, False)
                    ' Open Komma tables are hidden before the room changes.
                    Kommatisch_sichtbar = False
                    Komma_Tischname = ""
                End If

                ' paktuell is taken before Aktueller_Raum changes and p after it, so the old panel
                ' is hidden and the new one shown.
                Dim paktuell As Panel = aktPanel()

                paktuell.Visible = False
                Aktueller_Raum = Trim(bname.Tag)
                ButtonDataset_erstellen(Aktueller_Raum, 1)
                Raumnummer_uebergeben(Aktueller_Raum)
                GleicherRaum = Aktueller_Raum

                Dim p As Panel = aktPanel()
                p.Visible = True

                ' Comparing an Integer with Nothing tests for 0, i.e. for no room highlighted yet.
                ' The previous room button gets its colors back unless Zimmernrgedrueckt is set,
                ' and every "zimZ" button is reset to black on pale green.
                If Not origRaumnummer = Nothing Then
                    For Each ctrl As Control In Me.Controls
                        If TypeOf ctrl Is Button Then
                            If ctrl.Name.Substring(0, 4) = "Raum" Then
                                If CInt(ctrl.Tag) = origRaumnummer Then
                                    If Not Zimmernrgedrueckt Then
                                        ctrl.BackColor = origRaumBackcolor
                                        ctrl.ForeColor = origRaumForecolor
                                    End If
                                End If
                            ElseIf ctrl.Name.Substring(0, 4) = "zimZ" Then
                                ctrl.ForeColor = Color.Black
                                ctrl.BackColor = Color.PaleGreen
                            End If
                        End If
                    Next
                End If
                ' The new room's colors are stored before it turns white, and they are restored on
                ' the next switch.
                origRaumBackcolor = bname.BackColor
                origRaumForecolor = bname.ForeColor
                origRaumnummer = CInt(bname.Tag)
                bname.BackColor = Color.White
                bname.ForeColor = Color.Black
                Zimmernrgedrueckt = False
            End If
        Catch ex As Exception
            ' Same error handling as in the other handlers: a message, "Fehler" as the table
            ' number, then the form closes.
            If Datenbank_nichtgefunden Then
                Dim frmMessagebox As New frmMessagebox((TransText(1500) + ex.Message + "!"), (TransText(1058).Trim), 2, 1)
                frmMessagebox.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
            Else
                Dim frmMessagebox As New frmMessagebox((TransText(1501) + ex.Message + "!"), (TransText(1058).Trim), 2, 1)
                frmMessagebox.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
            End If
        End Try
    End Sub

End Class
