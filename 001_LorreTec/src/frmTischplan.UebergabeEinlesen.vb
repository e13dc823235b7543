

' Passes values into and out of the table-plan form and turns table and room data into lists for
' display. Setter methods multiply table and billing numbers by 100 into shared fields, replacing
' oversize values with a fixed code, and matching getter functions hand those fields back. The
' reader methods walk the rows of belegteTischeDT, TischevernachlaessigtDT, ZimmerzuordnungDT,
' eingecheckteZimmerDT and StammgaesteDT. They divide stored numbers by 100 and fill ArrayLists
' such as alBelegte_Tische, which Pseudotische_auslesen then pads into lstbPseudotische. Decimal
' separators follow Kultur_Schweiz: a point when it is True, a comma otherwise.
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

#Region "verwendete Felder / Variable"




#End Region

#Region "Übergabe von Variablen"

    ''' <summary>
    ''' Color.FromArgb reads the integer as a packed ARGB value. Besides showing the colour in
    ''' lblZweiteFarbe, the method switches on both Einfaerben and ZweiFarbenVerwenden, so setting
    ''' the second colour always enables two-colour mode.
    ''' </summary>
    Public Sub Tischplanfarbe2_zuweisen(ByVal Farbe As Integer)

        Aktuelle_Farbe2 = Color.FromArgb(Farbe)
        lblZweiteFarbe.BackColor = Aktuelle_Farbe2
        Einfaerben = True
        ZweiFarbenVerwenden = True

    End Sub

    ''' <summary>
    ''' Sets XAufloesung and YAufloesung from a size level in Wert: 1, 2 and 3 pick a minimum size
    ''' of 800x600, 1024x768 and 1260x960. Only the primary screen's width decides. If it is no
    ''' wider than the level's threshold (800, 1024 or 1280), or Wert is any other number,
    ''' clsMaximieren.POSmax becomes True and both factors are 1.
    ''' </summary>
    Private Sub Aufloesungsfaktor_berechnen(ByVal Wert As Integer)
        Dim minBreite, minHoehe As Integer
        Dim MonitorBreite, MonitorHoehe As Long

        MonitorBreite = Screen.PrimaryScreen.Bounds.Size.Width
        MonitorHoehe = Screen.PrimaryScreen.Bounds.Size.Height

        If Wert = 1 Then
            If MonitorBreite <= 800 Then
                clsMaximieren.POSmax = True
            Else
                minBreite = 800
                minHoehe = 600
                clsMaximieren.POSmax = False
            End If
        ElseIf Wert = 2 Then
            If MonitorBreite <= 1024 Then
                clsMaximieren.POSmax = True
            Else
                minBreite = 1024
                minHoehe = 768
                clsMaximieren.POSmax = False
            End If
        ElseIf Wert = 3 Then
            If MonitorBreite <= 1280 Then
                clsMaximieren.POSmax = True
            Else
                minBreite = 1260
                minHoehe = 960
                clsMaximieren.POSmax = False
            End If
        Else
            clsMaximieren.POSmax = True
        End If

        If clsMaximieren.POSmax = True Then
            XAufloesung = 1
            YAufloesung = 1
        Else
            ' Each factor is a constant divided by the screen-to-minimum ratio. Example: Wert 2 on
            ' a 1920x1080 screen gives 1.595 / (1920 / 1024) = 1.595 / 1.875 ≈ 0.851 and 1.846 /
            ' (1080 / 768) = 1.846 / 1.40625 ≈ 1.313. minBreite is non-zero here because this
            ' branch is reached only after a level has set it.
            XAufloesung = 1.595 / (MonitorBreite / minBreite)
            YAufloesung = 1.846 / (MonitorHoehe / minHoehe)
        End If

    End Sub

    ''' <summary>
    ''' Returns Wert unchanged and stores a code in Tischnummer_GALRETOR: the letters C, E, F, K, Z
    ''' and B map to -1 through -6, and "Fehler" maps to -99. Matching is exact and case-sensitive,
    ''' so "c" falls to Case Else.
    ''' </summary>
    Public Function Tischnummer_uebergeben(ByVal Wert As String) As String
        Tischnummer_uebergeben = Wert
        Select Case Wert
            Case "C"
                Tischnummer_GALRETOR = -1
            Case "E"
                Tischnummer_GALRETOR = -2
            Case "F"
                Tischnummer_GALRETOR = -3
            Case "K"
                Tischnummer_GALRETOR = -4
            Case "Z"
                Tischnummer_GALRETOR = -5
            Case "B"
                Tischnummer_GALRETOR = -6
            Case "Fehler"
                Tischnummer_GALRETOR = -99
            Case Else

                ' Any other string is read with CLng and scaled by 100, so "12" becomes 1200. A
                ' string that CLng cannot read throws.
                Tischnummer_GALRETOR = CLng(Wert) * 100
                ' Values above 999999999999999 become -2, the same code as "E". Zero is stored
                ' with no further calls. Any other value triggers ButtonDataset_erstellen(0, 13)
                ' and then Tischgelb_loeschen with the scaled number.
                If Tischnummer_GALRETOR > 999999999999999 Then
                    Tischnummer_GALRETOR = -2
                ElseIf Tischnummer_GALRETOR <> 0 Then
                    ButtonDataset_erstellen(0, 13)
                    Tischgelb_loeschen(Tischnummer_GALRETOR)
                End If
        End Select
    End Function

    ''' <summary>
    ''' Numeric overload of the same handover: 12.5 is stored as 1250. There is no letter mapping,
    ''' but the same 999999999999999 limit, the -2 code and the two calls for non-zero values apply.
    ''' </summary>
    Public Function Tischnummer_uebergeben(ByVal Wert As Double) As Double
        Tischnummer_uebergeben = Wert

        Tischnummer_GALRETOR = Wert * 100
        If Tischnummer_GALRETOR > 999999999999999 Then
            Tischnummer_GALRETOR = -2
        ElseIf Tischnummer_GALRETOR <> 0 Then
            ButtonDataset_erstellen(0, 13)
            Tischgelb_loeschen(Tischnummer_GALRETOR)
        End If
    End Function

    Public Function Tischnummer2_uebergeben(ByVal Wert As Double) As Double
        Tischnummer2_uebergeben = Wert

        ' Fills the separate Tischnummer_Fkt_GALRETOR field, also scaled by 100. An oversize value
        ' is reset to 0 instead of -2, and no other method is called.
        Tischnummer_Fkt_GALRETOR = Wert * 100
        If Tischnummer_Fkt_GALRETOR > 999999999999999 Then Tischnummer_Fkt_GALRETOR = 0
    End Function

    Public Sub Raumnummer_uebergeben(ByVal Wert As Integer)

        Raumnummer_GALRETOR = Wert
    End Sub

    Public Function Rechnungstraeger_uebergeben(ByVal Wert As Double) As Double
        Rechnungstraeger_uebergeben = Wert

        ' Scaled by 100 like the table numbers, but with a lower limit: anything above 999999999,
        ' such as 10000000 * 100, is reset to 0.
        Rechnungstraeger_GALRETOR = Wert * 100
        If Rechnungstraeger_GALRETOR > 999999999 Then Rechnungstraeger_GALRETOR = 0
    End Function

    Public Sub Tischnummer_GALRETOR_NullSetzten()

        ' After this, Tischnummer_GALRETOR_uebergeben returns 0 until a new table number is handed
        ' over.
        Tischnummer_GALRETOR = 0
    End Sub

    Public Function Tischnummer_GALRETOR_uebergeben() As Int64

        Return Tischnummer_GALRETOR
    End Function

    Public Function Raumnummer_GALRETOR_uebergeben() As Int64
        If mitZimmergestartet = True Then
            ' When started with a room, the current room button number is returned instead of the
            ' index for Raumnummer_GALRETOR.
            Return aktuelleZimmerbuttonnummer
        Else
            ' Otherwise the stored room number is translated by Raumnummer_Indexausgeben, so the
            ' caller gets that method's result rather than the raw value given to
            ' Raumnummer_uebergeben.
            Return Raumnummer_Indexausgeben(Raumnummer_GALRETOR)
        End If

    End Function

    Public Function TischBedienerAnzeigen() As Int64
        ' Reports the state of chkTiBedG as a number: 1 when checked, 0 otherwise.
        If chkTiBedG.Checked = True Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Public Function Rechnungstraeger_GALRETOR_uebergeben() As Int64

        Return Rechnungstraeger_GALRETOR
    End Function

