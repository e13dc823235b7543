' Loads and saves the table-plan data that frmTischplan works with. ButtonDataset_erstellen fills
' form-level data adapters, datasets and tables from database tables, picking which ones by a
' request code, and stops at the first load that leaves Datenbank_nichtgefunden set.
' NeuenButton_speichern, NeuenLabel_speichern and NeuesBitmap_speichern each build a parameterised
' INSERT on the shared connection connButtonTP, add one row to the table that the matching load
' filled, and push it with that adapter's Update. Each of them then reloads with request code 2 so
' the in-memory tables match the database again. The saving methods depend on those tables having
' been filled first, because they create their rows from the table's schema with NewRow.
Imports clsTransTischplan

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the form-level adapter/dataset/table triples through sqlConnTP.CreateDataSet, all on
    ''' connButtonTP. Anfrage picks the set of tables to load. RaumNummer filters most queries by
    ''' room, but request codes 10 and 17 use it as a table number instead. A code with no matching
    ''' Case loads nothing and leaves the previously loaded tables unchanged.
    ''' </summary>
    Private Sub ButtonDataset_erstellen(ByVal RaumNummer As Integer, ByVal Anfrage As Integer)
        Try
            ' Reset before any load, so a flag left over from an earlier call cannot stop this
            ' run; each following check only reacts to a load made in this call.
            Datenbank_nichtgefunden = False
            Dim i As Integer = 0
            ' Several codes share the same loads in different combinations, so changing one query
            ' here does not change the same query in the other Case branches.
            Select Case Anfrage
                Case 1
                    'ButtonDataset Anfrage=1 für Tischbelegung
                    sqlConnTP.CreateDataSet(connButtonTP, buttonDa, dsButtonsAuslesen, dtButtonsAuslesen, _
                       "SELECT * FROM Tischplan where Raum = " & RaumNummer & " order by ID", "Tischplan", Datenbank_nichtgefunden)
                    ' Each check stops the chain at the first failed load, so the later tables of
                    ' this request keep whatever they held before.
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, LabelDA, LabelDS, LabelDT, _
                        "SELECT * FROM Label where Raum = " & RaumNummer & " order by ID", "Label", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, bmpDA, bmpDS, bmpDT, _
                       "SELECT * FROM Bitmaps where Raum = " & RaumNummer & " order by ID", "Bitmaps", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, TischzusammenDA, TischzusammenDS, TischzusammenDT, _
                       "SELECT * FROM TischZusammengelegt where Raum = " & RaumNummer & "", "TischZusammengelegt", Datenbank_nichtgefunden)
                ' Loads the whole Tischplan into the general triple (dtAllgemein) as well as the
                ' room-filtered copy; NeuenButton_speichern adds its new row to dtAllgemein and
                ' depends on this reload.
                Case 2
                    'ButtonDataset Anfrage=2 für Raumbelegung.Tischeditor, Direkteintrag
                    sqlConnTP.CreateDataSet(connButtonTP, allgemeinerDa, dsAllgemein, dtAllgemein, _
                    "SELECT * FROM Tischplan order by ID", "Tischplan", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, buttonDa, dsButtonsAuslesen, dtButtonsAuslesen, _
                       "SELECT * FROM Tischplan where Raum = " & RaumNummer & " order by ID", "Tischplan", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, LabelDA, LabelDS, LabelDT, _
                    "SELECT * FROM Label where Raum = " & RaumNummer & " order by ID", "Label", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, bmpDA, bmpDS, bmpDT, _
                        "SELECT * FROM Bitmaps where Raum = " & RaumNummer & " order by ID", "Bitmaps", Datenbank_nichtgefunden)
                ' Same as code 2, plus the Raum list ordered by RaumIndex and the merged-table
                ' records of the room.
                Case 3
                    'ButtonDataset Anfrage=3 für Raumauswahl und Editierung
                    sqlConnTP.CreateDataSet(connButtonTP, allgemeinerDa, dsAllgemein, dtAllgemein, _
                    "SELECT * FROM Tischplan order by ID", "Tischplan", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, buttonDa, dsButtonsAuslesen, dtButtonsAuslesen, _
                       "SELECT * FROM Tischplan where Raum = " & RaumNummer & " order by ID", "Tischplan", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, raumDa, dsRaumAuslesen, dtRaumAuslesen, _
                       "SELECT * FROM Raum order by RaumIndex", "Raum", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, LabelDA, LabelDS, LabelDT, _
                    "SELECT * FROM Label where Raum = " & RaumNummer & " order by ID", "Label", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, bmpDA, bmpDS, bmpDT, _
                        "SELECT * FROM Bitmaps where Raum = " & RaumNummer & " order by ID", "Bitmaps", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, TischzusammenDA, TischzusammenDS, TischzusammenDT, _
                       "SELECT * FROM TischZusammengelegt where Raum = " & RaumNummer & "", "TischZusammengelegt", Datenbank_nichtgefunden)
                ' Loads only the room list; RaumNummer is not used.
                Case 4
                    'ButtonDataset Anfrage=4 für Buttonweitergabe an Tischlistenform und Direkteintrag.Zimmerzuordnungseditor wg. Stammgäste
                    sqlConnTP.CreateDataSet(connButtonTP, raumDa, dsRaumAuslesen, dtRaumAuslesen, _
                       "SELECT * FROM Raum order by RaumIndex", "Raum", Datenbank_nichtgefunden)
                ' The widest load: the full and room-filtered table plan, rooms, merged tables,
                ' labels, bitmaps, checked-in rooms and regular guests.
                Case 5
                    'ButtonDataset Anfrage=5 für Reservierungstischbelegung direkt aus dem Tischeditor heraus
                    sqlConnTP.CreateDataSet(connButtonTP, allgemeinerDa, dsAllgemein, dtAllgemein, _
                    "SELECT * FROM Tischplan order by ID", "Tischplan", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, buttonDa, dsButtonsAuslesen, dtButtonsAuslesen, _
                       "SELECT * FROM Tischplan where Raum = " & RaumNummer & " order by ID", "Tischplan", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, raumDa, dsRaumAuslesen, dtRaumAuslesen, _
                       "SELECT * FROM Raum order by RaumIndex", "Raum", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, TischzusammenDA, TischzusammenDS, TischzusammenDT, _
                       "SELECT * FROM TischZusammengelegt where Raum = " & RaumNummer & "", "TischZusammengelegt", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, LabelDA, LabelDS, LabelDT, _
                    "SELECT * FROM Label where Raum = " & RaumNummer & " order by ID", "Label", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, bmpDA, bmpDS, bmpDT, _
                        "SELECT * FROM Bitmaps where Raum = " & RaumNummer & " order by ID", "Bitmaps", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, eingecheckteZimmerDA, eingecheckteZimmerDS, eingecheckteZimmerDT, _
                        "SELECT * FROM EingecheckteZimmer order by Zimmernummer", "EingecheckteZimmer", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    ' Stammgast_alphabetisch decides the order of the regular guests, by Gastname
                    ' when set and by Tischnummer otherwise. The same choice is repeated in codes
                    ' 8, 13 and 15.
                    If Stammgast_alphabetisch = True Then
                        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, _
                            "SELECT * FROM Stammgaeste order by Gastname", "Stammgaeste", Datenbank_nichtgefunden)
                    Else
                        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, _
                            "SELECT * FROM Stammgaeste order by Tischnummer", "Stammgaeste", Datenbank_nichtgefunden)
                    End If
                ' Reloads only the merged-table records of the given room.
                Case 6
                    'ButtonDataset Anfrage=6 für Raumauswahl und Editierung des Tischbelegungsstatus
                    'bzw. um bei der Zusammenstellung von Tischen die Verfügbarkeit der einzelnen Tische anzuzeigen
                    sqlConnTP.CreateDataSet(connButtonTP, TischzusammenDA, TischzusammenDS, TischzusammenDT, _
                       "SELECT * FROM TischZusammengelegt where Raum = " & RaumNummer & "", "TischZusammengelegt", Datenbank_nichtgefunden)
                ' Loads all occupied tables, ordered by table number, with no room filter.
                Case 7
                    'Anfrage 7 für Bestellung Tischübersicht aufrufen (timBelegung)
                    sqlConnTP.CreateDataSet(connButtonTP, belegteTischeDA, belegteTischeDS, belegteTischeDT, _
                        "SELECT * FROM BelegteTische order by Tischnummer", "BelegteTische", Datenbank_nichtgefunden)
                ' Checked-in rooms followed by the regular guests, in the order chosen by
                ' Stammgast_alphabetisch.
                Case 8
                    sqlConnTP.CreateDataSet(connButtonTP, eingecheckteZimmerDA, eingecheckteZimmerDS, eingecheckteZimmerDT, _
                        "SELECT * FROM EingecheckteZimmer order by Zimmernummer", "EingecheckteZimmer", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    If Stammgast_alphabetisch = True Then
                        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, _
                            "SELECT * FROM Stammgaeste order by Gastname", "Stammgaeste", Datenbank_nichtgefunden)
                    Else
                        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, _
                            "SELECT * FROM Stammgaeste order by Tischnummer", "Stammgaeste", Datenbank_nichtgefunden)
                    End If
                Case 9
                    'TischplanDataset Anfrage=9 für Auswahl des Tischplanes Auswahl (timTischwahl) bzw. des Tischbuttons (timTischbutton)
                    sqlConnTP.CreateDataSet(connButtonTP, allgemeinerDa, dsAllgemein, dtAllgemein, _
                    "SELECT * FROM Tischplan order by ID", "Tischplan", Datenbank_nichtgefunden)
                ' Here RaumNummer carries a table number, so the result holds only the
                ' BelegteTische rows of that single table, in its own triple separate from the
                ' full list of codes 7 and 14.
                Case 10
                    'TischplanDataset Anfrage=10 für die Kurzauswahl der belegten Tische (timTischbelegt_keinParam)
                    sqlConnTP.CreateDataSet(connButtonTP, belegteTischeTeilDA, belegteTischeTeilDS, belegteTischeTeilDT, _
                        "SELECT * FROM BelegteTische WHERE Tischnummer = " & RaumNummer & "", "BelegteTischeTeil", Datenbank_nichtgefunden)
                ' Loads the list of available waiters, ordered by Bedienerkurzbez.
                Case 11
                    'TischplanDataset Anfrage=11 für die Auswahl der verfügbaren Kellner
                    sqlConnTP.CreateDataSet(connButtonTP, UebungskellnerDA, UebungskellnerDS, UebungskellnerDT, _
                        "SELECT * FROM Uebungskellner order by Bedienerkurzbez", "Uebungskellner", Datenbank_nichtgefunden)
                ' Loads only the room assignments, ordered by room number.
                Case 12
                    'ZimmerzuordnungDataset Anfrage=12 für die Anzeige bereits zugewiesener Zimmer
                    sqlConnTP.CreateDataSet(connButtonTP, ZimmerzuordnungDA, ZimmerzuordnungDS, ZimmerzuordnungDT, _
                        "SELECT * FROM Zimmerzuordnung order by Zimmernummer", "Zimmerzuordnung", Datenbank_nichtgefunden)
                ' Loads checked-in rooms, regular guests, room assignments and the Tischgelb
                ' table, stopping at the first failed load.
                Case 13
                    sqlConnTP.CreateDataSet(connButtonTP, eingecheckteZimmerDA, eingecheckteZimmerDS, eingecheckteZimmerDT, _
                        "SELECT * FROM EingecheckteZimmer order by Zimmernummer", "EingecheckteZimmer", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    If Stammgast_alphabetisch = True Then
                        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, _
                            "SELECT * FROM Stammgaeste order by Gastname", "Stammgaeste", Datenbank_nichtgefunden)
                    Else
                        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, _
                            "SELECT * FROM Stammgaeste order by Tischnummer", "Stammgaeste", Datenbank_nichtgefunden)
                    End If
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, ZimmerzuordnungDA, ZimmerzuordnungDS, ZimmerzuordnungDT, _
                        "SELECT * FROM Zimmerzuordnung order by Zimmernummer", "Zimmerzuordnung", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    ' Tischgelb fills the Tischevernachlaessigt triple, so the table name and the
                    ' field names differ here.
                    sqlConnTP.CreateDataSet(connButtonTP, TischevernachlaessigtDA, TischevernachlaessigtDS, TischevernachlaessigtDT, _
                        "SELECT * FROM Tischgelb order by Tischnummer", "Tischgelb", Datenbank_nichtgefunden)
                ' Occupied tables, then the Tischgelb records, then the room assignments, each
                ' step only if the one before succeeded.
                Case 14
                    sqlConnTP.CreateDataSet(connButtonTP, belegteTischeDA, belegteTischeDS, belegteTischeDT, _
                        "SELECT * FROM BelegteTische order by Tischnummer", "BelegteTische", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, TischevernachlaessigtDA, TischevernachlaessigtDS, TischevernachlaessigtDT, _
                        "SELECT * FROM Tischgelb order by Tischnummer", "Tischgelb", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, ZimmerzuordnungDA, ZimmerzuordnungDS, ZimmerzuordnungDT, _
                        "SELECT * FROM Zimmerzuordnung order by Zimmernummer", "Zimmerzuordnung", Datenbank_nichtgefunden)
                ' Loads the same tables as code 13, but the room assignments come ordered by
                ' Tischnummer instead of by Zimmernummer.
                Case 15
                    'Anfrage=15 wurde für das Mutter- und Kindmodul eingeführt. Gleichzeitig werden die vernachlässigten Tische 
                    'in ihrer Datenbank in der Zuordnungsliste gestrichen.
                    sqlConnTP.CreateDataSet(connButtonTP, eingecheckteZimmerDA, eingecheckteZimmerDS, eingecheckteZimmerDT, _
                       "SELECT * FROM EingecheckteZimmer order by Zimmernummer", "EingecheckteZimmer", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    If Stammgast_alphabetisch = True Then
                        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, _
                            "SELECT * FROM Stammgaeste order by Gastname", "Stammgaeste", Datenbank_nichtgefunden)
                    Else
                        sqlConnTP.CreateDataSet(connButtonTP, StammgaesteDA, StammgaesteDS, StammgaesteDT, _
                            "SELECT * FROM Stammgaeste order by Tischnummer", "Stammgaeste", Datenbank_nichtgefunden)
                    End If
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, ZimmerzuordnungDA, ZimmerzuordnungDS, ZimmerzuordnungDT, _
                        "SELECT * FROM Zimmerzuordnung order by Tischnummer", "Zimmerzuordnung", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, TischevernachlaessigtDA, TischevernachlaessigtDS, TischevernachlaessigtDT, _
                        "SELECT * FROM Tischgelb order by Tischnummer", "Tischgelb", Datenbank_nichtgefunden)
                ' Checked-in rooms and room assignments only, with no regular guests.
                Case 16
                    sqlConnTP.CreateDataSet(connButtonTP, eingecheckteZimmerDA, eingecheckteZimmerDS, eingecheckteZimmerDT, _
                        "SELECT * FROM EingecheckteZimmer order by Zimmernummer", "EingecheckteZimmer", Datenbank_nichtgefunden)
                    If Datenbank_nichtgefunden = True Then Exit Sub
                    sqlConnTP.CreateDataSet(connButtonTP, ZimmerzuordnungDA, ZimmerzuordnungDS, ZimmerzuordnungDT, _
                        "SELECT * FROM Zimmerzuordnung order by Zimmernummer", "Zimmerzuordnung", Datenbank_nichtgefunden)
                ' Uses RaumNummer as the first table number of a block of 100. For example,
                ' RaumNummer 200 gives i = 299, so the rows with Tischnummer 200 through 299 land
                ' in the BelegteTischeTeil triple.
                Case 17
                    'Dataset 17 für die Belegungsübersicht
                    i = RaumNummer + 99
                    sqlConnTP.CreateDataSet(connButtonTP, belegteTischeTeilDA, belegteTischeTeilDS, belegteTischeTeilDT, _
                        "SELECT * FROM BelegteTische WHERE Tischnummer >= " & RaumNummer & " and Tischnummer <= " & i & "", "BelegteTischeTeil", Datenbank_nichtgefunden)
            End Select

        Catch ex As Exception
            ' Any exception is only written to the log file. The caller gets no signal, and
            ' Datenbank_nichtgefunden keeps whatever value it had when the exception occurred.
            clsDatei.WriteLogFile("ButtonDataset_erstellen " & ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one new table button into the Tischplan table and then reloads the data with request
    ''' code 2. dtAllgemein and allgemeinerDa must already come from a Tischplan load (codes 2, 3, 5
    ''' or 9), because the new row is built from that table's schema.
    ''' </summary>
    Private Sub NeuenButton_speichern(ByVal num As Integer, ByVal TNum As Integer, ByVal PosX As Integer, ByVal PosY As Integer, ByVal bTag As String, ByVal bFarbe As Integer, ByVal bFarbe2 As Integer, ByVal Tirund As Integer, ByVal RundButt As Boolean, ByVal TiFlach As Integer)
        Dim newRow As DataRow
        ' Eighteen columns and eighteen parameters. Their order has to match one to one, because
        ' @p1 to @p18 are bound by position in the VALUES list.
        Dim sqlText As String = "INSERT INTO Tischplan (ID,Bezeichnung, ButtonX, ButtonY, SizeW, SizeH, ButtonTag, TischFarbe, TischRund, TischFarbe2,TischButton,Raum,Schriftgroesse, Schriftfarbe, Schriftart, Sichtbar, Tischkomma, Winkel) values (@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15,@p16,@p17,@p18)"
        Dim myInsertCommand As New SqlClient.SqlCommand(sqlText, connButtonTP)

        ' The fourth argument is the source column. During Update, the adapter copies each added
        ' row's value from that column into the parameter, which is why no parameter gets a value
        ' of its own here.
        myInsertCommand.Parameters.Add("@p1", SqlDbType.Int, 4, "ID")
        myInsertCommand.Parameters.Add("@p2", SqlDbType.Char, 10, "Bezeichnung")
        myInsertCommand.Parameters.Add("@p3", SqlDbType.Int, 4, "ButtonX")
        myInsertCommand.Parameters.Add("@p4", SqlDbType.Int, 4, "ButtonY")
        myInsertCommand.Parameters.Add("@p5", SqlDbType.Int, 4, "SizeW")
        myInsertCommand.Parameters.Add("@p6", SqlDbType.Int, 4, "SizeH")
        myInsertCommand.Parameters.Add("@p7", SqlDbType.Char, 20, "ButtonTag")
        myInsertCommand.Parameters.Add("@p8", SqlDbType.BigInt, 8, "TischFarbe")
        myInsertCommand.Parameters.Add("@p9", SqlDbType.TinyInt, 1, "TischRund")
        myInsertCommand.Parameters.Add("@p10", SqlDbType.BigInt, 8, "TischFarbe2")
        myInsertCommand.Parameters.Add("@p11", SqlDbType.TinyInt, 1, "TischButton")
        myInsertCommand.Parameters.Add("@p12", SqlDbType.Int, 4, "Raum")
        myInsertCommand.Parameters.Add("@p13", SqlDbType.Float, 8, "Schriftgroesse")
        myInsertCommand.Parameters.Add("@p14", SqlDbType.BigInt, 8, "Schriftfarbe")
        myInsertCommand.Parameters.Add("@p15", SqlDbType.VarChar, 20, "Schriftart")
        myInsertCommand.Parameters.Add("@p16", SqlDbType.TinyInt, 1, "Sichtbar")
        myInsertCommand.Parameters.Add("@p17", SqlDbType.TinyInt, 1, "Tischkomma")
        myInsertCommand.Parameters.Add("@p18", SqlDbType.SmallInt, 2, "Winkel")

        ' Replaces any earlier InsertCommand on the shared adapter. Each save builds a new
        ' command, so the adapter always uses the column list given here.
        allgemeinerDa.InsertCommand = myInsertCommand

        newRow = dtAllgemein.NewRow
        newRow("ID") = num
        'Schreiben der eingegebenen Tischnummer, für RespTel
        If bTag = "Zusatzelement " & num & "" Then
            ' A button whose tag is exactly "Zusatzelement " followed by its own ID stores "0" as
            ' its label. For example, num 12 with bTag "Zusatzelement 12" stores "0", while any
            ' other tag stores TNum as text.
            newRow("Bezeichnung") = "0"
        Else
            newRow("Bezeichnung") = CStr(TNum)
        End If
        ' Screen positions are divided by the resolution factors before they are stored. For
        ' example, PosX 300 with FaktorAufloesungX 1.5 stores 200. CType to Integer rounds to the
        ' nearest whole number, and exact halves go to the even neighbour, so 2.5 becomes 2.
        newRow("ButtonX") = CType(PosX / FaktorAufloesungX, Integer)
        newRow("ButtonY") = CType(PosY / FaktorAufloesungY, Integer)

        ' Rectangular buttons take their width from buttonHeightRaum and their height from
        ' ButtonHeight. Round buttons take them from rButtonHeight and rButtonWidth, with the Y
        ' factor applied to the width and the X factor to the height.
        If RundButt = False Then
            newRow("SizeW") = CType(buttonHeightRaum / FaktorAufloesungX, Integer)
            newRow("SizeH") = CType(ButtonHeight / FaktorAufloesungY, Integer)
        Else
            newRow("SizeW") = CType(rButtonHeight / FaktorAufloesungY, Integer)
            newRow("SizeH") = CType(rButtonWidth / FaktorAufloesungX, Integer)
        End If

        newRow("ButtonTag") = bTag
        newRow("TischFarbe") = bFarbe
        newRow("TischRund") = Tirund
        newRow("TischFarbe2") = bFarbe2
        newRow("TischButton") = TiFlach
        ' The room comes from Aktueller_Raum, while the reload at the end of this method uses
        ' AktuelleRaumnummer, so both must refer to the same room for the new button to show up in
        ' the room-filtered table.
        newRow("Raum") = Aktueller_Raum
        ' The default font size is set as text. The decimal separator follows Kultur_Schweiz: a
        ' point when it is set, a comma otherwise. Both stand for 9.75.
        If Kultur_Schweiz = True Then
            newRow("Schriftgroesse") = "9.75"
        Else
            newRow("Schriftgroesse") = "9,75"
        End If
        ' The remaining columns get fixed defaults for every new button: font colour, Arial font,
        ' visible, Tischkomma 0 and angle 0.
        newRow("Schriftfarbe") = "-256"
        newRow("Schriftart") = "Arial"
        newRow("Sichtbar") = 1
        newRow("Tischkomma") = 0
        newRow("Winkel") = 0

        ' The row is only added in memory here. It reaches the database through the Update below,
        ' which sends only the rows still in the Added state to the InsertCommand.
        dtAllgemein.Rows.Add(newRow)
        ' The connection is opened outside the Try, so a failure to open it goes up to the caller
        ' and the reload below does not run. An adapter also leaves an already open connection
        ' open, which is why Close follows explicitly.
        connButtonTP.Open()
        Try
            allgemeinerDa.Update(dtAllgemein)
        Catch eDB As Exception
            ' A failed insert is reported to the user with translated texts 1520 and 1058 and then
            ' dropped. The method goes on to close the connection and reload as if the insert had
            ' worked.
            Dim Meldung2 As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Meldung2.ShowDialog()
        End Try
        connButtonTP.Close()
        ' Reloading with code 2 refreshes both the full table plan and the room-filtered tables
        ' that the form reads its buttons from.
        Call ButtonDataset_erstellen(AktuelleRaumnummer, 2)

    End Sub

    ''' <summary>
    ''' Inserts one new text label into the Label table the same way buttons are saved, then reloads
    ''' with request code 2. LabelDT must already have been filled by a load that includes labels
    ''' (codes 1, 2, 3 or 5).
    ''' </summary>
    Private Sub NeuenLabel_speichern(ByVal num As Integer, ByVal lblBez As String, ByVal PosX As Integer, ByVal PosY As Integer, ByVal bTag As String, ByVal lFarbe As Integer, ByVal lFett As Integer, ByVal lKursiv As Integer, ByVal lGedreht As Integer)
        Dim newRow As DataRow

        ' Twelve columns match @p1 to @p12 by position. Each parameter reads its value from the
        ' source column named in its Add call.
        Dim sqlText As String = "INSERT INTO Label (ID,Bezeichnung, ButtonX, ButtonY, SizeW, SizeH, Labelfarbe, Labelkursiv, Labelfett, LabelTag, Raum,Gedreht) values (@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12)"
        Dim myInsertCommand As New SqlClient.SqlCommand(sqlText, connButtonTP)

        myInsertCommand.Parameters.Add("@p1", SqlDbType.Int, 4, "ID")
        myInsertCommand.Parameters.Add("@p2", SqlDbType.VarChar, 20, "Bezeichnung")
        myInsertCommand.Parameters.Add("@p3", SqlDbType.Int, 4, "ButtonX")
        myInsertCommand.Parameters.Add("@p4", SqlDbType.Int, 4, "ButtonY")
        myInsertCommand.Parameters.Add("@p5", SqlDbType.Int, 4, "SizeW")
        myInsertCommand.Parameters.Add("@p6", SqlDbType.Int, 4, "SizeH")
        myInsertCommand.Parameters.Add("@p7", SqlDbType.BigInt, 8, "LabelFarbe")
        myInsertCommand.Parameters.Add("@p8", SqlDbType.TinyInt, 1, "Labelkursiv")
        myInsertCommand.Parameters.Add("@p9", SqlDbType.TinyInt, 1, "Labelfett")
        myInsertCommand.Parameters.Add("@p10", SqlDbType.Char, 20, "LabelTag")
        myInsertCommand.Parameters.Add("@p11", SqlDbType.Int, 4, "Raum")
        myInsertCommand.Parameters.Add("@p12", SqlDbType.TinyInt, 1, "Gedreht")

        ' Each call sets a new InsertCommand on LabelDA, replacing the previous one.
        LabelDA.InsertCommand = myInsertCommand

        ' Position and size are scaled down by FaktorAufloesungX and FaktorAufloesungY, just as
        ' for table buttons, so stored values do not depend on the current screen resolution.
        newRow = LabelDT.NewRow
        newRow("ID") = num
        newRow("Bezeichnung") = lblBez
        newRow("ButtonX") = CType(PosX / FaktorAufloesungX, Integer)
        newRow("ButtonY") = CType(PosY / FaktorAufloesungY, Integer)
        ' Labels always get the size of a rectangular button (buttonHeightRaum by ButtonHeight),
        ' whatever text they carry.
        newRow("SizeW") = CType(buttonHeightRaum / FaktorAufloesungX, Integer)
        newRow("SizeH") = CType(ButtonHeight / FaktorAufloesungY, Integer)
        newRow("LabelFarbe") = lFarbe
        newRow("Labelkursiv") = lKursiv
        newRow("Labelfett") = lFett
        newRow("LabelTag") = bTag
        newRow("Raum") = Aktueller_Raum
        newRow("Gedreht") = lGedreht

        LabelDT.Rows.Add(newRow)

        ' The same open, update and close pattern as for buttons. An error while opening is not
        ' caught here, while an insert error only shows the translated message box.
        connButtonTP.Open()
        Try
            LabelDA.Update(LabelDT)
        Catch eDB As Exception
            Dim Meldung2 As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Meldung2.ShowDialog()
        End Try
        connButtonTP.Close()
        ' The reload uses request code 2, which loads labels and bitmaps as well, so LabelDT ends
        ' up showing the database state again.
        Call ButtonDataset_erstellen(AktuelleRaumnummer, 2)

    End Sub

    ''' <summary>
    ''' Inserts one bitmap placement into the Bitmaps table and then reloads with request code 2.
    ''' bmpDT must already have been filled by a load that includes bitmaps (codes 1, 2, 3 or 5).
    ''' </summary>
    Private Sub NeuesBitmap_speichern(ByVal num As Integer, ByVal bmpBez As String, ByVal PosX As Integer, ByVal PosY As Integer, ByVal bmpW As Integer, ByVal bmpH As Integer, ByVal bmpTag As String)
        Dim newRow As DataRow

        ' Bitmaps store their size in ButtonW and ButtonH, not SizeW and SizeH, and the parameter
        ' source columns use the same names.
        Dim sqlText As String = "INSERT INTO Bitmaps (ID,Bezeichnung, ButtonX, ButtonY, ButtonW, ButtonH, ButtonTag, Raum) values (@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8)"
        Dim myInsertCommand As New SqlClient.SqlCommand(sqlText, connButtonTP)

        myInsertCommand.Parameters.Add("@p1", SqlDbType.Int, 4, "ID")
        myInsertCommand.Parameters.Add("@p2", SqlDbType.VarChar, 50, "Bezeichnung")
        myInsertCommand.Parameters.Add("@p3", SqlDbType.Int, 4, "ButtonX")
        myInsertCommand.Parameters.Add("@p4", SqlDbType.Int, 4, "ButtonY")
        myInsertCommand.Parameters.Add("@p5", SqlDbType.Int, 4, "ButtonW")
        myInsertCommand.Parameters.Add("@p6", SqlDbType.Int, 4, "ButtonH")
        myInsertCommand.Parameters.Add("@p7", SqlDbType.Char, 20, "ButtonTag")
        myInsertCommand.Parameters.Add("@p8", SqlDbType.Int, 4, "Raum")

        bmpDA.InsertCommand = myInsertCommand

        newRow = bmpDT.NewRow
        newRow("ID") = num
        newRow("Bezeichnung") = bmpBez
        newRow("ButtonX") = CType(PosX / FaktorAufloesungX, Integer)
        newRow("ButtonY") = CType(PosY / FaktorAufloesungY, Integer)
        ' The size is passed in by the caller and scaled down like the position. For example, bmpW
        ' 150 with FaktorAufloesungX 1.5 stores 100.
        newRow("ButtonW") = CType(bmpW / FaktorAufloesungX, Integer)
        newRow("ButtonH") = CType(bmpH / FaktorAufloesungY, Integer)
        newRow("ButtonTag") = bmpTag
        newRow("Raum") = Aktueller_Raum

        bmpDT.Rows.Add(newRow)

        ' The connection is opened before Update and closed afterwards. An insert failure shows
        ' the translated message box, and the reload runs anyway.
        connButtonTP.Open()
        Try
            bmpDA.Update(bmpDT)
        Catch eDB As Exception
            Dim Meldung2 As New frmMessagebox(clsTrans.TransText(1520), clsTrans.TransText(1058).Trim, 2, 1)
            Meldung2.ShowDialog()
        End Try
        connButtonTP.Close()
        ' After the reload, bmpDT holds the bitmaps of AktuelleRaumnummer again, including the new
        ' one if the insert succeeded.
        Call ButtonDataset_erstellen(AktuelleRaumnummer, 2)

    End Sub

End Class
