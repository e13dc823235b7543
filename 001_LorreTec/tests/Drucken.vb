' Job 8: the plan printed (btnScreenshot) on the default printer (the README's setup makes it CUPS' PDF printer,
' whose pages land in ~/PDF).
Public Class Drucken

    <Fact>
    Public Sub Plan_drucken()
        Dim ordner = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Dim vorher = If(Directory.Exists(ordner), Directory.GetFiles(ordner, "*.pdf").Length, 0)
        Anlegen()
        Dim p = Oeffnen()
        Dim drucker As String = Nothing
        Antworten.Enqueue(Sub(f)
                              drucker = Alle(f).OfType(Of ComboBox)().First().Text
                              CObj(f.AcceptButton).PerformClick()
                          End Sub)
        Klick(p, "btnScreenshot")
        Assert.Equal(New Drawing.Printing.PrinterSettings().PrinterName, drucker)
        Dim bis = Now.AddSeconds(20)
        While Now < bis AndAlso If(Directory.Exists(ordner), Directory.GetFiles(ordner, "*.pdf").Length, 0) = vorher
            Threading.Thread.Sleep(200)
        End While
        Assert.Equal(vorher + 1, Directory.GetFiles(ordner, "*.pdf").Length)
        Schliessen(p)
    End Sub

End Class