#End Region

#Region "Belegte Tische anzeigen"

    'Pseudotischanzeige
    Private Sub Pseudotische_auslesen()
        ' Rebuilds lstbPseudotische from alBelegte_Tische, so BelegteTische_einlesen must fill
        ' that list first. The font size steps down from 11 to 10 to 9 points, times
        ' FaktorAufloesungX, as the clamped longest entry grows. Each entry is padded on the left
        ' so the list reads right-aligned.
        Dim Passt_noch_rein, aktuelleTischLaenge, groesste_Tischlaenge As Integer
        Dim letzteTischnummer As String
        Dim im_Plural As Boolean = False

        lstbPseudotische.Items.Clear()
        btnPseudotische.Visible = True

        ' The value is clamped to 8..14, so the first font branch covers lengths 8 to 10 and the
        ' last covers 13 and 14.
        groesste_Tischlaenge = groesstePseudotischlaenge()

        If groesste_Tischlaenge <= 10 Then
            lstbPseudotische.Font = New Font("Arial", CInt(11 * FaktorAufloesungX), FontStyle.Regular)
        ElseIf groesste_Tischlaenge >= 11 And groesste_Tischlaenge <= 12 Then
            lstbPseudotische.Font = New Font("Arial", CInt(10 * FaktorAufloesungX), FontStyle.Regular)
        Else
            lstbPseudotische.Font = New Font("Arial", CInt(9 * FaktorAufloesungX), FontStyle.Regular)
        End If

        For Each letzteTischnummer In alBelegte_Tische
            aktuelleTischLaenge = letzteTischnummer.Length

            If aktuelleTischLaenge <= 12 Then
                ' For a short entry without a separator, the padded width is twice the maximum
                ' minus the entry's own length, which adds 2 * (max - length) spaces. Example:
                ' maximum 10 and entry "12" give Passt_noch_rein 8 and PadLeft(18).
                Passt_noch_rein = groesste_Tischlaenge - aktuelleTischLaenge
                If Passt_noch_rein = 0 Then Passt_noch_rein = 1

                ' An entry as long as the maximum gets Passt_noch_rein 1 and a maximum lowered by
                ' one. im_Plural restores the maximum below, so the next entry sees the original
                ' value. Example: maximum 10 and length 10 give PadLeft(9 + 0) after the reduction
                ' below, which adds nothing.
                If aktuelleTischLaenge = groesste_Tischlaenge Then
                    groesste_Tischlaenge -= 1
                    im_Plural = True
                End If
                ' Entries of 9 to 12 characters lose one more padding space.
                If aktuelleTischLaenge >= 9 And aktuelleTischLaenge <= 12 Then
                    Passt_noch_rein -= 1
                End If

                ' Entries with a decimal separator get six extra width: maximum 10 and "123,45"
                ' (length 6) give PadLeft(10 + 4 + 6) = 20. Kultur_Schweiz decides which separator
                ' is looked for.
                If Kultur_Schweiz = True Then
                    If letzteTischnummer.IndexOf(".") = -1 Then
                        letzteTischnummer = letzteTischnummer.PadLeft(groesste_Tischlaenge + Passt_noch_rein)
                    Else
                        letzteTischnummer = letzteTischnummer.PadLeft(groesste_Tischlaenge + Passt_noch_rein + 6)
                    End If
                Else
                    If letzteTischnummer.IndexOf(",") = -1 Then
                        letzteTischnummer = letzteTischnummer.PadLeft(groesste_Tischlaenge + Passt_noch_rein)
                    Else
                        letzteTischnummer = letzteTischnummer.PadLeft(groesste_Tischlaenge + Passt_noch_rein + 6)
                    End If
                End If

                If im_Plural = True Then
                    im_Plural = False
                    groesste_Tischlaenge += 1
                End If

            Else

                ' Entries longer than 12 characters follow the same scheme without the 9-to-12
                ' reduction. They use -2 instead of +0 without a separator and +4 instead of +6
                ' with one. Example: maximum 14 and a 13-character entry without separator give
                ' PadLeft(14 + 1 - 2) = 13, which adds no padding.
                Passt_noch_rein = groesste_Tischlaenge - aktuelleTischLaenge
                If Passt_noch_rein = 0 Then Passt_noch_rein = 1

                If aktuelleTischLaenge = groesste_Tischlaenge Then
                    groesste_Tischlaenge -= 1
                    im_Plural = True
                End If

                If Kultur_Schweiz = True Then
                    If letzteTischnummer.IndexOf(".") = -1 Then
                        letzteTischnummer = letzteTischnummer.PadLeft(groesste_Tischlaenge + Passt_noch_rein - 2)
                    Else
                        letzteTischnummer = letzteTischnummer.PadLeft(groesste_Tischlaenge + Passt_noch_rein + 4)
                    End If
                Else
                    If letzteTischnummer.IndexOf(",") = -1 Then
                        letzteTischnummer = letzteTischnummer.PadLeft(groesste_Tischlaenge + Passt_noch_rein - 2)
                    Else
                        letzteTischnummer = letzteTischnummer.PadLeft(groesste_Tischlaenge + Passt_noch_rein + 4)
                    End If
                End If

                If im_Plural = True Then
                    im_Plural = False
                    groesste_Tischlaenge += 1
                End If

            End If

            lstbPseudotische.Items.Add(letzteTischnummer)
        Next
    End Sub

    ''' <summary>
    ''' Returns the length of the longest entry in alBelegte_Tische, raised to at least 8 and capped
    ''' at 14; an empty list also yields 8. Example: a longest entry of 5 gives 8, of 11 gives 11,
    ''' and of 20 gives 14.
    ''' </summary>
    Private Function groesstePseudotischlaenge() As Integer
        Dim grosseTischl As Integer = 0
        Dim letzteTischnummer As String
        For Each letzteTischnummer In alBelegte_Tische
            If grosseTischl = 0 Then
                grosseTischl = letzteTischnummer.Length
            Else
                If letzteTischnummer.Length > grosseTischl Then grosseTischl = letzteTischnummer.Length
            End If
        Next
        If grosseTischl <= 8 Then
            grosseTischl = 8
        ElseIf grosseTischl >= 15 Then
            grosseTischl = 14
        End If
        Return grosseTischl
    End Function

    ''' <summary>
    ''' Fills alBelegte_Tische with the display text of occupied tables from the rows of
    ''' belegteTischeDT, after a ButtonDataset_erstellen(0, 7) call.
    ''' </summary>
    Private Sub BelegteTische_einlesen()
        Dim stelle, laenge As Integer
        Dim letzeTischnr, letzteTisch As Double
        Dim vernachlaessigt As Boolean
        Dim wertVorhanden, weiter As Boolean
        Dim cDataRow As DataRow

        ButtonDataset_erstellen(0, 7)

        letzteTisch = 0
        wertVorhanden = False
        weiter = False
        vernachlaessigt = False
        alBelegte_Tische.Clear()

        For Each cDataRow In belegteTischeDT.Rows
            wertVorhanden = False
            vernachlaessigt = False
            letzeTischnr = Trim(cDataRow("Tischnummer"))

            ' Only a row equal to the row directly before it is skipped, so duplicates are caught
            ' only when equal numbers are adjacent. letzteTisch 0 stands for "no previous row".
            If letzteTisch = 0 Then
                letzteTisch = letzeTischnr
            ElseIf letzeTischnr = letzteTisch Then
                wertVorhanden = True
            Else
                letzteTisch = letzeTischnr
            End If

            If wertVorhanden = False Then
                ' Stored numbers outside 100..999999999 are dropped. The rest are divided by 100,
                ' so 1250 becomes 12.5 and 1200 becomes 12.
                If letzeTischnr > 999999999 Then
                    'momentaner Wert zu groß
                ElseIf letzeTischnr < 100 Then

                Else

                    letzeTischnr /= 100
                    ' Rows for which Tisch_Uebungskellner returns False are left out.
                    weiter = Tisch_Uebungskellner(letzeTischnr)
                    If weiter = False Then vernachlaessigt = True

                    If vernachlaessigt = False Then
                        Dim zahlenstring As String
                        ' The Double is turned into text by implicit conversion in the current
                        ' culture. The next step forces a point for Kultur_Schweiz and a comma
                        ' otherwise, so stelle finds the separator either way.
                        zahlenstring = letzeTischnr

                        If Kultur_Schweiz = True Then
                            If zahlenstring.IndexOf(",") <> -1 Then zahlenstring = zahlenstring.Replace(",", ".")
                            stelle = zahlenstring.IndexOf(".")
                        Else
                            If zahlenstring.IndexOf(".") <> -1 Then zahlenstring = zahlenstring.Replace(".", ",")
                            stelle = zahlenstring.IndexOf(",")
                        End If

                        laenge = zahlenstring.Length

                        ' Whole table numbers are listed for every Bediener. Numbers with a
                        ' fraction are listed only when the row's trimmed Bediener equals
                        ' aktueller_Bediener.
                        If stelle = -1 Then
                            alBelegte_Tische.Add(zahlenstring)
                        ElseIf Trim(cDataRow("Bediener")) = aktueller_Bediener Then

                            ' A single decimal digit is padded to two: "12,5" has length 4 and its
                            ' separator at 2, and 4 - 2 = 2 < 3, so it becomes "12,50". "12,05" (5
                            ' - 2 = 3) stays as it is.
                            If laenge - stelle < 3 Then
                                zahlenstring = zahlenstring.Insert(laenge, "0")
                                alBelegte_Tische.Add(zahlenstring)
                            Else
                                alBelegte_Tische.Add(zahlenstring)
                            End If
                        End If
                    End If
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Builds alAllebelegtenTische with the same filtering and formatting as BelegteTische_einlesen
    ''' but without the ButtonDataset_erstellen call, so it reads belegteTischeDT as earlier calls
    ''' left it.
    ''' </summary>
    Private Sub BelegteTischeoriginal_einlesen()
        Dim stelle, laenge As Integer
        Dim letzeTischnr, letzteTisch As Double
        Dim vernachlaessigt As Boolean
        Dim wertVorhanden, weiter As Boolean
        Dim cDataRow As DataRow

        letzteTisch = 0
        wertVorhanden = False
        weiter = False
        vernachlaessigt = False
        alAllebelegtenTische.Clear()

        For Each cDataRow In belegteTischeDT.Rows
            wertVorhanden = False
            vernachlaessigt = False
            letzeTischnr = Trim(cDataRow("Tischnummer"))

            If letzteTisch = 0 Then
                letzteTisch = letzeTischnr
            ElseIf letzeTischnr = letzteTisch Then
                wertVorhanden = True
            Else
                letzteTisch = letzeTischnr
            End If

            If wertVorhanden = False Then
                If letzeTischnr > 999999999 Then
                    'momentaner Wert zu groß
                ElseIf letzeTischnr < 100 Then

                Else

                    letzeTischnr /= 100
                    weiter = Tisch_Uebungskellner(letzeTischnr)
                    If weiter = False Then vernachlaessigt = True

                    If vernachlaessigt = False Then
                        Dim zahlenstring As String
                        zahlenstring = letzeTischnr

                        If Kultur_Schweiz = True Then
                            If zahlenstring.IndexOf(",") <> -1 Then zahlenstring = zahlenstring.Replace(",", ".")
                            stelle = zahlenstring.IndexOf(".")
                        Else
                            If zahlenstring.IndexOf(".") <> -1 Then zahlenstring = zahlenstring.Replace(".", ",")
                            stelle = zahlenstring.IndexOf(",")
                        End If

                        laenge = zahlenstring.Length

                        If stelle = -1 Then
                            alAllebelegtenTische.Add(zahlenstring)
                        ElseIf Trim(cDataRow("Bediener")) = aktueller_Bediener Then

                            If laenge - stelle < 3 Then
                                zahlenstring = zahlenstring.Insert(laenge, "0")
                                alAllebelegtenTische.Add(zahlenstring)
                            Else
                                alAllebelegtenTische.Add(zahlenstring)
                            End If
                        End If
                    End If
                End If
            End If

        Next
    End Sub

