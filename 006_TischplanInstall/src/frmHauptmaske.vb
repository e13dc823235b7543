' Installs the table-plan component on a till computer from a single dialog. The client path only
' runs the registration batch. The server path writes ParamTP.ini, regenerates
' restore_tischplan.bat and rscript.sql, creates the backup folder, registers the component and
' then optionally launches an MSDE or SQL Express setup batch. The selected radio buttons are read
' directly by most steps, and Server_name, which Serverinstallation computes first, is embedded in
' the ini file, the batch and the restore script, so those writers must run after it. Tool batches
' are looked up in the folder returned by GetAppDLLPath, while the generated files go one level up
' into its parent folder, and most steps report an exception through their own frmMessagebox so
' later steps still run.
Imports System.IO

Public Class frmHauptmaske

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows-Formular-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.BackColor = Color.FromArgb(0, 78, 152)
        Me.rdoClient.BackColor = Color.FromArgb(0, 78, 152)
        Me.rdoServer.BackColor = Color.FromArgb(0, 78, 152)
        Me.rdoMsde.BackColor = Color.FromArgb(0, 78, 152)
        Me.rdoServer.BackColor = Color.FromArgb(0, 78, 152)
        Me.pnlAuswahl.BackColor = Color.FromArgb(0, 78, 152)
        ' The OS version is read once here: its display string goes to Label1, and a major version
        ' of 6 or more removes the MSDE choice and selects SQL Express instead, the same test that
        ' rdoServer_Click repeats.
        Dim osvi As System.OperatingSystem = Environment.OSVersion()
        Me.OSVersion = osvi.VersionString
        Me.Label1.Text = "OS: " + Me.OSVersion
        ' bRestTi starts False and is set True only after the SQL Express install or upgrade batch
        ' has been started and has exited without an exception.
        Me.bRestTi = False
        Dim vr As System.Version = osvi.Version
        Dim major As Integer

        major = vr.Major ' = 6 für Windows Vista
        If (major >= 6) Then
            Me.rdoMsde.Checked = False
            Me.rdoMsde.Visible = False
            Me.rdoExpr.Checked = True
        End If


    End Sub

    ''' <summary>
    ''' Holds the trimmed, uppercased computer name, with "\KASSE" appended for the MSDE, Express,
    ''' upgrade and restore options; Serverinstallation assigns it before any writer that embeds it
    ''' runs, and the client path never sets it.
    ''' </summary>
    Private Server_name As String
    Private OSVersion As String
    Private bRestTi As Boolean

#Region "Events"
    Private Sub btnBeenden_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBeenden.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Any selection other than rdoClient, including rdUpdate, takes the server path, where the
    ''' database radio buttons decide what happens.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If Me.rdoClient.Checked = True Then
            'Client Installation
            Clientinstallation()
        Else
            'Server Installation
            Serverinstallation()
        End If
    End Sub

    Private Sub rdoServer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoServer.Click
        ' Clicking the server option reselects MSDE, or Express where MSDE is hidden, and this runs
        ' the matching CheckedChanged handler.
        If Environment.OSVersion.Version.Major >= 6 Then
            Me.rdoExpr.Checked = True
        Else
            Me.rdoMsde.Checked = True
        End If
        ' The selection panel is shown only here and is hidden again by the client and update
        ' clicks.
        Me.pnlAuswahl.Visible = True
    End Sub

    Private Sub rdoClient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoClient.Click
        ' Hiding the panel changes no Checked state, and Serverinstallation reads the database
        ' radio buttons whether or not they are visible.
        Me.pnlAuswahl.Visible = False
    End Sub
#End Region

