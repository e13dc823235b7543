' Job 3: texts and pictures on the plan (room designer): added, moved, resized, deleted; the picture is the
' part's blank placeholder in the till folder's Bitmaps\.
Public Class TexteBilder

    <Fact>
    Public Sub Texte_und_Bilder()
        Anlegen()
        Directory.CreateDirectory(Path.Combine(Kasse, "Bitmaps"))
        ' Overwriting an existing copy lets the test run again on a till folder that already holds
        ' the picture.
        File.Copy(Path.Combine(Teil, "kasse", "Bitmaps", "Leer.bmp"), Path.Combine(Kasse, "Bitmaps", "Leer.bmp"), True)
        Dim p = Oeffnen()
        Dim raum = TischButton(p, "11").Parent
        Klick(p, "btnRaumgestaltung")
        Klick(p, "btnTextanlegen")
        K(p, "txtText").Text = "Bar"
        Klick(p, "chkFett")
        Klick(p, "chkKursiv")
        ' The drag's start point (200, 150) becomes the label's position, and the later move
        ' shifts it.
        Ziehen(raum, 200, 150, 260, 170)
        Klick(p, "btnTextanlegen")
        K(p, "txtText").Text = "Eingang"
        Klick(p, "chkTextdrehen")
        Ziehen(raum, 300, 200, 320, 280)
        Assert.True(CType(Alle(raum).First(Function(c) c.Text = "Bar"), Label).Font.Bold)
        Assert.IsType(Of clsLabeldrehen)(Alle(raum).First(Function(c) c.Text = "Eingang"))
        Klick(p, "btnTextverschieben")
        ' In move mode, a drag from (3, 3) to (33, 13) inside the label shifts it by +30, +10, to
        ' 230, 160.
        Ziehen(Alle(raum).First(Function(c) c.Text = "Bar"), 3, 3, 33, 13)
        Klick(p, "btnTextloeschen")
        ' In delete mode a tap removes "Eingang", so only one Label row is left.
        Tippen(Alle(raum).First(Function(c) c.Text = "Eingang"))
        ' The last three fields are Labelkursiv, Labelfett and Gedreht: "1 1 0" means italic, bold
        ' and not turned, from the check boxes ticked before the first drag.
        Assert.Equal({"Bar 230 160 1 1 0"}, Zeilen("SELECT Bezeichnung, ButtonX, ButtonY, Labelkursiv, Labelfett, Gedreht FROM Label").Select(Function(z) String.Join(" ", z)))

        Klick(p, "rdoBitmapeinstellung")
        ' The answer is queued before the click that opens the file dialog. It types the name into
        ' the dialog's first empty ComboBox and presses Open.
        Antworten.Enqueue(Sub(f)
                              Alle(f).OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = "Leer.bmp"
                              Warten(1) ' Mono's dialog hangs when closed while it still draws the picture's thumbnail
                              CType(Alle(f).First(Function(c) c.Text = "Open"), Button).PerformClick()
                          End Sub)
        Klick(p, "btnBitmapanlegen")
        Dim bild = Alle(raum).OfType(Of PictureBox)().Single()
        Klick(p, "btnBitmapverschieben")
        Ziehen(bild, 5, 5, 105, 55)
        Klick(p, "btnBitmapveraendern")
        Ziehen(bild, 40, 40, 80, 60)
        Klick(p, "btnRaumgestaltung")
        Assert.Empty(Meldungen)
        ' This checks the position and size stored after both the move drag and the resize drag.
        Assert.Equal({"Leer.bmp 100 50 140 70"}, Zeilen("SELECT Bezeichnung, ButtonX, ButtonY, ButtonW, ButtonH FROM Bitmaps").Select(Function(z) String.Join(" ", z)))
        Schliessen(p)

        p = Oeffnen()
        raum = TischButton(p, "11").Parent
        Assert.Equal({"Bar"}, Alle(raum).OfType(Of Label)().Select(Function(c) c.Text))
        bild = Alle(raum).OfType(Of PictureBox)().Single()
        ' Image.Size is the bitmap's own pixel size, not the stored width and height of the box.
        Assert.Equal(New Drawing.Size(48, 48), bild.Image.Size)
        Klick(p, "btnRaumgestaltung")
        Klick(p, "rdoBitmapeinstellung")
        Klick(p, "btnBitmaploeschen")
        Tippen(bild)
        ' After the tap in bitmap delete mode, no Bitmaps row is left.
        Assert.Empty(Zeilen("SELECT * FROM Bitmaps"))
        Klick(p, "btnRaumgestaltung")
        Schliessen(p)
    End Sub

End Class
