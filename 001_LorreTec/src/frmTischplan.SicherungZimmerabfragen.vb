' Builds the files for a backup of the Tischplan database and answers the form's lookups between
' rooms, tables, button tags and guest names. Save_bat_schreiben splits Kassen_verzeichnis into
' its folder segments and writes a batch file. That batch changes into that folder, copies
' sscript.SQL and osql.exe to C:\, runs osql with the server, user and password taken from
' sqlConnTP, and deletes the copies. sscript_schreiben writes the BACKUP statement into that
' sscript.SQL. Both use the Kassen_verzeichnis field, which Save_bat_schreiben shortens while
' splitting, so the order of the two calls changes the path sscript_schreiben builds. The lookup
' functions scan DataTables held by the form and return the first matching row, or a default such
' as 0, Nothing or a marker string.
Imports clsTransTischplan

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Returns True only once the batch file Datei has been written completely. A server name equal
    ''' to the marker "Fehler" stops it before the list or any file is touched.
    ''' </summary>
    Private Function Save_bat_schreiben(Datei As String) As Boolean
        Dim Wert As String
        Dim indexA, indexC As Integer
        Dim pfad As String
        Dim erfolg As Boolean = False
        Dim Servername, Benutzer, Passwort As String
        Servername = sqlConnTP.Server_name
        If Servername = "Fehler" Then
            Return False
        End If

        Benutzer = sqlConnTP.User_name
        Passwort = sqlConnTP.Pass_wort

        ' alPfadauslesen is a shared list, cleared so that segments from an earlier call do not
        ' end up in the new batch file.
        alPfadauslesen.Clear()

        ' Each pass cuts the text before the first backslash off Kassen_verzeichnis and stores it,
        ' so the field itself is consumed. For example, "D:\Kasse\Daten" yields "D:", then
        ' "Kasse", then "Daten" on the third pass, where no backslash is left; afterwards the
        ' field holds only "Daten".
        For i = 1 To 20  ' es wird nicht mehr als 20 Ordner hintereinander geben
            indexC = Kassen_verzeichnis.Length
            'falls kein "\" ist
            If Kassen_verzeichnis.IndexOf("\") = -1 Then
                ' Last segment reached: storing it and setting erfolg is the only way the loop
                ' reports success. A path with more than 20 segments leaves erfolg False.
                pfad = Trim(Kassen_verzeichnis)
                alPfadauslesen.Add(pfad)
                erfolg = True
                Exit For
            End If
            indexA = Kassen_verzeichnis.IndexOf("\")
            pfad = Trim(Kassen_verzeichnis.Substring(0, indexA))
            alPfadauslesen.Add(pfad)
            indexA = indexA + 1
            ' indexC was taken before indexA moved past the backslash, so the length indexC -
            ' indexA is exactly the rest of the string after it.
            Kassen_verzeichnis = Kassen_verzeichnis.Substring(indexA, (indexC - indexA))

        Next
        ' Reached when all 20 passes still found a backslash; the user gets a message and no file
        ' is written.
        If erfolg = False Then
            Dim msg As New frmMessagebox(clsTrans.TransText(1527), clsTrans.TransText(1528), 2, 1)
            msg.ShowDialog()
            Return False
        End If
        If alPfadauslesen.Count = 0 Then
            Dim msg As New frmMessagebox(clsTrans.TransText(1527), "save_tischplan.bat", 2, 1)
            msg.ShowDialog()
            Return False
        End If
        Dim cdgefunden As Boolean = False
        ' Both branches write the same batch lines. When the file exists it is deleted first, and
        ' the two branches differ only in the text of their error message.
        If System.IO.File.Exists(Datei) Then
            Try
                System.IO.File.Delete(Datei)
                ' File.Create makes an empty file that is closed at once, so the StreamWriter
                ' below can open it with FileMode.Open. Encoding.Default writes the text in the
                ' system ANSI code page.
                Dim fs1 As System.IO.FileStream = System.IO.File.Create(Datei)
                fs1.Close()
                Dim insertcommand As New System.IO.StreamWriter(New System.IO.FileStream(Datei, IO.FileMode.Open), System.Text.Encoding.Default)
                insertcommand.WriteLine("ECHO OFF")
                insertcommand.WriteLine("CLS")
                ' Starts at the drive root so the following CD commands walk the stored segments
                ' from the top.
                insertcommand.WriteLine("CD\")


                For Each Wert In alPfadauslesen
                    ' The first segment is written as a bare line, which for a drive such as "D:"
                    ' switches the drive, and is followed by CD\. Every later segment becomes a CD
                    ' into the next folder, so the example above produces D:, CD\, CD Kasse, CD
                    ' Daten.
                    If cdgefunden = False Then
                        insertcommand.WriteLine("" & Wert & "")
                        insertcommand.WriteLine("CD\")
                        cdgefunden = True
                    Else
                        insertcommand.WriteLine("CD " & Wert & "")
                    End If
                Next
                ' From the folder reached above, sscript.SQL is copied to C:\ and osql.exe is
                ' taken from its Tischplan subfolder. CD.. then returns to that folder before osql
                ' runs the copied script with the credentials read at the top, and both copies are
                ' deleted afterwards.
                insertcommand.WriteLine("COPY sscript.SQL C:\")
                insertcommand.WriteLine("CD Tischplan")
                insertcommand.WriteLine("COPY osql.exe C:\")
                insertcommand.WriteLine("CD..")
                insertcommand.WriteLine("C:\OSQL -U" & Benutzer & " -P" & Passwort & " -S " & Servername & " -i C:\sscript.SQL")
                insertcommand.WriteLine("DEL C:\sscript.SQL")
                insertcommand.WriteLine("DEL C:\osql.exe")

                insertcommand.Close()

                ' Assigning to the function name sets the result returned at End Function; the
                ' Catch sets it to False instead.
                Save_bat_schreiben = True


            Catch ex As Exception
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & ex.Message & "!", "save_tischplan.bat", 2, 1)
                msg.ShowDialog()
                Save_bat_schreiben = False
            End Try

        Else

            Try

                ' Same content as the branch above, written for a file that does not exist yet.
                Dim fs1 As System.IO.FileStream = System.IO.File.Create(Datei)
                fs1.Close()
                Dim insertcommand As New System.IO.StreamWriter(New System.IO.FileStream(Datei, IO.FileMode.Open), System.Text.Encoding.Default)
                insertcommand.WriteLine("ECHO OFF")
                insertcommand.WriteLine("CLS")
                insertcommand.WriteLine("CD\")

                For Each Wert In alPfadauslesen
                    If cdgefunden = False Then
                        insertcommand.WriteLine("" & Wert & "")
                        insertcommand.WriteLine("CD\")
                        cdgefunden = True
                    Else
                        insertcommand.WriteLine("CD " & Wert & "")
                    End If
                Next
                insertcommand.WriteLine("COPY sscript.SQL C:\")
                insertcommand.WriteLine("CD Tischplan")
                insertcommand.WriteLine("COPY osql.exe C:\")
                insertcommand.WriteLine("CD..")
                insertcommand.WriteLine("C:\OSQL -U" & Benutzer & " -P" & Passwort & " -S " & Servername & " -i C:\sscript.SQL")
                insertcommand.WriteLine("DEL C:\sscript.SQL")
                insertcommand.WriteLine("DEL C:\osql.exe")


                insertcommand.Close()


                Save_bat_schreiben = True


            Catch ex As Exception
                Dim msg As New frmMessagebox(clsTrans.TransText(1525) & ex.Message & "!", "save_tischplan.bat", 2, 1)
                msg.ShowDialog()
                Save_bat_schreiben = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Writes sscript.SQL into the folder named by Kassen_verzeichnis; this is the file the batch
    ''' from Save_bat_schreiben copies to C:\ and runs with osql. Failures only show a message, and
    ''' the caller gets no result.
    ''' </summary>
    Private Sub sscript_schreiben()
        Dim Datei, pfad As String
        Datei = "sscript.SQL"
        ' Kassen_verzeichnis is read at call time. If Save_bat_schreiben has already run, the
        ' field holds only its last segment, so the path becomes relative, e.g.
        ' "Daten\sscript.SQL".
        pfad = Kassen_verzeichnis & "\" & Datei

        ' Löschen, wenn Datei existiert
        If System.IO.File.Exists(pfad) Then
            Try
                System.IO.File.Delete(pfad)

                Dim fs1 As System.IO.FileStream = System.IO.File.Create(pfad)
                fs1.Close()
                Dim insertcommand As New System.IO.StreamWriter(New System.IO.FileStream(pfad, IO.FileMode.Open), System.Text.Encoding.Default)
                ' WITH INIT makes SQL Server overwrite the backup sets already in Tischplan.bak
                ' instead of appending to them, so the file keeps only the latest backup.
                insertcommand.WriteLine("BACKUP DATABASE Tischplan TO DISK='C:\tischplan_backup\Tischplan.bak' WITH INIT")
                insertcommand.Close()

            Catch exx As Exception
                Dim msg As New frmMessagebox("Es ist ein Fehler aufgetreten: " & exx.Message & "!", Datei, 2, 1)
                msg.ShowDialog()
            End Try
            ' Erstellen, wenn Datei noch nicht existiert
        Else
            Try
                Dim fs1 As System.IO.FileStream = System.IO.File.Create(pfad)
                fs1.Close()
                Dim insertcommand As New System.IO.StreamWriter(New System.IO.FileStream(pfad, IO.FileMode.Open), System.Text.Encoding.Default)
                insertcommand.WriteLine("BACKUP DATABASE Tischplan TO DISK='C:\tischplan_backup\Tischplan.bak' WITH INIT")

                insertcommand.Close()

            Catch exx As Exception
                Dim msg As New frmMessagebox(clsTrans.TransText(1525) & exx.Message & "!", Datei, 2, 1)
                msg.ShowDialog()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Wert picks the key: "S" for SQLSERVER=, "U" for SQLUSER=, "P" for SQLPW= and "V" for AV=.
    ''' The text after the key on the first matching line is returned; each Substring offset equals
    ''' its key length, e.g. SQLSERVER= has 10 characters.
    ''' </summary>
    Private Function Servername_ParamTPauslesen(ByVal Wert As String) As String
        Dim pfad, Datei As String
        Datei = "ParamTP.ini"
        ' ARRAY einlesen:
        Dim Servername As String
        ' Servername stays Nothing until a key matches, so a missing key or an unknown Wert
        ' returns Nothing rather than "Fehler".
        Dim strInputStr As String
        'pfad und datei zusammenfügen
        pfad = GetAppDLLPath_alt() & "\" & Datei
        ' Datei nur einlesen, falls sie existiert
        If System.IO.File.Exists(pfad) Then
            ' Keys are matched case-sensitively at the very start of a line, so a line with
            ' leading spaces or a lower-case key is not found.
            Dim sr As New System.IO.StreamReader(New System.IO.FileStream(pfad, System.IO.FileMode.Open), System.Text.Encoding.Default)

            sr.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
            'Daten einlesen mit Methode peek()
            While sr.Peek() > -1
                strInputStr = sr.ReadLine
                If Wert = "S" Then
                    If strInputStr.StartsWith("SQLSERVER=") Then
                        Servername = strInputStr.Substring(10)
                        Exit While
                    End If
                ElseIf Wert = "U" Then
                    If strInputStr.StartsWith("SQLUSER=") Then
                        Servername = strInputStr.Substring(8)
                        Exit While
                    End If
                ElseIf Wert = "P" Then
                    If strInputStr.StartsWith("SQLPW=") Then
                        Servername = strInputStr.Substring(6)
                        Exit While
                    End If
                ElseIf Wert = "V" Then
                    If strInputStr.StartsWith("AV=") Then
                        Servername = strInputStr.Substring(3)
                        Exit While
                    End If
                End If


            End While
            sr.Close()
            Return Servername
        Else
            Dim msg As New frmMessagebox(clsTrans.TransText(1529), clsTrans.TransText(1524), 2, 1)

            msg.ShowDialog()
            ' "Fehler" is the same marker that Save_bat_schreiben tests its server name against.
            Return "Fehler"
        End If

    End Function
    ''' <summary>
    ''' Returns True on the first row whose trimmed RaumIndex equals rNummer. With no match, or with
    ''' an empty dtRaumAuslesen, the function name keeps its default False.
    ''' </summary>
    Private Function Raumnummer_vorhanden(ByVal rNummer As Integer) As Boolean
        For Each cRow In dtRaumAuslesen.Rows
            'falls Dataset leer ist, keine Raumnummer vorhanden
            If rNummer = CInt(Trim(cRow("RaumIndex"))) Then
                Return True
            Else
                Raumnummer_vorhanden = False
            End If
        Next
        Return Raumnummer_vorhanden
    End Function
    Private Sub Kultur_auslesen()
        Dim strKultur As String
        ' CurrentCulture.ToString gives a culture name such as "de-CH", and UCase makes the
        ' comparison case-independent. Only these three Swiss cultures set Kultur_Schweiz.
        strKultur = System.Threading.Thread.CurrentThread.CurrentCulture.ToString
        If UCase(strKultur) = "DE-CH" Or UCase(strKultur) = "FR-CH" Or UCase(strKultur) = "IT-CH" Then
            Kultur_Schweiz = True
        Else
            Kultur_Schweiz = False
        End If
    End Sub
    ''' <summary>
    ''' Restricted rooms are disabled first, then ButtonDataset_erstellen is called with
    ''' Aktueller_Raum and 4, and CreateRaum builds the room. Only after that can the button for
    ''' origRaumnummer be found and marked.
    ''' </summary>
    Private Sub Raum_neuaufbauen()
        'ursprünglichen Hintergrund anpassen
        Dim objControl As Control
        If Raumnummern_eingeschraenkt Then
            Zimmer_disablen()
        End If

        ButtonDataset_erstellen(Aktueller_Raum, 4)
        CreateRaum(True)
        For Each objControl In Me.Controls
            If TypeOf objControl Is Button Then
                ' Room buttons are recognised by names starting with "Raum" and carry their room
                ' number in Tag. White background with black text is the marking that
                ' Raumbutton_weiss looks for.
                If objControl.Name.Substring(0, 4) = "Raum" Then
                    If CInt(objControl.Tag) = origRaumnummer Then
                        objControl.ForeColor = Color.Black
                        objControl.BackColor = Color.White
                        Exit For
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Counts the buttons directly on the form whose names start with "Raum"; buttons without a
    ''' name are skipped.
    ''' </summary>
    Private Function Raumbuttons_zaehlen() As Integer
        Dim anzBut As New Integer
        anzBut = 0
        Dim bName As String
        For Each objControl As Control In Me.Controls()
            If TypeOf objControl Is Button Then
                If objControl.Name = "" Then
                Else
                    bName = objControl.Name.Substring(0, 4)
                    If bName = "Raum" Then
                        anzBut = anzBut + 1
                    End If
                End If
            End If
        Next
        Raumbuttons_zaehlen = anzBut
        Return Raumbuttons_zaehlen
    End Function

    ''' <summary>
    ''' Returns True as soon as one "Raum" button shows both a white background and black text, the
    ''' marking that Raum_neuaufbauen applies.
    ''' </summary>
    Private Function Raumbutton_weiss() As Boolean
        Dim anzBut As Integer = 0
        Dim bName As String
        Dim whiteOK As Boolean = False
        For Each objControl As Control In Me.Controls()
            If TypeOf objControl Is Button Then
                If objControl.Name = "" Then
                Else
                    bName = objControl.Name.Substring(0, 4)
                    If bName = "Raum" Then
                        If objControl.BackColor.Equals(Color.White) And objControl.ForeColor.Equals(Color.Black) Then
                            whiteOK = True
                            Exit For
                        End If

                    End If
                End If
            End If
        Next
        Raumbutton_weiss = whiteOK
        Return Raumbutton_weiss
    End Function
    ''' <summary>
    ''' Maps the list box selection to alZimmer_oTisch by position, so both must hold their entries
    ''' in the same order. For example, SelectedIndex 2 returns the third entry, with " 105 "
    ''' trimmed and converted to 105.
    ''' </summary>
    Public Function ausgewaehlte_Zimmerzuordnung() As Long
        Dim Zaehler As Integer = 0
        Dim selIndex As Integer = lstbZimmerzuordnung.SelectedIndex
        Dim ZimmernrListbox As String
        ' No selection, an empty list, or an index past the end of the list all give 0; the last
        ' case gets 0 from the function's default Long value.
        If selIndex = -1 Then
            ausgewaehlte_Zimmerzuordnung = 0
        Else

            If alZimmer_oTisch.Count <> 0 Then
                For Each ZimmernrListbox In alZimmer_oTisch
                    If Zaehler = selIndex Then
                        Return CLng(CDbl(Trim(ZimmernrListbox)))
                    End If
                    Zaehler = Zaehler + 1
                Next
            Else
                Return 0
            End If
        End If

    End Function
    Public Function Zimmer_Tisch_zugeordnet(ByVal zTinr As Long, ByVal zZinr As Long) As Boolean
        Dim Tischnummer, Zimmernummer As Long
        Zimmer_Tisch_zugeordnet = False
        ' ButtonDataset_erstellen(0, 12) is called before ZimmerzuordnungDT is read.
        ' Zimmernr_Tischauslesen does the same, but Tischnr_Zimmerauslesen does not.
        ButtonDataset_erstellen(0, 12)

        If ZimmerzuordnungDT.Rows.Count = 0 Then
            Zimmer_Tisch_zugeordnet = False
            Return Zimmer_Tisch_zugeordnet
        End If
        ' The first row matching either the table or the room decides the result. Tischauf_Zimmer
        ' becomes True when the table matched, False when only the room matched, and is left
        ' unchanged when nothing matches. For example, with a row for table 5 and room 101, (5,
        ' 200) gives True and True, while (7, 101) gives True and False.
        For Each cRow In ZimmerzuordnungDT.Rows

            Tischnummer = CLng(Trim(cRow("Tischnummer")))
            Zimmernummer = CLng(Trim(cRow("Zimmernummer")))
            If Tischnummer = zTinr Or Zimmernummer = zZinr Then
                Zimmer_Tisch_zugeordnet = True
                If Tischnummer = zTinr Then
                    Tischauf_Zimmer = True
                Else
                    Tischauf_Zimmer = False
                End If
                Return Zimmer_Tisch_zugeordnet
            End If
        Next
        'ansonsten:
        Return Zimmer_Tisch_zugeordnet
    End Function

    Public Sub lstZimmer_neu()
        ZimmerListbox_auslesen(lstbZimmerzuordnung.SelectedIndex)
    End Sub
    ''' <summary>
    ''' Returns the room of the first row for table Tinr, or 0 when there is none. It reads
    ''' ZimmerzuordnungDT as it stands, without rebuilding it first.
    ''' </summary>
    Public Function Tischnr_Zimmerauslesen(ByVal Tinr As Long) As Long
        Dim Tischnummer, Zimmernummer As Long
        Tischnr_Zimmerauslesen = 0

        If ZimmerzuordnungDT.Rows.Count = 0 Then
            Tischnr_Zimmerauslesen = 0
            Return Tischnr_Zimmerauslesen
        End If
        For Each cRow As DataRow In ZimmerzuordnungDT.Rows

            Tischnummer = CLng(Trim(cRow("Tischnummer")))
            Zimmernummer = CLng(Trim(cRow("Zimmernummer")))
            If Tischnummer = Tinr Then
                Tischnr_Zimmerauslesen = Zimmernummer
                Return Tischnr_Zimmerauslesen
            End If
        Next
        'ansonsten:
        Return Tischnr_Zimmerauslesen
    End Function
    ''' <summary>
    ''' Reverse of Tischnr_Zimmerauslesen: returns the table of the first row for room Zinr, or 0.
    ''' </summary>
    Public Function Zimmernr_Tischauslesen(ByVal Zinr As Long) As Long
        Dim Tischnummer, Zimmernummer As Long
        Zimmernr_Tischauslesen = 0
        ButtonDataset_erstellen(0, 12)
        If ZimmerzuordnungDT.Rows.Count = 0 Then
            Zimmernr_Tischauslesen = 0
            Return Zimmernr_Tischauslesen
        End If
        For Each cRow As DataRow In ZimmerzuordnungDT.Rows

            Tischnummer = CLng(Trim(cRow("Tischnummer")))
            Zimmernummer = CLng(Trim(cRow("Zimmernummer")))
            If Zimmernummer = Zinr Then
                Zimmernr_Tischauslesen = Tischnummer
                Return Zimmernr_Tischauslesen
            End If
        Next
        'ansonsten:
        Return Zimmernr_Tischauslesen
    End Function
    ''' <summary>
    ''' Looks up the Bezeichnung for a button tag in dtButtonsAuslesen by a trimmed, case-sensitive
    ''' comparison; without a match the result is Nothing.
    ''' </summary>
    Public Function ButtonTag_Bezeichnungauslesen(ByVal bTag As String) As String
        For Each cRow As DataRow In dtButtonsAuslesen.Rows
            'falls Dataset ein solches Gerät führt, muss ausgesucht werden
            If bTag = Trim(cRow("ButtonTag")) Then
                ButtonTag_Bezeichnungauslesen = Trim(cRow("Bezeichnung"))
                Return ButtonTag_Bezeichnungauslesen
            End If
        Next
        Return ButtonTag_Bezeichnungauslesen
    End Function
    ''' <summary>
    ''' Inverse of ButtonTag_Bezeichnungauslesen: returns the ButtonTag whose Bezeichnung equals
    ''' bNr, or Nothing.
    ''' </summary>
    Public Function Tischnummer_Tagauslesen(ByVal bNr As String) As String
        For Each cRow As DataRow In dtButtonsAuslesen.Rows
            If bNr = Trim(cRow("Bezeichnung")) Then
                Tischnummer_Tagauslesen = Trim(cRow("ButtonTag"))
                Return Tischnummer_Tagauslesen
            End If
        Next
        Return Tischnummer_Tagauslesen
    End Function
    ''' <summary>
    ''' Checked-in rooms are searched before regular guests, so a checked-in guest wins. A null name
    ''' gives "", and no match at all gives "keindsvorhanden".
    ''' </summary>
    Private Function Tischbelegung_Nameauslesen(ByVal ziNr As Long) As String
        Dim indexA As Integer
        Dim cRow As DataRow
        Tischbelegung_Nameauslesen = "keindsvorhanden"
        For Each cRow In eingecheckteZimmerDT.Rows
            If ziNr = CLng(Trim(cRow("Zimmernummer"))) Then
                If IsDBNull(cRow("Gastname")) Then
                    Tischbelegung_Nameauslesen = ""
                Else
                    Tischbelegung_Nameauslesen = Trim(cRow("Gastname"))
                End If

                ' Only the part before the first comma is kept, e.g. "AB, CD" becomes "AB".
                indexA = Tischbelegung_Nameauslesen.IndexOf(",")
                If Not (indexA = -1) Then
                    Tischbelegung_Nameauslesen = Tischbelegung_Nameauslesen.Substring(0, indexA)
                End If

                Return Tischbelegung_Nameauslesen
            End If
        Next
        For Each cRow In StammgaesteDT.Rows
            ' Regular guests are matched by a table number of the room number times 100, so room
            ' 12 matches Tischnummer 1200.
            If ziNr * 100 = CLng(Trim(cRow("Tischnummer"))) Then
                If IsDBNull(cRow("Gastname")) Then
                    Tischbelegung_Nameauslesen = ""
                Else
                    Tischbelegung_Nameauslesen = Trim(cRow("Gastname"))
                End If
                indexA = Tischbelegung_Nameauslesen.IndexOf(",")
                If Not (indexA = -1) Then
                    Tischbelegung_Nameauslesen = Tischbelegung_Nameauslesen.Substring(0, indexA)
                End If

                Return Tischbelegung_Nameauslesen
            End If
        Next

        'ansonsten:
        Return Tischbelegung_Nameauslesen
    End Function
    ''' <summary>
    ''' Same search as Tischbelegung_Nameauslesen, but the source is prefixed: "Z" for a checked-in
    ''' room and "S" for a regular guest. The full name is kept, commas included, and null names
    ''' give "Zkeindsvorhanden" or "Skeindsvorhanden". Only an unmatched room returns the bare
    ''' "keindsvorhanden".
    ''' </summary>
    Private Function Tischbelegung_Nameauslesen_spez(ByVal ziNr As Long) As String
        Dim cRow As DataRow
        Tischbelegung_Nameauslesen_spez = "keindsvorhanden"
        For Each cRow In eingecheckteZimmerDT.Rows
            If ziNr = CLng(Trim(cRow("Zimmernummer"))) Then
                If IsDBNull(cRow("Gastname")) Then
                    Tischbelegung_Nameauslesen_spez = "Zkeindsvorhanden"
                Else
                    Tischbelegung_Nameauslesen_spez = Trim(cRow("Gastname"))
                    Tischbelegung_Nameauslesen_spez = "Z" & Tischbelegung_Nameauslesen_spez
                End If

                Return Tischbelegung_Nameauslesen_spez
            End If
        Next
        For Each cRow In StammgaesteDT.Rows
            If ziNr * 100 = CLng(Trim(cRow("Tischnummer"))) Then
                If IsDBNull(cRow("Gastname")) Then
                    Tischbelegung_Nameauslesen_spez = "Skeindsvorhanden"
                Else
                    Tischbelegung_Nameauslesen_spez = Trim(cRow("Gastname"))
                    Tischbelegung_Nameauslesen_spez = "S" & Tischbelegung_Nameauslesen_spez
                End If
                Return Tischbelegung_Nameauslesen_spez
            End If
        Next

        'ansonsten:
        Return Tischbelegung_Nameauslesen_spez
    End Function

    ''' <summary>
    ''' For each table button in the panel of bTag, looks up its Bezeichnung and passes it as a
    ''' number to TischZimmerzugehoerigkeit_loeschen, so every such Bezeichnung must convert with
    ''' CLng.
    ''' </summary>
    Private Sub Raum_ZimmerTischloeschen(ByVal bTag As Integer)
        Dim akt_Panel As Panel
        akt_Panel = aktPanel(bTag)
        Dim objCtrl As Control
        Dim Tischbezeichnung As String
        For Each objCtrl In akt_Panel.Controls
            If TypeOf objCtrl Is Button Then
                ' A plain button is only cleared when its text contains "/". An OvalButton with a
                ' "Butt" tag is cleared whatever its text.
                If Trim(objCtrl.Tag).StartsWith("Butt") Then
                    If Not (objCtrl.Text.IndexOf("/") = -1) Then
                        Tischbezeichnung = ButtonTag_Bezeichnungauslesen(Trim(objCtrl.Tag))
                        TischZimmerzugehoerigkeit_loeschen(CLng(Trim(Tischbezeichnung)))
                    End If
                End If
            ElseIf TypeOf objCtrl Is OvalButton Then
                If Trim(objCtrl.Tag).StartsWith("Butt") Then
                    Tischbezeichnung = ButtonTag_Bezeichnungauslesen(Trim(objCtrl.Tag))
                    TischZimmerzugehoerigkeit_loeschen(CLng(Trim(Tischbezeichnung)))
                End If
            End If
        Next
    End Sub

    Private Sub Zuordnungsbuttons_zurueckstellen()
        ' Both assignment buttons get the same fixed color, RGB 0/78/152.
        btnZizu.BackColor = Color.FromArgb(CType(0, Byte), CType(78, Byte), CType(152, Byte))
        btnSgzu.BackColor = Color.FromArgb(CType(0, Byte), CType(78, Byte), CType(152, Byte))
    End Sub

    ''' <summary>
    ''' Moves each PictureBox in the current panel to the back of the z-order, so the panel's other
    ''' controls are drawn over it.
    ''' </summary>
    Private Sub Bitmap_sendback()
        Dim PApanel As New Panel
        PApanel = aktPanel()
        For Each Bildchen As Control In PApanel.Controls
            If TypeOf Bildchen Is PictureBox Then
                Bildchen.SendToBack()
            End If
        Next
    End Sub

End Class
