Option Strict Off
Option Explicit On
Partial Public Class frmTischplan
	Inherits System.Windows.Forms.Form
	
	
#Region "ButtonDown"
	''' <summary>
	''' There is no Handles clause, so this runs only for buttons whose MouseDown has been attached
	''' with AddHandler. sender is cast to Button throughout. The highlighting and Tag reading come
	''' before the Try, so an exception there is not caught by the Catch below.
	''' </summary>
	Private Sub Button_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		
		Dim mButton As System.Windows.Forms.Button
		Dim sButtonTischnummer As String
        ' Holds the index of the culture's decimal separator in the Tag; -1 means the Tag has
        ' none.
        Dim Schweiz_komma As Integer
        Dim sKey As String
        ' Reused for three values: the TischButton column of the matching dtAllgemein row, an ARGB
        ' color when recoloring, and the value returned by Tischnr_Zimmerauslesen in the room and
        ' guest checks.
        Dim dBC As Long
        Dim frmPRO As frmProperty
        ' Holds the index of "-" in the button text and is then turned into the distance from "/"
        ' to "-" when the linked number is parsed.
        Dim iPosY As Integer
        Dim dlgMSG As frmMessagebox
        Dim gedrueckterButton As System.Windows.Forms.Button

        Dim iBC As Integer
        Dim iFC As Integer
        Dim sFont As String
        Dim bFontsize As Single
        Dim Button As String

        ' Despite its name, this holds the index of "/" in the button text during the parse of the
        ' linked number.
        Dim iDialogHeight As Integer
        ' Stays at its default 0 unless the separator search in the selection branch runs. Later
        ' code reads 0, -1 and positive values as three different cases.
        Dim iKommaPos As Integer

        ' Reused for the trimmed button caption, the number cut from the button text, and the
        ' button name with its separator part removed.
        Dim sFehlertext As String

        Dim ZimmerNr As Long
        Dim dlgMSGZ As frmMessagebox
        Dim dlgMSGB As frmMessagebox

        Dim dlgWinkel As frmMessagebox
        Dim dlgTisch_d As frmMessagebox

        Dim dlgMSG4 As frmMessagebox
        Dim dlgMSG5 As frmMessagebox
        Dim dlgMSG6 As frmMessagebox
        Dim dlgMSGB3 As frmMessagebox
        Dim intRaumbuttons_nachZaehlen As Integer
        Dim intRaumbuttons_zaehlen As Integer

        Dim dlgMSGZ1 As frmMessagebox
        Dim dlgMSGB1 As frmMessagebox
        ' Set to True when no room is selected but the button text contains "/". The save step is
        ' then skipped and only the unlink check on the parsed number applies.
        Dim fehlen As Boolean
        Dim dlgMSGB2 As frmMessagebox
        Dim groesse As String
        Dim bGedrueckt As System.Windows.Forms.Button
        Dim bZusaButtonProperty As System.Windows.Forms.Button

        Dim Ztisch As Long

        Dim dlgMSGA As frmMessagebox
        Dim dlgMSGF As frmMessagebox


        'Mausfarbe auf gelbändern 
        If Not Tischnummer And Not Einfaerben And Not Tisch_Komma And Not Winkel And Not Buttons_veraendern And Not Einfaerben_beginn Then
            ' Saves the colors before the highlight changes them. When any of the flags above is
            ' set this block is skipped, so origBackColor and origForecolor keep the values stored
            ' by an earlier press.
            origBackColor = CType(sender, System.Windows.Forms.Button).BackColor
            origForecolor = CType(sender, System.Windows.Forms.Button).ForeColor
            ' Acts as a toggle: a white button turns yellow and any other color turns white. The
            ' text is set to black in both cases.
            If CType(sender, System.Windows.Forms.Button).BackColor.Equals(System.Drawing.Color.White) Then
                CType(sender, System.Windows.Forms.Button).BackColor = System.Drawing.Color.Yellow
                CType(sender, System.Windows.Forms.Button).ForeColor = System.Drawing.Color.Black
            Else
                CType(sender, System.Windows.Forms.Button).BackColor = System.Drawing.Color.White
                CType(sender, System.Windows.Forms.Button).ForeColor = System.Drawing.Color.Black
            End If
        End If

        ' The table number comes from the trimmed Tag. Later CLng and CDbl calls need it to be
        ' numeric; if it is not, they throw inside the Try and end in the Catch, which closes the
        ' form.
        sButtonTischnummer = ButtonTag_Bezeichnungauslesen(Trim(CType(sender, System.Windows.Forms.Button).Tag))
        ' Runs on every press, before any mode is checked. Paths that change data call it again
        ' with (Aktueller_Raum, 1) before they rebuild the buttons.
        ButtonDataset_erstellen(0, 13)

        ' Every exception from here to End Try ends in the Catch, which closes the whole form, not
        ' just the current action.
        Try
            If Tischnummer Then
                ' A new property form is created on each press. Both paths below place it relative
                ' to this form before showing it.
                frmPRO = New frmProperty
                ' MessageBox fuer Tischnummern eingeben
                gedrueckterButton = CType(sender, System.Windows.Forms.Button)

                'Tischnummer auslesen

                ' feststellen ob tisch belegt ist
                If Tisch_belegt(sButtonTischnummer) Then
                    ' An occupied table cannot get a number. It returns without a message, and no
                    ' highlight was applied in this mode.
                    Exit Sub
                End If
                ' feststellen ob tisch ein zimmer ist
                If Not Tischnr_Zimmerauslesen(CLng(sButtonTischnummer)) = 0 Then
                    'Tisch ist ein Zimmer dann Tischnummer nicht vergebbar
                    '  pruefen ob Tischnummer eingegeben werden soll oder ob Property eingestellt werden soll
                    Button = Trim(CType(gedrueckterButton.Tag, System.String))

                    'BackColor eintragen
                    iBC = System.Drawing.Color.FromArgb(gedrueckterButton.BackColor.ToArgb).ToArgb
                    ' A table linked to a room opens the property form in its linked variant, with
                    ' no number entry. Colors and font are taken from the pressed button.
                    iFC = System.Drawing.Color.FromArgb(gedrueckterButton.ForeColor.ToArgb).ToArgb
                    sFont = gedrueckterButton.Font.Name
                    ' The font size is divided by the resolution factor. For example, a 12 pt
                    ' button font with FaktorAufloesungX 1.5 is passed as 8.
                    bFontsize = gedrueckterButton.Font.Size / FaktorAufloesungX
                    ' The offsets depend on the maximized state, 398/156 or 395/135, and each is
                    ' scaled by clsFaktor. With FaktorX 1.25 the form opens 498 pixels right of
                    ' this form (CInt rounds 497.5 to the even 498).
                    If Not clsMaximieren.POSmax Then
                        frmPRO.Left = Me.Left + CInt(398 * clsFaktor.FaktorX)
                        frmPRO.Top = Me.Top + CInt(156 * clsFaktor.FaktorY)
                    Else
                        frmPRO.Left = Me.Left + CInt(395 * clsFaktor.FaktorX)
                        frmPRO.Top = Me.Top + CInt(135 * clsFaktor.FaktorY)
                    End If
                    ' iBC is passed for both color parameters, so the property form gets the same
                    ' back color twice.
                    frmPRO.Show_TischmitZuordnung(gedrueckterButton.Width, gedrueckterButton.Height, iBC, iBC, Button, iFC, sFont, bFontsize)
                    Exit Sub
                Else


                    ' Tischnummer eingeben
                    '  Überprüfung ob Kommapunkt enthalten ist
                    Button = Trim(CType(gedrueckterButton.Tag, System.String))
                    ' Pruefen ob Schweiz oder deutsche Einstellung
                    If Kultur_Schweiz Then
                        ' The separator depends on the culture setting, "." for Swiss and ","
                        ' otherwise. With the German setting a Tag such as "12,1" gives index 2,
                        ' and the press is ignored.
                        Schweiz_komma = Button.IndexOf(".")
                    Else
                        Schweiz_komma = Button.IndexOf(",")
                    End If

                    If Not Schweiz_komma = -1 Then
                        Exit Sub
                    End If
                    iBC = System.Drawing.Color.FromArgb(gedrueckterButton.BackColor.ToArgb).ToArgb


                    ' alle Tischnummern auslesen
                    For Each cRow In dtAllgemein.Rows
                        ' Linear scan of dtAllgemein for the row whose trimmed ButtonTag equals
                        ' this Tag. The first match wins. If no row matches, dBC stays 0. A DBNull
                        ' in TischButton would make the Int32 cast throw.
                        If Button = Trim(CType(cRow("ButtonTag"), System.String)) Then
                            dBC = CType(cRow("TischButton"), System.Int32)
                            Exit For
                        End If
                    Next

                    ' The trimmed caption is passed to the property form. An empty caption is
                    ' replaced by the string "0" below.
                    sFehlertext = Trim(gedrueckterButton.Text)

                    ' Has to run before frmPRO.Show, because AlleTischnummern is passed to the
                    ' property form there.
                    Alle_Tischnummern()

                    'Textfarbe, Schriftart, Schriftgröße auslesen
                    iFC = System.Drawing.Color.FromArgb(gedrueckterButton.ForeColor.ToArgb).ToArgb
                    sFont = gedrueckterButton.Font.Name
                    bFontsize = gedrueckterButton.Font.Size / FaktorAufloesungX


                    ' Property-Form aufstellen abhängig von der Auflösung
                    If Not clsMaximieren.POSmax Then
                        frmPRO.Left = Me.Left + CInt(398 * clsFaktor.FaktorX)
                        frmPRO.Top = Me.Top + CInt(156 * clsFaktor.FaktorY)
                    Else
                        frmPRO.Left = Me.Left + CInt(395 * clsFaktor.FaktorX)
                        frmPRO.Top = Me.Top + CInt(135 * clsFaktor.FaktorY)
                    End If

                    ' Aufruf Property-Form mit Name des Buttons wenn vorhanden
                    If sFehlertext = "" Then
                        ' Both calls differ only in the caption argument. They pass 0, the tag,
                        ' the scanned dBC, the number list, the text color, the font and the
                        ' unscaled size, then False and True.
                        frmPRO.Show(gedrueckterButton.Width, gedrueckterButton.Height, iBC, iBC, CStr(0), 0, Button, dBC, AlleTischnummern, iFC, sFont, bFontsize, False, True)
                    Else
                        frmPRO.Show(gedrueckterButton.Width, gedrueckterButton.Height, iBC, iBC, sFehlertext, 0, Button, dBC, AlleTischnummern, iFC, sFont, bFontsize, False, True)
                    End If

                    Exit Sub

                End If
            ElseIf Loeschen Then
                ' Löschen
                mButton = CType(sender, System.Windows.Forms.Button)
                ' überprüfen ob zusammengelegte buttons
                If zusammengelegteTische_ausgeben(Trim(mButton.Name)) Then
                    ' Deleting is refused when zusammengelegteTische_ausgeben returns True for the
                    ' button name.
                    Exit Sub
                End If

                ' feststellen ob tisch belegt ist
                If Tisch_belegt(sButtonTischnummer) Then
                    Exit Sub
                End If
                ' feststellen ob tisch ein zimmer ist
                If Not Tischnr_Zimmerauslesen(CLng(sButtonTischnummer)) = 0 Then
                    'Tisch ist ein Zimmer dann Tischnummer nicht vergebbar
                    dlgMSG = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1535), clsTransTischplan.clsTrans.TransText(1058).Trim, 4, 1)
                    ' A table linked to a room cannot be deleted. After the message the saved
                    ' colors undo the highlight.
                    dlgMSG.ShowDialog()
                    mButton.BackColor = origBackColor
                    mButton.ForeColor = origForecolor
                    Exit Sub
                End If
                ' Tischnummer löschen
                sKey = Trim(CType(mButton.Tag, System.String))
                ' The entry is removed by its trimmed Tag, the plan is marked as changed, and the
                ' button is only hidden, not removed from the form's controls.
                Button_loeschen(sKey)
                Tischplan_geaendert = True
                mButton.Visible = False

            ElseIf Einfaerben Then
                ' einfaerben

                mButton = CType(sender, System.Windows.Forms.Button)
                ' feststellen ob Tisch belegt ist wenn ja dann keine Farbänderung zulassen
                If Tisch_belegt(sButtonTischnummer) Then
                    Exit Sub
                End If
                'Datenbank aktuallisieren
                ' Tischnummer einfaerben

                mButton.BackColor = AktuelleFarbe
                sKey = Trim(CType(mButton.Tag, System.String))
                dBC = System.Drawing.Color.FromArgb(mButton.BackColor.ToArgb).ToArgb
                FarbeSpeichern(dBC, dBC, sKey)
                Tischplan_geaendert = True

            Else
                ' Reset on every press, because it decides whether the link is saved or only
                ' checked for removal.
                fehlen = False
                ' Links the room selected in the room list to the pressed table.
                If Zimmerauf_Tischzuordnen Then
                    'Zimmer auf Tisch ziehen
                    ' Zimmer auf Tischzuordnen  ZimmerlistBox auslesen
                    mButton = CType(sender, System.Windows.Forms.Button)
                    ' überprüfen ob Button leer
                    If mButton.Text = "" Then
                        ' Substring(0, 4) throws for a name shorter than four characters, which
                        ' ends in the Catch. Empty "Zusa" buttons are skipped without a message;
                        ' other empty buttons show one and lose their highlight.
                        If mButton.Name.Substring(0, 4) = "Zusa" Then
                            'MessageBox ausschalten

                        Else
                            dlgMSG4 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1536), clsTransTischplan.clsTrans.TransText(1058).Trim, 4, 1)
                            dlgMSG4.ShowDialog()
                            ' Reset mausbutton
                            mButton.BackColor = origBackColor
                            mButton.ForeColor = origForecolor
                        End If
                        Exit Sub

                    End If
                    '  überprüfen ob Tischnummer belegt ist
                    If Not Tischnummer_vorhanden(sButtonTischnummer) Then
                        ' An unknown table number cancels the operation through btnAbbrechen_Click
                        ' and rebuilds the room. Room buttons are counted before and after the
                        ' rebuild, and Zimmer_disablen runs only if the count changed.
                        dlgMSG5 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1537), clsTransTischplan.clsTrans.TransText(1538), 5, 1)
                        dlgMSG5.ShowDialog()
                        btnAbbrechen_Click(sender, e)
                        ' daten aktualisieren
                        intRaumbuttons_zaehlen = Raumbuttons_zaehlen()
                        Raum_neuaufbauen()
                        intRaumbuttons_nachZaehlen = Raumbuttons_zaehlen()
                        If Not intRaumbuttons_zaehlen = intRaumbuttons_nachZaehlen Then
                            Zimmer_disablen()
                        End If
                        Exit Sub
                    End If


                    ' pruefung welches Zimmer ausgewaehlt ist , zimmer fuer tischzuordnung 

                    ZimmerNr = ausgewaehlte_Zimmerzuordnung()

                    ' A returned 0 counts as no room selected. Then only a button whose text
                    ' contains "/" may go on, as the unlink case marked by fehlen.
                    If ZimmerNr = 0 Then
                        ' prüfen ob Tisch
                        If mButton.Text.IndexOf("/") = -1 Then
                            dlgMSG6 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1539), clsTransTischplan.clsTrans.TransText(1058).Trim, 4, 1)
                            dlgMSG6.ShowDialog()
                            ' Reset mausbutton
                            mButton.BackColor = origBackColor
                            mButton.ForeColor = origForecolor
                            Exit Sub
                        Else
                            fehlen = True
                        End If
                    End If
                    ' Reset before the call, so the check after the call reads False unless
                    ' Zimmer_Tisch_zugeordnet sets it.
                    Tischauf_Zimmer = False


                    ' When the table and room are already linked, the normal path only shows one
                    ' of two messages and rebuilds. The fehlen path instead parses the number from
                    ' the button text.
                    If Zimmer_Tisch_zugeordnet(CLng(sButtonTischnummer), ZimmerNr) Then
                        'Abfrage Tisch Auf Zimmermodus  an/aus
                        If Not fehlen Then
                            If Tischauf_Zimmer Then
                                dlgMSGB1 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1540) & " " & sButtonTischnummer & " " & clsTransTischplan.clsTrans.TransText(1541), clsTransTischplan.clsTrans.TransText(1058).Trim, 4, 1)
                                dlgMSGB1.ShowDialog()

                                ' Rebuild order used throughout: reload the button data for the
                                ' current room, redraw the buttons, then refill the room list at
                                ' the current selection.
                                ButtonDataset_erstellen(Aktueller_Raum, 1)
                                nurButtons_neuaufbauen()
                                ZimmerListbox_auslesen(lstbZimmerzuordnung.SelectedIndex)
                            Else

                                dlgMSGZ = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1542) & ZimmerNr & " " & clsTransTischplan.clsTrans.TransText(1543), clsTransTischplan.clsTrans.TransText(1058).Trim, 4, 1)
                                dlgMSGZ.ShowDialog()
                                ButtonDataset_erstellen(Aktueller_Raum, 1)
                                nurButtons_neuaufbauen()
                                ZimmerListbox_auslesen(lstbZimmerzuordnung.SelectedIndex)
                            End If

                            mButton.BackColor = origBackColor
                            mButton.ForeColor = origForecolor
                            Exit Sub
                        Else
                            ' Cuts the number between "/" and "-". For a text such as "A1 / Z 205
                            ' - X", "/" is at 3 and "-" at 11, so iPosY becomes 8 and Substring(7,
                            ' 3) gives "205". Without a "-" the length is negative and Substring
                            ' throws.
                            iDialogHeight = mButton.Text.IndexOf("/")
                            iPosY = mButton.Text.IndexOf("-")
                            iPosY = iPosY - iDialogHeight
                            sFehlertext = mButton.Text.Substring(iDialogHeight + 4, iPosY - 5)
                            ' When the parsed number equals the table's linked value, both undo
                            ' flags are set unless the table is occupied by a regular guest. Those
                            ' form-level flags are handled after this mode block.
                            If Tischnr_Zimmerauslesen(CLng(sButtonTischnummer)) = CLng(sFehlertext) Then
                                ' Zuordnung wird nicht geändert zimmernummer wird erhalten bleiben
                                If Tisch_belegt(sButtonTischnummer) Then
                                    If Zimmernr_istStammgast(CLng(sFehlertext)) Then
                                        'Zusammengelegt mit Zimmerzuordnung
                                        dlgMSGA = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1544), clsTransTischplan.clsTrans.TransText(1058).Trim, 4, 1)
                                        dlgMSGA.ShowDialog()
                                        mButton.BackColor = origBackColor
                                        mButton.ForeColor = origForecolor
                                        Exit Sub
                                    Else
                                        ' loeschen Zuordnung vom Tisch ! 
                                        Tischzusammenaufheben = True
                                        Zimmerzuordnungaufheben = True
                                    End If
                                Else
                                    Tischzusammenaufheben = True
                                    Zimmerzuordnungaufheben = True
                                End If
                            End If
                        End If
                    End If

                    ' Only the normal path saves. The regular-guest branch adds an occupancy check
                    ' that the other branch does not have.
                    If Not fehlen Then
                        If Not Zimmernr_istStammgast(ZimmerNr) Then
                            ' Test vergleich ob Zimmernummer identisch
                            If Not Trim(sButtonTischnummer) = ZimmerNr Then
                                ' Reached only when the table number differs from the room number;
                                ' the string is compared with the Long through implicit
                                ' conversion. A table number already used as a room or by a guest
                                ' is refused.
                                If Tischnummer_alsZimmervorhanden(sButtonTischnummer) Then
                                    dlgMSGB2 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1545), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                    dlgMSGB2.ShowDialog()
                                    mButton.BackColor = origBackColor
                                    mButton.ForeColor = origForecolor
                                    Exit Sub
                                End If
                                If Tischnummer_alsGastvorhanden(sButtonTischnummer) Then
                                    dlgMSGB2 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1545), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                    dlgMSGB2.ShowDialog()
                                    mButton.BackColor = origBackColor
                                    mButton.ForeColor = origForecolor
                                    Exit Sub
                                End If
                            End If

                            ' In Zusatztabelle speichern und bei SQL Datanbank und übergabe

                            NeueZimmerzuordnung_speichern(CLng(sButtonTischnummer), ZimmerNr)
                            ' After saving, the buttons are rebuilt and the room list is refilled
                            ' one entry below the current selection. Tisch_nicht_oeffnen is then
                            ' set so the table is not opened.
                            ButtonDataset_erstellen(Aktueller_Raum, 1)
                            nurButtons_neuaufbauen()
                            ZimmerListbox_auslesen(lstbZimmerzuordnung.SelectedIndex + 1)
                            mButton.BackColor = origBackColor
                            mButton.ForeColor = origForecolor
                            Bitmap_sendback()

                            Tisch_nicht_oeffnen = True
                            Exit Sub
                        Else

                            ' Same duplicate checks as the other branch, followed by a refusal
                            ' when the table is occupied.
                            If Not Trim(sButtonTischnummer) = ZimmerNr Then
                                If Tischnummer_alsZimmervorhanden(sButtonTischnummer) Then
                                    dlgMSGB2 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1545), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                    dlgMSGB2.ShowDialog()
                                    mButton.BackColor = origBackColor
                                    mButton.ForeColor = origForecolor
                                    Exit Sub
                                End If
                                If Tischnummer_alsGastvorhanden(sButtonTischnummer) Then
                                    dlgMSGB2 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1545), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                    dlgMSGB2.ShowDialog()
                                    mButton.BackColor = origBackColor
                                    mButton.ForeColor = origForecolor
                                    Exit Sub
                                End If
                            End If
                            If Tisch_belegt(sButtonTischnummer) Then
                                dlgMSGB3 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1547), clsTransTischplan.clsTrans.TransText(1058).Trim, 3, 1)
                                dlgMSGB3.ShowDialog()
                                mButton.BackColor = origBackColor
                                mButton.ForeColor = origForecolor
                                Exit Sub
                            End If
                            ' In Zusatztabelle speichern und bei SQL Datanbank und übergabe


                            NeueZimmerzuordnung_speichern(CLng(sButtonTischnummer), ZimmerNr)
                            ' Same save and rebuild sequence as the other branch, including the
                            ' shifted list index.
                            ButtonDataset_erstellen(Aktueller_Raum, 1)
                            nurButtons_neuaufbauen()
                            ZimmerListbox_auslesen(lstbZimmerzuordnung.SelectedIndex + 1)
                            mButton.BackColor = origBackColor
                            mButton.ForeColor = origForecolor

                            ' löschen button auf tisch und zimmerneuzuordnung

                            Bitmap_sendback()

                            Tisch_nicht_oeffnen = True
                            Exit Sub
                        End If
                    End If
                End If

                ' Tischzusammenaufheben is a form field. It can be set by the room-link parse
                ' above or by earlier code, and it is checked in every mode, before the split,
                ' drag and selection cases.
                If Tischzusammenaufheben Then
                    ' Zimmerzuordnung aufheben
                    ' feststellen ob das Tischnummer ein Zimmer ist
                    ' feststellen die Zuordnung des Zimmers
                    ' Prüfung ob Draufklicken auf Zusa-Property oder Tischneu
                    If Zimmerzuordnungaufheben Then

                        ' Removes the table's room link and rebuilds. Both undo flags used here
                        ' are cleared, Tisch_nicht_oeffnen is set, and btnAufheben turns aqua.
                        TischZimmerzugehoerigkeit_loeschen(CLng(sButtonTischnummer))
                        ' bei speichern alle Zimmerzuordnungen beseitigen und Daten übertragen und ab disable transfer
                        ButtonDataset_erstellen(Aktueller_Raum, 1)
                        Zimmerzuordnungaufheben = False
                        Tischzusammen_aufheben = False
                        nurButtons_neuaufbauen()
                        ZimmerListbox_auslesen()
                        Bitmap_sendback()
                        Tisch_nicht_oeffnen = True
                        btnAufheben.ForeColor = Color.Aqua
                    Else

                        mButton = CType(sender, System.Windows.Forms.Button)
                        ' Without a pending room unlink, the table's membership is read from its
                        ' Tag and the operation is then cancelled through cmdAbbrechen_Click.
                        TischZugehoerigkeit_auslesen(sender, CStr(mButton.Tag))
                        cmdAbbrechen_Click(sender, e)

                        Tisch_nicht_oeffnen = True
                        btnAufheben.ForeColor = Color.Aqua
                    End If
                ElseIf Tisch_Komma Then
                    ' Pruefen ob Verschieben Buttons möglich
                    If Buttons_verschieben Then
                        ' While button moving is active, presses in split mode are ignored.
                        Exit Sub
                    Else
                        mButton = CType(sender, System.Windows.Forms.Button)
                        If mButton.Text = "" Then
                            ' Same empty-button rule as in room linking, including the exception
                            ' for names shorter than four characters.
                            If mButton.Name.Substring(0, 4) = "Zusa" Then
                                'MessageBox ausschalten

                            Else
                                dlgMSGZ1 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1536), clsTransTischplan.clsTrans.TransText(1058).Trim, 4, 1)
                                dlgMSGZ1.ShowDialog()
                            End If


                            Exit Sub

                        End If
                        ' wiederholter Click auf gleichen Tisch
                        If TeilungsTischnummer = CLng(sButtonTischnummer) Then
                            ' A repeated press on the table whose split parts are already loaded
                            ' does nothing. TeilungsTischnummer holds the last such table.
                            Exit Sub
                        End If

                        ' wenn nicht wiederholter Click auf gleichen Tisch
                        ' Feststellen Anzahl Zusatzbuttons zum Tisch
                        ' Daten eintragen wieviele und welche Nummern
                        TeilungsTischnummer = CLng(sButtonTischnummer)
                        ' Loads the split parts of the new table by Tag and passes False to
                        ' Buttons_enablen.
                        TischTeilungen_auslesen(Trim(mButton.Tag))
                        'Alle Buttons enablen
                        Buttons_enablen(False)

                        ' When another table is pressed, the previous table's parts are hidden
                        ' before the new name is stored. On the first press Komma_Tischname is ""
                        ' and is still passed to Kommatische_sichtbar with False.
                        If mButton.Name = Komma_Tischname Then
                        Else
                            Kommatische_sichtbar(Komma_Tischname, False)
                            Kommatisch_sichtbar = False
                            Komma_Tischname = mButton.Name
                        End If

                        If Not Komma_Tischname = "" Then
                            Kommatische_sichtbar(Komma_Tischname, True)
                            Kommatisch_sichtbar = True
                        End If

                    End If
                    Exit Sub

                ElseIf Buttons_verschieben Then
                    ' Buttons verschieben

                    bGedrueckt = CType(sender, System.Windows.Forms.Button)
                    ' Starts a drag. The start position and the press offset inside the button
                    ' (e.X, e.Y) are only stored here, and BringToFront keeps the button above its
                    ' neighbours while it moves.
                    BXAnfang = bGedrueckt.Left
                    BYAnfang = bGedrueckt.Top
                    bGedrueckt.BringToFront()

                    MoveMouseDown = True
                    MoveX = e.X
                    MoveY = e.Y

                Else


                    ' Default selection mode. The button is brought to the front before it is
                    ' resized or selected.
                    bZusaButtonProperty = CType(sender, System.Windows.Forms.Button)

                    bZusaButtonProperty.BringToFront()


                    If Buttons_veraendern Then
                        ' Resize mode only records the press offset and the starting width and
                        ' height, in bWidth and bHeight.
                        MoveX = e.X
                        MoveY = e.Y
                        bWidth = bZusaButtonProperty.Width
                        bHeight = bZusaButtonProperty.Height
                    Else

                        'ist ein Komma sichtbar? Dann Komma unsichtbar
                        If Not Komma_Tischname = "" Then
                            ' Removes the separator part from the button name so a split part
                            ' matches its main table. With the German setting, "Tisch12,1" becomes
                            ' "Tisch12". A press on any other table hides the visible parts and
                            ' clears Komma_Tischname.
                            sFehlertext = bZusaButtonProperty.Name
                            If Kultur_Schweiz Then
                                iKommaPos = sFehlertext.IndexOf(".", 0)
                            Else
                                iKommaPos = sFehlertext.IndexOf(",", 0)
                            End If

                            If Not iKommaPos = -1 Then
                                sFehlertext = sFehlertext.Substring(0, iKommaPos)
                            End If
                            If sFehlertext = Komma_Tischname Then
                            Else
                                Kommatische_sichtbar(Komma_Tischname, False)
                                Kommatisch_sichtbar = False
                                Komma_Tischname = ""
                            End If
                        End If

                        ' Komma_vorhanden is reset before the call so it is True only if the call
                        ' sets it. If parts were shown, this press ends here and the table is not
                        ' selected.
                        If Not Kommatisch_sichtbar Then
                            ' Kommazeichenliste
                            Komma_vorhanden = False
                            Kommatische_sichtbar(bZusaButtonProperty.Name, True)
                            If Komma_vorhanden Then
                                Kommatisch_sichtbar = True
                                Komma_Tischname = bZusaButtonProperty.Name
                                Exit Sub
                            End If
                        End If

                        ' Disabled tables are skipped here without a message.
                        sKey = Trim(CType(bZusaButtonProperty.Tag, System.String))
                        'disabled des Tisches überprüfen
                        If Button_enabled(sKey) Then
                            'Aktuelle_Tischnummer zusendung
                            If iKommaPos = 0 Then
                                clsAktuellerTisch.Aktuelle_Tischnummer = Trim(sButtonTischnummer)
                            ElseIf Not iKommaPos = -1 Then
                                groesse = Trim(sFehlertext.Substring(7))
                                groesse = "" & groesse & "" & bZusaButtonProperty.Text & ""
                                clsAktuellerTisch.Aktuelle_Tischnummer = groesse
                            Else
                                clsAktuellerTisch.Aktuelle_Tischnummer = Trim(sButtonTischnummer)
                            End If

                            ' Abfrage ob Winkelbutton
                            If Not Winkel Then

                                ' Outside angle mode, a button with no caption is refused and
                                ' loses its highlight.
                                If Trim(bZusaButtonProperty.Text) = "" Then
                                    dlgMSGA = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1536), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                    dlgMSGA.ShowDialog()
                                    ' Reset mausbutton
                                    bZusaButtonProperty.BackColor = origBackColor
                                    bZusaButtonProperty.ForeColor = origForecolor
                                    Exit Sub
                                End If
                            End If
                            ' A table that zusammengelegtenTisch_ausgeben reports for this name is
                            ' refused and the operation is cancelled.
                            If zusammengelegtenTisch_ausgeben(bZusaButtonProperty.Name) Then


                                dlgMSGA = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1548), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                dlgMSGA.ShowDialog()
                                btnAbbrechen_Click(sender, e)

                                Exit Sub
                            End If
                            ' Prüfung vor PROPERTY-Form show ob Zimmerbutton ist

                            If Not Tischnummer_vorhanden(sButtonTischnummer) Then
                                ' An unknown table number ends the press. Angle mode shows a
                                ' message only, while other modes also cancel through
                                ' btnAbbrechen_Click.
                                If Winkel Then
                                    dlgWinkel = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1549), clsTransTischplan.clsTrans.TransText(1546).Trim, 4, 1)
                                    dlgWinkel.ShowDialog()
                                Else
                                    dlgTisch_d = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1537), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                    dlgTisch_d.ShowDialog()
                                    btnAbbrechen_Click(sender, e)
                                End If
                                Exit Sub
                            End If
                            ' When the room view is built graphically, the room-symbol checks
                            ' below are skipped.
                            If Zimmer_grafisch_aufgebaut Then


                            Else

                                ' For a table number used as a room, a returned 0 ends the press.
                                ' A "/" caption then also gets a message, loses its highlight and
                                ' is rebuilt. A value different from the table number removes the
                                ' link and rebuilds. Only an equal value continues.
                                If Tischnummer_alsZimmervorhanden(sButtonTischnummer) Then
                                    ' Wechsel ZImmersymbol
                                    dBC = Tischnr_Zimmerauslesen(CLng(sButtonTischnummer))
                                    If dBC = 0 Then
                                        'Falsches Zimmersymbol beim Tisch -Da nur bei Stammgast Zimmerbuttons auf Tisch sein können
                                        If Not bZusaButtonProperty.Text.IndexOf("/") = -1 Then
                                            dlgMSGF = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1506) & sButtonTischnummer & " " & clsTransTischplan.clsTrans.TransText(1507), "Fehler bei der Tischanmeldung", 5, 1)
                                            dlgMSGF.ShowDialog()
                                            bZusaButtonProperty.BackColor = origBackColor
                                            bZusaButtonProperty.ForeColor = origForecolor
                                            ButtonDataset_erstellen(Aktueller_Raum, 1)
                                            ' Buttonneuzeichnen
                                            nurButtons_neuaufbauen()
                                            ZimmerListbox_auslesen()
                                        End If
                                        Exit Sub

                                    ElseIf Not dBC = CLng(sButtonTischnummer) Then
                                        dlgMSGF = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1545), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                        dlgMSGF.ShowDialog()
                                        TischZimmerzugehoerigkeit_loeschen(CLng(sButtonTischnummer))

                                        ' und Neue Zuordnung

                                        ButtonDataset_erstellen(Aktueller_Raum, 1)
                                        Zimmerzuordnungaufheben = False
                                        nurButtons_neuaufbauen()
                                        ZimmerListbox_auslesen()
                                        btnAufheben.ForeColor = Color.Aqua
                                        Exit Sub
                                    End If
                                End If

                            End If

                            ' Same guest-symbol checks in both branches. Only this branch shows a
                            ' further message when a table without a link has no "/" in its
                            ' caption.
                            If Stammgast_grafisch_aufgebaut Then

                                If Tischnummer_alsGastvorhanden(sButtonTischnummer) Then

                                    dBC = Tischnr_Zimmerauslesen(CLng(sButtonTischnummer))

                                    If dBC = 0 Then

                                        'Falsches Zimmersymbol beim Tisch -Da nur bei Stammgast Zimmerbuttons auf Tisch sein können
                                        If Not bZusaButtonProperty.Text.IndexOf("/") = -1 Then
                                            ' Wechsel ZImmersymbol
                                            dlgMSGF = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1550) & sButtonTischnummer & clsTransTischplan.clsTrans.TransText(1551), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                            dlgMSGF.ShowDialog()
                                            bZusaButtonProperty.BackColor = origBackColor
                                            bZusaButtonProperty.ForeColor = origForecolor
                                            ButtonDataset_erstellen(Aktueller_Raum, 1)
                                            ' Buttonneuzeichnen
                                            nurButtons_neuaufbauen()
                                            ZimmerListbox_auslesen()
                                        Else
                                            dlgMSGF = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1553), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                            dlgMSGF.ShowDialog()
                                            bZusaButtonProperty.BackColor = origBackColor
                                            bZusaButtonProperty.ForeColor = origForecolor

                                        End If
                                        Exit Sub

                                    ElseIf Not dBC = CLng(sButtonTischnummer) Then
                                        ' Zimmerzuordnung loeschen - zum speichern Parameter uebergeben
                                        dlgMSGF = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1545), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                        dlgMSGF.ShowDialog()
                                        TischZimmerzugehoerigkeit_loeschen(CLng(sButtonTischnummer))
                                        ButtonDataset_erstellen(Aktueller_Raum, 1)
                                        Zimmerzuordnungaufheben = False
                                        nurButtons_neuaufbauen()
                                        ZimmerListbox_auslesen()
                                        btnAufheben.ForeColor = Color.Aqua
                                        Exit Sub
                                    End If
                                End If
                            Else
                                If Tischnummer_alsGastvorhanden(sButtonTischnummer) Then

                                    dBC = Tischnr_Zimmerauslesen(CLng(sButtonTischnummer))

                                    If dBC = 0 Then

                                        'Falsches Zimmersymbol beim Tisch -Da nur bei Stammgast Zimmerbuttons auf Tisch sein können
                                        If Not bZusaButtonProperty.Text.IndexOf("/") = -1 Then
                                            ' Wechsel ZImmersymbol
                                            dlgMSGF = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1506) & sButtonTischnummer & clsTransTischplan.clsTrans.TransText(1507), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                            dlgMSGF.ShowDialog()
                                            bZusaButtonProperty.BackColor = origBackColor
                                            bZusaButtonProperty.ForeColor = origForecolor
                                            ButtonDataset_erstellen(Aktueller_Raum, 1)
                                            ' Buttonneuzeichnen
                                            nurButtons_neuaufbauen()
                                            ZimmerListbox_auslesen()
                                        End If
                                        Exit Sub

                                    ElseIf Not dBC = CLng(sButtonTischnummer) Then
                                        ' Zimmerzuordnung loeschen - zum speichern Parameter uebergeben
                                        dlgMSGF = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1545), clsTransTischplan.clsTrans.TransText(1546), 5, 1)
                                        dlgMSGF.ShowDialog()
                                        TischZimmerzugehoerigkeit_loeschen(CLng(sButtonTischnummer))
                                        ButtonDataset_erstellen(Aktueller_Raum, 1)
                                        Zimmerzuordnungaufheben = False
                                        nurButtons_neuaufbauen()
                                        ZimmerListbox_auslesen()
                                        btnAufheben.ForeColor = Color.Aqua
                                        Exit Sub
                                    End If
                                End If
                            End If

                            ' prüfen ob TischnummerGebrauch
                            Ztisch = CDbl(sButtonTischnummer) * 100
                            ' In angle mode the press ends with a message. Otherwise nothing
                            ' further happens in this handler.
                            If Not Winkel Then
                                ' mit dem Verschieben beginnen erst nach Klick auf Button moeglich
                            Else

                                dlgMSG4 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1554), clsTransTischplan.clsTrans.TransText(1058).Trim, 4, 1)
                                dlgMSG4.ShowDialog()
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Both error paths show the exception text, pass "Fehler" to Tischnummer_uebergeben
            ' and close the form. Only this path also clears Datenbank_nichtgefunden.
            If Datenbank_nichtgefunden Then
                ' Meldung: Fehler bei Sql-Insert.
                dlgMSG = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1500) & ex.Message & "!", clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                dlgMSG.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
                Exit Sub
            Else
                dlgMSGB = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1501) & ex.Message & "!", clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                dlgMSGB.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
                Exit Sub
            End If

        End Try

    End Sub
#End Region
	
End Class
