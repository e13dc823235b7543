''' <summary>
''' Shared rotation angle values and the name of the currently rotated button, one copy for all
''' code.
''' </summary>
Public Class clsRotieren
    Public Shared rotWinkel As Integer = 0
    Public Shared ErsterWert As Integer = 0
    Public Shared aktRotWinkel As Integer = 0
    Public Shared zuRotWinkel As Integer = 0
    Public Shared aktRotButton As String = "Button"
End Class
