' Plain instance holder for a Double tinr and strings tina and tibed2.
Option Strict Off
Option Explicit On
Public Class clsTischDaten

    'Öffentliche Variablen.
    Public tinr As Double
    Public tina As String
    Public tibed2 As String

End Class