#Region "Installationsroutinen"
    ''' <summary>
    ''' Hides the form so the registration messages stand alone, then shows the completion message
    ''' after Tischplan_registrieren returns, whether it reported success or an error, and closes
    ''' the form.
    ''' </summary>
    Private Sub Clientinstallation()
        Me.Visible = False
        Me.Tischplan_registrieren()
        Dim msg As New frmMessagebox("Alle benötigten Programme für den Tischplan wurden installiert!", "Tischplan", 4, 1)
        msg.ShowDialog()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds a confirmation question for the chosen database option and derives the server name,
    ''' then either runs only the restore batch or performs the full sequence of file writes,
    ''' registration and optional database setup.
    ''' </summary>
    Private Sub Serverinstallation()
        Dim msg As frmMessagebox
        Dim Server_name_Kasse As String = "KASSE"

        ' Each of these checks overwrites msg, so when rdbUpdateMSDE is checked its upgrade
        ' question replaces an MSDE or Express question built just before.
        If Me.rdoMsde.Checked = True Then
            msg = New frmMessagebox("Wollen Sie die MSDE installieren?", "MSDE", 5, 2)
        End If
        If Me.rdoExpr.Checked = True Then
            msg = New frmMessagebox("Wollen Sie die SQLExpress Datenbank installieren?", "SQLEXPRESS", 5, 2)
        End If
        If Me.rdbUpdateMSDE.Checked = True Then
            msg = New frmMessagebox("Sind Sie sicher ein Upgrade der MSDE machen zu wollen?", "UPGRADE", 5, 2)
        End If

        ' Example: a computer named "till1 " gives "TILL1", and with any database or restore
        ' option checked it becomes "TILL1\KASSE"; with rdoSQL alone the bare computer name is
        ' kept.
        Server_name = Trim(UCase(System.Windows.Forms.SystemInformation.ComputerName))
        If Me.rdoMsde.Checked = True Or Me.rdoExpr.Checked = True Or Me.rdbUpdateMSDE.Checked = True _
           Or Me.rdRestoreDB.Checked = True Then
            Server_name = Server_name + "\" + Server_name_Kasse
        End If

        ' On OK, only rscript.sql is rewritten and the existing restore_tischplan.bat is run.
        ' ParamTP.ini and the batch are not regenerated, and the form stays open. On Cancel,
        ' nothing further is done and the form stays open.
        If Me.rdRestoreDB.Checked = True Then
            Dim result As DialogResult
            result = MessageBox.Show("Restore Tischplan für SQL-Express ausführen", "Meldung", MessageBoxButtons.OKCancel)
            If (result = DialogResult.OK) Then

                Dim restoreDB As New RestoreDatabase.clsRestore_Tischplan
                Dim SQLExprRestorePath As String
                ' rscript.sql must be rewritten before the batch runs, because the batch written
                ' by Batch_bearbeiten copies rscript.SQL to C:\ and passes it to osql.
                Script_bearbeitenForRestoreSQLExpress()

                ' The restore batch is looked up in the parent of the assembly folder, the same
                ' folder Batch_bearbeiten writes it to.
                SQLExprRestorePath = Me.GetAppDLLPath.Substring(0, Me.GetAppDLLPath.LastIndexOfAny("\/"))

                Me.RestoreTischplan_ausfuehren(SQLExprRestorePath)
                Exit Sub
            Else
                Exit Sub
            End If
        End If

        ' From here on the form is hidden and each step shows its own dialogs; the ini file and
        ' the batch both embed Server_name, and the batch expects rscript.sql beside it.
        Me.Visible = False
        Me.Parameintrag_erstellen()
        Me.Batch_bearbeiten("restore_tischplan.bat")
        Me.Script_bearbeiten()
        Me.Backupordner_erstellen()
        Me.Tischplan_registrieren()
        ' Only the upgrade and MSDE branches show the prepared question; the Express branch starts
        ' its setup batch directly, and every branch ends by closing the form.
        If Me.rdbUpdateMSDE.Checked = True Then
            ' msg holds the upgrade question here, because the rdbUpdateMSDE check was applied
            ' last when msg was built.
            If msg.ShowDialog() = DialogResult.Yes Then
                Me.SQLEXPRESS_UpdateMSDE()
            Else
                Dim msg1 As New frmMessagebox("Alle benötigten Programm für den Tischplan wurden installiert!", "Tischplan", 4, 1)
                msg1.ShowDialog()
            End If


        ElseIf Me.rdoExpr.Checked = True Then
            Me.SQLEXPRESS_installieren()
        ElseIf Me.rdoMsde.Checked = True Then
            ' With rdoMsde checked and the upgrade option cleared by rdoMsde_CheckedChanged, msg
            ' holds the MSDE question; answering anything but Yes skips the setup but still
            ' confirms the rest of the installation.
            If msg.ShowDialog() = DialogResult.Yes Then
                Me.MSDE_installieren()
            Else
                Dim msg1 As New frmMessagebox("Alle benötigten Programm für den Tischplan wurden installiert!", "Tischplan", 4, 1)
                msg1.ShowDialog()
            End If


        Else
            ' Reached for options such as rdoSQL that need no setup batch.
            Dim msg1 As New frmMessagebox("Alle benötigten Programm für den Tischplan wurden installiert!", "Tischplan", 4, 1)
            msg1.ShowDialog()
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Starts the installer when GALRETOR.msi exists in the assembly folder, waits for it to exit
    ''' before reporting success, and turns any exception into an error message instead of
    ''' propagating it.
    ''' </summary>
    Private Sub GALRETOR_msi()
        Dim prozess As New Process
        Dim hAPP As String
        Dim strFile As String = "GALRETOR.msi"
        hAPP = GetAppDLLPath() + "\" + strFile

        If File.Exists(hAPP) Then
            Try
                prozess = System.Diagnostics.Process.Start(strFile)
                prozess.WaitForExit()
                prozess.Close()
                Dim msg As New frmMessagebox("GALRETOR.msi installiert!", "GALRETOR.msi", 4, 1)
                msg.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "GALRETOR.msi", 2, 1)
                msg.ShowDialog()
            End Try
        Else
            'Die benötigte Datei GALRETOR.msi fehlt in dem Kasseverzeichnis - Kasse\Tischplan.
            Dim msg As New frmMessagebox("GALRETOR.msi fehlt im Kassenverzeichnis (Kasse\Tischplan)!", "GALRETOR.msi", 2, 1)
            msg.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Runs regti.bat from the assembly folder and blocks the UI thread until it exits, so the
    ''' success message appears only after registration has finished.
    ''' </summary>
    Private Sub Tischplan_registrieren()
        Dim prozess As New Process
        Dim hAPP As String
        Dim strFile As String = "regti.bat"
        hAPP = GetAppDLLPath() + "\" + strFile

        If File.Exists(hAPP) Then
            Try
                'Prozess starten
                prozess = prozess.Start(hAPP)
                'Warten, bis Prozess beendet ist
                prozess.WaitForExit()
                'Prozess schliessen
                prozess.Close()
                ' Success here means the batch was started and exited; its exit code is not
                ' examined.
                Dim msg As New frmMessagebox("Tischplan.dll registriert!", "Tischplan.dll", 4, 1)
                msg.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "Tischplan.dll", 2, 1)
                msg.ShowDialog()
            End Try
        Else
            'Das benötigte Tool regti.bat (um die Tischplan.dll zu registrieren) fehlt in dem Kasseverzeichnis - Kasse\Tischplan.
            Dim msg As New frmMessagebox("regti.bat fehlt im Kassenverzeichnis (Kasse\Tischplan)!", "Tischplan.dll", 2, 1)
            msg.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Runs restore_tischplan.bat from the given folder and waits for it to finish before
    ''' reporting.
    ''' </summary>
    Private Sub RestoreTischplan_ausfuehren(ByVal path As String)
        Dim prozess As New Process
        Dim hAPP As String
        Dim strFile As String = "restore_tischplan.bat"
        hAPP = path + "\" + strFile
        ' The current directory is switched to path so relative names in the batch, such as
        ' Tischplan.bak and the Tischplan subfolder, resolve there; since errors are caught, the
        ' old directory is restored after both success and failure.
        Dim strOldPath As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = path
        If File.Exists(hAPP) Then
            Try
                'Prozess starten
                prozess = prozess.Start(hAPP)
                'Warten, bis Prozess beendet ist
                prozess.WaitForExit()
                'Prozess schliessen
                prozess.Close()
                ' As with registration, only the batch's completion is reported, not its outcome.
                Dim msg As New frmMessagebox("Restore_Tischplan wurde ausgeführt!", "Tischplan.dll", 4, 1)
                msg.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "Tischplan.dll", 2, 1)
                msg.ShowDialog()
            End Try
        Else
            'Das benötigte Tool restore_tischplan.bat fehlt im Kassenverzeichnis.
            Dim msg As New frmMessagebox("restore_tischplan.bat fehlt im Kassenverzeichnis!", "Tischplan.dll", 2, 1)
            msg.ShowDialog()
        End If
        ' wieder den Pfad zurücksetzen
        Environment.CurrentDirectory = strOldPath
    End Sub

    ''' <summary>
    ''' Shows the reboot notice first, then starts MSDE.bat without waiting, so Serverinstallation
    ''' closes the form while the setup may still be running.
    ''' </summary>
    Private Sub MSDE_installieren()
        Dim prozess As New Process
        Dim hAPP As String
        Dim strFile As String = "MSDE.bat"
        hAPP = GetAppDLLPath() + "\" + strFile

        If File.Exists(hAPP) Then
            Try
                'Prozess starten
                Dim msg As New frmMessagebox("Es beginnt nun die Installation der MSDE, bitte führen Sie nach erfolgreicher Installation einen Neustart des Computers durch!", "Tischplan", 4, 1)
                msg.ShowDialog()

                ' Close only releases the process handle; it does not stop the started batch.
                prozess = prozess.Start(hAPP)
                'Prozess schliessen
                prozess.Close()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "MSDE", 2, 1)
                msg.ShowDialog()
            End Try
        Else
            'Das benötigte Tool MSDE.bat fehlt in dem Kasseverzeichnis - Kasse\Tischplan.
            Dim msg As New frmMessagebox("MSDE.bat fehlt im Kassenverzeichnis (Kasse\Tischplan)!", "MSDE", 2, 1)
            msg.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Shows the reboot notice, then runs sqlexpr.bat from the assembly folder; unlike
    ''' MSDE_installieren it waits for the batch to exit.
    ''' </summary>
    Private Sub SQLEXPRESS_installieren()
        Dim prozess As New Process
        Dim hAPP As String
        Dim strFile As String = "sqlexpr.bat"
        hAPP = GetAppDLLPath() + "\" + strFile

        If File.Exists(hAPP) Then
            Try
                'Prozess starten
                Dim msg As New frmMessagebox("Es beginnt nun die Installation der SQLEXPRESS Datenbank, bitte führen Sie nach erfolgreicher Installation einen Neustart des Computers durch!", "Tischplan", 4, 1)
                msg.ShowDialog()

                ' bRestTi is set only when neither starting nor waiting threw, because the catch
                ' block skips the assignment.
                prozess = prozess.Start(hAPP)
                prozess.WaitForExit()
                prozess.Close()
                Me.bRestTi = True
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "SQLEXPRESS", 2, 1)
                msg.ShowDialog()
            End Try
        Else
            'Das benötigte Tool sqlexpr.bat fehlt in dem Kasseverzeichnis - Kasse\Tischplan.
            Dim msg As New frmMessagebox("sqlexpr.bat fehlt im Kassenverzeichnis (Kasse\Tischplan)!", "SQLEXPRESS", 2, 1)
            msg.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Follows the same sequence as SQLEXPRESS_installieren with sqlexprupdate.bat;
    ''' Serverinstallation calls it only after the user answers Yes to the upgrade question.
    ''' </summary>
    Private Sub SQLEXPRESS_UpdateMSDE()
        Dim prozess As New Process
        Dim hAPP As String
        Dim strFile As String = "sqlexprupdate.bat"
        hAPP = GetAppDLLPath() + "\" + strFile

        If File.Exists(hAPP) Then
            Try
                'Prozess starten
                Dim msg As New frmMessagebox("Es beginnt nun das Upgrade auf SQLEXPRESS Datenbank, bitte führen Sie nach erfolgreicher Installation einen Neustart des Computers durch!", "Tischplan", 4, 1)
                msg.ShowDialog()

                prozess = prozess.Start(hAPP)
                prozess.WaitForExit()
                prozess.Close()
                Me.bRestTi = True
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "SQLEXPRESS", 2, 1)
                msg.ShowDialog()
            End Try
        Else
            'Das benötigte Tool sqlexprupdate.bat fehlt in dem Kasseverzeichnis - Kasse\Tischplan.
            Dim msg As New frmMessagebox("sqlexprupdate.bat fehlt im Kassenverzeichnis (Kasse\Tischplan)!", "SQLEXPRESS", 2, 1)
            msg.ShowDialog()
        End If
    End Sub

#End Region

#Region "Backupinstallation"

    Private Sub RestoreTischplanDB()
        Dim db As New RestoreDatabase.clsRestore_Tischplan()

    End Sub

#End Region

#Region "Parameter bearbeiten"
    ''' <summary>
    ''' Writes ParamTP.ini in the parent of the assembly folder with the database name, the server
    ''' name and the sa login; an existing file is deleted first.
    ''' </summary>
    Private Sub Parameintrag_erstellen()


        Dim strDateiname As String = "ParamTP.ini"
        Dim hPath As String = Me.GetAppDLLPath()
        Dim iPos As Integer
        ' Example: an assembly folder of C:\Kasse\Tischplan gives C:\Kasse and the file
        ' C:\Kasse\ParamTP.ini; Batch_bearbeiten and both script writers cut the path the same
        ' way.
        iPos = hPath.LastIndexOfAny("\/")
        hPath = hPath.Substring(0, iPos)
        hPath = hPath + "\" + strDateiname

        ' Both branches write identical content and differ only in the delete step.
        If File.Exists(hPath) Then
            'löschen der alten Datei und aus vorhandenem Programm neue selbst erstellte Datei stellen
            Try
                File.Delete(hPath)
                'neue Datei nach alter Vorlage stellen
                Dim fileStream As FileStream = File.Create(hPath)
                fileStream.Close()
                'datei ansprechen und Zeilen schreiben()
                Dim sw As New StreamWriter(New FileStream(hPath, FileMode.Open), System.Text.Encoding.Default)
                sw.WriteLine("[TISCHPLAN]")
                sw.WriteLine("SQLDB=1")
                sw.WriteLine("SQLDATENBANK=Tischplan")
                ' Example: with a named-instance option this line becomes SQLSERVER=TILL1\KASSE.
                sw.WriteLine("SQLSERVER=" & Server_name & "")
                sw.WriteLine("SQLUSER=sa")
                sw.WriteLine("SQLPW=SA_PASSWORD")

                sw.Close()

                Dim msg As New frmMessagebox("ParamTP.ini erfolgreich aktualisiert!", "ParamTP.ini", 4, 1)
                msg.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "ParamTP.ini", 2, 1)
                msg.ShowDialog()
            End Try


        Else

            Try
                'neue Datei nach alter Vorlage stellen
                Dim fileStream As FileStream = File.Create(hPath)
                fileStream.Close()
                'datei ansprechen und Zeilen schreiben()
                Dim sw As New StreamWriter(New FileStream(hPath, FileMode.Open), System.Text.Encoding.Default)
                sw.WriteLine("[TISCHPLAN]")
                sw.WriteLine("SQLDB=1")
                sw.WriteLine("SQLDATENBANK=Tischplan")
                sw.WriteLine("SQLSERVER=" & Server_name & "")
                sw.WriteLine("SQLUSER=sa")
                sw.WriteLine("SQLPW=SA_PASSWORD")

                sw.Close()

                Dim msg As New frmMessagebox("ParamTP.ini erfolgreich aktualisiert!", "ParamTP.ini", 4, 1)
                msg.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "ParamTP.ini", 2, 1)
                msg.ShowDialog()
            End Try
        End If

    End Sub
#End Region

#Region "Datei bearbeiten"
    ''' <summary>
    ''' Rebuilds the named batch in the parent of the assembly folder; only "restore_tischplan.bat"
    ''' receives lines, and any other name leaves an empty file that is still reported as updated.
    ''' </summary>
    Private Sub Batch_bearbeiten(ByVal Dateiname As String)
        Dim hPath As String = Me.GetAppDLLPath()
        Dim iPos As Integer
        iPos = hPath.LastIndexOfAny("\/")
        hPath = hPath.Substring(0, iPos)
        hPath = hPath + "\" + Dateiname

        If File.Exists(hPath) Then
            'löschen der alten Datei und aus vorhandenem Programm neue selbst erstellte Datei stellen
            Try
                File.Delete(hPath)
                'neue Datei nach alter Vorlage stellen
                Dim fileStream As FileStream = File.Create(hPath)
                fileStream.Close()
                'datei ansprechen und Zeilen schreiben()
                Dim sw As New StreamWriter(New FileStream(hPath, FileMode.Open), System.Text.Encoding.Default)
                'Zeilen bearbeiten
                If Dateiname = "restore_tischplan.bat" Then
                    sw.WriteLine("ECHO OFF")
                    sw.WriteLine("CLS")
                    ' The generated batch first pauses so the user can place Tischplan.bak in the
                    ' folder the batch runs in, then copies the backup, the script and osql.exe to
                    ' C:\ so the restore command uses fixed absolute paths.
                    sw.WriteLine("ECHO Bitte kopieren Sie die Datei Tischplan.bak aus dem Ordner C:\tischplan_backup ins Kassenverzeichnis (gilt nicht fuer Erstinstallation)!")
                    sw.WriteLine("ECHO.")
                    sw.WriteLine("PAUSE")
                    sw.WriteLine("COPY Tischplan.bak C:\")
                    ' Both arms of this and the later rdoExpr checks write the same line, so the
                    ' batch content does not depend on the database option.
                    If rdoExpr.Checked = True Then
                        sw.WriteLine("COPY rscript.SQL C:\")
                    Else
                        sw.WriteLine("COPY rscript.SQL C:\")
                    End If
                    ' osql.exe is taken from the Tischplan subfolder, matching a batch that lies
                    ' one level above the assembly folder.
                    sw.WriteLine("CD Tischplan")
                    sw.WriteLine("COPY osql.exe C:\")
                    sw.WriteLine("CD..")
                    If rdoExpr.Checked = True Then
                        ' Example: with Server_name TILL1\KASSE the batch runs C:\OSQL against the
                        ' quoted server "TILL1\KASSE" with C:\rscript.SQL as input.
                        sw.WriteLine("C:\OSQL -Usa -PSA_PASSWORD -S """ + Server_name + """ -i C:\rscript.SQL")
                    Else
                        sw.WriteLine("C:\OSQL -Usa -PSA_PASSWORD -S """ + Server_name + """ -i C:\rscript.SQL")
                    End If
                    ' The second pause keeps the osql output visible before the copied files are
                    ' deleted from C:\.
                    sw.WriteLine("PAUSE")
                    If rdoExpr.Checked = True Then
                        sw.WriteLine("DEL C:\rscript.SQL")
                    Else
                        sw.WriteLine("DEL C:\rscript.SQL")
                    End If

                    sw.WriteLine("DEL C:\Tischplan.bak")
                    sw.WriteLine("DEL C:\osql.exe")
                End If
                sw.Close()

                Dim msgBatch As New frmMessagebox("" & Dateiname & " erfolgreich aktualisiert!", "" & Dateiname & "", 4, 1)
                msgBatch.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msgBatch As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "" & Dateiname & "", 2, 1)
                msgBatch.ShowDialog()
            End Try
        Else
            'neue Datei nach alter Vorlage stellen
            Try
                ' Writes the same lines as the branch above, except that Tischplan.bak is deleted
                ' before rscript.SQL.
                Dim fileStream As FileStream = File.Create(hPath)
                fileStream.Close()
                'datei ansprechen und Zeilen schreiben()
                Dim sw As New StreamWriter(New FileStream(hPath, FileMode.Open), System.Text.Encoding.Default)
                'Zeilen bearbeiten
                If Dateiname = "restore_tischplan.bat" Then
                    sw.WriteLine("ECHO OFF")
                    sw.WriteLine("CLS")
                    sw.WriteLine("ECHO Bitte kopieren Sie die Datei Tischplan.bak aus dem Ordner C:\tischplan_backup ins Kassenverzeichnis (gilt nicht fuer Erstinstallation)!")
                    sw.WriteLine("ECHO.")
                    sw.WriteLine("PAUSE")
                    sw.WriteLine("COPY Tischplan.bak C:\")
                    If rdoExpr.Checked = True Then
                        sw.WriteLine("COPY rscript.SQL C:\")
                    Else
                        sw.WriteLine("COPY rscript.SQL C:\")
                    End If
                    sw.WriteLine("CD Tischplan")
                    sw.WriteLine("COPY osql.exe C:\")
                    sw.WriteLine("CD..")
                    If rdoExpr.Checked = True Then
                        sw.WriteLine("C:\OSQL -Usa -PSA_PASSWORD -S """ + Server_name + """ -i C:\rscript.SQL")
                    Else
                        sw.WriteLine("C:\OSQL -Usa -PSA_PASSWORD -S """ + Server_name + """ -i C:\rscript.SQL")
                    End If
                    sw.WriteLine("PAUSE")
                    sw.WriteLine("DEL C:\Tischplan.bak")
                    If rdoExpr.Checked = True Then
                        sw.WriteLine("DEL C:\rscript.SQL")
                    Else
                        sw.WriteLine("DEL C:\rscript.SQL")
                    End If
                    sw.WriteLine("DEL C:\osql.exe")
                End If
                sw.Close()

                Dim msgBatch As New frmMessagebox("" & Dateiname & " erfolgreich aktualisiert!", "" & Dateiname & "", 4, 1)
                msgBatch.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msgBatch As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "" & Dateiname & "", 2, 1)
                msgBatch.ShowDialog()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes rscript.sql for the restore-only path; the data folder comes from
    ''' clsRestore_Tischplan.GetSqlServerPath for Server_name rather than from a fixed Program Files
    ''' layout.
    ''' </summary>
    Private Sub Script_bearbeitenForRestoreSQLExpress()
        Dim Dateiname As String = "rscript.sql"
        Dim hPath As String = Me.GetAppDLLPath()
        Dim iPos As Integer
        iPos = hPath.LastIndexOfAny("\/")
        hPath = hPath.Substring(0, iPos)
        hPath = hPath + "\" + Dateiname

        Dim iPosProgrammFiles As Integer
        Dim ProgrammFiles As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        iPosProgrammFiles = ProgrammFiles.LastIndexOf("\")
        ProgrammFiles = ProgrammFiles.Substring(iPosProgrammFiles + 1)

        Dim clsrestoreTischplan As New RestoreDatabase.clsRestore_Tischplan
        ' The appended backslash lets the file names below follow directly, and doubling single
        ' quotes keeps the path a valid T-SQL string literal, e.g. C:\O'Data\ becomes C:\O''Data\.
        Dim restoreSQLServerPath As String = clsrestoreTischplan.GetSqlServerPath(Server_name) + "\"
        restoreSQLServerPath = restoreSQLServerPath.Replace("'", "''")
        ' The version is shown in a plain message box that blocks until dismissed, before the
        ' script is written.
        MessageBox.Show(clsrestoreTischplan.GetSqlServerVersion(Server_name))
        If File.Exists(hPath) Then
            'löschen der alten Datei und aus vorhandenem Programm neue selbst erstellte Datei stellen
            Try
                File.Delete(hPath)
                'neue Datei nach alter Vorlage stellen
                Dim fileStream As FileStream = File.Create(hPath)
                fileStream.Close()
                'datei ansprechen und Zeilen schreiben()
                Dim sw As New StreamWriter(New FileStream(hPath, FileMode.Open), System.Text.Encoding.Default)

                ' The MOVE clauses place the logical files Tischplan_Data and Tischplan_Log in
                ' that folder, and REPLACE lets the restore overwrite an existing Tischplan
                ' database.
                sw.WriteLine("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak'" & _
                " WITH MOVE 'Tischplan_Data' TO '" + restoreSQLServerPath + "Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO '" + restoreSQLServerPath + "Tischplan_Log.Ldf', REPLACE")


                sw.Close()

                Dim msg As New frmMessagebox("" & Dateiname & " erfolgreich aktualisiert!", "" & Dateiname & "", 4, 1)
                msg.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "" & Dateiname & "", 2, 1)
                msg.ShowDialog()
            End Try

        Else

            ' Without an existing file, the same single RESTORE statement is written to a new one.
            Try
                'neue Datei nach alter Vorlage stellen
                Dim fileStream As FileStream = File.Create(hPath)
                fileStream.Close()
                'datei ansprechen und Zeilen schreiben()
                Dim sw As New StreamWriter(New FileStream(hPath, FileMode.Open), System.Text.Encoding.Default)

                sw.WriteLine("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak'" & _
                " WITH MOVE 'Tischplan_Data' TO '" + restoreSQLServerPath + "Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO '" + restoreSQLServerPath + "Tischplan_Log.Ldf', REPLACE")

                sw.Close()

                Dim msg As New frmMessagebox("" & Dateiname & " erfolgreich aktualisiert!", "" & Dateiname & "", 4, 1)
                msg.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "" & Dateiname & "", 2, 1)
                msg.ShowDialog()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Writes rscript.sql for the full server path; the data folder is built from a fixed layout on
    ''' drive C: plus the last segment of the Program Files path, chosen by the selected database
    ''' option.
    ''' </summary>
    Private Sub Script_bearbeiten()
        Dim Dateiname As String = "rscript.sql"
        Dim hPath As String = Me.GetAppDLLPath()
        Dim iPos As Integer


        iPos = hPath.LastIndexOfAny("\/")
        hPath = hPath.Substring(0, iPos)
        hPath = hPath + "\" + Dateiname

        Dim iPosProgrammFiles As Integer
        Dim ProgrammFiles As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        ' Example: "C:\Program Files" yields "Program Files", which the statements below prefix
        ' with C:\.
        iPosProgrammFiles = ProgrammFiles.LastIndexOf("\")
        ProgrammFiles = ProgrammFiles.Substring(iPosProgrammFiles + 1)
        ' Doubling single quotes keeps the folder name a valid T-SQL literal inside the MOVE
        ' paths.
        ProgrammFiles = ProgrammFiles.Replace("'", "''")

        If File.Exists(hPath) Then
            'löschen der alten Datei und aus vorhandenem Programm neue selbst erstellte Datei stellen
            Try
                File.Delete(hPath)
                'neue Datei nach alter Vorlage stellen
                Dim fileStream As FileStream = File.Create(hPath)
                fileStream.Close()

                'datei ansprechen und Zeilen schreiben()
                Dim sw As New StreamWriter(New FileStream(hPath, FileMode.Open), System.Text.Encoding.Default)
                ' The folder follows the choice: MSSQL.1\MSSQL for Express or the upgrade,
                ' MSSQL$KASSE for MSDE, and MSSQL for every other option.
                If rdoExpr.Checked = True Or rdbUpdateMSDE.Checked = True Then 'SQL Expr
                    ' Example: the data file goes to C:\Program Files\Microsoft SQL
                    ' SERVER\MSSQL.1\MSSQL\Data\Tischplan_Data.Mdf, and REPLACE overwrites an
                    ' existing Tischplan database.
                    sw.WriteLine("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak'" & _
                    " WITH MOVE 'Tischplan_Data' TO 'C:\" + ProgrammFiles + "\Microsoft SQL SERVER\MSSQL.1\MSSQL\Data\Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO 'C:\" + ProgrammFiles + "\Microsoft SQL Server\MSSQL.1\MSSQL\DATA\Tischplan_Log.Ldf', REPLACE")
                Else
                    If rdoMsde.Checked = True Then 'MSDE
                        ' MSSQL$KASSE is the folder of the KASSE named instance that
                        ' Serverinstallation appends to Server_name.
                        sw.WriteLine("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak'" & _
                        " WITH MOVE 'Tischplan_Data' TO 'C:\" + ProgrammFiles + "\Microsoft SQL SERVER\MSSQL$KASSE\Data\Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO 'C:\" + ProgrammFiles + "\Microsoft SQL Server\MSSQL$KASSE\DATA\Tischplan_Log.Ldf', REPLACE")
                    Else
                        sw.WriteLine("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak'" & _
                        " WITH MOVE 'Tischplan_Data' TO 'C:\" + ProgrammFiles + "\Microsoft SQL SERVER\MSSQL\Data\Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO 'C:\" + ProgrammFiles + "\Microsoft SQL Server\MSSQL\DATA\Tischplan_Log.Ldf', REPLACE")
                    End If
                End If
                sw.Close()

                Dim msg As New frmMessagebox("" & Dateiname & " erfolgreich aktualisiert!", "" & Dateiname & "", 4, 1)
                msg.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "" & Dateiname & "", 2, 1)
                msg.ShowDialog()
            End Try

        Else

            Try
                'neue Datei nach alter Vorlage stellen
                Dim fileStream As FileStream = File.Create(hPath)
                fileStream.Close()
                'datei ansprechen und Zeilen schreiben()
                Dim sw As New StreamWriter(New FileStream(hPath, FileMode.Open), System.Text.Encoding.Default)
                ' As above, rdoExpr and the MSDE upgrade select the MSSQL.1 folder.
                If rdoExpr.Checked = True Or rdbUpdateMSDE.Checked = True Then 'SQL Expr
                    sw.WriteLine("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak'" & _
                    " WITH MOVE 'Tischplan_Data' TO 'C:\" + ProgrammFiles + "\Microsoft SQL SERVER\MSSQL.1\MSSQL\Data\Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO 'C:\" + ProgrammFiles + "\Microsoft SQL Server\MSSQL.1\MSSQL\DATA\Tischplan_Log.Ldf', REPLACE")
                Else
                    If rdoMsde.Checked = True Then 'MSDE
                        sw.WriteLine("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak'" & _
                        " WITH MOVE 'Tischplan_Data' TO 'C:\" + ProgrammFiles + "\Microsoft SQL SERVER\MSSQL$KASSE\Data\Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO 'C:\" + ProgrammFiles + "\Microsoft SQL Server\MSSQL$KASSE\DATA\Tischplan_Log.Ldf', REPLACE")
                    Else 'SQL-Server
                        sw.WriteLine("RESTORE DATABASE Tischplan FROM DISK='C:\Tischplan.bak'" & _
                        " WITH MOVE 'Tischplan_Data' TO 'C:\" + ProgrammFiles + "\Microsoft SQL SERVER\MSSQL\Data\Tischplan_Data.Mdf', MOVE 'Tischplan_Log' TO 'C:\" + ProgrammFiles + "\Microsoft SQL Server\MSSQL\DATA\Tischplan_Log.Ldf', REPLACE")
                    End If
                End If
                sw.Close()

                Dim msg As New frmMessagebox("" & Dateiname & " erfolgreich aktualisiert!", "" & Dateiname & "", 4, 1)
                msg.ShowDialog()
            Catch ex As Exception
                'Bei der Durchführung des Befehls ist ein Fehler aufgetreten.
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "" & Dateiname & "", 2, 1)
                msg.ShowDialog()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Creates C:\tischplan_backup once; when it already exists the method returns without a
    ''' message, and a failure to create it is not caught here.
    ''' </summary>
    Private Sub Backupordner_erstellen()
        Dim strOrdnerName As String = "C:\tischplan_backup"
        'Verzeichnis erstellen
        If Directory.Exists(strOrdnerName) Then
            Exit Sub
        Else
            Directory.CreateDirectory(strOrdnerName)
            Dim msg As New frmMessagebox("Ordner für die Tischplan-Datenbanksicherung (C:\tischplan_backup) erfolgreich erstellt!", "Sicherung", 4, 1)
            msg.ShowDialog()
        End If
    End Sub

#End Region

#Region "Funktionen"
    ''' <summary>
    ''' Returns the folder of the running assembly without a trailing separator, e.g.
    ''' C:\Kasse\Tischplan; callers either append "\" and a tool name or cut the last segment to
    ''' reach the parent folder.
    ''' </summary>
    Private Function GetAppDLLPath() As String
        Return New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).DirectoryName
    End Function

#End Region

    Private Sub rdoClient_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoClient.CheckedChanged

    End Sub

    Private Sub rdUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdUpdate.Click

        Me.pnlAuswahl.Visible = False
    End Sub

    Private Sub rdUpdate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdUpdate.CheckedChanged

    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking, so the upgrade option is enabled
    ''' whenever rdoExpr changes state.
    ''' </summary>
    Private Sub rdoExpr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoExpr.CheckedChanged
        Me.rdbUpdateMSDE.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs on both transitions as well; it clears and disables the upgrade option, so
    ''' Serverinstallation does not pick the upgrade question for MSDE.
    ''' </summary>
    Private Sub rdoMsde_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoMsde.CheckedChanged
        Me.rdbUpdateMSDE.Checked = False
        Me.rdbUpdateMSDE.Enabled = False
    End Sub

    ''' <summary>
    ''' Clears and disables the upgrade option in the same way whenever rdoSQL changes state.
    ''' </summary>
    Private Sub rdoSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoSQL.CheckedChanged
        Me.rdbUpdateMSDE.Checked = False
        Me.rdbUpdateMSDE.Enabled = False
    End Sub

End Class