#End Region

#Region "vernachlässigte Tische"

    'aufgrund Trainingsmodus
    Private Sub Tische_vernachlaessigt()
        ' Collects table numbers from TischevernachlaessigtDT into alTische_vernachlaessigt. It
        ' uses the same adjacent-duplicate check, 100..999999999 range, division by 100 and
        ' Tisch_Uebungskellner filter as the occupied-table readers.
        Dim stelle, laenge As Integer
        Dim letzeTischnr, letzteTisch As Double
        Dim vernachlaessigt As Boolean
        Dim wertVorhanden, weiter As Boolean
        Dim cDataRow As DataRow

        letzteTisch = 0
        wertVorhanden = False
        weiter = False
        vernachlaessigt = False
        alTische_vernachlaessigt.Clear()

        For Each cDataRow In TischevernachlaessigtDT.Rows
            wertVorhanden = False
            vernachlaessigt = False

            letzeTischnr = Trim(cDataRow("Tischnummer"))

            If letzteTisch = 0 Then
                letzteTisch = letzeTischnr
            ElseIf letzeTischnr = letzteTisch Then
                wertVorhanden = True
            Else
                letzteTisch = letzeTischnr
            End If

            If wertVorhanden = False Then
                If letzeTischnr > 999999999 Then
                    'momentaner Wert zu groß
                ElseIf letzeTischnr < 100 Then

                Else

                    letzeTischnr /= 100
                    weiter = Tisch_Uebungskellner(letzeTischnr)
                    If weiter = False Then vernachlaessigt = True

                    If vernachlaessigt = False Then
                        Dim zahlenstring As String
                        zahlenstring = letzeTischnr

                        If Kultur_Schweiz = True Then
                            If zahlenstring.IndexOf(",") <> -1 Then zahlenstring = zahlenstring.Replace(",", ".")
                            stelle = zahlenstring.IndexOf(".")
                        Else
                            If zahlenstring.IndexOf(".") <> -1 Then zahlenstring = zahlenstring.Replace(".", ",")
                            stelle = zahlenstring.IndexOf(",")
                        End If

                        laenge = zahlenstring.Length

                        ' Only whole table numbers are kept, and only for rows whose Bediener is
                        ' aktueller_Bediener or "ZZ". Entries with a fraction are dropped, so no
                        ' zero padding is needed.
                        If stelle = -1 Then
                            If Trim(cDataRow("Bediener")) = aktueller_Bediener Or Trim(cDataRow("Bediener")) = "ZZ" Then alTische_vernachlaessigt.Add(zahlenstring)
                        End If
                    End If
                End If
            End If

        Next
    End Sub


    ''' <summary>
    ''' Fills alTische_vernachlaessigt_bt with the same row filters, but keeps whole and fractional
    ''' numbers alike, unpadded, whenever the Bediener is aktueller_Bediener or "ZZ".
    ''' </summary>
    Private Sub Tische_vernachlaessigt(ByVal belegteTische As Boolean)
        Dim stelle As Integer
        Dim letzeTischnr, letzteTisch As Double
        Dim vernachlaessigt As Boolean
        Dim wertVorhanden, weiter As Boolean
        Dim cDataRow As DataRow

        letzteTisch = 0
        wertVorhanden = False
        weiter = False
        vernachlaessigt = False
        alTische_vernachlaessigt_bt.Clear()

        For Each cDataRow In TischevernachlaessigtDT.Rows
            wertVorhanden = False
            vernachlaessigt = False

            letzeTischnr = Trim(cDataRow("Tischnummer"))

            If letzteTisch = 0 Then
                letzteTisch = letzeTischnr
            ElseIf letzeTischnr = letzteTisch Then
                wertVorhanden = True
            Else
                letzteTisch = letzeTischnr
            End If

            If wertVorhanden = False Then
                If letzeTischnr > 999999999 Then
                    'momentaner Wert zu groß
                ElseIf letzeTischnr < 100 Then

                Else

                    letzeTischnr /= 100
                    weiter = Tisch_Uebungskellner(letzeTischnr)
                    If weiter = False Then vernachlaessigt = True

                    If vernachlaessigt = False Then
                        Dim zahlenstring As String
                        zahlenstring = letzeTischnr

                        If Kultur_Schweiz = True Then
                            If zahlenstring.IndexOf(",") <> -1 Then zahlenstring = zahlenstring.Replace(",", ".")
                            stelle = zahlenstring.IndexOf(".")
                        Else
                            If zahlenstring.IndexOf(".") <> -1 Then zahlenstring = zahlenstring.Replace(".", ",")
                            stelle = zahlenstring.IndexOf(",")
                        End If

                        ' Example: 1250 from a "ZZ" row is added as "12,5", or "12.5" for
                        ' Kultur_Schweiz, without the trailing zero the occupied-table readers
                        ' append.
                        If Trim(cDataRow("Bediener")) = aktueller_Bediener Or Trim(cDataRow("Bediener")) = "ZZ" Then alTische_vernachlaessigt_bt.Add(zahlenstring)

                    End If
                End If
            End If

        Next
    End Sub

