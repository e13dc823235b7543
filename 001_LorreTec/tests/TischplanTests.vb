' Opens the table plan as the till's 016 does (the 34-argument constructor, server 127.0.0.1), on the
' Tischplan database of the SQL Server stand-in that test.sh starts (TDSPORT, when set, names its port).
Public Class TischplanTests

    Private Shared ReadOnly Server As String = "127.0.0.1" &
        If(Environment.GetEnvironmentVariable("TDSPORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("TDSPORT"))

    ' Room 1 "Saal" with the tables 11 and 12 (ButtonTag "Button 1" and "Button 2").
    Private Shared Function PlanOeffnen() As frmTischplan
        Using con As New SqlConnection("Server=" & Server & ";DataBase=Tischplan;User ID=sa;Password=sa")
            con.Open()
            For Each befehl In {"DELETE FROM Raum", "DELETE FROM Tischplan",
                "INSERT INTO Raum (RaumIndex, RaumNummer, RaumBezeichnung, RaumFarbe, RaumSchriftart, SchriftGroesse, SchriftFarbe) VALUES (1, 1, 'Saal', -32768, 'Arial', 8, -16777216)",
                "INSERT INTO Tischplan (ID, Bezeichnung, ButtonX, ButtonY, SizeW, SizeH, ButtonTag, TischFarbe, TischRund, TischFarbe2, TischButton, Raum, Schriftgroesse, Schriftfarbe, Schriftart, Sichtbar, Tischkomma, Winkel) VALUES (1, '11', 20, 20, 60, 40, 'Button 1', -16744448, 0, -16744448, 1, 1, 9.75, -256, 'Arial', 1, 0, 0)",
                "INSERT INTO Tischplan (ID, Bezeichnung, ButtonX, ButtonY, SizeW, SizeH, ButtonTag, TischFarbe, TischRund, TischFarbe2, TischButton, Raum, Schriftgroesse, Schriftfarbe, Schriftart, Sichtbar, Tischkomma, Winkel) VALUES (2, '12', 120, 20, 60, 40, 'Button 2', -16744448, 0, -16744448, 1, 1, 9.75, -256, 'Arial', 1, 0, 0)"}
                Using cmd As New SqlCommand(befehl, con)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Dim kasse As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "kasse-tischplan")).FullName
        Dim plan As New frmTischplan("Martina", "01", "01", True, True, True, False, True, 1, False, False, False, False, "", kasse,
            False, False, False, False, False, "", "", "", 99, False, False, 0, 0, 0, True, False, Server, "sa", "sa")
        plan.Show()
        Application.DoEvents()
        Return plan
    End Function

    Private Shared Function Alle(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) {k}.Concat(Alle(k)))
    End Function

    <Fact>
    Public Sub Plan_shows_both_tables_on_the_rooms_panel()
        Dim plan = PlanOeffnen()
        Dim tische = Alle(plan).Where(Function(k) TypeOf k Is Button AndAlso k.Name Like "Button #").ToList()

        Assert.Equal({"11", "12"}, tische.Select(Function(k) k.Text).OrderBy(Function(t) t))
        Assert.Same(tische(0).Parent, tische(1).Parent)
        Assert.IsAssignableFrom(Of Panel)(tische(0).Parent)
        Assert.True(tische(0).Visible And tische(1).Visible)
        plan.Close()
    End Sub

    <Fact>
    Public Sub Beenden_ends_the_plan_with_code_B()
        Dim plan = PlanOeffnen()
        plan.btnBeenden.PerformClick()
        Application.DoEvents()

        Assert.Equal(-6L, plan.Tischnummer_GALRETOR_uebergeben())
        Assert.True(plan.IsDisposed)
    End Sub

End Class
