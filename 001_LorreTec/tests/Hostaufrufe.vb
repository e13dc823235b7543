' Job 7: what the host calls on the open plan: Verstecken, Tischnummer_einstellen (shown at Shown, taken with OK),
' SetBonsteuerungText, the Abbrechen calls and Close_Tischplan.
Public Class Hostaufrufe

    ''' <summary>
    ''' Built without Oeffnen so the table number can be set before Show, so no timer answers
    ''' dialogs here and the form is disposed directly rather than through Schliessen.
    ''' </summary>
    <Fact>
    Public Sub Verstecken_Vorgabe_Bonsteuerung()
        Anlegen()
        Dim p As New frmTischplan("Martina", "01", "01", True, True, True, False, True, 1, False, False, False, False, "", Kasse,
            False, False, True, False, False, "", "", "", 1, False, False, 0, 0, 0, True, False, Server, "sa", "sa")
        p.Tischnummer_einstellen("17", True)
        p.Show()
        Application.DoEvents()
        Assert.Equal("17", K(p, "txtTischeingabe").Text)
        p.SetBonsteuerungText("Bon 2")
        Assert.Equal("Bon 2", K(p, "lblBonst").Text)
        p.Verstecken()
        ' Verstecken only hides the form, and the same instance comes back with Show.
        Assert.False(p.Visible)
        p.Show()
        Assert.True(p.Visible)
        p.Dispose()
    End Sub

    <Fact>
    Public Sub Einstellige_Vorgabe_mit_OK_gewaehlt()
        Anlegen()
        Dim p As New frmTischplan("Martina", "01", "01", True, True, True, False, True, 1, False, False, False, False, "", Kasse,
            False, False, True, False, False, "", "", "", 1, False, False, 0, 0, 0, True, False, Server, "sa", "sa")
        p.Tischnummer_einstellen("5", True)
        p.Show()
        Application.DoEvents()
        Klick(p, "btnTENOK")
        ' The one-digit preset 5 comes back as 500, on the same scale as table 99 returning 9900
        ' in the pseudo-table test.
        Assert.Equal(500L, p.Tischnummer_GALRETOR_uebergeben())
        p.Dispose()
    End Sub

    <Fact>
    Public Sub Abbrechen_und_Close_Tischplan_beenden_die_Gestaltung()
        Anlegen()
        Dim p = Oeffnen()
        Klick(p, "btnTischgestaltung")
        Klick(p, "btnErzeugen")
        p.Abbrechen2()
        Assert.False(K(p, "pnlTisch").Visible)
        ' Anlegen deleted this file first, so its absence shows that Abbrechen2 wrote nothing to
        ' the till folder.
        Assert.False(File.Exists(Path.Combine(Kasse, "TPG0001.bew")))
        Klick(p, "btnTischgestaltung")
        p.Close_Tischplan()
        Assert.False(File.Exists(Path.Combine(Kasse, "TPG0001.bew")))
        ' Schliessen still runs: it skips Close on the disposed form, then disposes the timer and
        ' dialogs.
        Assert.True(p.IsDisposed)
        Schliessen(p)
    End Sub

End Class
