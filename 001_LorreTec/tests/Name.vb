' Job 6: the table name (btnName) typed on frmName's on-screen keyboard, read back by the host.
Public Class Name

    <Fact>
    Public Sub Tischname_eintippen()
        Anlegen("INSERT INTO BelegteTische VALUES (1100, '01', '01', '')")
        Dim p = Oeffnen()
        Tippen(K(p, "btnZiffernblockneu"))
        ' Queued before the click because btnName opens frmName modally and the timer hands it
        ' this answer. Aktivieren makes frmName the active window first.
        Antworten.Enqueue(Sub(f)
                              Aktivieren(f)
                              For Each t In {"m", "e", "i", "e", "r", "Enter"}
                                  CType(Alle(K(f, "ctrlKeyBoard")).First(Function(c) c.Text = t), Button).PerformClick()
                                  Application.DoEvents()
                              Next
                          End Sub)
        Klick(p, "btnName")
        ' The lower-case keys come back upper case.
        Assert.Equal("MEIER", p.TischName)
        Assert.True(p.bnTischnameInsert)
        Schliessen(p)
    End Sub

End Class
