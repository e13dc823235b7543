' Mouse handlers for the table-plan form let the user draw a rubber-band rectangle on the current
' panel and create a label, a round button or a rectangular button in its place, and let the user
' drop a dragged label within the plan area. Panel_MouseDown records the start point and decides
' through AusserhalbdesBereichs whether the later MouseMove and MouseUp events on the panel act at
' all. Panel_MouseMove only draws the dashed frame, and Panel_MouseUp checks the room state before
' building and saving the new element. Every change sets Tischplan_geaendert, and any exception
' shows a message, reports "Fehler" through Tischnummer_uebergeben and closes the form.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    Private Sub Label_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Drops are handled only while label moving is active, so a MouseUp from a plain click is
        ' ignored.
        If lblVerschieben = False Then Exit Sub
        Try
            If lblVerschieben = True Then Label_verschieben = False

            Dim l1 As Label = CType(sender, Label)


            ' Clamps the label into the rectangle from 0 to maxXPosition by 0 to maxYPosition. For
            ' example, with maxXPosition 800, a label 100 wide dropped at Left 750 ends 850 past
            ' the edge and is moved back to Left 700.
            If l1.Left < 0 Then l1.Left = 0
            If l1.Top < 0 Then l1.Top = 0
            If (l1.Left + l1.Width) >= maxXPosition Then l1.Left = maxXPosition - l1.Width
            If (l1.Top + l1.Height) >= maxYPosition Then l1.Top = maxYPosition - l1.Height


            ' Saves the clamped position and not the raw drop point, keyed by the trimmed Tag,
            ' which identifies the label in storage.
            LabelPositionsaenderungSpeichern(l1.Left, l1.Top, Trim(l1.Tag))
            Tischplan_geaendert = True
            Einstellungen_zurueckstellen(True)
            Zusatzelemente_disablen()

            lblVerschieben = True

        Catch ex As Exception
            ' A missing database gets text 1500 and clears the flag before closing. Any other
            ' error gets text 1501, and in both cases "Fehler" is passed on before the form
            ' closes.
            If Datenbank_nichtgefunden = True Then
                Dim f As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1500) & ex.Message & "!", _
                clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                f.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
                Exit Sub
            Else
                Dim f As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1501) & ex.Message & "!", _
                clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                f.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
            End If
        End Try

    End Sub

    Private Sub Panel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Focus moves to TextBox1 so the click does not leave focus on a control of the plan.
        TextBox1.Focus()
        XAnfang = e.X
        YAnfang = e.Y
        ' A press at or beyond the plan's right or bottom limit marks the gesture as out of range,
        ' and the panel's MouseMove and MouseUp handlers then return at once.
        If XAnfang >= maxXPosition Then
            AusserhalbdesBereichs = True
            Exit Sub
        ElseIf YAnfang >= maxYPosition Then
            AusserhalbdesBereichs = True
            Exit Sub
        Else
            ' A non-left press returns before AusserhalbdesBereichs is reset, so the flag keeps
            ' its value from the previous gesture.
            If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub
            AusserhalbdesBereichs = False
            ' The start point is kept at least at offsetX/offsetY. The end starts equal to it, so
            ' the first frame erased in MouseMove has zero size.
            startX = Math.Max(e.X, offsetX)
            startY = Math.Max(e.Y, offsetY)
            endX = startX
            endY = startY
        End If

    End Sub

    Private Sub Panel_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If AusserhalbdesBereichs = True Then Exit Sub


        ' A frame is drawn only while one of the three creation modes is active and the left
        ' button is held.
        If Buttons_erzeugen = True Or Runden_Button_erzeugen = True Or lblAnlegen = True Then

            If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

            Dim r As Drawing.Rectangle
            Dim pt As Drawing.Point
            pt = New Point(startX, startY)

            'Convert firstpoint from Client coordinates to Screen
            pt = Me.PointToScreen(pt)

            'Calculate rectangle in screen coordinates
            r = New System.Drawing.Rectangle(pt.X, pt.Y, endX - startX, endY - startY)

            'Clear old rectangle
            ControlPaint.DrawReversibleFrame(r, Color.Black, System.Windows.Forms.FrameStyle.Dashed)

            'endpoint changed
            endX = Math.Min(e.X, Me.Width)
            ' The end point is limited to the form's width and height. A drag to the left or
            ' upward gives a negative width or height.
            endY = Math.Min(e.Y, Me.Height)

            'calculate rectangle in screen coordinates
            r = New System.Drawing.Rectangle(pt.X, pt.Y, endX - startX, endY - startY)

            'draw new rectangle
            ControlPaint.DrawReversibleFrame(r, Color.Black, System.Windows.Forms.FrameStyle.Dashed)

        End If
    End Sub

    Private Sub Panel_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try
            Dim Panel1 As Panel = aktPanel()

            If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

            If AusserhalbdesBereichs = True Then Exit Sub

            ' The room checks run before any creation mode is used. Each refreshes the panel and
            ' form first, which repaints over the reversible frame left on screen, and then shows
            ' its message.
            If Raumbutton_weiss() = False Then

                Panel1.Refresh()
                Me.Refresh()
                Dim f As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1516), _
                clsTransTischplan.clsTrans.TransText(1058).Trim, 3, 1)
                f.ShowDialog()
                Exit Sub
            End If


            If Buttons_erzeugen = True Or Runden_Button_erzeugen = True Or lblAnlegen = True Then
                If AktuelleRaumnummer = 0 Then
                    Panel1.Refresh()
                    Me.Refresh()
                    Dim f As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1517), _
                    clsTransTischplan.clsTrans.TransText(1058).Trim, 3, 1)
                    f.ShowDialog()
                    Exit Sub
                End If

            End If


            If lblAnlegen = True Then
                ' A label needs text. An empty txtText shows text 1518 and returns focus there so
                ' the user can type it.
                If txtText.Text = "" Then
                    Panel1.Refresh()
                    Me.Refresh()
                    Dim f As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1518), _
                    clsTransTischplan.clsTrans.TransText(1058).Trim, 3, 1)
                    f.ShowDialog()
                    txtText.Focus()
                    Exit Sub
                Else
                    Label_anlegen(sender, e)
                    Tischplan_geaendert = True
                End If


            ElseIf Runden_Button_erzeugen = True Or ButtonAussehen = True Then

                ' The rotation angle is reset to 0 so the new round button is not created with the
                ' angle of an earlier element.
                clsRotieren.rotWinkel = 0
                Runder_Button(sender, e)
                Tischplan_geaendert = True

                Panel1.Refresh()
                Me.Refresh()

            ElseIf Buttons_erzeugen = True Then
                Dim iButton As Integer = 1
                Dim NListe As Integer = 1
                Dim iIndex As Integer = 1

                Dim btn As New Button

                'Variable für den neuen Button festlegen 
                For Each cRow In dtAllgemein.Rows

                    If iButton >= CInt(cRow("ID")) Then
                        iButton = iButton + 1
                        NListe = iButton

                    ElseIf iButton < CInt(cRow("ID")) Then

                        NListe = iButton
                    End If
                Next

                ' The index saved for a new rectangular button is always 0.
                iIndex = 0

                XEnde = e.X

                YEnde = e.Y

                ' Width and height come from the values left by Button_Position_berechnen after it
                ' has the end point in XEnde/YEnde.
                Button_Position_berechnen()
                buttonHeightRaum = rButtonWidth
                ButtonHeight = rButtonHeight

                ' A button that would reach past the limit is shifted back by the overflow. With
                ' startX 750, width 100 and maxXPosition 800, buttonXPos moves left by 50.
                If (startX + buttonHeightRaum) > maxXPosition Then
                    buttonXPos = buttonXPos - ((startX + buttonHeightRaum) - maxXPosition)
                End If
                If (startY + ButtonHeight) > maxYPosition Then
                    buttonYPos = buttonYPos - ((startY + ButtonHeight) - maxYPosition)
                End If

                btn.SetBounds(buttonXPos, buttonYPos, buttonHeightRaum, ButtonHeight)
                btn.ForeColor = Color.Yellow
                ' The font size follows the horizontal resolution factor. For example, a factor of
                ' 1.5 gives 14.625 points.
                btn.Font = New Font("Arial", CSng(9.75 * FaktorAufloesungX), FontStyle.Regular)

                If Zusatzelement = False Then

                    btn.Text = ""
                    ' Tag and Name both carry the generated text, so the element can later be
                    ' identified by either.
                    btn.Tag = "Button " & NListe & ""
                    btn.Name = "Button " & NListe & ""
                    Dim ButtonText As String = "Button " & NListe & ""
                    Dim StartFarbe As Integer = System.Drawing.Color.Green.ToArgb
                    Dim EndFarbe As Integer = System.Drawing.Color.Green.ToArgb
                    btn.BackColor = System.Drawing.Color.Green

                    ' Start and end colour are saved with the same value, green here and blue for
                    ' a supplementary element.
                    NeuenButton_speichern(NListe, iIndex, buttonXPos, buttonYPos, ButtonText, _
                    StartFarbe, EndFarbe, 0, False, 1)

                    ' The new button is wired to the same Button_Mouse handlers that the other
                    ' buttons on the plan use.
                    AddHandler btn.MouseUp, AddressOf Button_MouseUp
                    AddHandler btn.MouseMove, AddressOf Button_MouseMove
                    AddHandler btn.MouseDown, AddressOf Button_MouseDown

                    Panel1.Controls.Add(btn)
                Else
                    btn.Text = ""
                    btn.Tag = "Zusatzelement " & NListe & ""
                    btn.Name = "Zusatzelement " & NListe & ""
                    Dim ButtonText As String = "Zusatzelement " & NListe & ""
                    Dim StartFarbe As Integer = System.Drawing.Color.Blue.ToArgb
                    Dim EndFarbe As Integer = System.Drawing.Color.Blue.ToArgb
                    btn.BackColor = System.Drawing.Color.Blue
                    ' Supplementary elements are added disabled, so they do not respond to clicks.
                    btn.Enabled = False

                    NeuenButton_speichern(NListe, iIndex, buttonXPos, buttonYPos, ButtonText, _
                    StartFarbe, EndFarbe, 0, False, 1)

                    AddHandler btn.MouseUp, AddressOf Button_MouseUp
                    AddHandler btn.MouseMove, AddressOf Button_MouseMove
                    AddHandler btn.MouseDown, AddressOf Button_MouseDown

                    Panel1.Controls.Add(btn)
                End If

                Tischplan_geaendert = True

                Panel1.Refresh()
                Me.Refresh()

            End If

        Catch ex As Exception
            If Datenbank_nichtgefunden = True Then
                Dim f As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1500) & ex.Message & "!", _
                clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                f.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Datenbank_nichtgefunden = False
                Me.Close()
                Exit Sub
            Else
                Dim f As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1501) & ex.Message & "!", _
                clsTransTischplan.clsTrans.TransText(1058).Trim, 2, 1)
                f.ShowDialog()
                Tischnummer_uebergeben("Fehler")
                Me.Close()
            End If
        End Try
    End Sub

End Class
