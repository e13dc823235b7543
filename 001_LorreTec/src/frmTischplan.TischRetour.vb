' Handles the table plan's return entry, which books under the fixed table name "T-REKORR". It
' also covers the checkbox that filters occupied tables, the clock label and pre-filling the input
' when the form is shown. TischRetour picks "." or "," as the decimal separator from the culture
' flag, and both branches then run the same steps. It checks the entry as a guest, then as a room,
' then looks up a button position, and each case ends in a Rechnungstraeger_uebergeben call. The
' panel is then reset and the form closed. TischName, bnTischnameInsert, mitKellnerschloss and
' nurEigeneTiChecked are form state shared with the other parts of this class.
Imports clsTransTischplan

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

#Region "Deklarationen"

#End Region

#Region "TischRetour"
    ''' <summary>
    ''' Reads txtTischeingabe and closes the form, except when the entry starts with "0." or "0,"
    ''' and is not exactly "0.00" or "0,00". In that case the entry is cleared and the form stays
    ''' open.
    ''' </summary>
    Private Sub TischRetour()
        Dim Zeichen As Integer
        Dim EingabeWert As Double
        Dim ValiWert As String, valiTischport As String

        ' Runs before any branch, so it also runs when the method exits early.
        Tischnummer_ermitteln()

        If Kultur_Schweiz = True Then

            ' An empty entry becomes "0.00", which then takes the outer Else. That path sets
            ' T-REKORR and closes without passing any number or bill carrier.
            If txtTischeingabe.Text = "" Then
                txtTischeingabe.Text = "0.00"
            End If
            If txtTischeingabe.Text <> "0.00" Then
                ' Any other entry starting with "0.", such as "0.5", clears the input through
                ' btnTEloeschen_Click and leaves the form open.
                If txtTischeingabe.Text.StartsWith("0.", StringComparison.Ordinal) Then
                    btnTEloeschen_Click(Nothing, Nothing)
                    Exit Sub
                End If

                ' The trimmed text is converted implicitly to Double, and Trim(EingabeWert) later
                ' turns it back into a string.
                EingabeWert = Trim(txtTischeingabe.Text)
                Tischnummer_uebergeben(EingabeWert)

                TischName = "T-REKORR"
                bnTischnameInsert = True
                'Hotel-Gast verbuchen
                If Tischnummer_alsGastvorhanden(Trim(EingabeWert)) Then
                    Rechnungstraeger_uebergeben(0)             ' Rechnungstraeger löschen
                Else
                    'Zimmer verbuchen z.B. 101 für T-Rekorr
                    If Tischnummer_alsZimmervorhanden(Trim(EingabeWert)) Then

                        ValiWert = Trim(EingabeWert)
                        ' Room with a decimal part, for example 101.5: the full value 101.5 is
                        ' passed first, then the part before the separator, "101".
                        If ValiWert.IndexOf(".") <> -1 Then
                            Rechnungstraeger_uebergeben(EingabeWert)
                            Zeichen = ValiWert.IndexOf(".")
                            ValiWert = ValiWert.Substring(0, Zeichen)
                            Rechnungstraeger_uebergeben(ValiWert)
                        Else
                            Rechnungstraeger_uebergeben(EingabeWert)
                        End If
                    Else
                        ' When neither a guest nor a room matches, the button data set is built
                        ' and then the button position for the number is looked up. A result of
                        ' "0" clears the bill carrier, and any other trimmed result is passed on.
                        ButtonDataset_erstellen(0, 13)
                        valiTischport = Trim(Tischnr_Zimmerauslesen(EingabeWert))      'Rückgabe-Buttonposition suchen
                        If valiTischport = "0" Then
                            Rechnungstraeger_uebergeben(0)              'Rechnungstraeger löschen
                        Else
                            Rechnungstraeger_uebergeben(valiTischport)
                        End If
                    End If
                End If
                Panel_loeschen(True)
                lblBedienerbel.Visible = False
                btnZiffernblock.Text = clsTrans.TransText(1039)
                ' Cancel runs for both the lock and no-lock cases before closing.
                cmdAbbrechen_Click(Nothing, Nothing)

                ' With the waiter lock, cancel runs a second time, commented as logging the guest
                ' off. Both paths close the form.
                If mitKellnerschloss = True Then
                    cmdAbbrechen_Click(Nothing, Nothing)         'Gast abmelden
                    Me.Close()
                Else
                    Me.Close()
                End If
            Else
                TischName = "T-REKORR"
                bnTischnameInsert = True
                If mitKellnerschloss = True Then
                    cmdAbbrechen_Click(Nothing, Nothing)         'Gast abmelden
                    Me.Close()
                Else
                    Me.Close()
                End If
            End If
        Else
            ' Mirror of the branch above with "," as the separator. Empty becomes "0,00", and
            ' entries such as "0,5" are cleared.
            If txtTischeingabe.Text = "" Then
                txtTischeingabe.Text = "0,00"
            End If
            If txtTischeingabe.Text <> "0,00" Then
                If txtTischeingabe.Text.StartsWith("0,", StringComparison.Ordinal) Then
                    btnTEloeschen_Click(Nothing, Nothing)
                    Exit Sub
                End If

                EingabeWert = Trim(txtTischeingabe.Text)
                Tischnummer_uebergeben(EingabeWert)

                TischName = "T-REKORR"
                bnTischnameInsert = True
                'Hotel-Gast verbuchen
                If Tischnummer_alsGastvorhanden(Trim(EingabeWert)) Then
                    Rechnungstraeger_uebergeben(0)             ' Rechnungstraeger löschen
                Else
                    'Zimmer verbuchen z.B. 101 für T-Rekorr
                    If Tischnummer_alsZimmervorhanden(Trim(EingabeWert)) Then

                        ValiWert = Trim(EingabeWert)
                        ' Room with a decimal part, for example 101,5: 101,5 is passed first, then
                        ' "101".
                        If ValiWert.IndexOf(",") <> -1 Then
                            Rechnungstraeger_uebergeben(EingabeWert)
                            Zeichen = ValiWert.IndexOf(",")
                            ValiWert = ValiWert.Substring(0, Zeichen)
                            Rechnungstraeger_uebergeben(ValiWert)
                        Else
                            Rechnungstraeger_uebergeben(EingabeWert)
                        End If
                    Else
                        ButtonDataset_erstellen(0, 13)
                        valiTischport = Trim(Tischnr_Zimmerauslesen(EingabeWert))      'Rückgabe-Buttonposition suchen
                        If valiTischport = "0" Then
                            Rechnungstraeger_uebergeben(0)              'Rechnungstraeger löschen
                        Else
                            Rechnungstraeger_uebergeben(valiTischport)
                        End If
                    End If
                End If

                Panel_loeschen(True)
                lblBedienerbel.Visible = False
                btnZiffernblock.Text = clsTrans.TransText(1039)
                cmdAbbrechen_Click(Nothing, Nothing)

                If mitKellnerschloss = True Then
                    cmdAbbrechen_Click(Nothing, Nothing)         'Gast abmelden
                    Me.Close()
                Else
                    Me.Close()
                End If
            Else
                TischName = "T-REKORR"
                bnTischnameInsert = True
                If mitKellnerschloss = True Then
                    cmdAbbrechen_Click(Nothing, Nothing)         'Gast abmelden
                    Me.Close()
                Else
                    Me.Close()
                End If
            End If
        End If

    End Sub
#End Region

#Region "chkTiBedG_Checked"
    Private Sub chkTiBedG_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTiBedG.CheckedChanged
    End Sub

    ''' <summary>
    ''' Stores the checkbox state in nurEigeneTiChecked before the occupied tables are re-read. It
    ''' then cancels the current entry, clears and unfocuses the panel, resets the keypad caption
    ''' and replays the occupied-tables mouse-down with no event arguments.
    ''' </summary>
    Private Sub chkTiBedG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTiBedG.Click

        nurEigeneTiChecked = chkTiBedG.Checked

        cmdAbbrechen_Click(sender, e)
        Panel_loeschen(True)
        belegteTisch_fokusieren(False)
        BelegteTische_einlesen()    'Belegte Tische einlesen
        btnZiffernblock.Text = clsTrans.TransText(1039)
        belegteTische_Mousedown(sender, Nothing)
    End Sub
#End Region

#Region "Timer1_Tick"
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Shows the current time in the short format of the current culture.
        lblUhrz.Text = System.DateTime.Now.ToShortTimeString
    End Sub
#End Region

#Region "Tischvorgabe"
    Private Sub frmTischplan_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Selecting the whole preset text means the first keystroke replaces it rather than
        ' appending to it.
        If isTischvorgabe = True Then
            txtTischeingabe.Text = strTischvorgabe
            txtTischeingabe.Focus()
            txtTischeingabe.SelectionStart = 0
            txtTischeingabe.Select(0, txtTischeingabe.Text.Length)
        Else
            txtTischeingabe.Focus()
        End If
    End Sub
#End Region


End Class
