' Builds the table-plan form for one operator session and sets its captions. The constructor
' applies the caller's switches in a fixed order. It first sets the cash directory and the SQL
' connection. It then reads the culture, the trainee waiters and the allowed room list, and
' decides which Raum or Zimmer view to open. Next it loads the occupied tables and the plan and
' creates the room buttons. Only then does it highlight the active button and set button
' visibility. InitializeText runs before all of this, so captions the constructor later sets on
' btnZ and btnC replace the translated defaults, and exceptions inside the main sequence end
' construction early with a message box.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form


    '
    ' für IO Access


    ' Umstellung auf neue Maske 18.05.2009

    Dim Winkelbreite As Integer
    Dim Winkelhoehe As Integer
    '
    'für Screenumrechnung aus Panel 1 mit Kontroll- Werten für X/Y und maximalen Werten für X/y
    ' Umrechnung Bildschirm Tischplan auf physikalische Werte

    ' Für 2 - Farb - Zuordnung in Sub Belegung_zuordnen



    ' für alle belegten Tische:
    '
    '

    '


    'für Aufruf MaskeV64




    Public Sub New(ByVal Bedienername As String, ByVal Bedienerkurzbez As String, ByVal BedienerKurzbez2 As String, ByVal Tischgestaltung As Boolean, ByVal Raumgestaltung As Boolean, ByVal Zimmer As Boolean, ByVal Chip As Boolean, ByVal Tischverschieben As Boolean, ByVal Raumnummer As Integer, ByVal mitZimmerstarten As Boolean, ByVal Zimmergrafischstarten As Boolean, ByVal Stammgastgrafischstarten As Boolean, ByVal Kellnerschloss As Boolean, _
                   ByVal erlaubteRaumnummern As String, ByVal Pfadangabe As String, ByVal Zimmernr_zuordnen As Boolean, ByVal mitTischbelegungstarten As Boolean, ByVal Screenshot_erlauben As Boolean, ByVal Stammgastalphabetisch As Boolean, ByVal automatischeTischzuordnung As Boolean, ByVal text1 As String, ByVal text2 As String, ByVal text3 As String, ByVal bonst As Integer,
                   ByVal Rekorr As Boolean, ByVal nureigeneti As Boolean, ByVal paramVollbild As Integer, ByVal paramXPos As Integer, ByVal paramYPos As Integer, ByVal showkartei As Boolean, ByVal nureigenechecked As Boolean, ByVal sqlserver As String, ByVal sqluser As String, ByVal sqlpw As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.InitializeText()

        ' Everything after the text setup runs inside one Try, so an exception in any loading step
        ' skips all remaining setup and jumps to the message handling at the end.
        Try
            Dim boolPfad As Boolean = String.IsNullOrEmpty(Pfadangabe)
            ' With no path given, the directory comes from GetAppDLLPath_alt instead. Either
            ' result is trimmed before being stored in clsKassenverzeichnis.aktKassenverzeichnis.
            If boolPfad = True Then
                clsKassenverzeichnis.aktKassenverzeichnis = Trim(GetAppDLLPath_alt())
            Else
                clsKassenverzeichnis.aktKassenverzeichnis = Trim(Pfadangabe)
            End If

            ' The connection object is created before every reading step that follows.
            sqlConnTP = New clsSQLConnection(sqlserver, sqluser, sqlpw)

            ' Kultur_auslesen sets Kultur_Schweiz. The entry field and the decimal key then use a
            ' point in that case and a comma otherwise, e.g. "0.00" versus "0,00".
            Kultur_auslesen()
            If Kultur_Schweiz = True Then
                txtTischeingabe.Text = "0.00"
                btnTENK.Text = "."
            Else
                txtTischeingabe.Text = "0,00"
                btnTENK.Text = ","
            End If

            Me.BackColor = Color.FromArgb(0, 78, 152)

            aktueller_Bediener = Bedienerkurzbez
            aktueller_Bediener2 = BedienerKurzbez2
            nurEigeneTiChecked = nureigenechecked
            nurEigeneTiVisible = nureigeneti
            btnKartei.Visible = showkartei

            ' The value 99 hides both BONST controls. Any other value shows the label with text1,
            ' while btnBonst stays hidden in both cases.
            If bonst = 99 Then 'BONST wird nicht angezeigt
                lblBonst.Visible = False
                btnBonst.Visible = False
            Else

                txtBonst1 = text1 'erste Textzeile. allgemein für alle Controls
                lblBonst.Visible = True
                btnBonst.Visible = False
                lblBonst.Text = txtBonst1

            End If


            lblUhrz.Text = Date.Now.ToShortTimeString
            lblBediener.Text = Trim(Bedienername)
            ' Font size follows the length of the trimmed name: up to 10 characters gives 12 pt,
            ' 11 to 15 gives 10 pt, and 16 or more gives 8 pt. A 12-character name is therefore
            ' drawn at 10 pt on both operator labels.
            If lblBediener.Text.Length < 11 Then
                lblSchrift = 12
            ElseIf lblBediener.Text.Length < 16 Then
                lblSchrift = 10
            Else
                lblSchrift = 8
            End If
            lblBediener.Font = New System.Drawing.Font("Arial", lblSchrift, System.Drawing.FontStyle.Regular)
            lblBedienerbel.Font = New System.Drawing.Font("Arial", lblSchrift, System.Drawing.FontStyle.Regular)
            Zimmer_grafisch_aufgebaut = Zimmergrafischstarten
            Stammgast_grafisch_aufgebaut = Stammgastgrafischstarten
            Stammgast_alphabetisch = Stammgastalphabetisch
            btnInfo.Visible = False

            ' The automatic assignment runs at once when enabled. The same flag later forces
            ' btZimmernrzuordnen to False and hides btnZizu and btnSgzu, whatever
            ' Zimmernr_zuordnen says.
            automatische_Tischzuordnung = automatischeTischzuordnung
            If automatische_Tischzuordnung = True Then ZimmerTischzuordnung_automatisch()

            mitKellnerschloss = Kellnerschloss

            btTischverschieben = Tischverschieben
            btTischgestaltung = Tischgestaltung
            btRaumgestaltung = Raumgestaltung
            bnRekorr = Rekorr
            Xpos = paramXPos
            Ypos = paramYPos
            ' Only the value 1 turns on Vollbild; every other value leaves it off.
            If paramVollbild = 1 Then
                Vollbild = True
            Else
                Vollbild = False
            End If

            If automatische_Tischzuordnung Then
                btZimmernrzuordnen = False
            Else
                btZimmernrzuordnen = Zimmernr_zuordnen
            End If
            ' The trainee list is read first and Uebungskellner is reset. The loop below then sets
            ' it to True only when a trimmed list entry equals the operator short code exactly.
            Uebungskellner_einlesen()
            Uebungskellner = False

            ' Kassen_verzeichnis keeps the untrimmed argument, unlike aktKassenverzeichnis above.
            ' The comparison treats Nothing and "" alike, so both show the warning and
            ' construction then continues.
            Kassen_verzeichnis = Pfadangabe
            If Pfadangabe = "" Then 'wenn kein Pfad übergeben wurde, dann keine Ermittlung der Tischplan-Datei über Alternativen Pfad möglich

                Dim frmMsg = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1519), clsTransTischplan.clsTrans.TransText(1058).Trim(), 2, 1)
                frmMsg.ShowDialog()

            End If
            '
            For k = 0 To alUebungskellner.Count - 1
                If Trim(alUebungskellner(k)) = aktueller_Bediener Then
                    Uebungskellner = True
                    Exit For
                End If
            Next

            ButtonDataset_erstellen(0, 4)

            ' Room button size depends on the allowed list when its first entry is not blank, and
            ' on Raumhoechstanzahl_ausgeben otherwise. More than nine gives height 20, offset 12
            ' and font 6 instead of 30, 16 and 8. The list count is of segments, not of valid
            ' rooms, so "1/2/3/4/5/6/7/8/9/10" picks the smaller layout.
            Dim raumnrwert As Boolean = False
            Dim raumArray() As String
            raumArray = Split(erlaubteRaumnummern, "/")
            If raumArray.Length > 0 Then
                If Not String.IsNullOrEmpty(raumArray(0).Trim()) Then
                    raumnrwert = True
                End If
            End If
            buttonHeightRaum = 30
            topDownRaum = 16
            buttonSchriftgrRaum = 8

            If raumnrwert = True Then
                If raumArray.Length > 9 Then
                    buttonHeightRaum = 20
                    topDownRaum = 12
                    buttonSchriftgrRaum = 6
                End If
            Else 'wenn der erste Wert der erlaubteRaumnummern nothing ergibt
                'Zimmeranzahl größer als 9 wird geprüft
                If Raumhoechstanzahl_ausgeben() > 9 Then
                    buttonHeightRaum = 20
                    topDownRaum = 12
                    buttonSchriftgrRaum = 6
                End If
            End If
            Dim Raumgleich As Boolean = False
            Dim WertInt As Integer

            If erlaubteRaumnummern <> "" Then
                alAusgewaehlteTische.Clear()

                ' z.B. 10/5/4/7
                Dim endindex As Integer
                ' Each pass takes one segment from the right end of the string, so at most 20
                ' segments are examined and any further leftmost ones are never read. Example
                ' "10/5/4/7": the first pass takes "7" and cuts the string to "10/5/4"; the next
                ' passes take "4" and "5", leaving "10", which the no-slash branch handles before
                ' leaving the loop. Accepted numbers are added in the order 7, 4, 5, 10.
                For k = 1 To 20
                    'Raumnummern werden nicht mit / getrennt
                    If erlaubteRaumnummern.IndexOf("/") = -1 Then
                        'die erste Ziffer
                        If IsNumeric(erlaubteRaumnummern) Then
                            ' A segment is accepted only if it is numeric, one or two characters
                            ' long and confirmed by Raumnummer_vorhanden. Anything else is skipped
                            ' silently, including an empty segment from "//" or a trailing "/".
                            ' Raumnummern_eingeschraenkt becomes True only once a number is
                            ' accepted.
                            If erlaubteRaumnummern.Length > 2 Then 'Nummern ab 3 Stellen werden abgewiesen
                                'nichts tun
                            Else
                                WertInt = erlaubteRaumnummern

                                If Raumnummer_vorhanden(WertInt) Then
                                    alAusgewaehlteTische.Add(WertInt)
                                    Raumnummern_eingeschraenkt = True

                                End If
                            End If
                        End If
                        Exit For
                    End If
                    'die letzte Ziffer
                    endindex = erlaubteRaumnummern.LastIndexOf("/")

                    ' endindex is moved past the slash to read the last segment. It is then moved
                    ' back so that Substring(0, endindex) drops the slash together with that
                    ' segment; a leading "/5" leaves an empty string that ends the loop on the
                    ' next pass.
                    endindex += 1
                    If IsNumeric(erlaubteRaumnummern.Substring(endindex)) Then
                        If erlaubteRaumnummern.Substring(endindex).Length > 2 Then 'Nummern ab 3 Stellen werden abgewiesen
                            'nichts tun
                        Else
                            WertInt = erlaubteRaumnummern.Substring(endindex)

                            If Raumnummer_vorhanden(WertInt) Then
                                alAusgewaehlteTische.Add(WertInt)
                                Raumnummern_eingeschraenkt = True
                                '
                            End If
                        End If
                    End If
                    endindex -= 1
                    erlaubteRaumnummern = erlaubteRaumnummern.Substring(0, endindex)
                    '
                Next

                ' When opening a Raum, the requested Raumnummer is kept if it is in the allowed
                ' list; otherwise the smallest allowed number replaces it. With allowed 7, 4, 5,
                ' 10 and a request for 3, the result is 4. An empty list leaves Raumnummer
                ' unchanged.
                If mitZimmerstarten = False Then
                    alAusgewaehlteTische.Sort()
                    'wenn Raumnummer sich unter den erlaubten Nummern befindet, einstellen, sonst die Kleinste einstellen
                    For Each j As Integer In alAusgewaehlteTische
                        If j = Raumnummer Then
                            Raumgleich = True
                            Exit For
                        End If
                    Next
                    If Raumgleich = False Then
                        If alAusgewaehlteTische.Count > 0 Then
                            alAusgewaehlteTische.Sort()
                            Raumnummer = alAusgewaehlteTische.Item(0)
                        End If
                    End If
                End If
            Else
                Raumnummern_eingeschraenkt = False
            End If

            ' A Raumnummer of 0 is treated as 1 before Raumindex_Nummerausgeben maps it. From here
            ' on, Raumnummer holds what that call returns, not the raw number.
            If mitZimmerstarten = False Then
                If Raumnummer = 0 Then Raumnummer = 1
                Raumnummer = Raumindex_Nummerausgeben(Raumnummer) 'Index Wert wird gesucht
            End If

            ' A Zimmer start is honoured only when a graphical Zimmer or Stammgast view is active.
            ' Otherwise the form falls back to a Raum: the smallest allowed number, or 1 when none
            ' was accepted, mapped through Raumindex_Nummerausgeben.
            If Zimmer_grafisch_aufgebaut = False And Stammgast_grafisch_aufgebaut = False Then
                If mitZimmerstarten = True Then
                    mitZimmergestartet = False 'Boolean global, da auch in isZimmerTischzusammenlegen nochmals benötigt wird
                    If Not alAusgewaehlteTische.Count = 0 Then '
                        alAusgewaehlteTische.Sort()
                        Raumnummer = alAusgewaehlteTische.Item(0)
                        Raumnummer = Raumindex_Nummerausgeben(Raumnummer) 'Index Wert wird gesucht
                    Else

                        Raumnummer = 1
                        Raumnummer = Raumindex_Nummerausgeben(Raumnummer) 'Index Wert wird gesucht
                    End If
                Else
                    mitZimmergestartet = mitZimmerstarten
                End If
            Else
                mitZimmergestartet = mitZimmerstarten
            End If

            Zimmernrgedrueckt = mitZimmergestartet

            ' Covers the case where the earlier steps still leave 0. In Raum mode 1 is mapped
            ' through Raumindex_Nummerausgeben; in Zimmer mode it stays the plain value 1.
            If Raumnummer = 0 Then
                If mitZimmergestartet = False Then
                    Raumnummer = 1
                    Raumnummer = Raumindex_Nummerausgeben(Raumnummer) 'Index Wert wird gesucht
                Else
                    Raumnummer = 1
                End If

            End If

            allgemeinerFehler_aufgetreten = False

            ' In Zimmer mode Aktueller_Raum is 0 and the number is kept in
            ' aktuellgedrueckterZimmerbutton; in Raum mode it is the other way round.
            If mitZimmergestartet = True Then

                Aktueller_Raum = 0
                aktuellgedrueckterZimmerbutton = Raumnummer 'muss durch dieses Boolean angezeigt werden
            Else
                Aktueller_Raum = Raumnummer
                aktuellgedrueckterZimmerbutton = 0
            End If

            ' The chosen room is handed on and copied to GleicherRaum before the occupied tables
            ' and the plan are loaded. The room buttons are created only after loading, and the
            ' checks below read AnzahlZimmer_gesamt, Raumbutton_angelegt and Zimmerbutton_angelegt
            ' after these calls.
            Raumnummer_uebergeben(Aktueller_Raum)
            GleicherRaum = Aktueller_Raum

            Me.BelegteTische_einlesen()
            ' vglbelegteTischeDT keeps the row count of belegteTischeDT as it stands right after
            ' the first read, before the original data are read.
            vglbelegteTischeDT = Me.belegteTischeDT.Rows.Count
            Me.BelegteTischeoriginal_einlesen()
            Me.Tischplan_laden()

            Zimmerbuttons_erzeugen()
            ' A button number above AnzahlZimmer_gesamt falls back to 1.
            If aktuellgedrueckterZimmerbutton > AnzahlZimmer_gesamt Then
                aktuellgedrueckterZimmerbutton = 1
            End If

            ' With no Raum buttons but some Zimmer buttons, the form switches to Zimmer mode,
            ' opens button 1 if none was chosen and shows btnHauptraum; with neither kind, no
            ' button is selected. With Raum buttons, a Raum of 0 becomes the mapped value of 1,
            ' and Zimmer mode is dropped when no Zimmer buttons exist.
            If Raumbutton_angelegt = False Then
                If Zimmerbutton_angelegt = False Then 'Kein Zimmer zugeordnet vorhanden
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
            ' Pseudotische_auslesen runs only when alBelegte_Tische has entries.
            If Not alBelegte_Tische.Count = 0 Then Pseudotische_auslesen()
            ' aktuelleZimmerbuttonnummer becomes the number of the button to highlight, taken from
            ' the mode finally chosen. btnName is shown only in Raum mode.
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
            ' Buttons are matched by the first four characters of their Name ("zimZ" for Zimmer
            ' buttons, "Raum" for Raum buttons) and by their Tag; a current number of 0 selects
            ' the button tagged 1. The match's colours and number are saved in origRaumBackcolor,
            ' origRaumForecolor and origRaumnummer before it is drawn black on white. Only
            ' controls placed directly on the form are scanned, not those inside containers.
            Dim Zimmerbuttonname As String
            If mitZimmergestartet = True Then
                Zimmerbuttonname = "zimZ"
                Zimmernrgedrueckt = True
            Else
                Zimmerbuttonname = "Raum"
            End If


            For Each ctrl As Control In Me.Controls
                If TypeOf ctrl Is Button Then
                    If ctrl.Name.Substring(0, 4) = "" & Zimmerbuttonname & "" Then
                        If aktuelleZimmerbuttonnummer = 0 Then
                            If CInt(ctrl.Tag) = 1 Then
                                origRaumBackcolor = ctrl.BackColor
                                origRaumForecolor = ctrl.ForeColor
                                origRaumnummer = 1
                                ctrl.BackColor = Color.White
                                ctrl.ForeColor = Color.Black
                            End If
                        Else
                            If CInt(ctrl.Tag) = aktuelleZimmerbuttonnummer Then
                                origRaumBackcolor = ctrl.BackColor
                                origRaumForecolor = ctrl.ForeColor
                                origRaumnummer = aktuelleZimmerbuttonnummer
                                ctrl.BackColor = Color.White
                                ctrl.ForeColor = Color.Black
                            End If
                        End If
                    End If
                End If
            Next
            ' When the form should open on the occupied-tables view, the mouse-down handler is
            ' called directly with a placeholder sender and an event argument that is Nothing.
            If mitTischbelegungstarten = True Then
                Dim sender As New Object
                Dim evt As MouseEventArgs
                belegteTische_Mousedown(sender, evt)
                MitBelegteTischeStarten = mitTischbelegungstarten
            Else
                MitBelegteTischeStarten = False
            End If

            btnTischgestaltung.Visible = Tischgestaltung
            btnRaumgestaltung.Visible = Raumgestaltung
            btnZimmer.Visible = Zimmer
            btZimmer = Zimmer
            ' btnZ gets TransText(1042) and is enabled only when Zimmer is allowed; otherwise it
            ' is cleared and disabled.
            If Zimmer Then
                btnZ.Text = clsTransTischplan.clsTrans.TransText(1042)
                btnZ.Enabled = True
            Else
                btnZ.Text = ""
                btnZ.Enabled = False
            End If

            ' Screenshot and chip controls exclude each other. Allowing screenshots hides the chip
            ' controls; otherwise they appear only when Rekorr is set, with btnC showing
            ' TransText(1037) instead of the 1047 caption set in InitializeText.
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
                If bnRekorr Then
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

            ' With the waiter lock on, btnBeenden is hidden.
            If mitKellnerschloss Then
                Me.btnBeenden.Visible = False
            Else
                Me.btnBeenden.Visible = True
            End If

            ' The operator short code "10" hides the numeric keypad, sets Kellner10, and clears
            ' and disables btnC, btnK and btnZ, overriding what was set above.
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

            ' Opening on occupied tables or in Zimmer mode hides the editing and assignment
            ' buttons, even if the caller allowed them.
            If mitTischbelegungstarten = True Or mitZimmergestartet = True Then
                btnVerschieben.Visible = False
                btnAufheben.Visible = False
                btnTischgestaltung.Visible = False
                btnRaumgestaltung.Visible = False
                btnZizu.Visible = False
                btnSgzu.Visible = False
                If mitZimmergestartet = True Then
                    ' btnInfo is centred over a span that starts one btnZizu width plus 5 scaled
                    ' units left of btnZizu and is two widths plus 1 scaled unit wide. Example:
                    ' btnZizu at 500 and 100 wide, FaktorAufloesungX 1, btnInfo 80 wide gives 500
                    ' - 100 - 5 + CInt(121 / 2) = 395 + 60 = 455, since CInt rounds 60.5 to the
                    ' even 60.
                    btnInfo.Left = btnZizu.Left - btnZizu.Width - CInt(5 * FaktorAufloesungX) + CInt((btnZizu.Width + btnZizu.Width + CInt(1 * FaktorAufloesungX) - btnInfo.Width) / 2)
                    btnInfo.Top = btnZizu.Top
                    btnInfo.Visible = True
                End If

            End If

            ' Applied last, so automatic table assignment hides btnZizu and btnSgzu whatever the
            ' earlier steps set.
            If automatische_Tischzuordnung = True Then
                btnZizu.Visible = False
                btnSgzu.Visible = False
            End If

        Catch ex As Exception
            ' A missing database shows its own message and leaves without setting
            ' allgemeinerFehler_aufgetreten. Every other exception shows the general message and
            ' sets that flag to True.
            If Datenbank_nichtgefunden = True Then

                Dim frmMsg = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1500) & ex.Message & "!", "Tischplananmeldung", 2, 1)
                ' sonst in Sub Fehlerabfrage eingetragen
                frmMsg.ShowDialog()
                Exit Sub

            End If
            Dim frmMsg2 = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1501) & ex.Message & "!", clsTransTischplan.clsTrans.TransText(1058).Trim(), 2, 1)
            frmMsg2.ShowDialog()
            allgemeinerFehler_aufgetreten = True
            Exit Sub
        End Try


    End Sub


    ''' <summary>
    ''' Sets each control's caption from clsTransTischplan.clsTrans.TransText by a fixed text
    ''' number. Controls with the same meaning share a number, such as 1010 for both delete buttons
    ''' and 1053 for btnTENOK and btnTEok. It runs after InitializeComponent has created the
    ''' controls and before the constructor body, which replaces some of these captions.
    ''' </summary>
    Public Sub InitializeText()

        Dim myObject As New clsTransTischplan.clsTrans
        btnErzeugen.Text = clsTransTischplan.clsTrans.TransText(1001)
        btnVerschieben.Text = clsTransTischplan.clsTrans.TransText(1002)
        btnBeenden.Text = clsTransTischplan.clsTrans.TransText(1003)
        btnRunderButton.Text = clsTransTischplan.clsTrans.TransText(1004)
        btnVeraendern.Text = clsTransTischplan.clsTrans.TransText(1005)

        cmdAbbrechen.Text = clsTransTischplan.clsTrans.TransText(1006)
        rbNormal.Text = clsTransTischplan.clsTrans.TransText(1007)
        rbFlach.Text = clsTransTischplan.clsTrans.TransText(1008)
        chkBezeichnung.Text = clsTransTischplan.clsTrans.TransText(1009)
        cmdLoeschen.Text = clsTransTischplan.clsTrans.TransText(1010)
        btnFarbauswahl.Text = clsTransTischplan.clsTrans.TransText(1011)

        btnTischnummer.Text = clsTransTischplan.clsTrans.TransText(1012)
        btnRaumloeschen.Text = clsTransTischplan.clsTrans.TransText(1010)
        btnRaumanlegen.Text = clsTransTischplan.clsTrans.TransText(1013)
        btnBitmapverschieben.Text = clsTransTischplan.clsTrans.TransText(1014)

        btnBitmaploeschen.Text = clsTransTischplan.clsTrans.TransText(1015)

        chkTextdrehen.Text = clsTransTischplan.clsTrans.TransText(1016)
        chkFett.Text = clsTransTischplan.clsTrans.TransText(1017)
        chkKursiv.Text = clsTransTischplan.clsTrans.TransText(1018)
        btnTextloeschen.Text = clsTransTischplan.clsTrans.TransText(1019)

        btnTextverschieben.Text = clsTransTischplan.clsTrans.TransText(1020)
        btnTextanlegen.Text = clsTransTischplan.clsTrans.TransText(1021)
        btnRaumbeenden.Text = clsTransTischplan.clsTrans.TransText(1022)
        btnBitmapveraendern.Text = clsTransTischplan.clsTrans.TransText(1023)
        btnRAUMbenennen.Text = clsTransTischplan.clsTrans.TransText(1024)
        btnBitmapanlegen.Text = clsTransTischplan.clsTrans.TransText(1025)
        GroupBox2.Text = clsTransTischplan.clsTrans.TransText(1026)
        rdoRaumeinstellung.Text = clsTransTischplan.clsTrans.TransText(1027)
        rdoBitmapeinstellung.Text = clsTransTischplan.clsTrans.TransText(1028)

        btnAufheben.Text = clsTransTischplan.clsTrans.TransText(1029)
        btnKommatische.Text = clsTransTischplan.clsTrans.TransText(1030)
        btnWinkel.Text = clsTransTischplan.clsTrans.TransText(1031)
        '
        GroupBox3.Text = clsTransTischplan.clsTrans.TransText(1032)

        btnTischgestaltung.Text = clsTransTischplan.clsTrans.TransText(1033)
        btnRaumgestaltung.Text = clsTransTischplan.clsTrans.TransText(1034)
        btnKartei.Text = clsTransTischplan.clsTrans.TransText(1035)
        btnZimmer.Text = clsTransTischplan.clsTrans.TransText(1036)
        btnChip.Text = clsTransTischplan.clsTrans.TransText(1037)
        btnFunktionen.Text = clsTransTischplan.clsTrans.TransText(1038)
        btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1039)
        btnPseudotische.Text = clsTransTischplan.clsTrans.TransText(1040)
        btnF.Text = clsTransTischplan.clsTrans.TransText(1041)

        btnZ.Text = clsTransTischplan.clsTrans.TransText(1042)
        btnK.Text = clsTransTischplan.clsTrans.TransText(1043)

        Label4.Text = clsTransTischplan.clsTrans.TransText(1044)


        btnS.Text = clsTransTischplan.clsTrans.TransText(1046)
        btnC.Text = clsTransTischplan.clsTrans.TransText(1047)
        btnHauptraum.Text = clsTransTischplan.clsTrans.TransText(1048)

        btnZizuaufheben.Text = clsTransTischplan.clsTrans.TransText(1049)
        btnZizu.Text = clsTransTischplan.clsTrans.TransText(1050)
        btnSgzu.Text = clsTransTischplan.clsTrans.TransText(1051)

        btnScreenshot.Text = clsTransTischplan.clsTrans.TransText(1052)
        btnTENOK.Text = clsTransTischplan.clsTrans.TransText(1053)
        btnInfo.Text = clsTransTischplan.clsTrans.TransText(1054)
        btnBonst.Text = clsTransTischplan.clsTrans.TransText(1055)
        btnName.Text = clsTransTischplan.clsTrans.TransText(1056)
        chkTiBedG.Text = clsTransTischplan.clsTrans.TransText(1057)

        ' The form title uses the same text whose trimmed form titles the constructor's message
        ' boxes.
        Me.Text = clsTransTischplan.clsTrans.TransText(1058)

        btnTEok.Text = clsTransTischplan.clsTrans.TransText(1053)

    End Sub

End Class
