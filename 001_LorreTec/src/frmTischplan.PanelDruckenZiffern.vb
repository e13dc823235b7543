' Builds the table plan's runtime controls, prints the plan, turns keypad presses into an amount,
' and polls occupied tables. CreateBitmap turns each row of bmpDT into a scaled PictureBox on a
' given panel, and CreatePanel prepares twelve hidden, overlapping panels that share one set of
' mouse handlers. PrintForm captures the form into formImage and can run up to two print jobs
' through printScreen. The zweitenDruck flag tells printScreen_PrintPage whether to draw that
' image or the lines of txtbAusgabe, and psSeite and psZeile carry paging state from one page call
' to the next. Ziffern_eingeben keeps its entry state in form-level flags between key presses, and
' the timer rebuilds the buttons when the number of occupied-table rows changes.
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Math
Imports System.Drawing.Printing
Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

#Region "Variablen"

#End Region

    ''' <summary>
    ''' For each row of bmpDT, reads position and size in stored units, scales them by the
    ''' resolution factors, loads the image file named in Bezeichnung from the Bitmaps folder under
    ''' the current register directory, and adds a stretched PictureBox to pnl. Name and Tag both
    ''' receive ButtonTag, so the three shared mouse handlers can tell the elements apart.
    ''' </summary>
    Private Sub CreateBitmap(ByVal pnl As Panel) 'erzeugt die zu platzierenden Elemente (Bitmaps) mit Eigenschaften
        Dim Bezeichnung As String
        Dim tmpButtonH As Integer
        Dim buttonTag As String
        Dim tmpButtonW As Integer
        Dim tmpButtonX As Integer
        Dim tmpButtonY As Integer
        For Each cRow In bmpDT.Rows
            Dim tmpPic As New PictureBox
            tmpButtonX = CInt(cRow.Item("ButtonX")) 'x- aus Datenbank
            ' X and width use FaktorAufloesungX, and Y and height use FaktorAufloesungY. For
            ' example, a stored X of 200 with a factor of 1.25 becomes 250 pixels.
            tmpButtonX = tmpButtonX * FaktorAufloesungX 'x- anpassen je nach aktueller Auflösung
            tmpButtonY = CInt(cRow.Item("ButtonY")) 'y- aus Datenbank
            tmpButtonY = tmpButtonY * FaktorAufloesungY 'y- anpassen je nach aktueller Auflösung
            tmpButtonW = CInt(cRow.Item("ButtonW")) 'breite aus Datenbank
            tmpButtonW = tmpButtonW * FaktorAufloesungX 'breite- anpassen je nach aktueller Auflösung
            tmpButtonH = CInt(cRow.Item("ButtonH")) 'Höhe aus Datenbank
            tmpButtonH = tmpButtonH * FaktorAufloesungY 'Höhe- anpassen je nach aktueller Auflösung
            ' Trim keeps surrounding blanks in the column out of the file path built below.
            Bezeichnung = Trim(cRow.Item("Bezeichnung"))
            buttonTag = CStr(cRow.Item("ButtonTag"))
            Dim s As String = Path.Combine(clsKassenverzeichnis.aktKassenverzeichnis, "Bitmaps", Bezeichnung)
            ' Bitmap.FromFile throws if the file is missing or is not an image. Nothing here
            ' catches that, so rows after a failing one are not placed.
            tmpPic.Image = System.Drawing.Bitmap.FromFile(s)
            tmpPic.SizeMode = PictureBoxSizeMode.StretchImage
            tmpPic.Left = tmpButtonX
            tmpPic.Top = tmpButtonY
            tmpPic.Width = tmpButtonW
            tmpPic.Height = tmpButtonH
            ' Name and Tag are both set to the row's ButtonTag value.
            tmpPic.Name = buttonTag
            tmpPic.Tag = buttonTag
            tmpPic.SendToBack()
            AddHandler tmpPic.MouseUp, AddressOf Bitmap_MouseUp
            AddHandler tmpPic.MouseMove, AddressOf Bitmap_MouseMove
            AddHandler tmpPic.MouseDown, AddressOf Bitmap_MouseDown
            pnl.Controls.Add(tmpPic)
        Next cRow
    End Sub

    ''' <summary>
    ''' Configures pnl1 to pnl12 the same way: origin at 0,0, size maxXPosition by maxYPosition, the
    ''' same background color, the same three Panel mouse handlers, hidden, then added to the form.
    ''' All twelve therefore lie exactly on top of each other, and Name and Tag ("Panel1" to
    ''' "Panel12") are what the shared handlers can use to identify the sender. Each call attaches
    ''' the handlers again, so a second call would run every handler twice per event.
    ''' </summary>
    Private Sub CreatePanel() 'Panels zum Platzieren (für mehr Transparenz zwischen Bilder)
        ' Both limits are read once, so all twelve panels get the same size.
        Dim wmax As Integer = maxXPosition
        Dim hmax As Integer = maxYPosition


        pnl1.Top = 0
        pnl1.Left = 0
        pnl1.Width = wmax
        pnl1.Height = hmax
        pnl1.Name = "Panel1"
        pnl1.Tag = "Panel1"
        pnl1.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl1.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl1.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl1.MouseDown, AddressOf Panel_MouseDown

        pnl1.Visible = False
        Me.Controls.Add(pnl1)


        pnl2.Top = 0
        pnl2.Left = 0
        pnl2.Width = wmax
        pnl2.Height = hmax
        pnl2.Name = "Panel2"
        pnl2.Tag = "Panel2"
        pnl2.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl2.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl2.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl2.MouseDown, AddressOf Panel_MouseDown

        pnl2.Visible = False
        Me.Controls.Add(pnl2)


        pnl3.Top = 0
        pnl3.Left = 0
        pnl3.Width = wmax
        pnl3.Height = hmax
        pnl3.Name = "Panel3"
        pnl3.Tag = "Panel3"
        pnl3.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl3.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl3.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl3.MouseDown, AddressOf Panel_MouseDown

        pnl3.Visible = False
        Me.Controls.Add(pnl3)


        pnl4.Top = 0
        pnl4.Left = 0
        pnl4.Width = wmax
        pnl4.Height = hmax
        pnl4.Name = "Panel4"
        pnl4.Tag = "Panel4"
        pnl4.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl4.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl4.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl4.MouseDown, AddressOf Panel_MouseDown

        pnl4.Visible = False
        Me.Controls.Add(pnl4)


        pnl5.Top = 0
        pnl5.Left = 0
        pnl5.Width = wmax
        pnl5.Height = hmax
        pnl5.Name = "Panel5"
        pnl5.Tag = "Panel5"
        pnl5.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl5.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl5.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl5.MouseDown, AddressOf Panel_MouseDown

        pnl5.Visible = False
        Me.Controls.Add(pnl5)

        pnl6.Top = 0
        pnl6.Left = 0
        pnl6.Width = wmax
        pnl6.Height = hmax
        pnl6.Name = "Panel6"
        pnl6.Tag = "Panel6"
        pnl6.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl6.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl6.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl6.MouseDown, AddressOf Panel_MouseDown

        pnl6.Visible = False
        Me.Controls.Add(pnl6)


        pnl7.Top = 0
        pnl7.Left = 0
        pnl7.Width = wmax
        pnl7.Height = hmax
        pnl7.Name = "Panel7"
        pnl7.Tag = "Panel7"
        pnl7.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl7.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl7.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl7.MouseDown, AddressOf Panel_MouseDown

        pnl7.Visible = False
        Me.Controls.Add(pnl7)


        pnl8.Top = 0
        pnl8.Left = 0
        pnl8.Width = wmax
        pnl8.Height = hmax
        pnl8.Name = "Panel8"
        pnl8.Tag = "Panel8"
        pnl8.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl8.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl8.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl8.MouseDown, AddressOf Panel_MouseDown

        pnl8.Visible = False
        Me.Controls.Add(pnl8)


        pnl9.Top = 0
        pnl9.Left = 0
        pnl9.Width = wmax
        pnl9.Height = hmax
        pnl9.Name = "Panel9"
        pnl9.Tag = "Panel9"
        pnl9.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl9.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl9.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl9.MouseDown, AddressOf Panel_MouseDown

        pnl9.Visible = False
        Me.Controls.Add(pnl9)

        pnl10.Top = 0
        pnl10.Left = 0
        pnl10.Width = wmax
        pnl10.Height = hmax
        pnl10.Name = "Panel10"
        pnl10.Tag = "Panel10"
        pnl10.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl10.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl10.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl10.MouseDown, AddressOf Panel_MouseDown

        pnl10.Visible = False
        Me.Controls.Add(pnl10)

        pnl11.Top = 0
        pnl11.Left = 0
        pnl11.Width = wmax
        pnl11.Height = hmax
        pnl11.Name = "Panel11"
        pnl11.Tag = "Panel11"
        pnl11.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl11.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl11.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl11.MouseDown, AddressOf Panel_MouseDown

        pnl11.Visible = False
        Me.Controls.Add(pnl11)

        pnl12.Top = 0
        pnl12.Left = 0
        pnl12.Width = wmax
        pnl12.Height = hmax
        pnl12.Name = "Panel12"
        pnl12.Tag = "Panel12"
        pnl12.BackColor = Color.FromArgb(0, 78, 152)

        AddHandler pnl12.MouseUp, AddressOf Panel_MouseUp
        AddHandler pnl12.MouseMove, AddressOf Panel_MouseMove
        AddHandler pnl12.MouseDown, AddressOf Panel_MouseDown

        pnl12.Visible = False
        Me.Controls.Add(pnl12)

    End Sub

    ''' <summary>
    ''' Shows one print dialog and, if it is confirmed, runs a landscape job containing a snapshot
    ''' of the form. A second, portrait job follows, listing the text that
    ''' ZimmerListbox_auslesen_spez leaves in txtbAusgabe. The zweitenDruck flag is the switch that
    ''' printScreen_PrintPage reads to decide what to draw.
    ''' </summary>
    Public Sub PrintForm() 'function Tischplandruck
        Dim gfx As Graphics = Me.CreateGraphics()
        If formImage IsNot Nothing Then formImage.Dispose()
        ' The previous snapshot is disposed before a new one the size of the whole form replaces
        ' it, so repeated printing does not hold old bitmaps.
        formImage = New Bitmap(Me.Width, Me.Height, gfx)
        Dim memoryGraphics As Graphics = Graphics.FromImage(formImage)

        Dim dc1 As IntPtr = gfx.GetHdc
        Dim dc2 As IntPtr = memoryGraphics.GetHdc
        gfx.ReleaseHdc(dc1)
        gfx.Dispose()
        memoryGraphics.ReleaseHdc(dc2)
        ' CopyFromScreen copies the pixels currently shown on screen (as gdi32's BitBlt did), so the
        ' form must be visible and uncovered when this runs. Only the client area is copied into a
        ' bitmap sized to the whole form, and the rest stays blank.
        memoryGraphics.CopyFromScreen(PointToScreen(ClientRectangle.Location), Point.Empty, ClientRectangle.Size)
        memoryGraphics.Dispose()

        Dim myPrintDlg As PrintDialog = New PrintDialog

        ' Both jobs use the same PrintDocument, so settings chosen in the dialog apply to both
        ' passes.
        myPrintDlg.Document = printScreen
        ' StandardPrintController prints without the progress window and Cancel button that a
        ' PrintDocument shows by default.
        printScreen.PrintController = New StandardPrintController

        Dim count As Integer
        ' The flag is cleared first, so the first pass always prints the image page.
        zweitenDruck = False

        If myPrintDlg.ShowDialog() = DialogResult.OK Then

            ' There are two passes: the first uses the image from formImage, and the second uses
            ' the text in txtbAusgabe.
            For count = 1 To 2

                If Not zweitenDruck Then
                    printScreen.DefaultPageSettings.Landscape = True
                Else
                    printScreen.DefaultPageSettings.Landscape = False

                    ' Refills txtbAusgabe before the text job, because printScreen_PrintPage reads
                    ' its Lines directly.
                    ZimmerListbox_auslesen_spez()

                    Dim upper As Integer = txtbAusgabe.Lines.GetUpperBound(0)
                    ' For an empty text box, Lines has no elements and GetUpperBound(0) returns
                    ' -1, so the text job is skipped and the method returns.
                    If upper = -1 Then
                        gfx.Dispose()
                        Exit Sub
                    End If
                End If

                ' The page handler increments both counters as it goes, so they must start at zero
                ' for every job.
                psSeite = 0
                psZeile = 0
                ' Print runs synchronously through all pages, so setting zweitenDruck afterwards
                ' only affects the next pass.
                printScreen.Print()

                zweitenDruck = True
            Next count

        End If
        gfx.Dispose()
    End Sub

    ''' <summary>
    ''' printScreen.Print calls this once for each page. In the image pass, it draws formImage at
    ''' the page origin and leaves HasMorePages False, so the job is one page. In the text pass, it
    ''' writes a header with the current time and page number, then lines of txtbAusgabe starting at
    ''' psZeile. It requests another page while lines remain.
    ''' </summary>
    Private Sub printScreen_PrintPage(ByVal sender As Object, _
    ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles printScreen.PrintPage
        If zweitenDruck Then
            Dim Zeilenzahl As Single = 0
            Dim posY As Single = 0
            ' Despite its name, this counts rows on the current page. Starting at 3 leaves room
            ' below the header: with a font height of 20, the first text line lands at 50 + 3 × 20
            ' = 110.
            Dim linesPerPage As Integer = 3
            Dim printPosX As Single = 75
            Dim printPosY As Single = 50
            Dim tmpstring As String = Nothing
            psSeite = psSeite + 1
            Dim tmpfont As Font = txtbAusgabe.Font
            Dim anzahlzeilen As Integer = txtbAusgabe.Lines.GetUpperBound(0)
            tmpstring = "Tischzuordnung vom " & Date.Now & "          Seite: " & psSeite.ToString & ""
            ' This is the number of font-height rows that fit in the margin height. For example, a
            ' height of 1000 with a font height of 20 gives 50, so rows 3 to 49 can be filled,
            ' which is 47 text lines per page.
            Zeilenzahl = e.MarginBounds.Height / tmpfont.GetHeight(e.Graphics)
            e.Graphics.DrawString(tmpstring, tmpfont, Brushes.Black, printPosX, printPosY, New StringFormat)

            Do While linesPerPage < Zeilenzahl

                ' Running out of lines ends the job at once, even partway down a page.
                If psZeile >= anzahlzeilen Then
                    e.HasMorePages = False
                    Exit Sub
                Else

                    tmpstring = txtbAusgabe.Lines(psZeile)
                    ' Y is computed from the row count rather than accumulated, so every row is
                    ' exactly one font height below the previous one.
                    posY = (printPosY + linesPerPage * tmpfont.GetHeight(e.Graphics))
                    e.Graphics.DrawString(tmpstring, tmpfont, Brushes.Black, printPosX, posY, New StringFormat)
                    linesPerPage = linesPerPage + 1
                    ' psZeile is a form field, so the next page call resumes at the first line not
                    ' yet printed.
                    psZeile = psZeile + 1

                End If
            Loop

            ' The page is full but lines remain, so another page is requested. The next call
            ' raises psSeite for the header.
            e.HasMorePages = True

        Else
            ' The image is drawn unscaled at the top-left of the page.
            e.Graphics.DrawImage(formImage, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Applies one keypad key, a digit or the decimal separator, to the amount in txtTischeingabe.
    ''' Two parallel branches do the same work, one with "." when Kultur_Schweiz is set and one with
    ''' "," otherwise. Form fields hold the state between presses: isTischvorgabe makes the first
    ''' key replace preset text, ErsteNachkommastelle records that the separator was pressed,
    ''' ZweiteNachkommastelle records that one decimal digit was typed, and Nummerneingabe_sperren
    ''' blocks all further keys.
    ''' </summary>
    Private Sub Ziffern_eingeben(ByVal Wert As String) 'für Betragsaufteilung und Ziffernblock
        Dim Zeichen As String
        Dim Index As Integer
        Dim Arrayverlauf As Integer
        Dim i As Long
        Dim textOhneLetzteStelle As String
        Dim summe As Integer
        ' While this flag is set, every key is ignored.
        If Nummerneingabe_sperren Then 'bei 2 Nachkommastellen keine Eingaben ermöglichen
            Exit Sub
        End If

        ' On the first key after a preset value, the text is reset to a zero amount in the active
        ' separator format before the key is applied.
        If isTischvorgabe Then 'Bei erster Zifferneingabe Textbox leeren
            If Kultur_Schweiz Then
                txtTischeingabe.Text = "0.00"
            Else
                txtTischeingabe.Text = "0,00"
            End If
            isTischvorgabe = False
        End If

        If Kultur_Schweiz Then
            If txtTischeingabe.Text = "" Then
                txtTischeingabe.Text = "0.00"  'Bei leerer Textbox 0.00 vorgeben
            End If

            ' The first separator press only sets the flag and disables the comma key. The text
            ' stays unchanged, and following digits go into the decimals.
            If Wert = "." Then
                If ErsteNachkommastelle = False Then

                    ErsteNachkommastelle = True
                    btnTEKomma.Enabled = False 'Taste Komma deaktivieren

                Else

                    summe = Len(txtTischeingabe.Text)  'Überprüfung ob Zweite Nachkommastelle schon existiert

                    If summe = 17 Then 'Nullen anhängen
                        Exit Sub
                    End If

                    For Arrayverlauf = 1 To summe 'Neue Zahl just in die Textbox übergeben
                        Zeichen = Mid(txtTischeingabe.Text, Arrayverlauf, 1)
                        If Zeichen = "." Then
                            i = CLng(txtTischeingabe.Text.Substring(0, Arrayverlauf - 1))
                            Exit For
                        End If
                    Next

                    If ZweiteNachkommastelle = False Then
                        ZweiteNachkommastelle = True
                        txtTischeingabe.Text = "" & i & "" & "." & "" & Wert & "" & "00"
                        txtTischeingabe.SelectAll()
                    Else

                    End If

                End If
                Exit Sub

            Else

                ' For digits after the separator, the first digit rebuilds the text as integer
                ' part, separator, digit and "0" (for example, "12.00" plus 5 gives "12.50"). The
                ' second digit replaces the last character ("12.50" plus 7 gives "12.57") and
                ' locks further input.
                If ErsteNachkommastelle Then                'wenn erste Nachkommazahl erreicht

                    summe = Len(txtTischeingabe.Text)  'Überprüfung ob Zweite Nachkommastelle schon existiert

                    ' At 17 characters, this returns only when both ZweiteNachkommastelle and
                    ' Nummerneingabe_sperren are set; otherwise entry continues.
                    If summe = 17 Then 'Nullen anhängen
                        If Not ZweiteNachkommastelle Then
                        Else
                            If Nummerneingabe_sperren = False Then
                            Else
                                Exit Sub
                            End If
                        End If
                    End If

                    ' Scans for the separator and converts the text before it with CLng. If no
                    ' separator is found, i keeps its initial 0.
                    For Arrayverlauf = 1 To summe 'Neue Zahl just in die Textbox übergeben
                        Zeichen = Mid(txtTischeingabe.Text, Arrayverlauf, 1)
                        If Zeichen = "." Then
                            i = CLng(txtTischeingabe.Text.Substring(0, Arrayverlauf - 1))
                            Exit For
                        End If
                    Next

                    If ZweiteNachkommastelle = False Then
                        ZweiteNachkommastelle = True
                        txtTischeingabe.Text = "" & i & "" & "." & "" & Wert & "" & "0"
                        txtTischeingabe.SelectAll()
                        Exit Sub 'vorerst mit allen Nullen auffüllen
                    Else 'dritte Nachkommastelle eingabe sperren
                        textOhneLetzteStelle = Mid(txtTischeingabe.Text, 1, summe - 1)
                        txtTischeingabe.Text = "" & textOhneLetzteStelle & "" & "" & Wert & ""
                        txtTischeingabe.SelectAll()
                        Nummerneingabe_sperren = True
                        Exit Sub
                    End If

                Else

                    ' Digits for the integer part are ignored once the whole amount, read with
                    ' CSng, is 1000000 or more.
                    If CSng(txtTischeingabe.Text) >= 1000000 Then
                        Exit Sub  'max. 1 Mio
                    End If

                    summe = Len(txtTischeingabe.Text) 'größe des Textes überprüfen

                    If summe = 17 Then
                        Exit Sub
                    Else
                        For Arrayverlauf = 1 To summe 'Inhalt vor Komma in i speichern
                            Zeichen = Mid(txtTischeingabe.Text, Arrayverlauf, 1)
                            If Zeichen = "." Then
                                i = CLng(txtTischeingabe.Text.Substring(0, Arrayverlauf - 1))
                                Exit For
                            End If
                        Next
                    End If

                    ' The new digit is appended to the integer part. "0.00" plus 7 gives "7.00",
                    ' and "12.00" plus 3 gives "123.00" preceded by a space, because the else
                    ' branch prefixes one.
                    If i = 0 Then 'Neue Zahl just in die Textbox übergeben
                        txtTischeingabe.Text = "" & "" & "" & Wert & "" & ".00"
                        txtTischeingabe.SelectAll()
                    Else
                        txtTischeingabe.Text = "" & " " & "" & i & "" & "" & Wert & "" & ".00"
                        txtTischeingabe.SelectAll()
                    End If

                    Exit Sub
                End If

            End If

        Else

            ' This branch mirrors the one above with "," as the separator.
            If txtTischeingabe.Text = "" Then
                txtTischeingabe.Text = "0,00"  'Bei leerer Textbox 0,00 vorgeben
            End If

            ' As in the other branch, the first separator press only sets the flag and disables
            ' the comma key.
            If Wert = "," Then
                If ErsteNachkommastelle = False Then

                    ErsteNachkommastelle = True
                    btnTEKomma.Enabled = False 'Taste Komma deaktivieren

                Else

                    summe = Len(txtTischeingabe.Text)  'Überprüfung ob Zweite Nachkommastelle schon existiert

                    If summe = 17 Then 'Nullen anhängen
                        Exit Sub
                    End If

                    For Arrayverlauf = 1 To summe 'Neue Zahl just in die Textbox übergeben
                        Zeichen = Mid(txtTischeingabe.Text, Arrayverlauf, 1)
                        If Zeichen = "," Then
                            i = CLng(txtTischeingabe.Text.Substring(0, Arrayverlauf - 1))
                            Exit For
                        End If
                    Next

                    If ZweiteNachkommastelle = False Then
                        ZweiteNachkommastelle = True
                        txtTischeingabe.Text = "" & i & "" & "," & "" & Wert & "" & "00"
                        txtTischeingabe.SelectAll()
                    Else

                    End If

                End If
                Exit Sub

            Else

                ' The decimal handling works as above: "12,00" plus 5 gives "12,50", and a further
                ' 7 gives "12,57" and sets the lock.
                If ErsteNachkommastelle Then                'wenn erste Nachkommazahl erreicht

                    summe = Len(txtTischeingabe.Text)  'Überprüfung ob Zweite Nachkommastelle schon existiert

                    If summe = 17 Then 'Nullen anhängen
                        If Not ZweiteNachkommastelle Then
                        Else
                            If Nummerneingabe_sperren = False Then
                            Else
                                Exit Sub
                            End If
                        End If
                    End If

                    For Arrayverlauf = 1 To summe 'Neue Zahl just in die Textbox übergeben
                        Zeichen = Mid(txtTischeingabe.Text, Arrayverlauf, 1)
                        If Zeichen = "," Then
                            i = CLng(txtTischeingabe.Text.Substring(0, Arrayverlauf - 1))
                            Exit For
                        End If
                    Next

                    If ZweiteNachkommastelle = False Then
                        ZweiteNachkommastelle = True
                        txtTischeingabe.Text = "" & i & "" & "," & "" & Wert & "" & "0"
                        txtTischeingabe.SelectAll()
                        Exit Sub 'vorerst mit allen Nullen auffüllen
                    Else 'dritte Nachkommastelle eingabe sperren
                        textOhneLetzteStelle = Mid(txtTischeingabe.Text, 1, summe - 1)
                        txtTischeingabe.Text = "" & textOhneLetzteStelle & "" & "" & Wert & ""
                        txtTischeingabe.SelectAll()
                        Nummerneingabe_sperren = True
                        Exit Sub
                    End If

                Else

                    ' Here the limit is the whole text read with CLng, which must be below
                    ' 1000000000000000, and the length check below uses 18 instead of 17.
                    If CLng(txtTischeingabe.Text) >= 1000000000000000 Then
                        Exit Sub
                    End If

                    summe = Len(txtTischeingabe.Text) 'größe des Textes überprüfen

                    If summe = 18 Then
                        Exit Sub
                    Else
                        For Arrayverlauf = 1 To summe 'Inhalt vor Komma in i speichern
                            Zeichen = Mid(txtTischeingabe.Text, Arrayverlauf, 1)
                            If Zeichen = "," Then
                                i = CLng(txtTischeingabe.Text.Substring(0, Arrayverlauf - 1))
                                Exit For
                            End If
                        Next
                    End If

                    ' "0,00" plus 7 gives "7,00", and "12,00" plus 3 gives "123,00" preceded by a
                    ' space.
                    If i = 0 Then 'Neue Zahl just in die Textbox übergeben
                        txtTischeingabe.Text = "" & "" & "" & Wert & "" & ",00"
                        txtTischeingabe.SelectAll()
                    Else
                        txtTischeingabe.Text = "" & " " & "" & i & "" & "" & Wert & "" & ",00"
                        txtTischeingabe.SelectAll()
                    End If

                    Exit Sub
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs only while waiter locks are in use and the plan has not been edited. Each such tick
    ''' reloads the occupied tables and compares their row count with the count saved on the
    ''' previous tick. If the count differs, or the saved value equals 99999, it rebuilds the room
    ''' buttons and reopens whichever view applies.
    ''' </summary>
    Private Sub timerBelegteTische_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerBelegteTische.Tick 'Timer zum einlesen der Kellnerschlösser
        If mitKellnerschloss And (Not Tischplan_geaendert) Then

            BelegteTische_einlesen()
            BelegteTischeoriginal_einlesen()

            ' For example, 4 rows last tick and 5 now means a rebuild, and 5 rows in both ticks
            ' means none.
            If (vglbelegteTischeDT <> belegteTischeDT.Rows.Count) Or (vglbelegteTischeDT = 99999) Then 'Bei veränderten Schlössern 
                ErstelleAlleButtonsZimmerNeu()
                TischButtonsEinstellen()
                ' The buttons made take their tables out of alBelegte_Tische: the rest are the pseudo tables.
                Pseudotische_auslesen()
                ' If a room was active and the form was not started with rooms, that room is
                ' reopened through its own MouseDown handler using the saved button.
                If vglZimmeraktiv And Not mitZimmergestartet Then
                    ZimmerRaum_Mousedown(vglButtonZimmer, Nothing)
                End If
                If Zimmer_grafisch_aufgebaut And mitZimmergestartet And (Not Stammgast_grafisch_aufgebaut) Then
                    btnZiffernblock.Text = "Zimmer" 'Zimmerplan aufbauen
                    belegteTische_Mousedown(sender, Nothing) 'Zimmerplan aufbauen
                Else
                    ' This applies when the form starts with occupied tables or the button shows
                    ' translation text 1058. The code reloads the tables, clears the panels,
                    ' refocuses, and sets the button to translation text 1039 before reopening the
                    ' occupied-table view.
                    If MitBelegteTischeStarten Or btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1058).Trim Then
                        BelegteTische_einlesen()
                        Panel_loeschen(True)
                        belegteTisch_fokusieren(False)
                        BelegteTische_einlesen()
                        btnZiffernblock.Text = clsTransTischplan.clsTrans.TransText(1039) 'Zeile vorher kann schon richtige Stelle sein!!
                        'Kellner-Timer
                        belegteTische_Mousedown(sender, Nothing)
                    End If
                End If
            End If
            ' The count is saved on every qualifying tick, so the next tick compares against this
            ' one.
            vglbelegteTischeDT = belegteTischeDT.Rows.Count
        End If

    End Sub

    Private Sub frmTischplan_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' The timer is stopped first so that no tick runs while the form is closing.
        timerBelegteTische.Enabled = False 'Bei beenden, kein timer mehr zum einlesen
        Me.Dispose()
    End Sub

    Private Sub btnBonst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBonst.Click
    End Sub

    ''' <summary>
    ''' Opens frmName modally. OK with a name stores it and sets bnTischnameInsert. OK with an empty
    ''' name stores the marker "Delete" and clears the flag. Cancel sets TischName to an empty
    ''' string and leaves the flag unchanged.
    ''' </summary>
    Private Sub btnName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnName.Click
        Try

            fName = New frmName
            If fName.ShowDialog = DialogResult.OK Then
                If fName.TischName.Length > 0 Then
                    TischName = fName.TischName
                    bnTischnameInsert = True
                Else
                    TischName = "Delete"
                    bnTischnameInsert = False
                End If

            Else
                TischName = String.Empty
            End If

        Catch ex As Exception
            ' The message is only copied into a local, so any exception ends the method silently
            ' with whatever had already been assigned.
            Dim bb As String = ex.Message
        End Try

    End Sub

End Class
