' Builds the table-plan form when it is created without arguments. It picks the decimal separator
' for table-number entry, sizes the operator labels and runs the automatic room-table assignment.
' It then loads waiters, occupied tables and the plan, and creates the room buttons. From those
' results it decides whether the plan opens on a room panel or on a guest-room ("Zimmer") panel,
' highlights the matching button and shows the toolbar buttons for that mode. The many Boolean
' fields are mode flags shared with the form's other handlers, and the Integer fields hold layout
' sizes and positions. Any exception during start-up is caught and reported in a message box
' rather than thrown to the caller.
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Win32 SetWindowPos flag value that hides the window.
    ''' </summary>
    Private Const SWP_HIDEWINDOW As Integer = &H80
    ''' <summary>
    ''' Read in the constructor's Catch block to choose between the database message and the general
    ''' error message.
    ''' </summary>
    Public Datenbank_nichtgefunden As Boolean = False
    Public Tisch_nicht_oeffnen As Boolean = False
    Public mitKellnerschloss As Boolean = False
    Public Tischplan_geaendert As Boolean = False
    Public Zimmer_grafisch_aufgebaut As Boolean = False
    Public Stammgast_grafisch_aufgebaut As Boolean = False
    Public Kultur_Schweiz As Boolean = False
    Public Zimmerauf_Tischzuordnen As Boolean = False
    Public Tischauf_Zimmer As Boolean = False
    ''' <summary>
    ''' Height, top step and font size used for the room buttons.
    ''' </summary>
    Private buttonHeightRaum As Integer = 30
    Private topDownRaum As Integer = 16
    Private buttonSchriftgrRaum As Integer = 8
    Private zweitenDruck As Boolean = False
    Private obRet As New Rectangle
    Private Raumnummern_eingeschraenkt As Boolean = False
    Private automatische_Tischzuordnung As Boolean = False
    Private Stammgast_alphabetisch As Boolean = False
    Private Stammgast_info As Boolean = False
    Private Uebungskellner As Boolean = False
    Private Kellner10 As Boolean = False
    Private clsTischplanpfad As New clsKassenverzeichnis
    Private clsDateibearbeiten As New clsDatei
    Private Buttons_erzeugen As Boolean = False
    Private Buttons_verschieben As Boolean = False
    Private Buttons_veraendern As Boolean = False
    Private Button_Winkel_aendern As Boolean = False
    Private lblAnlegen As Boolean = False
    Private lblVerschieben As Boolean = False
    Private lblLoeschen As Boolean = False
    Private pbAnlegen As Boolean = False
    Private pbVerschieben As Boolean = False
    Private pbLoeschen As Boolean = False
    Private pbVeraendern As Boolean = False
    Private Runden_Button_erzeugen As Boolean = False
    Private buttonVerschieben As Boolean = False
    Private buttonVeraendern As Boolean = False
    Private offsetX As Integer = 0
    Private offsetY As Integer = 0
    Private buttonAussehenFlach As Boolean = False
    Private buttonLoeschen As Boolean = False
    Private raumLoeschen As Boolean = False
    Private bZusatzelement As Boolean = False
    Private AktuelleFarbe As Color = Color.Black
    Private AktuelleFarbe2 As Color = Color.Black
    Private Buttons_einfaerben As Boolean = False
    Private Buttons_einfaerben_beginnen As Boolean = False
    Private Tischnummer_eingeben As Boolean = False
    Private Tischzusammen_aufheben As Boolean = False
    Private Zimmerzuordnung_aufheben As Boolean = False
    Private Zimmerzuordnung_bleibt As Boolean = False
    Private ZweiFarbenVerwenden As Boolean = False
    Private AktuelleRaumnummer As Integer = 0
    Private Raumumbenennen As Boolean = False
    Private nurStammgaeste_anzeigen As Boolean = False
    Private POSMaximieren As Boolean = False
    Private Form_aufgebaut As Boolean = False
    Private Tisch_zusammenlegen As Boolean = False
    Private Neu_aufbauen As Boolean = False
    Private Tischkomma As Boolean = False
    Private Label_verschieben As Boolean = False
    Private Picture_verschieben As Boolean = False
    Private maxXPosition As Integer = 490
    Private maxYPosition As Integer = 300
    Private VmaxXPosition As Integer = 490
    Private VmaxYPosition As Integer = 300
    Private intBonst As Long = 0
    Private AusserhalbdesBereichs As Boolean = False
    Private Kommatisch_sichtbar As Boolean = False
    Private Komma_vorhanden As Boolean = False
    Private Ovalbutton_exit As Boolean = False
    Private ErsteNachkommastelle As Boolean = False
    Private ZweiteNachkommastelle As Boolean = False
    Private Kommabereitsgedrueckt As Boolean = False
    Private Nummerneingabe_sperren As Boolean = False
    Private Buttonrotiert_eingetragen As Boolean = False
    ''' <summary>
    ''' Twelve panels, created with the form.
    ''' </summary>
    Private pnl1 As New Panel
    Private pnl2 As New Panel
    Private pnl3 As New Panel
    Private pnl4 As New Panel
    Private pnl5 As New Panel
    Private pnl6 As New Panel
    Private pnl7 As New Panel
    Private pnl8 As New Panel
    Private pnl9 As New Panel
    Private pnl10 As New Panel
    Private pnl11 As New Panel
    Private pnl12 As New Panel
    Private Erster_Panel As Integer = 0
    Private alBelegte_Tische As New ArrayList
    Private alAusgewaehlteTische As New ArrayList
    Private alZimmer_Tisch As New ArrayList
    Private alZimmer_oTisch As New ArrayList
    Private alZimmer_Tischnr As New ArrayList
    Private alTische_vernachlaessigt As New ArrayList
    Private alTische_vernachlaessigt_bt As New ArrayList
    Private albereitszugeordnete_Tische As New ArrayList
    Private AktuellerPanel As New Panel
    Private alAktPanel As New ArrayList
    Private Zimmerbuttons_Anzahl As Integer = 0
    Private letzterRaumbutton_Top As Integer = 0
    Private Raumbutton_angelegt As Boolean = False
    Private AnzahlangelegterZimmer As Integer = 0
    Private alAllebelegtenTische As New ArrayList
    Private alUebungskellner As New ArrayList
    Private alPfadauslesen As New ArrayList
    Private ausListboxausgewaehlt As Boolean = False
    Private Tischnichtzusammengelegt As Boolean = False
    Private Tischdatei_erstellt As Boolean = False
    Private Zimmerbutton_angelegt As Boolean = False
    Private mitZimmergestartet As Boolean = False
    Private Tischgestaltung_nichtschliessen As Boolean = False
    Private allgemeinerFehler_aufgetreten As Boolean = False
    Private origRaumnummer As Integer = 0
    Private Zimmernrgedrueckt As Boolean = False

    Private Farbe_fremdbelegt As Color = Color.FromArgb(255, 128, 128)
    Private belegterTischgastname2 As String = String.Empty

    ''' <summary>
    ''' Starts at 1, so the first occupied-tables panel is the active one.
    ''' </summary>
    Private aktbelegterTischpanel As Integer = 1

    Private btTischverschieben As Boolean = False
    Private btTischgestaltung As Boolean = False
    Private btRaumgestaltung As Boolean = False
    Private btZimmernrzuordnen As Boolean = False
    Private btZimmer As Boolean = False
    Private btChip As Boolean = False

    'Neu - Tisch zusammenlegen-------------------------------------------------------------------------------------
    Private buttonMindestWidth As Integer = 25
    ''' <summary>
    ''' Lower limits on button width and height, both 25 pixels by default.
    ''' </summary>
    Private buttonMindestHeight As Integer = 25
    Private TischTeilungWidth As Integer = 50
    Private TischzusammenlegenVerlängerung As Integer = 25
    ''' <summary>
    ''' Two-dimensional String array with indices 0..6 and 0..0, i.e. seven rows of one column.
    ''' </summary>
    Private c(6, 0) As String

    Private bnDatenbankgesichert As Boolean = False
    ''' <summary>
    ''' Field initializers run before the body of New and before InitializeComponent, so these two
    ''' fields hold the form's location at that earlier moment.
    ''' </summary>
    Private Xpos As Integer = Me.Location.X
    Private Ypos As Integer = Me.Location.Y
    Private isTischvorgabe As Boolean = False
    Private strTischvorgabe As String = String.Empty

    Private FarbAngle As Integer = 45
    Private PointBestimmung As Integer = 25
    Private VerschiebeFaktor As Integer = 68
    ''' <summary>
    ''' 3 * 50 = 150.
    ''' </summary>
    Private ButtonGroesseAendern As Integer = 3 * 50

    Private rButtonHeight As Integer = 45
    Private rButtonWidth As Integer = 45

    Private ButtonWidth As Integer = 75
    Private ButtonHeight As Integer = 25


    ''' <summary>
    ''' Runs the whole start-up sequence in one Try block: an exception in any step skips all later
    ''' steps, and the form is still constructed because the Catch block swallows it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent, so the controls whose text it sets already exist.
        Me.InitializeText()
        Try
            ' The connection comes from PARAMTP.INI in the application's folder, as in the
            ' 31-parameter constructor.
            clsKassenverzeichnis.aktKassenverzeichnis = Trim(GetAppDLLPath_alt())
            sqlConnTP = New clsSQLConnection
            Kultur_auslesen()
            ' Swiss culture uses a point as the decimal separator, so the entry field starts as
            ' "0.00" and the separator key shows "."; every other culture gets "0,00" and ",".
            If Kultur_Schweiz = True Then
                txtTischeingabe.Text = "0.00"
                btnTENK.Text = "."
            Else
                txtTischeingabe.Text = "0,00"
                btnTENK.Text = ","
            End If

            Me.BackColor = Color.FromArgb(0, 78, 152)

            aktueller_Bediener = "01"
            lblBediener.Text = "Martina"

            ' Font size shrinks with the length of the operator's name: a 7-character name gets 12
            ' pt, 13 characters get 10 pt, and 20 characters get 8 pt.
            If lblBediener.Text.Length < 11 Then
                lblSchrift = 12
            ElseIf lblBediener.Text.Length < 16 Then
                lblSchrift = 10
            Else
                lblSchrift = 8
            End If
            lblBediener.Font = New Font("Arial", lblSchrift, FontStyle.Regular)
            ' Both operator labels get the same size so they stay aligned.
            lblBedienerbel.Font = New Font("Arial", lblSchrift, FontStyle.Regular)

            Stammgast_alphabetisch = True

            btnInfo.Visible = False

            'Zimmer-Tischzuordnung

            'Überprüfung offene Postionen
            automatische_Tischzuordnung = True
            ' The flag is set to True just above, so the automatic room-table assignment runs on
            ' every start through this constructor.
            If automatische_Tischzuordnung = True Then
                ZimmerTischzuordnung_automatisch()
            End If

            Dim akztest As Boolean = False
            Dim bnCashar_POS As Boolean = True
            Dim intTischnr As Integer = 0
            Dim stPfad As String = ""

            'Aktuellen Ordner ermitteln um den Pfad für die Tischdateien "tischn.xml" festzulegen. 

            Dim strAppPath As String = GetAppDLLPath_alt()
            clsKassenverzeichnis.aktKassenverzeichnis = Trim(strAppPath)
            Kassen_verzeichnis = GetAppDLLPath_alt()

            ButtonDataset_erstellen(0, 4)

            ' The path is a slash-separated list of room numbers. It is read from the right, one
            ' segment per pass, for at most 20 passes.
            If stPfad <> "" Then
                'Die Liste leeren
                alAusgewaehlteTische.Clear()
                Dim bGefunden As Boolean = False
                Dim iPos As Integer
                Dim iNr As Integer
                Dim raumNB As Integer
                Dim bRet As Boolean
                For iNr = 1 To 20
                    ' With no slash left, the remaining text is the last segment. A number of up
                    ' to two digits is checked and added, and the loop ends either way.
                    If stPfad.IndexOf("/") = -1 Then
                        'Wenn die Tischnummer nur eine Zahl ist, wird geprüft ob die Länge kleiner 2 ist!
                        If IsNumeric(stPfad) Then
                            If stPfad.Length > 2 Then Exit For
                            raumNB = CInt(stPfad)
                            bRet = Raumnummer_vorhanden(raumNB)
                            If bRet = True Then
                                alAusgewaehlteTische.Add(raumNB)
                                Raumnummern_eingeschraenkt = True
                            End If
                        End If
                        Exit For
                    End If
                    ' Example "3/12": iPos becomes 2 and segment "12" is checked and added. iPos
                    ' is then set back to 1, so stPfad becomes "3", which the next pass handles as
                    ' the last segment.
                    iPos = stPfad.LastIndexOf("/")
                    iPos = iPos + 1
                    If IsNumeric(stPfad.Substring(iPos)) Then
                        ' Segments longer than two digits are skipped but parsing continues to the
                        ' left.
                        If stPfad.Substring(iPos).Length > 2 Then
                        Else
                            raumNB = CInt(stPfad.Substring(iPos))
                            bRet = Raumnummer_vorhanden(raumNB)
                            If bRet = True Then
                                alAusgewaehlteTische.Add(raumNB)
                                Raumnummern_eingeschraenkt = True
                            End If
                        End If
                    End If
                    iPos = iPos - 1
                    stPfad = stPfad.Substring(0, iPos)
                Next
                Dim iListe As Integer

                ' The list is sorted so that, when intTischnr is not among the allowed rooms, the
                ' smallest allowed room is taken, or 0 if none was found.
                alAusgewaehlteTische.Sort()
                For Each iListe In alAusgewaehlteTische
                    If iListe = intTischnr Then
                        bGefunden = True
                        Exit For
                    End If
                Next
                If bGefunden = False Then
                    If alAusgewaehlteTische.Count = 0 Then
                        intTischnr = 0
                    Else
                        alAusgewaehlteTische.Sort()
                        intTischnr = CInt(alAusgewaehlteTische(0))
                    End If
                End If
            Else
                Raumnummern_eingeschraenkt = False
            End If

            Zimmer_grafisch_aufgebaut = True
            Stammgast_grafisch_aufgebaut = True
            Uebungskellner = False
            mitKellnerschloss = False
            mitZimmergestartet = False

            If Zimmer_grafisch_aufgebaut = False And Stammgast_grafisch_aufgebaut = False Then
                mitZimmergestartet = False
            End If
            ' The "room-number pressed" state follows the start mode.
            Zimmernrgedrueckt = mitZimmergestartet

            allgemeinerFehler_aufgetreten = False

            ' In a single-line If, every colon-separated statement before Else belongs to Then and
            ' the rest belongs to Else. Room mode therefore uses room 0 with button 1, and the
            ' other mode maps the table number to a room index with button 0.
            If mitZimmergestartet = True Then Aktueller_Raum = 0 : aktuellgedrueckterZimmerbutton = 1 Else Aktueller_Raum = intTischnr : Aktueller_Raum = Raumindex_Nummerausgeben(Aktueller_Raum) : aktuellgedrueckterZimmerbutton = 0

            'Raum-Panel aktivieren
            Raumnummer_uebergeben(Aktueller_Raum)
            GleicherRaum = Aktueller_Raum

            'KELLNER laden
            Uebungskellner_einlesen()
            BelegteTische_einlesen()
            BelegteTischeoriginal_einlesen()

            Tischplan_laden()

            Zimmerbuttons_erzeugen()
            ' Clamps an out-of-range selection: with button 5 selected and 3 rooms in total,
            ' button 1 is used.
            If aktuellgedrueckterZimmerbutton > AnzahlZimmer_gesamt Then aktuellgedrueckterZimmerbutton = 1

            ' No room buttons and no guest-room buttons leaves no button selected. No room buttons
            ' but existing guest-room buttons forces guest-room mode, defaults to button 1, shows
            ' that panel and the main-room button.
            If Raumbutton_angelegt = False Then
                'Zimmer vorhanden?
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
                ' With room buttons present, a zero room is replaced by the index derived from the
                ' table number.
                If Aktueller_Raum = 0 Then
                    Aktueller_Raum = intTischnr
                    Aktueller_Raum = Raumindex_Nummerausgeben(Aktueller_Raum)
                End If
                ' Guest-room mode is dropped when no guest-room button was created, even if it was
                ' requested.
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

            'Pseudonym-übernehmen
            If alBelegte_Tische.Count <> 0 Then
                ' Only runs when at least one occupied table is listed.
                Pseudotische_auslesen()
            End If


            ' In room mode this holds the room index; in guest-room mode it holds the pressed
            ' guest-room button number. The highlight loop below compares it with each button's
            ' Tag.
            If mitZimmergestartet = False Then
                aktuelleZimmerbuttonnummer = Aktueller_Raum
            Else
                aktuelleZimmerbuttonnummer = aktuellgedrueckterZimmerbutton
            End If

            'Raumpanel einfärben
            Dim btnControl As Control
            Dim strButtonname As String
            ' Button families are told apart by the first four characters of their Name.
            If mitZimmergestartet = True Then
                strButtonname = "zimZ"
                Zimmernrgedrueckt = True
            Else
                strButtonname = "Raum"
            End If

            ' Only the form's direct child controls are searched; buttons inside panels are not
            ' visited.
            For Each btnControl In Me.Controls
                If TypeOf btnControl Is Button Then
                    If btnControl.Name.Substring(0, 4) = "" & strButtonname & "" Then
                        ' With number 0, the button tagged 1 is highlighted instead. Its colours
                        ' are saved first so they can be restored later.
                        If aktuelleZimmerbuttonnummer = 0 Then
                            If CInt(btnControl.Tag) = 1 Then
                                origRaumBackcolor = btnControl.BackColor
                                origRaumForecolor = btnControl.ForeColor
                                origRaumnummer = 1

                                btnControl.BackColor = Color.White
                                btnControl.ForeColor = Color.Black

                            End If
                        Else
                            ' The matching button is shown white on black, and its original
                            ' colours and number are kept in origRaumBackcolor, origRaumForecolor
                            ' and origRaumnummer.
                            If CInt(btnControl.Tag) = aktuelleZimmerbuttonnummer Then
                                origRaumBackcolor = btnControl.BackColor
                                origRaumForecolor = btnControl.ForeColor
                                origRaumnummer = aktuelleZimmerbuttonnummer

                                btnControl.BackColor = Color.White
                                btnControl.ForeColor = Color.Black


                            End If
                        End If
                    End If
                End If
            Next

            If akztest = True Then
                Dim sender As New Object
                belegteTische_Mousedown(sender, Nothing)
            End If

            ' Each visible toolbar button is paired with a bt flag that records that it is
            ' enabled.
            btnTischgestaltung.Visible = True
            btTischgestaltung = True
            btnRaumgestaltung.Visible = True
            btRaumgestaltung = True
            btnZimmer.Visible = True
            btZimmer = True
            btnZ.Text = "Zimmer"
            btnZ.Enabled = True
            ' In this mode the screenshot buttons replace the chip and correction buttons. In the
            ' other mode the correction button shows "Re-Korr" and btChip follows bnRekorr.
            If bnCashar_POS = True Then
                btnChip.Visible = False
                btChip = False
                btnC.Visible = False
                btnScreenshot.Visible = True
                btnS.Visible = True

            Else
                btnChip.Visible = True
                btChip = bnRekorr
                btnC.Visible = True
                btnC.Text = "Re-Korr"
                btnC.Enabled = True
                btnScreenshot.Visible = False
                btnS.Visible = False

            End If
            btnVerschieben.Visible = True
            btTischverschieben = True
            btnAufheben.Visible = True
            btnZizu.Visible = True
            btnSgzu.Visible = True
            ' Manual room-number assignment is allowed only when automatic assignment is off.
            If automatische_Tischzuordnung = True Then
                btZimmernrzuordnen = False
            Else
                btZimmernrzuordnen = True
            End If
            btnZizuaufheben.Visible = False

            ' The exit button is hidden while the waiter lock is active.
            If mitKellnerschloss = True Then
                btnBeenden.Visible = False
            Else
                btnBeenden.Visible = True
            End If
            ' Operator "10" loses the numeric pad, and the C, K and Z keys are blanked and
            ' disabled. Kellner10 records this for later handlers.
            If aktueller_Bediener = "10" Then
                btnZiffernblock.Visible = False
                btnC.Text = ""
                btnC.Enabled = False
                btnK.Text = ""
                btnK.Enabled = False
                btnZ.Text = ""
                btnZ.Enabled = False
                Me.Kellner10 = True
            Else
                Me.Kellner10 = False
            End If


            ' Guest-room mode hides all editing buttons and moves btnInfo into the freed space.
            If akztest = True Or mitZimmergestartet = True Then
                btnVerschieben.Visible = False
                btnAufheben.Visible = False
                btnTischgestaltung.Visible = False
                btnRaumgestaltung.Visible = False
                btnZizu.Visible = False
                btnSgzu.Visible = False
                If mitZimmergestartet = True Then
                    ' Places btnInfo centred over the span of two btnZizu widths left of btnZizu.
                    ' With scale 1, btnZizu at Left 500 and Width 80, and btnInfo Width 60:
                    ' 500-80-5 = 415, and (80+80+1-60)/2 = 50.5, which CInt rounds to the even 50,
                    ' giving 465.
                    btnInfo.Left = btnZizu.Left - btnZizu.Width - CInt(5 * Me.FaktorAufloesungX) + CInt((btnZizu.Width + btnZizu.Width + CInt(1 * Me.FaktorAufloesungX) - btnInfo.Width) / 2)
                    btnInfo.Top = btnZizu.Top
                    btnInfo.Visible = True
                End If

            End If
            If automatische_Tischzuordnung = True Then
                ' Automatic assignment hides both assignment buttons, whichever mode was chosen
                ' above.
                btnZizu.Visible = False
                btnSgzu.Visible = False
            End If

        Catch ex As Exception
            ' When the database flag is set, only the database message is shown. The method
            ' returns without setting allgemeinerFehler_aufgetreten.
            If Me.Datenbank_nichtgefunden = True Then
                Dim messageboxfrm As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1500) + ex.Message + "!", "Tischplananmeldung", 2, 1)
                messageboxfrm.ShowDialog()
                Exit Sub
            End If
            ' Message texts come from the translation table with the exception text appended.
            Dim messageboxfrm1 As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1501) + ex.Message + "!", clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
            messageboxfrm1.ShowDialog()
            ' Stays True after New returns, so later code can tell that start-up failed even
            ' though the form exists.
            allgemeinerFehler_aufgetreten = True
            Exit Sub
        End Try

    End Sub

  End Class
