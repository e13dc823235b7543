' Handles table-number entry on the table-plan form. KeyPress lets through only digits and one
' decimal separator, swallows the key and builds the text through Ziffern_eingeben. The OK button
' parses the entry, hands it to Tischnummer_uebergeben, picks a billing target and closes the
' form. Kultur_Schweiz decides throughout whether "." or "," is the separator. Backspace resets
' the per-entry flags that KeyPress relies on, and the info button toggles Stammgast_info, which
' OK clears again.
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    Private Sub btnTENOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTENOK.Click
        Dim Tischnummer As Double
        Dim TischnummerText As String
        Dim Zimmernummer As String

        ' Datenbank_sichern runs before any check, so it also runs when the entry is empty or zero
        ' and nothing is handed over.
        Datenbank_sichern()

        ' The two branches differ only in the separator character, so a change to one must be made
        ' in the other as well.
        If Kultur_Schweiz = True Then

            ' Empty input becomes the zero placeholder, which the next check then treats as no
            ' entry and only refocuses the box.
            If txtTischeingabe.Text = "" Then
                txtTischeingabe.Text = "0.00"
            End If

            If txtTischeingabe.Text <> "0.00" Then

                ' An entry with a leading zero such as "0.5" is not processed: the delete handler
                ' runs instead, and the form stays open.
                If txtTischeingabe.Text.StartsWith("0.", StringComparison.Ordinal) Then
                    btnTEloeschen_Click(sender, e)
                    Exit Sub
                End If

                Tischnummer = CDbl(Trim(txtTischeingabe.Text))

                Call Tischnummer_uebergeben(Tischnummer)

                ' The billing target is chosen in order. A guest match passes 0, a room match
                ' passes the room number, and otherwise the room is looked up from the table.
                If Tischnummer_alsGastvorhanden(Trim(Tischnummer)) Then
                    Call Rechnungstraeger_uebergeben(0)
                ElseIf Tischnummer_alsZimmervorhanden(Trim(Tischnummer)) Then

                    TischnummerText = Trim(Tischnummer)

                    ' For a room number with a fractional part, e.g. 12.5,
                    ' Rechnungstraeger_uebergeben is called twice: first with 12.5, then with
                    ' "12", the text before the separator.
                    If TischnummerText.IndexOf(".") <> -1 Then

                        Rechnungstraeger_uebergeben(Tischnummer)
                        Dim Kommaposition As Integer = TischnummerText.IndexOf(".")
                        TischnummerText = TischnummerText.Substring(0, Kommaposition)

                        Rechnungstraeger_uebergeben(TischnummerText)

                    Else
                        Rechnungstraeger_uebergeben(Tischnummer)
                    End If

                Else
                    Call ButtonDataset_erstellen(0, 13)

                    Zimmernummer = Trim(Tischnr_Zimmerauslesen(Tischnummer))

                    ' A lookup result of "0" means no room is linked to the table, so 0 is passed
                    ' as the target.
                    If Zimmernummer = "0" Then
                        Rechnungstraeger_uebergeben(0)
                    Else
                        Rechnungstraeger_uebergeben(Zimmernummer)
                    End If
                End If

                Call cmdAbbrechen_Click(sender, e)

                ' Resets the info button to the same blue that btnInfo_Click uses for the off
                ' state, so the next entry starts without the regular-guest flag.
                btnInfo.BackColor = Color.FromArgb(0, 78, 152)

                Stammgast_info = False

                ' With mitKellnerschloss set, cmdAbbrechen_Click runs a second time before the
                ' form closes.
                If mitKellnerschloss = True Then
                    Call cmdAbbrechen_Click(sender, e)
                    Close()
                Else
                    Close()
                End If

            Else
                txtTischeingabe.Focus()
            End If

        Else

            If txtTischeingabe.Text = "" Then
                txtTischeingabe.Text = "0,00"
            End If

            If txtTischeingabe.Text <> "0,00" Then

                If txtTischeingabe.Text.StartsWith("0,", StringComparison.Ordinal) Then
                    btnTEloeschen_Click(sender, e)
                    Exit Sub
                End If

                Tischnummer = CDbl(Trim(txtTischeingabe.Text))

                Call Tischnummer_uebergeben(Tischnummer)

                If Tischnummer_alsGastvorhanden(Trim(Tischnummer)) Then
                    Call Rechnungstraeger_uebergeben(0)
                ElseIf Tischnummer_alsZimmervorhanden(Trim(Tischnummer)) Then

                    TischnummerText = Trim(Tischnummer)

                    If TischnummerText.IndexOf(",") <> -1 Then

                        Rechnungstraeger_uebergeben(Tischnummer)
                        Dim Kommaposition As Integer = TischnummerText.IndexOf(",")
                        TischnummerText = TischnummerText.Substring(0, Kommaposition)

                        Rechnungstraeger_uebergeben(TischnummerText)

                    Else
                        Rechnungstraeger_uebergeben(Tischnummer)
                    End If

                Else
                    Call ButtonDataset_erstellen(0, 13)

                    Zimmernummer = Trim(Tischnr_Zimmerauslesen(Tischnummer))

                    If Zimmernummer = "0" Then
                        Rechnungstraeger_uebergeben(0)
                    Else
                        Rechnungstraeger_uebergeben(Zimmernummer)
                    End If
                End If

                Call cmdAbbrechen_Click(sender, e)

                btnInfo.BackColor = Color.FromArgb(0, 78, 152)

                Stammgast_info = False

                If mitKellnerschloss = True Then
                    Call cmdAbbrechen_Click(sender, e)
                    Close()
                Else
                    Close()
                End If

            Else
                txtTischeingabe.Focus()
            End If

        End If

    End Sub

    Private Sub txtTischeingabe_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTischeingabe.KeyPress
        ' Enter confirms like OK, and Esc ends only while btnBeenden is visible. Neither exits
        ' here, so the key then reaches the non-digit check below and is swallowed.
        If e.KeyChar = ChrW(13) Then btnTENOK_Click(sender, New System.EventArgs())
        If e.KeyChar = ChrW(27) Then If btnBeenden.Visible = True Then Call btnBeenden_Click(sender, New System.EventArgs())

        ' Backspace does not delete one character. It resets the whole entry to the zero
        ' placeholder, clears the decimal-place, separator and input-lock flags, and re-enables
        ' the separator button.
        If e.KeyChar = vbBack Then

            If Kultur_Schweiz = True Then
                txtTischeingabe.Text = ("0.00")
            Else
                txtTischeingabe.Text = ("0,00")
            End If

            txtTischeingabe.Focus()

            ErsteNachkommastelle = False
            ZweiteNachkommastelle = False
            Kommabereitsgedrueckt = False
            Nummerneingabe_sperren = False
            btnTEKomma.Enabled = True

        Else

            If Kultur_Schweiz = True Then

                If (e.KeyChar = "."c) Then

                    ' Kommabereitsgedrueckt allows one separator per entry. A second one is
                    ' swallowed until Backspace clears the flag.
                    If Kommabereitsgedrueckt = False Then
                        Kommabereitsgedrueckt = True
                    Else
                        e.Handled = True
                        txtTischeingabe.Focus()
                        Exit Sub
                    End If

                ElseIf Not (Char.IsNumber(e.KeyChar)) Then
                    e.Handled = True
                    txtTischeingabe.Focus()
                    Exit Sub
                End If

            Else

                If (e.KeyChar = ","c) Then

                    If Kommabereitsgedrueckt = False Then
                        Kommabereitsgedrueckt = True
                    Else
                        e.Handled = True
                        txtTischeingabe.Focus()
                        Exit Sub
                    End If

                ElseIf Not (Char.IsNumber(e.KeyChar)) Then
                    e.Handled = True
                    txtTischeingabe.Focus()
                    Exit Sub
                End If

            End If

            ' setzt i auf 0
            Dim i As Integer = 0

            ' für die Dauer der Ziffern 0-9
            For zeichenCode As Integer = 48 To 57
                ' wenn gedrückter zeichenCode = ASCII wert der Ziffer
                If AscW(e.KeyChar) = zeichenCode Then
                    ' i ends as the digit's value: for '7' (code 55) the loop stops with i = 7.
                    Exit For
                Else
                    i += 1 ' sonst erhöhe i um einen Wert und mache weiter
                End If
            Next

            ' wenn i 10 ist (also keine Ziffer, sondern das Komma)
            If i = 10 Then
                ' i reaches 10 only when no code from 48 to 57 matched, which after the checks
                ' above is the separator key.
                If Kultur_Schweiz = True Then
                    Call Ziffern_eingeben(".")
                Else
                    Call Ziffern_eingeben(",")
                End If
            Else
                Call Ziffern_eingeben(CStr(i))
            End If

            ' Marks the key handled so the textbox never inserts it itself; the visible text comes
            ' only from Ziffern_eingeben.
            e.Handled = True
            txtTischeingabe.Focus()

        End If

    End Sub

    Private Sub txtTischeingabe_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTischeingabe.GotFocus
        ' The other handlers refocus the box after each key or click, so the whole text is
        ' selected again each time.
        txtTischeingabe.SelectAll()
    End Sub

    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click

        ' Toggles the regular-guest flag: orange-red means on, blue means off.
        If Stammgast_info = False Then
            Stammgast_info = True
            btnInfo.BackColor = Color.FromKnownColor(KnownColor.OrangeRed)
        Else
            Stammgast_info = False
            btnInfo.BackColor = Color.FromArgb(0, 78, 152)
        End If

        txtTischeingabe.Focus()

    End Sub

End Class
