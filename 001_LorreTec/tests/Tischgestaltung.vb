' Job 1: the table designer (btnTischgestaltung): each change saved to Tischplan / TischZusammengelegt and
' shown again when the plan is opened anew; the lock file TPG0001.bew in the till folder.
Public Class Tischgestaltung

    ' Bezeichnung, ButtonX, ButtonY, SizeW, SizeH, TischFarbe, TischRund, TischButton, Tischkomma, Winkel, Sichtbar.
    Private Shared Function Zeile(tag As String) As String()
        ' Single() makes the helper fail when the tag matches no row or more than one row. Each
        ' field is trimmed so that padded columns compare as plain text. In the returned array,
        ' index 6 is TischRund, 8 is Tischkomma and 10 is Sichtbar.
        Return Zeilen("SELECT Bezeichnung, ButtonX, ButtonY, SizeW, SizeH, TischFarbe, TischRund, TischButton, Tischkomma, Winkel, Sichtbar FROM Tischplan WHERE ButtonTag = '" & tag & "'").Single().Select(Function(x) Trim(CStr(x))).ToArray()
    End Function

    <Fact>
    Public Sub Tische_anlegen_nummerieren_verschieben_faerben_drehen_loeschen()
        Anlegen()
        Dim p = Oeffnen()
        Dim raum = TischButton(p, "11").Parent
        Klick(p, "btnTischgestaltung")
        ' Opening the designer writes the lock file, and cmdAbbrechen removes it again.
        Assert.True(File.Exists(Path.Combine(Kasse, "TPG0001.bew")))
        Klick(p, "btnErzeugen")
        ' The drag creates "Button 3" at 300, 100 with a size of 70 × 50.
        Ziehen(raum, 300, 100, 370, 150)
        Klick(p, "btnTischnummer")
        ' The queued answer sets Tischnummer to 15 in the property dialog that the next tap opens.
        Antworten.Enqueue(Eigenschaften("Tischnummer", "15"))
        Tippen(K(raum, "Button 3"))
        Klick(p, "btnVerschieben")
        ' Dragging from (5, 5) to (35, 25) moves the table by +30, +20, to 330, 120.
        Ziehen(TischButton(p, "15"), 5, 5, 35, 25)
        Klick(p, "btnVeraendern")
        ' Dragging from (60, 40) to (80, 60) grows the table by 20 each way, from 70 × 50 to 90 ×
        ' 70.
        Ziehen(TischButton(p, "15"), 60, 40, 80, 60)
        Klick(p, "btnFarbauswahl")
        Antworten.Enqueue(Eigenschaften("BackColor", Drawing.Color.Blue))
        ' A tap on the colour label picks blue, and the next tap on a table applies it.
        Tippen(K(p, "lblAktuelleFarbe"))
        Tippen(TischButton(p, "15"))
        Klick(p, "btnRunderButton")
        ' In round mode the drag creates "Button 4", stored with TischRund 1.
        Ziehen(raum, 300, 250, 350, 300)
        Klick(p, "btnErzeugen")
        ' rbFlach makes "Button 5" a flat table (TischButton 0), and btnWinkel then turns it to
        ' 45.
        Klick(p, "rbFlach")
        Ziehen(raum, 100, 250, 170, 290)
        Klick(p, "btnWinkel")
        Tippen(K(raum, "Button 5"))
        Klick(p, "cmdLoeschen")
        Tippen(TischButton(p, "12"))
        Klick(p, "cmdAbbrechen")
        Assert.False(File.Exists(Path.Combine(Kasse, "TPG0001.bew")))
        Assert.DoesNotContain(Meldungen, Function(m) m.StartsWith(TransText(1501)))
        ' This checks number, x, y, width, height, colour, round and button flag, as traced in the
        ' drags above.
        Assert.Equal({"15", "330", "120", "90", "70", CStr(Drawing.Color.Blue.ToArgb()), "0", "1"}, Zeile("Button 3").Take(8))
        Assert.Equal("1", Zeile("Button 4")(6))
        Assert.Equal({"0", "0", "0", "45"}, Zeile("Button 5").Skip(6).Take(4))
        Assert.Empty(Zeilen("SELECT * FROM Tischplan WHERE ButtonTag = 'Button 2'"))
        Schliessen(p)

        p = Oeffnen()
        raum = TischButton(p, "11").Parent
        Assert.Equal(Drawing.Color.Blue.ToArgb(), TischButton(p, "15").BackColor.ToArgb())
        ' The stored y of 120 shows as 138 when the plan is opened again, while x stays 330.
        Assert.Equal(New Drawing.Point(330, 138), TischButton(p, "15").Location) ' y at the plan's screen scale
        Assert.IsType(Of OvalButton)(K(raum, "Button 4"))
        Assert.IsType(Of OvalButton)(K(raum, "Button 5"))
        Assert.DoesNotContain(Alle(raum), Function(c) c.Name = "Button 2")
        Schliessen(p)
    End Sub

    <Fact>
    Public Sub Tische_teilen_zusammenlegen_aufheben_und_Sperre()
        Anlegen()
        ' A lock file that already exists makes the designer refuse with text 1532 and keep
        ' pnlTisch hidden.
        File.WriteAllText(Path.Combine(Kasse, "TPG0001.bew"), "Tischplan gesperrt!")
        Dim p = Oeffnen()
        Klick(p, "btnTischgestaltung")
        Assert.Equal({TransText(1532)}, Meldungen)
        Assert.False(K(p, "pnlTisch").Visible)
        File.Delete(Path.Combine(Kasse, "TPG0001.bew"))
        Klick(p, "btnTischgestaltung")
        Klick(p, "btnKommatische")
        Tippen(TischButton(p, "11"))
        ' Two taps in split mode give Tischkomma 2. When the plan is opened again, these show as
        ' the buttons ",10" and ",20".
        Tippen(TischButton(p, "11"))
        Assert.Equal("2", Zeile("Button 1")(8))
        Klick(p, "btnVerschieben")
        ' Dragging table 12 onto table 11 joins them. TischZusammengelegt then links Button 1 to
        ' Button 2, and Button 2 gets Sichtbar 0.
        Ziehen(TischButton(p, "12"), 5, 5, -80, 10)
        Assert.Contains(TransText(1522), Meldungen)
        Assert.Equal({"Button 1", "Button 2"}, Zeilen("SELECT Tischnummer, Zusammengelegt FROM TischZusammengelegt").Single().Select(Function(x) Trim(CStr(x))))
        Assert.Equal("0", Zeile("Button 2")(10))
        Schliessen(p)

        p = Oeffnen()
        Assert.DoesNotContain(Alle(p), Function(c) c.Name = "Button 2" AndAlso c.Visible)
        Assert.Equal({",10", ",20"}, Alle(p).Where(Function(c) c.Name.StartsWith("Button 1,")).Select(Function(c) c.Text).OrderBy(Function(t) t))
        Klick(p, "btnAufheben")
        ' Undoing the join deletes the row, sets Sichtbar back to 1 and shows table 12 again.
        Tippen(TischButton(p, "11"))
        Assert.Empty(Zeilen("SELECT * FROM TischZusammengelegt"))
        Assert.Equal("1", Zeile("Button 2")(10))
        Assert.Contains(Alle(p), Function(c) c.Name = "Button 2" AndAlso c.Visible)
        Schliessen(p)
    End Sub

    <Fact>
    Public Sub Gedrehter_flacher_Tisch_beim_Oeffnen_gedreht()
        ' The update turns table 13 into a flat table at 30 degrees.
        Anlegen(Tisch(3, "13", 200, 100), "UPDATE Tischplan SET TischButton = 0, Winkel = 30 WHERE ID = 3")
        Dim p = Oeffnen()
        Dim t = K(p, "Button 3")
        ' Pumping the message loop lets the form paint before the screen is copied.
        For i = 1 To 20
            Application.DoEvents()
        Next
        ' What the screen shows: the corner of the turned table's box is left in the plan's colour.
        Dim bild As New Drawing.Bitmap(t.Width, t.Height)
        Drawing.Graphics.FromImage(bild).CopyFromScreen(t.PointToScreen(Drawing.Point.Empty), Drawing.Point.Empty, t.Size)
        Assert.Equal(-16744448, bild.GetPixel(t.Width \ 2, t.Height \ 2).ToArgb())
        ' The same ARGB value is checked both ways, so the test fails both when the turned shape
        ' is missing and when the whole box is painted.
        Assert.NotEqual(-16744448, bild.GetPixel(1, 1).ToArgb())
        Schliessen(p)
    End Sub

End Class
