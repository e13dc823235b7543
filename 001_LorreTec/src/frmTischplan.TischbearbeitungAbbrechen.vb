' Lets the table-plan form look up guests for a table number, switch rooms, undo merged tables,
' colour and show or hide table controls, and leave editing modes. Database lookups refill shared
' data tables and set the guest-name fields belegterTischgastname and belegterTischgastname2 from
' the first usable row. Room and listbox routines first call ButtonDataset_erstellen with a mode
' number, then read dtButtonsAuslesen, TischzusammenDT or ZimmerzuordnungDT. Comma tables are
' found by the part of a control name before its first comma, with Komma_Tischname and
' Kommatisch_sichtbar holding which group is open. The public Abbrechen and Zuordnung routines are
' called from other forms to cancel, reload and rebuild the plan.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices


Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form
#Region "Deklarationen"

#End Region
#Region "Tischdatenbankabfragen"


#Region "Abfrage, ob Tischnummer als Zimmer vorhanden"
    ''' <summary>
    ''' Returns True when EingecheckteZimmer has any row whose Zimmernummer equals the table number.
    ''' If so, belegterTischgastname is set from the first row with a non-null Gastname; when every
    ''' Gastname is null it ends up as an empty string, but the result is still True. The text must
    ''' convert with CLng, or the call throws before any query runs.
    ''' </summary>
    Public Function Tischnummer_alsZimmervorhanden(ByVal Tinummer As String) As Boolean
        Dim CRow As DataRow
        Dim tnr As Long = CLng(Tinummer)
        ' Cleared before each query and then handed to CreateDataSet together with the shared
        ' adapter, dataset and table.
        Datenbank_nichtgefunden = False
        sqlConnTP.CreateDataSet(connButtonTP, eingecheckteZimmerDA, eingecheckteZimmerDS, eingecheckteZimmerDT, "SELECT * FROM EingecheckteZimmer where Zimmernummer = " & tnr & "", "EingecheckteZimmer", Datenbank_nichtgefunden)


        If eingecheckteZimmerDT.Rows.Count = 0 Then
            Tischnummer_alsZimmervorhanden = False

        Else
            ' Rows with a null Gastname are skipped, and the loop stops at the first named guest.
            For Each CRow In eingecheckteZimmerDT.Rows
                If (IsDBNull(CRow("Gastname"))) Then
                    belegterTischgastname = ""
                Else
                    belegterTischgastname = Trim(CStr(CRow("Gastname")))
                    Exit For
                End If
            Next

            Tischnummer_alsZimmervorhanden = True
        End If
        Tischnummer_alsZimmervorhanden = Tischnummer_alsZimmervorhanden
    End Function
