' Saves edits from the table plan form to the SQL tables Raum, Tischplan, Label and Bitmaps. Most
' methods follow one pattern: build a parameterised command whose parameters are bound to
' DataTable source columns, change the matching row in the form's in-memory table, assign the
' command to the shared data adapter, and call Update so that only changed rows are written. All
' commands use connButtonTP, and each method leaves it closed. After saving, the table, room and
' room-order methods rebuild the plan through ButtonDataset_erstellen, while the three position
' methods only write.
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports System.Security.Cryptography


Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds a new room row to dtRaumAuslesen and inserts it through raumDa, using the font Arial at
    ''' size 8.25 and rFarbe2 as the font colour. Only after a successful insert does it make the
    ''' new room current and rebuild the plan for it. On failure the row is taken back out of the
    ''' table, so a later Update does not try to insert it again.
    ''' </summary>
    Private Sub NeuenRaum_speichern(ByVal rNummer As Integer, ByVal rBezeichnung As String, ByVal rFarbe As Integer, ByVal rFarbe2 As Integer, ByVal rIx As Integer)

        Dim cmdstrRaum As String = "INSERT INTO Raum (RaumIndex,RaumNummer, RaumBezeichnung, RaumFarbe, RaumSchriftart, SchriftGroesse, SchriftFarbe) values (@p1,@p2,@p3,@p4,@p5,@p6,@p7)"
        Dim insertRaum As SqlCommand = New SqlCommand(cmdstrRaum, connButtonTP)
        ' Each parameter names its DataTable source column, so raumDa.Update takes the values from
        ' the row being inserted rather than from values set here.
        insertRaum.Parameters.Add("@p1", SqlDbType.Int, 4, "RaumIndex")
        insertRaum.Parameters.Add("@p2", SqlDbType.Int, 4, "RaumNummer")
        insertRaum.Parameters.Add("@p3", SqlDbType.VarChar, 25, "RaumBezeichnung")
        insertRaum.Parameters.Add("@p4", SqlDbType.BigInt, 8, "RaumFarbe")
        insertRaum.Parameters.Add("@p5", SqlDbType.VarChar, 20, "RaumSchriftart")
        insertRaum.Parameters.Add("@p6", SqlDbType.Float, 8, "SchriftGroesse")
        insertRaum.Parameters.Add("@p7", SqlDbType.BigInt, 8, "SchriftFarbe")
        raumDa.InsertCommand = insertRaum

        ' NewRow gives the row the table's columns but does not attach it; Rows.Add below puts it
        ' in the Added state that makes Update run the INSERT.
        Dim datrow As DataRow = dtRaumAuslesen.NewRow
        datrow("RaumIndex") = rIx
        datrow("RaumNummer") = rNummer
        datrow("RaumBezeichnung") = rBezeichnung
        datrow("RaumFarbe") = rFarbe
        datrow("RaumSchriftart") = "Arial"
        ' Both branches store the size 8.25. Only the decimal separator in the text differs, and
        ' Kultur_Schweiz chooses which one is used.
        If Kultur_Schweiz Then
            datrow("Schriftgroesse") = "8.25"
        Else
            datrow("Schriftgroesse") = "8,25"
        End If
        datrow("SchriftFarbe") = rFarbe2

        dtRaumAuslesen.Rows.Add(datrow)
        ' The connection is opened explicitly here and is closed on both the success and the
        ' failure path below.
        connButtonTP.Open()
        Try
            ' Update writes every pending change in dtRaumAuslesen, including the row just added.
            raumDa.Update(dtRaumAuslesen)
        Catch aException As Exception
            dtRaumAuslesen.Rows.Remove(datrow)
            connButtonTP.Close()
            Dim frmMessage As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1) 'SQL 
            frmMessage.ShowDialog()
            Exit Sub
        End Try
        connButtonTP.Close()

        'Aktuellen Raum auf den Neuen umstellen
        AktuelleRaumnummer = rNummer
        ButtonDataset_erstellen(AktuelleRaumnummer, 4)
        'Tische dem Neuen Raum zuweisen
        RaumTische_auswaehlen(rNummer, rNummer)

    End Sub

    ''' <summary>
    ''' Saves the name, size, roundness, colours and font of one table button identified by bTag.
    ''' Width and Height arrive in on-screen pixels and are divided by the resolution factors, so
    ''' the stored size does not depend on the current scaling. After saving, it calls the cancel
    ''' handler, rebuilds the buttons of Aktueller_Raum, disables them and passes the new name to
    ''' TischnummerausListboxentfernen.
    ''' </summary>
    Public Sub ButtonAenderungenSpeichern(ByVal Width As Integer, ByVal Height As Integer, ByVal Farbe As Integer, ByVal Farbe2 As Integer, ByVal Rund As Integer, ByVal Bezeichnung As String, ByVal bTag As String, ByVal bSchrift As String, ByVal bSchriftgroesse As Single, ByVal bSchriftfarbe As Integer)

        Dim cmdstr As String = "UPDATE Tischplan SET Bezeichnung = @p1, SizeW = @p2, SizeH = @p3, TischFarbe = @p4, TischRund = @p5, TischFarbe2 = @p6, Schriftgroesse = @p7, Schriftfarbe = @p8, Schriftart = @p9  WHERE ButtonTag = @p10"
        Dim updateTische As SqlCommand = New SqlCommand(cmdstr, connButtonTP)
        updateTische.Parameters.Add("@p1", SqlDbType.Char, 10, "Bezeichnung")
        updateTische.Parameters.Add("@p2", SqlDbType.Int, 4, "SizeW")
        updateTische.Parameters.Add("@p3", SqlDbType.Int, 4, "SizeH")
        updateTische.Parameters.Add("@p4", SqlDbType.BigInt, 8, "TischFarbe")
        updateTische.Parameters.Add("@p5", SqlDbType.TinyInt, 1, "TischRund")
        updateTische.Parameters.Add("@p6", SqlDbType.BigInt, 8, "TischFarbe2")
        updateTische.Parameters.Add("@p7", SqlDbType.Float, 8, "Schriftgroesse")
        updateTische.Parameters.Add("@p8", SqlDbType.BigInt, 8, "Schriftfarbe")
        updateTische.Parameters.Add("@p9", SqlDbType.VarChar, 20, "Schriftart")
        ' The key parameter reads the Original version of ButtonTag, so the WHERE clause matches
        ' the row as it was loaded rather than any value changed in memory.
        Dim updownParam As SqlParameter = updateTische.Parameters.Add("@p10", SqlDbType.Char)
        updownParam.SourceColumn = "ButtonTag"
        updownParam.SourceVersion = DataRowVersion.Original
        For Each cRow In dtButtonsAuslesen.Rows
            ' Only the first row whose trimmed tag equals bTag is changed. If no row matches,
            ' nothing is modified and Update below writes nothing.
            If Trim(CType(cRow("ButtonTag"), String)) = bTag Then
                cRow("Bezeichnung") = Bezeichnung

                ' The branch is chosen by the row's stored Tischrund before Rund overwrites it
                ' further down, so a table that changes shape is still scaled by its previous
                ' shape.
                If CType(cRow("Tischrund"), Integer) = 0 Then
                    'Nicht runder Tisch!
                    If CType(cRow("TischButton"), Integer) = 1 Then
                        ' Rectangular table buttons divide the width by the X factor and the
                        ' height by the Y factor. For example, Width 150 with FaktorAufloesungX
                        ' 1.5 gives SizeW 100. CInt rounds halves to even, so 100.5 becomes 100.
                        cRow("SizeW") = CInt(Width / Me.FaktorAufloesungX)
                        cRow("SizeH") = CInt(Height / Me.FaktorAufloesungY)
                    Else
                        ' Other buttons, and round tables below, use the factors the other way
                        ' round: width by FaktorAufloesungY and height by FaktorAufloesungX.
                        cRow("SizeW") = CInt(Width / Me.FaktorAufloesungY)
                        cRow("SizeH") = CInt(Height / FaktorAufloesungX)
                    End If
                Else
                    'runder tisch
                    cRow("SizeW") = CInt(Width / Me.FaktorAufloesungY)
                    cRow("SizeH") = CInt(Height / FaktorAufloesungX)
                End If
                cRow("TischFarbe") = Farbe
                cRow("TischRund") = Rund
                cRow("TischFarbe2") = Farbe2
                cRow("Schriftgroesse") = bSchriftgroesse
                cRow("Schriftfarbe") = bSchriftfarbe
                cRow("Schriftart") = bSchrift
                Exit For
            End If
        Next

        ' buttonDa is shared, so each call replaces its UpdateCommand with the column set of this
        ' overload.
        buttonDa.UpdateCommand = updateTische

        Try
            ' The second argument is the source table name for the update. It is taken from the
            ' same translated text used as the message box caption. The adapter opens and closes
            ' the closed connection itself.
            buttonDa.Update(dsButtonsAuslesen, clsTrans.TransText(1058).Trim)
        Catch aException As Exception
            ' A failed update shows the message and then carries on, so the redraw below still
            ' runs.
            Dim frmMessage As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1) 'SQL 
            frmMessage.ShowDialog()
        End Try
        connButtonTP.Close()
        ' The cancel handler is called directly with no sender. The panel visibility and flag set
        ' afterwards are the values left in place when the method ends.
        Call cmdAbbrechen_Click(Nothing, Nothing)

        'Context-Menü rückgängig machen
        pnlTisch.Visible = True
        Me.Tischnummer = True

        'Buttons neu dimensionieren
        Call ButtonDataset_erstellen(Me.Aktueller_Raum, 2)
        'alle Buttons disablen
        Call Buttons_enablen(False)

        Call TischnummerausListboxentfernen(Bezeichnung)

    End Sub

    ''' <summary>
    ''' Follows the same flow as the first overload but leaves the stored size untouched, writing
    ''' only the name, roundness, colours and font.
    ''' </summary>
    Public Sub ButtonAenderungenSpeichern(ByVal Farbe As Integer, ByVal Farbe2 As Integer, ByVal Rund As Integer, ByVal Bezeichnung As String, ByVal bTag As String, ByVal bSchrift As String, ByVal bSchriftgroesse As Single, ByVal bSchriftfarbe As Integer)
        Dim cmdstr As String = "UPDATE Tischplan SET Bezeichnung = @p1, TischFarbe = @p2, TischRund = @p3, TischFarbe2 = @p4, Schriftgroesse = @p5, Schriftfarbe = @p6, Schriftart = @p7  WHERE ButtonTag = @p8"
        Dim updateTische As SqlCommand = New SqlCommand(cmdstr, connButtonTP)
        updateTische.Parameters.Add("@p1", SqlDbType.Char, 10, "Bezeichnung")
        updateTische.Parameters.Add("@p2", SqlDbType.BigInt, 8, "TischFarbe")
        updateTische.Parameters.Add("@p3", SqlDbType.TinyInt, 1, "TischRund")
        updateTische.Parameters.Add("@p4", SqlDbType.BigInt, 8, "TischFarbe2")
        updateTische.Parameters.Add("@p5", SqlDbType.Float, 8, "Schriftgroesse")
        updateTische.Parameters.Add("@p6", SqlDbType.BigInt, 8, "Schriftfarbe")
        updateTische.Parameters.Add("@p7", SqlDbType.VarChar, 20, "Schriftart")
        Dim updownParam As SqlParameter = updateTische.Parameters.Add("@p8", SqlDbType.Char)
        updownParam.SourceColumn = "ButtonTag"
        updownParam.SourceVersion = DataRowVersion.Original
        For Each cRow In dtButtonsAuslesen.Rows
            If Trim(CType(cRow("ButtonTag"), String)) = bTag Then
                cRow("Bezeichnung") = Bezeichnung
                cRow("TischFarbe") = Farbe
                cRow("TischRund") = Rund
                cRow("TischFarbe2") = Farbe2
                cRow("Schriftgroesse") = bSchriftgroesse
                cRow("Schriftfarbe") = bSchriftfarbe
                cRow("Schriftart") = bSchrift
                Exit For
            End If
        Next

        buttonDa.UpdateCommand = updateTische

        Try
            buttonDa.Update(dsButtonsAuslesen, clsTrans.TransText(1058).Trim)
        Catch aException As Exception
            Dim frmMessage As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1) 'SQL 
            frmMessage.ShowDialog()
        End Try
        connButtonTP.Close()
        Call cmdAbbrechen_Click(Nothing, Nothing)
        'Context-Menü rückgängig machen
        pnlTisch.Visible = True
        Me.Tischnummer = True

        'Buttons neu dimensionieren
        Call ButtonDataset_erstellen(Me.Aktueller_Raum, 2)
        'alle Buttons disablen
        Call Buttons_enablen(False)
        Call TischnummerausListboxentfernen(Bezeichnung)
    End Sub

    ''' <summary>
    ''' Writes only the colours and font of the button. Unlike the other two overloads, it does not
    ''' change the name and does not call TischnummerausListboxentfernen.
    ''' </summary>
    Public Sub ButtonAenderungenSpeichern(ByVal Width As Integer, ByVal Height As Integer, ByVal Farbe As Integer, ByVal Farbe2 As Integer, ByVal bTag As String, ByVal bSchrift As String, ByVal bSchriftgroesse As Single, ByVal bSchriftfarbe As Integer)
        Dim cmdstr As String = "UPDATE Tischplan SET TischFarbe = @p1, TischFarbe2 = @p2, Schriftgroesse = @p3, Schriftfarbe = @p4, Schriftart = @p5  WHERE ButtonTag = @p6"
        Dim updateTische As SqlCommand = New SqlCommand(cmdstr, connButtonTP)
        updateTische.Parameters.Add("@p1", SqlDbType.BigInt, 8, "TischFarbe")
        updateTische.Parameters.Add("@p2", SqlDbType.BigInt, 8, "TischFarbe2")
        updateTische.Parameters.Add("@p3", SqlDbType.Float, 8, "Schriftgroesse")
        updateTische.Parameters.Add("@p4", SqlDbType.BigInt, 8, "Schriftfarbe")
        updateTische.Parameters.Add("@p5", SqlDbType.VarChar, 20, "Schriftart")
        Dim updownParam As SqlParameter = updateTische.Parameters.Add("@p6", SqlDbType.Char)
        updownParam.SourceColumn = "ButtonTag"
        updownParam.SourceVersion = DataRowVersion.Original
        For Each cRow In dtButtonsAuslesen.Rows
            If Trim(CType(cRow("ButtonTag"), String)) = bTag Then
                cRow("TischFarbe") = Farbe
                cRow("TischFarbe2") = Farbe2
                cRow("Schriftgroesse") = bSchriftgroesse
                cRow("Schriftfarbe") = bSchriftfarbe
                cRow("Schriftart") = bSchrift

                Exit For
            End If
        Next

        buttonDa.UpdateCommand = updateTische

        Try
            buttonDa.Update(dsButtonsAuslesen, clsTrans.TransText(1058).Trim)
        Catch aException As Exception
            Dim frmMessage As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1) 'SQL 
            frmMessage.ShowDialog()
        End Try
        connButtonTP.Close()
        Call cmdAbbrechen_Click(Nothing, Nothing)

        'Context-Menü rückgängig machen
        pnlTisch.Visible = True
        Me.Tischnummer = True

        'Buttons neu dimensionieren
        Call ButtonDataset_erstellen(Me.Aktueller_Raum, 2)
        'alle Buttons disablen
        Call Buttons_enablen(False)
    End Sub


    ''' <summary>
    ''' Saves the name, colours and font of the room whose RaumNummer equals rIndex; the RaumIndex
    ''' column is not involved. Farbe becomes the room colour and Farbe2 the font colour. Afterwards
    ''' it redraws the rooms. When the edited room is the one held in origRaumnummer, it also
    ''' updates the stored original colours to the new values.
    ''' </summary>
    Public Sub RaumAenderungenSpeichern(ByVal rBezeichnung As String, ByVal Farbe As Integer, ByVal Farbe2 As Integer, ByVal SchriftGroesse As Single, ByVal Schriftart As String, ByVal rIndex As Integer)

        Dim cmdstr As String = "UPDATE Raum SET RaumBezeichnung = @p1, RaumFarbe = @p2, RaumSchriftart = @p3, SchriftGroesse = @p4, SchriftFarbe = @p5 WHERE RaumNummer = @p6"
        Dim updateRaum As SqlCommand = New SqlCommand(cmdstr, connButtonTP)
        updateRaum.Parameters.Add("@p1", SqlDbType.VarChar, 25, "RaumBezeichnung")
        updateRaum.Parameters.Add("@p2", SqlDbType.BigInt, 8, "RaumFarbe")
        updateRaum.Parameters.Add("@p3", SqlDbType.VarChar, 20, "RaumSchriftart")
        updateRaum.Parameters.Add("@p4", SqlDbType.Float, 4, "SchriftGroesse")
        updateRaum.Parameters.Add("@p5", SqlDbType.BigInt, 8, "SchriftFarbe")
        Dim cnRaumnummer As SqlParameter = updateRaum.Parameters.Add("@p6", SqlDbType.Int)
        ' Records whether pnlRaum was visible before cmdAbbrechen_Click runs, so the panel can be
        ' shown again afterwards.
        Dim Tischplan_sichtbar As Boolean = False
        cnRaumnummer.SourceColumn = "RaumNummer"
        cnRaumnummer.SourceVersion = DataRowVersion.Original

        For Each cRow In dtRaumAuslesen.Rows
            ' The room number is converted through trimmed text to Integer before it is compared
            ' with rIndex.
            If CType(Trim(CType(cRow("RaumNummer"), String)), Integer) = rIndex Then
                cRow("RaumBezeichnung") = rBezeichnung
                cRow("RaumFarbe") = Farbe
                cRow("RaumSchriftart") = Schriftart
                cRow("SchriftGroesse") = SchriftGroesse
                cRow("SchriftFarbe") = Farbe2
                Exit For
            End If
        Next

        raumDa.UpdateCommand = updateRaum
        Try
            ' Only the table named "Raum" in dsRaumAuslesen is written, with the Original
            ' RaumNummer as the key.
            raumDa.Update(dsRaumAuslesen, "Raum")
        Catch aException As Exception
            Dim frmMessage As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1) 'SQL 
            frmMessage.ShowDialog()
        End Try

        connButtonTP.Close()

        If Me.pnlRaum.Visible Then Tischplan_sichtbar = True
        Call cmdAbbrechen_Click(Nothing, Nothing)
        'Context-Menü rückgängig machen
        If Tischplan_sichtbar Then pnlRaum.Visible = True
        Me.Raum_umbenennen = True

        Call ButtonDataset_erstellen(Aktueller_Raum, 2)

        Call Raum_disablen()
        Call CreateRaum()

        ' Color.FromArgb(Integer) reads the integer as a 32-bit ARGB value, the same integer that
        ' was just saved as the room and font colour.
        If origRaumnummer = rIndex Then
            origRaumBackcolor = Color.FromArgb(Farbe)
            origRaumForecolor = Color.FromArgb(Farbe2)
        End If

        ' Only direct children of the form are searched. A button whose name begins with "Raum"
        ' and whose Tag equals origRaumnummer is reset to a white background and black text,
        ' unless Zimmernrgedrueckt is set.
        If origRaumnummer <> 0 Then
            For Each bt As Control In Me.Controls
                If TypeOf bt Is Button Then
                    Dim mybutton As Button = CType(bt, Button)
                    If mybutton.Name.Substring(0, 4) = "Raum" Then
                        Dim nummer As Integer = CType(mybutton.Tag, Integer)
                        If nummer = origRaumnummer Then
                            If Not Me.Zimmernrgedrueckt Then
                                mybutton.BackColor = Color.White
                                mybutton.ForeColor = Color.Black
                            End If
                        End If
                    End If

                End If
            Next
        End If
        ' The flag is cleared after every save, so it suppresses the colour reset for one save
        ' only.
        Me.Zimmernrgedrueckt = False

    End Sub

    ''' <summary>
    ''' Moves a room from sort position rIndexalt to rIndexneu and shifts the rooms in between by
    ''' one, all inside one transaction. For example, with positions 1 to 5, moving 4 to 2 turns 2
    ''' and 3 into 3 and 4 and turns 4 into 2, while 1 and 5 stay. Moving 2 to 4 turns 3 and 4 into
    ''' 2 and 3 and turns 2 into 4.
    ''' </summary>
    Public Sub RaumindexAenderungenSpeichern(ByVal rIndexalt As Integer, ByVal rIndexneu As Integer)

        Dim Ausgabestring As String
        Dim cmd As SqlCommand
        Dim cnIndexneu As SqlParameter
        Dim cnRaumnummer As SqlParameter
        Dim aktuellerIndex As Integer


        Ausgabestring = "UPDATE Raum SET Raumindex = @p1 WHERE RaumNummer = @p2"
        cmd = New SqlCommand(Ausgabestring, connButtonTP)

        Dim transaktion As SqlTransaction
        connButtonTP.Open()

        ' A command on a connection with an open local transaction must carry that transaction,
        ' otherwise SqlClient refuses to run it.
        transaktion = connButtonTP.BeginTransaction()
        cmd.Transaction = transaktion

        Try
            cnIndexneu = cmd.Parameters.Add("@p1", SqlDbType.Int, 4, "RaumIndex")
            cnRaumnummer = cmd.Parameters.Add("@p2", SqlDbType.Int, 4, "RaumNummer")
            ' RaumNummer is the key and uses its Original version, while RaumIndex sends the
            ' Current value, which is the new position.
            cnRaumnummer.SourceVersion = DataRowVersion.Original
            raumDa.UpdateCommand = cmd

            If rIndexalt > rIndexneu Then
                For Each raumRow As DataRow In dtRaumAuslesen.Rows
                    aktuellerIndex = CType(Trim(CType(raumRow("RaumIndex"), String)), Integer)
                    ' Rows outside the range between the two positions are skipped and keep their
                    ' index.
                    If aktuellerIndex < rIndexneu Or aktuellerIndex > rIndexalt Then Continue For
                    If aktuellerIndex >= rIndexneu And aktuellerIndex < rIndexalt Then
                        raumRow("RaumIndex") = aktuellerIndex + 1
                    ElseIf aktuellerIndex = rIndexalt Then
                        raumRow("RaumIndex") = rIndexneu
                    End If
                Next
            Else
                For Each raumRow As DataRow In dtRaumAuslesen.Rows
                    aktuellerIndex = CType(Trim(CType(raumRow("RaumIndex"), String)), Integer)
                    ' When both positions are equal, this branch runs and the moved row is set to
                    ' its own index.
                    If aktuellerIndex < rIndexalt Or aktuellerIndex > rIndexneu Then Continue For
                    If aktuellerIndex > rIndexalt And aktuellerIndex <= rIndexneu Then
                        raumRow("RaumIndex") = aktuellerIndex - 1
                    ElseIf aktuellerIndex = rIndexalt Then
                        raumRow("RaumIndex") = rIndexneu
                    End If
                Next
            End If


            ' With AcceptChangesDuringUpdate switched off, the rows stay modified after Update, so
            ' they can still be rejected if the commit fails. They are accepted only after Commit
            ' succeeds.
            raumDa.AcceptChangesDuringUpdate = False
            raumDa.Update(dtRaumAuslesen)
            transaktion.Commit()
            dtRaumAuslesen.AcceptChanges()
            ' The flag is set back to True on both paths, because raumDa is shared with the other
            ' room methods, which use it with that default.
            raumDa.AcceptChangesDuringUpdate = True
            connButtonTP.Close()
        Catch aException As Exception
            ' After a rollback the pending changes in the DataTable are discarded. The method leaves
            ' before the plan is redrawn.
            transaktion.Rollback()
            ' RejectChanges returns every shifted row to its previous index, keeping the table in
            ' line with the rolled-back database.
            dtRaumAuslesen.RejectChanges()
            raumDa.AcceptChangesDuringUpdate = True
            connButtonTP.Close()
            ' Unlike the other methods, this message includes the exception text.
            Dim frmMessage As New frmMessagebox(clsTrans.TransText(1520) & aException.Message & "!", clsTrans.TransText(1058).Trim, 2, 1) 'SQL 
            frmMessage.ShowDialog()
            Exit Sub
        End Try

        Call ButtonDataset_erstellen(Aktueller_Raum, 2)

        Call Raum_disablen()
        Call ButtonDataset_erstellen(Aktueller_Raum, 4)
        Call CreateRaum()

        ' Resets the remembered room button's colours in the same way as RaumAenderungenSpeichern;
        ' Zimmernrgedrueckt is cleared afterwards either way.
        If origRaumnummer <> 0 Then
            For Each bt As Control In Me.Controls
                If TypeOf bt Is Button Then
                    Dim mybutton As Button = CType(bt, Button)
                    If mybutton.Name.Substring(0, 4) = "Raum" Then
                        Dim nummer As Integer = CType(mybutton.Tag, Integer)
                        If nummer = origRaumnummer Then
                            If Not Me.Zimmernrgedrueckt Then
                                mybutton.BackColor = Color.White
                                mybutton.ForeColor = Color.Black
                            End If
                        End If
                    End If

                End If
            Next
        End If
        Me.Zimmernrgedrueckt = False

    End Sub

    ''' <summary>
    ''' Stores a table button's position by its tag. The pixel position is divided by the resolution
    ''' factors; for example, bLeft 300 with FaktorAufloesungX 1.5 stores ButtonX 200, which can be
    ''' scaled again for another window size. Only the first matching row is changed, and no redraw
    ''' follows.
    ''' </summary>
    Public Sub PositionsaenderungSpeichern(ByVal bLeft As Integer, ByVal bTop As Integer, ByVal bTag As String)
        Dim cmdstr As String = "UPDATE Tischplan SET ButtonX = @p1, ButtonY = @p2 WHERE ButtonTag = @p3"
        Dim updateTische As SqlCommand = New SqlCommand(cmdstr, connButtonTP)
        updateTische.Parameters.Add("@p1", SqlDbType.Int, 4, "ButtonX")
        updateTische.Parameters.Add("@p2", SqlDbType.Int, 4, "ButtonY")
        Dim updownParam As SqlParameter = updateTische.Parameters.Add("@p3", SqlDbType.Char)
        updownParam.SourceColumn = "ButtonTag"
        updownParam.SourceVersion = DataRowVersion.Original
        For Each cRow In dtButtonsAuslesen.Rows
            If Trim(CType(cRow("ButtonTag"), String)) = bTag Then
                cRow("ButtonX") = CInt(bLeft / Me.FaktorAufloesungX) 'Für Vergrösserung der Fenster
                cRow("ButtonY") = CInt(bTop / Me.FaktorAufloesungY) 'Für Vergrösserung der Fenster
                Exit For
            End If
        Next

        buttonDa.UpdateCommand = updateTische

        Try
            buttonDa.Update(dsButtonsAuslesen, clsTrans.TransText(1058).Trim)
        Catch aException As Exception
            Dim frmMessage As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1) 'SQL 
            frmMessage.ShowDialog()
        End Try
        connButtonTP.Close()

    End Sub

    ''' <summary>
    ''' Saves a position in the same way as PositionsaenderungSpeichern, but for the Label table.
    ''' The row is found by LabelTag and written through LabelDA into the "Label" table of LabelDS.
    ''' </summary>
    Public Sub LabelPositionsaenderungSpeichern(ByVal bLeft As Integer, ByVal bTop As Integer, ByVal bTag As String)
        Dim cmdstr As String = "UPDATE Label SET ButtonX = @p1, ButtonY = @p2 WHERE LabelTag = @p3"
        Dim updateTische As SqlCommand = New SqlCommand(cmdstr, connButtonTP)
        updateTische.Parameters.Add("@p1", SqlDbType.Int, 4, "ButtonX")
        updateTische.Parameters.Add("@p2", SqlDbType.Int, 4, "ButtonY")
        Dim updownParam As SqlParameter = updateTische.Parameters.Add("@p3", SqlDbType.Char)
        updownParam.SourceColumn = "LabelTag"
        updownParam.SourceVersion = DataRowVersion.Original
        For Each cRow In LabelDT.Rows
            If Trim(CType(cRow("LabelTag"), String)) = bTag Then
                cRow("ButtonX") = CInt(bLeft / Me.FaktorAufloesungX) 'Für Vergrösserung der Fenster
                cRow("ButtonY") = CInt(bTop / Me.FaktorAufloesungY) 'Für Vergrösserung der Fenster
                Exit For
            End If
        Next

        LabelDA.UpdateCommand = updateTische

        Try
            LabelDA.Update(LabelDS, "Label")
        Catch aException As Exception
            Dim frmMessage As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1) 'SQL 
            frmMessage.ShowDialog()
        End Try
        connButtonTP.Close()

    End Sub

    ''' <summary>
    ''' Saves a position in the same way for the Bitmaps table. The row is found by ButtonTag and
    ''' written through bmpDA into the "Bitmaps" table of bmpDS.
    ''' </summary>
    Public Sub PicturePositionsaenderungSpeichern(ByVal bLeft As Integer, ByVal bTop As Integer, ByVal bTag As String)
        Dim cmdstr As String = "UPDATE Bitmaps SET ButtonX = @p1, ButtonY = @p2 WHERE ButtonTag = @p3"
        Dim updateTische As SqlCommand = New SqlCommand(cmdstr, connButtonTP)
        updateTische.Parameters.Add("@p1", SqlDbType.Int, 4, "ButtonX")
        updateTische.Parameters.Add("@p2", SqlDbType.Int, 4, "ButtonY")
        Dim updownParam As SqlParameter = updateTische.Parameters.Add("@p3", SqlDbType.Char)
        updownParam.SourceColumn = "ButtonTag"
        updownParam.SourceVersion = DataRowVersion.Original
        For Each cRow In bmpDT.Rows
            If Trim(CType(cRow("ButtonTag"), String)) = bTag Then
                cRow("ButtonX") = CInt(bLeft / Me.FaktorAufloesungX) 'Für Vergrösserung der Fenster
                cRow("ButtonY") = CInt(bTop / Me.FaktorAufloesungY) 'Für Vergrösserung der Fenster
                Exit For
            End If
        Next

        bmpDA.UpdateCommand = updateTische

        Try
            bmpDA.Update(bmpDS, "Bitmaps")
        Catch aException As Exception
            Dim frmMessage As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1) 'SQL 
            frmMessage.ShowDialog()
        End Try
        connButtonTP.Close()

    End Sub

End Class
