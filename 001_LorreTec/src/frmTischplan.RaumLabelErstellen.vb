' Builds the floor-plan form's dynamic controls from data tables: room buttons from
' dtRaumAuslesen, text labels from LabelDT and pictures from bmpDT. Stored positions, sizes and
' font sizes are multiplied by FaktorAufloesungX or FaktorAufloesungY, so both factors must be set
' before any of these methods runs. Room buttons go straight onto the form in a two-column grid.
' Each is named "Raum" plus its room number, carries that number in Tag and uses the shared
' Raum_MouseDown handler. The Boolean overload of CreateRaum first removes the existing room
' buttons, so it can be called again to rebuild them. Labels and pictures go into a panel and get
' the shared Label_ or Bitmap_ mouse handlers, and CreateRaum and CreateRaumSpezial record the
' room area's vertical extent in letzterRaumbutton_Top.
Imports System.Data.SqlClient
Imports System.Globalization.CultureInfo

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Workaround"

    ''' <summary>
    ''' Builds one button per row of dtRaumAuslesen in two columns: odd-numbered rows go left,
    ''' even-numbered rows go right beside the previous one, and each new pair starts below the
    ''' previous right-hand button. It only adds to Me.Controls; the Boolean overload is the variant
    ''' that clears old room buttons first.
    ''' </summary>
    Private Sub CreateRaum() 'Raum beim Start anlegen
        Dim RaumNummer, ButtonX, ButtonY, ButtonW, ButtonH As Integer
        ' topDown starts at 10 and grows by topDownRaum per button; it only feeds
        ' letzterRaumbutton_Top at the end, not the button positions.
        Dim topDown As Integer = 10
        Dim RaumSpalte As Integer
        Dim iZeilenanzahl As Integer = 1
        Dim iZeilen As Integer
        Dim RaumBez As String
        Dim x, y, RaumFarbe As Integer
        Dim SchriftGroesse As Single
        '... Raumschriftart
        Dim RaumSchriftart As String
        Dim iSchriftfarbe As Integer
        ' Abstand holds the bottom edge the next pair is placed under; it starts at 10 and is
        ' replaced after each right-hand button by that button's Top plus Height.
        Dim Abstand As Integer = 10
        Raumbutton_angelegt = False
        ' ButtonW is the unscaled left offset of the grid and ButtonH the unscaled button width;
        ' at factor 1.25 the left column starts at x 638 (637.5 rounded to even by CType) and
        ' buttons are 69 wide.
        ButtonW = 510
        ButtonH = 55

        For Each cRow In dtRaumAuslesen.Rows
            Dim newButton As Button = New Button
            ' Worked example with factor 1 and a scaled button height of 40: row 1 lands at (510,
            ' 11), row 2 at (566, 11); Abstand becomes 51, so rows 3 and 4 land at y 52, and
            ' Abstand then becomes 92.
            If iZeilenanzahl Mod 2 <> 0 Then
                x = CType(ButtonW * FaktorAufloesungX, Integer)
                If iZeilenanzahl = 1 Then
                    ' Only the first pair scales the top margin; later rows use Abstand unscaled
                    ' because it already holds a real pixel position read from a button.
                    y = CType(Abstand * FaktorAufloesungY, Integer) + 1
                Else
                    y = Abstand + 1
                End If
            Else
                RaumSpalte = topDown - topDownRaum
                ' The right column starts one pixel past the left column's right edge, that is the
                ' left offset plus the button width plus 1.
                x = CType(ButtonW * FaktorAufloesungX, Integer) + CType(ButtonH * FaktorAufloesungX, Integer) + 1
                If iZeilenanzahl = 2 Then
                    y = CType(Abstand * FaktorAufloesungY, Integer) + 1
                Else
                    y = Abstand + 1
                End If
            End If
            ButtonX = CType(ButtonH * FaktorAufloesungX, Integer)
            ButtonY = CType(buttonHeightRaum * FaktorAufloesungY, Integer)
            RaumBez = Trim(cRow("RaumBezeichnung"))

            ' A RaumNummer that is not numeric makes CType throw, which stops the loop with the
            ' buttons created so far already on the form.
            RaumNummer = CType(Trim(cRow("RaumNummer")), Integer)
            ' RaumFarbe and SchriftFarbe are stored as ARGB integers and passed unchanged to
            ' Color.FromArgb.
            RaumFarbe = cRow("RaumFarbe")
            iSchriftfarbe = cRow("SchriftFarbe")
            newButton.SetBounds(x, y, ButtonX, ButtonY)
            newButton.Text = RaumBez

            ' Names with a hyphen are broken after their last hyphen to fit the narrow button,
            ' e.g. "Saal-Nord" becomes "Saal-" and "Nord" on two lines; a name that already
            ' contains a line break keeps its own layout.
            If RaumBez.Contains("-") Then
                If RaumBez.Contains(Environment.NewLine) Then
                Else
                    Dim iPos As Integer = RaumBez.LastIndexOf("-")
                    Dim zeile1 As String = RaumBez.Substring(0, iPos + 1)
                    Dim zeile2 As String = RaumBez.Substring(iPos + 1)
                    newButton.Text = zeile1 + Environment.NewLine + zeile2
                End If
            End If

            newButton.Tag = RaumNummer
            newButton.BackColor = Color.FromArgb(RaumFarbe)
            newButton.ForeColor = Color.FromArgb(iSchriftfarbe)
            RaumSchriftart = Trim(cRow("RaumSchriftart"))
            ' Font size is the stored size times FaktorAufloesungX kept as a Single, so 10 at
            ' factor 1.25 gives 12.5 points.
            SchriftGroesse = CType((CType(cRow("SchriftGroesse"), Single)) * FaktorAufloesungX, Single)
            newButton.Font = New System.Drawing.Font("" & RaumSchriftart & "", SchriftGroesse, FontStyle.Regular)
            ' The "Raum" prefix is what the Boolean overload of CreateRaum matches when it removes
            ' room buttons again.
            newButton.Name = "Raum" & RaumNummer & ""
            newButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            AddHandler newButton.MouseDown, AddressOf Raum_MouseDown
            Me.Controls.Add(newButton)
            ' Only after the right-hand button of a pair does the next row move down, so both
            ' buttons of a pair share one y.
            If iZeilenanzahl Mod 2 = 0 Then
                Abstand = newButton.Top + newButton.Height
            End If
            Raumbutton_angelegt = True
            topDown += topDownRaum
            iZeilenanzahl += 1
        Next

        ' letzterRaumbutton_Top comes from the counter, not from the buttons: 10 plus topDownRaum
        ' per created button, scaled by FaktorAufloesungY.
        y = CType(topDown * FaktorAufloesungY, Integer)
        letzterRaumbutton_Top = y

    End Sub

    ''' <summary>
    ''' Rebuilds the room buttons: removes every button whose name starts with "Raum", then lays out
    ''' dtRaumAuslesen again in the same two-column grid as the parameterless CreateRaum. It leaves
    ''' Raumbutton_angelegt and letzterRaumbutton_Top as they are.
    ''' </summary>
    Private Sub CreateRaum(ByVal Wert As Boolean) 'Raum anlegen
        Dim ButtonW, ButtonX, ButtonY, TischNummer As Integer
        Dim ButtonBreite As Integer
        Dim topDown As Integer = 10
        Dim RaumSpalte As Integer
        Dim alButtonliste As New ArrayList
        Dim iZaehler As Integer = 0
        Dim iRaumNummer As Integer = 1
        Dim iZeilenanzahl As Integer = 1
        Dim obererRand As Integer = 10
        Dim RaumBez As String
        Dim x, y, RaumFarbe As Integer
        Dim SchriftGroesse As Single
        '... Raumschriftart
        Dim RaumSchriftart As String
        Dim iSchriftfarbe As Integer
        Dim controlname As String


        'löschen start
        For Each ctl As Control In Me.Controls
            If TypeOf ctl Is Button Then
                ' Every Button on the form needs a name of at least four characters here, since
                ' Substring(0, 4) throws on a shorter name.
                controlname = ctl.Name.Substring(0, 4)
                '... Werden die Ausgewählten Räume geladen speichere alle Rämume in ein Array
                If controlname = "Raum" Then
                    ' Buttons are only collected here and removed in a second loop, because
                    ' removing from Me.Controls while For Each walks it would change the
                    ' collection during enumeration.
                    alButtonliste.Add(ctl)
                End If
            End If
        Next

        ' Anzahl keeps how many room buttons existed before the rebuild, to be compared at the end
        ' with the number created now.
        Dim Anzahl As Integer = alButtonliste.Count
        'alle Räume löschen
        For Each ctl As Control In alButtonliste
            Me.Controls.Remove(ctl)
            ' The handler is detached and the button disposed so each removed button releases its
            ' window handle instead of staying referenced by the event.
            RemoveHandler ctl.MouseDown, AddressOf Raum_MouseDown
            ctl.Dispose()
        Next

        'löschen end

        ButtonW = 510
        ' ButtonX plays the role ButtonH has in CreateRaum: the unscaled button width of 55.
        ButtonX = 55
        For Each cRow In dtRaumAuslesen.Rows
            Dim newButton As Button = New Button
            iZaehler += 1

            If iZeilenanzahl Mod 2 <> 0 Then
                x = CType(ButtonW * FaktorAufloesungX, Integer)
                If iZeilenanzahl = 1 Then
                    y = CType(obererRand * FaktorAufloesungY, Integer) + 1
                Else
                    y = obererRand + 1
                End If

            Else
                RaumSpalte = topDown - topDownRaum
                x = CType(ButtonW * FaktorAufloesungX, Integer) + CType(ButtonX * FaktorAufloesungX, Integer) + 1
                If iZeilenanzahl = 2 Then
                    y = CType(obererRand * FaktorAufloesungY, Integer) + 1
                Else
                    y = obererRand + 1
                End If
            End If

            ButtonBreite = CType(ButtonX * FaktorAufloesungX, Integer)
            ButtonY = CType(buttonHeightRaum * FaktorAufloesungY, Integer)
            RaumBez = Trim(cRow("RaumBezeichnung"))
            TischNummer = CType(Trim(cRow("RaumNummer")), Integer)
            ' iRaumNummer ends as the RaumNummer of the last row processed and stays 1 when the
            ' table has no rows.
            iRaumNummer = TischNummer
            RaumFarbe = cRow("RaumFarbe")
            iSchriftfarbe = cRow("SchriftFarbe")
            newButton.SetBounds(x, y, ButtonBreite, ButtonY)
            newButton.Text = RaumBez

            If RaumBez.Contains("-") Then
                If RaumBez.Contains(Environment.NewLine) Then
                Else
                    Dim iPos As Integer = RaumBez.LastIndexOf("-")
                    Dim zeile1 As String = RaumBez.Substring(0, iPos + 1)
                    Dim zeile2 As String = RaumBez.Substring(iPos + 1)
                    newButton.Text = zeile1 + Environment.NewLine + zeile2
                End If
            End If

            newButton.Tag = TischNummer
            newButton.BackColor = Color.FromArgb(RaumFarbe)
            newButton.ForeColor = Color.FromArgb(iSchriftfarbe)
            RaumSchriftart = Trim(cRow("RaumSchriftart"))
            SchriftGroesse = CType((CType(cRow("SchriftGroesse"), Single)) * FaktorAufloesungX, Single)
            newButton.Font = New System.Drawing.Font("" & RaumSchriftart & "", SchriftGroesse, FontStyle.Regular)
            newButton.Name = "Raum" & TischNummer & ""
            newButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            AddHandler newButton.MouseDown, AddressOf Raum_MouseDown
            Me.Controls.Add(newButton)

            If iZeilenanzahl Mod 2 = 0 Then
                ' As in CreateRaum, the next pair is placed just under the bottom edge of this
                ' right-hand button.
                obererRand = newButton.Top + newButton.Height
            End If
            topDown += topDownRaum
            iZeilenanzahl += 1
        Next


        ' When the table now yields fewer rooms than there were buttons before, Erster_Panel
        ' becomes the last room number laid out, e.g. 5 old buttons and rows ending with
        ' RaumNummer 4 give 4; with equal or more rooms it is left unchanged.
        If Anzahl > iZaehler Then
            Erster_Panel = iRaumNummer
        End If

    End Sub

    ''' <summary>
    ''' Builds room buttons like CreateRaum, but when alAusgewaehlteTische holds entries it shows
    ''' only rows whose RaumIndex is in that list and places them by the topDown counter instead of
    ''' by the previous button's bottom edge.
    ''' </summary>
    Private Sub CreateRaumSpezial() 'Raum anlegen
        Dim TischNummer, ButtonX, ButtonY, ButtonW As Integer
        Dim ButtonBreite As Integer
        Dim topDown As Integer = 10
        Dim RaumSpalte As Integer
        Dim iZeilenanzahl As Integer = 1
        Dim iZeilen As Integer
        Dim RaumBez As String
        Dim x, y, RaumFarbe As Integer
        Dim SchriftGroesse As Single
        '... Raumschriftart
        Dim RaumSchriftart As String
        Dim iSchriftfarbe As Integer
        Dim ausgewaehlterTisch As Integer
        Dim Abstand As Integer = 10
        Raumbutton_angelegt = False
        'wie im Raumverzeichnis
        ButtonW = 510
        ButtonX = 55

        ' With an empty selection every row is shown; unlike CreateRaum the first margin is not
        ' scaled, so the first pair always starts at y 11.
        If alAusgewaehlteTische.Count = 0 Then
            For Each cRow In dtRaumAuslesen.Rows
                Dim newButton As Button = New Button
                If iZeilenanzahl Mod 2 <> 0 Then
                    x = CType(ButtonW * FaktorAufloesungX, Integer)
                    y = Abstand + 1
                Else
                    RaumSpalte = topDown - topDownRaum
                    x = CType(ButtonW * FaktorAufloesungX, Integer) + CType(ButtonX * FaktorAufloesungX, Integer) + 1
                    y = Abstand + 1
                End If
                ButtonBreite = CType(ButtonX * FaktorAufloesungX, Integer)
                ButtonY = CType(buttonHeightRaum * FaktorAufloesungY, Integer)
                RaumBez = Trim(cRow("RaumBezeichnung"))

                TischNummer = CType(Trim(cRow("RaumNummer")), Integer)
                RaumFarbe = cRow("RaumFarbe")
                iSchriftfarbe = cRow("SchriftFarbe")
                newButton.SetBounds(x, y, ButtonBreite, ButtonY)
                newButton.Text = RaumBez

                If RaumBez.Contains("-") Then
                    If RaumBez.Contains(Environment.NewLine) Then
                    Else
                        Dim iPos As Integer = RaumBez.LastIndexOf("-")
                        Dim zeile1 As String = RaumBez.Substring(0, iPos + 1)
                        Dim zeile2 As String = RaumBez.Substring(iPos + 1)
                        newButton.Text = zeile1 + Environment.NewLine + zeile2
                    End If
                End If

                newButton.Tag = TischNummer
                newButton.BackColor = Color.FromArgb(RaumFarbe)
                newButton.ForeColor = Color.FromArgb(iSchriftfarbe)
                RaumSchriftart = Trim(cRow("RaumSchriftart"))
                SchriftGroesse = CType((CType(cRow("SchriftGroesse"), Single)) * FaktorAufloesungX, Single)
                newButton.Font = New System.Drawing.Font("" & RaumSchriftart & "", SchriftGroesse, FontStyle.Regular)
                newButton.Name = "Raum" & TischNummer & ""
                newButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
                AddHandler newButton.MouseDown, AddressOf Raum_MouseDown
                Me.Controls.Add(newButton)
                If iZeilenanzahl Mod 2 = 0 Then
                    Abstand = newButton.Top + newButton.Height
                End If
                Raumbutton_angelegt = True
                topDown += topDownRaum
                iZeilenanzahl += 1
            Next
        Else
            For Each cRow In dtRaumAuslesen.Rows
                Dim newButton As Button = New Button
                ' Position is computed before the row is matched against the selection, from
                ' counters that advance only on a match, so skipped rows leave no gap.
                If iZeilenanzahl Mod 2 <> 0 Then
                    x = CType(ButtonW * FaktorAufloesungX, Integer)
                    y = CType(topDown * FaktorAufloesungY, Integer)
                Else
                    ' The right-hand button uses topDown minus one step, the y of the left-hand
                    ' button just placed; with topDownRaum 50 and factor 1 the first pair sits at
                    ' y 10 and the next at 110, since topDown advances once per button.
                    RaumSpalte = topDown - topDownRaum
                    x = CType(ButtonW * FaktorAufloesungX, Integer) + CType(ButtonX * FaktorAufloesungX, Integer) + 1
                    y = CType(RaumSpalte * FaktorAufloesungY, Integer)
                End If
                ButtonBreite = CType(ButtonX * FaktorAufloesungX, Integer)
                ButtonY = CType(buttonHeightRaum * FaktorAufloesungY, Integer)
                RaumBez = Trim(cRow("RaumBezeichnung"))
                ' A RaumNummer or RaumIndex that is not numeric makes CType throw, also for rows
                ' that would not be selected.
                TischNummer = CType(Trim(cRow("RaumNummer")), Integer)

                For Each ausgewaehlterTisch In alAusgewaehlteTische

                    ' Each selected entry is compared with this row's RaumIndex; a row matching no
                    ' entry gets a button object that is never configured or added to the form.
                    If CType(Trim(cRow("RaumIndex")), Integer) = ausgewaehlterTisch Then
                        RaumFarbe = cRow("RaumFarbe")
                        iSchriftfarbe = cRow("SchriftFarbe")
                        ' Unlike the unfiltered branch, selected names are not split at a hyphen.
                        newButton.SetBounds(x, y, ButtonBreite, ButtonY)
                        newButton.Text = RaumBez
                        newButton.Tag = TischNummer
                        newButton.BackColor = Color.FromArgb(RaumFarbe)
                        newButton.ForeColor = Color.FromArgb(iSchriftfarbe)
                        RaumSchriftart = Trim(cRow("RaumSchriftart"))
                        SchriftGroesse = CType((CType(cRow("SchriftGroesse"), Single)) * FaktorAufloesungX, Single)
                        newButton.Font = New System.Drawing.Font("" & RaumSchriftart & "", SchriftGroesse, FontStyle.Regular)
                        newButton.Name = "Raum" & TischNummer & ""
                        newButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
                        AddHandler newButton.MouseDown, AddressOf Raum_MouseDown
                        Me.Controls.Add(newButton)
                        Raumbutton_angelegt = True
                        topDown += topDownRaum
                        iZeilenanzahl += 1
                    End If
                Next
            Next
        End If


        ' An even counter here means an odd number of buttons were placed, the last alone in the
        ' left column, so one more step is added; three buttons give 10 plus four steps.
        If iZeilenanzahl Mod 2 = 0 Then
            topDown += topDownRaum
        End If
        ' letzterRaumbutton_Top is that counter scaled by FaktorAufloesungY.
        y = CType(topDown * FaktorAufloesungY, Integer)
        letzterRaumbutton_Top = y

    End Sub

    ''' <summary>
    ''' Adds one label per LabelDT row to the panel returned by aktPanel; CreateLabel(pnl) does the
    ''' same for a panel passed in.
    ''' </summary>
    Private Sub CreateLabel()
        Dim pnl As Panel = aktPanel()

        ''' Variablen definieren
        Dim Hoehe As Integer
        Dim Breite As Integer
        Dim Bezeichnung As String
        Dim hoeheOL As Integer
        Dim breiteOL As Integer
        Dim LabelTop As Integer
        Dim LabelLeft As Integer

        Dim newLabel As Label

        ''' Die Controls erzeugen
        Dim Fett As Integer
        Dim Kursiv As Integer
        Dim LabelTag As String

        For Each cRow In LabelDT.Rows

            newLabel = New Label

            ' ButtonX, ButtonY, SizeW and SizeH are stored unscaled and multiplied here; CType
            ' rounds half to even, so 15 at factor 1.5 gives 22.
            LabelLeft = CType(cRow("ButtonX"), Integer)
            LabelLeft = CType(LabelLeft * FaktorAufloesungX, Integer)

            LabelTop = CType(cRow("ButtonY"), Integer)
            LabelTop = CType(LabelTop * FaktorAufloesungY, Integer)

            Breite = CType(cRow("SizeW"), Integer)
            Breite = CType(Breite * FaktorAufloesungX, Integer)

            Hoehe = CType(cRow("SizeH"), Integer)
            Hoehe = CType(Hoehe * FaktorAufloesungY, Integer)

            Bezeichnung = Trim(CType(cRow("Bezeichnung"), String))
            ' Labelkursiv and Labelfett count as set only when exactly 1; any other number means
            ' off.
            Kursiv = CType(cRow("Labelkursiv"), Integer)
            Fett = CType(cRow("Labelfett"), Integer)
            LabelTag = CType(cRow("LabelTag"), String)

            newLabel.SetBounds(LabelLeft, LabelTop, Breite, Hoehe)

            ' AutoSize is switched on after SetBounds, so the size just taken from SizeW and SizeH
            ' can be replaced by one that fits the text.
            newLabel.AutoSize = True
            newLabel.Text = Bezeichnung
            newLabel.Tag = LabelTag
            newLabel.Name = LabelTag
            newLabel.BackColor = Me.BackColor
            newLabel.ForeColor = Color.Gold
            If Kursiv = 1 Then
                If Fett = 1 Then
                    ' Font size is 10 times FaktorAufloesungX rounded to a whole number, e.g. 12
                    ' at factor 1.25 since 12.5 rounds to even; the table holds no font data for
                    ' labels.
                    newLabel.Font = New System.Drawing.Font("Arial", CType(10 * FaktorAufloesungX, Integer), System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Bold)
                Else
                    newLabel.Font = New System.Drawing.Font("Arial", CType(10 * FaktorAufloesungX, Integer), System.Drawing.FontStyle.Italic)
                End If
            Else
                If Fett = 1 Then
                    newLabel.Font = New System.Drawing.Font("Arial", CType(10 * FaktorAufloesungX, Integer), System.Drawing.FontStyle.Bold)
                Else
                    newLabel.Font = New System.Drawing.Font("Arial", CType(10 * FaktorAufloesungX, Integer), System.Drawing.FontStyle.Regular)
                End If
            End If


            ' Rows with Gedreht 1 get a clsLabeldrehen instead; the ordinary label built above
            ' then only serves to measure its height and is never added to the panel.
            If CType(cRow("Gedreht"), Integer) = 1 Then
                breiteOL = newLabel.Width
                hoeheOL = newLabel.Height

                Dim newLabelD As clsLabeldrehen = New clsLabeldrehen
                newLabelD.Text = Bezeichnung
                ' Width and height both take the measured height of the ordinary label, giving a
                ' square box.
                newLabelD.Width = hoeheOL
                newLabelD.Height = hoeheOL
                newLabelD.Left = LabelLeft
                newLabelD.Top = LabelTop
                newLabelD.Tag = LabelTag
                newLabelD.Name = LabelTag
                newLabelD.BackColor = Me.BackColor

                ' Style is passed as a code in Schrift (0 regular, 1 bold, 2 italic, 3 italic and
                ' bold) with the scale factor in Faktor.
                If Kursiv = 1 Then
                    If Fett = 1 Then
                        newLabelD.Faktor = FaktorAufloesungX
                        newLabelD.Schrift = 3
                    Else
                        newLabelD.Faktor = FaktorAufloesungX
                        newLabelD.Schrift = 2
                    End If
                Else
                    If Fett = 1 Then
                        newLabelD.Faktor = FaktorAufloesungX
                        newLabelD.Schrift = 1
                    Else
                        newLabelD.Faktor = FaktorAufloesungX
                        newLabelD.Schrift = 0
                    End If

                End If

                ' Both label kinds share Label_MouseUp, Label_MouseMove and Label_MouseDown, and
                ' Name and Tag both carry LabelTag to tell the rows apart.
                AddHandler newLabelD.MouseUp, AddressOf Label_MouseUp
                AddHandler newLabelD.MouseMove, AddressOf Label_MouseMove
                AddHandler newLabelD.MouseDown, AddressOf Label_MouseDown

                pnl.Controls.Add(newLabelD)
            Else

                AddHandler newLabel.MouseUp, AddressOf Label_MouseUp
                AddHandler newLabel.MouseMove, AddressOf Label_MouseMove
                AddHandler newLabel.MouseDown, AddressOf Label_MouseDown

                pnl.Controls.Add(newLabel)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same steps as CreateLabel without arguments, but places the labels in the given panel; pnl
    ''' must not be Nothing once LabelDT has rows, since each row is added to pnl.Controls.
    ''' </summary>
    Private Sub CreateLabel(ByVal pnl As Panel)

        ''' Variablen definieren
        Dim Hoehe As Integer
        Dim Breite As Integer
        Dim Bezeichnung As String
        Dim hoeheOL As Integer
        Dim breiteOL As Integer
        Dim LabelTop As Integer
        Dim LabelLeft As Integer

        Dim newLabel As Label

        ''' Die Controls erzeugen
        Dim Fett As Integer
        Dim Kursiv As Integer
        Dim LabelTag As String

        For Each cRow In LabelDT.Rows

            newLabel = New Label

            LabelLeft = CType(cRow("ButtonX"), Integer)
            LabelLeft = CType(LabelLeft * FaktorAufloesungX, Integer)

            LabelTop = CType(cRow("ButtonY"), Integer)
            LabelTop = CType(LabelTop * FaktorAufloesungY, Integer)

            Breite = CType(cRow("SizeW"), Integer)
            Breite = CType(Breite * FaktorAufloesungX, Integer)

            Hoehe = CType(cRow("SizeH"), Integer)
            Hoehe = CType(Hoehe * FaktorAufloesungY, Integer)

            Bezeichnung = Trim(CType(cRow("Bezeichnung"), String))
            Kursiv = CType(cRow("Labelkursiv"), Integer)
            Fett = CType(cRow("Labelfett"), Integer)
            LabelTag = CType(cRow("LabelTag"), String)

            newLabel.SetBounds(LabelLeft, LabelTop, Breite, Hoehe)

            newLabel.AutoSize = True
            newLabel.Text = Bezeichnung
            newLabel.Tag = LabelTag
            newLabel.Name = LabelTag
            newLabel.BackColor = Me.BackColor
            newLabel.ForeColor = Color.Gold
            If Kursiv = 1 Then
                If Fett = 1 Then
                    newLabel.Font = New System.Drawing.Font("Arial", CType(10 * FaktorAufloesungX, Integer), System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Bold)
                Else
                    newLabel.Font = New System.Drawing.Font("Arial", CType(10 * FaktorAufloesungX, Integer), System.Drawing.FontStyle.Italic)
                End If
            Else
                If Fett = 1 Then
                    newLabel.Font = New System.Drawing.Font("Arial", CType(10 * FaktorAufloesungX, Integer), System.Drawing.FontStyle.Bold)
                Else
                    newLabel.Font = New System.Drawing.Font("Arial", CType(10 * FaktorAufloesungX, Integer), System.Drawing.FontStyle.Regular)
                End If

            End If

            ' Same rotation rule as in CreateLabel: Gedreht 1 replaces the plain label with a
            ' square clsLabeldrehen sized from the plain label's height.
            If CType(cRow("Gedreht"), Integer) = 1 Then

                breiteOL = newLabel.Width
                hoeheOL = newLabel.Height

                Dim newLabelD As clsLabeldrehen = New clsLabeldrehen
                newLabelD.Text = Bezeichnung
                newLabelD.Width = hoeheOL
                newLabelD.Height = hoeheOL
                newLabelD.Left = LabelLeft
                newLabelD.Top = LabelTop
                newLabelD.Tag = LabelTag
                newLabelD.Name = LabelTag
                newLabelD.BackColor = Me.BackColor

                If Kursiv = 1 Then
                    If Fett = 1 Then
                        newLabelD.Faktor = FaktorAufloesungX
                        newLabelD.Schrift = 3
                    Else
                        newLabelD.Faktor = FaktorAufloesungX
                        newLabelD.Schrift = 2
                    End If
                Else
                    If Fett = 1 Then
                        newLabelD.Faktor = FaktorAufloesungX
                        newLabelD.Schrift = 1
                    Else
                        newLabelD.Faktor = FaktorAufloesungX
                        newLabelD.Schrift = 0
                    End If

                End If

                AddHandler newLabelD.MouseUp, AddressOf Label_MouseUp
                AddHandler newLabelD.MouseMove, AddressOf Label_MouseMove
                AddHandler newLabelD.MouseDown, AddressOf Label_MouseDown

                pnl.Controls.Add(newLabelD)
            Else

                AddHandler newLabel.MouseUp, AddressOf Label_MouseUp
                AddHandler newLabel.MouseMove, AddressOf Label_MouseMove
                AddHandler newLabel.MouseDown, AddressOf Label_MouseDown

                pnl.Controls.Add(newLabel)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds one PictureBox per bmpDT row to the panel returned by aktPanel, scaling stored position
    ''' and size like the labels.
    ''' </summary>
    Private Sub CreateBitmap()
        Dim pnl As Panel = aktPanel()
        Dim sBez As String
        Dim iHoehe As Integer
        Dim newName As String
        Dim iWidth As Integer
        Dim iTop As Integer
        Dim iLeft As Integer

        For Each cRow In bmpDT.Rows

            Dim newBitmap As New PictureBox
            iLeft = CType(cRow("ButtonX"), Integer)
            iLeft = CType(iLeft * FaktorAufloesungX, Integer)
            iTop = CType(cRow("ButtonY"), Integer)
            iTop = CType(iTop * FaktorAufloesungY, Integer)
            iWidth = CType(cRow("ButtonW"), Integer)
            iWidth = CType(iWidth * FaktorAufloesungX, Integer)
            iHoehe = CType(cRow("ButtonH"), Integer)
            iHoehe = CType(iHoehe * FaktorAufloesungY, Integer)
            sBez = Trim(CType(cRow("Bezeichnung"), String))
            newName = CType(cRow("ButtonTag"), String)
            ' The file is looked up as Bitmaps\Bezeichnung under
            ' clsKassenverzeichnis.aktKassenverzeichnis; Image.FromFile throws if it is missing or
            ' not a readable image, ending the loop with earlier pictures already added, and keeps
            ' the file open while the image is in use.
            Dim sDatei As String = clsKassenverzeichnis.aktKassenverzeichnis
            sDatei = Path.Combine(sDatei, "Bitmaps", sBez)
            newBitmap.Image = System.Drawing.Image.FromFile(sDatei)
            ' StretchImage fits the picture to the scaled ButtonW and ButtonH without keeping its
            ' own aspect ratio.
            newBitmap.SizeMode = PictureBoxSizeMode.StretchImage
            newBitmap.Left = iLeft
            newBitmap.Top = iTop
            newBitmap.Width = iWidth
            newBitmap.Height = iHoehe
            newBitmap.Name = newName
            ' Name and Tag both carry ButtonTag; every picture shares the three Bitmap_ mouse
            ' handlers.
            newBitmap.Tag = newName
            newBitmap.SendToBack()

            AddHandler newBitmap.MouseUp, AddressOf Bitmap_MouseUp
            AddHandler newBitmap.MouseMove, AddressOf Bitmap_MouseMove
            AddHandler newBitmap.MouseDown, AddressOf Bitmap_MouseDown

            pnl.Controls.Add(newBitmap)
        Next

    End Sub

#End Region

End Class
