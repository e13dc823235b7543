' Runs 007's clsSQLConnection as the table plan does: PARAMTPVSW.INI in the till folder names the
' database and server, CreateDataSet reads through the Pervasive stand-in from PostgreSQL.
Public Class SQLConnectionTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own new folder, which Dispose deletes.
    ''' </summary>
    Private ReadOnly kasse As String = Path.Combine(Path.GetTempPath(), "obranix-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' This connection only adds and removes test rows, apart from the clsSQLConnection under test.
    ''' </summary>
    Private ReadOnly server As New PsqlConnection("ServerDSN=TischplanPVSW;ServerName=127.0.0.1")

    Private Function Verbindung(datenbank As String) As clsSQLConnection
        Directory.CreateDirectory(kasse)
        ' The database name is the only value that differs between the two tests.
        File.WriteAllText(Path.Combine(kasse, "PARAMTPVSW.INI"), "[TISCHPLAN]" & vbCrLf & "SQLDATENBANK=" & datenbank & vbCrLf & "SQLSERVER=127.0.0.1" & vbCrLf)
        ' The till folder is set before the clsSQLConnection is built and used.
        clsKassenverzeichnis.aktKassenverzeichnis = kasse
        Return New clsSQLConnection()
    End Function

    Private Sub Ausfuehren(sql As String, ParamArray werte() As Object)
        ' The connection opens on first use and stays open until Dispose closes it.
        If server.State = ConnectionState.Closed Then server.Open()
        Dim cmd As New PsqlCommand(sql, server)
        For Each w In werte
            ' Every value gets the same name; the "?" placeholders are filled in the order the
            ' values are added.
            cmd.Parameters.Add(New PsqlParameter("p", w))
        Next
        cmd.ExecuteNonQuery()
    End Sub

    <Fact>
    Public Sub CreateDataSet_fills_the_named_table_with_the_rows_of_the_database()
        ' A RaumIndex above 900 keeps these rows apart from other rows, and Dispose deletes them.
        Ausfuehren("INSERT INTO Raum (RaumIndex, RaumNummer, RaumBezeichnung) VALUES (?, ?, ?)", 901, 7, "Wintergarten")
        Ausfuehren("INSERT INTO Raum (RaumIndex, RaumNummer, RaumBezeichnung) VALUES (?, ?, ?)", 902, 8, "Saal")
        Dim con As PsqlConnection = Nothing, da As PsqlDataAdapter = Nothing
        ' fehlt starts as True, so the assertion below proves that CreateDataSet cleared it.
        Dim ds As DataSet = Nothing, dt As DataTable = Nothing, fehlt As Boolean = True

        Verbindung("TischplanPVSW").CreateDataSet(con, da, ds, dt, "SELECT * FROM Raum WHERE RaumIndex > 900 ORDER BY RaumIndex", "Raum", fehlt)

        Assert.False(fehlt)
        Assert.Same(dt, ds.Tables("Raum"))
        Assert.Equal({"Wintergarten", "Saal"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("RaumBezeichnung"))))
        Assert.Equal(8, CInt(dt.Rows(1)("RaumNummer")))
        ' The connection comes back through the ByRef argument and is left open.
        Assert.Equal(ConnectionState.Open, con.State)
    End Sub

    <Fact>
    Public Sub A_missing_database_reaches_the_caller_as_Pervasives_database_error()
        Dim con As PsqlConnection = Nothing, da As PsqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing, dt As DataTable = Nothing, fehlt As Boolean = False
        Dim verb = Verbindung("KeinTischplan")

        ' The error reaches the caller as a PsqlException; it is not reported through fehlt.
        Dim ex = Assert.Throws(Of PsqlException)(Sub() verb.CreateDataSet(con, da, ds, dt, "SELECT * FROM Raum", "Raum", fehlt))

        ' 003 creates the database on -3398 or -1206.
        Assert.Equal(-3398, ex.Number)
        ' The DataSet argument is never filled when the database cannot be reached.
        Assert.Null(ds)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The cleanup also runs after a failed test, so no rows above 900 are left behind.
        Ausfuehren("DELETE FROM Raum WHERE RaumIndex > 900")
        server.Close()
        If Directory.Exists(kasse) Then Directory.Delete(kasse, True)
    End Sub
End Class