#End Region

#Region "Zimmerzuordnung"

    ''' <summary>
    ''' Finds the first ZimmerzuordnungDT row whose Tischnummer equals ztNr and returns
    ''' Zimmernr_istStammgast for that row's Zimmernummer. An empty table gives False, and so does a
    ''' table with no matching row, through the function's default return value.
    ''' </summary>
    Private Function Tischnummerzuordnung_Stammgast(ByVal ztNr As Int64) As Boolean
        Dim vglZimmerTischnummer, vglTischnummer As Int64
        If ZimmerzuordnungDT.Rows.Count = 0 Then
            Tischnummerzuordnung_Stammgast = False
            Return False
        End If
        For Each cRow In ZimmerzuordnungDT.Rows
            vglTischnummer = CLng(cRow("Tischnummer"))
            If vglTischnummer = ztNr Then
                vglZimmerTischnummer = CLng(cRow("Zimmernummer"))
                If Zimmernr_istStammgast(vglZimmerTischnummer) = True Then
                    Tischnummerzuordnung_Stammgast = True
                Else
                    Tischnummerzuordnung_Stammgast = False
                End If
                Return Tischnummerzuordnung_Stammgast
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns True as soon as any ZimmerzuordnungDT row has Tischnummer ztNr. Otherwise it returns
    ''' False: early for an empty table, and through the default return value when the loop ends.
    ''' </summary>
    Private Function Tischnummerzuordnung_Tisch(ByVal ztNr As Int64) As Boolean
        Dim vglTischnummer As Int64
        Dim tbez As Boolean = False
        If ZimmerzuordnungDT.Rows.Count = 0 Then
            Tischnummerzuordnung_Tisch = False
            Return False
        End If
        For Each cRow In ZimmerzuordnungDT.Rows
            vglTischnummer = CLng(cRow("Tischnummer"))
            If vglTischnummer = ztNr Then
                tbez = True
                'geaendert 11.9.07-für Reservierungen
                Tischnummerzuordnung_Tisch = True
                Return Tischnummerzuordnung_Tisch
            End If
        Next

    End Function

    ''' <summary>
    ''' Same search as Tischnummerzuordnung_Tisch, but on the Zimmernummer column.
    ''' </summary>
    Private Function Tischnummerzuordnung_Zimmer(ByVal zzNr As Int64) As Boolean
        Dim vglZimmerNummer As Int64
        Dim tbez As Boolean = False
        If ZimmerzuordnungDT.Rows.Count = 0 Then
            Tischnummerzuordnung_Zimmer = False
            Return False
        End If
        For Each cRow In ZimmerzuordnungDT.Rows
            vglZimmerNummer = CLng(cRow("Zimmernummer"))
            If vglZimmerNummer = zzNr Then
                tbez = True

                'geaendert 16.10.07-für Zimmerbuttons
                Tischnummerzuordnung_Zimmer = True
                Return Tischnummerzuordnung_Zimmer
            End If
        Next

    End Function

    ''' <summary>
    ''' Copies every Zimmernummer of ZimmerzuordnungDT into alZimmer_Tisch as a Double, keeping
    ''' duplicates and row order. The list is cleared first, so an empty table leaves it empty.
    ''' Zimmerzo_einlesen compares against this list.
    ''' </summary>
    Private Sub Zimmerzuordnung_einlesen()
        Dim vglwert As Double
        alZimmer_Tisch.Clear()
        If ZimmerzuordnungDT.Rows.Count = 0 Then Exit Sub
        For Each cRow In ZimmerzuordnungDT.Rows
            vglwert = cRow("Zimmernummer")
            alZimmer_Tisch.Add(vglwert)
        Next
    End Sub

    ''' <summary>
    ''' Fills alZimmer_Tischnr and alZimmer_Tisch in parallel, so the same index holds the table and
    ''' room of one row. Returns the text length of the last row's Tischnummer, such as 4 for 1250;
    ''' an empty table returns 0.
    ''' </summary>
    Private Function Zimmerzuordnung_einlesen_spez() As Integer
        Dim Zimmertext As String
        Dim vglwert As Double
        Dim Tischwert As Int64
        alZimmer_Tisch.Clear()
        alZimmer_Tischnr.Clear()
        If ZimmerzuordnungDT.Rows.Count = 0 Then Exit Function
        For Each cRow In ZimmerzuordnungDT.Rows
            Tischwert = cRow("Tischnummer")
            vglwert = cRow("Zimmernummer")
            alZimmer_Tischnr.Add(Tischwert)
            alZimmer_Tisch.Add(vglwert)
            Zimmertext = Trim(Tischwert)
        Next
        Return Zimmertext.Length
    End Function

    ''' <summary>
    ''' Fills alZimmer_oTisch with rooms that have no table in alZimmer_Tisch, so one of the
    ''' Zimmerzuordnung_einlesen methods has to run first. Nothing is added when
    ''' eingecheckteZimmerDT is empty, even in the nurStammgaeste_anzeigen branch, which reads
    ''' StammgaesteDT instead.
    ''' </summary>
    Private Sub Zimmerzo_einlesen()
        Dim wert As Double
        Dim imzuordnungsarray, stammgast As Boolean
        Dim cDataRow As DataRow
        imzuordnungsarray = False
        stammgast = False
        alZimmer_oTisch.Clear()

        If eingecheckteZimmerDT.Rows.Count = 0 Then Exit Sub
        If nurStammgaeste_anzeigen = False Then


            ' Each checked-in room not found in alZimmer_Tisch is added. Repeated rooms in
            ' eingecheckteZimmerDT are not filtered in this branch.
            For Each cRow In eingecheckteZimmerDT.Rows
                Dim wert2 As Double = cRow("Zimmernummer")
                imzuordnungsarray = False
                For Each wert In alZimmer_Tisch
                    If wert = wert2 Then
                        imzuordnungsarray = True
                        Exit For
                    End If
                Next
                If imzuordnungsarray = False Then alZimmer_oTisch.Add(wert2)
            Next

        Else

            Dim tischtext As String
            Dim vglwert As Double
            For Each cDataRow In StammgaesteDT.Rows
                vglwert = cDataRow("Tischnummer")
                ' Tischnummer is divided by 100 and checked for a separator, and rows with a
                ' fraction are skipped. Example: 1200 becomes "12" and is checked further, while
                ' 1250 becomes "12,5" and is skipped.
                tischtext = vglwert / 100
                stammgast = False
                If Kultur_Schweiz = True Then
                    If tischtext.IndexOf(".") <> -1 Then
                        stammgast = True
                    Else
                        stammgast = False
                    End If
                Else
                    If tischtext.IndexOf(",") <> -1 Then
                        stammgast = True
                    Else
                        stammgast = False
                    End If
                End If

                If stammgast = True Then
                    Continue For
                Else
                    vglwert = vglwert / 100
                    imzuordnungsarray = False
                    ' The whole number is added only if it is in neither alZimmer_Tisch nor
                    ' alZimmer_oTisch, so this branch adds no duplicates.
                    For Each wert In alZimmer_Tisch
                        If wert = vglwert Then
                            imzuordnungsarray = True
                            Exit For
                        End If
                    Next

                    If imzuordnungsarray = False Then

                        For Each wert In alZimmer_oTisch
                            If wert = vglwert Then
                                imzuordnungsarray = True
                                Exit For
                            End If
                        Next

                        If imzuordnungsarray = False Then alZimmer_oTisch.Add(vglwert)
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Runs ButtonDataset_erstellen(0, 8), then searches eingecheckteZimmerDT. A room number found
    ''' there gives False, one not found gives True, and an empty table gives True for any number.
    ''' Zimmernummer is trimmed and read with CLng, so a non-numeric value throws.
    ''' </summary>
    Public Function Zimmernr_istStammgast(ByVal Zinr As Int64) As Boolean
        ButtonDataset_erstellen(0, 8)
        Dim cDataRow As DataRow

        If eingecheckteZimmerDT.Rows.Count = 0 Then Return True

        For Each cDataRow In eingecheckteZimmerDT.Rows
            If CLng(Trim(cDataRow("Zimmernummer"))) = Zinr Then
                Zimmernr_istStammgast = False
                Return Zimmernr_istStammgast
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Runs ButtonDataset_erstellen with Aktueller_Raum and 6, then reports whether any
    ''' TischzusammenDT row's trimmed Tischnummer equals the trimmed Tischname. The comparison is on
    ''' text, so "12" does not match "12,0".
    ''' </summary>
    Public Function zusammengelegteTische_ausgeben(ByVal Tischname As String) As Boolean
        Dim tischplanbez As Boolean
        ButtonDataset_erstellen(Aktueller_Raum, 6)
        For Each cRow In TischzusammenDT.Rows
            tischplanbez = Trim(cRow("Tischnummer")) = Trim(Tischname)
            If tischplanbez = True Then
                zusammengelegteTische_ausgeben = True
                Return zusammengelegteTische_ausgeben
            End If
        Next
        zusammengelegteTische_ausgeben = False
    End Function

#End Region

End Class
