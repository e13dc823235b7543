' What the tests share: the Tischplan database of the SQL Server stand-in (TDSPORT, when set, names its
' port), a plan opened as the till opens it (the 34-argument constructor), clicks and mouse strokes as
' Windows Forms raises them, and the plan's own message boxes and dialogs, answered as a user would.
Imports System.Reflection
Imports System.ComponentModel

' One database, one till folder and one plan at a time (the plan keeps itself in a shared field).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Plan

    Public ReadOnly Server As String = "127.0.0.1" &
        If(Environment.GetEnvironmentVariable("TDSPORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("TDSPORT"))
    ''' <summary>The part's folder (001_LorreTec), found from the test assembly in tests/bin/Debug/net48.</summary>
    Public ReadOnly Teil As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Plan).Assembly.Location), "..", "..", "..", ".."))
    Public ReadOnly Kasse As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "kasse-tischplan")).FullName

    ''' <summary>Texts of the message boxes shown since the plan was opened.</summary>
    Public Meldungen As New List(Of String)
    ''' <summary>What to do with the next dialogs that are not message boxes (frmProperty, frmName, ...), in order.</summary>
    Public Antworten As New Queue(Of Action(Of Form))
    Private Dialoge As New List(Of Form)
    Private WithEvents Uhr As Timer

    Public Sub Sql(ParamArray befehle As String())
        Using con As New SqlConnection("Server=" & Server & ";DataBase=Tischplan;User ID=sa;Password=sa")
            con.Open()
            For Each befehl In befehle
                Using cmd As New SqlCommand(befehl, con)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Function Zeilen(abfrage As String) As List(Of Object())
        Dim liste As New List(Of Object())
        Using con As New SqlConnection("Server=" & Server & ";DataBase=Tischplan;User ID=sa;Password=sa")
            con.Open()
            Using r = New SqlCommand(abfrage, con).ExecuteReader()
                While r.Read()
                    Dim z(r.FieldCount - 1) As Object
                    r.GetValues(z)
                    liste.Add(z)
                End While
            End Using
        End Using
        Return liste
    End Function

    ''' <summary>
    ''' Room 1 "Saal" with the tables 11 and 12 (ButtonTag "Button 1" and "Button 2"), and what the test adds;
    ''' every other table of the database is empty.
    ''' </summary>
    Public Sub Anlegen(ParamArray dazu As String())
        Sql({"DELETE FROM Raum", "DELETE FROM Tischplan", "DELETE FROM Label", "DELETE FROM Bitmaps", "DELETE FROM TischZusammengelegt",
            "DELETE FROM BelegteTische", "DELETE FROM EingecheckteZimmer", "DELETE FROM Stammgaeste", "DELETE FROM Zimmerzuordnung",
            "DELETE FROM Tischgelb", "DELETE FROM Uebungskellner",
            "INSERT INTO Raum (RaumIndex, RaumNummer, RaumBezeichnung, RaumFarbe, RaumSchriftart, SchriftGroesse, SchriftFarbe) VALUES (1, 1, 'Saal', -32768, 'Arial', 8, -16777216)",
            Tisch(1, "11", 20, 20), Tisch(2, "12", 120, 20)}.Concat(dazu).ToArray())
        File.Delete(Path.Combine(Kasse, "TPG0001.bew"))
    End Sub

    Public Function TransText(nummer As Integer) As String
        Return clsTransTischplan.clsTrans.TransText(nummer)
    End Function

    Public Function Tisch(id As Integer, nummer As String, x As Integer, y As Integer, Optional raum As Integer = 1) As String
        Return "INSERT INTO Tischplan (ID, Bezeichnung, ButtonX, ButtonY, SizeW, SizeH, ButtonTag, TischFarbe, TischRund, TischFarbe2, TischButton, Raum, Schriftgroesse, Schriftfarbe, Schriftart, Sichtbar, Tischkomma, Winkel) VALUES (" &
            id & ", '" & nummer & "', " & x & ", " & y & ", 60, 40, 'Button " & id & "', -16744448, 0, -16744448, 1, " & raum & ", 9.75, -256, 'Arial', 1, 0, 0)"
    End Function

    ''' <summary>Opens the plan on what Anlegen made, as the till does, and shows it.</summary>
    Public Function Oeffnen(Optional zimmerAutomatisch As Boolean = False, Optional kellnerschloss As Boolean = False, Optional zimmerGrafisch As Boolean = False, Optional zimmerZuordnen As Boolean = False) As frmTischplan
        Meldungen.Clear()
        Antworten.Clear()
        Uhr = New Timer With {.Interval = 50, .Enabled = True}
        Dim p As New frmTischplan("Martina", "01", "01", True, True, True, False, True, 1, False, zimmerGrafisch, False, kellnerschloss, "", Kasse,
            zimmerZuordnen, False, True, False, zimmerAutomatisch, "", "", "", 99, False, False, 0, 0, 0, True, False, Server, "sa", "sa")
        p.Show()
        Application.DoEvents()
        Return p
    End Function

    ''' <summary>Closes the plan and every dialog it left behind.</summary>
    Public Sub Schliessen(p As frmTischplan)
        If Not p.IsDisposed Then p.Close()
        p.Dispose()
        Uhr.Dispose()
        For Each d In Dialoge
            d.Dispose()
        Next
        Dialoge.Clear()
    End Sub

    ' A modal dialog runs its own message loop, in which this timer answers it: a message box is noted and
    ' confirmed, any other dialog gets the next answer the test queued.
    Private Sub Uhr_Tick(sender As Object, e As EventArgs) Handles Uhr.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal OrElse Dialoge.Contains(f) Then Continue For
            Dialoge.Add(f)
            If TypeOf f Is frmMessagebox Then
                Meldungen.Add(K(f, "Label1").Text)
                CType(K(f, "btnJa"), Button).PerformClick()
            ElseIf Antworten.Count > 0 Then
                Try
                    Antworten.Dequeue()(f)
                Catch ex As Exception
                    Meldungen.Add("Antwort: " & ex.ToString())
                    f.Close()
                End Try
            Else
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>The answer to a frmProperty: its grid's properties set as the user sets them, then "Übernehmen".</summary>
    Public Function Eigenschaften(ParamArray werte As Object()) As Action(Of Form)
        Return Sub(f)
                   Dim obj = CType(K(f, "ppgButton"), PropertyGrid).SelectedObject
                   For i = 0 To werte.Length - 1 Step 2
                       TypeDescriptor.GetProperties(obj)(CStr(werte(i))).SetValue(obj, werte(i + 1))
                   Next
                   CType(K(f, "btnUebernehmen"), Button).PerformClick()
               End Sub
    End Function

    ' What a window manager does when a window comes to the front: it names it in the root window's
    ' _NET_ACTIVE_WINDOW, where Mono looks for the window that SendKeys types into.
    Private Declare Function XOpenDisplay Lib "libX11" (name As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11" (d As IntPtr) As IntPtr
    Private Declare Function XInternAtom Lib "libX11" (d As IntPtr, name As String, nurVorhandene As Boolean) As IntPtr
    Private Declare Function XChangeProperty Lib "libX11" (d As IntPtr, w As IntPtr, prop As IntPtr, typ As IntPtr, format As Integer, modus As Integer, ByRef daten As IntPtr, anzahl As Integer) As Integer
    Private Declare Function XCloseDisplay Lib "libX11" (d As IntPtr) As Integer

    Public Sub Aktivieren(f As Form)
        Dim d = XOpenDisplay(IntPtr.Zero)
        XChangeProperty(d, XDefaultRootWindow(d), XInternAtom(d, "_NET_ACTIVE_WINDOW", False), New IntPtr(33), 32, 0, f.Handle, 1)
        XCloseDisplay(d)
        f.Activate()
    End Sub

    Public Function Alle(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Alle(x)))
    End Function

    ''' <summary>The control of that name on the form, at any depth.</summary>
    Public Function K(c As Control, name As String) As Control
        Return Alle(c).First(Function(x) x.Name = name)
    End Function

    ''' <summary>The table (Button or OvalButton) showing that number (and a room or guest after a "/").</summary>
    Public Function TischButton(p As frmTischplan, nummer As String) As Control
        Return Alle(p).First(Function(x) x.Visible AndAlso (x.Text.Trim() = nummer OrElse x.Text.StartsWith(nummer & "/")) AndAlso x.Parent IsNot p)
    End Function

    ''' <summary>A click on the named button of the form, as the mouse gives it.</summary>
    Public Sub Klick(c As Control, name As String)
        Dim b As Object = K(c, name)
        Assert.True(b.Visible And b.Enabled, name & " can't be clicked")
        If TypeOf b Is CheckBox Then Maus(b, "OnClick", 0, 0) Else b.PerformClick() ' a CheckBox has no PerformClick
        Application.DoEvents()
    End Sub

    ''' <summary>Mouse button pressed at (x1, y1), dragged and let go at (x2, y2), in the control's coordinates.</summary>
    Public Sub Ziehen(c As Control, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
        Maus(c, "OnMouseDown", x1, y1)
        Maus(c, "OnMouseMove", x2, y2)
        Maus(c, "OnMouseUp", x2, y2)
        Application.DoEvents()
    End Sub

    ''' <summary>Lets the plan's own timers run for that many seconds.</summary>
    Public Sub Warten(sekunden As Double)
        Dim bis = Now.AddSeconds(sekunden)
        While Now < bis
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>A press and release on the control, as a tap gives it.</summary>
    Public Sub Tippen(c As Control, Optional x As Integer = 5, Optional y As Integer = 5)
        Maus(c, "OnMouseDown", x, y)
        If Not TypeOf c Is ButtonBase Then Maus(c, "OnClick", x, y) ' a button raises Click itself, on MouseUp
        Maus(c, "OnMouseUp", x, y)
        Application.DoEvents()
    End Sub

    Private Sub Maus(c As Control, ereignis As String, x As Integer, y As Integer)
        If c.IsDisposed Then Exit Sub
        Dim arg As Object = New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
        If ereignis = "OnClick" Then arg = EventArgs.Empty
        GetType(Control).GetMethod(ereignis, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {arg})
    End Sub

End Module
