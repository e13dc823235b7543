' Builds the panels of occupied-table buttons on the table plan and handles the release of a click
' on one of them. Belegtetischbuttons_erzeugen filters the rows of belegteTischeDT by operator and
' splits the kept tables into panels of at most 49 buttons. For each panel,
' Berechnung_der_Belegtentischbuttons picks a grid and a button size, and
' Belegtetischbuttons_anlegen places empty buttons in that grid. The form fields zButtonWidth and
' zButtonHeight carry the size from the calculation to the placement, so the calculation must run
' first. Back in the caller, each button gets the next remaining table as label, colour and Tag,
' and Belegtertischbutton_MouseUp later reads that Tag to hand the table over.
Option Explicit On
Imports System.Drawing.Printing

Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging


Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

#Region "Globale Variablen"



#End Region


#Region "Private Methoden"

    ''' <summary>
    ''' Collects the occupied tables that the current operator may see into belegtePanels and
    ''' creates the panels paBT0, paBT1 and so on, recording each one in alAktPanel. It then fills
    ''' every button with one table, taking tables from the front of belegtePanels, so panel n shows
    ''' the tables that follow those on panels 1 to n-1.
    ''' </summary>
    Private Sub Belegtetischbuttons_erzeugen()


        Dim Tischnummer_dez As Double
        Dim Te_Belegung_Name As String
        Dim Tischnummer_ganz As String


        Dim Belegte_Tische As Boolean = False


        Dim aktPanel_Belegtentisch As System.Windows.Forms.Panel
        Dim blabel As System.Windows.Forms.Button
        Dim AnzahlBuchstaben As Integer
        Dim zButtonText As String
        Dim anzahlZeilen As Integer
        Dim AnzahlAbschnitte_belegteTiPanel As Integer
        Dim belegtePanels As ArrayList = New ArrayList
        Dim DictionaryKey As String
        Dim StanderdZeilen As Integer
        Dim name_schriftart As String
        Dim groesse_schriftart As Single
        Dim tclDaten_belegteTische As clsTischDaten
        Dim clsT_D As clsTischDaten

        Dim Einschraenkung_zutreffend As Boolean
        Dim faktorDecEK As Double
        Dim UeberTinummer As Boolean

        Dim Einschraenkungstisch_vorhanden As Boolean

        Dim ende_vorerst As Boolean
        Dim AnzahlZeilenAbschnitt_belegteTiPanel As Integer
        If aktueller_Bediener = "ZZ" Then
            Me.chkTiBedG.Visible = True
        Else
            Me.chkTiBedG.Visible = False
        End If
        ' Checkbox visibility and state come from nurEigeneTiVisible and nurEigeneTiChecked. Its
        ' Checked state decides below how tables of operator ZZ are filtered.
        Me.chkTiBedG.Visible = nurEigeneTiVisible
        Me.chkTiBedG.Checked = nurEigeneTiChecked


        Me.btnName.Visible = True
        Belegte_Tische = False
        ' This field ends up holding the number of panel sections, not the number of tables.
        AnzahlBelegtetische_gesamt = 0
        belegtePanels.Clear()
        ButtonDataset_erstellen(0, 14)
        Tische_vernachlaessigt(True)
        If belegteTischeDT.Rows.Count = 0 Then


            Belegte_Tische = False

        Else
            Belegte_Tische = True 'Es sind belegte Tische vorhanden.
        End If

        ' Panel paBT0 is created unconditionally, with True as third argument, before any occupied
        ' table is looked at. Numbered panels start at paBT1.
        aktPanel_Belegtentisch = New System.Windows.Forms.Panel
        DictionaryKey = "paBT0"
        btPanel_anlegen(aktPanel_Belegtentisch, DictionaryKey, True)
        alAktPanel.Add(aktPanel_Belegtentisch)

        aktPanel_Belegtentisch.Visible = True
        aktPanel_Belegtentisch.BringToFront()

        If Belegte_Tische Then
            For Each cRow In belegteTischeDT.Rows
                tclDaten_belegteTische = New clsTischDaten
                ' Tischname is copied only when it is neither DBNull nor blank. A DBNull name
                ' becomes an empty string, while a blank one leaves tina at the value a new
                ' clsTischDaten starts with.
                If Not IsDBNull(cRow.Item("Tischname")) Then
                    If Not String.IsNullOrEmpty(CStr(cRow.Item("Tischname"))) Then
                        If Not CStr(cRow.Item("Tischname")).Trim() = String.Empty Then
                            tclDaten_belegteTische.tina = CStr(cRow.Item("Tischname"))
                        End If
                    End If
                Else
                    tclDaten_belegteTische.tina = [String].Empty
                End If
                ' The stored number is a hundredfold value: 1250 becomes table 12.5 and 1200
                ' becomes 12.
                Tischnummer_dez = CDbl(cRow.Item("Tischnummer"))
                Tischnummer_dez = Tischnummer_dez / 100
                tclDaten_belegteTische.tinr = Tischnummer_dez

                ' Only rows served by the current operator or by operator ZZ pass this test.
                If Trim(CType(cRow.Item("Bediener"), String)) = Trim(aktueller_Bediener) Or Trim(CType(cRow.Item("Bediener"), String)) = "ZZ" Then
                    ' Operator 10 sees its own tables without any further check.
                    If aktueller_Bediener = "10" And Trim(CType(cRow.Item("Bediener"), String)) = aktueller_Bediener Then
                        belegtePanels.Add(tclDaten_belegteTische)
                    ElseIf chkTiBedG.Checked = True And Trim(CType(cRow.Item("Bediener"), String)) = "ZZ" Then
                        Einschraenkung_zutreffend = CheckTisch_Uebungskellner(tclDaten_belegteTische.tinr, cRow)
                        If Uebungskellner = True Then
                            If Einschraenkung_zutreffend = True Then
                                belegtePanels.Add(tclDaten_belegteTische)
                            End If
                        Else
                            If IsDBNull(cRow.Item("Bediener2")) Then
                                belegtePanels.Add(tclDaten_belegteTische)
                            ElseIf Trim(CType(cRow.Item("Bediener2"), String)) = aktueller_Bediener2 Then
                                If aktueller_Bediener <> "10" Then
                                    belegtePanels.Add(tclDaten_belegteTische)
                                End If
                            End If
                        End If
                    Else
                        ' For the remaining matches, Uebungskellner lets the restriction check
                        ' decide. Without it, every operator except 10 gets the table.
                        Einschraenkung_zutreffend = CheckTisch_Uebungskellner(tclDaten_belegteTische.tinr, cRow)
                        If Uebungskellner = True Then
                            If Einschraenkung_zutreffend = True Then
                                belegtePanels.Add(tclDaten_belegteTische)
                            End If
                        ElseIf aktueller_Bediener <> "10" Then
                            belegtePanels.Add(tclDaten_belegteTische)
                        End If
                    End If
                End If
            Next

            Tischnummer_dez = 0
            StanderdZeilen = belegtePanels.Count
            ' The section count is the table count divided by 49, rounded up by cutting the
            ' quotient's text at its decimal separator and adding one when a fraction remains. For
            ' example, 50 tables give 1.0204…, so 1 + 1 = 2 panels; 49 give exactly 1, and 98 give
            ' 2.
            faktorDecEK = CSng(StanderdZeilen / 49)
            Dim strTzdEK As String = CStr(faktorDecEK)

            ' Kultur_Schweiz decides the separator searched for: a point there, a comma otherwise,
            ' matching how the quotient is written as text.
            If Kultur_Schweiz Then

                If strTzdEK.IndexOf(".") = (-1) Then
                    AnzahlAbschnitte_belegteTiPanel = strTzdEK
                Else
                    AnzahlAbschnitte_belegteTiPanel = strTzdEK.Substring(0, strTzdEK.IndexOf("."))
                    AnzahlAbschnitte_belegteTiPanel += 1
                End If
            Else
                If strTzdEK.IndexOf(",") = (-1) Then
                    AnzahlAbschnitte_belegteTiPanel = strTzdEK
                Else
                    AnzahlAbschnitte_belegteTiPanel = strTzdEK.Substring(0, strTzdEK.IndexOf(","))
                    AnzahlAbschnitte_belegteTiPanel += 1
                End If
            End If

        Else
            ' No occupied tables at all means no sections.
            AnzahlAbschnitte_belegteTiPanel = 0
        End If
        AnzahlBelegtetische_gesamt = AnzahlAbschnitte_belegteTiPanel
        ' With no sections, an empty paBT1 is still created and shown, so the plan has a numbered
        ' panel in either case.
        If AnzahlBelegtetische_gesamt = 0 Then
            Dim aktPanel_Belegtentisch_eins As System.Windows.Forms.Panel
            aktPanel_Belegtentisch_eins = New System.Windows.Forms.Panel
            Dim DictionaryKey_1 As String = "paBT1"
            btPanel_anlegen(aktPanel_Belegtentisch_eins, DictionaryKey_1)
            aktPanel_Belegtentisch = aktPanel_Belegtentisch_eins
            alAktPanel.Add(aktPanel_Belegtentisch)
            aktPanel_Belegtentisch.Visible = True
            aktPanel_Belegtentisch.BringToFront()
        Else
            For gz1 As Integer = 1 To AnzahlBelegtetische_gesamt

                Dim aktPanel_Belegtentisch_visible As System.Windows.Forms.Panel
                aktPanel_Belegtentisch_visible = New System.Windows.Forms.Panel
                blabel = New System.Windows.Forms.Button
                AnzahlBuchstaben = 0
                AnzahlZeilenAbschnitt_belegteTiPanel = 0

                ' anzahlZeilen is the count still left in belegtePanels, which shrinks as each
                ' button takes a table. With 60 tables, panel 1 sees 60 and gets a full grid of
                ' 49; panel 2 sees the remaining 11.
                anzahlZeilen = belegtePanels.Count
                If gz1 > AnzahlBelegtetische_gesamt Then
                    Exit Sub
                End If

                ' Each section gets its own panel keyed paBT1, paBT2 and so on, which is created,
                ' recorded in alAktPanel and brought to the front before its buttons are added.
                DictionaryKey = "paBT" & gz1 & ""

                btPanel_anlegen(aktPanel_Belegtentisch_visible, DictionaryKey)
                aktPanel_Belegtentisch = aktPanel_Belegtentisch_visible

                alAktPanel.Add(aktPanel_Belegtentisch)
                aktPanel_Belegtentisch.Visible = True
                aktPanel_Belegtentisch.BringToFront()
                ' 50 or more remaining tables fill a full 7 × 7 grid; fewer get a grid sized to
                ' their count, such as 4 × 3 for the 11 of the example above.
                If anzahlZeilen < 50 Then
                    Berechnung_der_Belegtentischbuttons(aktPanel_Belegtentisch.Width, aktPanel_Belegtentisch.Height, anzahlZeilen, aktPanel_Belegtentisch, False)
                Else
                    Berechnung_der_Belegtentischbuttons(aktPanel_Belegtentisch.Width, aktPanel_Belegtentisch.Height, anzahlZeilen, aktPanel_Belegtentisch, True)
                End If


                ' The buttons made by the grid routine are labelled in order. The inner loop only
                ' takes the first entry of belegtePanels because it ends with Exit For, and that
                ' entry is removed afterwards, so buttons and tables pair up one to one.
                For Each blabel In aktPanel_Belegtentisch.Controls


                    For Each clsT_D In belegtePanels
                        ' Name and Tag carry the table number as text. Belegtertischbutton_MouseUp
                        ' converts the Tag back with CDbl, and this Tag replaces the running index
                        ' the grid routine stored.
                        blabel.Name = "Tischbelegt " & clsT_D.tinr & ""
                        blabel.Tag = "" & clsT_D.tinr & ""
                        Te_Belegung_Name = Trim(clsT_D.tinr)
                        zButtonText = Trim(clsT_D.tinr)
                        ' The number text uses the culture's decimal separator, and a single
                        ' decimal digit is padded. For example, "12,5" (length 4, separator at
                        ' position 2) becomes "12,50", while "12" stays unchanged.
                        If Kultur_Schweiz Then
                            If zButtonText.IndexOf(".") = (-1) Then
                                zButtonText = Trim(clsT_D.tinr)
                            Else
                                If ((zButtonText.Length) - zButtonText.LastIndexOf(".")) = 2 Then
                                    zButtonText = zButtonText.Insert(zButtonText.Length, "0")
                                End If
                            End If

                            ' For numbers with decimals, the lookup key returns to the hundredfold
                            ' form (12.5 → "1250") and UeberTinummer is set. Whole numbers keep
                            ' their plain text, such as "12".
                            If Te_Belegung_Name.IndexOf(".") <> (-1) Then
                                AnzahlZeilenAbschnitt_belegteTiPanel = Te_Belegung_Name.IndexOf(".")
                                Tischnummer_ganz = Te_Belegung_Name.Substring(0, AnzahlZeilenAbschnitt_belegteTiPanel)
                                Te_Belegung_Name = Trim((CDbl(Te_Belegung_Name)) * 100)
                                UeberTinummer = True
                            Else
                                Te_Belegung_Name = Trim(clsT_D.tinr)
                                UeberTinummer = False

                            End If
                        Else
                            If zButtonText.IndexOf(",") = (-1) Then
                                zButtonText = Trim(clsT_D.tinr)
                            Else
                                If ((zButtonText.Length) - zButtonText.LastIndexOf(",")) = 2 Then
                                    zButtonText = zButtonText.Insert(zButtonText.Length, "0")
                                End If
                            End If

                            If Te_Belegung_Name.IndexOf(",") <> (-1) Then
                                AnzahlZeilenAbschnitt_belegteTiPanel = Te_Belegung_Name.IndexOf(",")
                                Tischnummer_ganz = Te_Belegung_Name.Substring(0, AnzahlZeilenAbschnitt_belegteTiPanel)
                                Te_Belegung_Name = Trim((CDbl(Te_Belegung_Name)) * 100)
                                UeberTinummer = True
                            Else
                                Te_Belegung_Name = Trim(clsT_D.tinr)
                                UeberTinummer = False

                            End If
                        End If
                        ' Both branches build the label the same way; they differ only in the key
                        ' passed to Tischnummer_alsGastvorhanden and the extra argument True for
                        ' numbers with decimals.
                        If UeberTinummer = False Then
                            ' When a guest is found, the number is followed on two further lines
                            ' by belegterTischgastname and belegterTischgastname2, read right
                            ' after the lookup. An empty first name leaves only the number.
                            If Tischnummer_alsGastvorhanden(Te_Belegung_Name) = True Then
                                Dim Knamen As String = belegterTischgastname
                                Dim Knamen2 As String = belegterTischgastname2
                                If Knamen = "" Then
                                    blabel.Text = "" & zButtonText & ""
                                Else
                                    blabel.Text = "" & zButtonText & "" & Environment.NewLine & "" & Knamen & "" & Environment.NewLine & "" & Knamen2 & ""
                                End If
                            Else
                                ' Without a guest, a room number is looked up for the table, where
                                ' 0 means no room. A non-zero room number also fetches the
                                ' occupant name into Te_Belegung_Name.
                                ButtonDataset_erstellen(0, 8)
                                Dim z_Nr As Long
                                z_Nr = Tischnr_Zimmerauslesen(clsT_D.tinr)
                                If z_Nr = 0 Then
                                    Einschraenkungstisch_vorhanden = False
                                Else
                                    Einschraenkungstisch_vorhanden = True
                                    Te_Belegung_Name = Tischbelegung_Nameauslesen(z_Nr)
                                End If
                                If Einschraenkungstisch_vorhanden = False Then
                                    ' Without a room, the label shows the number and, when tina is
                                    ' non-empty, " : " followed by the table name.
                                    If clsT_D.tina <> Nothing Or String.IsNullOrEmpty(clsT_D.tina) = False Then
                                        blabel.Text = "" & zButtonText & " : " & clsT_D.tina & ""
                                    Else
                                        blabel.Text = "" & zButtonText & ""
                                    End If

                                Else
                                    ' With a room, the marker XX is used when the name lookup
                                    ' returns keindsvorhanden. Otherwise Zimmernr_istStammgast
                                    ' chooses SG or ZI, and the name goes on a second line, e.g.
                                    ' "12/ZI 105 -" followed by the occupant.
                                    If Te_Belegung_Name = "keindsvorhanden" Then
                                        blabel.Text = "" & zButtonText & "/XX " & z_Nr & " -"
                                    Else
                                        If Zimmernr_istStammgast(z_Nr) = False Then
                                            blabel.Text = "" & zButtonText & "/ZI " & z_Nr & " -" & Environment.NewLine & "" & Te_Belegung_Name & ""
                                        Else
                                            blabel.Text = "" & zButtonText & "/SG " & z_Nr & " -" & Environment.NewLine & "" & Te_Belegung_Name & ""
                                        End If
                                    End If

                                End If
                            End If

                        Else
                            ' Same labelling as above, using the hundredfold key and the flag
                            ' True.
                            If Tischnummer_alsGastvorhanden(Te_Belegung_Name, True) = True Then
                                Dim Knamen As String = belegterTischgastname
                                Dim Knamen2 As String = belegterTischgastname2
                                If Knamen = "" Then
                                    blabel.Text = "" & zButtonText & ""
                                Else
                                    blabel.Text = "" & zButtonText & "" & Environment.NewLine & "" & Knamen & "" & Environment.NewLine & "" & Knamen2 & ""
                                End If
                            Else
                                ButtonDataset_erstellen(0, 8)
                                Dim z_Nr As Long
                                z_Nr = Tischnr_Zimmerauslesen(clsT_D.tinr)
                                If z_Nr = 0 Then
                                    Einschraenkungstisch_vorhanden = False
                                Else
                                    Einschraenkungstisch_vorhanden = True
                                    Te_Belegung_Name = Tischbelegung_Nameauslesen(z_Nr)
                                End If
                                If Einschraenkungstisch_vorhanden = False Then
                                    If clsT_D.tina <> Nothing Or String.IsNullOrEmpty(clsT_D.tina) = False Then
                                        blabel.Text = "" & zButtonText & " : " & clsT_D.tina & ""
                                    Else
                                        blabel.Text = "" & zButtonText & ""
                                    End If

                                Else
                                    If Te_Belegung_Name = "keindsvorhanden" Then
                                        blabel.Text = "" & zButtonText & "/XX " & z_Nr & " -"
                                    Else
                                        If Zimmernr_istStammgast(z_Nr) = False Then
                                            blabel.Text = "" & zButtonText & "/ZI " & z_Nr & " -" & Environment.NewLine & "" & Te_Belegung_Name & ""
                                        Else
                                            blabel.Text = "" & zButtonText & "/SG " & z_Nr & " -" & Environment.NewLine & "" & Te_Belegung_Name & ""
                                        End If
                                    End If

                                End If
                            End If

                        End If


                        ende_vorerst = False
                        ' A table counts as neglected when its number text equals an entry of
                        ' alTische_vernachlaessigt_bt. The comparison is on text, so entries must
                        ' be formatted like Trim(tinr) in the current culture.
                        For Each strTischname_vernachlaesig As String In alTische_vernachlaessigt_bt

                            If Trim(clsT_D.tinr) = strTischname_vernachlaesig Then
                                ende_vorerst = True
                                Exit For
                            Else
                                ende_vorerst = False

                            End If
                        Next

                        ' Neglected tables are shown in magenta and all others in orange-red, both
                        ' with black text.
                        If ende_vorerst = False Then
                            blabel.ForeColor = Color.Black
                            blabel.BackColor = Color.OrangeRed
                        Else
                            blabel.ForeColor = Color.Black
                            blabel.BackColor = Color.Magenta
                        End If


                        ' Font size follows the number of buttons on the panel: up to 36 gives 10,
                        ' up to 42 gives 9, otherwise 8 points. Each is scaled by
                        ' FaktorAufloesungX and rounded with CInt, so 10 × 1.25 = 12.5 becomes 12
                        ' under banker's rounding.
                        Dim anzahlBT_Gz As Integer = aktPanel_Belegtentisch.Controls.Count
                        If anzahlBT_Gz <= 36 Then
                            name_schriftart = "Arial"
                            groesse_schriftart = CInt(10 * FaktorAufloesungX)

                        ElseIf anzahlBT_Gz <= 42 Then
                            name_schriftart = "Arial"
                            groesse_schriftart = CInt(9 * FaktorAufloesungX)

                        ElseIf anzahlBT_Gz <= 49 Then
                            name_schriftart = "Arial"
                            groesse_schriftart = CInt(8 * FaktorAufloesungX)

                        Else
                            name_schriftart = "Arial"
                            groesse_schriftart = CInt(8 * FaktorAufloesungX)
                        End If
                        blabel.Font = New Font("" & name_schriftart & "", groesse_schriftart, FontStyle.Regular)
                        blabel.AllowDrop = False
                        Exit For
                    Next
                    ' Removing the used table is what moves the pairing on to the next button and
                    ' the next panel.
                    belegtePanels.Remove(clsT_D)

                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Chooses rows and columns for the given table count and stores the button size in
    ''' zButtonWidth and zButtonHeight, each being the panel size divided by the column or row
    ''' count. It then has the buttons placed.
    ''' </summary>
    Private Sub Berechnung_der_Belegtentischbuttons(ByVal bBreite As Integer, _
                                                   ByVal bHoehe As Integer, ByVal bAnzahl As Integer, _
                                                   ByVal aktPanel As Panel, ByVal mehrerePanels As Boolean)
        'Der Tischplan soll immer gleich aussehen.
        Dim Spaltenanzahl As Integer
        Dim Zeilenanzahl As Integer
        If mehrerePanels = False Then
            ' One or two tables sit in a single row but keep a third of the panel width, rather
            ' than splitting the width by their count.
            If bAnzahl <= 2 Then
                Zeilenanzahl = 1
                Spaltenanzahl = bAnzahl
                zButtonWidth = CInt(bBreite / 3)
                zButtonHeight = CInt(bHoehe / 3)
            ElseIf bAnzahl <= 4 And bAnzahl >= 3 Then
                Zeilenanzahl = 3
                Spaltenanzahl = 3
                zButtonWidth = CInt(bBreite / 3)
                zButtonHeight = CInt(bHoehe / 3)
            ElseIf bAnzahl <= 6 And bAnzahl >= 5 Then
                Zeilenanzahl = 3
                Spaltenanzahl = 3
                zButtonWidth = CInt(bBreite / 3)
                zButtonHeight = CInt(bHoehe / 3)
            ElseIf bAnzahl <= 9 And bAnzahl >= 7 Then
                Zeilenanzahl = 3
                Spaltenanzahl = 3
                zButtonWidth = CInt(bBreite / 3)
                zButtonHeight = CInt(bHoehe / 3)
            ElseIf bAnzahl <= 12 And bAnzahl >= 10 Then
                Zeilenanzahl = 4
                Spaltenanzahl = 3
                zButtonWidth = CInt(bBreite / 3)
                zButtonHeight = CInt(bHoehe / 4)
            ElseIf bAnzahl <= 16 And bAnzahl >= 13 Then
                Zeilenanzahl = 4
                Spaltenanzahl = 4
                zButtonWidth = CInt(bBreite / 4)
                zButtonHeight = CInt(bHoehe / 4)
            ElseIf bAnzahl <= 20 And bAnzahl >= 17 Then
                Zeilenanzahl = 5
                Spaltenanzahl = 4
                zButtonWidth = CInt(bBreite / 4)
                zButtonHeight = CInt(bHoehe / 5)
            ElseIf bAnzahl <= 25 And bAnzahl >= 21 Then
                Zeilenanzahl = 5
                Spaltenanzahl = 5
                zButtonWidth = CInt(bBreite / 5)
                zButtonHeight = CInt(bHoehe / 5)
            ElseIf bAnzahl <= 30 And bAnzahl >= 26 Then
                Zeilenanzahl = 6
                Spaltenanzahl = 5
                zButtonWidth = CInt(bBreite / 5)
                zButtonHeight = CInt(bHoehe / 6)
            ElseIf bAnzahl <= 36 And bAnzahl >= 31 Then
                Zeilenanzahl = 6
                Spaltenanzahl = 6
                zButtonWidth = CInt(bBreite / 6)
                zButtonHeight = CInt(bHoehe / 6)
            ElseIf bAnzahl <= 42 And bAnzahl >= 37 Then
                Zeilenanzahl = 7
                Spaltenanzahl = 6
                zButtonWidth = CInt(bBreite / 6)
                zButtonHeight = CInt(bHoehe / 7)
            ElseIf bAnzahl <= 49 And bAnzahl >= 43 Then
                Zeilenanzahl = 7
                Spaltenanzahl = 7
                zButtonWidth = CInt(bBreite / 7)
                zButtonHeight = CInt(bHoehe / 7)
            End If
        Else
            ' A full panel is 7 × 7, giving 49 buttons, which matches the divisor 49 used for the
            ' section count.
            Zeilenanzahl = 7
            Spaltenanzahl = 7
            zButtonWidth = CInt(bBreite / 7)
            zButtonHeight = CInt(bHoehe / 7)
        End If
        Dim Abstand As Integer = 0 'Abstand zwischen den einzelnen Buttons

        ' Belegtetischbuttons_anlegen reads zButtonWidth and zButtonHeight, so it has to run after
        ' they are set above.
        Belegtetischbuttons_anlegen(bAnzahl, Abstand, Zeilenanzahl, Spaltenanzahl, aktPanel)


    End Sub

    ''' <summary>
    ''' Creates up to Anzahl buttons row by row in a Zeile × Spalte grid, numbers them 1, 2, 3 and
    ''' so on in Tag, and wires both mouse handlers. It stops as soon as the running number exceeds
    ''' Anzahl, leaving a partly filled last row short.
    ''' </summary>
    Private Sub Belegtetischbuttons_anlegen(ByVal Anzahl As Integer, _
                                     ByVal Abstand As Integer, ByVal Zeile As Integer, ByVal Spalte As Integer, _
                                     ByVal aktPanel As Panel)
        Dim top_lefthoehe_alt As Integer
        Dim left_alt As Integer

        Dim spalten_laueferMaximum As Integer
        Dim top_lefthoehe As Integer
        Dim Differenz As Integer
        Dim mBButton As System.Windows.Forms.Button
        Dim mBButtonaktPanel As System.Windows.Forms.Button
        top_lefthoehe = 0
        ' The running number spalten_laueferMaximum carries over between rows: after the first
        ' row's loop it holds Spalte + 1, and each later row continues from there up to Spalte ×
        ' (row + 1).
        For top_lefthoehe = 0 To (Zeile - 1)
            If top_lefthoehe = 0 Then

                For spalten_laueferMaximum = 1 To Spalte
                    If spalten_laueferMaximum > Anzahl Then Exit Sub

                    mBButton = New System.Windows.Forms.Button
                    ' Berechnen der Button left.
                    mBButton.Width = zButtonWidth
                    mBButton.Height = zButtonHeight
                    ' First-row positions follow directly from the column: with width 100, the
                    ' third button lands at Left 200.
                    mBButton.Left = mBButton.Width * (spalten_laueferMaximum - 1) + Abstand * (spalten_laueferMaximum - 1)
                    mBButton.Top = 0
                    mBButton.Tag = spalten_laueferMaximum


                    AddHandler mBButton.MouseDown, AddressOf ZButton_MouseDown
                    AddHandler mBButton.MouseUp, AddressOf Belegtertischbutton_MouseUp

                    aktPanel.Controls.Add(mBButton)

                Next
            Else
                ' Example with Spalte 3: row 1 covers numbers 4 to 6, and row 2 covers 7 to 9.
                For spalten_laueferMaximum = spalten_laueferMaximum To (Spalte * (top_lefthoehe + 1))

                    If spalten_laueferMaximum > Anzahl Then Exit Sub

                    mBButtonaktPanel = New System.Windows.Forms.Button


                    ' Berechnung der Button left.
                    Differenz = (spalten_laueferMaximum - Spalte * top_lefthoehe - top_lefthoehe + 1 * top_lefthoehe)
                    If Differenz = 0 Then
                        mBButtonaktPanel.Width = zButtonWidth
                        mBButtonaktPanel.Height = zButtonHeight
                        mBButtonaktPanel.Left = 0
                        left_alt = 0
                        top_lefthoehe_alt = 1
                        mBButtonaktPanel.Tag = spalten_laueferMaximum
                    Else

                        mBButtonaktPanel.Width = zButtonWidth
                        mBButtonaktPanel.Height = zButtonHeight
                        ' In later rows each button starts where the previous one ended. left_alt
                        ' is 0 for the first button (Left 0) and afterwards the right edge of the
                        ' last placed button. With the gap of 0 passed in, the Abstand term adds
                        ' nothing.
                        mBButtonaktPanel.Left = left_alt + Abstand * top_lefthoehe_alt
                        If left_alt = 0 Then
                            left_alt = mBButtonaktPanel.Width
                        Else
                            left_alt = mBButtonaktPanel.Left + mBButtonaktPanel.Width
                        End If
                        top_lefthoehe_alt += 1
                        mBButtonaktPanel.Tag = spalten_laueferMaximum
                    End If


                    ' Berechnen der Button top.
                    mBButtonaktPanel.Top = zButtonHeight * top_lefthoehe + Abstand * top_lefthoehe


                    AddHandler mBButtonaktPanel.MouseDown, AddressOf ZButton_MouseDown
                    AddHandler mBButtonaktPanel.MouseUp, AddressOf Belegtertischbutton_MouseUp
                    aktPanel.Controls.Add(mBButtonaktPanel)


                Next

            End If
            ' Resetting left_alt makes the next row start again at the left edge.
            left_alt = 0
            top_lefthoehe_alt = 1


        Next

    End Sub

    ''' <summary>
    ''' Runs when a plan button is released. It reads the table number from the Tag and rejects
    ''' numbers of 10000000 or more with a message; otherwise it saves, hands the table over and
    ''' closes the form.
    ''' </summary>
    Private Sub Belegtertischbutton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim nTiButtonAufAllenTischplan As Button
        nTiButtonAufAllenTischplan = CType(sender, Button)
        ' CDbl parses the Tag text in the current culture, the same one that wrote it, so "12,5"
        ' yields 12.5.
        Dim zieltischnummer As Double = CDbl(nTiButtonAufAllenTischplan.Tag)
        Dim die_Leergutrueckgabe As Boolean
        die_Leergutrueckgabe = False


        ' Numbers here are already divided by 100, so this limit equals a stored Tischnummer of
        ' 1000000000.
        If zieltischnummer >= 10000000 Then
            Dim fResMessBox As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1503), clsTransTischplan.clsTrans.TransText(1058).Trim(), 4, 1)
            fResMessBox.ShowDialog()
            ' The colours are restored to origBackColor and origForecolor in both branches.
            nTiButtonAufAllenTischplan.BackColor = origBackColor
            nTiButtonAufAllenTischplan.ForeColor = origForecolor
        Else
            ' The save runs before the number is handed over. Afterwards cmdAbbrechen_Click is
            ' called with this event's arguments, and the form closes whatever mitKellnerschloss
            ' is set to.
            Call Datenbank_sichern()
            Call Tischnummer_uebergeben(zieltischnummer)
            Dim strAssMitKBlassen As String = Trim(CStr(zieltischnummer))
            Call cmdAbbrechen_Click(sender, e)

            nTiButtonAufAllenTischplan.BackColor = origBackColor
            nTiButtonAufAllenTischplan.ForeColor = origForecolor
            If mitKellnerschloss Then
                Me.Close()
            Else
                Me.Close()
            End If
        End If

    End Sub


#End Region
End Class
