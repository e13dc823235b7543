' Opens the table plan as the till's 016 does (the 34-argument constructor) on the Tischplan database of the
' SQL Server stand-in.
Public Class TischplanTests

    <Fact>
    Public Sub Plan_shows_both_tables_on_the_rooms_panel()
        Anlegen()
        Dim p = Oeffnen()
        Dim tische = Alle(p).Where(Function(k) TypeOf k Is Button AndAlso k.Name Like "Button #").ToList()

        Assert.Equal({"11", "12"}, tische.Select(Function(k) k.Text).OrderBy(Function(t) t))
        Assert.Same(tische(0).Parent, tische(1).Parent)
        Assert.IsAssignableFrom(Of Panel)(tische(0).Parent)
        Assert.True(tische(0).Visible And tische(1).Visible)
        Schliessen(p)
    End Sub

    <Fact>
    Public Sub Beenden_ends_the_plan_with_code_B()
        Anlegen()
        Dim p = Oeffnen()
        p.btnBeenden.PerformClick()
        Application.DoEvents()

        Assert.Equal(-6L, p.Tischnummer_GALRETOR_uebergeben())
        Assert.True(p.IsDisposed)
        Schliessen(p)
    End Sub

End Class
