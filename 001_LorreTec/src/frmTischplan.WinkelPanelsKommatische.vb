' Handles rotating a table button, switching the room's panel and toolbar, and placing split
' tables on the current room's table plan. Winkel_aendern saves an angle for a button tag and
' keeps the list of rotated tags in clsRotierteButtons up to date. It then deletes that button's
' controls, reloads the occupied tables and rebuilds the buttons, and keeps the running angle in
' clsRotieren. The twelve room panels pnl1 to pnl12 are chosen by room number, and clsMaximieren
' holds one built flag per panel. Kommatische_verschieben reads the base table's row from
' dtButtonsAuslesen and lines up its partial tables beside it, using OB_rechteck_berechnen for the
' bounding box of a rotated oval table.
Imports System.Threading

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' NeuerOBButton True saves the requested angle from clsRotieren.zuRotWinkel and treats it as
    ''' current; False saves the current angle again to turn the button back. A non-zero result adds
    ''' the tag to the rotated list once, a zero result removes it. The button is then rebuilt and
    ''' the new running angle written back to clsRotieren.
    ''' </summary>
    Public Sub Winkel_aendern(ByVal obTag As String, ByVal NeuerOBButton As Boolean)
        Dim temp As String
        Dim temp1 As String
        Dim ZuRot_Winkel As Integer
        Dim aktRot_Winkel As Integer
        Dim belegt As Boolean = False
        ' Both angles come from shared state, so the caller must set zuRotWinkel before calling.
        ZuRot_Winkel = clsRotieren.zuRotWinkel
        aktRot_Winkel = clsRotieren.aktRotWinkel
        If NeuerOBButton Then
            'Winkel speichern
            WinkelaenderungSpeichern(obTag, ZuRot_Winkel)
            aktRot_Winkel = ZuRot_Winkel
        Else
            'Zurückdrehen
            WinkelaenderungSpeichern(obTag, aktRot_Winkel)
        End If

        ' A current angle of 0 is treated as turned back, so the tag leaves the rotated list.
        If aktRot_Winkel = 0 Then 'zurückgedreht
            Dim Dreharray As New ArrayList

            ' The list comes straight from Rotierte_Buttons; when it is Nothing there is nothing
            ' to remove.
            Dreharray = clsRotierteButtons.Rotierte_Buttons

            If IsNothing(Dreharray) Then
            Else

                'Wenn rückgedreht, aus dem Array der separat gelöschten
                'Buttons löschen
                For Each temp In Dreharray

                    ' Only the first matching tag is removed, and Exit For is needed right after
                    ' Remove because changing an ArrayList while For Each walks it raises an
                    ' exception on the next step.
                    If temp = obTag Then
                        Dreharray.Remove(temp)
                        Exit For
                    End If
                Next

            End If

        Else
            Dim DreharrayNeu As New ArrayList

            DreharrayNeu = clsRotierteButtons.Rotierte_Buttons
            ' When no list exists yet, a new one holding only this tag becomes the shared list.
            If IsNothing(DreharrayNeu) Then
                Dim Dreharray As New ArrayList
                Dreharray.Add(obTag)
                clsRotierteButtons.Rotierte_Buttons = Dreharray
            Else
                'im Array enthalten ?
                For Each temp1 In DreharrayNeu
                    ' The duplicate check keeps each tag in the list at most once.
                    If temp1 = obTag Then
                        'dann nicht noch mal speichern
                        belegt = True
                        Exit For
                    End If
                Next

                If Not belegt Then

                    DreharrayNeu.Add(obTag)
                    clsRotierteButtons.Rotierte_Buttons = DreharrayNeu

                End If

            End If

        End If

        'Erst Mal die vorhandenen Tischen löschen
        VorhandeneTische_loeschen(obTag)

        'vorhandene Tische einlesen
        BelegteTische_einlesen()

        'Tisch/Buttons wieder neu aufbauen
        CreateButtons(obTag)

        ' The saved angle is added once more. With NeuerOBButton True, aktRot_Winkel already
        ' equals ZuRot_Winkel, so a request of 30 gives 60. With False and a current 60 plus a
        ' request of 45 the sum is 105, which passes 90 and falls back to 45.
        aktRot_Winkel = aktRot_Winkel + ZuRot_Winkel
        'Konstante begrenzung auf 90 Grad
        If aktRot_Winkel > 90 Then
            aktRot_Winkel = ZuRot_Winkel
        End If
        ' The result is stored back so the next call starts from it.
        clsRotieren.aktRotWinkel = aktRot_Winkel

        'Einstellungen zurückstellen damit nichts unbeabsichtigt weiter geht
        Einstellungen_zurueckstellen(True)

        'Hier den Winkel wieder einblenden zum weiter Drehen
        txtWinkel.Enabled = True
        ' The Integer is shown as text, so the user sees the angle that the next turn starts from.
        txtWinkel.Text = aktRot_Winkel

        ' These form flags leave the form in angle mode with deleting switched off after the
        ' rebuild.
        Winkel = True
        Loeschen = False

        'den Hintergrund in den Speicher legen
        'damit man sich die Bitmap persesi sparen kann
        Bitmap_Hintergrund()

    End Sub

    ''' <summary>
    ''' Only the exact string "Raum" shows the four bitmap buttons and hides the four room buttons.
    ''' Every other value does the reverse.
    ''' </summary>
    Private Sub Raum_Bitmap_umstellen(ByVal Wert As String)
        If Wert = "Raum" Then
            'Buttons ausblenden
            btnRaumanlegen.Visible = False
            btnRaumloeschen.Visible = False
            btnRAUMbenennen.Visible = False
            btnRaumbeenden.Visible = False

            'Buttons einblenden
            btnBitmapanlegen.Visible = True
            btnBitmaploeschen.Visible = True
            btnBitmapverschieben.Visible = True
            btnBitmapveraendern.Visible = True

        Else
            'Buttons auch anzeigen
            btnRaumanlegen.Visible = True
            btnRaumloeschen.Visible = True
            btnRAUMbenennen.Visible = True
            btnRaumbeenden.Visible = True

            'Buttons ausblenden
            btnBitmapanlegen.Visible = False
            btnBitmaploeschen.Visible = False
            btnBitmapverschieben.Visible = False
            btnBitmapveraendern.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Only True does anything: it checks the room radio button, shows the room buttons and hides
    ''' the bitmap buttons. False leaves the form unchanged.
    ''' </summary>
    Private Sub Raum_Bitmap_umstellen(ByVal Wert As Boolean)

        If Wert Then

            rdoRaumeinstellung.Checked = True

            'Buttons auch anzeigen
            btnRaumanlegen.Visible = True
            btnRaumloeschen.Visible = True
            btnRAUMbenennen.Visible = True
            btnRaumbeenden.Visible = True

            'Buttons ausblenden
            btnBitmapanlegen.Visible = False
            btnBitmaploeschen.Visible = False
            btnBitmapverschieben.Visible = False
            btnBitmapveraendern.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' The result is the folder of the running assembly's file, taken from its full path through
    ''' FileInfo.DirectoryName.
    ''' </summary>
    Private Function GetAppDLLPath_alt() As String
        Dim strAppStartPath As String

        strAppStartPath = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim appInfo As System.IO.FileInfo
        appInfo = New System.IO.FileInfo( _
                System.Reflection.Assembly.GetExecutingAssembly().Location)


        Return appInfo.DirectoryName
    End Function

    ''' <summary>
    ''' Empties the shared list of rotated tags in place rather than replacing it.
    ''' </summary>
    Private Sub Buttonrotiert_loeschen()
        'Wenn man den Winkel im Rotationsarray löscht, soll auch das an der
        'Tabelle gemacht werden

        Dim Dreharray As New ArrayList

        Dreharray = clsRotierteButtons.Rotierte_Buttons
        Dreharray.Clear()

    End Sub


    ''' <summary>
    ''' True appends rbName to the existing shared list. False replaces the whole list with a new
    ''' one holding only rbName.
    ''' </summary>
    Private Sub Buttonrotiert_eintragen(ByVal Wert As Boolean, ByVal rbName As String)
        'Wird ein Winkel gespeichert, soll in der Tabelle tablebuttonRotiert
        'ein Eintrag gemacht werden

        If Wert Then
            'Den Button entweder eintragen oder aber löschen
            Dim Dreharray As New ArrayList
            Dreharray = clsRotierteButtons.Rotierte_Buttons
            Dreharray.Add(rbName)
        Else
            'Also den Button wieder löschen

            Dim DreharrayNeu As New ArrayList
            DreharrayNeu.Add(rbName)
            clsRotierteButtons.Rotierte_Buttons = DreharrayNeu
        End If


    End Sub


    'Für die Farbe Panel welches Aufgebaut ist oder aber von der Farbe her
    'welcher sein Hintergrund braucht
    Private Function aktPanel() As Panel

        ' Room numbers 1 to 11 map to pnl1 to pnl11. Any other value, including 0, negatives and
        ' 12 or more, gives pnl12.
        Dim pnl As Panel

        If Aktueller_Raum = 1 Then
            pnl = pnl1
        ElseIf Aktueller_Raum = 2 Then
            pnl = pnl2
        ElseIf Aktueller_Raum = 3 Then
            pnl = pnl3
        ElseIf Aktueller_Raum = 4 Then
            pnl = pnl4
        ElseIf Aktueller_Raum = 5 Then
            pnl = pnl5
        ElseIf Aktueller_Raum = 6 Then
            pnl = pnl6
        ElseIf Aktueller_Raum = 7 Then
            pnl = pnl7
        ElseIf Aktueller_Raum = 8 Then
            pnl = pnl8
        ElseIf Aktueller_Raum = 9 Then
            pnl = pnl9
        ElseIf Aktueller_Raum = 10 Then
            pnl = pnl10
        ElseIf Aktueller_Raum = 11 Then
            pnl = pnl11
        Else
            pnl = pnl12
        End If

        Return pnl

    End Function

    ''' <summary>
    ''' Same mapping as the parameterless overload, but by the given number, so 0 or 13 also give
    ''' pnl12.
    ''' </summary>
    Private Function aktPanel(ByVal pnummer As Integer) As Panel
        Dim pnl As Panel
        If pnummer = 1 Then
            pnl = pnl1
        ElseIf pnummer = 2 Then
            pnl = pnl2
        ElseIf pnummer = 3 Then
            pnl = pnl3
        ElseIf pnummer = 4 Then
            pnl = pnl4
        ElseIf pnummer = 5 Then
            pnl = pnl5
        ElseIf pnummer = 6 Then
            pnl = pnl6
        ElseIf pnummer = 7 Then
            pnl = pnl7
        ElseIf pnummer = 8 Then
            pnl = pnl8
        ElseIf pnummer = 9 Then
            pnl = pnl9
        ElseIf pnummer = 10 Then
            pnl = pnl10
        ElseIf pnummer = 11 Then
            pnl = pnl11
        Else
            pnl = pnl12
        End If

        Return pnl

    End Function

    ''' <summary>
    ''' Marks the current room's panel as built. Flags are only ever set to True here, never
    ''' cleared.
    ''' </summary>
    Private Sub Panel_aktivieren()
        If Aktueller_Raum = 1 Then
            clsMaximieren.Pnl1_akt = True
        ElseIf Aktueller_Raum = 2 Then
            clsMaximieren.Pnl2_akt = True
        ElseIf Aktueller_Raum = 3 Then
            clsMaximieren.Pnl3_akt = True
        ElseIf Aktueller_Raum = 4 Then
            clsMaximieren.Pnl4_akt = True
        ElseIf Aktueller_Raum = 5 Then
            clsMaximieren.Pnl5_akt = True
        ElseIf Aktueller_Raum = 6 Then
            clsMaximieren.Pnl6_akt = True
        ElseIf Aktueller_Raum = 7 Then
            clsMaximieren.Pnl7_akt = True
        ElseIf Aktueller_Raum = 8 Then
            clsMaximieren.Pnl8_akt = True
        ElseIf Aktueller_Raum = 9 Then
            clsMaximieren.Pnl9_akt = True
        ElseIf Aktueller_Raum = 10 Then
            clsMaximieren.Pnl10_akt = True
        ElseIf Aktueller_Raum = 11 Then
            clsMaximieren.Pnl11_akt = True
        Else
            clsMaximieren.Pnl12_akt = True
        End If
    End Sub

    ''' <summary>
    ''' Same as the parameterless overload for an explicit panel number; values outside 1 to 11 set
    ''' the flag for panel 12.
    ''' </summary>
    Private Sub Panel_aktivieren(ByVal pNummer As Integer)
        If pNummer = 1 Then
            clsMaximieren.Pnl1_akt = True
        ElseIf pNummer = 2 Then
            clsMaximieren.Pnl2_akt = True
        ElseIf pNummer = 3 Then
            clsMaximieren.Pnl3_akt = True
        ElseIf pNummer = 4 Then
            clsMaximieren.Pnl4_akt = True
        ElseIf pNummer = 5 Then
            clsMaximieren.Pnl5_akt = True
        ElseIf pNummer = 6 Then
            clsMaximieren.Pnl6_akt = True
        ElseIf pNummer = 7 Then
            clsMaximieren.Pnl7_akt = True
        ElseIf pNummer = 8 Then
            clsMaximieren.Pnl8_akt = True
        ElseIf pNummer = 9 Then
            clsMaximieren.Pnl9_akt = True
        ElseIf pNummer = 10 Then
            clsMaximieren.Pnl10_akt = True
        ElseIf pNummer = 11 Then
            clsMaximieren.Pnl11_akt = True
        Else
            clsMaximieren.Pnl12_akt = True
        End If
    End Sub

    ''' <summary>
    ''' Reads the built flag of the current room's panel by assigning to the function name; values
    ''' outside 1 to 11 read Pnl12_akt.
    ''' </summary>
    Private Function Panel_aufgebaut() As Boolean
        If Aktueller_Raum = 1 Then
            Panel_aufgebaut = clsMaximieren.Pnl1_akt
        ElseIf Aktueller_Raum = 2 Then
            Panel_aufgebaut = clsMaximieren.Pnl2_akt
        ElseIf Aktueller_Raum = 3 Then
            Panel_aufgebaut = clsMaximieren.Pnl3_akt
        ElseIf Aktueller_Raum = 4 Then
            Panel_aufgebaut = clsMaximieren.Pnl4_akt
        ElseIf Aktueller_Raum = 5 Then
            Panel_aufgebaut = clsMaximieren.Pnl5_akt
        ElseIf Aktueller_Raum = 6 Then
            Panel_aufgebaut = clsMaximieren.Pnl6_akt
        ElseIf Aktueller_Raum = 7 Then
            Panel_aufgebaut = clsMaximieren.Pnl7_akt
        ElseIf Aktueller_Raum = 8 Then
            Panel_aufgebaut = clsMaximieren.Pnl8_akt
        ElseIf Aktueller_Raum = 9 Then
            Panel_aufgebaut = clsMaximieren.Pnl9_akt
        ElseIf Aktueller_Raum = 10 Then
            Panel_aufgebaut = clsMaximieren.Pnl10_akt
        ElseIf Aktueller_Raum = 11 Then
            Panel_aufgebaut = clsMaximieren.Pnl11_akt
        Else
            Panel_aufgebaut = clsMaximieren.Pnl12_akt
        End If
    End Function

    ''' <summary>
    ''' Hides all twelve panels, so the caller must make the wanted one visible afterwards.
    ''' </summary>
    Private Sub Panel_unsichtbar()
        'Alle Panel unsichtbar machen
        pnl1.Visible = False
        pnl2.Visible = False
        pnl3.Visible = False
        pnl4.Visible = False
        pnl5.Visible = False
        pnl6.Visible = False
        pnl7.Visible = False
        pnl8.Visible = False
        pnl9.Visible = False
        pnl10.Visible = False
        pnl11.Visible = False
        pnl12.Visible = False

    End Sub

    ''' <summary>
    ''' Places the partial tables of the base table bTag on the current room's panel. It takes
    ''' position and size from the first data row whose trimmed ButtonTag equals bTag and shifts
    ''' each partial table tagged "bTag,10", "bTag,20" and so on to the right of the base. Once one
    ''' would cross the right limit, the rest go to the left of the base instead.
    ''' </summary>
    Public Sub Kommatische_verschieben(ByVal bTag As String, Optional ByVal OvalB As Boolean = False)

        Dim aktPnl As Panel
        Dim Kommatische As Integer
        Dim Top As Integer
        Dim Winkel_Array As ArrayList
        Dim rotiert As Boolean = False
        Dim Height As Integer
        Dim Width_alt As Integer

        'Die Werte für den ersten Tisch
        Dim kw_Top As Integer
        Dim kw_Left As Integer
        Dim kw_Width As Integer
        Dim kw_Height As Integer

        Dim maxX_Aufgebaut As Integer

        Dim Max_X_Result As Boolean = False

        Dim aktCi As Control
        Dim charppos As Integer
        Dim i As Integer
        Dim n As Integer

        Dim komma_Tag As String = ""
        Dim Count_Zusammen As Integer

        ' The panel comes from Aktueller_Raum; the other overload takes the panel as a parameter.
        aktPnl = aktPanel()

        Dim Anz_Zusammen As Integer
        Dim k As Integer

        Dim Spalten As Integer

        ' If no row matches bTag, Kommatische stays 0 and no control is moved.
        For Each cRow In dtButtonsAuslesen.Rows

            rotiert = False

            If Trim(cRow("ButtonTag")) = bTag Then

                Kommatische = cRow("Tischkomma")
                ' Stored coordinates are scaled to the screen by the resolution factors before
                ' use.
                kw_Left = CInt(cRow("ButtonX")) * FaktorAufloesungX
                kw_Top = CInt(cRow("buttony")) * FaktorAufloesungY

                If CInt(cRow("Winkel")) <> 0 Then
                    rotiert = True
                End If

                If Not OvalB Then
                    ' For an oval table the width uses the Y factor and the height the X factor,
                    ' and the extension for joined tables goes onto the height. The code below
                    ' then uses kw_Height as the horizontal extent.
                    kw_Width = CInt(CInt(cRow("SizeW")) * FaktorAufloesungX) + CInt(Anz_Zusammen * TischzusammenlegenVerlängerung * FaktorAufloesungX)
                    kw_Height = CInt(cRow("SizeH")) * FaktorAufloesungY
                Else

                    kw_Width = CInt(cRow("SizeW")) * FaktorAufloesungY
                    kw_Height = CInt(CInt(cRow("SizeH")) * FaktorAufloesungX) + CInt(Anz_Zusammen * TischzusammenlegenVerlängerung * FaktorAufloesungX)

                    If rotiert Then

                        'Dann muss Höhe und Breite vertauscht werden
                        Winkel_Array = New ArrayList
                        ' Element 0 of the result becomes the width and element 1 the height of
                        ' the rotated table's bounding box.
                        Winkel_Array = OB_rechteck_berechnen(kw_Width, kw_Height, cRow("Winkel"))
                        kw_Width = Winkel_Array(0)
                        kw_Height = Winkel_Array(1)

                    End If

                End If

                Exit For

            End If

        Next

        ' Zero partial tables means there is nothing to line up.
        If Kommatische = 0 Then
            'Normale Schleife abarbeiten

        Else

            'Herausfinden wieviele Tische schon zusammengeschoben sind
            Anz_Zusammen = Anzahlzusammengelegter_Tische(bTag)

            'Zuerst mal die Tische nach rechts verschieben
            'Und zwar für den ersten Tisch muss auch kw_Width übernommen werden
            'da der Verde Tisch ja schon um kw_Width weiter ist
            For i = 0 To Kommatische - 1

                'i0 -> 10
                'i1 -> 20
                'i2 -> 30

                n = (i + 1) * 10 'Hier die entsprechende Zahl
                ' Matches controls by trimmed Tag, built as bTag, a comma and n. For bTag "T5" and
                ' i = 1 the wanted tag is "T5,20".
                For Each aktCi In aktPnl.Controls
                    If Trim(aktCi.Tag) = "" & bTag & "," & n & "" Then

                        If Not OvalB Then
                            ' Each partial table starts after the base width plus a 2-pixel gap
                            ' per table plus the widths of the ones before it. With kw_Left 100,
                            ' kw_Width 80 and TischTeilungWidth 40, i = 0 gives 182 and i = 1
                            ' gives 100 + 80 + 4 + 40 = 224.
                            aktCi.Left = kw_Left + kw_Width + (2 * (i + 1)) + i * TischTeilungWidth
                        Else
                            If rotiert Then
                                ' A rotated oval table uses 10-pixel gaps instead of 2.
                                aktCi.Left = kw_Left + kw_Height + (10 * (i + 1)) + i * TischTeilungWidth
                            Else
                                aktCi.Left = kw_Left + kw_Height + (2 * (i + 1)) + i * TischTeilungWidth
                            End If
                        End If
                        ' Partial tables take the base table's top and height so they form one row
                        ' with it.
                        aktCi.Top = kw_Top
                        aktCi.Height = kw_Height


                        'Dies ist natürlich nur dann ein Problem, wenn
                        'man mit dem letzem tisch sich rechts außerhalb des Maximieren
                        'Bereiches befindet

                        If VmaxXPosition = maxXPosition Then
                            'Max X Position wurde verändert
                            'Hierbei muss immer der 1 Monitor beachtet werden
                            If clsFaktor.FaktorX = 1 Then
                                ' When VmaxXPosition equals maxXPosition and FaktorX is 1, the
                                ' limit is maxXPosition. With another factor it is VmaxXPosition
                                ' times FaktorX. When the two differ, maxXPosition is used.
                                maxX_Aufgebaut = maxXPosition
                            Else
                                maxX_Aufgebaut = VmaxXPosition * clsFaktor.FaktorX
                            End If
                        Else
                            maxX_Aufgebaut = maxXPosition
                        End If

                        ' The check uses the partial table's right edge, Left plus
                        ' TischTeilungWidth.
                        If aktCi.Left + TischTeilungWidth > maxX_Aufgebaut Then
                            Max_X_Result = True
                        End If

                        Exit For
                    End If

                Next

                'Jetzt noch prüfen ob dieses Objekt ciLast maxiemlen 2000 x und
                'kwleft maximal 2000 ist

                If Max_X_Result Then
                    ' Leaving the loop here keeps i at the index of the table that overflowed,
                    ' which the left-hand pass below starts from.
                    Exit For
                End If

            Next

            ' The left-hand pass starts one index before the overflowing table and numbers columns
            ' from 1. Not rotated, with kw_Left 500 and TischTeilungWidth 40, column 1 gets 500 -
            ' (4 + 40) = 456 and column 2 gets 500 - (6 + 80) = 414.
            If Max_X_Result Then
                'Jetzt testen ob dies überhaupt geht, oder ob man
                'Von links nach rechts vorgehen muss !!!!!
                'Suche uns wieviele Tische benötigt werden 3 oder 4 ?
                Spalten = 1
                'Die letzten Tische nach links verschieben
                For i = i - 1 To Kommatische - 1

                    'i0 -> 10
                    'i1 -> 20
                    'i2 -> 30

                    n = (i + 1) * 10 'Hier die entsprechende Zahl
                    For Each aktCi In aktPnl.Controls
                        If Trim(aktCi.Tag) = "" & bTag & "," & n & "" Then

                            If rotiert Then
                                ' Rotated tables use 10-pixel gaps here, as in the right-hand
                                ' pass; OvalB is not checked in this pass.
                                aktCi.Left = kw_Left - ((10 * (Spalten + 1)) + Spalten * TischTeilungWidth)
                            Else
                                aktCi.Left = kw_Left - ((2 * (Spalten + 1)) + Spalten * TischTeilungWidth)
                            End If

                            aktCi.Top = kw_Top
                            aktCi.Height = kw_Height

                            ' Each placed table moves the next one a full column further left.
                            Spalten = Spalten + 1
                            Exit For
                        End If

                    Next

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Does the same placement as the other overload, but on the given panel instead of the current
    ''' room's panel, so it can work on a panel other than the shown one.
    ''' </summary>
    Public Sub Kommatische_verschieben(ByVal vorhandener_Panel As Panel, ByVal bTag As String, Optional ByVal OvalB As Boolean = False)

        Dim Kommatische As Integer
        Dim Top As Integer
        Dim Winkel_Array As ArrayList
        Dim rotiert As Boolean = False
        Dim Height As Integer
        Dim Width_alt As Integer

        'Die Werte für den ersten Tisch
        Dim kw_Top As Integer
        Dim kw_Left As Integer
        Dim kw_Width As Integer
        Dim kw_Height As Integer

        Dim maxX_Aufgebaut As Integer

        Dim Max_X_Result As Boolean = False

        Dim aktCi As Control
        Dim charppos As Integer
        Dim i As Integer
        Dim n As Integer

        Dim komma_Tag As String = ""
        Dim Count_Zusammen As Integer

        ' Every control lookup below searches only this panel.
        Dim aktPnl As Panel = vorhandener_Panel

        Dim Anz_Zusammen As Integer
        Dim k As Integer

        Dim Spalten As Integer

        ' The row lookup and the size calculation are the same as in the other overload, including
        ' the swapped factors for oval tables.
        For Each cRow In dtButtonsAuslesen.Rows

            rotiert = False

            If Trim(cRow("ButtonTag")) = bTag Then

                Kommatische = cRow("Tischkomma")
                kw_Left = CInt(cRow("ButtonX")) * FaktorAufloesungX
                kw_Top = CInt(cRow("buttony")) * FaktorAufloesungY

                If CInt(cRow("Winkel")) <> 0 Then
                    rotiert = True
                End If

                If Not OvalB Then
                    kw_Width = CInt(CInt(cRow("SizeW")) * FaktorAufloesungX) + CInt(Anz_Zusammen * TischzusammenlegenVerlängerung * FaktorAufloesungX)
                    kw_Height = CInt(cRow("SizeH")) * FaktorAufloesungY
                Else

                    kw_Width = CInt(cRow("SizeW")) * FaktorAufloesungY
                    kw_Height = CInt(CInt(cRow("SizeH")) * FaktorAufloesungX) + CInt(Anz_Zusammen * TischzusammenlegenVerlängerung * FaktorAufloesungX)

                    If rotiert Then

                        'Dann muss Höhe und Breite vertauscht werden
                        Winkel_Array = New ArrayList
                        Winkel_Array = OB_rechteck_berechnen(kw_Width, kw_Height, cRow("Winkel"))
                        kw_Width = Winkel_Array(0)
                        kw_Height = Winkel_Array(1)

                    End If

                End If

                Exit For

            End If

        Next

        ' With no partial tables the panel is left as it is.
        If Kommatische = 0 Then
            'Normale Schleife abarbeiten

        Else

            'Herausfinden wieviele Tische schon zusammengeschoben sind
            Anz_Zusammen = Anzahlzusammengelegter_Tische(bTag)

            'Zuerst mal die Tische nach rechts verschieben
            'Und zwar für den ersten Tisch muss auch kw_Width übernommen werden
            'da der Verde Tisch ja schon um kw_Width weiter ist
            For i = 0 To Kommatische - 1

                'i0 -> 10
                'i1 -> 20
                'i2 -> 30

                n = (i + 1) * 10 'Hier die entsprechende Zahl
                ' Only the first control with the matching tag is moved for each n.
                For Each aktCi In aktPnl.Controls
                    If Trim(aktCi.Tag) = "" & bTag & "," & n & "" Then

                        If Not OvalB Then
                            aktCi.Left = kw_Left + kw_Width + (2 * (i + 1)) + i * TischTeilungWidth
                        Else
                            If rotiert Then
                                aktCi.Left = kw_Left + kw_Height + (10 * (i + 1)) + i * TischTeilungWidth
                            Else
                                aktCi.Left = kw_Left + kw_Height + (2 * (i + 1)) + i * TischTeilungWidth
                            End If
                        End If
                        aktCi.Top = kw_Top
                        aktCi.Height = kw_Height


                        'Dies ist natürlich nur dann ein Problem, wenn
                        'man mit dem letzem tisch sich rechts außerhalb des Maximieren
                        'Bereiches befindet

                        If VmaxXPosition = maxXPosition Then
                            'Max X Position wurde verändert
                            'Hierbei muss immer der 1 Monitor beachtet werden
                            If clsFaktor.FaktorX = 1 Then
                                maxX_Aufgebaut = maxXPosition
                            Else
                                maxX_Aufgebaut = VmaxXPosition * clsFaktor.FaktorX
                            End If
                        Else
                            maxX_Aufgebaut = maxXPosition
                        End If

                        ' Crossing the limit stops the right-hand pass and starts the left-hand
                        ' one.
                        If aktCi.Left + TischTeilungWidth > maxX_Aufgebaut Then
                            Max_X_Result = True
                        End If

                        Exit For
                    End If

                Next

                'Jetzt noch prüfen ob dieses Objekt ciLast maxiemlen 2000 x und
                'kwleft maximal 2000 ist

                If Max_X_Result Then
                    Exit For
                End If

            Next

            ' The left-hand placement is the same as in the other overload, measured from the base
            ' table's left edge.
            If Max_X_Result Then
                'Jetzt testen ob dies überhaupt geht, oder ob man
                'Von links nach rechts vorgehen muss !!!!!
                'Suche uns wieviele Tische benötigt werden 3 oder 4 ?
                Spalten = 1
                'Die letzten Tische nach links verschieben
                For i = i - 1 To Kommatische - 1

                    'i0 -> 10
                    'i1 -> 20
                    'i2 -> 30

                    n = (i + 1) * 10 'Hier die entsprechende Zahl
                    For Each aktCi In aktPnl.Controls
                        If Trim(aktCi.Tag) = "" & bTag & "," & n & "" Then

                            If rotiert Then
                                aktCi.Left = kw_Left - ((10 * (Spalten + 1)) + Spalten * TischTeilungWidth)
                            Else
                                aktCi.Left = kw_Left - ((2 * (Spalten + 1)) + Spalten * TischTeilungWidth)
                            End If

                            aktCi.Top = kw_Top
                            aktCi.Height = kw_Height

                            Spalten = Spalten + 1
                            Exit For
                        End If

                    Next

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes from the current room's panel the base control named bTag and every control whose
    ''' name starts with bTag followed by the separator. The separator is "." when Kultur_Schweiz is
    ''' set and "," otherwise.
    ''' </summary>
    Private Sub VorhandeneTische_loeschen(ByVal bTag As String)
        Dim charppos As Integer
        Dim aktCi As Control
        Dim aktPnl As Panel

        Dim sTAG As String
        Dim anzCtrl As New ArrayList

        aktPnl = aktPanel()

        ' Matches are first collected in anzCtrl and removed afterwards, because removing from
        ' Controls during For Each would change the collection being walked.
        For Each aktCi In aktPnl.Controls

            ' The separator's position is taken from the Tag but used on the Name. With Tag
            ' "T5,20" and Name "T5,20" the position is 2, and Name.Substring(0, 3) is "T5,", which
            ' matches bTag "T5".
            sTAG = aktCi.Tag

            If Kultur_Schweiz Then
                charppos = sTAG.IndexOf(".", 0)
            Else
                charppos = sTAG.IndexOf(",", 0)
            End If


            ' A tag without a separator is a base table, which must match bTag by its whole
            ' trimmed name.
            If charppos = -1 Then
                If Trim(aktCi.Name) = "" & bTag & "" Then
                    anzCtrl.Add(aktCi)
                End If
            Else
                If Kultur_Schweiz Then
                    If Trim(aktCi.Name.Substring(0, charppos + 1)) = "" & bTag & "." Then
                        anzCtrl.Add(aktCi)
                    End If
                Else
                    If Trim(aktCi.Name.Substring(0, charppos + 1)) = "" & bTag & "," Then
                        anzCtrl.Add(aktCi)
                    End If
                End If
            End If
        Next

        ' Removal happens only here, after the walk over Controls is finished.
        For Each aktCi In anzCtrl
            aktPnl.Controls.Remove(aktCi)
        Next

    End Sub

    ''' <summary>
    ''' Returns in a two-element list the width and height of the axis-aligned box around an xw1 by
    ''' xw2 rectangle turned by xWinkel degrees. Angles of 0 and 180 return the sizes unchanged and
    ''' 90 swaps them.
    ''' </summary>
    Private Function OB_rechteck_berechnen(ByVal xw1 As Integer, ByVal xw2 As Integer, ByVal xWinkel As Integer) As ArrayList

        Dim Hypo_X As Double
        Dim Hypo_Y As Double
        Dim a_X As Double
        Dim a_Y As Double
        Dim b_X As Double
        Dim b_Y As Double
        Dim yWinkel As Double

        Dim Wert_Array As New ArrayList

        'Winkel in Bogenmaß umrechnen !
        yWinkel = xWinkel * Math.PI / 180

        If xWinkel = 0 Or xWinkel = 180 Then
            Wert_Array.Add(xw1)
            Wert_Array.Add(xw2)
            Return Wert_Array
        End If

        If xWinkel = 90 Then
            Wert_Array.Add(xw2)
            Wert_Array.Add(xw1)
            Return Wert_Array
        End If

        ' The sine part is rounded so that a fraction under 0.05 is dropped and any other value
        ' goes up to the next whole number. For example, 3.02 becomes 3, and both 3.3 and 3.7
        ' become 4.
        Hypo_X = xw1 * Math.Sin(yWinkel)
        a_X = Hypo_X
        If (Hypo_X - CInt(Hypo_X)) <> 0 Then
            If (Hypo_X - CInt(Hypo_X)) < 0.05 Then
                Hypo_X = CInt(Hypo_X)
            Else
                Hypo_X = CInt(Hypo_X) + 1
            End If
        End If

        ' The cosine part is found as the square root of xw1 squared minus the unrounded sine part
        ' squared, so it is never negative.
        b_X = xw1 ^ 2 - a_X ^ 2
        b_X = Math.Sqrt(b_X)

        If (b_X - CInt(b_X)) <> 0 Then
            If (b_X - CInt(b_X)) < 0.05 Then
                b_X = CInt(b_X)
            Else
                b_X = CInt(b_X) + 1
            End If
        End If

        Hypo_Y = xw2 * Math.Sin(yWinkel)
        a_Y = Hypo_Y

        If (Hypo_Y - CInt(Hypo_Y)) <> 0 Then
            If (Hypo_Y - CInt(Hypo_Y)) < 0.05 Then
                Hypo_Y = CInt(Hypo_Y)
            Else
                Hypo_Y = CInt(Hypo_Y) + 1
            End If
        End If

        b_Y = xw2 ^ 2 - a_Y ^ 2
        b_Y = Math.Sqrt(b_Y)
        If (b_Y - CInt(b_Y)) <> 0 Then
            If (b_Y - CInt(b_Y)) < 0.05 Then
                b_Y = CInt(b_Y)
            Else
                b_Y = CInt(b_Y) + 1
            End If
        End If

        ' Example for 100 by 50 at 30 degrees: Hypo_X 50, b_X 86.6 rounded to 87, Hypo_Y 25, b_Y
        ' 43.3 rounded to 44. That gives a width of 25 + 87 = 112 and a height of 50 + 44 = 94.
        Wert_Array.Add(CInt(Hypo_Y + b_X))
        Wert_Array.Add(CInt(Hypo_X + b_Y))

        Return Wert_Array

    End Function

    ''' <summary>
    ''' Farbe is a packed ARGB Integer with alpha in the top byte, so a value whose top byte is zero
    ''' gives a fully transparent color. Einfaerben switches the form into coloring mode.
    ''' </summary>
    Public Sub Tischplanfarbe_zuweisen(ByVal Farbe As Integer)

        Aktuelle_Farbe = Color.FromArgb(Farbe)
        lblAktuelleFarbe.BackColor = Aktuelle_Farbe
        Einfaerben = True

    End Sub


End Class
