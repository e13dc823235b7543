''' <summary>
''' Shared fields, common to all callers, holding rotation angles (starting at zero) and a button
''' name.
''' </summary>
Public Class clsRotieren
    Public Shared rotWinkel As Integer = 0
    Public Shared ErsterWert As Integer = 0
    Public Shared aktRotWinkel As Integer = 0
    Public Shared zuRotWinkel As Integer = 0
    Public Shared aktRotButton As String = "Button"
End Class
