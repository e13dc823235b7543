' Drives the setup dialog as a user does. It writes into the parent of its own folder (as Kasse\ for
' Kasse\Tischplan\TischplanInstall.exe), here tests/bin/Debug, and makes C:\tischplan_backup in the working folder,
' which the tests set to that folder. The restore asks the SQL Server stand-in that test.sh starts, as the
' instance <machine>\KASSE.
Public Class HauptmaskeTests
    Implements IDisposable

    Private Shared ReadOnly Programm As String = Path.GetDirectoryName(GetType(frmHauptmaske).Assembly.Location)
    Private Shared ReadOnly Kasse As String = Path.GetDirectoryName(Programm)
    Private Shared ReadOnly Rechner As String = UCase(Trim(SystemInformation.ComputerName))
    Private ReadOnly alterOrdner As String = Environment.CurrentDirectory
    Private ReadOnly formulare As New List(Of Form)
    Private ReadOnly meldungen As New List(Of String)
    Private WithEvents Uhr As New Timer With {.Interval = 50}
    ''' <summary>Set by a test: the next message box is answered with Cancel.</summary>
    Private abbrechen As Boolean

    Public Sub New()
        Environment.CurrentDirectory = Kasse
        For Each datei In {"ParamTP.ini", "rscript.sql", "restore_tischplan.bat"}
            File.Delete(Path.Combine(Kasse, datei))
        Next
        Uhr.Start()
    End Sub

    ''' <summary>Answers each message box as a user does, with its Ja or OK button (or Cancel), and notes title and text.</summary>
    Private Sub Uhr_Tick(sender As Object, e As EventArgs) Handles Uhr.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
            If formulare.Contains(f) Then Continue For
            formulare.Add(f)
            meldungen.Add(f.Text & ": " & String.Join(" ", f.Controls.OfType(Of Label)().Select(Function(l) l.Text)))
            Dim antworten = If(abbrechen, {"Cancel"}, {"Ja", "Ok", "OK"})
            abbrechen = False
            f.Controls.OfType(Of Button)().First(Function(b) b.Visible AndAlso antworten.Contains(b.Text)).PerformClick()
        Next
    End Sub

    Private Shared Function Element(Of T As Control)(c As Control, name As String) As T
        Return CType(c.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Starts the dialog, clicks the named options in turn and then OK.</summary>
    Private Function Ausfuehren(ParamArray optionen As String()) As frmHauptmaske
        Dim maske As New frmHauptmaske()
        formulare.Add(maske)
        maske.Show()
        For Each name In optionen
            Element(Of RadioButton)(maske, name).PerformClick()
        Next
        Element(Of Button)(maske, "btnOk").PerformClick()
        Application.DoEvents()
        Return maske
    End Function

    ' Server alone selects Express, as MSDE is hidden on this system (major version 6 and above); the other
    ' editions are clicked after it.
    <Theory>
    <InlineData("rdoExpr", "\KASSE", "\MSSQL.1\MSSQL\Data\")>
    <InlineData("rdoServer", "\KASSE", "\MSSQL.1\MSSQL\Data\")>
    <InlineData("rdbUpdateMSDE", "\KASSE", "\MSSQL.1\MSSQL\Data\")>
    <InlineData("rdoSQL", "", "\Microsoft SQL SERVER\MSSQL\Data\")>
    Public Sub Server_install_writes_ParamTP_ini_and_rscript_sql_of_the_chosen_edition(edition As String, instanz As String, ordner As String)
        Dim maske = Ausfuehren("rdoServer", edition)

        Assert.Equal({"[TISCHPLAN]", "SQLDB=1", "SQLDATENBANK=Tischplan", "SQLSERVER=" & Rechner & instanz, "SQLUSER=sa", "SQLPW=SA_PASSWORD"},
                     File.ReadAllLines(Path.Combine(Kasse, "ParamTP.ini")))
        Assert.Contains("C:\OSQL -Usa -PSA_PASSWORD -S """ & Rechner & instanz & """ -i C:\rscript.SQL", File.ReadAllLines(Path.Combine(Kasse, "restore_tischplan.bat")))
        Dim skript = File.ReadAllText(Path.Combine(Kasse, "rscript.sql"))
        Assert.StartsWith("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak' WITH MOVE 'Tischplan_Data' TO 'C:\", skript)
        Assert.Contains(ordner & "Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO ", skript)
        Assert.True(Directory.Exists("C:\tischplan_backup"))
        Assert.Contains("Tischplan.dll: regti.bat fehlt im Kassenverzeichnis (Kasse\Tischplan)!", meldungen)
        Assert.True(maske.IsDisposed)
    End Sub

    <Fact>
    Public Sub A_batch_that_cannot_be_started_ends_in_the_programs_message()
        For Each datei In {"regti.bat", "sqlexpr.bat"}
            File.WriteAllText(Path.Combine(Programm, datei), "ECHO" & vbCrLf)
        Next
        Try
            Dim maske = Ausfuehren("rdoServer", "rdoExpr")

            Assert.Contains(meldungen, Function(m) m.StartsWith("Tischplan.dll: Es ist ein Fehler aufgetreten: "))
            Assert.Contains(meldungen, Function(m) m.StartsWith("SQLEXPRESS: Es ist ein Fehler aufgetreten: "))
            Assert.True(maske.IsDisposed)
        Finally
            File.Delete(Path.Combine(Programm, "regti.bat"))
            File.Delete(Path.Combine(Programm, "sqlexpr.bat"))
        End Try
    End Sub

    <Fact>
    Public Sub Restore_writes_rscript_sql_with_the_data_folder_of_the_server()
        Dim ordner = New RestoreDatabase.clsRestore_Tischplan().GetSqlServerPath(Rechner & "\KASSE")

        Dim maske = Ausfuehren("rdoServer", "rdRestoreDB")

        Assert.True(Directory.Exists(ordner))
        Assert.Equal("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak' WITH MOVE 'Tischplan_Data' TO '" & ordner &
                     "\Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO '" & ordner & "\Tischplan_Log.Ldf', REPLACE",
                     File.ReadAllText(Path.Combine(Kasse, "rscript.sql")).TrimEnd())
        Assert.Contains("Tischplan.dll: restore_tischplan.bat fehlt im Kassenverzeichnis!", meldungen)
        Assert.False(File.Exists(Path.Combine(Kasse, "ParamTP.ini")))
        Assert.False(maske.IsDisposed)
    End Sub

    <Fact>
    Public Sub Restore_cancelled_writes_nothing_and_keeps_the_dialog_open()
        abbrechen = True

        Dim maske = Ausfuehren("rdoServer", "rdRestoreDB")

        Assert.False(File.Exists(Path.Combine(Kasse, "rscript.sql")))
        Assert.False(File.Exists(Path.Combine(Kasse, "ParamTP.ini")))
        Assert.False(maske.IsDisposed)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Uhr.Dispose()
        For Each f In formulare
            f.Dispose()
        Next
        Environment.CurrentDirectory = alterOrdner
    End Sub

End Class
