Imports System.Data.OleDb

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

#End Region

#Region "Öffentliche Funktionen"

    ' Diese Funktion gibt den gesuchten zusammengelegten Tisch aus
    ' Übergabewert: Tischname
    ' True   dann Tisch gefunden=belegt
    ' False  dann Tisch nicht gefunden
    Public Function zusammengelegtenTisch_ausgeben(ByVal Tischname As String) As Boolean

        Dim bGefunden As Boolean
        Dim TischgefundenEnumerator As System.Collections.IEnumerator
        Dim bOK As Boolean
        ' Funktion belegte Tische auslesen
        ButtonDataset_erstellen(Aktueller_Raum, 6)

        TischgefundenEnumerator = TischzusammenDT.Rows.GetEnumerator

        While TischgefundenEnumerator.MoveNext()
            cRow = TischgefundenEnumerator.Current
            ' Both sides are trimmed, so padding in the field does not stop a match. An empty
            ' table gives False.
            bOK = (Trim(cRow("Zusammengelegt")) = Trim(Tischname))
            If bOK Then
                bGefunden = True
                Return True
            Else
                ' nächster Datensatz
                bGefunden = False
            End If
        End While
        Return bGefunden

    End Function 'zusammengelegtenTisch_ausgeben

    ' Diese Funktion gibt den gesuchten zusammengelegten Tisch aus
    ' Übergabewert: Tischnummer (zB.: 20/1)
    ' True   dann Tisch gefunden=belegt
    ' False  dann Tisch nicht gefunden
    Public Function Tischbezeichnung_ausgeben(ByVal Tischname As String) As Boolean

        Dim bGefunden As Boolean
        Dim TischgefundenEnumerator As System.Collections.IEnumerator
        Dim bOK As Boolean
        ' Funktion belegte Tische auslesen
        ButtonDataset_erstellen(Aktueller_Raum, 2)

        TischgefundenEnumerator = dtButtonsAuslesen.Rows.GetEnumerator

        While TischgefundenEnumerator.MoveNext()
            cRow = TischgefundenEnumerator.Current
            ' A row whose tag matches but whose Bezeichnung is not "0" does not stop the search.
            ' Any duplicate tag with "0" still gives True.
            If Trim(cRow("ButtonTag")) = Trim(Tischname) Then
                bOK = (Trim(cRow("Bezeichnung")) = "0")
                If bOK Then
                    bGefunden = True
                    Return True
                End If
            Else
                bGefunden = False
            End If
        End While

        Return bGefunden

    End Function 'Tischbezeichnung_ausgeben

    ' prüft, ob der übergebene Tisch in der alllebeltentische Liste steht und somit belegt ist
    Public Function Tisch_belegt(ByVal bName As String) As Boolean

        Dim Eintrag As String
        Dim iEnum As System.Collections.IEnumerator
        Dim bOK As Boolean

        ButtonDataset_erstellen(0, 7)

        ' The occupied list is rebuilt on every call, so the answer reflects the data at call
        ' time.
        BelegteTischeoriginal_einlesen()

        iEnum = alAllebelegtenTische.GetEnumerator

        While iEnum.MoveNext
            Eintrag = iEnum.Current
            bOK = (Trim(Eintrag) = Trim(bName))
            If bOK Then
                Return True
            End If
        End While
        Return False
    End Function 'Tisch_belegt


    ' löscht die übergebene Tischnummer von der Listbox
    Public Sub TischnummerausListboxentfernen(ByVal Tischnummer As String)

        Dim Objekt As String
        Dim myenum As System.Collections.IEnumerator
        Dim bFound As Boolean
        myenum = Me.lstbPseudotische.Items.GetEnumerator

        While myenum.MoveNext()
            Objekt = myenum.Current
            bFound = (Trim(Objekt) = Trim(Tischnummer))
            If bFound Then
                ' Removing an item changes the collection being enumerated, so the loop must stop
                ' right after. Only the first matching entry is removed.
                lstbPseudotische.Items.Remove(Objekt)
                Exit While
            End If
        End While
    End Sub 'TischnummerausListboxentfernen

    Public Sub alleButtons_enablen()

        Buttons_enablen(True)

    End Sub

    ' Sendet Bitmap aufs Panel nach hinten
    Private Sub Bitmap_Hintergrund()

        Dim aktuellesPanel As Panel = aktPanel()
        Dim ctrl As Control
        Dim MeinEnum As System.Collections.IEnumerator
        Dim bisPictureBox As Boolean

        MeinEnum = aktuellesPanel.Controls.GetEnumerator
        While MeinEnum.MoveNext()
            ' nächstes Control aus Panel auslesen
            ctrl = MeinEnum.Current
            bisPictureBox = TypeOf (ctrl) Is PictureBox
            If bisPictureBox Then
                ' Picture boxes go to the back of the panel's z-order, so every other control on
                ' the panel is drawn above them.
                ctrl.SendToBack()
            End If
        End While

    End Sub 'Bitmap_panel_hintergrund

    ' Übernimmt den Tisch im verschlossen Tisch, sofern er im Kassenraum ist, der verschlossen wurde
    Public Function Bediener_darf_Tisch_oeffnen(ByVal Tischnr As Long) As Boolean

        Dim iEnum As System.Collections.IEnumerator

        ButtonDataset_erstellen(0, 7)

        ' Tischnummer suchen und checken, ob von der ZZ, oder Aktuellen Bediener belegt
        iEnum = belegteTischeDT.Rows.GetEnumerator
        ' A table with no row in belegteTischeDT may be opened by anyone.
        Bediener_darf_Tisch_oeffnen = True
        While iEnum.MoveNext
            cRow = iEnum.Current
            ' Only the first row with this table number decides. A Tischnummer that is not numeric
            ' makes CLng throw.
            If CLng(Trim(cRow("Tischnummer"))) = Tischnr Then

                If aktueller_Bediener = Trim(cRow("Bediener")) Then
                    Bediener_darf_Tisch_oeffnen = True
                ElseIf (Trim(cRow("Bediener")) = "ZZ") Then
                    Bediener_darf_Tisch_oeffnen = True
                Else
                    Bediener_darf_Tisch_oeffnen = False
                End If
                Exit While
            End If
        End While
    End Function 'Bediener_darf_Tisch_oeffnen


    Public Sub nachAbbrechen_Raumaktivieren()
        Dim ctrl As Control
        Dim MeinEnum As System.Collections.IEnumerator

        ' A value of 0 means there is no room to restore, and the colours are left alone.
        If origRaumnummer <> 0 Then
            MeinEnum = Me.Controls.GetEnumerator
            While MeinEnum.MoveNext()
                ' nächstes Control aus Me auslesen
                ctrl = MeinEnum.Current
                If TypeOf (ctrl) Is Button Then
                    ' Every Button placed directly on the form needs a name of at least four
                    ' characters, or Substring throws. Buttons named "Raum..." need a numeric Tag
                    ' for CInt.
                    If ctrl.Name.Substring(0, 4) = "Raum" Then
                        If CInt(ctrl.Tag) = origRaumnummer Then
                            If Zimmernrgedrueckt = False Then
                                ctrl.BackColor = Color.White
                                ctrl.ForeColor = Color.Black
                            End If
                        End If
                    End If
                End If
            End While
        End If
        ' The flag is reset even when no room was restored.
        Zimmernrgedrueckt = False
    End Sub 'nachAbbrechen_Raumaktivieren

