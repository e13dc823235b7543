' Job 5: hotel rooms and regular guests: a room assigned to a table and taken off again, the automatic
' assignment at the start, the guest info, the room buttons rebuilt.
Public Class Zimmer

    <Fact>
    Public Sub Zimmer_zuordnen_und_aufheben()
        Anlegen("INSERT INTO EingecheckteZimmer VALUES (101, 'Huber', 'Anna', 0, 'Vegetarier')")
        Dim p = Oeffnen(zimmerZuordnen:=True)
        Klick(p, "btnZizu")
        Dim liste = CType(K(p, "lstbZimmerzuordnung"), ListBox)
        Assert.Equal("101 Huber", liste.Items.Cast(Of String)().Single().Trim())
        liste.SelectedIndex = 0
        Tippen(liste)
        Tippen(TischButton(p, "12"))
        Assert.Equal({"12 101"}, Zeilen("SELECT Tischnummer, Zimmernummer FROM Zimmerzuordnung").Select(Function(z) String.Join(" ", z)))
        Assert.Equal("12/ZI 101 -" & Environment.NewLine & "Huber", TischButton(p, "12").Text) ' at once, and taken off by the next tap
        Tippen(TischButton(p, "12"))
        Assert.Empty(Zeilen("SELECT * FROM Zimmerzuordnung"))
        Assert.Equal("12", TischButton(p, "12").Text)
        Schliessen(p)
    End Sub

    <Fact>
    Public Sub Automatisch_zugeordnet_und_Gastinfo()
        Anlegen("INSERT INTO EingecheckteZimmer VALUES (101, 'Huber', 'Anna', 0, 'Vegetarier')", Tisch(3, "101", 220, 20))
        Dim p = Oeffnen(zimmerAutomatisch:=True, zimmerGrafisch:=True)
        Assert.Equal({"101 101"}, Zeilen("SELECT Tischnummer, Zimmernummer FROM Zimmerzuordnung").Select(Function(z) String.Join(" ", z)))
        Assert.StartsWith("101/ZI 101 -", TischButton(p, "101").Text)
        Tippen(K(p, "zimZ1"))
        Klick(p, "btnInfo")
        Dim info As String = Nothing
        Antworten.Enqueue(Sub(f)
                              info = K(f, "lblGastname").Text.Split(ControlChars.Lf)(0) & ": " & K(f, "lblGastinfo").Text
                              f.Close()
                          End Sub)
        Tippen(K(p, "Zimmer 101"))
        Assert.Equal("Huber: Vegetarier", info)
        Schliessen(p)
    End Sub

    <Fact>
    Public Sub Zimmerknopf_nach_dem_Neuaufbau_einmal_da()
        Anlegen("INSERT INTO EingecheckteZimmer VALUES (101, 'Huber', 'Anna', 0, '')")
        Dim p = Oeffnen(kellnerschloss:=True, zimmerGrafisch:=True)
        Sql("INSERT INTO BelegteTische VALUES (1100, '01', '01', '')")
        p.timerBelegteTische.Enabled = True ' a changed count of occupied tables rebuilds the rooms
        Warten(1.5)
        Assert.Single(p.Controls.Cast(Of Control)().Where(Function(c) c.Name = "zimZ1"))
        Schliessen(p)
    End Sub

End Class
