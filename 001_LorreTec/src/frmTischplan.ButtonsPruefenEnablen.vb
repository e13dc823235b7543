' Builds and maintains a table plan with one panel per room, and works out where to place, merge,
' enable, disable and rebuild the table buttons on those panels. Most methods first call
' ButtonDataset_erstellen with a room and a mode number, then read the data table that the call
' leaves in form-level state (dtRaumAuslesen, dtButtonsAuslesen, dtAllgemein,
' eingecheckteZimmerDT). Controls are told apart by the first characters of their Name ("Butt",
' "Zusa", "Text", "Raum", "zimZ"), and rebuilding means removing the matching controls and calling
' the Create methods again. Shared flags such as Tischzusammen, Neuaufbauen, Verschieben and
' Tischzusammenaufheben carry state between the position check, the cancel handler and the edit
' modes.
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form


    Private Sub Tischplan_ladenNeu()

        Dim eingecheckteRaum As Integer
        Dim raumVorhanden As Boolean
        Dim ladezimmer As Boolean = False
        raumVorhanden = False
        ' Reset before the room list is read, so a value left from an earlier load does not carry
        ' over into this one.
        Tischnummer_Fkt_GALRETOR = 0
        Tischplan = Me


        ' Mode 4 is requested before the loop below, because that loop walks dtRaumAuslesen.
        ButtonDataset_erstellen(AktuelleRaumnummer, 4)

        ' Looks for Aktueller_Raum among the listed rooms. Only the first row can be stored as the
        ' fallback, because ladezimmer is set after it; that first row is also the only one that
        ' reaches the Else branch. With rows 3, 5, 7 and Aktueller_Raum = 9, no row matches and
        ' the fallback is 3. With an empty table the fallback stays 0.
        For Each cRow In dtRaumAuslesen.Rows

            If ladezimmer = False Then
                If Aktueller_Raum = CInt(Trim(CType(cRow("RaumNummer"), String))) Then
                    raumVorhanden = True
                    Exit For
                Else

                    eingecheckteRaum = CInt(Trim(CType(cRow("RaumNummer"), String)))
                    ladezimmer = True
                End If
            Else

                If Aktueller_Raum = CInt(Trim(CType(cRow("RaumNummer"), String))) Then
                    raumVorhanden = True
                    Exit For
                End If
            End If
        Next

        ' When the current room is not in the list, the form switches to the first listed room and
        ' passes that number on before any panel is built.
        If Not raumVorhanden Then
            Aktueller_Raum = eingecheckteRaum
            Raumnummer_uebergeben(Aktueller_Raum)
            GleicherRaum = Aktueller_Raum 'losgelöst von Ipad muss aktueller Raum gleich Raum(Zimmer) sein
        End If


        ' Compares against AktuelleRaumnummer, not Aktueller_Raum, and collects every other room.
        ' Each of those rooms gets its own panel in the next loop.
        Dim arrRaumnummern As ArrayList = New ArrayList
        arrRaumnummern = New ArrayList
        For Each cRow In dtRaumAuslesen.Rows
            If Not AktuelleRaumnummer = CInt(Trim(CType(cRow("RaumNummer"), String))) Then
                arrRaumnummern.Add(CInt(Trim(CType(cRow("RaumNummer"), String))))
            End If
        Next


        ' Form_aufgebaut is set before the other room panels are created, and panelAktuellerRaum
        ' is fetched while the current room is still selected.
        ButtonDataset_erstellen(AktuelleRaumnummer, 5)
        Form_aufgebaut = True

        Dim panelAktuellerRaum As Panel = aktPanel()

        ' Per room, the dataset is reloaded in mode 1 for that room before its buttons, labels and
        ' bitmaps are created, because the Create calls work from what ButtonDataset_erstellen has
        ' just loaded.
        For Each raumNummer As Integer In arrRaumnummern

            ButtonDataset_erstellen(raumNummer, 1)

            Dim panelgewaehlterRaum As Panel = aktPanel(raumNummer)
            CreateButtons(panelgewaehlterRaum)
            CreateLabel(panelgewaehlterRaum)
            CreateBitmap(panelgewaehlterRaum)
            Panel_aktivieren(raumNummer)
        Next


        ' The mode-5 reload for the current room must follow the loop, because the loop left the
        ' dataset filled for the last other room.
        ButtonDataset_erstellen(AktuelleRaumnummer, 5) 'RaumnummerTags einlesen
        Dim eingecheckt As Boolean = False
        If eingecheckteZimmerDT.Rows.Count = 0 Then
            eingecheckt = False
        Else
            eingecheckt = True
        End If

        ' The current room's panel is hidden only when the form was started with a room and at
        ' least one room is checked in. In that case GleicherRaum is cleared. In every other case
        ' the panel stays visible.
        If mitZimmergestartet Then   'fix Restaurantansicht anzeigen
            If eingecheckt Then
                panelAktuellerRaum.Visible = False
                GleicherRaum = 0
            Else

                panelAktuellerRaum.Visible = True
            End If
        Else

            panelAktuellerRaum.Visible = True
        End If


    End Sub

    ''' <summary>
    ''' Kultur_Schweiz selects the decimal separator: a point here, a comma otherwise. Empty input
    ''' is replaced by the zero placeholder and nothing is passed on. Input starting with "0." or
    ''' "0," also leaves without passing anything. Other text, for example "12.5", is trimmed,
    ''' converted implicitly to Double and handed to Tischnummer2_uebergeben.
    ''' </summary>
    Public Function Tischnummer_ermitteln() As Int64
        If Kultur_Schweiz Then
            If txtTischeingabe.Text = "" Then txtTischeingabe.Text = "0.00"
            If txtTischeingabe.Text <> "0.00" Then
                If txtTischeingabe.Text.StartsWith("0.", StringComparison.Ordinal) Then
                    Exit Function
                End If
                Dim tnummer As Double = Trim(txtTischeingabe.Text)
                Call Tischnummer2_uebergeben(tnummer)
            End If
        Else
            If txtTischeingabe.Text = "" Then txtTischeingabe.Text = "0,00"
            If txtTischeingabe.Text <> "0,00" Then
                If txtTischeingabe.Text.StartsWith("0,", StringComparison.Ordinal) Then
                    Exit Function
                End If
                Dim tnummer As Double = Trim(txtTischeingabe.Text)
                Call Tischnummer2_uebergeben(tnummer)
            End If
        End If
    End Function

    ''' <summary>
    ''' The preset table string is kept only while isTischvor is True. Otherwise it is cleared, so a
    ''' stale value cannot outlive the flag.
    ''' </summary>
    Public Sub Tischnummer_einstellen(ByVal tischnummer As String, ByVal isTischvor As Boolean)
        isTischvorgabe = isTischvor
        If isTischvor Then
            strTischvorgabe = tischnummer
        Else
            strTischvorgabe = String.Empty
        End If
    End Sub


    ''' <summary>
    ''' FlatStyle is looked up by reflection because it is not a member of Control. Every descendant
    ''' that has the property gets FlatStyle.System, but ctrl itself is not changed. Since the
    ''' method calls itself for each container, EnableVisualStyles and DoEvents run again at every
    ''' nesting level.
    ''' </summary>
    Shared Sub SetSystemStyle(ByVal ctrl As Control)
        Application.EnableVisualStyles()
        Application.DoEvents()

        For Each ctrlb As Control In ctrl.Controls
            Dim pi As Reflection.PropertyInfo = ctrlb.GetType().GetProperty("FlatStyle")
            If pi IsNot Nothing Then
                pi.SetValue(ctrlb, FlatStyle.System, Nothing)
            End If

            If ctrlb.Controls.Count > 0 Then
                SetSystemStyle(ctrlb)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tests whether the dropped button rectangle (bx, by, bw, bh) overlaps another visible table
    ''' button on the current panel. Touching edges count as overlap. Example: a target with Left =
    ''' 100 and Width = 50 is hit horizontally for any bx from 60 to 150 when bw = 40.
    ''' </summary>
    Public Sub ButtonPosition_pruefen(ByVal bx As Integer, ByVal by As Integer, ByVal bw As Integer, ByVal bh As Integer, ByVal bname As String, ByVal sender As Object, ByVal ovalButton As Boolean, ByVal bText As String, ByVal Zizugeordnet As Boolean)
        ' The confirmation box is created once before the loop. It is disposed on both exits: the
        ' early return when Loeschen is set, and the normal end after the loop.
        Dim frmMessage As frmMessagebox = New frmMessagebox(clsTransTischplan.clsTrans.TransText(1522), clsTransTischplan.clsTrans.TransText(1058).Trim, 5, 2)
        Tisch_nichtzusammengelegt = False
        Dim tpanel As Panel = aktPanel()
        For Each ctrl As Control In tpanel.Controls
            If ctrl.Name.Substring(0, 4) = "Butt" Then
                If ctrl.Name = bname Then
                Else
                    If Not ctrl.Visible Then Continue For
                    If bx >= (ctrl.Left - bw) And bx <= (ctrl.Left + ctrl.Width) Then
                        If by >= (ctrl.Top - bh) And by <= (ctrl.Top + ctrl.Height) Then
                            ' While merges are being undone, overlaps are ignored and no target is
                            ' picked.
                            If Tischzusammenaufheben Then
                                Continue For
                            End If
                            ' Only targets whose name contains no comma can be merged into.
                            Dim position As Integer = ctrl.Name.IndexOf(",")
                            If position = -1 Then
                                ' The refusal checks run in a fixed order, and the first true
                                ' condition wins. Each refusal sets Tischzusammen and
                                ' Tisch_nichtzusammengelegt and stops the scan, so at most one
                                ' overlapping target is ever handled. Only after all checks pass
                                ' is the user asked.
                                If Loeschen Then
                                    frmMessage.Dispose()
                                    Exit Sub
                                ElseIf Zizugeordnet Then
                                    Tischzusammen = True
                                    Tisch_nichtzusammengelegt = True
                                    Exit For
                                ElseIf zusammengelegteTische_ausgeben(Trim(bname)) Then
                                    Tischzusammen = True
                                    Tisch_nichtzusammengelegt = True
                                    Exit For
                                ElseIf Tischbezeichnung_ausgeben(Trim(ctrl.Name)) Then
                                    Tischzusammen = True
                                    Tisch_nichtzusammengelegt = True
                                    Exit For
                                ElseIf Tisch_belegt(Trim(bText)) Then
                                    Tischzusammen = True
                                    Tisch_nichtzusammengelegt = True
                                    Exit For
                                ElseIf frmMessage.ShowDialog = Windows.Forms.DialogResult.Yes Then
                                    Tisch_nicht_oeffnen = True
                                    If ovalButton Then
                                        Dim ButtonKlick As OvalButton = CType(sender, OvalButton)
                                        Call Tischzusammenlegen_speichern(ctrl.Name, CType(ButtonKlick.Tag, String))
                                        Tischzusammen = True
                                        Call Tischzusammenlegen(CType(ButtonKlick.Tag, String), 0)
                                        ButtonKlick.Visible = False
                                    Else
                                        Dim ButtonKlick As Button = CType(sender, Button)
                                        Call Tischzusammenlegen_speichern(ctrl.Name, CType(ButtonKlick.Tag, String))
                                        Tischzusammen = True
                                        Call Tischzusammenlegen(CType(ButtonKlick.Tag, String), 0)
                                        ButtonKlick.Visible = False
                                    End If

                                    Neuaufbauen = IstTisch_rund(ctrl.Name)

                                    btnAufheben.ForeColor = Color.Aqua
                                    Exit For
                                Else

                                    ' Declining the dialog is treated like a refusal.
                                    Tischzusammen = True
                                    Tisch_nichtzusammengelegt = True
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        frmMessage.Dispose()

        ' When the target was round, Neuaufbauen is consumed here. The cancel handler runs first,
        ' and the edit flags (move mode, or unmerge mode) are then set again so they stay active
        ' after the cancel.
        If Neuaufbauen Then
            Neuaufbauen = False
            If Verschieben Then
                Call cmdAbbrechen_Click(Nothing, Nothing)
                Call rdButtons_bearbeiten(True)
                Buttons_verschieben = True
                buttonVerschieben = True
            ElseIf Tischzusammenaufheben Then
                Call cmdAbbrechen_Click(Nothing, Nothing)
                Tischzusammenaufheben = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a drag from (XAnfang, YAnfang) to (XEnde, YEnde) into a rectangle that works in any
    ''' drag direction. Only the end point is clamped, to maxXPosition and maxYPosition. Example:
    ''' XAnfang = 200 and XEnde = 150 give width 50 at x = 150.
    ''' </summary>
    Private Sub Button_Position_berechnen()


        If XEnde >= maxXPosition Then XEnde = maxXPosition
        If YEnde >= maxYPosition Then YEnde = maxYPosition


        If XAnfang <= XEnde Then
            rButtonWidth = XEnde - XAnfang
            buttonXPos = XAnfang
        Else
            rButtonWidth = XAnfang - XEnde
            buttonXPos = XEnde
        End If


        If YAnfang <= YEnde Then
            rButtonHeight = YEnde - YAnfang
            buttonYPos = YAnfang
        Else
            rButtonHeight = YAnfang - YEnde
            buttonYPos = YEnde
        End If

        'Zusatzelemente
        If Zusatzelement Then
            If Runden_Button_erzeugen Then
                If rButtonWidth < 12 Then
                    rButtonWidth = txtLaenge.Text
                End If
                If rButtonHeight < 12 Then
                    rButtonHeight = txtHoehe.Text
                End If
            Else
                If rButtonWidth < 3 Then
                    rButtonWidth = txtLaenge.Text
                End If
                If rButtonHeight < 3 Then
                    rButtonHeight = txtHoehe.Text
                End If
            End If
        Else
            If rButtonWidth < buttonMindestWidth Then
                rButtonWidth = buttonMindestWidth
            End If
            If rButtonHeight < buttonMindestHeight Then
                rButtonHeight = buttonMindestHeight
            End If

        End If

    End Sub

    ''' <summary>
    ''' rbNormal is always checked first, so locking the choice also resets it to normal.
    ''' </summary>
    Private Sub rdButtons_bearbeiten(ByVal Sperren As Boolean)
        rbNormal.Checked = True
        If Sperren Then
            rbNormal.Enabled = False
            rbFlach.Enabled = False
        Else
            rbNormal.Enabled = True
            rbFlach.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The tag is trimmed before it is tested; a tag beginning with "Zusatz" yields False.
    ''' </summary>
    Private Function Button_enabled(ByVal bTag As String) As Boolean
        bTag = Trim(bTag)
        Select Case bTag.Substring(0, 6)
            Case "Zusatz" : Button_enabled = False
            Case Else : Button_enabled = True
        End Select
    End Function

    ''' <summary>
    ''' Wert = True only enables the listed control types. Wert = False rebuilds the current panel:
    ''' unnamed buttons, "Butt" and "Zusa" buttons, every OvalButton, "Text" labels and every
    ''' PictureBox are removed, and then buttons, labels and bitmaps are created again.
    ''' </summary>
    Private Sub Buttons_enablen(ByVal Wert As Boolean)
        Dim MyPanel As Panel = aktPanel()

        If Wert Then

            For Each ctrl As Control In MyPanel.Controls
                If TypeOf (ctrl) Is Button Then


                    ctrl.Enabled = True
                ElseIf TypeOf (ctrl) Is OvalButton Then


                    ctrl.Enabled = True
                ElseIf TypeOf (ctrl) Is Label Then


                    ctrl.Enabled = True
                ElseIf TypeOf (ctrl) Is PictureBox Then

                    ctrl.Enabled = True
                ElseIf TypeOf (ctrl) Is Panel Then

                    ctrl.Enabled = True

                End If
            Next
        Else
            Dim delCtrlList As New ArrayList
            MyPanel = aktPanel()
            For Each ctrl As Control In MyPanel.Controls
                If TypeOf (ctrl) Is Button Then
                    If ctrl.Name = "" Then
                        delCtrlList.Add(ctrl)
                    Else
                        Select Case ctrl.Name.Substring(0, 4)
                            Case "Butt", "Zusa"
                                delCtrlList.Add(ctrl)
                        End Select
                    End If
                ElseIf TypeOf (ctrl) Is OvalButton Then
                    delCtrlList.Add(ctrl)
                ElseIf TypeOf (ctrl) Is Label Then
                    Select Case ctrl.Name.Substring(0, 4)
                        Case "Text" : delCtrlList.Add(ctrl)
                    End Select
                ElseIf TypeOf (ctrl) Is PictureBox Then
                    delCtrlList.Add(ctrl)
                End If
            Next

            ' Removal runs in a second loop, because removing from Controls while enumerating it
            ' would change the collection being iterated.
            For Each ctrl As Control In delCtrlList
                MyPanel.Controls.Remove(ctrl)
            Next

            ' Occupied tables are read again before the controls are recreated.
            BelegteTische_einlesen()


            CreateButtons()
            CreateLabel()
            CreateBitmap()
        End If
    End Sub

    ''' <summary>
    ''' Narrower than Buttons_enablen: only "Butt" buttons and oval buttons are replaced. Labels,
    ''' bitmaps and extra elements stay on the panel.
    ''' </summary>
    Private Sub nurButtons_neuaufbauen()
        Dim MyPanel As Panel
        Dim delCtrlList As New ArrayList
        MyPanel = aktPanel()
        For Each ctrl As Control In MyPanel.Controls
            If TypeOf (ctrl) Is Button Then
                If ctrl.Name = "" Then
                Else
                    Select Case ctrl.Name.Substring(0, 4)
                        Case "Butt" : delCtrlList.Add(ctrl)
                    End Select
                End If
            ElseIf TypeOf (ctrl) Is OvalButton Then
                If ctrl.Name = "" Then
                Else
                    Select Case ctrl.Name.Substring(0, 4)
                        Case "Butt" : delCtrlList.Add(ctrl)
                    End Select
                End If
            End If
        Next

        For Each ctrl As Control In delCtrlList
            MyPanel.Controls.Remove(ctrl)
        Next

        BelegteTische_einlesen()
        CreatenurButtons()
    End Sub

    ''' <summary>
    ''' Works on the form's own controls rather than a room panel, and removes the "Raum" buttons
    ''' instead of disabling them.
    ''' </summary>
    Private Sub Raum_disablen()
        Dim delCtrlList As New ArrayList
        For Each ctrl As Control In Me.Controls
            If TypeOf (ctrl) Is Button Then
                If ctrl.Name = "" Then
                Else
                    Select Case ctrl.Name.Substring(0, 4)
                        Case "Raum" : delCtrlList.Add(ctrl)
                    End Select
                End If
            End If
        Next

        For Each ctrl As Control In delCtrlList
            Me.Controls.Remove(ctrl)
        Next
    End Sub

    ''' <summary>
    ''' Same pattern as Raum_disablen. The prefix "zimZ" is compared case-sensitively.
    ''' </summary>
    Private Sub Zimmer_disablen()
        Dim delCtrlList As New ArrayList
        For Each ctrl As Control In Me.Controls
            If TypeOf (ctrl) Is Button Then
                If ctrl.Name = "" Then
                Else
                    Select Case ctrl.Name.Substring(0, 4)
                        Case "zimZ" : delCtrlList.Add(ctrl)
                    End Select
                End If
            End If
        Next

        For Each ctrl As Control In delCtrlList
            Me.Controls.Remove(ctrl)
        Next
    End Sub


    ''' <summary>
    ''' Unnamed buttons keep their state. Extra elements are disabled and every other named button
    ''' on the form itself is enabled.
    ''' </summary>
    Private Sub NurButtons_enablen()
        For Each ctrl As Control In Me.Controls
            If TypeOf (ctrl) Is Button Then
                If ctrl.Name = "" Then
                Else
                    Select Case ctrl.Name.Substring(0, 4)
                        Case "Zusa" : ctrl.Enabled = False
                        Case Else : ctrl.Enabled = True
                    End Select
                End If
            ElseIf TypeOf (ctrl) Is OvalButton Then
                If ctrl.Name = "" Then
                Else
                    Select Case ctrl.Name.Substring(0, 4)
                        Case "Zusa" : ctrl.Enabled = False
                        Case Else : ctrl.Enabled = True
                    End Select
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same rule as NurButtons_enablen, applied to the controls of the current room panel.
    ''' </summary>
    Public Sub Zusatzelemente_disablen()
        For Each ctrl As Control In aktPanel().Controls
            If TypeOf (ctrl) Is Button Then
                If ctrl.Name = "" Then
                Else
                    Select Case ctrl.Name.Substring(0, 4)
                        Case "Zusa" : ctrl.Enabled = False
                        Case Else : ctrl.Enabled = True
                    End Select
                End If
            ElseIf TypeOf (ctrl) Is OvalButton Then
                If ctrl.Name = "" Then
                Else
                    Select Case ctrl.Name.Substring(0, 4)
                        Case "Zusa" : ctrl.Enabled = False
                        Case Else : ctrl.Enabled = True
                    End Select
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The first row whose trimmed ButtonTag equals obTag decides the result; obTag itself is not
    ''' trimmed. The result is True for a TischButton or TischRund value of 1. When no row matches,
    ''' the function's default False is returned.
    ''' </summary>
    Public Function TischButton_ausgeben(ByVal obTag As String) As Boolean
        For Each cRow In dtButtonsAuslesen.Rows
            If obTag = Trim(CType(cRow("ButtonTag"), String)) Then
                If 1 = CType(cRow("TischButton"), Int32) Then
                    Return True
                ElseIf 1 = CType(cRow("TischRund"), Int32) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
        Return TischButton_ausgeben
    End Function

    ''' <summary>
    ''' Returns False only when TischButton is 1, so a round-table row counts as flat. When no row
    ''' matches, the result is False.
    ''' </summary>
    Public Function TischButton_Flach(ByVal obTag As String) As Boolean
        For Each cRow In dtButtonsAuslesen.Rows
            If obTag = Trim(CType(cRow("ButtonTag"), String)) Then
                If 1 = CType(cRow("TischButton"), Int32) Then
                    Return False
                Else
                    Return True
                End If
            End If
        Next
        Return TischButton_Flach
    End Function

    ''' <summary>
    ''' A matching row with a nonzero Winkel counts as rotated. When no row matches, the result is
    ''' False.
    ''' </summary>
    Public Function ovalerButton_rotiert(ByVal obTag As String) As Boolean
        For Each cRow In dtButtonsAuslesen.Rows
            If obTag = Trim(CType(cRow("ButtonTag"), String)) Then
                If 0 = CType(cRow("Winkel"), Int32) Then
                    Return False
                Else
                    Return True
                End If
            End If
        Next
        Return ovalerButton_rotiert
    End Function


    Public Sub Alle_Tischnummern()
        Dim Zaehler As Integer = 0
        ' Mode 9 fills dtAllgemein. The first loop only sizes the array from the row count. ReDim
        ' with n gives n + 1 slots, so 3 rows leave index 3 empty. With no rows the array is
        ' neither resized nor refilled.
        ButtonDataset_erstellen(0, 9)

        For Each cRow In dtAllgemein.Rows
            Dim anzahl As Integer = cRow.Table.Rows.Count
            ReDim AlleTischnummern(anzahl)
            Exit For
        Next

        For Each cRow In dtAllgemein.Rows
            Dim neueTischnummer As String = Trim(CType(cRow("Bezeichnung"), String))
            AlleTischnummern.SetValue(neueTischnummer, Zaehler)
            Zaehler += 1
        Next

    End Sub

    ''' <summary>
    ''' Reloads dtAllgemein on every call and compares both sides trimmed. It returns True at the
    ''' first match, and False for no match or an empty table.
    ''' </summary>
    Public Function Tischnummer_vorhanden(ByVal Tinummer As String) As Boolean
        Dim Zaehler As Integer = 0
        ButtonDataset_erstellen(0, 9)
        For Each cRow In dtAllgemein.Rows
            If Trim(CType(cRow("Bezeichnung"), String)) = Trim(Tinummer) Then
                Tischnummer_vorhanden = True
                Return Tischnummer_vorhanden
            Else
                Tischnummer_vorhanden = False
            End If
        Next
        Return Tischnummer_vorhanden
    End Function


End Class
