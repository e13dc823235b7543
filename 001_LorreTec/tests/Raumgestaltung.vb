' Job 2: the room designer (btnRaumgestaltung): rooms created, renamed, moved to another place and deleted.
Public Class Raumgestaltung

    <Fact>
    Public Sub Raeume_anlegen_umbenennen_umsortieren_loeschen()
        Anlegen(Tisch(3, "21", 20, 20, 2), "INSERT INTO Raum VALUES (2, 2, 'Terrasse', -16711936, 'Arial', 8, -16777216)")
        Dim p = Oeffnen()
        Klick(p, "btnRaumgestaltung")
        Klick(p, "btnRaumanlegen")
        Assert.True(K(p, "Raum3").Visible)
        Klick(p, "btnRAUMbenennen")
        ' Queued before the tap because tapping Raum3 in rename mode opens frmProperty modally.
        Antworten.Enqueue(Eigenschaften("RaumBezeichnung", "Bar", "Position", "1"))
        Tippen(K(p, "Raum3"))
        Klick(p, "btnRaumloeschen")
        Tippen(K(p, "Raum2"))
        ' Deleting Terrasse raises exactly this one message box, which the timer confirms with
        ' btnJa.
        Assert.Equal({TransText(1502)}, Meldungen)
        Klick(p, "btnRaumbeenden")
        ' Bar now holds index 1 but keeps RaumNummer 3, Saal moves to index 2, and Terrasse's
        ' table 21 is gone.
        Assert.Equal({"1 3 Bar", "2 1 Saal"}, Zeilen("SELECT RaumIndex, RaumNummer, RaumBezeichnung FROM Raum ORDER BY RaumIndex").Select(Function(z) String.Join(" ", z)))
        Assert.Empty(Zeilen("SELECT * FROM Tischplan WHERE Raum = 2"))
        Schliessen(p)

        p = Oeffnen()
        ' Reopened from the database, the room tabs follow the stored order from left to right.
        Assert.Equal({"Bar", "Saal"}, Alle(p).Where(Function(c) c.Name Like "Raum#").OrderBy(Function(c) c.Left).Select(Function(c) c.Text))
        Schliessen(p)
    End Sub

End Class