#End Region

    ' Diese Funktion gibt den Index der Nummer des übergebenen Raumes zurück
    ' Übergabewert
    Private Function Raumnummer_Indexausgeben(ByVal rNummer As Integer) As Integer
        Dim gesuchterIndex As Integer

        Dim dtEnumerator As System.Collections.IEnumerator
        Dim rRow As DataRow
        Dim bOK As Boolean

        dtEnumerator = dtRaumAuslesen.Rows.GetEnumerator

        While dtEnumerator.MoveNext()
            ' nächsten Datensatz auslesen
            rRow = dtEnumerator.Current
            ' ist der Datensatz der Gesuchte?
            bOK = CInt(Trim(rRow("RaumNummer"))) = rNummer
            If bOK Then
                ' Raumnummer in Klassen Variable speichern
                gesuchterIndex = rRow("RaumIndex")
                Exit While
            End If
        End While
        Raumnummer_Indexausgeben = gesuchterIndex
        Return Raumnummer_Indexausgeben
    End Function 'Raumnummer_Indexausgeben


    ' Diese Funktion gibt die Nummer des übergebenen Indexes des Raumes zurück – zB.: übergebener Index 1 = 2000 wird zurückgegeben
    ' Übergabewert
    Private Function Raumindex_Nummerausgeben(ByVal rIndex As Integer) As Integer
        Dim gesuchteNummer As Integer
        Dim rRow As DataRow
        Dim dtEnumerator As System.Collections.IEnumerator
        Dim bOK As Boolean
        dtEnumerator = dtRaumAuslesen.Rows.GetEnumerator

        While dtEnumerator.MoveNext()
            ' nächsten Datensatz auslesen
            rRow = dtEnumerator.Current
            ' If no row has this index, 0 is returned.
            bOK = CInt(Trim(rRow("RaumIndex"))) = rIndex
            If bOK Then
                ' Raumnummer in Klassen Variable speichern
                gesuchteNummer = rRow("RaumNummer")
                Exit While
            End If
        End While
        Raumindex_Nummerausgeben = gesuchteNummer
        Return Raumindex_Nummerausgeben
    End Function 'Raumindex_Nummerausgeben

    ' Diese Funktion gibt die höchste Anzahl der Räume zurück
    Private Function Raumhoechstanzahl_ausgeben() As Integer

        ' This is the number of room rows read, not the highest room number.
        Raumhoechstanzahl_ausgeben = dtRaumAuslesen.Rows.Count
        Return Raumhoechstanzahl_ausgeben

    End Function 'Raumhoechstanzahl_ausgeben


    Private Function Tischrot_violett(ByVal bTnr As Integer) As Boolean
        Dim bOK As Boolean
        Dim TischrotEnumerator As System.Collections.IEnumerator
        ' Funktion belegte Tische auslesen
        ButtonDataset_erstellen(bTnr * 100, 10)

        TischrotEnumerator = belegteTischeTeilDT.Rows.GetEnumerator
        Dim Trow As DataRow
        ' True as soon as any row belongs to "ZZ" or to the current waiter, and False when no rows
        ' were read.
        While TischrotEnumerator.MoveNext()
            Trow = TischrotEnumerator.Current
            bOK = (Trim(Trow("Bediener")) = "ZZ")
            If bOK Then
                Return True
            End If
            bOK = (Trim(Trow("Bediener")) = aktueller_Bediener)
            If bOK Then
                Return True
            End If
        End While
        Return False
    End Function 'Tischrot_violett

    ' übergebener Tisch ist der Aufrufer der Funktion
    Private Function Tischrot_violett(ByVal bTnr As Integer, ByVal komma As Boolean) As Boolean

        Dim bOK As Boolean
        Dim TischrotEnumerator As System.Collections.IEnumerator
        ' Funktion belegte Tische auslesen
        ButtonDataset_erstellen(bTnr * 100, 17)

        TischrotEnumerator = belegteTischeTeilDT.Rows.GetEnumerator
        Dim Trow As DataRow
        While TischrotEnumerator.MoveNext()
            Trow = TischrotEnumerator.Current
            bOK = (Trim(Trow("Bediener")) = "ZZ")
            If bOK Then
                Return True
            End If
            bOK = (Trim(Trow("Bediener")) = aktueller_Bediener)
            If bOK Then
                Return True
            End If
        End While
        Return False

    End Function 'Tischrot_violett

    ' übergebener Tisch ist der Aufrufer der Funktion
    Private Function Tischrot_violett(ByVal bTnr As Double) As Boolean

        Dim bOK As Boolean
        Dim TischrotEnumerator As System.Collections.IEnumerator
        ' Funktion belegte Tische auslesen
        ButtonDataset_erstellen(CInt(bTnr * 100), 10)

        TischrotEnumerator = belegteTischeTeilDT.Rows.GetEnumerator
        Dim Trow As DataRow
        While TischrotEnumerator.MoveNext()
            Trow = TischrotEnumerator.Current
            bOK = (Trim(Trow("Bediener")) = "ZZ")
            If bOK Then
                Return True
            End If
            bOK = (Trim(Trow("Bediener")) = aktueller_Bediener)
            If bOK Then
                Return True
            End If
        End While
        Return False

    End Function 'Tischrot_violett


    ' prüft, ob der Tisch oder zusammen gelegte Tische übungskellner sind und ob der übergebene Bediener diese Kellner decken darf
    Private Function CheckTisch_Uebungskellner(ByVal bTnr As Double, ByVal btRow As DataRow) As Boolean

        Dim count As Integer = alUebungskellner.Count

        Dim b As Integer = 1
        Dim bUebungskellner As String

        ' An empty trainee list allows every table at once, before any data is read.
        If count = 0 Then
            ' Es gibt keine Übungskellner vom NChT-Bediener gedeckte Tische
            CheckTisch_Uebungskellner = True
            Return True
        Else
            CheckTisch_Uebungskellner = False
        End If
        ButtonDataset_erstellen(CInt(bTnr * 100), 10)

        ' The loop stops at the first list entry equal to the row's waiter. Example with
        ' Uebungskellner True, list {A, B} and waiter B: entry A gives False and the loop goes on,
        ' then B gives True. With Uebungskellner False, the same waiter B gives False.
        For b = 0 To count - 1

            bUebungskellner = Trim(CStr(alUebungskellner(b)))
            If Trim(btRow("Bediener")) = bUebungskellner Then

                If Uebungskellner Then
                    CheckTisch_Uebungskellner = True
                    Exit For
                Else
                    CheckTisch_Uebungskellner = False
                    Exit For
                End If
            Else
                If Uebungskellner Then
                    CheckTisch_Uebungskellner = False
                Else
                    CheckTisch_Uebungskellner = True
                End If
            End If
        Next
        Return CheckTisch_Uebungskellner


    End Function 'CheckTisch_Uebungskellner

    ' prüft, ob der Tisch oder zusammen gelegte Tische übungskellner sind und ob der übergebene Bediener diese Kellner decken darf
    Private Function Tisch_Uebungskellner(ByVal bTnr As Double) As Boolean

        Dim count As Integer = alUebungskellner.Count
        Dim uRow As DataRow
        Dim TischkellnerEnumerator As System.Collections.IEnumerator
        Dim b As Integer = 1
        Dim bUebungskellner As String

        ' Funktion belegte Tische auslesen
        If count = 0 Then
            ' Es gibt keine Übungskellner vom NChT-Bediener gedeckte Tische
            Tisch_Uebungskellner = True
            Return True
        Else
            Tisch_Uebungskellner = False
        End If
        ' With a non-empty trainee list and no rows read for this table, the result stays False.
        ButtonDataset_erstellen(CInt(bTnr * 100), 10)

        TischkellnerEnumerator = belegteTischeTeilDT.Rows.GetEnumerator

        While TischkellnerEnumerator.MoveNext()
            uRow = TischkellnerEnumerator.Current

            For b = 0 To count - 1

                bUebungskellner = Trim(CStr(alUebungskellner(b)))
                If Trim(uRow("Bediener")) = bUebungskellner Then
                    ' Kellner gefunden
                    If Uebungskellner Then
                        ' höchste Gruppe darf decken
                        Tisch_Uebungskellner = True
                        Exit For
                    Else
                        ' Kellner der höchsten Gruppe darf keinen Kellner dreier Gruppe decken
                        Tisch_Uebungskellner = False
                        Exit For
                    End If
                Else
                    ' Kellner gehört nicht zur gruppe der ausgewählten Kellner 

                    If Uebungskellner Then
                        ' Kellner höchste Gruppe darf keinen Kellner nicht dreier Gruppe decken
                        Tisch_Uebungskellner = False
                    Else
                        ' dreier Kellner darf jeden anderen Kellner decken
                        Tisch_Uebungskellner = True
                    End If

                End If
            Next
            ' The first occupied row that allows covering decides for the whole table, and later
            ' rows are not checked.
            If Tisch_Uebungskellner Then
                Exit While
            End If

        End While
        Return Tisch_Uebungskellner
    End Function 'Tisch_Uebungskellner

    ' Figurenkellner einlesen (bei Erstanmeldung), da kein Übungskellner mit ihnen einen Tisch belegen kann
    Private Sub Uebungskellner_einlesen()

        ButtonDataset_erstellen(0, 11)

        ' The list is cleared first so that reading again does not add the same waiters twice.
        alUebungskellner.Clear()
        Dim UEenum As System.Collections.IEnumerator
        UEenum = UebungskellnerDT.Rows.GetEnumerator


        While UEenum.MoveNext
            cRow = UEenum.Current()
            alUebungskellner.Add(cRow("Bedienerkurzbez"))
        End While
    End Sub 'Uebungskellner_einlesen

    ' lässt buttonrand hell bzw. dunkelblau dargestellt werden, entsprechend des übergebenen parameters (true, false)
    Private Sub Groupbox1_bearbeiten(ByVal Wert As Boolean)

        Dim thisColor As Color

        If Wert = True Then
            GroupBox1.BackColor = Color.SandyBrown
            rdoRaumeinstellung.BackColor = Color.SandyBrown
            rdoBitmapeinstellung.BackColor = Color.SandyBrown
            ' When switched on, only the buttons of the checked option turn SandyBrown. The other
            ' set keeps its current colour.
            If rdoRaumeinstellung.Checked = True Then
                btnRaumanlegen.BackColor = Color.SandyBrown
                btnRaumloeschen.BackColor = Color.SandyBrown
                btnRAUMbenennen.BackColor = Color.SandyBrown
                btnRaumbeenden.BackColor = Color.SandyBrown
            Else
                btnBitmapanlegen.BackColor = Color.SandyBrown
                btnBitmapverschieben.BackColor = Color.SandyBrown
                btnBitmapveraendern.BackColor = Color.SandyBrown
                btnBitmaploeschen.BackColor = Color.SandyBrown
            End If
        Else
            GroupBox1.BackColor = Color.CornflowerBlue
            rdoRaumeinstellung.BackColor = Color.CornflowerBlue
            rdoBitmapeinstellung.BackColor = Color.CornflowerBlue
            ' When switched off, all eight room and bitmap buttons are reset together, whichever
            ' option is checked.
            btnRaumanlegen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnRaumloeschen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnRAUMbenennen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnRaumbeenden.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)

            btnBitmapanlegen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnBitmapverschieben.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnBitmapveraendern.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnBitmaploeschen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        End If
    End Sub 'Groupbox1_bearbeiten

    ' lässt buttonrand hell bzw. dunkelblau dargestellt werden, entsprechend des übergebenen parameters (true, false)
    Private Sub Groupbox2_bearbeiten(ByVal Wert As Boolean)

        Dim thisColor As Color
        If Wert = True Then
            GroupBox2.BackColor = Color.SandyBrown
            chkKursiv.BackColor = Color.SandyBrown
            chkFett.BackColor = Color.SandyBrown
            chkTextdrehen.BackColor = Color.SandyBrown
            btnTextanlegen.BackColor = Color.SandyBrown
            btnTextverschieben.BackColor = Color.SandyBrown
            btnTextloeschen.BackColor = Color.SandyBrown

        Else
            GroupBox2.BackColor = Color.CornflowerBlue
            chkKursiv.BackColor = Color.CornflowerBlue
            chkFett.BackColor = Color.CornflowerBlue
            chkTextdrehen.BackColor = Color.CornflowerBlue
            btnTextanlegen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnTextverschieben.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnTextloeschen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        End If
    End Sub 'Groupbox2_bearbeiten

    Private Sub Groupbox3_bearbeiten(ByVal Wert As Boolean)
        Dim thisColor As Color
        If Wert = True Then
            GroupBox3.BackColor = Color.SandyBrown
            rbNormal.BackColor = Color.SandyBrown
            rbFlach.BackColor = Color.SandyBrown
            chkBezeichnung.BackColor = Color.SandyBrown
            btnTischnummer.BackColor = Color.SandyBrown
            btnErzeugen.BackColor = Color.SandyBrown
            btnRunderButton.BackColor = Color.SandyBrown
            btnFarbauswahl.BackColor = Color.SandyBrown
            btnWinkel.BackColor = Color.SandyBrown
            btnVeraendern.BackColor = Color.SandyBrown
            cmdLoeschen.BackColor = Color.SandyBrown
            cmdAbbrechen.BackColor = Color.SandyBrown
        Else
            GroupBox3.BackColor = Color.CornflowerBlue
            rbNormal.BackColor = Color.CornflowerBlue
            rbFlach.BackColor = Color.CornflowerBlue
            chkBezeichnung.BackColor = Color.CornflowerBlue
            btnTischnummer.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnErzeugen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnRunderButton.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnFarbauswahl.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnWinkel.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            btnVeraendern.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            cmdLoeschen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
            cmdAbbrechen.BackColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        End If
    End Sub 'Groupbox3_bearbeiten

    Public Sub Datenbank_sichern()

        ' The method does nothing unless the plan was changed since the last backup.
        If Tischplan_geaendert = True Then
            Dim myProcess As New Process
            Dim Datei As String
            Dim Pfadundfilename As String
            ' save_tischplan.bat aufrufen
            Datei = "save_tischplan.bat"
            ' Kassen_verzeichnis must not end in a backslash, because one is always added here.
            Pfadundfilename = Kassen_verzeichnis & "\" & Datei

            ' DBF Dateien kopieren, denn der Delphi Import bezieht sich auf original Tischplan aktuell.
            sscript_schreiben()  ' erzeugt die *.vbs Datei um die normale DBF 8(5-Dateien zu erstellen
            ' If the batch file cannot be written, both flags stay unchanged, so a later call
            ' tries the whole backup again.
            If (Save_bat_schreiben(Pfadundfilename) = False) Then
                Dim frmMessage As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1523), clsTransTischplan.clsTrans.TransText(1524), 2, 1)
                frmMessage.ShowDialog()
                Exit Sub
            End If
            bnDatenbankgesichert = True ' für die Abfrage, ob gesichert wurde nach der Eingabe
            Tischplan_geaendert = False 'Funktion, damit der Tischplan jetzt in die Datenbank verstaut wird
            ' nur ausführen, wenn es die Datei des ausgewählten Kassenmodells gibt - beim Kauf der Kasse werden die Dateien gebündelt
            If System.IO.File.Exists(Pfadundfilename) = True Then
                Try
                    ' wenn die Datei save_tischplan.bat nich in dem Verzeichnis von Win3000.exe steht, dann gibt es einen fehler
                    myProcess = System.Diagnostics.Process.Start(Pfadundfilename)
                    ' WaitForExit blocks this form's thread until the batch file ends, so the
                    ' screen does not respond while the backup runs.
                    myProcess.WaitForExit()
                    myProcess.Close()

                Catch ex As Exception
                    Dim frmMessage As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1525) & ex.Message & "!", clsTransTischplan.clsTrans.TransText(1524), 2, 1)
                    frmMessage.ShowDialog()
                End Try
            Else
                Dim frmMessage As New frmMessagebox(clsTransTischplan.clsTrans.TransText(1526), clsTransTischplan.clsTrans.TransText(1524), 2, 1)
                frmMessage.ShowDialog()
            End If
        End If
    End Sub 'Datenbank_sichern
End Class
