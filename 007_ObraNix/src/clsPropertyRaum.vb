Option Explicit On
Public Class clsPropertyRaum

    ''' <summary>
    ''' Returns and replaces the windowFont field itself, so an edit in the property grid swaps the
    ''' font object held by this instance; the grid first shows the font the constructor built.
    ''' </summary>
    <System.ComponentModel.Category("Einstellungen"), _
    System.ComponentModel.Description("Schriftart"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public Property Schriftart() As Font
        Get
            Return windowFont
        End Get
        Set(ByVal Value As Font)
            windowFont = Value
        End Set
    End Property

#Region "Init"
    ''' <summary>
    ''' Placeholder Arial 8 font that exists only until the constructor disposes it and builds the
    ''' requested font.
    ''' </summary>
    Protected windowFont As Font = New Font("Arial", 8, FontStyle.Regular)

    ''' <summary>
    ''' rColor1 and rColor2 are ARGB integers, e.g. &amp;HFF0000FF (-16776961) gives opaque blue.
    ''' randerStelle becomes both the current and the original position, and hoechsteRaumnr becomes
    ''' the upper bound that the Position setter checks.
    ''' </summary>
    Sub New(ByVal rBezeichnung As String, ByVal rColor1 As Int32, ByVal rColor2 As Int32, ByVal rIndex As Integer, ByVal rSchriftart As String, ByVal rSchriftgroesse As Single, ByVal randerStelle As String, ByVal hoechsteRaumnr As Integer)
        raum_Bezeichnung = rBezeichnung
        BackColor = Color.FromArgb(rColor1)
        ForeColor = Color.FromArgb(rColor2)
        raumIndex = rIndex
        raumanderStelle = randerStelle
        ' This copy gives the Position setter a value to fall back to whenever it rejects input.
        OriginalPosition = randerStelle
        HoechsteRaumnumer = hoechsteRaumnr
        ' The initializer's font is disposed before the field is overwritten, so only the
        ' requested font stays held.
        windowFont.Dispose()
        windowFont = New Font("" & rSchriftart & "", rSchriftgroesse, FontStyle.Regular)

    End Sub

#End Region

    Protected raum_Bezeichnung As String
    Protected raumIndex As Integer
    Protected raumanderStelle As String
    Protected Original_Position As String
    Protected Hoechste_Raumnummer As Integer

    <System.ComponentModel.Category("Daten"), _
    System.ComponentModel.Description("Raumbezeichnung"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public Property RaumBezeichnung() As String
        Get
            Return raum_Bezeichnung
        End Get
        Set(ByVal Value As String)
            raum_Bezeichnung = Value
        End Set
    End Property

    Protected back_Color As Color
    Protected fore_Color As Color

#Region "Geerbte Eigenschaften"


    <System.ComponentModel.Category("Einstellungen"), _
    System.ComponentModel.Description("BackColor des Buttons"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public Property BackColor() As Color
        Get
            Return back_Color
        End Get
        Set(ByVal Value As Color)
            back_Color = Value
        End Set
    End Property

    <System.ComponentModel.Category("Einstellungen"), _
    System.ComponentModel.Description("ForeColor des Buttons"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public Property ForeColor() As Color
        Get
            Return fore_Color
        End Get
        Set(ByVal Value As Color)
            fore_Color = Value
        End Set
    End Property

#End Region

#Region "Spezifische Properties"


    ''' <summary>
    ''' The setter normalises the text, then accepts it only if it is a whole number from 1 to
    ''' HoechsteRaumnumer. Every rejection shows a modal message that blocks until closed, then
    ''' resets the value to OriginalPosition.
    ''' </summary>
    <System.ComponentModel.Category("Einstellungen"), _
    System.ComponentModel.Description("Position des Raumbuttons"), _
    System.ComponentModel.DefaultValue("unknown")> _
 Public Property Position() As String

        Get
            Return raumanderStelle
        End Get
        Set(ByVal Value As String)

            ' Leading zeros are stripped one per pass, with at most Length passes: "007" becomes
            ' "7", while "0" or "000" becomes empty, which IsNumeric then rejects as an input
            ' error. A Nothing value throws at Value.Length before any check.
            Dim i As Integer = 0
            Dim laenge As Integer = Value.Length
            For i = 1 To laenge
                If Value.StartsWith("0") Then
                    Value = Value.Remove(0, 1)
                Else
                    Exit For
                End If

            Next
            ' In Swiss mode commas are turned into dots first, so "3,5" becomes "3.5" and is later
            ' refused by the dot check as a fraction.
            If frmTischplanPVSW.Tischplan.Kultur_Schweiz = True Then
                Value = Value.Replace(",", ".")
            End If

            If IsNumeric(Value) Then
                ' Both branches run the same three checks in the same order (below 1, fraction,
                ' above the limit) and differ only in which decimal separator they look for.
                If frmTischplanPVSW.Tischplan.Kultur_Schweiz = True Then
                    ' A value below 1, such as "-2", resets the position and leaves the setter at
                    ' once through Exit Property.
                    If CDbl(Value) < 1 Then
                        Dim frmM As New frmMessagebox("Raumposition darf nicht kleiner als 1 sein!", "Tischplan", frmMessagebox.MessageType.Information, frmMessagebox.MessageButtons.OK)
                        frmM.ShowDialog()
                        frmM.Dispose()
                        raumanderStelle = OriginalPosition
                        Exit Property
                    End If

                    ' No dot means a whole number: with HoechsteRaumnumer 10, "10" is stored as
                    ' "10" but "11" is refused. Any dot counts as a fraction, so "5.0" is refused
                    ' too.
                    If Value.IndexOf(".", 0) = -1 Then
                        If CDbl(Value) <= HoechsteRaumnumer Then
                            raumanderStelle = Value
                        Else
                            Dim frmM As New frmMessagebox("Es sind nur " & HoechsteRaumnumer & " Räume angelegt", "Tischplan", frmMessagebox.MessageType.Information, frmMessagebox.MessageButtons.OK)
                            frmM.ShowDialog()
                            frmM.Dispose()
                            raumanderStelle = OriginalPosition
                        End If

                    Else
                        Dim frmM As New frmMessagebox("Bitte keine Kommazahlen verwenden!", "Tischplan", frmMessagebox.MessageType.Information, frmMessagebox.MessageButtons.OK)
                        frmM.ShowDialog()
                        frmM.Dispose()
                        raumanderStelle = OriginalPosition
                    End If
                Else
                    ' Outside Swiss mode dots are turned into commas, so either separator ends up
                    ' as a comma and is caught by the comma check below.
                    Value = Value.Replace(".", ",")
                    If CDbl(Value) < 1 Then
                        Dim frmM As New frmMessagebox("Raumposition darf nicht kleiner als 1 sein!", "Tischplan", frmMessagebox.MessageType.Information, frmMessagebox.MessageButtons.OK)
                        frmM.ShowDialog()
                        frmM.Dispose()
                        raumanderStelle = OriginalPosition
                        Exit Property
                    End If

                    If Value.IndexOf(",", 0) = -1 Then
                        If CDbl(Value) <= HoechsteRaumnumer Then
                            raumanderStelle = Value
                        Else
                            Dim frmM As New frmMessagebox("Es sind nur " & HoechsteRaumnumer & " Räume angelegt", "Tischplan", frmMessagebox.MessageType.Information, frmMessagebox.MessageButtons.OK)
                            frmM.ShowDialog()
                            frmM.Dispose()
                            raumanderStelle = OriginalPosition
                        End If

                    Else
                        Dim frmM As New frmMessagebox("Bitte keine Kommazahlen verwenden!", "Tischplan", frmMessagebox.MessageType.Information, frmMessagebox.MessageButtons.OK)
                        frmM.ShowDialog()
                        frmM.Dispose()
                        raumanderStelle = OriginalPosition
                    End If
                End If
            Else
                ' Reached for any text that IsNumeric refuses, including letters and the empty
                ' string left after stripping zeros.
                Dim frmM As New frmMessagebox("Es ist ein Eingabefehler aufgetreten - bitte überprüfen sie den entsprechenden Wert!", "Tischplan", frmMessagebox.MessageType.Information, frmMessagebox.MessageButtons.OK)
                frmM.ShowDialog()
                frmM.Dispose()
                ' In this class OriginalPosition is set only by the constructor and by its own
                ' setter, so a rejection can also undo an earlier accepted position.
                raumanderStelle = OriginalPosition
            End If


        End Set
    End Property


    ''' <summary>
    ''' Hidden from the property grid; this is the fallback value that the Position setter restores.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property OriginalPosition() As String
        Get
            Return Original_Position
        End Get
        Set(ByVal Value As String)
            Original_Position = Value
        End Set
    End Property

    ''' <summary>
    ''' Hidden, inclusive upper bound for Position; the rejection message quotes it as the number of
    ''' rooms.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
        Public Property HoechsteRaumnumer() As Integer
        Get
            Return Hoechste_Raumnummer
        End Get
        Set(ByVal Value As Integer)
            Hoechste_Raumnummer = Value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the grid; holds the rIndex passed to the constructor.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property Raum_index() As Integer
        Get
            Return raumIndex
        End Get
        Set(ByVal Value As Integer)
            raumIndex = Value
        End Set
    End Property
#End Region

End Class
