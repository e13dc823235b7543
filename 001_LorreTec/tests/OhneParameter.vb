' Job 10: the parameterless constructor opens the plan on the connection of PARAMTP.INI in the application's folder.
Public Class OhneParameter

    <Fact>
    Public Sub Plan_ohne_Parameter()
        Anlegen()
        Dim ordner = Path.GetDirectoryName(GetType(frmTischplan).Assembly.Location)
        File.WriteAllLines(Path.Combine(ordner, "PARAMTP.INI"), {"SQLSERVER=" & Server, "SQLUSER=sa", "SQLPW=sa"})
        Dim p = New frmTischplan()
        p.Show()
        Application.DoEvents()
        Assert.Equal({"11", "12"}, Alle(p).Where(Function(c) c.Name Like "Button #").Select(Function(c) c.Text).OrderBy(Function(t) t))
        Assert.Equal("Martina", K(p, "lblBediener").Text)
        p.Dispose()
    End Sub

End Class