#End Region
#Region "Abfrage, ob Tischnummer als Gast vorhanden"
    ''' <summary>
    ''' Looks up a regular guest by table number scaled by 100, so a text that converts to 12 is
    ''' searched as 1200 and one that converts to 12.5 as 1250. The Double-to-Long conversion
    ''' rounds, so digits beyond the second decimal are lost. Only the first matching row is used:
    ''' Gastname is always copied, and Gastname2 becomes an empty string when null.
    ''' </summary>
    Public Function Tischnummer_alsGastvorhanden(ByVal Tinummer As String) As Boolean
        Dim CRow As DataRow
        Dim tnr As Long = CDbl(Tinummer) * 100
        Datenbank_nichtgefunden = False
        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, "SELECT * FROM Stammgaeste where Tischnummer = " & tnr & "", "Stammgaeste", Datenbank_nichtgefunden)


        If StammgaesteDT.Rows.Count = 0 Then
            Tischnummer_alsGastvorhanden = False

        Else
            For Each CRow In StammgaesteDT.Rows
                belegterTischgastname = Trim(CStr(CRow("Gastname")))
                If Not (IsDBNull(CRow("Gastname2"))) Then
                    belegterTischgastname2 = Trim(CStr(CRow("Gastname2")))
                Else
                    belegterTischgastname2 = ""
                End If
                Exit For
            Next

            Tischnummer_alsGastvorhanden = True
        End If
        Tischnummer_alsGastvorhanden = Tischnummer_alsGastvorhanden
    End Function

    ''' <summary>
    ''' Overload for table numbers that are already in stored form: the text goes through CLng
    ''' without the factor of 100. The belTisch argument only selects this overload. Otherwise it
    ''' fills StammgaesteDT and the two guest-name fields exactly like the public version.
    ''' </summary>
    Private Function Tischnummer_alsGastvorhanden(ByVal Tinummer As String, ByVal belTisch As Boolean) As Boolean
        Dim CRow As DataRow
        Dim tnr As Long = CLng(Tinummer)
        Datenbank_nichtgefunden = False
        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, "SELECT * FROM Stammgaeste where Tischnummer = " & tnr & "", "Stammgaeste", Datenbank_nichtgefunden)


        If StammgaesteDT.Rows.Count = 0 Then
            Tischnummer_alsGastvorhanden = False

        Else
            For Each CRow In StammgaesteDT.Rows
                belegterTischgastname = Trim(CStr(CRow("Gastname")))
                If Not (IsDBNull(CRow("Gastname2"))) Then
                    belegterTischgastname2 = Trim(CStr(CRow("Gastname2")))
                Else
                    belegterTischgastname2 = ""

                End If
                Exit For
            Next

            Tischnummer_alsGastvorhanden = True
        End If
        Tischnummer_alsGastvorhanden = Tischnummer_alsGastvorhanden
    End Function
#End Region


#End Region

#Region "Raumtischbelegung auswählen Click"
    ''' <summary>
    ''' Removes every table control of room rNummer (loaded in mode 1) by its ButtonTag. It then
    ''' makes nRaum the current room, loads its data in mode 3, and disables room and table
    ''' controls. Room 0 leaves the plan empty, because CreateRaum is only called for a non-zero
    ''' room.
    ''' </summary>
    Private Sub RaumTische_auswaehlen(ByVal rNummer As Integer, ByVal nRaum As Integer)
        Dim cRow As DataRow
        Dim bTag As String
        'Hier wird Speicher reserviert für den aktuellen Plan, um die Raumveränderungen vornehmen zu können.
        ButtonDataset_erstellen(rNummer, 1)
        For Each cRow In dtButtonsAuslesen.Rows

            bTag = Trim(CStr(cRow("ButtonTag")))
            RaumTische_loeschen(bTag)

        Next
        AktuelleRaumnummer = nRaum
        ButtonDataset_erstellen(nRaum, 3)
        Raum_disablen()
        Buttons_enablen(False)


        If nRaum = 0 Then
            'nix weitermachen
        Else
            CreateRaum()
        End If

    End Sub
#End Region

#Region "Tischzusammenlegungen auswerten (Backup 3.12.2007)"
    ''' <summary>
    ''' Splits up every table that was merged with table bTag. The partner numbers are collected
    ''' into a list first, so the loop that splits tables and deletes their rows does not iterate
    ''' TischzusammenDT itself. Each merge row's ID is built from both table tags by
    ''' Tischzusammen_IDberechnen before Tischzusammen_loeschen removes it.
    ''' </summary>
    Public Sub TischZugehoerigkeit_auslesen(ByVal sender As System.Object, ByVal bTag As String)

        Dim zusammenTich As String
        Dim tischArray As New ArrayList
        For Each cRow In TischzusammenDT.Rows 'Tisch des mdlGlobals - Dataset
            If bTag = Trim(CStr(cRow("Tischnummer"))) Then
                tischArray.Add(CStr(cRow("Zusammengelegt")))
            End If
        Next


        For Each zusammenTich In tischArray

            Tischzusammenlegen(zusammenTich, 1)
            Dim nID As Integer = Tischzusammen_IDberechnen(bTag, zusammenTich)
            Tischzusammen_loeschen(nID)
        Next

        Buttons_enablen(False)

    End Sub

    'liefert Anzahl der zusammengelegten Tische als Anzahl
    Private Function Anzahlzusammengelegter_Tische(ByVal bTag As String) As Integer

        Dim cRow As DataRow
        For Each cRow In TischzusammenDT.Rows 'Tisch des mdlGlobals - Dataset
            If bTag = Trim(CStr(cRow("Tischnummer"))) Then
                Anzahlzusammengelegter_Tische += 1
            End If
        Next
        Return Anzahlzusammengelegter_Tische

    End Function


#End Region
#Region "Tischidentifizierung liefert Informationen über die TischID"
    ''' <summary>
    ''' Reads TischRund of the first button row with this tag; 1 means round. If no row matches, the
    ''' function ends without a Return and yields False.
    ''' </summary>
    Private Function IstTisch_rund(ByVal bTag As String) As Boolean

        Dim cRow As DataRow
        For Each cRow In dtButtonsAuslesen.Rows 'Tisch des mdlGlobals - Dataset
            If bTag = Trim(CStr(cRow("ButtonTag"))) Then
                If CInt(cRow("TischRund")) = 1 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next


    End Function

    'Berechnet aus Tischnummer und zusammengelegter Tischnummer selectierten Knopf
    Private Function Tischzusammen_IDberechnen(ByVal tNummer As String, ByVal tZusammen As String) As Integer
        ' Both arguments must carry a number after their first seven characters. Example:
        ' "abcdefg12" and "abcdefg5" give 12 and 5, which are joined as text to "125" and returned
        ' as 125. Shorter strings make Substring throw, and a non-numeric remainder makes CInt
        ' throw.
        Dim his, tz As Integer
        Dim len1 As Integer = tNummer.Length
        len1 = len1 - 7

        his = CInt(tNummer.Substring(7, len1))

        Dim len2 As Integer = tZusammen.Length
        len2 = len2 - 7
        tz = CInt(tZusammen.Substring(7, len2))

        Return CInt("" & his & "" & tz & "")

    End Function


#End Region

#Region "Fill ListBoxes"

    ''' <summary>
    ''' Returns each main table number of TischzusammenDT once, read after the room data has been
    ''' loaded in mode 6. Only repeats that follow each other are dropped, so rows A, A, B, A give
    ''' A, B, A. The result relies on rows of one main table being adjacent.
    ''' </summary>
    Private Function ZusammengelegtTische_Haupttisch() As ArrayList
        Dim bTag As String
        Dim cRow As DataRow
        Dim tVorher As String : tVorher = ""
        Dim tischArray As New ArrayList
        ButtonDataset_erstellen(Aktueller_Raum, 6)

        For Each cRow In TischzusammenDT.Rows
            bTag = Trim(CStr(cRow("Tischnummer"))) 'Haupttischnummer

            If tVorher = "" Then
                tischArray.Add(bTag)
                tVorher = bTag
            Else
                If tVorher = bTag Then

                Else
                    tischArray.Add(bTag)
                    tVorher = bTag
                End If
            End If
        Next
        Return tischArray
    End Function


    ''' <summary>
    ''' Converts each Tischnummer of ZimmerzuordnungDT into a button tag through
    ''' Tischnummer_Tagauslesen, one entry per row and in table order, duplicates included.
    ''' </summary>
    Private Function nurZimmerzuordnungen() As ArrayList
        Dim bTag As String
        Dim tnr As Double
        Dim tischArray As New ArrayList

        ButtonDataset_erstellen(0, 12)

        Dim cRow As DataRow
        For Each cRow In ZimmerzuordnungDT.Rows

            ' The cell value is converted to Double implicitly under Option Strict Off; CStr then
            ' turns a whole number such as 12 back into "12" before the tag lookup.
            tnr = cRow("Tischnummer")
            bTag = Tischnummer_Tagauslesen(Trim(CStr(tnr)))

            tischArray.Add(bTag)
        Next
        Return tischArray
    End Function

    ''' <summary>
    ''' Highlights the controls of the active panel whose names appear in the list and hides every
    ''' other control. A listed control's label is reduced to a number that may be a room or table
    ''' number, and z records whether it was resolved as a room assignment. Colours depend on
    ''' Zimmerzuordnungaufheben: PeachPuff with the resolved number as new text when set,
    ''' MediumOrchid without changing text otherwise. Non-button controls only get red text.
    ''' </summary>
    Private Sub Haupttisch_einfaerben(ByVal alI As ArrayList)
        Dim LblAusgabe As String
        Dim gefunden As Boolean = False
        Dim z As Boolean = False

        Dim tnr As Long
        Dim ctrl As Control
        Dim apnl As Panel = aktPanel()

        ButtonDataset_erstellen(0, 13)

        For Each ctrl In apnl.Controls
            gefunden = False

            For Each wert As String In alI
                If ctrl.Name = wert Then

                    LblAusgabe = ctrl.Text

                    ' Only labels with a "/" are cut down. The text between "/" and "-" is kept,
                    ' minus the character just before "-". Example: "T/12 -x" has "/" at 1 and "-"
                    ' at 5, so Substring(2, 2) gives "12". If "-" is missing or too close, the
                    ' label stays whole.
                    If LblAusgabe.IndexOf("/") = -1 Then
                    Else

                        Dim posSchraeg As Integer = LblAusgabe.IndexOf("/")
                        Dim posNr As Integer = LblAusgabe.IndexOf("-")

                        If posSchraeg + 2 >= posNr Then

                        Else
                            LblAusgabe = LblAusgabe.Substring(posSchraeg + 1, posNr - posSchraeg - 2)

                        End If

                    End If

                    ' With an empty label the table designation is read from the control's Tag. It
                    ' counts as a room assignment only when Tischnr_Zimmerauslesen returns a
                    ' non-zero value, and the designation itself becomes the number to show.
                    If LblAusgabe = "" Then
                        LblAusgabe = ButtonTag_Bezeichnungauslesen(Trim(CStr(ctrl.Tag)))

                        If Tischnr_Zimmerauslesen(LblAusgabe) = 0 Then
                            z = False
                        Else
                            z = True
                            tnr = Trim(LblAusgabe)

                        End If

                    Else
                        ' Labels starting with S or Z lose their first three characters, and the
                        ' rest is looked up as a room number to get the table number that will
                        ' replace the text.
                        If LblAusgabe.StartsWith("S") Or LblAusgabe.StartsWith("Z") Then
                            z = True
                            LblAusgabe = LblAusgabe.Substring(3)

                            tnr = Zimmernr_Tischauslesen(LblAusgabe)
                        Else
                            z = False

                        End If


                    End If

                    If Zimmerzuordnungaufheben = True Then

                        If TypeOf ctrl Is Button Then
                            ctrl.BackColor = Color.PeachPuff
                            ctrl.ForeColor = Color.Black
                            If z = True Then
                                ctrl.Text = tnr
                            End If


                        ElseIf TypeOf ctrl Is OvalButton Then
                            Dim Ovbutton As OvalButton
                            Ovbutton = ctrl
                            Ovbutton.StartColor = Color.PeachPuff
                            Ovbutton.EndColor = Color.PeachPuff
                            Ovbutton.ForeColor = Color.Black
                            If z = True Then
                                Ovbutton.text = tnr
                            End If
                        Else
                            ctrl.ForeColor = Color.Red
                            If z = True Then
                                ctrl.Text = tnr
                            End If
                        End If
                    Else

                        If TypeOf ctrl Is Button Then
                            ctrl.BackColor = Color.MediumOrchid
                            ctrl.ForeColor = Color.Black

                        ElseIf TypeOf ctrl Is OvalButton Then
                            Dim Ovbutton As OvalButton
                            Ovbutton = ctrl
                            Ovbutton.StartColor = Color.MediumOrchid
                            Ovbutton.EndColor = Color.MediumOrchid
                            Ovbutton.ForeColor = Color.Black
                        Else
                            ctrl.ForeColor = Color.Red

                        End If
                    End If

                    gefunden = True

                End If
            Next
            ' Controls not named in the list are hidden, so after this call only the listed tables
            ' stay visible on the panel.
            If gefunden = False Then
                ctrl.Visible = False

            End If

        Next

    End Sub

#End Region

#Region "Kommatischsichtbarmachung (Backup bis 14.3.2010)"
    ''' <summary>
    ''' Acts only on controls whose name contains a comma, comparing the part before the first comma
    ''' with Wert. For example, with Wert "A" the controls "A,1" and "A,2" are affected, while "A"
    ''' and "AB,1" are not. Komma_vorhanden is only ever set to True here, so callers must clear it
    ''' beforehand to learn whether any comma table exists.
    ''' </summary>
    Private Sub Kommatische_sichtbar(ByVal Wert As String, ByVal Sichtbar As Boolean)
        'In dieser Prozedure werden die Komma oder Vorkommatische sichtbar oder unsichtbar gemacht
        Dim apnl As Panel = aktPanel()
        Dim ctrl As Control
        Dim Teststr As String

        For Each ctrl In apnl.Controls

            Teststr = ctrl.Name

            Dim position As Integer = Teststr.IndexOf(",", 0)

            If (position = -1) Then

            Else
                Teststr = Teststr.Substring(0, position)

                If Teststr = Wert Then
                    If Sichtbar = True Then
                        ctrl.Visible = True
                        ctrl.BringToFront()
                        Komma_vorhanden = True

                    Else
                        ctrl.Visible = False

                    End If
                End If
            End If

        Next

    End Sub

#End Region

#Region "Tischbearbeitung"

#Region "Kommatische"

#Region "Kommatischunsichtbarmachung (Backup bis 14.3.2010)"
    ''' <summary>
    ''' Hides the open comma-table group, if any, and clears Kommatisch_sichtbar and
    ''' Komma_Tischname, so the next call does nothing.
    ''' </summary>
    Private Sub Kommatische_unsichtbar()


        If Komma_Tischname = "" Then
        Else
            Kommatische_sichtbar(Komma_Tischname, False)
            Kommatisch_sichtbar = False
            Komma_Tischname = ""

        End If


    End Sub

    Public Sub OvalKommatische_unsichtbar()
        Kommatische_unsichtbar()
    End Sub

#End Region

#Region "Kommatischsichtbarmachen (Backup bis 14.3.2010)"
    ''' <summary>
    ''' Toggles comma tables for a clicked table. An open group is kept when the clicked name, cut
    ''' at its first comma, matches it, so clicking "A,1" while "A" is open changes nothing. Any
    ''' other open group is hidden first. When no group is open, those for Bnummer are shown, and
    ''' ExitOvalbutton tells whether any were found. If none were found, Komma_Tischname stays
    ''' empty.
    ''' </summary>
    Public Sub RundeKommatische_sichtbar(ByVal Bnummer As String)
        Dim Tischnummer As String
        Dim position As Integer

        If Komma_Tischname <> "" Then

            'Hiermit wird die Tischnummer aufgeteilt um ggf. die Komma-Nummer des Tisches abzuspalten
            Tischnummer = Bnummer

            position = Tischnummer.IndexOf(",", 0)

            If (position = -1) Then

            Else
                Tischnummer = Tischnummer.Substring(0, position)
            End If

            If Tischnummer = Komma_Tischname Then
            Else
                Kommatische_sichtbar(Komma_Tischname, False)
                Kommatisch_sichtbar = False
                Komma_Tischname = ""

            End If

        End If

        If Kommatisch_sichtbar = False Then

            Komma_vorhanden = False
            Kommatische_sichtbar(Bnummer, True)
            If Komma_vorhanden = True Then
                Kommatisch_sichtbar = True
                Komma_Tischname = Bnummer
                ExitOvalbutton = True

            Else
                ExitOvalbutton = False
            End If

        End If

    End Sub
    ''' <summary>
    ''' Forces the comma tables of bName to be visible, for example after new ones were created. A
    ''' different open group is hidden first, and Komma_Tischname becomes bName even if no comma
    ''' table exists for it. An empty bName leaves nothing shown.
    ''' </summary>
    Public Sub RundeKommatische_anlegen(ByVal bName As String)
        Buttons_enablen(False)
        If bName = Komma_Tischname Then

        Else

            Kommatische_sichtbar(Komma_Tischname, False)

            Kommatisch_sichtbar = False
            Komma_Tischname = bName

        End If

        If Komma_Tischname = "" Then

        Else
            Kommatische_sichtbar(Komma_Tischname, True)
            Kommatisch_sichtbar = True


        End If

    End Sub

#End Region

#End Region

#Region "Buttoneinstellungen zurückstellen"
    ''' <summary>
    ''' Ends every editing mode and returns the form controls to their idle state. Wert is passed on
    ''' to Buttons_enablen. Zimmerzuordnungaufheben is only cleared when Zimmerzuordnung_bleibt is
    ''' False, so a room-assignment removal can stay active across the reset.
    ''' </summary>
    Private Sub Einstellungen_zurueckstellen(ByVal Wert As Boolean)

        buttonVerschieben = False
        Buttons_verschieben = False
        If Wert = True Then
            Buttons_enablen(True)
        Else
            Buttons_enablen(False)
        End If
        Tischzusammenaufheben = False
        If Zimmerzuordnung_bleibt = False Then
            Zimmerzuordnungaufheben = False
        End If
        TeilungsTischnummer = 0

        Buttons_erzeugen = False
        Buttons_veraendern = False
        Tisch_Komma = False

        buttonVeraendern = False

        buttonVerschieben = False
        Buttons_verschieben = False

        lblAnlegen = False
        lblVerschieben = False
        lblLoeschen = False


        'Steuerung Buttonaussehen verändern (Backup bis 14.3.2010)

        Runden_Button_erzeugen = False

        ButtonAussehen = False


        btnVerschieben.Text = "Verschieben"
        rdButtons_bearbeiten(True)

        chkBezeichnung.Checked = False
        chkBezeichnung.Enabled = False
        lstbZimmerzuordnung.Visible = False
        Loeschen = False
        Einfaerben = False

        Einfaerben_beginn = False


        Tischnummer = False
        ZweiFarbenVerwenden = False
        lblZweiteFarbe.BackColor = Control.DefaultBackColor
        lblAktuelleFarbe.BackColor = Control.DefaultBackColor
        lblZweiteFarbe.Enabled = False
        lblAktuelleFarbe.Enabled = False

        Raum_Loeschen = False

        pnlRaum.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        pnlTisch.BackColor = System.Drawing.SystemColors.InactiveCaptionText


        Groupbox1_bearbeiten(False)

        Groupbox2_bearbeiten(False)


        Groupbox3_bearbeiten(False)


        Raumumbenennen = False
        txtLaenge.Text = ""
        txtHoehe.Text = ""
        txtLaenge.Enabled = False
        txtHoehe.Enabled = False

        Winkel = False
        txtWinkel.Text = ""
        txtWinkel.Enabled = False

        txtText.Text = ""
        txtText.Enabled = False

        chkFett.Checked = False
        chkFett.Enabled = False

        chkTextdrehen.Checked = False
        chkTextdrehen.Enabled = False

        chkKursiv.Checked = False
        chkKursiv.Enabled = False

        pbAnlegen = False
        pbLoeschen = False
        pbVeraendern = False
        pbVerschieben = False


        ' Minimum table size and the default size used by clsMaximieren both return to 25.
        buttonMindestWidth = 25
        buttonMindestHeight = 25
        clsMaximieren.Tischlaenge = 25
        clsMaximieren.Tischhoehe = 25

        btnAufheben.ForeColor = Color.Aqua

        Zimmerauf_Tischzuordnen = False
        nurStammgaeste_anzeigen = False


    End Sub

    ''' <summary>
    ''' Same resets as the overload with a Boolean, but Buttons_enablen is not called, so the table
    ''' buttons keep their current enabled state.
    ''' </summary>
    Private Sub Einstellungen_zurueckstellen()

        buttonVerschieben = False
        Buttons_verschieben = False


        Tischzusammenaufheben = False
        If Zimmerzuordnung_bleibt = False Then
            Zimmerzuordnungaufheben = False
        End If
        TeilungsTischnummer = 0
        Buttons_erzeugen = False
        Buttons_veraendern = False
        Tisch_Komma = False

        buttonVeraendern = False

        buttonVerschieben = False
        Buttons_verschieben = False

        lblAnlegen = False
        lblVerschieben = False
        lblLoeschen = False


        'Steuerung Buttonaussehen verändern (Backup bis 14.3.2010)

        lstbZimmerzuordnung.Visible = False
        Runden_Button_erzeugen = False

        ButtonAussehen = False


        btnVerschieben.Text = "Verschieben"
        rdButtons_bearbeiten(True)

        chkBezeichnung.Checked = False
        chkBezeichnung.Enabled = False

        Loeschen = False
        Einfaerben = False

        Einfaerben_beginn = False


        Tischnummer = False
        ZweiFarbenVerwenden = False
        lblZweiteFarbe.BackColor = Control.DefaultBackColor
        lblAktuelleFarbe.BackColor = Control.DefaultBackColor
        lblZweiteFarbe.Enabled = False
        lblAktuelleFarbe.Enabled = False

        Raum_Loeschen = False

        pnlRaum.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        pnlTisch.BackColor = System.Drawing.SystemColors.InactiveCaptionText

        Groupbox1_bearbeiten(False)

        Groupbox2_bearbeiten(False)


        Groupbox3_bearbeiten(False)


        Raumumbenennen = False
        txtLaenge.Text = ""
        txtHoehe.Text = ""
        txtLaenge.Enabled = False
        txtHoehe.Enabled = False

        Winkel = False
        txtWinkel.Text = ""
        txtWinkel.Enabled = False

        txtText.Text = ""
        txtText.Enabled = False

        chkFett.Checked = False
        chkFett.Enabled = False

        chkTextdrehen.Checked = False
        chkTextdrehen.Enabled = False

        chkKursiv.Checked = False
        chkKursiv.Enabled = False

        pbAnlegen = False
        pbLoeschen = False
        pbVeraendern = False
        pbVerschieben = False


        buttonMindestWidth = 25
        buttonMindestHeight = 25
        clsMaximieren.Tischlaenge = 25
        clsMaximieren.Tischhoehe = 25

        btnAufheben.ForeColor = Color.Aqua

        Zimmerauf_Tischzuordnen = False
        nurStammgaeste_anzeigen = False

    End Sub
