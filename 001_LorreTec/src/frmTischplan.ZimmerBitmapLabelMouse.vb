' Mouse handlers for the table plan form. Room buttons link a typed table number to a room and
' hand the table number and bill carrier back. Room-area buttons switch the visible panel and
' highlight. Pictures and labels are deleted, dragged or resized depending on the active edit
' mode. MouseDown records the grab point in the shared MoveX/MoveY and sets a drag flag, MouseMove
' uses them, and MouseUp clamps the picture, saves it and clears the flag. Any exception in the
' picture and label handlers shows a message, passes "Fehler" back and closes the form.
Imports System.Resources
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports clsTransTischplan

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

#Region "belegte_Zimmer_Verhalten"
#End Region
#Region "Zimmerbutton_MouseUp"
    ''' <summary>
    ''' Handles the release on a room button, whose Tag holds the room number. It either shows guest
    ''' info or links the table entry in txtTischeingabe to the room. Every accepted path passes a
    ''' table number and a bill carrier on and closes the form. Every refused path shows a message,
    ''' cancels the entry and leaves the form open.
    ''' </summary>
    Private Sub Zimmerbutton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim button As Button = DirectCast(sender, Button)
        Dim zimmertext, tischingabe As String
        Dim zimmernr As Double
        ' The Tag is read as a Double, so it must hold a number; a non-numeric Tag throws here,
        ' since this handler has no Try block.
        Dim gedrueckt As Double = CDbl(button.Tag)

        ' Tags of 10000000 or more are refused outright: only a message is shown and the button
        ' colours are restored.
        If gedrueckt >= 10000000 Then
            Dim cmb As New frmMessagebox(clsTrans.TransText(1508), clsTrans.TransText(1058).Trim, 4, 1)
            cmb.ShowDialog()
            button.BackColor = origBackColor
            button.ForeColor = origForecolor
        Else
            Datenbank_sichern()


            ' In guest-info mode nothing is assigned and the form stays open; the room's info text
            ' is only displayed.
            If Stammgast_info = True Then
                Dim dr As DataRow
                ' The dataset is rebuilt before eingecheckteZimmerDT is read, so the row search
                ' sees current check-ins.
                ButtonDataset_erstellen(0, 16)
                For Each dr In eingecheckteZimmerDT.Rows
                    ' Only the first row whose room number matches is used. A null or blank
                    ' Gastinfo shows no dialog.
                    If CDbl(dr.Item("Zimmernummer")) = gedrueckt Then
                        zimmertext = Trim(CStr(dr.Item("Gastname")))
                        If IsDBNull(dr.Item("Gastinfo")) Then
                        Else
                            tischingabe = Trim(CStr(dr.Item("Gastinfo")))
                            If tischingabe = "" Then
                            Else
                                Dim tmpFrmGastinfo As New frmGastinfo(tischingabe, zimmertext, gedrueckt)
                                tmpFrmGastinfo.ShowDialog()
                            End If
                        End If
                        Exit For
                    End If
                Next
                button.BackColor = origBackColor
                button.ForeColor = origForecolor
            ElseIf Kultur_Schweiz Then
                ' An empty entry keeps the room itself as table number.
                If txtTischeingabe.Text = "" Then
                    Dim geaendert As Boolean = Tischnummerzuordnung_Zimmer(CLng(gedrueckt))
                    If geaendert Then
                    End If
                    Tischnummer_uebergeben(gedrueckt)

                    ' The bill carrier is the room number, or 0 when the room belongs to a
                    ' Stammgast.
                    If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                        Rechnungstraeger_uebergeben(gedrueckt)
                    Else
                        Rechnungstraeger_uebergeben(0)
                    End If

                Else
                    ' An entry starting with "0." is a decimal such as "0.50". Anything other than
                    ' "0.00" removes the room's table link, redraws, shows a message and stops.
                    ' Exactly "0.00" behaves like an empty entry.
                    If Microsoft.VisualBasic.Mid(txtTischeingabe.Text, 1, 2) = "0." Then
                        If txtTischeingabe.Text <> "0.00" Then
                            If Tischnummerzuordnung_Zimmer(CLng(gedrueckt)) Then
                                TischZimmerzugehoerigkeitZ_loeschen(CLng(gedrueckt))
                            End If
                            Bitmap_sendback()
                            Dim cmb As New frmMessagebox(clsTrans.TransText(1509), clsTrans.TransText(1058).Trim, 4, 1)
                            cmb.ShowDialog()
                            cmdAbbrechen_Click(sender, e)
                            button.BackColor = origBackColor
                            button.ForeColor = origForecolor
                            txtTischeingabe.Text = "0.00"
                            txtTischeingabe.Focus()
                            Exit Sub
                        Else
                            Tischnummer_uebergeben(gedrueckt)
                            If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                                Rechnungstraeger_uebergeben(gedrueckt)
                            Else
                                Rechnungstraeger_uebergeben(0)
                            End If
                        End If
                    Else
                        ' Only a room that is not a Stammgast may take a typed table number;
                        ' otherwise the message at the end of this block is shown.
                        If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                            ' CDbl reads the entry with the current culture, and CStr turns it
                            ' back into a plain number, so " 012 " is looked up as "12". Text that
                            ' is not a number is refused and the form stays open.
                            If Not Microsoft.VisualBasic.IsNumeric(Microsoft.VisualBasic.Trim(txtTischeingabe.Text)) Then
                                cmdAbbrechen_Click(sender, e)
                                button.BackColor = origBackColor
                                button.ForeColor = origForecolor
                                txtTischeingabe.Focus()
                                Exit Sub
                            End If
                            zimmernr = CDbl(Microsoft.VisualBasic.Trim(txtTischeingabe.Text))
                            ' A number already used by a guest is accepted only when it equals the
                            ' pressed room. For example, typing 12 on room 12 passes 12 as the
                            ' table number, while typing 12 on room 15 is refused.
                            If Tischnummer_alsGastvorhanden(Microsoft.VisualBasic.Trim(CStr(zimmernr))) = True Then
                                If zimmernr = gedrueckt Then
                                    Tischnummer_uebergeben(gedrueckt)
                                    If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                                        Rechnungstraeger_uebergeben(gedrueckt)
                                    Else
                                        Rechnungstraeger_uebergeben(0)
                                    End If
                                Else
                                    Dim cmb As New frmMessagebox(clsTrans.TransText(1510), clsTrans.TransText(1058).Trim, 4, 1)
                                    cmb.ShowDialog()
                                    cmdAbbrechen_Click(sender, e)
                                    button.BackColor = origBackColor
                                    button.ForeColor = origForecolor
                                    txtTischeingabe.Focus()
                                    Exit Sub
                                End If
                            ElseIf Tischnummer_alsZimmervorhanden(Microsoft.VisualBasic.Trim(CStr(zimmernr))) = True Then
                                If zimmernr = gedrueckt Then
                                    Tischnummer_uebergeben(gedrueckt)
                                    If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                                        Rechnungstraeger_uebergeben(gedrueckt)
                                    Else
                                        Rechnungstraeger_uebergeben(0)
                                    End If
                                Else
                                    Dim cmb As New frmMessagebox(clsTrans.TransText(1511), clsTrans.TransText(1058).Trim, 4, 1)
                                    cmb.ShowDialog()
                                    cmdAbbrechen_Click(sender, e)
                                    button.BackColor = origBackColor
                                    button.ForeColor = origForecolor
                                    txtTischeingabe.Focus()
                                    Exit Sub
                                End If
                            Else
                                ' A new number: the dataset is rebuilt first so that the Stammgast
                                ' check below sees current data.
                                ButtonDataset_erstellen(0, 13)
                                ' A number held by a Stammgast table is refused, and the entry is
                                ' reset.
                                If Tischnummerzuordnung_Stammgast(CLng(zimmernr)) = True Then
                                    Dim cmb As New frmMessagebox(clsTrans.TransText(1512), clsTrans.TransText(1058).Trim, 4, 1)
                                    cmb.ShowDialog()
                                    cmdAbbrechen_Click(sender, e)
                                    button.BackColor = origBackColor
                                    button.ForeColor = origForecolor
                                    txtTischeingabe.Text = "0.00"
                                    txtTischeingabe.Focus()
                                    Exit Sub
                                End If
                                ' Both old links are removed before the new one is saved, so
                                ' neither the table nor the room ends up with two links. Example:
                                ' typing 5 on room 12 drops table 5's old room and room 12's old
                                ' table, stores 5→12, passes 5 as the table and 12 as bill
                                ' carrier.
                                If Tischnummerzuordnung_Tisch(CLng(zimmernr)) = True Then
                                    TischZimmerzugehoerigkeit_loeschen(CLng(zimmernr))
                                End If
                                If Tischnummerzuordnung_Zimmer(CLng(gedrueckt)) Then
                                    TischZimmerzugehoerigkeitZ_loeschen(CLng(gedrueckt))
                                End If
                                NeueZimmerzuordnung_speichern(CLng(zimmernr), CLng(gedrueckt))
                                Bitmap_sendback()
                                Tischnummer_uebergeben(zimmernr)
                                Rechnungstraeger_uebergeben(gedrueckt)
                            End If
                        Else
                            Dim cmb As New frmMessagebox(clsTrans.TransText(1513), clsTrans.TransText(1058).Trim, 4, 1)
                            cmb.ShowDialog()
                            cmdAbbrechen_Click(sender, e)
                            button.BackColor = origBackColor
                            button.ForeColor = origForecolor
                            txtTischeingabe.Text = "0.00"
                            txtTischeingabe.Focus()
                            Exit Sub
                        End If
                    End If
                End If
                ' Every accepted path in this branch ends here: the entry is cancelled, colours
                ' restored and the form closed in either case.
                cmdAbbrechen_Click(sender, e)
                button.BackColor = origBackColor
                button.ForeColor = origForecolor
                If mitKellnerschloss Then
                    Me.Close()
                Else
                    Me.Close()
                End If
            Else
                ' Non-Swiss culture: same flow as above, with a comma in the decimal test and
                ' "0,00" as reset value.
                If txtTischeingabe.Text = "" Then
                    Dim geaendert As Boolean = Tischnummerzuordnung_Zimmer(CLng(gedrueckt))
                    If geaendert = True Then
                    End If
                    Tischnummer_uebergeben(gedrueckt)

                    If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                        Rechnungstraeger_uebergeben(gedrueckt)
                    Else
                        Rechnungstraeger_uebergeben(0)
                    End If

                Else
                    ' "0,50" and similar entries clear the room's link; exactly "0,00" is treated
                    ' like an empty entry.
                    If Microsoft.VisualBasic.Mid(txtTischeingabe.Text, 1, 2) = "0," Then
                        If txtTischeingabe.Text <> "0,00" Then
                            If Tischnummerzuordnung_Zimmer(CLng(gedrueckt)) Then
                                TischZimmerzugehoerigkeitZ_loeschen(CLng(gedrueckt))
                            End If
                            Bitmap_sendback()
                            Dim cmb As New frmMessagebox(clsTrans.TransText(1514), clsTrans.TransText(1058).Trim, 4, 1)
                            cmb.ShowDialog()
                            cmdAbbrechen_Click(sender, e)
                            button.BackColor = origBackColor
                            button.ForeColor = origForecolor
                            txtTischeingabe.Text = "0,00"
                            txtTischeingabe.Focus()
                            Exit Sub
                        Else
                            Tischnummer_uebergeben(gedrueckt)
                            If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                                Rechnungstraeger_uebergeben(gedrueckt)
                            Else
                                Rechnungstraeger_uebergeben(0)
                            End If
                        End If
                    Else
                        ' Same guest/room/new-number decision as in the Swiss branch. CDbl here
                        ' reads a comma decimal under the current culture.
                        If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                            If Not Microsoft.VisualBasic.IsNumeric(Microsoft.VisualBasic.Trim(txtTischeingabe.Text)) Then
                                cmdAbbrechen_Click(sender, e)
                                button.BackColor = origBackColor
                                button.ForeColor = origForecolor
                                txtTischeingabe.Focus()
                                Exit Sub
                            End If
                            zimmernr = CDbl(Microsoft.VisualBasic.Trim(txtTischeingabe.Text))
                            If Tischnummer_alsGastvorhanden(Microsoft.VisualBasic.Trim(CStr(zimmernr))) = True Then
                                If zimmernr = gedrueckt Then
                                    Tischnummer_uebergeben(gedrueckt)
                                    If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                                        Rechnungstraeger_uebergeben(gedrueckt)
                                    Else
                                        Rechnungstraeger_uebergeben(0)
                                    End If
                                Else
                                    Dim cmb As New frmMessagebox(clsTrans.TransText(1510), clsTrans.TransText(1058).Trim, 4, 1)
                                    cmb.ShowDialog()
                                    cmdAbbrechen_Click(sender, e)
                                    button.BackColor = origBackColor
                                    button.ForeColor = origForecolor
                                    txtTischeingabe.Focus()
                                    Exit Sub
                                End If
                            ElseIf Tischnummer_alsZimmervorhanden(Microsoft.VisualBasic.Trim(CStr(zimmernr))) = True Then
                                If zimmernr = gedrueckt Then
                                    Tischnummer_uebergeben(gedrueckt)
                                    If Zimmernr_istStammgast(CLng(gedrueckt)) = False Then
                                        Rechnungstraeger_uebergeben(gedrueckt)
                                    Else
                                        Rechnungstraeger_uebergeben(0)
                                    End If
                                Else
                                    Dim cmb As New frmMessagebox(clsTrans.TransText(1511), clsTrans.TransText(1058).Trim, 4, 1)
                                    cmb.ShowDialog()
                                    cmdAbbrechen_Click(sender, e)
                                    button.BackColor = origBackColor
                                    button.ForeColor = origForecolor
                                    txtTischeingabe.Focus()
                                    Exit Sub
                                End If
                            Else
                                ButtonDataset_erstellen(0, 13)
                                If Tischnummerzuordnung_Stammgast(CLng(zimmernr)) = True Then
                                    Dim cmb As New frmMessagebox(clsTrans.TransText(1512), clsTrans.TransText(1058).Trim, 4, 1)
                                    cmb.ShowDialog()
                                    cmdAbbrechen_Click(sender, e)
                                    button.BackColor = origBackColor
                                    button.ForeColor = origForecolor
                                    txtTischeingabe.Text = "0,00"
                                    txtTischeingabe.Focus()
                                    Exit Sub
                                End If
                                If Tischnummerzuordnung_Tisch(CLng(zimmernr)) = True Then
                                    TischZimmerzugehoerigkeit_loeschen(CLng(zimmernr))
                                End If
                                If Tischnummerzuordnung_Zimmer(CLng(gedrueckt)) Then
                                    TischZimmerzugehoerigkeitZ_loeschen(CLng(gedrueckt))
                                End If
                                NeueZimmerzuordnung_speichern(CLng(zimmernr), CLng(gedrueckt))
                                Bitmap_sendback()
                                Tischnummer_uebergeben(zimmernr)
                                Rechnungstraeger_uebergeben(gedrueckt)
                            End If
                        Else
                            Dim cmb As New frmMessagebox(clsTrans.TransText(1513), clsTrans.TransText(1058).Trim, 4, 1)
                            cmb.ShowDialog()
                            cmdAbbrechen_Click(sender, e)
                            button.BackColor = origBackColor
                            button.ForeColor = origForecolor
                            txtTischeingabe.Text = "0,00"
                            txtTischeingabe.Focus()
                            Exit Sub
                        End If
                    End If
                End If
                ' Accepted paths end by cancelling the entry, restoring colours and closing the
                ' form.
                cmdAbbrechen_Click(sender, e)
                button.BackColor = origBackColor
                button.ForeColor = origForecolor
                If mitKellnerschloss Then
                    Me.Close()
                Else
                    Me.Close()
                End If
            End If
        End If
    End Sub
