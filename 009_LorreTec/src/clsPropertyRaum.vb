Imports System
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' Property-grid object for one room button. A rejected Position falls back to OriginalPosition,
''' which the constructor sets to the starting position.
''' </summary>
Public Class clsPropertyRaum
    'privater Datenbereich der Klassenmerkmale
    Protected windowFont As Font = New Font("Arial", 8.0!, FontStyle.Regular)
    ''' <summary>
    ''' Backing fields for the properties below; the constructor fills every one of them except
    ''' Hoechste_Raumnummer's and Original_Position's siblings, which it sets through their
    ''' properties.
    ''' </summary>
    Protected back_Color As Color
    Protected fore_Color As Color
    Protected raum_Bezeichnung As String
    Protected raumIndex As Integer
    Protected raumanderStelle As String
    ''' <summary>
    ''' Every rejection path in the Position setter copies this value back into raumanderStelle, so
    ''' changing OriginalPosition after construction changes what a refused entry falls back to.
    ''' </summary>
    Protected Original_Position As String
    Protected Hoechste_Raumnummer As Integer

    'Konstruktor der Klasse

    Public Sub New(ByVal rBezeichnung As String, _
                    ByVal rColor1 As Integer, _
                    ByVal rColor2 As Integer, _
                    ByVal rIndex As Integer, _
                    ByVal rSchriftart As String, _
                    ByVal rSchriftgroesse As Single, _
                    ByVal randerStelle As String, _
                    ByVal hoechsteRaumnr As Integer)

        'Re-Initialisierung der Merkmale
        raum_Bezeichnung = rBezeichnung
        ' FromArgb with one Integer reads it as a packed 32-bit ARGB value with alpha in the high
        ' byte, so a value whose top byte is zero gives a fully transparent colour.
        BackColor = Color.FromArgb(CType(rColor1, Integer))
        ForeColor = Color.FromArgb(CType(rColor2, Integer))
        raumIndex = rIndex
        ' Written to the field rather than through Position, so the starting value skips the range
        ' and format checks and no message box opens during construction.
        raumanderStelle = randerStelle
        ' The starting position is kept as the fallback for rejected input.
        OriginalPosition = randerStelle
        ' Upper bound for Position; any higher position is refused.
        HoechsteRaumnumer = hoechsteRaumnr
        ' Replaces the Arial 8 default from the field initializer.
        windowFont = New Font("" & rSchriftart & "", rSchriftgroesse, FontStyle.Regular)

    End Sub

    'Get- und Set-Funktionen der Klassenmerkmale
    <CategoryAttribute("Daten"), _
    DefaultValue("unknown"), _
    Description("Raumbezeichnung")> Public Property RaumBezeichnung() As String
        Get
            Return raum_Bezeichnung
        End Get
        Set(ByVal Value As String)
            raum_Bezeichnung = Value
        End Set
    End Property
    ''' <summary>
    ''' Getter and setter share the windowFont reference, so the grid shows and replaces the same
    ''' Font object the constructor built.
    ''' </summary>
    <Description("Schriftart"), _
        CategoryAttribute("Einstellungen"), _
        DefaultValue("unknown")> Public Overloads Property Schriftart() As Font
        Get
            Return windowFont
        End Get
        Set(ByVal Value As Font)
            windowFont = Value
        End Set
    End Property

    ''' <summary>
    ''' The constructor assigns this from rColor1 on creation, so back_Color never keeps its default
    ''' Color.Empty.
    ''' </summary>
    <CategoryAttribute("Einstellungen"), _
    DefaultValue("unknown"), _
        Description("BackColor des Buttons")> Public Overloads Property BackColor() As Color
        Get
            Return back_Color
        End Get
        Set(ByVal Value As Color)
            back_Color = Value
        End Set
    End Property

    <CategoryAttribute("Einstellungen"), _
    DefaultValue("unknown"), _
        Description("ForeColor des Buttons")> Public Overloads Property ForeColor() As Color
        Get
            Return fore_Color
        End Get
        Set(ByVal Value As Color)
            fore_Color = Value
        End Set
    End Property

    ''' <summary>
    ''' Position is kept as text. When input is refused, the setter shows a modal frmMessagebox and
    ''' restores OriginalPosition, not the value held just before the edit.
    ''' </summary>
    <CategoryAttribute("Einstellungen"), _
    DefaultValue("unknown"), _
        Description("Position des Raumbuttons")> Public Property Position() As String
        Get
            Return raumanderStelle
        End Get

        Set(ByVal Value As String)

            ' Leading zeros are stripped, so "03" counts as "3". An all-zero entry becomes empty
            ' and fails IsNumeric.
            Dim laenge As Integer = Value.Length
            Dim i As Integer
            ' The loop runs at most the original length, so an entry such as "000" is emptied
            ' after three passes and the loop ends without indexing past the string.
            For i = 1 To laenge
                If Value.StartsWith("0") Then
                    Value = Value.Remove(0, 1)
                Else
                    Exit For
                End If
            Next i

            ' The separator is normalised to the culture, as in Tischnummer, so a decimal entry is
            ' caught below.
            If frmTischplan.Tischplan.Kultur_Schweiz Then
                ' Only the Swiss setting is normalised here; in the other branch the point is
                ' turned back into a comma after IsNumeric has passed.
                Value = Value.Replace(",", ".")
            End If

            If IsNumeric(Value) Then
                If frmTischplan.Tischplan.Kultur_Schweiz Then
                    ' Example: "0.5" loses its leading zero to ".5", parses as 0.5 and is refused
                    ' as below 1 before the decimal check runs. Negative numbers also stop here.
                    If CDbl(Value) < 1 Then
                        Dim msgPosition_nicht_kleiner_1 As New frmMessagebox("Raumposition darf nicht kleiner als 1 sein!", "Tischplan", 4, 1)
                        msgPosition_nicht_kleiner_1.ShowDialog()
                        msgPosition_nicht_kleiner_1.Dispose()
                        raumanderStelle = OriginalPosition
                        ' Leaving the property here skips the remaining checks, so the below-1
                        ' message is the only one shown.
                        Exit Property
                    End If
                    ' Überprüfen ob die Position existiert
                    If Value.IndexOf(".", 0) = -1 Then

                        ' Example: with HoechsteRaumnumer = 5, "5" is stored, while "6" shows "Es
                        ' sind nur 5 Räume angelegt" and reverts.
                        If CDbl(Value) <= HoechsteRaumnumer Then
                            ' The stored text is the stripped form, so an entry of "03" is kept as
                            ' "3".
                            raumanderStelle = Value
                        Else
                            Dim msgPosition_nicht_exist As New frmMessagebox("Es sind nur " & HoechsteRaumnumer & " Räume angelegt", "Tischplan", 4, 1)
                            msgPosition_nicht_exist.ShowDialog()
                            msgPosition_nicht_exist.Dispose()
                            raumanderStelle = OriginalPosition
                        End If
                    Else
                        ' Positions must be whole numbers, so any decimal entry is refused.
                        Dim msgPosition_ganze_zahl As New frmMessagebox("Bitte keine Kommazahlen verwenden!", "Tischplan", 4, 1)
                        msgPosition_ganze_zahl.ShowDialog()
                        msgPosition_ganze_zahl.Dispose()
                        raumanderStelle = OriginalPosition
                    End If
                Else
                    ' Points become commas so that the IndexOf(",") check below catches decimal
                    ' entries in this culture; for example, "2.5" becomes "2,5" and is refused as
                    ' not whole.
                    Value = Value.Replace(".", ",")
                    If CDbl(Value) < 1 Then
                        Dim msgPosition_nicht_kleiner_1 As New frmMessagebox("Raumposition darf nicht kleiner als 1 sein!", "Tischplan", 4, 1)
                        msgPosition_nicht_kleiner_1.ShowDialog()
                        msgPosition_nicht_kleiner_1.Dispose()
                        raumanderStelle = OriginalPosition
                        ' Same early exit as in the Swiss branch, so the range and decimal checks
                        ' never run for values below 1.
                        Exit Property
                    End If
                    ' Überprüfen ob die Position existiert
                    If Value.IndexOf(",", 0) = -1 Then
                        ' Same upper bound as the Swiss branch; the text is compared as a Double
                        ' against the integer limit.
                        If CDbl(Value) <= HoechsteRaumnumer Then
                            raumanderStelle = Value
                        Else
                            Dim msgPosition_nicht_exist As New frmMessagebox("Es sind nur " & HoechsteRaumnumer & " Räume angelegt", "Tischplan", 4, 1)
                            msgPosition_nicht_exist.ShowDialog()
                            msgPosition_nicht_exist.Dispose()
                            raumanderStelle = OriginalPosition
                        End If
                    Else
                        Dim msgPosition_ganze_zahl As New frmMessagebox("Bitte keine Kommazahlen verwenden!", "Tischplan", 4, 1)
                        msgPosition_ganze_zahl.ShowDialog()
                        msgPosition_ganze_zahl.Dispose()
                        raumanderStelle = OriginalPosition
                    End If
                End If


            Else
                ' Non-numeric input reverts to the original position.
                Dim msgTextEing2 As New frmMessagebox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", "Tischplan", 4, 1)
                msgTextEing2.ShowDialog()
                msgTextEing2.Dispose()
                ' Empty input, including an entry made only of zeros and stripped above, also ends
                ' here, since IsNumeric rejects it.
                raumanderStelle = OriginalPosition
            End If

        End Set
    End Property
    ''' <summary>
    ''' Hidden from the property grid so that users cannot edit the fallback; the constructor sets
    ''' it to the starting position.
    ''' </summary>
    <Browsable(False)> Public Property OriginalPosition() As String
        Get
            Return Original_Position
        End Get
        Set(ByVal Value As String)
            Original_Position = Value
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the grid; the constructor sets it from hoechsteRaumnr, and Position compares
    ''' each entry with it as the largest allowed room number.
    ''' </summary>
    <Browsable(False)> Public Property HoechsteRaumnumer() As Integer
        Get
            Return Hoechste_Raumnummer
        End Get
        Set(ByVal Value As Integer)
            Hoechste_Raumnummer = Value
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the grid and not used by any of the Position checks; it only carries the index
    ''' given to the constructor.
    ''' </summary>
    <Browsable(False)> Public Property Raum_index() As Integer
        Get
            Return raumIndex
        End Get

        Set(ByVal Value As Integer)
            raumIndex = Value
        End Set
    End Property
End Class
