' Job 9: the backup after a change (Datenbank_sichern): sscript.SQL and save_tischplan.bat in the till folder;
' the batch can't be started here, and the user gets the plan's own message for it.
Public Class Sichern

    <Fact>
    Public Sub Sicherung_nach_einer_Aenderung()
        Anlegen()
        File.Delete(Path.Combine(Kasse, "sscript.SQL"))
        File.Delete(Path.Combine(Kasse, "save_tischplan.bat"))
        Dim p = Oeffnen()
        Klick(p, "btnTischgestaltung")
        Klick(p, "btnVeraendern")
        Ziehen(TischButton(p, "12"), 50, 30, 70, 50)
        Assert.Equal("BACKUP DATABASE Tischplan TO DISK='C:\tischplan_backup\Tischplan.bak' WITH INIT", File.ReadAllText(Path.Combine(Kasse, "sscript.SQL")).Trim())
        Dim bat = File.ReadAllLines(Path.Combine(Kasse, "save_tischplan.bat"))
        Assert.Equal({"ECHO OFF", "CLS", "CD\", Kasse, "CD\", "COPY sscript.SQL C:\"}, bat.Take(6))
        Assert.Contains("C:\OSQL -Usa -Psa -S " & Server & " -i C:\sscript.SQL", bat)
        Assert.Equal(1, Meldungen.Count)
        Assert.StartsWith(TransText(1525), Meldungen(0))
        Assert.False(p.IsDisposed)
        Schliessen(p)
    End Sub

End Class