#End Region

#End Region

#Region "Tischteilungen auswerten"
    ''' <summary>
    ''' Raises the Tischkomma count of the table with this tag by one and saves it, so 3 becomes 4.
    ''' A table already at 9 returns at once, without cancelling or setting Tisch_Komma. If no row
    ''' matches, nothing is saved, but the cancel still runs.
    ''' </summary>
    Public Sub TischTeilungen_auslesen(ByVal bTag As String)
        Dim ctrl As New Object
        Dim _Cancel As New System.EventArgs

        Dim tischkomma As Integer
        For Each cRow In dtButtonsAuslesen.Rows 'Tisch des mdlGlobals - Dataset

            If bTag = Trim(CStr(cRow("ButtonTag"))) Then

                tischkomma = CInt(cRow("Tischkomma"))
                If tischkomma = 9 Then
                    Exit Sub
                End If

                tischkomma += 1

                TischTeilen_Speichern(bTag, tischkomma)


                Exit For
            End If
        Next

        ' The cancel handler is called directly with a placeholder sender and empty EventArgs.
        cmdAbbrechen_Click(ctrl, _Cancel)


        ' Set after the cancel handler has run, so the flag keeps whatever that handler does to
        ' it.
        Tisch_Komma = True


    End Sub
#End Region

#Region "Funktionen für Formular2"


    ''' <summary>
    ''' Leaves table editing and runs the full reset with buttons enabled, after disabling them
    ''' first.
    ''' </summary>
    Public Sub Abbrechen()

        Buttons_enablen(False)
        Einstellungen_zurueckstellen(True)

    End Sub
    ''' <summary>
    ''' Cancels through the form's cancel handler and then returns the assignment buttons and the
    ''' Aufheben button colour to their idle state.
    ''' </summary>
    Public Sub Abbrechen2()
        Dim ctrl As New Object
        Dim _Cancel As New System.EventArgs


        cmdAbbrechen_Click(ctrl, _Cancel)
        btnAufheben.ForeColor = System.Drawing.Color.Aqua
        Zuordnungsbuttons_zurueckstellen()
    End Sub

    Public Sub Abbrechen3()
        Dim ctrl As New Object
        Dim _Cancel As New System.EventArgs


        btnAbbrechen_Click(ctrl, _Cancel)

    End Sub
    ''' <summary>
    ''' Cancels, then rebuilds the room and compares the room button counts before and after. Room
    ''' controls are only disabled when the rebuild changed that count.
    ''' </summary>
    Public Sub Abbrechen4()
        Dim ctrl As New Object
        Dim _Cancel As New System.EventArgs
        Dim Ergebnis1 As Integer
        Dim Ergebnis2 As Integer

        btnAbbrechen_Click(ctrl, _Cancel)
        Ergebnis1 = Raumbuttons_zaehlen()
        Raum_neuaufbauen()

        Ergebnis2 = Raumbuttons_zaehlen()

        If (Ergebnis1 = Ergebnis2) Then
            'nichts machen
        Else
            Zimmer_disablen()
        End If

    End Sub
    ''' <summary>
    ''' Reloads the current room's button data in mode 1, redraws only the table buttons and refills
    ''' the room listbox.
    ''' </summary>
    Public Sub Abbrechen5()

        ButtonDataset_erstellen(Aktueller_Raum, 1)
        nurButtons_neuaufbauen()
        ZimmerListbox_auslesen()

    End Sub

#End Region

#Region "Funktionen für frmZimmerzuordnungLoeschen"
    ''' <summary>
    ''' Removes the room assignment for the given table number, then reloads and redraws the current
    ''' room. Both flags are cleared before the rebuild, so it runs in the normal state.
    ''' </summary>
    Public Sub Abbrechen_nachZuordnungloeschen(ByVal Tinr_statt_Zinr As String)


        Dim ctrl As New Object
        Dim _Cancel As New System.EventArgs


        TischZimmerzugehoerigkeit_loeschen(Tinr_statt_Zinr)
        ButtonDataset_erstellen(Aktueller_Raum, 1)
        Zimmerzuordnungaufheben = False
        Tischzusammen_aufheben = False
        nurButtons_neuaufbauen()
        ZimmerListbox_auslesen()
        Bitmap_sendback()
        btnAufheben.ForeColor = System.Drawing.Color.Aqua
    End Sub
#End Region

#Region "Funktionen für FrmAbbrechen"
    Public Sub Abbrechen_nachzusammenlegen()
        Buttons_enablen(False) 'Tischbearbeitung beenden.
    End Sub
#End Region

#Region "Funktionen für frmZimmerzuordnung"
    ''' <summary>
    ''' Stores the new table-room pair and redraws the room. The listbox is refilled with the
    ''' selected index plus one, so when nothing is selected (index -1) the value 0 is passed.
    ''' </summary>
    Public Sub Zimmerzuordnung_speichern(ByVal tNr As Long, ByVal zNr As Long)

        NeueZimmerzuordnung_speichern(tNr, zNr)
        ButtonDataset_erstellen(Aktueller_Raum, 1)
        nurButtons_neuaufbauen()
        ZimmerListbox_auslesen(lstbZimmerzuordnung.SelectedIndex + 1)
        Bitmap_sendback()

    End Sub
#End Region

#Region "Tischplan verstecken"
    Public Sub Verstecken()
        ' Hides the window without moving or resizing it, as SetWindowPos with SWP_NOSIZE,
        ' SWP_NOMOVE and SWP_HIDEWINDOW (131) does on Windows.
        Me.Hide()
    End Sub
#End Region

#Region "Tischplan schließen"
    ''' <summary>
    ''' Cancels any open edit before the database is saved, and only then closes the form.
    ''' </summary>
    Public Sub Close_Tischplan()
        Dim ctrl As New Object
        Dim _Cancel As New System.EventArgs

        cmdAbbrechen_Click(ctrl, _Cancel)
        Datenbank_sichern()
        Me.Close()

    End Sub
#End Region


End Class
