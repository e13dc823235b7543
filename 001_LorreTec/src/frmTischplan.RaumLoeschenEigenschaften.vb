' Deletes rooms, merged-table links, room assignments and per-operator table marks by marking rows
' in cached DataTables and pushing them to SQL Server through data adapters, and also holds the
' form's flag properties, its window class style and the routine that builds the table plan. Each
' delete or update routine first swaps a freshly built parameterized command into the adapter,
' then changes rows and calls Update, so the adapter's command must be set before Update runs.
' Room deletion runs two deletes in one transaction on connButtonTP, then renumbers the remaining
' rooms and rebuilds the room buttons. Loading picks a valid current room, builds one panel per
' room and fills each with buttons, labels and a bitmap.
Imports System.Data.SqlClient
Imports System.Math
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D


Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Looks up the room's RaumIndex, deletes the TischzusammenDT rows and the Raum row inside one
    ''' transaction, commits, then chooses the room to show next, shifts the higher indices down and
    ''' rebuilds the room buttons. An exception before the commit rolls everything back and shows a
    ''' message.
    ''' </summary>
    Private Sub Raeume_loeschen(ByVal rNummer As Integer, ByVal bID As Integer, ByVal bRaum As String)
        ' Stays 0 when no row carries rNummer, so the index-1 branch and the renumbering below
        ' then work from 0.
        Dim RaumIndex As Integer
        'Tische löschen:
        For Each dRow As DataRow In dtRaumAuslesen.Rows
            ' The value is trimmed before conversion, so a padded value such as " 3" still matches
            ' rNummer 3.
            If CInt(Trim(dRow.Item("RaumNummer"))) = rNummer Then
                RaumIndex = dRow.Item("RaumIndex")
                Exit For
            End If
        Next

        ' The connection must be open before BeginTransaction. An adapter leaves an already open
        ' connection open, so both Updates below run on it.
        connButtonTP.Open()

        'transaktion anlegen
        Dim transaktion As SqlTransaction
        ' Both deletes share this transaction, so either both tables lose their rows or neither
        ' does.
        transaktion = connButtonTP.BeginTransaction()

        Dim sqlCmd1 As New SqlCommand("DELETE FROM TischZusammengelegt WHERE ID = @p1", connButtonTP)

        Dim transaktionBestaetigt As Boolean = False

        Try
            ' sqlCmd1 wird der Transaktion zugeordnet
            sqlCmd1.Transaction = transaktion

            'Löschanweisung definieren und auf Originaldatsatz verweissen:
            Dim varProductID As System.Data.SqlClient.SqlParameter = sqlCmd1.Parameters.Add("@p1", SqlDbType.Int, 4, "ID")
            ' Deleted rows expose only their original values, so the key has to be read from the
            ' Original version.
            varProductID.SourceVersion = DataRowVersion.Original

            'neuen Löschbefehl verwenden:
            TischzusammenDA.DeleteCommand = sqlCmd1

            ' Every row currently loaded in TischzusammenDT is marked, whatever room it belongs
            ' to.
            For Each dRow As DataRow In TischzusammenDT.Rows
                dRow.Delete()
            Next
            ' Sends one DELETE per marked row through sqlCmd1, and therefore inside the
            ' transaction.
            TischzusammenDA.Update(TischzusammenDT)

            Dim sqlCmd2 As New SqlCommand("DELETE FROM Raum WHERE RaumNummer = @p2", connButtonTP)
            ' sqlCmd2 wird der Transaktion zugeordnet
            sqlCmd2.Transaction = transaktion

            'Löschanweisung definieren und auf Originaldatsatz verweissen:
            Dim varProductID2 As System.Data.SqlClient.SqlParameter = sqlCmd2.Parameters.Add("@p2", SqlDbType.Int, 4, "RaumNummer")
            ' Holds the number of the last non-matching room seen, which becomes the room shown
            ' after the deletion. It stays 0 while the deleted room is the first row.
            Dim rNummerAlt As Integer = 0
            varProductID2.SourceVersion = DataRowVersion.Original
            'neuen Löschbefehl verwenden:
            raumDa.DeleteCommand = sqlCmd2

            'Raumlöschen
            Dim rNummer2 As Integer
            ' With rooms 1,2,3 and rNummer 2, the result is 1 and the loop exits. With rNummer 1,
            ' the first row matches while rNummerAlt is still 0, so the loop continues and ends
            ' with 3.
            For Each dRow As DataRow In dtRaumAuslesen.Rows
                rNummer2 = Trim(dRow.Item("RaumNummer"))
                If rNummer2 = CInt(Trim(rNummer)) Then
                    dRow.Delete()
                    If rNummerAlt = 0 Then
                        'wenn letzter Raum gelöscht wird, dann Exit für beide Fälle
                    Else : Exit For
                    End If

                Else
                    rNummerAlt = rNummer2
                End If
            Next

            ' Runs the Raum DELETE through sqlCmd2 in the same transaction.
            raumDa.Update(dtRaumAuslesen)

            transaktion.Commit()
            ' Set right after Commit so the Catch block will not call Rollback on a committed
            ' transaction, which would throw.
            transaktionBestaetigt = True
            connButtonTP.Close()

            'wenn unsichtbare Zimmer da sind, dann löschen und Buttons regenerieren
            If RaumIndex = 1 Then
                'neuen Raum generieren
                rNummerAlt = 2
                ' When the deleted room had RaumIndex 1, the next room comes from
                ' Raumindex_Nummerausgeben called with 2 instead of from the loop above.
                rNummerAlt = Raumindex_Nummerausgeben(rNummerAlt)
            End If


            ' No rooms left, so 0 marks that there is no room to switch to.
            If dtRaumAuslesen.Rows.Count = 0 Then
                rNummerAlt = 0
            End If

            origRaumnummer = rNummerAlt
            ' Receives both the deleted room and the replacement, and the same replacement is kept
            ' in origRaumnummer and GleicherRaum.
            RaumTische_auswaehlen(rNummer, rNummerAlt)
            GleicherRaum = rNummerAlt

            If rNummerAlt = 0 Then
                If Zimmerbutton_angelegt = True Then
                    ' The main-room button is shown again only if the room buttons had been
                    ' created.
                    btnHauptraum.Visible = True
                End If
            End If

            Dim pnl As Panel = aktPanel()
            pnl.Visible = True

            If dtRaumAuslesen.Rows.Count = 0 Then
                ' Leaves before the renumbering and the button rebuild, since there is nothing
                ' left to renumber.
                Exit Sub
            End If

            ' Shifts every RaumIndex above the deleted room's index down by one before the room
            ' buttons are regenerated.
            RaumIndexnachloeschen_bearbeiten(RaumIndex)
            Raum_disablen()

            CreateRaum()

        Catch ex As Exception
            'Transaktion zurückrollen
            If Not transaktionBestaetigt Then transaktion.Rollback()
            ' Verbindung schließen
            connButtonTP.Close()
            ' Nachricht
            Dim frm As New frmMessagebox(TransText(1521), TransText(1058).Trim, 2, 1)
            ' The message texts come from TransText by number.
            frm.ShowDialog()

        End Try

    End Sub

    ''' <summary>
    ''' Lowers by one every room number greater than rNummer and writes each changed row at once.
    ''' The threshold rises after each hit: with rooms ordered 1,3,4 and rNummer 2, room 3 becomes
    ''' 2, the threshold becomes 3, and room 4 becomes 3.
    ''' </summary>
    Private Sub Raumnachloeschen_bearbeiten(ByVal rNummer As Integer)
        Dim RaumNummer As Integer

        Dim sqlupdCmd As SqlCommand = New SqlCommand("UPDATE Raum SET " & _
             "RaumNummer = @p1 WHERE RaumIndex = @p2", connButtonTP)

        ' Parameters collection
        With sqlupdCmd.Parameters
            ' SqlParameter
            .Add("@p1", SqlDbType.Int, 4, "RaumNummer")
            ' SqlParameter source column and version
            Dim sqlParam As SqlParameter = .Add("@p2", SqlDbType.Int)
            sqlParam.SourceColumn = "RaumIndex"
            ' Rows are matched by their original RaumIndex, because RaumNummer is the column being
            ' changed.
            sqlParam.SourceVersion = DataRowVersion.Original
        End With

        For Each cRow In dtRaumAuslesen.Rows
            If CInt(Trim(cRow.Item("RaumNummer"))) > rNummer Then
                RaumNummer = Trim(cRow.Item("RaumNummer"))
                RaumNummer = RaumNummer - 1
                cRow.Item("RaumNummer") = RaumNummer
                raumDa.UpdateCommand = sqlupdCmd
                Try
                    ' Update sends all pending changes of the "Raum" table in dsRaumAuslesen. A
                    ' failure shows a message and the loop goes on with the next row.
                    raumDa.Update(dsRaumAuslesen, "Raum")
                Catch ex As Exception
                    ' Nachricht
                    Dim frm As New frmMessagebox(TransText(1520), TransText(1058).Trim, 2, 1)
                    frm.ShowDialog()
                End Try
                rNummer = rNummer + 1
            End If
        Next
        ' Leaves connButtonTP closed whatever state the updates left it in.
        connButtonTP.Close()

    End Sub

    ''' <summary>
    ''' Works like Raumnachloeschen_bearbeiten on RaumIndex instead: with indices 1,3,4 and rNummer
    ''' 2, index 3 becomes 2 and index 4 becomes 3. Rows are matched by their original RaumNummer.
    ''' </summary>
    Private Sub RaumIndexnachloeschen_bearbeiten(ByVal rNummer As Integer)
        Dim RaumIndex As Integer

        Dim sqlupdCmd As SqlCommand = New SqlCommand("UPDATE Raum SET " & _
             "RaumIndex = @p1 WHERE RaumNummer = @p2", connButtonTP)

        ' Parameters collection
        With sqlupdCmd.Parameters
            ' SqlParameter
            .Add("@p1", SqlDbType.Int, 4, "RaumIndex")
            ' SqlParameter source column and version
            Dim sqlParam As SqlParameter = .Add("@p2", SqlDbType.Int)
            sqlParam.SourceColumn = "RaumNummer"
            ' The Original version keeps the WHERE key stable even if the row's current values
            ' change.
            sqlParam.SourceVersion = DataRowVersion.Original
        End With

        For Each cRow In dtRaumAuslesen.Rows
            If CInt(Trim(cRow.Item("RaumIndex"))) > rNummer Then
                RaumIndex = Trim(cRow.Item("RaumIndex"))
                RaumIndex = RaumIndex - 1
                cRow.Item("RaumIndex") = RaumIndex
                raumDa.UpdateCommand = sqlupdCmd
                Try
                    raumDa.Update(dsRaumAuslesen, "Raum")
                Catch ex As Exception
                    ' Nachricht
                    Dim frm As New frmMessagebox(TransText(1520), TransText(1058).Trim, 2, 1)
                    frm.ShowDialog()
                End Try
                rNummer = rNummer + 1
            End If
        Next
        connButtonTP.Close()

    End Sub

    ''' <summary>
    ''' Deletes every Tischplan row whose trimmed ButtonTag equals the trimmed bTag. This runs
    ''' without a transaction, so a failure only shows a message.
    ''' </summary>
    Private Sub RaumTische_loeschen(ByVal bTag As String)

        Dim Tag As String

        Dim sqlCmd3 As New SqlCommand("DELETE FROM Tischplan WHERE ButtonTag = @p1", connButtonTP)

        Dim varProductID4 As System.Data.SqlClient.SqlParameter = sqlCmd3.Parameters.Add("@p1", SqlDbType.Char, 20, "ButtonTag")
        varProductID4.SourceVersion = DataRowVersion.Original
        allgemeinerDa.DeleteCommand = sqlCmd3

        'über Datatable alle durchlaufen und bei Raumnummer löschen:
        For Each dRow As DataRow In dtAllgemein.Rows
            ' The tag is trimmed on both sides because the column is fixed-length character data
            ' and comes back padded.
            Tag = Trim(dRow.Item("ButtonTag"))
            If Tag = Trim(bTag) Then dRow.Delete()
        Next

        Try
            allgemeinerDa.Update(dtAllgemein)
        Catch ex As Exception
            ' Nachricht
            Dim frm As New frmMessagebox(TransText(1521), TransText(1058).Trim, 2, 1)
            frm.ShowDialog()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every TischZusammengelegt row whose ID equals bID. An empty table leaves Update with
    ''' nothing to send.
    ''' </summary>
    Private Sub Tischzusammen_loeschen(ByVal bID As Integer)
        Dim zID As Integer

        Dim sqlCmd1 As New SqlCommand("DELETE FROM TischZusammengelegt WHERE ID = @p1", connButtonTP)

        Dim varProductID As System.Data.SqlClient.SqlParameter = sqlCmd1.Parameters.Add("@p1", SqlDbType.Int, 4, "ID")
        varProductID.SourceVersion = DataRowVersion.Original
        TischzusammenDA.DeleteCommand = sqlCmd1

        'über Datatable alle durchlaufen und bei Raumnummer löschen:
        For Each dRow As DataRow In TischzusammenDT.Rows
            zID = Trim(dRow.Item("ID"))
            If zID = CInt(Trim(bID)) Then dRow.Delete()
        Next

        Try
            TischzusammenDA.Update(TischzusammenDT)
        Catch ex As Exception
            ' Nachricht
            Dim frm As New frmMessagebox(TransText(1521), TransText(1058).Trim, 2, 1)
            frm.ShowDialog()
        End Try

    End Sub

    ''' <summary>
    ''' Marks every loaded row, not only those matching bID. This is the same delete as the first
    ''' step of Raeume_loeschen, but without a transaction.
    ''' </summary>
    Private Sub Tischzusammen_loeschen(ByVal bID As Integer, ByVal bRaum As String)

        Dim sqlCmd1 As New SqlCommand("DELETE FROM TischZusammengelegt WHERE ID = @p1", connButtonTP)

        Dim varProductID As System.Data.SqlClient.SqlParameter = sqlCmd1.Parameters.Add("@p1", SqlDbType.Int, 4, "ID")
        varProductID.SourceVersion = DataRowVersion.Original
        TischzusammenDA.DeleteCommand = sqlCmd1

        'über Datatable alle durchlaufen und bei Raumnummer löschen:
        For Each dRow As DataRow In TischzusammenDT.Rows
            dRow.Delete()
        Next

        Try
            TischzusammenDA.Update(TischzusammenDT)
        Catch ex As Exception
            ' Nachricht
            Dim frm As New frmMessagebox(TransText(1521), TransText(1058).Trim, 2, 1)
            frm.ShowDialog()
        End Try

    End Sub

    ''' <summary>
    ''' Adds one table-to-room assignment. The parameters pull their values from the new row through
    ''' their source columns.
    ''' </summary>
    Private Sub NeueZimmerzuordnung_speichern(ByVal tNummer As Long, ByVal zNummer As Long)

        Dim sqlCmd1 As New SqlCommand("INSERT INTO Zimmerzuordnung (Tischnummer, Zimmernummer) values (@p1,@p2)", connButtonTP)

        sqlCmd1.Parameters.Add("@p1", SqlDbType.BigInt, 8, "Tischnummer")
        sqlCmd1.Parameters.Add("@p2", SqlDbType.BigInt, 8, "Zimmernummer")
        ZimmerzuordnungDA.InsertCommand = sqlCmd1

        ' The new row is in the Added state, so Update runs the InsertCommand for it.
        Dim zRow As DataRow = ZimmerzuordnungDT.NewRow
        zRow.Item("Tischnummer") = tNummer
        zRow.Item("Zimmernummer") = zNummer
        ZimmerzuordnungDT.Rows.Add(zRow)

        Try
            ' Update also sends any other pending changes in ZimmerzuordnungDT, using whatever
            ' Delete and Update commands the adapter currently holds.
            ZimmerzuordnungDA.Update(ZimmerzuordnungDT)
        Catch ex As Exception
            ' Nachricht
            Dim frm As New frmMessagebox(TransText(1521), TransText(1058).Trim, 2, 1)
            frm.ShowDialog()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every assignment row of table bTnr. Several rows for the same table are all removed.
    ''' </summary>
    Private Sub TischZimmerzugehoerigkeit_loeschen(ByVal bTnr As Long)

        Dim TischNr As Long

        Dim sqlCmd1 As New SqlCommand("DELETE FROM Zimmerzuordnung WHERE Tischnummer = @p1", connButtonTP)

        Dim varProductID As System.Data.SqlClient.SqlParameter = sqlCmd1.Parameters.Add("@p1", SqlDbType.BigInt, 8, "Tischnummer")
        varProductID.SourceVersion = DataRowVersion.Original
        ZimmerzuordnungDA.DeleteCommand = sqlCmd1

        'über Datatable alle durchlaufen und bei Raumnummer löschen:
        For Each dRow As DataRow In ZimmerzuordnungDT.Rows
            ' The trimmed cell value is converted implicitly to Long for the comparison.
            TischNr = Trim(dRow.Item("Tischnummer"))
            If TischNr = bTnr Then dRow.Delete()
        Next

        Try
            ZimmerzuordnungDA.Update(ZimmerzuordnungDT)
        Catch ex As Exception
            ' Nachricht
            Dim frm As New frmMessagebox(TransText(1521), TransText(1058).Trim, 2, 1)
            frm.ShowDialog()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every assignment row for room bZnr, the counterpart of
    ''' TischZimmerzugehoerigkeit_loeschen keyed on the room column.
    ''' </summary>
    Private Sub TischZimmerzugehoerigkeitZ_loeschen(ByVal bZnr As Long)

        Dim ZimNr As Long

        Dim sqlCmd1 As New SqlCommand("DELETE FROM Zimmerzuordnung WHERE Zimmernummer = @p1", connButtonTP)

        Dim varProductID As System.Data.SqlClient.SqlParameter = sqlCmd1.Parameters.Add("@p1", SqlDbType.BigInt, 8, "Zimmernummer")
        varProductID.SourceVersion = DataRowVersion.Original
        ZimmerzuordnungDA.DeleteCommand = sqlCmd1

        'über Datatable alle durchlaufen und bei Raumnummer löschen:
        For Each dRow As DataRow In ZimmerzuordnungDT.Rows
            ZimNr = Trim(dRow.Item("Zimmernummer"))
            If ZimNr = bZnr Then dRow.Delete()
        Next

        Try
            ZimmerzuordnungDA.Update(ZimmerzuordnungDT)
        Catch ex As Exception
            ' Nachricht
            Dim frm As New frmMessagebox(TransText(1521), TransText(1058).Trim, 2, 1)
            frm.ShowDialog()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes at most one Tischgelb row: the first whose table number equals gTnr and whose
    ''' Bediener equals aktueller_Bediener.
    ''' </summary>
    Private Sub Tischgelb_loeschen(ByVal gTnr As Long)

        Dim BDnr As String
        Dim TischNr As Long

        Dim sqlCmd1 As New SqlCommand("DELETE FROM Tischgelb WHERE Tischnummer = @p1 AND Bediener = @p2 ", connButtonTP)

        Dim varProductID As System.Data.SqlClient.SqlParameter = sqlCmd1.Parameters.Add("@p1", SqlDbType.BigInt, 8, "Tischnummer")
        Dim varProductID2 As System.Data.SqlClient.SqlParameter = sqlCmd1.Parameters.Add("@p2", SqlDbType.Char, 2, "Bediener")
        varProductID.SourceVersion = DataRowVersion.Original
        TischevernachlaessigtDA.DeleteCommand = sqlCmd1

        'über Datatable alle durchlaufen und bei Raumnummer löschen:
        For Each dRow As DataRow In TischevernachlaessigtDT.Rows
            TischNr = Trim(dRow.Item("Tischnummer"))
            BDnr = Trim(dRow.Item("Bediener"))
            If TischNr = gTnr Then
                If aktueller_Bediener = BDnr Then
                    dRow.Delete()
                    ' Stops after the first match, so any later row for the same table and
                    ' operator stays in place.
                    Exit For
                End If
            End If
        Next

        Try
            TischevernachlaessigtDA.Update(TischevernachlaessigtDT)
        Catch ex As Exception
            ' Nachricht
            Dim frm As New frmMessagebox(TransText(1521), TransText(1058).Trim, 2, 1)
            frm.ShowDialog()
        End Try

    End Sub

