' Reads PARAMTPVSW.INI of the till folder (the current folder) and lists the rooms of the table plan.
Module Beispiel
    Sub Main()
        LorreTec.clsKassenverzeichnis.aktKassenverzeichnis = Environment.CurrentDirectory
        Dim con As PsqlConnection = Nothing, da As PsqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing, dt As DataTable = Nothing, dbFehlt As Boolean
        Call New clsSQLConnection().CreateDataSet(con, da, ds, dt, "SELECT * FROM Raum ORDER BY RaumIndex", "Raum", dbFehlt)
        For Each row As DataRow In ds.Tables("Raum").Rows
            Console.WriteLine(row("RaumNummer") & " " & row("RaumBezeichnung"))
        Next
    End Sub
End Module