#End Region
#Region "Zimmer-Raum Mousedown"
    ''' <summary>
    ''' Handles a press on a room-area button. Pressing the button already active only re-shows its
    ''' panel. Pressing another one hides the old panel and loads the new one. It also restores the
    ''' colours of the previously pressed button and highlights this one in white.
    ''' </summary>
    Private Sub ZimmerRaum_Mousedown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim button As Button = DirectCast(sender, Button)
        vglButtonZimmer = button
        vglZimmeraktiv = True
        Panel_loeschen(True)
        btnZiffernblock.Text = clsTrans.TransText(1039)
        ' An open "split joined tables" action is reset first, and buttons are disabled.
        If Tischzusammenaufheben = True Then
            Einstellungen_zurueckstellen()
            Buttons_enablen(False)
        End If
        btnAufheben.ForeColor = Color.Aqua


        Dim c As Control
        Dim XX As Integer = button.Name.Length
        Dim zimmernummer As Integer
        btnbelTischevor.Visible = False
        btnbelTischezurueck.Visible = False
        ' Centres btnInfo over a span that starts btnZizu.Width plus 5 scaled pixels left of
        ' btnZizu and is two btnZizu widths plus one scaled pixel wide. Example with factor 1,
        ' btnZizu at Left 300 and Width 100, and btnInfo Width 80: 300 − 100 − 5 + CInt((200 + 1 −
        ' 80) / 2) = 195 + CInt(60.5) = 195 + 60 = 255. CInt rounds halves to even.
        btnInfo.Left = btnZizu.Left - btnZizu.Width - CInt(5 * FaktorAufloesungX) + CInt((btnZizu.Width + btnZizu.Width + CInt(1 * FaktorAufloesungX) - btnInfo.Width) / 2)
        btnInfo.Top = btnZizu.Top
        ' Buttons whose text starts with "Stamm" hide btnInfo and switch guest-info mode off.
        If button.Text.StartsWith("Stamm") Then
            btnInfo.BackColor = Color.FromArgb(0, 78, 152)
            btnInfo.Visible = False
            Stammgast_info = False
        Else
            btnInfo.Visible = True
            btnName.Visible = False
            chkTiBedG.Visible = False
        End If
        For Each c In Me.Controls
            If c.Name = "btnZiffernblockneu" Then
                c.BackColor = Color.Gold
                c.ForeColor = Color.Black
                Exit For
            End If
        Next
        ' The room number is everything after the first four characters of the button name, e.g.
        ' "Raum12" gives 12. A name with a non-numeric tail throws in CInt.
        zimmernummer = CInt(button.Name.Substring(4, XX - 4))
        ' Same button pressed again: only its panel is shown again and the entry box focused.
        If aktuellgedrueckterZimmerbutton = zimmernummer Then
            AktuellerPanel.Visible = True
            txtTischeingabe.Focus()
            btnName.Visible = False
            chkTiBedG.Visible = False
        Else
            Zuordnungsbuttons_zurueckstellen()
            ' When a room number was pressed earlier, the occupied-tables view is toggled off and
            ' on again around hiding the current panel.
            If Zimmernrgedrueckt Then
                belTische_Aufruf(False)
                AktuellerPanel.Visible = False
                belTische_Aufruf(True)
                btnName.Visible = False
                chkTiBedG.Visible = False
            End If
            belegteZimmer_fokusieren(True)
            ' Cancels any pending entry; Nothing is passed as event args.
            cmdAbbrechen_Click(sender, Nothing)
            ' aktPanel is read before Panel_auslesen loads the new room, so it still returns the
            ' panel being left.
            Dim AltesPanel As Panel = aktPanel()
            AltesPanel.Visible = False
            GleicherRaum = 0
            Panel_auslesen(zimmernummer)
            aktuellgedrueckterZimmerbutton = zimmernummer
            aktuelleZimmerbuttonnummer = aktuellgedrueckterZimmerbutton
            ' Restores the previously pressed button, found by its Tag. "Raum" buttons get their
            ' saved colours back only while no room number was pressed. "zimZ" buttons turn pale
            ' green only when one was. Substring(0, 4) needs every button name on the form to be
            ' at least four characters long.
            If Not origRaumnummer = 0 Then
                For Each c In Me.Controls
                    If TypeOf c Is Button Then
                        If c.Name.Substring(0, 4) = "Raum" Then
                            If CInt(c.Tag) = origRaumnummer Then
                                If Not Zimmernrgedrueckt Then
                                    c.BackColor = origRaumBackcolor
                                    c.ForeColor = origRaumForecolor
                                End If
                            End If
                        ElseIf c.Name.Substring(0, 4) = "zimZ" Then
                            If CInt(c.Tag) = origRaumnummer Then
                                If Zimmernrgedrueckt Then
                                    c.BackColor = Color.PaleGreen
                                    c.ForeColor = Color.Black
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' The colours are saved before the highlight, so the next press can restore them.
            origRaumBackcolor = button.BackColor
            origRaumForecolor = button.ForeColor
            origRaumnummer = CInt(button.Tag)
            button.BackColor = Color.White
            button.ForeColor = Color.Black
            Zimmernrgedrueckt = True
            txtTischeingabe.Focus()
        End If
    End Sub
#End Region
#Region "Bitmap_MouseDown"
    ''' <summary>
    ''' Starts a picture action according to the active mode: delete removes it at once; move and
    ''' resize record the grab point for MouseMove.
    ''' </summary>
    Private Sub Bitmap_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim bitmapname As String
        Try
            If pbLoeschen Then
                Dim PicBild As PictureBox = DirectCast(sender, PictureBox)
                bitmapname = Microsoft.VisualBasic.Trim(CStr(PicBild.Tag))
                ' The Tag holds the picture's stored name, which is trimmed and used as the key
                ' for deletion.
                Bitmap_loeschen(bitmapname)
                Tischplan_geaendert = True
                PicBild.Visible = False
                ' Delete mode stays on, so further pictures can be clicked away one after another.
                pbLoeschen = True
                Groupbox1_bearbeiten(True)
                Exit Sub
            End If

            If pbVerschieben Then
                Dim PicBild As PictureBox = DirectCast(sender, PictureBox)
                ' The start position is kept in BXAnfang/BYAnfang, and the picture is raised above
                ' its neighbours while dragged.
                BXAnfang = PicBild.Left
                BYAnfang = PicBild.Top
                PicBild.BringToFront()
                Picture_verschieben = True
                ' e.X and e.Y are relative to the picture, so MoveX/MoveY is the grab offset
                ' inside it.
                MoveX = e.X
                MoveY = e.Y
            End If

            If pbVeraendern Then
                Dim PicBild As PictureBox = DirectCast(sender, PictureBox)
                MoveX = e.X
                MoveY = e.Y
                ' The size at press time is the base that MouseMove adds the pointer delta to.
                bWidth = PicBild.Width
                bHeight = PicBild.Height
            End If

        Catch ex As Exception
            ' If the database was not found, the 1500 message is shown and the flag reset; any
            ' other error gets the 1501 message. Both pass "Fehler" back and close the form.
            If Datenbank_nichtgefunden = True Then
                Dim cmb As New frmMessagebox(clsTrans.TransText(1500) & ex.Message & "!", clsTrans.TransText(1058).Trim, 2, 1)
                cmb.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
                Exit Sub
            Else
                Dim cmb As New frmMessagebox(clsTrans.TransText(1501) & ex.Message & "!", clsTrans.TransText(1058).Trim, 2, 1)
                cmb.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
                Exit Sub
            End If
        End Try
    End Sub
#End Region
#Region "Bitmap_MouseMove"
    ''' <summary>
    ''' Drags or resizes the picture while the mouse moves, using the offsets recorded in
    ''' Bitmap_MouseDown.
    ''' </summary>
    Private Sub Bitmap_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim PicBild As PictureBox = DirectCast(sender, PictureBox)

        If Picture_verschieben Then
            ' Because the picture moves with the pointer, adding the delta keeps the grab point
            ' under the cursor. Example: grabbed at MoveX 10, the pointer at e.X 25 moves Left by
            ' 15, after which the pointer is again 10 pixels inside.
            PicBild.Left = CInt(PicBild.Left + (e.X - MoveX))
            PicBild.Top = CInt(PicBild.Top + (e.Y - MoveY))
        End If

        If pbVeraendern Then
            ' Resizing only follows while the left button is held.
            If Not e.Button = MouseButtons.Left Then Exit Sub

            ' The new height is used only if it stays above buttonMindestHeight. Example: bHeight
            ' 80, minimum 40, MoveY 30. At e.Y 0 the delta is −30 > −40, giving height 50. At e.Y
            ' −20 the delta is −50, the height keeps its value and is only raised to 40 if it was
            ' below.
            If CInt(e.Y - MoveY) > buttonMindestHeight - bHeight Then
                PicBild.Height = CInt(bHeight + (e.Y - MoveY))
            Else
                If PicBild.Height < buttonMindestHeight Then
                    PicBild.Height = buttonMindestHeight
                End If

            End If
            ' Width follows the same rule against buttonMindestWidth.
            If CInt(e.X - MoveX) > buttonMindestWidth - bWidth Then
                PicBild.Width = CInt(bWidth + (e.X - MoveX))
            Else
                If PicBild.Width < buttonMindestWidth Then
                    PicBild.Width = buttonMindestWidth
                End If
            End If
        End If

    End Sub
#End Region
#Region "Bitmap_Mouseup"
    ''' <summary>
    ''' Ends a move or resize: the picture is clamped into the plan, its new position or size saved
    ''' under its Tag name, and the active mode kept for the next picture.
    ''' </summary>
    Private Sub Bitmap_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim fertig As Boolean
        Dim veraendert As Boolean
        ' While a button or label is being created, picture edits are refused with a message.
        If Runden_Button_erzeugen Or Buttons_erzeugen Or lblAnlegen = True Then
            Dim cmb As New frmMessagebox(clsTrans.TransText(1515), clsTrans.TransText(1058).Trim, 4, 1)
            cmb.ShowDialog()
        Else
            If pbVerschieben = False And pbVeraendern = False Then Exit Sub
            Try
                ' Ends the drag so that further mouse moves no longer shift the picture.
                If pbVerschieben Then Picture_verschieben = False
                Dim PicBild As PictureBox = DirectCast(sender, PictureBox)
                ' Negative coordinates are clamped to 0 first, so the right and bottom checks
                ' below work from the left/top edge.
                If PicBild.Left < 0 Then PicBild.Left = 0
                If PicBild.Top < 0 Then PicBild.Top = 0
                ' A picture reaching maxXPosition is pushed back inside. When Buttons_veraendern
                ' is set, it is shrunk first. Example: max 1000, Left 950, Width 100 gives Width
                ' 50 at Left 950. Without that flag it gives Left 900 at Width 100.
                If PicBild.Left + PicBild.Width >= maxXPosition Then
                    If Buttons_veraendern Then
                        PicBild.Width = maxXPosition - PicBild.Left
                    End If
                    PicBild.Left = maxXPosition - PicBild.Width
                End If
                If PicBild.Top + PicBild.Height >= maxYPosition Then
                    If Buttons_veraendern Then
                        PicBild.Height = maxYPosition - PicBild.Top
                    End If
                    PicBild.Top = maxYPosition - PicBild.Height
                End If
                ' Only the kind of change in progress is saved, and the plan is marked changed.
                If pbVerschieben Then
                    PicturePositionsaenderungSpeichern(PicBild.Left, PicBild.Top, Microsoft.VisualBasic.Trim(CStr(PicBild.Tag)))
                    Tischplan_geaendert = True
                End If
                If pbVeraendern Then
                    PictureGroessenaenderungSpeichern(PicBild.Width, PicBild.Height, Microsoft.VisualBasic.Trim(CStr(PicBild.Tag)))
                    Tischplan_geaendert = True
                End If


                ' The mode flags are captured before Einstellungen_zurueckstellen and the captured
                ' one is set True again afterwards, so the same mode stays active after the reset.
                ' If both were set, only moving is restored.
                fertig = pbVerschieben
                veraendert = pbVeraendern
                Einstellungen_zurueckstellen()
                If fertig Then
                    pbVerschieben = True
                ElseIf veraendert Then
                    pbVeraendern = True
                End If

                ' The finished picture goes behind other controls again, undoing the BringToFront
                ' from MouseDown.
                PicBild.SendToBack()

            Catch ex As Exception
                If Datenbank_nichtgefunden = True Then
                    Dim cmb As New frmMessagebox(clsTrans.TransText(1500) & ex.Message & "!", clsTrans.TransText(1058).Trim, 2, 1)
                    cmb.ShowDialog()
                    Tischnummer_uebergeben("Fehler")
                    Datenbank_nichtgefunden = False
                    Me.Close()
                    Exit Sub
                Else
                    Dim cmb As New frmMessagebox(clsTrans.TransText(1501) & ex.Message & "!", clsTrans.TransText(1058).Trim, 2, 1)
                    cmb.ShowDialog()
                    Tischnummer_uebergeben("Fehler")
                    Me.Close()
                    Exit Sub
                End If
            End Try
        End If
    End Sub
#End Region
#Region "Label Mousedown"
    ''' <summary>
    ''' Starts a label action: delete mode removes the label at once, and move mode records the grab
    ''' point for Label_MouseMove.
    ''' </summary>
    Private Sub Label_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim labelname As String
        Try
            If lblLoeschen Then
                Dim lblName As Label = DirectCast(sender, Label)
                labelname = Microsoft.VisualBasic.Trim(CStr(lblName.Tag))
                ' The label's Tag is its stored name, trimmed and used as the deletion key; the
                ' label is then hidden.
                Label_loeschen(labelname)
                Tischplan_geaendert = True
                lblName.Visible = False
                ' Delete mode stays on for further labels.
                lblLoeschen = True
                Groupbox2_bearbeiten(True)
                Exit Sub
            End If

            If lblVerschieben Then
                Dim lblName As Label = DirectCast(sender, Label)
                ' Same move setup as for pictures: the start position and grab offset go into the
                ' shared fields, and Label_verschieben is set.
                BXAnfang = lblName.Left
                BYAnfang = lblName.Top
                lblName.BringToFront()
                Label_verschieben = True
                MoveX = e.X
                MoveY = e.Y
            End If

        Catch ex As Exception
            ' Errors are handled as in the picture handlers: message, "Fehler" passed back, form
            ' closed.
            If Datenbank_nichtgefunden = True Then
                Dim cmb As New frmMessagebox(clsTrans.TransText(1500) & ex.Message & "!", clsTrans.TransText(1058).Trim, 2, 1)
                cmb.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
                Exit Sub
            Else
                Dim cmb As New frmMessagebox(clsTrans.TransText(1501) & ex.Message & "!", clsTrans.TransText(1058).Trim, 2, 1)
                cmb.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
                Exit Sub
            End If
        End Try
    End Sub
#End Region
#Region "Label-Mousemove"
    ''' <summary>
    ''' Drags the label while Label_verschieben is set. Adding the pointer delta to Left/Top keeps
    ''' the grab offset from Label_MouseDown under the cursor.
    ''' </summary>
    Private Sub Label_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim lblSHape As Label = DirectCast(sender, Label)
        If Label_verschieben Then
            lblSHape.Left = CInt(lblSHape.Left + (e.X - MoveX))
            lblSHape.Top = CInt(lblSHape.Top + (e.Y - MoveY))
        End If

    End Sub
#End Region
End Class
