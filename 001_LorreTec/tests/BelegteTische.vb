' Job 4: the occupied tables: the paged view (49 a page), its refresh when the count changes, pseudo tables, an
' occupied table beside one without a label.
Public Class BelegteTische

    Private Shared Function Seite(p As Form) As String
        Dim oben = p.Controls.Cast(Of Control)().First(Function(c) c.Name Like "paBT#" AndAlso c.Name <> "paBT0" AndAlso c.Visible)
        Return oben.Name & ": " & oben.Controls.Count
    End Function

    <Fact>
    Public Sub Seitenweise_und_neu_eingelesen()
        Anlegen(Enumerable.Range(1, 52).Select(Function(i) "INSERT INTO BelegteTische VALUES (" & (i * 100) & ", '01', '01', '')").ToArray())
        Dim p = Oeffnen(kellnerschloss:=True)
        Tippen(K(p, "btnZiffernblockneu"))
        Assert.Equal("paBT1: 49", Seite(p))
        Klick(p, "btnbelTischevor")
        Assert.Equal("paBT2: 3", Seite(p))
        Klick(p, "btnbelTischezurueck")
        Assert.Equal("paBT1: 49", Seite(p))
        Sql("INSERT INTO BelegteTische VALUES (5300, '01', '01', 'Neu')")
        p.timerBelegteTische.Enabled = True
        Warten(2.5)
        Assert.Contains(Alle(K(p, "paBT2")), Function(c) c.Text.StartsWith("53") AndAlso c.Text.Contains("Neu"))
        Schliessen(p)
    End Sub

    <Fact>
    Public Sub Pseudotisch_waehlen()
        Anlegen("INSERT INTO BelegteTische VALUES (1100, '01', '01', '')", "INSERT INTO BelegteTische VALUES (9900, '01', '01', '')")
        Dim p = Oeffnen(kellnerschloss:=True)
        p.timerBelegteTische.Enabled = True ' as the host opens it: the waiter locks are read every second
        Warten(1.5)
        Klick(p, "btnPseudotische")
        Dim liste = CType(K(p, "lstbPseudotische"), ListBox)
        Assert.Equal({"99"}, liste.Items.Cast(Of String)().Select(Function(t) t.Trim()))
        Sql("INSERT INTO BelegteTische VALUES (9700, '01', '01', '')") ' the timer's rebuild lists it, not the tables on the plan
        Warten(1.5)
        Assert.Equal({"97", "99"}, liste.Items.Cast(Of String)().Select(Function(t) t.Trim()))
        Tippen(liste, 5, liste.ItemHeight + 5)
        Assert.Equal(9900L, p.Tischnummer_GALRETOR_uebergeben())
        Assert.True(p.IsDisposed)
        Schliessen(p)
    End Sub

    <Fact>
    Public Sub Belegt_neben_einem_Tisch_ohne_Bezeichnung()
        Anlegen(Tisch(0, "", 220, 20), "INSERT INTO BelegteTische VALUES (1100, '01', '01', '')")
        Dim p = Oeffnen()
        Assert.Equal(Drawing.Color.Red, TischButton(p, "11").BackColor)
        Schliessen(p)
    End Sub

End Class
