' Builds the table-plan form from the caller's operator, permission and layout settings, then
' works out the start view and shows it. It sets the cash-register directory, the decimal
' separator and the font sizes. It narrows the rooms to a slash-separated list of allowed room
' numbers and decides whether to start in room mode or "Zimmer" mode. It reads occupied tables,
' loads the plan, creates the room and Zimmer buttons and highlights the current one. Last, it
' sets which buttons are visible from the permission flags. Any exception is shown in a message
' box, and the form still exists afterwards.
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal Bedienername As String, ByVal Bedienerkurzbez As String, ByVal BedienerKurzbez2 As String,
                   ByVal Tischgestaltung As Boolean, ByVal Raumgestaltung As Boolean,
                   ByVal Zimmer As Boolean, ByVal Chip As Boolean,
                   ByVal Tischverschieben As Boolean, ByVal Raumnummer As Integer,
                   ByVal mitZimmerstarten As Boolean,
                   ByVal Zimmergrafischstarten As Boolean, ByVal Stammgastgrafischstarten As Boolean,
                   ByVal Kellnerschloss As Boolean, ByVal erlaubteRaumnummern As String, ByVal Pfadangabe As String,
                   ByVal Zimmernr_zuordnen As Boolean, ByVal mitTischbelegungstarten As Boolean,
                   ByVal Screenshot_erlauben As Boolean, ByVal Stammgastalphabetisch As Boolean,
                   ByVal automatischeTischzuordnung As Boolean,
                   ByVal text1 As String, ByVal text2 As String, ByVal text3 As String,
                   ByVal bonst As Integer, ByVal Rekorr As Boolean, ByVal nureigeneti As Boolean,
                   ByVal paramVollbild As Integer, ByVal paramXPos As Integer, ByVal paramYPos As Integer, ByVal showkartei As Boolean,
                   ByVal nureigenechecked As Boolean)
        MyBase.New()

        ' Der Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Runs after InitializeComponent because it sets texts on controls that the designer code
        ' creates.
        Call InitializeText()

        Try

            ' A missing path falls back to the application directory for the cash-register
            ' directory, but the empty-path warning further down is still shown.
            If String.IsNullOrEmpty(Pfadangabe) Then
                clsKassenverzeichnis.aktKassenverzeichnis = Trim(GetAppDLLPath_alt) 'Anwendungsverzeichnis ermitteln
            Else
                clsKassenverzeichnis.aktKassenverzeichnis = Trim(Pfadangabe)
            End If
            ' The connection object is created only after the cash-register directory has been
            ' set.
            sqlConnTP = New clsSQLConnection

            ' Kultur_auslesen sets Kultur_Schweiz, which chooses the decimal separator used for
            ' the amount field and the separator key on the keypad.
            Call Kultur_auslesen()
            If Kultur_Schweiz Then
                txtTischeingabe.Text = "0.00"
                btnTENK.Text = "."
            Else
                txtTischeingabe.Text = "0,00"
                btnTENK.Text = ","
            End If

            '' Hintergrundfarbe einstellen
            Me.BackColor = Color.FromArgb(0, 78, 152)

            aktueller_Bediener = Bedienerkurzbez
            aktueller_Bediener2 = BedienerKurzbez2
            nurEigeneTiChecked = nureigenechecked
            nurEigeneTiVisible = nureigeneti
            ' These flags are only stored and applied here; other code in the form reads them
            ' later.
            btnKartei.Visible = showkartei
            ' neuer Code 09.07.2013 ...
            ' aus Performancegrnden nur bei bedarf ausfüren ..
            If bonst = 99 Then
                ' Only when bonst is 99 are the label and button hidden; for any other value text1
                ' is shown in lblBonst and btnBonst stays hidden.
                lblBonst.Visible = False
                btnBonst.Visible = False
            Else
                txtBonst1 = text1
                lblBonst.Visible = True
                btnBonst.Visible = False
                lblBonst.Text = txtBonst1
            End If
            '... neuer Code Ende

            lblUhrz.Text = Date.Now.ToShortTimeString
            lblBediener.Text = Trim(Bedienername)          'Bedienername eintragen
            ' Font size shrinks with name length: under 11 characters gives 12 pt, 11 to 15 gives
            ' 10 pt and 16 or more gives 8 pt. For example, a 12-character name uses 10 pt.
            If lblBediener.Text.Length < 11 Then
                lblSchrift = 12
            Else
                If lblBediener.Text.Length < 16 Then
                    lblSchrift = 10
                Else
                    lblSchrift = 8
                End If
            End If
            lblBediener.Font = New Font("Arial", lblSchrift, FontStyle.Regular)
            lblBedienerbel.Font = New Font("Arial", lblSchrift, FontStyle.Regular)

            '2008-06-13
            Zimmer_grafisch_aufgebaut = Zimmergrafischstarten
            Stammgast_grafisch_aufgebaut = Stammgastgrafischstarten
            Stammgast_alphabetisch = Stammgastalphabetisch
            btnInfo.Visible = False

            automatische_Tischzuordnung = automatischeTischzuordnung
            ' Automatic assignment runs before the other flags are stored, while the
            ' ZimmerTischzuordnung flags set above are already in place.
            If automatische_Tischzuordnung = True Then
                'automatisch Tischnrn zuordnen
                Call ZimmerTischzuordnung_automatisch()
            End If

            mitKellnerschloss = Kellnerschloss
            btTischverschieben = Tischverschieben
            btTischgestaltung = Tischgestaltung
            btRaumgestaltung = Raumgestaltung
            bnRekorr = Rekorr

            'position des Tischplans merken
            Xpos = paramXPos
            Ypos = paramYPos
            If paramVollbild = 1 Then Vollbild = True Else Vollbild = False

            ' With automatic assignment switched on, manual room-number assignment is always
            ' switched off, whatever Zimmernr_zuordnen says.
            If automatische_Tischzuordnung = True Then
                btZimmernrzuordnen = False
            Else
                btZimmernrzuordnen = Zimmernr_zuordnen
            End If
            Call Uebungskellner_einlesen()
            Uebungskellner = False
            Kassen_verzeichnis = Pfadangabe
            ' Uses VB string comparison, so Nothing counts as empty here. The warning is shown but
            ' construction carries on.
            If Pfadangabe = "" Then
                Dim Messagebox As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1519), clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                Call Messagebox.ShowDialog()
            End If
            ' The operator counts as a practice waiter only if the trimmed list entry matches the
            ' short code exactly.
            For Uz = 0 To alUebungskellner.Count - 1
                If Trim(CType(alUebungskellner.Item(Uz), String)) = aktueller_Bediener Then
                    Uebungskellner = True
                    Exit For
                End If
            Next

            Call ButtonDataset_erstellen(0, 4)

            Dim blnrausgesucht As Boolean
            blnrausgesucht = False
            Dim aufgeRaumnummern() As String
            ' For example, "1/3/12" splits into three parts. A first part that is not blank marks
            ' the list as in use. More than nine parts switch to the smaller room-button layout
            ' below.
            aufgeRaumnummern = Split(erlaubteRaumnummern, "/")
            If aufgeRaumnummern.Length > 0 Then
                If Not (String.IsNullOrEmpty(aufgeRaumnummern(0).Trim)) Then blnrausgesucht = True
            End If

            ' Default room-button layout: 30 high, 16 spacing, 8 pt text. It is replaced by 20, 12
            ' and 6 when there are more than nine rooms.
            buttonHeightRaum = 30
            topDownRaum = 16
            buttonSchriftgrRaum = 8

            If blnrausgesucht Then
                'wenn blnRausgesucht, dann sind alle Räume alflisted (siehe ZimmerlisteEinlesen), und:
                If aufgeRaumnummern.Length > 9 Then
                    buttonHeightRaum = 20
                    topDownRaum = 12
                    buttonSchriftgrRaum = 6
                End If
            Else
                'abfrage, ob mehr als 9 räume vorhanden sind
                If Raumhoechstanzahl_ausgeben() > 9 Then
                    buttonHeightRaum = 20
                    topDownRaum = 12
                    buttonSchriftgrRaum = 6
                End If
            End If

            If erlaubteRaumnummern <> "" Then
                alAusgewaehlteTische.Clear()
                Dim blnRaumvorhanden As Boolean
                blnRaumvorhanden = False
                Dim i As Integer
                Dim j As Integer
                Dim blnVorhanden As Boolean
                ' Takes the last segment off the list on each pass, for at most 20 segments. With
                ' "1/3/12", the first pass reads "12" and leaves "1/3", the second reads "3" and
                ' leaves "1", and the third finds no slash, reads "1" and leaves the loop. A
                ' segment is added only if it is numeric, no longer than two characters and
                ' Raumnummer_vorhanden accepts it.
                For i = 1 To 20
                    If erlaubteRaumnummern.IndexOf("/") = -1 Then
                        If IsNumeric(erlaubteRaumnummern) Then
                            If erlaubteRaumnummern.Length > 2 Then
                            Else
                                j = CInt(erlaubteRaumnummern)
                                blnVorhanden = Raumnummer_vorhanden(j)
                                If blnVorhanden = True Then
                                    alAusgewaehlteTische.Add(j)
                                    Raumnummern_eingeschraenkt = True
                                End If
                            End If
                        End If
                        Exit For
                    Else
                        Dim posi As Integer
                        Dim blnVorhanden2 As Boolean
                        posi = erlaubteRaumnummern.LastIndexOf("/")
                        posi = posi + 1
                        blnVorhanden2 = IsNumeric(erlaubteRaumnummern.Substring(posi))
                        If blnVorhanden2 = True Then
                            If erlaubteRaumnummern.Substring(posi).Length > 2 Then
                            Else
                                j = CInt(erlaubteRaumnummern.Substring(posi))
                                blnVorhanden = Raumnummer_vorhanden(j)
                                If blnVorhanden = True Then
                                    alAusgewaehlteTische.Add(j)
                                    Raumnummern_eingeschraenkt = True
                                End If
                            End If
                        End If
                        ' Moves back onto the slash so that the substring drops both the slash and
                        ' the segment just read.
                        posi = posi - 1
                        erlaubteRaumnummern = erlaubteRaumnummern.Substring(0, posi)
                    End If
                Next
                ' In room mode, a requested room that is not in the allowed list is replaced by
                ' the lowest allowed room. For example, with 3 and 12 allowed and 5 requested,
                ' Raumnummer becomes 3.
                If mitZimmerstarten = False Then
                    alAusgewaehlteTische.Sort()
                    Dim rr As Integer = 0
                    For Each rr In alAusgewaehlteTische
                        If rr = Raumnummer Then
                            blnRaumvorhanden = True
                            Exit For
                        End If
                    Next
                    If blnRaumvorhanden = False Then
                        If alAusgewaehlteTische.Count > 0 Then
                            alAusgewaehlteTische.Sort()
                            Raumnummer = alAusgewaehlteTische(0)
                        End If
                    End If
                End If
            Else
                Raumnummern_eingeschraenkt = False
            End If

            If mitZimmerstarten = False Then
                ' A room number of 0 counts as room 1. The result of Raumindex_Nummerausgeben then
                ' replaces Raumnummer.
                If Raumnummer = 0 Then
                    Raumnummer = 1
                End If
                Raumnummer = Raumindex_Nummerausgeben(Raumnummer)
            End If

            ' If neither the Zimmer view nor the regular-guest view is built graphically, a
            ' request to start with Zimmer is turned down. The form starts in room mode on the
            ' lowest allowed room, or on room 1 when there is no list.
            If Zimmer_grafisch_aufgebaut = False And Stammgast_grafisch_aufgebaut = False Then
                If mitZimmerstarten = True Then
                    mitZimmergestartet = False
                    If alAusgewaehlteTische.Count <> 0 Then
                        alAusgewaehlteTische.Sort()
                        Raumnummer = alAusgewaehlteTische(0)
                        Raumnummer = Raumindex_Nummerausgeben(Raumnummer)
                    Else
                        Raumnummer = 1
                        Raumnummer = Raumindex_Nummerausgeben(Raumnummer)
                    End If
                Else
                    mitZimmergestartet = mitZimmerstarten
                End If
            Else
                'neuer Code: 12.11.2008
                mitZimmergestartet = mitZimmerstarten
            End If

            Zimmernrgedrueckt = mitZimmergestartet

            ' In Zimmer mode, 0 becomes 1 without the index call, because the number stands for a
            ' Zimmer button and not for a room.
            If Raumnummer = 0 Then
                If mitZimmergestartet = False Then
                    Raumnummer = 1
                    Raumnummer = Raumindex_Nummerausgeben(Raumnummer)
                Else
                    Raumnummer = 1
                End If
            End If
            allgemeinerFehler_aufgetreten = False
            ' The two modes use opposite fields. Zimmer mode keeps Aktueller_Raum at 0 and stores
            ' the number as the pressed button, and room mode does the reverse.
            If mitZimmergestartet = True Then
                Aktueller_Raum = 0
                aktuellgedrueckterZimmerbutton = Raumnummer
            Else
                Aktueller_Raum = Raumnummer
                aktuellgedrueckterZimmerbutton = 0
            End If
            Raumnummer_uebergeben(Aktueller_Raum)
            GleicherRaum = Aktueller_Raum

            '**************************************************************************
            Call BelegteTische_einlesen()
            ' Keeps the row count of belegteTischeDT as it was first read, before the original
            ' occupancy is read.
            vglbelegteTischeDT = belegteTischeDT.Rows.Count
            Call BelegteTischeoriginal_einlesen()

            Call Tischplan_laden()
            Call Zimmerbuttons_erzeugen()
            ' A Zimmer button number above the number of Zimmer created falls back to 1.
            If aktuellgedrueckterZimmerbutton > AnzahlZimmer_gesamt Then aktuellgedrueckterZimmerbutton = 1
            ' Fallbacks after the buttons exist. With no room buttons and no Zimmer buttons
            ' nothing is selected. With only Zimmer buttons, Zimmer mode is forced, Zimmer 1 is
            ' the default and the main-room button is shown.
            If Raumbutton_angelegt = False Then
                If Zimmerbutton_angelegt = False Then
                    aktuellgedrueckterZimmerbutton = 0
                Else
                    If aktuellgedrueckterZimmerbutton = 0 Then
                        Aktueller_Raum = 0
                        aktuellgedrueckterZimmerbutton = 1
                    End If
                    mitZimmergestartet = True
                    Panel_auslesen(aktuellgedrueckterZimmerbutton)
                    btnHauptraum.Visible = True
                End If
            Else
                ' With room buttons present, a room of 0 becomes room 1 passed through the index
                ' call. Without Zimmer buttons, Zimmer mode is switched off.
                If Aktueller_Raum = 0 Then
                    Aktueller_Raum = 1
                    Aktueller_Raum = Raumindex_Nummerausgeben(Aktueller_Raum)
                End If
                If Zimmerbutton_angelegt = False Then
                    mitZimmergestartet = False
                    Zimmernrgedrueckt = False
                End If
                If mitZimmergestartet = False Then
                    aktuellgedrueckterZimmerbutton = 0
                Else
                    If Zimmerbutton_angelegt = False Then
                        aktuellgedrueckterZimmerbutton = 0
                    Else
                        Panel_auslesen(aktuellgedrueckterZimmerbutton)
                    End If
                End If
            End If

            If alBelegte_Tische.Count <> 0 Then
                Call Pseudotische_auslesen()
            End If
            ' This number is matched against button Tags below to find the button to highlight.
            If mitZimmergestartet = False Then
                aktuelleZimmerbuttonnummer = Aktueller_Raum
            Else
                aktuelleZimmerbuttonnummer = aktuellgedrueckterZimmerbutton
            End If
            If mitZimmergestartet = False Then
                btnName.Visible = True
            Else
                btnName.Visible = False
            End If
            ' The first four characters of a button's name tell room buttons ("Raum") from Zimmer
            ' buttons ("zimZ"). Only the prefix for the active mode is highlighted.
            Dim origbstr As String
            If mitZimmergestartet = True Then
                origbstr = "zimZ"
                Zimmernrgedrueckt = True
            Else
                origbstr = "Raum"
            End If
            For Each rsgCtrl As Control In Me.Controls
                If TypeOf rsgCtrl Is Button AndAlso rsgCtrl.Name.Substring(0, 4) = "" & origbstr & "" Then
                    'möglicherweise noch abfragen, ob aufgebaut_werden soll
                    If aktuelleZimmerbuttonnummer = 0 Then
                        If CInt(rsgCtrl.Tag) = 1 Then
                            'hier frage ich nach dem Zimmer 1 Tag kann in dieser Phase nicht explizit auf 1 abgefragt werden als Hauptraum
                            origRaumBackcolor = rsgCtrl.BackColor
                            origRaumForecolor = rsgCtrl.ForeColor
                            origRaumnummer = 1
                            rsgCtrl.BackColor = Color.White         'Farbe Zimmer weiss bei neu oder belegt
                            rsgCtrl.ForeColor = Color.Black         'Farbe Zimmer weiss bei neu oder belegt
                        End If
                    Else
                        If CInt(rsgCtrl.Tag) = aktuelleZimmerbuttonnummer Then
                            origRaumBackcolor = rsgCtrl.BackColor
                            origRaumForecolor = rsgCtrl.ForeColor
                            origRaumnummer = aktuelleZimmerbuttonnummer
                            rsgCtrl.BackColor = Color.White         'Farbe Zimmer weiss bei neu oder belegt
                            rsgCtrl.ForeColor = Color.Black         'Farbe Zimmer weiss bei neu oder belegt
                        End If
                    End If
                End If
            Next
            ' Calls the occupied-tables handler directly, as if its button had been pressed. It
            ' passes a new Object as sender and mouse arguments that are Nothing.
            If mitTischbelegungstarten = True Then
                Dim sender As New Object
                Dim mouseArgs As System.Windows.Forms.MouseEventArgs
                Call belegteTische_Mousedown(sender, mouseArgs)
                MitBelegteTischeStarten = mitTischbelegungstarten
            Else
                MitBelegteTischeStarten = False
            End If
            btnTischgestaltung.Visible = Tischgestaltung
            btnRaumgestaltung.Visible = Raumgestaltung
            btnZimmer.Visible = Zimmer
            btZimmer = Zimmer
            ' Without Zimmer permission, the keypad key has no text and is disabled instead of
            ' hidden.
            If Zimmer = True Then
                btnZ.Text = clsTransTischplan.clsTrans.TransText(1042)
                btnZ.Enabled = True
            Else
                btnZ.Text = ""
                btnZ.Enabled = False
            End If
            ' Screenshot and chip buttons never show together. Allowing screenshots hides the chip
            ' button even when Rekorr is set.
            If Screenshot_erlauben = True Then
                btnScreenshot.Visible = True
                btnS.Visible = True
                btnChip.Visible = False
                btChip = False
                btnC.Visible = False
            Else
                btnScreenshot.Visible = False
                btnS.Visible = False
                btnChip.Visible = bnRekorr
                btChip = bnRekorr
                If bnRekorr = True Then
                    btnC.Text = clsTransTischplan.clsTrans.TransText(1037)
                    btnC.Enabled = True
                Else
                    btnC.Text = ""
                    btnC.Enabled = False
                End If

            End If
            btnVerschieben.Visible = Tischverschieben
            btnAufheben.Visible = Tischverschieben

            btnZizu.Visible = Zimmernr_zuordnen
            btnSgzu.Visible = Zimmernr_zuordnen
            btnZizuaufheben.Visible = False
            btnAbbrechen.Visible = False
            ' With the waiter lock, the form offers no exit button.
            If mitKellnerschloss = True Then
                btnBeenden.Visible = False
            Else
                btnBeenden.Visible = True
            End If

            ' For the operator short code "10", the keypad and the C, K and Z keys are switched
            ' off, even if set above. Kellner10 records this.
            If aktueller_Bediener = "10" Then
                btnZiffernblock.Visible = False
                btnC.Text = ""
                btnC.Enabled = False
                btnK.Text = ""
                btnK.Enabled = False
                btnZ.Text = ""
                btnZ.Enabled = False
                Kellner10 = True
            Else
                Kellner10 = False
            End If


            ' When starting in occupancy or Zimmer mode, the editing and assignment buttons are
            ' hidden, whatever their permissions.
            If (mitTischbelegungstarten = True) Or (mitZimmergestartet = True) Then
                btnVerschieben.Visible = False
                btnAufheben.Visible = False
                btnTischgestaltung.Visible = False
                btnRaumgestaltung.Visible = False
                btnZizu.Visible = False
                btnSgzu.Visible = False
                If mitZimmergestartet = True Then
                    ' neue Koordinaten Infobutton
                    btnInfo.Left = btnZizu.Left - btnZizu.Width - CInt(5 * FaktorAufloesungX) + CInt(((btnZizu.Width + btnZizu.Width + CInt(1 * FaktorAufloesungX)) - btnInfo.Width) / 2)
                    btnInfo.Top = btnZizu.Top
                    btnInfo.Visible = True
                End If
            End If

            ' With automatic assignment, the assignment buttons stay hidden even if
            ' Zimmernr_zuordnen made them visible above.
            If automatische_Tischzuordnung = True Then
                btnZizu.Visible = False
                btnSgzu.Visible = False
            End If

        Catch ex As Exception
            ' A missing database shows its own message and leaves the constructor. Any other error
            ' shows a general message and sets allgemeinerFehler_aufgetreten, so other code can
            ' check for the failed start.
            If Datenbank_nichtgefunden Then
                Dim Messagebox As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1500) & ex.Message & "!", "Tischplananmeldung", 2, 1)
                Call Messagebox.ShowDialog()
                Exit Sub
            Else
                Dim Messagebox As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1501) & ex.Message & "!", clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                Call Messagebox.ShowDialog()
                allgemeinerFehler_aufgetreten = True
            End If
        End Try


    End Sub


#Region "Old Variables"
    'neu ab 07.05.2009
    'Zimmerzuordnung_bleibt soll die aktuellen Einstellungen beibehalten
    'Tischzuordnung_bleibt soll die aktuellen Einstellungen beibehalten
    ' bei Teilung eines Tisches die alte Nummer abfangen
    'boolean wird benötigt zur Anlegung derselben Tischdatei, falls vorhanden


    ' in der Version 1.09 ist dies noch nicht realisiert
#End Region

End Class
