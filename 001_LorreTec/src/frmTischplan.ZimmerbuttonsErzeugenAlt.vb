Imports System.Data.OleDb 'Für Access 200x
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Security.AccessControl

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form



#Region "Deklaration von Variablen"
#End Region

    Private Sub Zimmerbuttons_erzeugen_alt()
        Dim i As Integer = 1
        Dim alZimmerliste As New ArrayList
        Dim pnlAktuellerZimmerPanel As New Panel
        Dim aktGastliste As ArrayList
        Dim tmpname As String
        Dim tmpGastname As String
        Dim anzahlZeilen As Integer
        Dim aktPanelanzahl_Buttons As Double
        Dim buchIdzuRaum As Integer
        Dim anzahlPanels As Integer
        Dim aktRaumbutton_Top As Integer
        Dim panelName As String
        Dim zimmerName As String
        Dim Textinhalt As String
        Dim Schriftart As String
        Dim Schriftgroesse As Single

        Dim anfang As Boolean = False
        Dim tischID As Double
        Dim tischIDx As Double
        Dim tischIDy As Double

        aktGastliste = New ArrayList

        Zimmerbutton_angelegt = False
        AnzahlZimmer_gesamt = 0
        ButtonDataset_erstellen(0, 8)

        'Anzahl der Zimmer zählen, die noch angelegt werden müssen
        'Hier nur die eingechecktenZimmer nehmen

        If eingecheckteZimmerDT.Rows.Count = 0 Then
        Else

            For Each cRow In eingecheckteZimmerDT.Rows

                tischID = cRow("Zimmernummer")
                If IsDBNull(cRow("Gastname")) Then
                    tmpGastname = ""
                Else
                    tmpGastname = Trim(cRow("Gastname"))
                End If
                ' Room numbers and guest names are added in the same order, and both lists are
                ' later consumed from the front, so each name stays paired with its room.
                alZimmerliste.Add(tischID)
                aktGastliste.Add(tmpGastname)

            Next cRow


            tischID = 0

            'Wie Viele Tische sind zu setzen ?
            anzahlZeilen = alZimmerliste.Count

            If anzahlZeilen = 0 Then
                Exit Sub
            End If

            'Wie viele Panels müssen erstellt werden ?
            aktPanelanzahl_Buttons = CSng(anzahlZeilen / 49)
            ' The panel count is found by looking for the current culture's decimal separator in
            ' the text of the quotient (a comma in the examples here). For example, 50 rooms
            ' give 50/49 ≈ "1,0204", which is 1 + 1 = 2 panels, while 98 rooms give exactly "2",
            ' which is 2 panels.
            tmpname = CStr(aktPanelanzahl_Buttons)
            If tmpname.IndexOf(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) = -1 Then
                'es wird genau für 49 Tische ein Pannel gebraucht
                anzahlPanels = CInt(tmpname)
            Else
                'es wird für mehr als 49 Tische ein Pannel gebraucht
                anzahlPanels = CInt(tmpname.Substring(0, tmpname.IndexOf(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)))
                'Jetzt für die restlichen Tische +1 auf AnzahlPanel gesamt
                anzahlPanels = anzahlPanels + 1

            End If

            'Platzierungswerte holen
            Panel_loeschen()
            alAktPanel.Clear()
            aktRaumbutton_Top = letzterRaumbutton_Top
            AnzahlangelegterZimmer = anzahlPanels

            'Primäre Buttonsuche
            ButtonDataset_erstellen(0, 4)

            'Wie viele Zimmer sind angelegt ?
            anzahlZeilen = dtRaumAuslesen.Rows.Count

            'Es sollen maximal 10 Zimmer angelegt werden.
            If anzahlZeilen + AnzahlangelegterZimmer > 10 Then Exit Sub


            ' This is reached only when the existing rooms plus the new panels come to at most 10.
            ' Otherwise both values stay as reset at the top (False and 0), although the old
            ' panels have already been removed.
            Zimmerbutton_angelegt = True
            ' This holds the number of panels, one room button per panel, not the number of
            ' checked-in rooms.
            AnzahlZimmer_gesamt = anzahlPanels


            For i = 1 To anzahlPanels

                Dim pnlPanelAktiv As New Panel
                Dim zimmerbutton As New Button


                'Anzahl der Tische zählen, die noch angelegt werden müssen
                anzahlZeilen = alZimmerliste.Count

                buchIdzuRaum = 0

                'Start_ID_x als erste ID nehmen. Hier stehen null oder die ersten angelegten Tische
                'wenn das Array kleiner als 50 ist, dann nur den letzten Tisch als ID_ende_x nehmen
                If anzahlZeilen < 50 Then
                    ' Fewer than 50 rooms remaining fill this panel completely, so the first and
                    ' last remaining room are taken as the range.
                    For Each zimmerNr As Double In alZimmerliste
                        If anfang = False Then
                            tischIDx = zimmerNr
                            anfang = True
                        End If
                        tischIDy = zimmerNr
                    Next
                Else
                    'Wenn es mehr als 50 Tische sind, dann starttischid als ersten letzten angelegten Tisch nehmen
                    'Nur mit den folgenden 49 Tischen  fortfahren
                    For Each zimmerNr As Double In alZimmerliste
                        ' With 50 or more rooms left, the range covers only the first 49 rooms.
                        ' The rest go to the next panel.
                        If buchIdzuRaum = 49 Then
                            Exit For
                        End If
                        If anfang = False Then
                            tischIDx = zimmerNr
                            anfang = True
                        End If
                        tischIDy = zimmerNr
                        buchIdzuRaum = buchIdzuRaum + 1
                    Next
                End If

                ' Each room button sits 26 units below the previous one, and the offset is scaled
                ' by FaktorAufloesungY when the button is placed.
                aktRaumbutton_Top = aktRaumbutton_Top + 26


                panelName = "pnlZ" & i & ""
                zimmerName = "zimZ" & i & ""
                Panel_anlegen(pnlPanelAktiv, panelName)
                pnlAktuellerZimmerPanel = pnlPanelAktiv
                alAktPanel.Add(pnlAktuellerZimmerPanel)

                ZimmerRaum_anlegen(zimmerbutton, zimmerName,
                                  aktRaumbutton_Top * FaktorAufloesungY, tischIDx, tischIDy, i, "", "", False)

                'Dann die Buttons in Zimmer anlegen
                If anzahlZeilen < 50 Then
                    Berechnung_der_Zimmerbuttons(pnlAktuellerZimmerPanel.Width, pnlAktuellerZimmerPanel.Height, anzahlZeilen, pnlAktuellerZimmerPanel, False)
                Else
                    Berechnung_der_Zimmerbuttons(pnlAktuellerZimmerPanel.Width, pnlAktuellerZimmerPanel.Height, anzahlZeilen, pnlAktuellerZimmerPanel, True)
                End If

                Dim cButton As Button


                For Each cButton In pnlAktuellerZimmerPanel.Controls
                    ' Only the first remaining room is used (Exit For below), so the panel's
                    ' buttons take rooms in list order.
                    For Each tischID In alZimmerliste
                        cButton.Name = "Zimmer " & tischID & ""
                        cButton.Tag = "" & tischID & ""
                        For Each tmpGastname In aktGastliste
                            Textinhalt = tmpGastname
                            Exit For
                        Next
                        ' This removes the name just used, so the next button gets the next guest.
                        aktGastliste.Remove(tmpGastname)
                        'Text des Zimmers mit dem Namen einfügen.
                        If Textinhalt = "" Then
                            cButton.Text = "" & tischID & ""

                        Else
                            cButton.Text = "" & tischID & "" & Environment.NewLine & "" & Textinhalt & ""
                        End If

                        Dim setButton As Boolean = False

                        'Wenn Tisch belegt, diesen Tisch gelb markieren
                        'Farben unterscheiden sich von Belegte und Bestellte Tische
                        For Each belegterTisch As String In alBelegte_Tische
                            If CStr(tischID) = belegterTisch Then
                                ' Exit For must follow Remove at once, because the ArrayList would
                                ' throw on the next step of the loop after being changed.
                                alBelegte_Tische.Remove(belegterTisch)
                                Exit For
                            End If
                        Next
                        For Each tschID As String In alAllebelegtenTische
                            ' Matching is done on text, so the entries must equal the room number
                            ' as written by CStr, for example "101".
                            If CStr(tischID) = tschID Then
                                'Tisch steht in bestellten tischen
                                setButton = True
                                Exit For
                            End If
                        Next
                        'Schriftfarbe und Hintergrundfarbe neu einfärben
                        If setButton = True Then
                            cButton.ForeColor = Color.Black
                            cButton.BackColor = Color.FromArgb(&HFF, &H80, &H80)

                        Else
                            ' Rooms without an open order get dark red text on light steel blue.
                            ' Open orders use black on light red.
                            cButton.ForeColor = Color.FromArgb(&H44, &H0, &H0)
                            cButton.BackColor = Color.LightSteelBlue
                        End If

                        '--------------------------------------------------------------------------------
                        'neue Schriftgrösse
                        '--------------------------------------------------------------------------------
                        Dim buchID As Integer = pnlAktuellerZimmerPanel.Controls.Count

                        'Je nach Bildschirmauflösung Schriftgrösse anpassen
                        If buchID <= 36 Then
                            Schriftart = "Arial"
                            Schriftgroesse = CInt(10 * FaktorAufloesungX)

                        ElseIf buchID <= 42 Then
                            Schriftart = "Arial"
                            Schriftgroesse = CInt(9 * FaktorAufloesungX)

                        ElseIf buchID <= 49 Then
                            Schriftart = "Arial"
                            Schriftgroesse = CInt(8 * FaktorAufloesungX)
                        Else
                            Schriftart = "Arial"
                            Schriftgroesse = CInt(8 * FaktorAufloesungX)
                        End If
                        '--------------------------------------------------------------------------------
                        cButton.Font = New Font("" & Schriftart & "", Schriftgroesse, FontStyle.Regular)
                        '---------------------------------------------------------------------------------------
                        cButton.AllowDrop = False

                        Exit For
                    Next
                    'Aus der Liste entfernen, damit dieser Tisch vom neu anzulegenden Pannel nicht dargestellt wird
                    alZimmerliste.Remove(tischID)

                Next

                ' Reset so that tischIDx takes the first room of the next panel.
                anfang = False

            Next
        End If

    End Sub

End Class
