Imports System.ComponentModel

''' <summary>
''' Property-grid object for a room button. Only Position is validated, and a rejected entry reverts
''' to OriginalPosition.
''' </summary>
Public Class clsPropertyRaum
    ''' <summary>
    ''' The Arial 8 default only lives until the constructor runs, which disposes it and builds the
    ''' font from the passed name and size instead.
    ''' </summary>
    Protected windowFont As Font = New Font("Arial", 8, FontStyle.Regular)
    Protected back_Color As Color
    Protected fore_Color As Color
    Protected raum_Bezeichnung As String
    Protected raumIndex As Integer
    Protected raumanderStelle As String
    ''' <summary>
    ''' This is the restore value. Every rejected Position entry writes it back into
    ''' raumanderStelle, rather than keeping the last accepted entry.
    ''' </summary>
    Protected Original_Position As String
    ''' <summary>
    ''' Position compares against this upper bound, and the bound itself is allowed.
    ''' </summary>
    Protected Hoechste_Raumnummer As Integer

    ''' <summary>
    ''' rColor1 becomes the back colour and rColor2 the fore colour. randerStelle is both the
    ''' current position and the restore point.
    ''' </summary>
    Public Sub New(ByVal rBezeichnung As String, ByVal rColor1 As Integer, ByVal rColor2 As Integer, ByVal rIndex As Integer, ByVal rSchriftart As String, ByVal rSchriftgroesse As Single, ByVal randerStelle As String, ByVal hoechsteRaumnr As Integer)
        'Eigenschaften der Komp.
        Me.raum_Bezeichnung = rBezeichnung
        ' Color.FromArgb with a single Integer reads it as a packed ARGB value, so alpha comes
        ' from the top byte. A value produced by Color.ToArgb gives back the same colour.
        Me.BackColor = Color.FromArgb(rColor1)
        Me.ForeColor = Color.FromArgb(rColor2)
        Me.raumIndex = rIndex
        Me.raumanderStelle = randerStelle
        ' Within this class OriginalPosition is only assigned here. After one accepted change, a
        ' later rejected entry therefore reverts to the constructor's position, not to the last
        ' accepted one.
        Me.OriginalPosition = randerStelle
        Me.HoechsteRaumnumer = hoechsteRaumnr
        Me.windowFont.Dispose()
        ' Wrapping the name in empty strings leaves it unchanged. The style is fixed to Regular
        ' because only a name and a size are passed in.
        Me.windowFont = New Font("" & rSchriftart & "", rSchriftgroesse, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Category groups this entry in the property grid. Browsable(False) on the later properties
    ''' keeps those out of the grid entirely.
    ''' </summary>
    <Category("Daten"), Description("Raumbezeichnung"), DefaultValue("unknown")> Public Property RaumBezeichnung() As String
        Get
            Return raum_Bezeichnung
        End Get
        Set(ByVal Neue_Raum_Bezeichnung As String)
            raum_Bezeichnung = Neue_Raum_Bezeichnung
        End Set
    End Property

    <Category("Einstellungen"), Description("Schriftart"), DefaultValue("unknown")> Public Property Schriftart() As Font
        Get
            ' The getter returns the held Font instance itself, and the setter stores whatever
            ' instance it is given.
            Return windowFont
        End Get
        Set(ByVal NeueSchriftart As Font)
            windowFont = NeueSchriftart
        End Set
    End Property

    <Category("Einstellungen"), Description("BackColor des Buttons"), DefaultValue("unknown")> Public Property BackColor() As Color
        Get
            Return Me.back_Color
        End Get
        Set(ByVal Value As Color)
            Me.back_Color = Value
        End Set
    End Property

    <Category("Einstellungen"), Description("ForeColor des Buttons"), DefaultValue("unknown")> Public Property ForeColor() As Color
        Get
            Return Me.fore_Color
        End Get
        Set(ByVal Value As Color)
            Me.fore_Color = Value
        End Set
    End Property

    <Category("Einstellungen"), Description("Position des Raumbuttons"), DefaultValue("unknown")> Public Property Position() As String
        Get
            Return raumanderStelle
        End Get
        Set(ByVal NeuePosition As String)
            ' Leading zeros are removed first, so "0" becomes empty and ends in the generic
            ' input-error message.
            Dim Laenge As Integer = NeuePosition.Length
            ' The loop bound is the original length, so every character can be stripped. "0042"
            ' loses two zeros and stops at "4", while "000" ends as an empty string.
            For i As Integer = 1 To Laenge
                If NeuePosition.StartsWith("0") Then
                    NeuePosition = NeuePosition.Remove(0, 1)
                Else
                    Exit For
                End If
            Next
            ' Swiss mode normalises a comma to a point, so either separator is caught by the check
            ' below.
            If frmTischplan.Tischplan.Kultur_Schweiz = True Then NeuePosition = NeuePosition.Replace(",", ".")
            ' IsNumeric also accepts a leading sign. "-3" therefore reaches the range check and
            ' gets the "kleiner als 1" message.
            If IsNumeric(NeuePosition) = True Then
                If frmTischplan.Tischplan.Kultur_Schweiz = True Then
                    ' The lower-bound check runs before the separator check. With a point as the
                    ' decimal separator, "0.5" (trimmed to ".5") is refused as below 1, not as a
                    ' decimal number.
                    If CDbl(NeuePosition) < 1 Then
                        Dim fm As New frmMessagebox("Raumposition darf nicht kleiner als 1 sein!", "Tischplan", 4, 1)
                        fm.ShowDialog()
                        fm.Dispose()
                        raumanderStelle = OriginalPosition
                        ' Exit Property ends the setter here. The other branches reach the end of
                        ' the setter anyway, so the outcome is the same.
                        Exit Property
                    ElseIf (NeuePosition.IndexOf(".", 0) = -1) Then
                        ' The valid range is 1 to HoechsteRaumnumer inclusive. With 4 rooms, "4"
                        ' passes and "5" shows "Es sind nur 4 Räume angelegt".
                        If CDbl(NeuePosition) <= HoechsteRaumnumer Then
                            ' The stored text is the trimmed form, so typing "03" keeps "3".
                            raumanderStelle = NeuePosition
                        Else
                            ' The count shown in the message is the same bound the comparison just
                            ' used.
                            Dim m As New frmMessagebox("Es sind nur " & HoechsteRaumnumer & " Räume angelegt", "Tischplan", 4, 1)
                            m.ShowDialog()
                            m.Dispose()
                            raumanderStelle = OriginalPosition
                        End If
                    Else
                        ' Positions must be whole numbers. Any separator is refused with a
                        ' message.
                        Dim fm As New frmMessagebox("Bitte keine Kommazahlen verwenden!", "Tischplan", 4, 1)
                        fm.ShowDialog()
                        fm.Dispose()
                        raumanderStelle = OriginalPosition
                    End If
                Else
                    ' Other regions normalise a point to a comma before the same checks.
                    NeuePosition = NeuePosition.Replace(".", ",")
                    If CDbl(NeuePosition) < 1 Then
                        Dim fm As New frmMessagebox("Raumposition darf nicht kleiner als 1 sein!", "Tischplan", 4, 1)
                        fm.ShowDialog()
                        fm.Dispose()
                        raumanderStelle = OriginalPosition
                        Exit Property
                    ElseIf (NeuePosition.IndexOf(",", 0) = -1) Then
                        If CDbl(NeuePosition) <= HoechsteRaumnumer Then
                            raumanderStelle = NeuePosition
                        Else
                            Dim m As New frmMessagebox("Es sind nur " & HoechsteRaumnumer & " Räume angelegt", "Tischplan", 4, 1)
                            m.ShowDialog()
                            m.Dispose()
                            raumanderStelle = OriginalPosition
                        End If
                    Else
                        Dim fm As New frmMessagebox("Bitte keine Kommazahlen verwenden!", "Tischplan", 4, 1)
                        fm.ShowDialog()
                        fm.Dispose()
                        raumanderStelle = OriginalPosition
                    End If
                End If
            Else
                ' This branch is reached for any text IsNumeric refuses. That includes the empty
                ' string left after stripping "0" or "000", and entries such as "A1".
                Dim fm As New frmMessagebox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", "Tischplan", 4, 1)
                fm.ShowDialog()
                fm.Dispose()
                raumanderStelle = OriginalPosition
            End If
        End Set
    End Property

    ''' <summary>
    ''' It is hidden from the grid because it only serves as the restore point for Position.
    ''' </summary>
    <Browsable(False)> Public Property OriginalPosition() As String
        Get
            Return Original_Position
        End Get
        Set(ByVal NeueOriginalPosition As String)
            Original_Position = NeueOriginalPosition
        End Set
    End Property

    ''' <summary>
    ''' Upper bound for Position. It is set once by the constructor and hidden from the grid.
    ''' </summary>
    <Browsable(False)> Public Property HoechsteRaumnumer() As Integer
        Get
            Return Hoechste_Raumnummer
        End Get
        Set(ByVal NeueHoechsteRaumnummer As Integer)
            Hoechste_Raumnummer = NeueHoechsteRaumnummer
        End Set
    End Property

    ''' <summary>
    ''' It is hidden from the grid. It keeps the index passed to the constructor and plays no part
    ''' in validating Position.
    ''' </summary>
    <Browsable(False)> Public Property Raum_index() As Integer
        Get
            Return raumIndex
        End Get
        Set(ByVal NeuerRaumIndex As Integer)
            raumIndex = NeuerRaumIndex
        End Set
    End Property
End Class