#Region "Eigenschaften deklarieren"
    ''' <summary>
    ''' Read-only access to the horizontal resolution factor that Tischplan_laden resets to 1.0.
    ''' </summary>
    Public ReadOnly Property Faktor_Maximieren() As Double
        Get
            Faktor_Maximieren = FaktorAufloesungX
        End Get

    End Property

    Public ReadOnly Property Faktor_MaximierenY() As Double
        Get
            Faktor_MaximierenY = FaktorAufloesungY
        End Get

    End Property

    ''' <summary>
    ''' A Boolean flag despite its name; it reads and writes Tischnummer_eingeben.
    ''' </summary>
    Public Property Tischnummer() As Boolean
        Get
            Tischnummer = Tischnummer_eingeben
        End Get
        Set(ByVal value As Boolean)
            Tischnummer_eingeben = value
        End Set
    End Property

    Public Property Raum_umbenennen() As Boolean
        Get
            Raum_umbenennen = Raumumbenennen
        End Get
        Set(ByVal value As Boolean)
            Raumumbenennen = value
        End Set
    End Property

    Public Property Winkel() As Boolean
        Get
            Winkel = Button_Winkel_aendern
        End Get
        Set(ByVal value As Boolean)
            Button_Winkel_aendern = value
        End Set
    End Property

    Public Property Tischzusammen() As Boolean
        Get
            Tischzusammen = Tisch_zusammenlegen
        End Get
        Set(ByVal value As Boolean)
            Tisch_zusammenlegen = value
        End Set
    End Property

    Public Property Tischzusammenaufheben() As Boolean
        Get
            Tischzusammenaufheben = Tischzusammen_aufheben
        End Get
        Set(ByVal value As Boolean)
            Tischzusammen_aufheben = value
        End Set
    End Property

    Public Property Zimmerzuordnungaufheben() As Boolean
        Get
            Zimmerzuordnungaufheben = Zimmerzuordnung_aufheben
        End Get
        Set(ByVal value As Boolean)
            Zimmerzuordnung_aufheben = value
        End Set
    End Property

    Public Property Verschieben() As Boolean
        Get
            Verschieben = buttonVerschieben
        End Get
        Set(ByVal value As Boolean)
            ' Both fields are set together so they stay equal, but the getter reads only
            ' buttonVerschieben.
            buttonVerschieben = value
            Buttons_verschieben = value
        End Set
    End Property

    Public Property Veraendern() As Boolean
        Get
            Veraendern = buttonVeraendern
        End Get
        Set(ByVal value As Boolean)
            ' As in Verschieben, both fields take the value and the getter reads only
            ' buttonVeraendern.
            buttonVeraendern = value
            Buttons_veraendern = value
        End Set
    End Property

    Public Property Einfaerben() As Boolean
        Get
            Einfaerben = Buttons_einfaerben
        End Get
        Set(ByVal value As Boolean)
            Buttons_einfaerben = value
        End Set
    End Property

    Public Property Einfaerben_beginn() As Boolean
        Get
            Einfaerben_beginn = Buttons_einfaerben_beginnen
        End Get
        Set(ByVal value As Boolean)
            Buttons_einfaerben_beginnen = value
        End Set
    End Property

    Public Property ZweiFarben() As Boolean
        Get
            ZweiFarben = ZweiFarbenVerwenden
        End Get
        Set(ByVal value As Boolean)
            ZweiFarbenVerwenden = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the first colour, and Aktuelle_Farbe2 holds the second colour used when ZweiFarben is
    ''' set.
    ''' </summary>
    Public Property Aktuelle_Farbe() As Drawing.Color
        Get
            Aktuelle_Farbe = AktuelleFarbe
        End Get
        Set(ByVal value As Drawing.Color)
            AktuelleFarbe = value
        End Set
    End Property

    Public Property Aktuelle_Farbe2() As Drawing.Color
        Get
            Aktuelle_Farbe2 = AktuelleFarbe2
        End Get
        Set(ByVal value As Drawing.Color)
            AktuelleFarbe2 = value
        End Set
    End Property

    Public Property Loeschen() As Boolean
        Get
            Loeschen = buttonLoeschen
        End Get
        Set(ByVal value As Boolean)
            buttonLoeschen = value
        End Set
    End Property

    Public Property Raum_Loeschen() As Boolean
        Get
            Raum_Loeschen = raumLoeschen
        End Get
        Set(ByVal value As Boolean)
            raumLoeschen = value
        End Set
    End Property

    Public Property ButtonAussehen() As Boolean
        Get
            ButtonAussehen = buttonAussehenFlach
        End Get
        Set(ByVal value As Boolean)
            buttonAussehenFlach = value
        End Set
    End Property

    Public Property Zusatzelement() As Boolean
        Get
            Zusatzelement = bZusatzelement
        End Get
        Set(ByVal value As Boolean)
            bZusatzelement = value
        End Set
    End Property

    Public Property Aktueller_Raum() As Integer
        Get
            Aktueller_Raum = AktuelleRaumnummer
        End Get
        Set(ByVal value As Integer)
            AktuelleRaumnummer = value
        End Set
    End Property

    Public Property Neuaufbauen() As Boolean
        Get
            Neuaufbauen = Neu_aufbauen
        End Get
        Set(ByVal value As Boolean)
            Neu_aufbauen = value
        End Set
    End Property

    Public Property Tisch_Komma() As Boolean
        Get
            Tisch_Komma = Tischkomma
        End Get
        Set(ByVal value As Boolean)
            Tischkomma = value
        End Set
    End Property

    Public Property Tischplan_positionL() As Integer
        Get
            Tischplan_positionL = TischplanLeft
        End Get
        Set(ByVal value As Integer)
            TischplanLeft = value
        End Set
    End Property

    Public Property Tischplan_positionT() As Integer
        Get
            Tischplan_positionT = TischplanTop
        End Get
        Set(ByVal value As Integer)
            TischplanTop = value
        End Set
    End Property

    Public Property ExitOvalbutton() As Boolean
        Get
            ExitOvalbutton = Ovalbutton_exit
        End Get
        Set(ByVal value As Boolean)
            Ovalbutton_exit = value
        End Set
    End Property

    Public Property Tisch_nichtzusammengelegt() As Boolean
        Get
            Tisch_nichtzusammengelegt = Tischnichtzusammengelegt
        End Get
        Set(ByVal value As Boolean)
            Tischnichtzusammengelegt = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The class style becomes CS_NOCLOSE (&amp;H200) together with CS_DBLCLKS (&amp;H8). The
    ''' assignment replaces the base style instead of adding to it.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            CreateParams = MyBase.CreateParams
            CreateParams.ClassStyle = &H208 'CS_NOCLOSE
        End Get
    End Property

    ''' <summary>
    ''' Resets the resolution factors, makes sure the current room exists, builds the panels and
    ''' room controls, scales the form, fills one panel per room and finally decides whether the
    ''' current room's panel is visible.
    ''' </summary>
    Private Sub Tischplan_laden()

        Dim i As Boolean = False
        Dim ct1 As Integer
        Dim belegt As Boolean = False

        FaktorAufloesungX = 1.0
        FaktorAufloesungY = 1.0
        Tischnummer_Fkt_GALRETOR = 0

        Tischplan = Me

        ButtonDataset_erstellen(AktuelleRaumnummer, 4)

        'lese Tabelle Raum ein und generiere Button dafür:
        For Each cRow In dtRaumAuslesen.Rows
            ' The first row's room number is saved in ct1, and the loop stops as soon as the
            ' current room is found. With rooms 3 and 5 and current room 7, the form falls back to
            ' room 3.
            If Not i Then
                If Aktueller_Raum = CInt(Trim(cRow.Item("RaumNummer"))) Then
                    belegt = True
                    Exit For
                Else
                    ct1 = Trim(cRow.Item("RaumNummer"))
                    i = True
                End If
            Else
                If Aktueller_Raum = CInt(Trim(cRow.Item("RaumNummer"))) Then
                    belegt = True
                    Exit For
                End If
            End If
        Next

        If Not belegt Then
            ' If the room table is empty, ct1 is still 0 and the current room becomes 0.
            Aktueller_Raum = ct1
            Raumnummer_uebergeben(Aktueller_Raum)
            GleicherRaum = Aktueller_Raum
        End If

        'Panels anlegen:
        Dim AktuelleRaumliste As New ArrayList
        AktuelleRaumliste = New ArrayList

        'mit dem Aktuellen Zimmer starten, im Prinzip wurden beim Start die Räume benannt:
        For Each cRow In dtRaumAuslesen.Rows
                ' Collects every room number, and each entry later gets its own panel.
                AktuelleRaumliste.Add(CInt(Trim(cRow.Item("RaumNummer"))))
        Next

        If aktueller_Bediener = "10" Then
            AktuelleRaumliste.Clear()

            For Each cRow In dtRaumAuslesen.Rows
                AktuelleRaumliste.Add(CInt(Trim(cRow.Item("RaumNummer"))))
            Next
        End If


        ButtonDataset_erstellen(AktuelleRaumnummer, 5)

        CreatePanel()
        CreateRaumSpezial()

        ' The client size is recorded before resizing, because Resize_urspruenglich receives these
        ' values.
        Me.xx = Me.ClientSize.Width
        Me.yy = Me.ClientSize.Height

        Aufloesungsfaktor_berechnen(4)
        clsFaktor.FaktorX = XAufloesung
        clsFaktor.FaktorY = YAufloesung
        'positionierung der Form in die große Auflösung

        frmGastinfo.Resize_urspruenglich(c, Me, Me.xx, Me.yy)

        frmGastinfo.Maximieren(Me, c)
        'erst positionieren, dann die X und Y Höhen anpassen
        maxXPosition = CInt(maxXPosition * FaktorAufloesungX)
        ' Scaling happens after maximizing: with a factor of 1.25, a maxYPosition of 600 becomes
        ' 750, and CInt rounds any fraction.
        maxYPosition = CInt(maxYPosition * FaktorAufloesungY)

        Panel_aktivieren()

        Form_aufgebaut = True

        ' Taken before the loop, so the visibility decision at the end applies to the current
        ' room's panel.
        Dim pnl As Panel = aktPanel()

        For Each ct As Integer In AktuelleRaumliste  'Panel anlegen zur jeweiligen Raumnummer


            ' Loads the button data for room ct before that room's panel is filled with buttons,
            ' labels and a bitmap.
            ButtonDataset_erstellen(ct, 1)


            Dim cPnl As Panel = aktPanel(ct)

            CreateButtons(cPnl)
            CreateLabel(cPnl)
            CreateBitmap(cPnl)

            Panel_aktivieren(ct)
        Next

        ButtonDataset_erstellen(AktuelleRaumnummer, 5)

        Dim bTisch As Boolean = False

        ' bTisch is true as soon as eingecheckteZimmerDT holds at least one row.
        If eingecheckteZimmerDT.Rows.Count = 0 Then 'kein Bediener angemeldet
            bTisch = False
        Else
            bTisch = True
        End If

        ' The panel is hidden and GleicherRaum reset to 0 only when started with rooms and rows
        ' exist. Every other case shows it.
        If mitZimmergestartet Then
            If bTisch Then
                'Bediener ist angemeldet und es werden Tische angezeigt
                pnl.Visible = False
                GleicherRaum = 0
            Else
                'Bediener ist angemeldet, es werden aber keine Tische angezeigt
                pnl.Visible = True
            End If
        Else
            pnl.Visible = True
        End If
    End Sub


End Class
