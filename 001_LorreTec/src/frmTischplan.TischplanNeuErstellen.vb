' Builds the table-plan form for one operator and keeps its room selection buttons in step with
' the chosen room. NewTischPlanErstellen takes the operator and option flags and sets the
' culture-dependent decimal sign, label fonts, rights flags and the list of permitted rooms. It
' then decides whether to start on a room or on a room-number button, reads the occupied tables,
' loads the plan, creates the room buttons and highlights the active one.
' ErstelleAlleButtonsZimmerNeu repeats that second half for the current Aktueller_Raum without
' reloading the plan. Both share form state such as Aktueller_Raum,
' aktuellgedrueckterZimmerbutton, mitZimmergestartet and the saved button colours.
Option Explicit On

Imports System.IO.Directory
Imports System.Data.OleDb
Imports System.IO.Ports
Imports System.Windows.Forms
Imports System.Security
Imports Microsoft
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms.MouseEventArgs
Imports System.Windows.Forms.Control
Imports System.Security.AccessControl

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Redraws the room and room-number buttons for the room already in Aktueller_Raum, without
    ''' calling Tischplan_ladenNeu. From Zimmerbuttons_erzeugen onward the steps match
    ''' NewTischPlanErstellen, so keep both blocks in step when editing either one.
    ''' </summary>
    Public Sub ErstelleAlleButtonsZimmerNeu()
        Try
            ' Reset first, so that after the call the flag is True only if this run reached the
            ' general error branch.
            allgemeinerFehler_aufgetreten = False

            ' The room is handed over and GleicherRaum is set before either occupied-table read
            ' runs, so both reads work with the same room.
            Raumnummer_uebergeben(Aktueller_Raum)
            GleicherRaum = Aktueller_Raum

            Call BelegteTische_einlesen()
            Call BelegteTischeoriginal_einlesen()

            ' Raumbutton_angelegt, Zimmerbutton_angelegt and AnzahlZimmer_gesamt are read only
            ' after the buttons have been built here.
            Call Zimmerbuttons_erzeugen()

            ' Wenn der Raumbutton angelegt ist, die Pseudotische des Raumes auslesen.
            If aktuellgedrueckterZimmerbutton > AnzahlZimmer_gesamt Then
                ' A remembered button number above the count falls back to button 1. For example,
                ' 7 with AnzahlZimmer_gesamt = 5 becomes 1.
                aktuellgedrueckterZimmerbutton = 1
            End If
            ' There are three outcomes. With no room button and no room-number button, the button
            ' number becomes 0. With only room-number buttons, room-number mode is forced, at
            ' least button 1 is selected and its panel is read. With a room button, Aktueller_Raum
            ' must be non-zero, and room-number mode is dropped if no room-number button exists.
            If Not Raumbutton_angelegt Then
                If Not Zimmerbutton_angelegt Then
                    aktuellgedrueckterZimmerbutton = 0
                Else
                    If aktuellgedrueckterZimmerbutton = 0 Then
                        Aktueller_Raum = 0 '1 wurde gedrückt
                        aktuellgedrueckterZimmerbutton = 1
                    End If
                    ' Forces room-number mode even when the caller started with a room, because no
                    ' room button exists to select.
                    mitZimmergestartet = True
                    Call Panel_auslesen(aktuellgedrueckterZimmerbutton)
                    'bei dasein eines Raumbuttons(Hauptstartpanel) Zimmerbutton 1 -> Button-Text aus Panel1 entnehmen.
                    btnHauptraum.Visible = True
                End If
            Else 'Mit Raum starten
                ' Zero is first replaced by room 1 and then passed through
                ' Raumindex_Nummerausgeben, so Aktueller_Raum holds the translated value and not a
                ' literal 1.
                If Aktueller_Raum = 0 Then ' 1 ist Hauptstartpanel wurde gestartet
                    Aktueller_Raum = 1
                    Aktueller_Raum = Raumindex_Nummerausgeben(Aktueller_Raum) ' Raumindex für connection string
                End If
                If Not Zimmerbutton_angelegt Then
                    mitZimmergestartet = False
                    Zimmernrgedrueckt = False
                End If
                If Not mitZimmergestartet Then
                    aktuellgedrueckterZimmerbutton = 0 ' Raum 1 zum starten wurde gedrückt
                Else
                    If Not Zimmerbutton_angelegt Then
                        aktuellgedrueckterZimmerbutton = 0 ' es wurde kein Zimemrbutton angelegt
                    Else
                        Call Panel_auslesen(aktuellgedrueckterZimmerbutton)
                    End If
                End If
            End If

            ' Pseudotische_auslesen runs only after alBelegte_Tische has been filled by
            ' BelegteTische_einlesen above.
            If alBelegte_Tische.Count <> 0 Then
                Pseudotische_auslesen()  'Annahme wenn keine belegten Tische eine Pseudotischverwaltung nicht benötigt wird
            End If
            'Scheinvariable übergeben! !! es kann nur ein Bereich gesetzt sein.
            If Not mitZimmergestartet Then
                ' The shared number is a room number in room mode and a button number in
                ' room-number mode. For example, room mode with Aktueller_Raum = 3 gives 3, and
                ' room-number mode with button 2 gives 2.
                aktuelleZimmerbuttonnummer = Aktueller_Raum
            Else
                aktuelleZimmerbuttonnummer = aktuellgedrueckterZimmerbutton
            End If
            ' The prefix picks which button group is searched: names starting with "zimZ" in
            ' room-number mode, "Raum" otherwise. Only the first four characters of each control
            ' name are compared.
            Dim Zimmerbez As String
            If mitZimmergestartet Then
                Zimmerbez = "zimZ"
                Zimmernrgedrueckt = True
            Else
                Zimmerbez = "Raum"
            End If
            ' Only the form's direct child controls are scanned. Before a matching button is
            ' painted white on black, its colours and number are saved in origRaumBackcolor,
            ' origRaumForecolor and origRaumnummer.
            For Each ctl As Control In Me.Controls
                If TypeOf ctl Is System.Windows.Forms.Button AndAlso ctl.Name.Substring(0, 4) = "" & Zimmerbez & "" Then
                    If aktuelleZimmerbuttonnummer = 0 Then 'Raum gestartet und die Hauptraumbezeichnung muss angezeigt werden.

                        ' Tag goes through CInt, so every button with the chosen prefix needs a
                        ' numeric Tag. With number 0, the button tagged 1 is the one highlighted.
                        If CInt(ctl.Tag) = 1 Then
                            origRaumBackcolor = ctl.BackColor
                            origRaumForecolor = ctl.ForeColor
                            origRaumnummer = 1

                            ctl.BackColor = Color.White
                            ctl.ForeColor = Color.Black
                        End If
                    Else
                        If CInt(ctl.Tag) = aktuelleZimmerbuttonnummer Then
                            origRaumBackcolor = ctl.BackColor
                            origRaumForecolor = ctl.ForeColor
                            origRaumnummer = aktuelleZimmerbuttonnummer

                            ctl.BackColor = Color.White
                            ctl.ForeColor = Color.Black
                        End If
                    End If
                End If
            Next ctl

            ' These two buttons are hidden at the end of every rebuild, whatever state they had
            ' before.
            btnZizuaufheben.Visible = False
            btnAbbrechen.Visible = False


            ' With the waiter lock active there is no exit button on the form.
            If mitKellnerschloss Then
                btnBeenden.Visible = False
            Else
                btnBeenden.Visible = True
            End If

            ' For operator code "10" the number pad is hidden, the C, K and Z keys lose their text
            ' and are disabled, and Kellner10 records this for other methods.
            If aktueller_Bediener = "10" Then 'Tischverschieben verbieten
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

            ' Automatic assignment hides both assignment buttons, overriding any earlier
            ' visibility set for them.
            If automatische_Tischzuordnung Then '20.02.2017
                btnZizu.Visible = False
                btnSgzu.Visible = False
            End If
        Catch ex As System.Exception

            ' When the database was not found, the method leaves after the message and
            ' allgemeinerFehler_aufgetreten stays False. Any other exception sets it to True. Both
            ' message texts come from TransText with the exception message appended.
            If Datenbank_nichtgefunden Then

                Dim meldung As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1500) & ex.Message & "!", "Tischplananmeldung", 2, 1)
                meldung.ShowDialog()
                Exit Sub
            Else

                Dim meldung As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1501) & ex.Message & "!", clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                meldung.ShowDialog()
                allgemeinerFehler_aufgetreten = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Refresh repaints the label at once, so the new text shows even while the UI thread is still
    ''' busy with other work.
    ''' </summary>
    Public Sub SetBonsteuerungText(text As String)
        lblBonst.Text = text
        lblBonst.Refresh
    End Sub
    Public Sub EntferneAlleControls()
    End Sub

    ''' <summary>
    ''' Makes the name button visible and hides the checkbox before nurButtons_neuaufbauen rebuilds
    ''' the buttons.
    ''' </summary>
    Public Sub TischButtonsEinstellen()
        btnName.Visible = True
        chkTiBedG.Visible = False
        Call nurButtons_neuaufbauen()

    End Sub

    ''' <summary>
    ''' Entry point that configures the whole form from the caller's options. The order matters:
    ''' rights and permitted rooms first, then the start room, then the data reads and plan load,
    ''' then the buttons, and button visibility last so later rules can override earlier ones.
    ''' </summary>
    Public Sub NewTischPlanErstellen(ByVal Bedienername As String, ByVal Bedienerkurzbez As String, ByVal Tischgestaltung As Boolean, ByVal Raumgestaltung As Boolean,
                                     ByVal Zimmer As Boolean, ByVal Chip As Boolean, ByVal Tischverschieben As Boolean, ByVal Raumnummer As Integer,
                                     ByVal mitZimmerstarten As Boolean, ByVal Zimmergrafischstarten As Boolean, ByVal Stammgastgrafischstarten As Boolean,
                                     ByVal Kellnerschloss As Boolean, ByVal erlaubteRaumnummern As String, ByVal Pfadangabe As String, ByVal Zimmernr_zuordnen As Boolean,
                                     ByVal mitTischbelegungstarten As Boolean, ByVal Screenshot_erlauben As Boolean, Stammgastalphabetisch As Boolean, ByVal automatischeTischzuordnung As Boolean)
        Try
            ' Kultur_Schweiz chooses the decimal sign, a point for Swiss settings and a comma
            ' otherwise, for both the amount field and the pad key.
            Call Kultur_auslesen()
            If Kultur_Schweiz Then
                txtTischeingabe.Text = "0.00"
                btnTENK.Text = "."
            Else
                txtTischeingabe.Text = "0,00"
                btnTENK.Text = ","
            End If

            BackColor = Color.FromArgb(0, 78, 152)

            aktueller_Bediener = Bedienerkurzbez
            lblBediener.Text = Trim(Bedienername)

            ' The font shrinks with the operator name length: up to 10 characters gives 12 pt, 11
            ' to 15 gives 10 pt, and 16 or more gives 8 pt. For example, a 14-character name gets
            ' 10 pt, and both labels use that size.
            If lblBediener.Text.Length < 11 Then
                lblSchrift = 12
            ElseIf lblBediener.Text.Length < 16 Then
                lblSchrift = 10
            Else
                lblSchrift = 8
            End If
            lblBediener.Font = New Font("Arial", lblSchrift, FontStyle.Regular)
            lblBedienerbel.Font = New Font("Arial", lblSchrift, FontStyle.Regular)

            Zimmer_grafisch_aufgebaut = Zimmergrafischstarten ' 28.05.2018
            Stammgast_grafisch_aufgebaut = Stammgastgrafischstarten
            Stammgast_alphabetisch = Stammgastalphabetisch
            btnInfo.Visible = False
            automatische_Tischzuordnung = automatischeTischzuordnung ' 22.02.2019
            ' With automatic assignment, ZimmerTischzuordnung_automatisch runs straight away.
            ' btZimmernrzuordnen is then forced to False whatever the Zimmernr_zuordnen parameter
            ' says.
            If automatische_Tischzuordnung Then
                ZimmerTischzuordnung_automatisch()
            End If
            mitKellnerschloss = Kellnerschloss

            btTischverschieben = Tischverschieben
            btTischgestaltung = Tischgestaltung
            btRaumgestaltung = Raumgestaltung
            If automatische_Tischzuordnung Then
                btZimmernrzuordnen = False  'Annahme nicht für das Verschieben und Hinzufügen freigegeben.
            Else
                btZimmernrzuordnen = Zimmernr_zuordnen  'Annahme nicht für das Verschieben und Hinzufügen freigegeben.
            End If

            Call Uebungskellner_einlesen()

            ' Uebungskellner is reset after the list is read and becomes True only when a trimmed
            ' list entry equals the operator code. The code itself is compared untrimmed.
            Uebungskellner = False
            ' The path is stored trimmed in clsKassenverzeichnis but untrimmed in
            ' Kassen_verzeichnis. An empty path shows a message, but setup continues.
            clsKassenverzeichnis.aktKassenverzeichnis = Trim(Pfadangabe)
            Kassen_verzeichnis = Pfadangabe
            If Pfadangabe = "" Then ' Kassenverzeichnis nicht gefunden. Messagebox.
                Dim meldung As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1519), clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                meldung.ShowDialog()
            End If

            For i As Integer = 0 To alUebungskellner.Count - 1
                If Trim(CStr(alUebungskellner.Item(i))) = aktueller_Bediener Then
                    Uebungskellner = True
                    Exit For
                End If
            Next i
            Call ButtonDataset_erstellen(0, 4)

            ' Ermitteln ob bestimmte Tische in diesem Tischplan erlaubt sind.
            If erlaubteRaumnummern <> "" Then
                'Muss gesondert ermittelt werden.

                alAusgewaehlteTische.Clear()
                Dim hSuchraum As Boolean = False
                Dim j As Integer = 1
                Dim i As Integer
                Dim hRaumnummer As Integer
                While True
                    ' The list is read from the right, one entry per pass. An entry counts only if
                    ' it is numeric, at most two characters long and accepted by
                    ' Raumnummer_vorhanden. For example, "3/12/5" adds 5, then 12, then 3 on the
                    ' pass without a slash. "3//5" skips the empty entry.
                    If erlaubteRaumnummern.IndexOf("/") = -1 Then
                        'nur ein Raum
                        If IsNumeric(erlaubteRaumnummern) Then
                            If erlaubteRaumnummern.Length > 2 Then
                            Else
                                hRaumnummer = CInt(erlaubteRaumnummern)
                                If Raumnummer_vorhanden(hRaumnummer) Then
                                    alAusgewaehlteTische.Add(hRaumnummer)
                                    Raumnummern_eingeschraenkt = True
                                End If
                            End If

                        End If
                        Exit While
                    End If

                    ' Each pass takes the text after the last slash and then cuts the string at
                    ' that slash. For example, with "3/12", LastIndexOf gives 1, the entry read is
                    ' "12", and "3" is what remains.
                    i = erlaubteRaumnummern.LastIndexOf("/")
                    i = i + 1 'nächste stelle nach dem Schrägstrich
                    If IsNumeric(erlaubteRaumnummern.Substring(i)) Then
                        If erlaubteRaumnummern.Substring(i).Length > 2 Then
                        Else
                            hRaumnummer = CInt(erlaubteRaumnummern.Substring(i))
                            If Raumnummer_vorhanden(hRaumnummer) Then
                                alAusgewaehlteTische.Add(hRaumnummer)
                                Raumnummern_eingeschraenkt = True
                            End If
                        End If
                    End If

                    i = i - 1 'Schrägstrich ausschließen

                    erlaubteRaumnummern = erlaubteRaumnummern.Substring(0, i)
                    j = j + 1
                    ' After 21 passes the loop stops, so with more than 20 slashes the leftmost
                    ' entries are never read.
                    If j > 21 Then
                        Exit While
                    End If
                End While
                ' In room mode the requested room must be in the permitted list. If it is not, the
                ' smallest permitted room is used, or 0 when none was accepted. For example,
                ' permitted {12, 5} with request 7 gives 5.
                If Not mitZimmerstarten Then  'Ermitteln ob die angezeigte Raumnummer gültig ist.
                    alAusgewaehlteTische.Sort()
                    For Each hTischnummer As Integer In alAusgewaehlteTische
                        If hTischnummer = Raumnummer Then
                            hSuchraum = True
                            Exit For
                        End If
                    Next hTischnummer

                    If Not hSuchraum Then
                        If alAusgewaehlteTische.Count = 0 Then
                            Raumnummer = 0 'Keinen Raum vorhanden.
                        Else
                            alAusgewaehlteTische.Sort()
                            Raumnummer = alAusgewaehlteTische.Item(0)
                        End If
                    End If
                End If
            Else
                Raumnummern_eingeschraenkt = False
            End If
            ' In room mode a 0 becomes room 1. Every room number, including one taken from the
            ' permitted list, is then passed through Raumindex_Nummerausgeben once.
            If Not mitZimmerstarten Then
                If Raumnummer = 0 Then
                    Raumnummer = 1
                End If
                Raumnummer = Raumindex_Nummerausgeben(Raumnummer) ' Raumindex für connection string
            End If
            ' If neither graphical start is requested, a room-number start becomes a room start.
            ' The room is then the smallest permitted entry, left untranslated, or room 1
            ' translated. If a graphical start is requested, the caller's flag is kept.
            If Not Zimmer_grafisch_aufgebaut And Not Stammgast_grafisch_aufgebaut Then
                If mitZimmerstarten Then
                    mitZimmergestartet = False
                    'muss die erste Raumnummer sein sonst wird die Raumnummer angezeigt die als Zimmer auf Nummer 1 ist.
                    If alAusgewaehlteTische.Count <> 0 Then
                        alAusgewaehlteTische.Sort()
                        Raumnummer = alAusgewaehlteTische.Item(0)
                    Else
                        Raumnummer = 1
                        Raumnummer = Raumindex_Nummerausgeben(Raumnummer) ' Raumindex für connection string
                    End If
                Else
                    mitZimmergestartet = mitZimmerstarten
                End If
            Else
                mitZimmergestartet = mitZimmerstarten 'KEINE MÖGLICHKEIT DER GRAFISCHEN ZIMMERAUSWAHL IM STARTPANEL DESHALB MITZIMMERGESTARTET AUF FALSE SETZEN
            End If

            Zimmernrgedrueckt = mitZimmergestartet '25.02.2015
            ' A room number still at 0 becomes 1. It is translated in room mode, but in
            ' room-number mode it stays 1 because it is a button number there.
            If Not Raumnummer = 0 Then
            Else
                If Not mitZimmergestartet Then
                    Raumnummer = 1
                    Raumnummer = Raumindex_Nummerausgeben(Raumnummer) ' Raumindex für connection string
                Else
                    Raumnummer = 1
                End If
            End If


            allgemeinerFehler_aufgetreten = False
            ' Raumnummer goes into only one of the two fields. The other is set to 0, and later
            ' code reads that 0 as "main room" or "no room-number button".
            If mitZimmergestartet Then
                Aktueller_Raum = 0  'Bedeutet: Hauptraum wird bearbeitet bei Zimmerauswahl und if tischplan=zimmer
                aktuellgedrueckterZimmerbutton = Raumnummer
            Else
                Aktueller_Raum = Raumnummer
                aktuellgedrueckterZimmerbutton = 0  'Bedeutet: Hauptraum wird bearbeitet bei Zimmerauswahl und if tischplan=zimmer
            End If
            Raumnummer_uebergeben(Aktueller_Raum)
            GleicherRaum = Aktueller_Raum
            Call BelegteTische_einlesen()
            Call BelegteTischeoriginal_einlesen()
            ' This is the only place the plan is loaded. It runs after the occupied-table reads
            ' and before the room buttons are created, and ErstelleAlleButtonsZimmerNeu has no
            ' such step.
            Call Tischplan_ladenNeu()

            Call Zimmerbuttons_erzeugen()

            ' Wenn der Raumbutton angelegt ist, die Pseudotische des Raumes auslesen.
            If aktuellgedrueckterZimmerbutton > AnzahlZimmer_gesamt Then
                aktuellgedrueckterZimmerbutton = 1
            End If

            If Not Raumbutton_angelegt Then
                If Not Zimmerbutton_angelegt Then
                    aktuellgedrueckterZimmerbutton = 0
                Else
                    If aktuellgedrueckterZimmerbutton = 0 Then
                        Aktueller_Raum = 0 '1 wurde gedrückt
                        aktuellgedrueckterZimmerbutton = 1
                    End If
                    mitZimmergestartet = True
                    Call Panel_auslesen(aktuellgedrueckterZimmerbutton)
                    'bei dasein eines Raumbuttons(Hauptstartpanel) Zimmerbutton 1 -> Button-Text aus Panel1 entnehmen.
                    btnHauptraum.Visible = True
                End If
            Else 'Mit Raum starten
                If Aktueller_Raum = 0 Then ' 1 ist Hauptstartpanel wurde gestartet
                    Aktueller_Raum = 1
                    Aktueller_Raum = Raumindex_Nummerausgeben(Aktueller_Raum) ' Raumindex für connection string
                End If
                If Not Zimmerbutton_angelegt Then
                    mitZimmergestartet = False
                    Zimmernrgedrueckt = False
                End If
                If Not mitZimmergestartet Then
                    aktuellgedrueckterZimmerbutton = 0 ' Raum 1 zum starten wurde gedrückt
                Else
                    If Not Zimmerbutton_angelegt Then
                        aktuellgedrueckterZimmerbutton = 0 ' es wurde kein Zimemrbutton angelegt
                    Else
                        Call Panel_auslesen(aktuellgedrueckterZimmerbutton)
                    End If
                End If
            End If

            If alBelegte_Tische.Count <> 0 Then
                Pseudotische_auslesen()  'Annahme wenn keine belegten Tische eine Pseudotischverwaltung nicht benötigt wird
            End If

            'Scheinvariable übergeben! !! es kann nur ein Bereich gesetzt sein.
            If Not mitZimmergestartet Then
                aktuelleZimmerbuttonnummer = Aktueller_Raum
            Else
                aktuelleZimmerbuttonnummer = aktuellgedrueckterZimmerbutton
            End If
            Dim Zimmerbez As String
            If mitZimmergestartet Then
                Zimmerbez = "zimZ"
                Zimmernrgedrueckt = True
            Else
                Zimmerbez = "Raum"
            End If
            For Each ctl As Control In Me.Controls
                If TypeOf ctl Is System.Windows.Forms.Button AndAlso ctl.Name.Substring(0, 4) = "" & Zimmerbez & "" Then
                    If aktuelleZimmerbuttonnummer = 0 Then 'Raum gestartet und die Hauptraumbezeichnung muss angezeigt werden.

                        If CInt(ctl.Tag) = 1 Then
                            origRaumBackcolor = ctl.BackColor
                            origRaumForecolor = ctl.ForeColor
                            origRaumnummer = 1

                            ctl.BackColor = Color.White
                            ctl.ForeColor = Color.Black
                        End If
                    Else
                        If CInt(ctl.Tag) = aktuelleZimmerbuttonnummer Then
                            origRaumBackcolor = ctl.BackColor
                            origRaumForecolor = ctl.ForeColor
                            origRaumnummer = aktuelleZimmerbuttonnummer

                            ctl.BackColor = Color.White
                            ctl.ForeColor = Color.Black
                        End If
                    End If
                End If
            Next ctl

            ' The occupied-tables handler is called directly instead of by a click, with a plain
            ' new Object as sender and no event data assigned to e.
            If mitTischbelegungstarten Then
                Dim objsender As Object
                Dim e As System.Windows.Forms.MouseEventArgs
                objsender = New System.Object
                belegteTische_Mousedown(objsender, e)
            End If
            ' Visibility here follows the caller's rights but can be overridden by the blocks
            ' further down.
            btnTischgestaltung.Visible = Tischgestaltung
            btnRaumgestaltung.Visible = Raumgestaltung


            ' btZimmer mirrors the room button's visibility, and the Z key is labelled and enabled
            ' only when rooms are allowed.
            btnZimmer.Visible = Zimmer
            btZimmer = Zimmer
            If Zimmer Then
                btnZ.Text = "Zimmer"
                btnZ.Enabled = True
            Else
                btnZ.Text = ""
                btnZ.Enabled = False
            End If
            ' Screenshot and Re-Korr exclude each other. With screenshots the chip button and C
            ' key are hidden and btChip is False. Otherwise they follow bnRekorr.
            If Screenshot_erlauben Then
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
                    btnC.Text = "Re-Korr"
                    btnC.Enabled = True
                Else
                    btnC.Text = ""
                    btnC.Enabled = False
                End If
            End If
            ' Moving and releasing tables share the one right, and both assignment buttons follow
            ' Zimmernr_zuordnen.
            btnVerschieben.Visible = Tischverschieben
            btnAufheben.Visible = Tischverschieben
            btnZizu.Visible = Zimmernr_zuordnen
            btnSgzu.Visible = Zimmernr_zuordnen

            btnZizuaufheben.Visible = False
            btnAbbrechen.Visible = False


            If mitKellnerschloss Then
                btnBeenden.Visible = False
            Else
                btnBeenden.Visible = True
            End If

            ' This block must stay after the Z and C setup above, because it blanks and disables
            ' those same keys for operator "10".
            If aktueller_Bediener = "10" Then 'Tischverschieben verbieten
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
            ' Starting on occupied tables or in room-number mode hides all editing buttons, even
            ' when the rights allow them.
            If mitTischbelegungstarten OrElse mitZimmergestartet Then
                btnVerschieben.Visible = False
                btnAufheben.Visible = False
                btnTischgestaltung.Visible = False
                btnRaumgestaltung.Visible = False
                btnZizu.Visible = False
                btnSgzu.Visible = False
                If mitZimmergestartet Then
                    ' Centres btnInfo over the space of two assignment-button widths to the left
                    ' of btnZizu. For example, with Left 500, width 100, factor 1 and info width
                    ' 120: 500 - 100 - 5 + CInt(40.5). CInt rounds half to even, so 395 + 40 =
                    ' 435.
                    btnInfo.Left = btnZizu.Left - btnZizu.Width - CInt(5 * FaktorAufloesungX) + CInt((btnZizu.Width + btnZizu.Width + CInt(1 * FaktorAufloesungX) - btnInfo.Width) / 2) '9 breite des dialogpaneles 5 abstand
                    btnInfo.Top = btnZizu.Top
                    btnInfo.Visible = True
                End If
            End If
            ' Applied last so that automatic assignment wins over the Zimmernr_zuordnen visibility
            ' set above.
            If automatische_Tischzuordnung Then '20.02.2017
                btnZizu.Visible = False
                btnSgzu.Visible = False
            End If

        Catch ex As System.Exception

            ' Same error handling as in ErstelleAlleButtonsZimmerNeu. Only the non-database branch
            ' sets allgemeinerFehler_aufgetreten.
            If Datenbank_nichtgefunden Then

                Dim meldung As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1500) & ex.Message & "!", "Tischplananmeldung", 2, 1)
                meldung.ShowDialog()
                Exit Sub
            Else

                Dim meldung As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1501) & ex.Message & "!", clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                meldung.ShowDialog()
                allgemeinerFehler_aufgetreten = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The components container is disposed only for an explicit Dispose call, not during
    ''' finalization, and the base form is always disposed afterwards.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
