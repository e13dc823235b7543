' Writes the form's edits to a table plan back to SQL Server through the form's data adapters,
' covering size, angle, split value, visibility, colour, merged-table records and deletions of
' buttons, labels, bitmaps and rooms. Nearly every method follows the same path: build a
' parameterised command whose parameters are bound to DataTable columns, change or mark the
' matching in-memory row found by its trimmed tag, assign the command to the adapter, and call
' Update. Update sends a statement only for rows whose RowState changed. Failures are not rethrown
' but shown in a frmMessagebox with translated texts, so callers carry on either way. All commands
' share connButtonTP, which most methods close afterwards, and the delete methods reload the
' current room with ButtonDataset_erstellen.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft
Imports clsTransTischplan
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts on-screen pixel sizes into stored units by dividing by the resolution factors; CInt
    ''' rounds half to even, so Width 201 with FaktorAufloesungX 2 gives 100.5 and stores SizeW 100.
    ''' </summary>
    Public Sub GroessenaenderungSpeichern(ByVal Width As Integer, ByVal Height As Integer, ByVal bTag As String, ByVal oButton As Integer)
        Dim cmd As New SqlCommand("UPDATE Tischplan SET SizeW = @p1, SizeH = @p2 " & _
                      "WHERE ButtonTag = @p3", connButtonTP)
        ' Binding parameters to source columns makes the adapter read each row's current SizeW and
        ' SizeH at Update time, not the method arguments.
        cmd.Parameters.Add("@p1", SqlDbType.Int, 4, "SizeW")
        cmd.Parameters.Add("@p2", SqlDbType.Int, 4, "SizeH")
        Dim Delete2 As SqlParameter = _
                    cmd.Parameters.Add("@p3", SqlDbType.Char)
        Delete2.SourceColumn = "ButtonTag"
        ' The WHERE clause uses the row's original ButtonTag, so the database row is still found
        ' even if the tag was edited in memory.
        Delete2.SourceVersion = DataRowVersion.Original

        For Each cRow In dtButtonsAuslesen.Rows
            ' ButtonTag is trimmed because fixed-length Char values come back padded with spaces;
            ' bTag itself is not trimmed here, so callers must pass it without trailing blanks.
            If Trim(cRow("ButtonTag")) = bTag Then
                If oButton = 0 Then 'bei Oblong die Werte wieder ungetauscht minden
                    cRow("SizeW") = CInt(Width / FaktorAufloesungX)
                    cRow("SizeH") = CInt(Height / FaktorAufloesungY)
                    Exit For
                Else
                    ' For oButton other than 0 the factors are crossed: width is divided by the Y
                    ' factor and height by the X factor.
                    cRow("SizeW") = CInt(Width / FaktorAufloesungY)
                    cRow("SizeH") = CInt(Height / FaktorAufloesungX)
                End If
            End If
        Next

        buttonDa.UpdateCommand = cmd
        Try
            ' The dataset table is looked up by the trimmed translated text 1058, so the table in
            ' dsButtonsAuslesen must carry exactly that name.
            buttonDa.Update(dsButtonsAuslesen, clsTrans.TransText(1058).Trim)
        Catch Ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try
        ' DataAdapter.Update opens and closes a closed connection itself; this Close matters when
        ' connButtonTP was left open elsewhere.
        connButtonTP.Close()
    End Sub

    ''' <summary>
    ''' Same pattern as the Tischplan size save, but for the Bitmaps table: width always uses the X
    ''' factor and height the Y factor, with no swap.
    ''' </summary>
    Public Sub PictureGroessenaenderungSpeichern(ByVal Width As Integer, ByVal Height As Integer, ByVal bTag As String)
        Dim cmd As New SqlCommand("UPDATE Bitmaps SET ButtonW = @p1, ButtonH = @p2 " & _
                      "WHERE ButtonTag = @p3", connButtonTP)
        cmd.Parameters.Add("@p1", SqlDbType.Int, 4, "ButtonW")
        cmd.Parameters.Add("@p2", SqlDbType.Int, 4, "ButtonH")
        Dim Delete2 As SqlParameter = _
                    cmd.Parameters.Add("@p3", SqlDbType.Char)
        Delete2.SourceColumn = "ButtonTag"
        Delete2.SourceVersion = DataRowVersion.Original

        For Each cRow In bmpDT.Rows
            If Trim(cRow("ButtonTag")) = bTag Then
                cRow("ButtonW") = CInt(Width / FaktorAufloesungX)
                cRow("ButtonH") = CInt(Height / FaktorAufloesungY)
                Exit For
            End If
        Next

        bmpDA.UpdateCommand = cmd
        Try
            bmpDA.Update(bmpDS, "Bitmaps")
        Catch Ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try
        connButtonTP.Close()
    End Sub

    ''' <summary>
    ''' Winkel is sent as SmallInt, so bWinkel must fit in -32768..32767 for the update to succeed.
    ''' </summary>
    Public Sub WinkelaenderungSpeichern(ByVal bTag As String, ByVal bWinkel As Integer)
        Dim cmd As New SqlCommand("UPDATE Tischplan SET Winkel = @p1 " & _
                      "WHERE ButtonTag = @p2", connButtonTP)
        cmd.Parameters.Add("@p1", SqlDbType.SmallInt, 2, "Winkel")

        Dim Delete2 As SqlParameter = _
                    cmd.Parameters.Add("@p2", SqlDbType.Char)
        Delete2.SourceColumn = "ButtonTag"
        Delete2.SourceVersion = DataRowVersion.Original

        For Each cRow In dtButtonsAuslesen.Rows
            If Trim(cRow("ButtonTag")) = bTag Then
                cRow("Winkel") = bWinkel
                Exit For
            End If
        Next

        buttonDa.UpdateCommand = cmd
        Try
            buttonDa.Update(dsButtonsAuslesen, clsTrans.TransText(1058).Trim)
        Catch Ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try
        connButtonTP.Close()

    End Sub

    ''' <summary>
    ''' Tischkomma is a TinyInt column, so bZahl must lie between 0 and 255.
    ''' </summary>
    Public Sub TischTeilen_Speichern(ByVal bTag As String, ByVal bZahl As Integer)
        Dim cmd As New SqlCommand("UPDATE Tischplan SET Tischkomma = @p1 " & _
                      "WHERE ButtonTag = @p2", connButtonTP)
        cmd.Parameters.Add("@p1", SqlDbType.TinyInt, 1, "Tischkomma")

        Dim Delete As SqlParameter = _
                    cmd.Parameters.Add("@p2", SqlDbType.Char)
        Delete.SourceColumn = "ButtonTag"
        Delete.SourceVersion = DataRowVersion.Original

        For Each cRow In dtButtonsAuslesen.Rows
            If Trim(cRow("ButtonTag")) = bTag Then
                cRow("Tischkomma") = bZahl
                Exit For
            End If
        Next

        buttonDa.UpdateCommand = cmd
        Try
            buttonDa.Update(dsButtonsAuslesen, clsTrans.TransText(1058).Trim)
        Catch Ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try
        connButtonTP.Close()

    End Sub

    ''' <summary>
    ''' Sets the Sichtbar flag of one table; unlike the sibling methods, bTag is trimmed too, so
    ''' padded tags still match.
    ''' </summary>
    Public Sub Tischzusammenlegen(ByVal bTag As String, ByVal bSichtbar As Integer)
        Dim cmd As New SqlCommand("UPDATE Tischplan SET Sichtbar = @p1 " & _
                      "WHERE ButtonTag = @p2", connButtonTP)
        cmd.Parameters.Add("@p1", SqlDbType.TinyInt, 1, "Sichtbar")

        Dim Delete As SqlParameter = _
                    cmd.Parameters.Add("@p2", SqlDbType.Char)
        Delete.SourceColumn = "ButtonTag"
        Delete.SourceVersion = DataRowVersion.Original

        For Each cRow In dtButtonsAuslesen.Rows
            If Trim(cRow("ButtonTag")) = Trim(bTag) Then
                cRow("Sichtbar") = bSichtbar
                Exit For
            End If
        Next

        buttonDa.UpdateCommand = cmd
        Try
            buttonDa.Update(dsButtonsAuslesen, clsTrans.TransText(1058).Trim)
        Catch Ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try
        connButtonTP.Close()
    End Sub

    ''' <summary>
    ''' Adds a new merge record rather than updating one; Update issues the INSERT for every row in
    ''' TischzusammenDT whose state is Added, including this one.
    ''' </summary>
    Private Sub Tischzusammenlegen_speichern(ByVal tNummer As String, ByVal tZusammengelegt As String)
        Dim ID As Integer
        Dim DeleteString As String = "INSERT INTO TischZusammengelegt " & _
                  "(ID,Tischnummer,Zusammengelegt,Raum) values (@p1,@p2, @p3,@p4)"
        Dim cmd As SqlCommand = _
              New SqlCommand(DeleteString, connButtonTP)

        cmd.Parameters.Add("@p1", SqlDbType.Int, 4, "ID")
        cmd.Parameters.Add("@p2", SqlDbType.Char, 20, "Tischnummer")
        cmd.Parameters.Add("@p3", SqlDbType.Char, 20, "Zusammengelegt")
        cmd.Parameters.Add("@p4", SqlDbType.Int, 4, "Raum")

        TischzusammenDA.InsertCommand = cmd

        Dim dsTischzsgDT As DataRow
        dsTischzsgDT = TischzusammenDT.NewRow
        ' The ID comes from Tischzusammen_IDberechnen for this pair of table numbers; the Raum
        ' column takes the room that is current at call time.
        ID = Tischzusammen_IDberechnen(tNummer, tZusammengelegt)
        dsTischzsgDT.Item("ID") = ID
        dsTischzsgDT.Item("Tischnummer") = tNummer
        dsTischzsgDT.Item("Zusammengelegt") = tZusammengelegt
        dsTischzsgDT.Item("Raum") = Aktueller_Raum

        TischzusammenDT.Rows.Add(dsTischzsgDT)
        ' The connection is opened explicitly here, and an adapter leaves an already open
        ' connection open, so the Close below is required to release it.
        connButtonTP.Open()
        Try
            TischzusammenDA.Update(TischzusammenDT)
        Catch ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try
        connButtonTP.Close()

    End Sub

    ''' <summary>
    ''' The colour columns are BigInt; the Integer arguments widen without loss.
    ''' </summary>
    Public Sub FarbeSpeichern(ByVal Farbe As Integer, ByVal Farbe2 As Integer, ByVal bTag As String)
        Dim cmd As New SqlCommand("UPDATE Tischplan SET TischFarbe = @p1, TischFarbe2 = @p2 " & _
                      "WHERE ButtonTag = @p3", connButtonTP)
        cmd.Parameters.Add("@p1", SqlDbType.BigInt, 8, "TischFarbe")
        cmd.Parameters.Add("@p2", SqlDbType.BigInt, 8, "TischFarbe2")
        Dim Delete As SqlParameter = _
                    cmd.Parameters.Add("@p3", SqlDbType.Char)
        Delete.SourceColumn = "ButtonTag"
        Delete.SourceVersion = DataRowVersion.Original

        For Each cRow In dtButtonsAuslesen.Rows
            If Trim(cRow("ButtonTag")) = bTag Then
                cRow("TischFarbe") = Farbe
                cRow("TischFarbe2") = Farbe2
                Exit For
            End If
        Next
        buttonDa.UpdateCommand = cmd
        Try
            buttonDa.Update(dsButtonsAuslesen, clsTrans.TransText(1058).Trim)
        Catch Ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try
        connButtonTP.Close()
    End Sub

    ''' <summary>
    ''' Deletes every row whose trimmed tag matches, with no early exit, so duplicate tags are all
    ''' removed.
    ''' </summary>
    Public Sub Button_loeschen(ByVal bTag As String)
        Dim DeleteString As String = "DELETE FROM Tischplan " & _
        "WHERE ButtonTag = @p1"
        Dim cmd As SqlCommand = _
            New SqlCommand(DeleteString, connButtonTP)
        Dim Delete As SqlParameter = _
                cmd.Parameters.Add("@p1", SqlDbType.Char, 20, "ButtonTag")
        Delete.SourceVersion = DataRowVersion.Original

        allgemeinerDa.DeleteCommand = cmd
        Dim buttonD As DataRow
        Dim ZeilenTag As String

        For Each buttonD In dtAllgemein.Rows
            ZeilenTag = Trim(buttonD.Item("ButtonTag"))
            If ZeilenTag = Trim(bTag) Then
                ' Delete only marks the row; the adapter's DELETE runs for each marked row during
                ' Update, using the original ButtonTag.
                buttonD.Delete()
            End If
        Next

        Try
            allgemeinerDa.Update(dtAllgemein)
        Catch ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1521), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try

        ' The button data for the current room is rebuilt so the form no longer shows the deleted
        ' row, and Loeschen records that a delete took place.
        ButtonDataset_erstellen(Aktueller_Raum, 2)
        Groupbox3_bearbeiten(True)
        Loeschen = True
    End Sub

    Public Sub Label_loeschen(ByVal bTag As String)
        Dim DeleteString As String = "DELETE FROM Label " & _
        "WHERE LabelTag = @p1"
        Dim cmd As SqlCommand = _
            New SqlCommand(DeleteString, connButtonTP)
        Dim Delete As SqlParameter = _
                cmd.Parameters.Add("@p1", SqlDbType.Char, 20, "LabelTag")
        Delete.SourceVersion = DataRowVersion.Original

        LabelDA.DeleteCommand = cmd
        Dim buttonD As DataRow
        Dim ZeilenTag As String

        For Each buttonD In LabelDT.Rows
            ZeilenTag = Trim(buttonD.Item("LabelTag"))
            If ZeilenTag = Trim(bTag) Then
                buttonD.Delete()
            End If
        Next

        Try
            LabelDA.Update(LabelDT)
        Catch ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1521), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try

        ButtonDataset_erstellen(Aktueller_Raum, 2)
    End Sub

    ''' <summary>
    ''' This Integer overload marks every row currently held in LabelDT for deletion whatever its
    ''' tag, and unlike the String overload it does not reload the room afterwards.
    ''' </summary>
    Public Sub Label_loeschen(ByVal Raumnr As Integer)
        Dim DeleteString As String = "DELETE FROM Label " & _
        "WHERE LabelTag = @p1"
        Dim cmd As SqlCommand = _
            New SqlCommand(DeleteString, connButtonTP)
        Dim Delete As SqlParameter = _
                cmd.Parameters.Add("@p1", SqlDbType.Char, 20, "LabelTag")
        Delete.SourceVersion = DataRowVersion.Original

        LabelDA.DeleteCommand = cmd
        Dim buttonD As DataRow
        Dim BTag As Integer

        For Each buttonD In LabelDT.Rows
            buttonD.Delete()
        Next

        Try
            LabelDA.Update(LabelDT)
        Catch ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1521), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try

    End Sub

    ''' <summary>
    ''' Same delete pattern as Button_loeschen, applied to the Bitmaps table through bmpDA.
    ''' </summary>
    Public Sub Bitmap_loeschen(ByVal bTag As String)
        Dim DeleteString As String = "DELETE FROM Bitmaps " & _
        "WHERE ButtonTag = @p1"
        Dim cmd As SqlCommand = _
            New SqlCommand(DeleteString, connButtonTP)
        Dim Delete As SqlParameter = _
                cmd.Parameters.Add("@p1", SqlDbType.Char, 20, "ButtonTag")
        Delete.SourceVersion = DataRowVersion.Original

        bmpDA.DeleteCommand = cmd
        Dim buttonD As DataRow
        Dim ZeilenTag As String

        For Each buttonD In bmpDT.Rows
            ZeilenTag = Trim(buttonD.Item("ButtonTag"))
            If ZeilenTag = Trim(bTag) Then
                buttonD.Delete()
            End If
        Next

        Try
            bmpDA.Update(bmpDT)
        Catch ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1521), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try

        ButtonDataset_erstellen(Aktueller_Raum, 2)
    End Sub

    ''' <summary>
    ''' Marks every loaded bitmap row for deletion and does not reload the room data.
    ''' </summary>
    Public Sub Bitmap_loeschen(ByVal bRaum As Integer) 'für die nicht mehr benötigten Rauminkos
        Dim DeleteString As String = "DELETE FROM Bitmaps " & _
        "WHERE ButtonTag = @p1"
        Dim cmd As SqlCommand = _
            New SqlCommand(DeleteString, connButtonTP)
        Dim Delete As SqlParameter = _
                cmd.Parameters.Add("@p1", SqlDbType.Char, 20, "ButtonTag")
        Delete.SourceVersion = DataRowVersion.Original

        bmpDA.DeleteCommand = cmd
        Dim buttonD As DataRow
        Dim BTag As Integer

        For Each buttonD In bmpDT.Rows
            buttonD.Delete()
        Next

        Try
            bmpDA.Update(bmpDT)
        Catch ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1521), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes a room and chooses the room to show next. vorherigerRaum holds the last non-matching
    ''' RaumNummer seen before or after the match.
    ''' </summary>
    Private Sub Raeume_loeschen(ByVal rNummer As Integer)
        Dim dieserPanel As Panel

        Dim DeleteString As String = "DELETE FROM Raum " & _
                                  "WHERE RaumNummer = @p1"
        Dim cmd As SqlCommand = _
            New SqlCommand(DeleteString, connButtonTP)
        Dim drv As DataRow
        Dim zeilenNummer As Integer
        Dim Delete As SqlParameter = _
                cmd.Parameters.Add("@p1", SqlDbType.Int, 4, "RaumNummer")
        Dim dRow As DataRow
        Dim Raumindex As Integer

        Dim vorherigerRaum As Integer = 0
        ' First pass only reads the RaumIndex of the room being deleted; it stays 0 if no row
        ' matches.
        For Each dRow In dtRaumAuslesen.Rows
            If CInt(Trim(dRow("RaumNummer"))) = rNummer Then
                Raumindex = dRow("RaumIndex")
                Exit For
            End If
        Next
        Delete.SourceVersion = DataRowVersion.Original
        raumDa.DeleteCommand = cmd
        ' Example with RaumNummer rows 5, 7, 9: deleting 7 sets vorherigerRaum to 5 and stops at
        ' the match. Deleting 5 keeps looping because nothing came before it, so vorherigerRaum
        ' ends as 9.
        For Each drv In dtRaumAuslesen.Rows
            ' RaumNummer is converted from the trimmed column value by implicit conversion to
            ' Integer.
            zeilenNummer = Trim(drv.Item("RaumNummer"))
            If zeilenNummer = CInt(Trim(rNummer)) Then
                drv.Delete()
                If vorherigerRaum = 0 Then
                    'es handelt sich um den aktuellen--> kann gleich gelöscht werden

                Else
                    'es gibt noch einen Raum, der zuvor war
                    Exit For
                End If
            Else
                vorherigerRaum = zeilenNummer
            End If
        Next
        Try
            raumDa.Update(dtRaumAuslesen)
        Catch ex As Exception
            Dim Fehler As frmMessagebox = New frmMessagebox(clsTrans.TransText(1521), clsTrans.TransText(1058).Trim, 2, 1)
            Fehler.ShowDialog()
        End Try
        ' When the deleted room had index 1, the room holding index 2 becomes the next room,
        ' replacing the value found by the loop.
        If Raumindex = 1 Then

            vorherigerRaum = 2
            vorherigerRaum = Raumindex_Nummerausgeben(vorherigerRaum)

        End If
        ' After a successful Update, deleted rows leave the Rows collection, so a count of 0 means
        ' no room remains and 0 is used as the room number.
        If dtRaumAuslesen.Rows.Count = 0 Then

            vorherigerRaum = 0

        End If
        ' The chosen room number is stored in origRaumnummer and GleicherRaum and passed with the
        ' deleted number to RaumTische_auswaehlen.
        origRaumnummer = vorherigerRaum
        RaumTische_auswaehlen(rNummer, vorherigerRaum)
        GleicherRaum = vorherigerRaum
        ' With no room left, btnHauptraum is shown again, but only if Zimmerbutton_angelegt is
        ' set.
        If vorherigerRaum = 0 Then
            If Zimmerbutton_angelegt = True Then
                btnHauptraum.Visible = True
            End If
        End If
        dieserPanel = aktPanel()
        dieserPanel.Visible = True
        ' Only when rooms remain is the deleted index passed to RaumIndexnachloeschen_bearbeiten,
        ' followed by Raum_disablen and CreateRaum.
        If dtRaumAuslesen.Rows.Count = 0 Then

        Else
            RaumIndexnachloeschen_bearbeiten(Raumindex)
            Raum_disablen()
            CreateRaum()
        End If
    End Sub

End Class
