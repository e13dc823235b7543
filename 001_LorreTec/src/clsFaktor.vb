' Two shared Double values, FaktorX and FaktorY, readable and writable from anywhere.
Option Strict Off
Option Explicit On
Public Class clsFaktor

    Public Shared FaktorX As Double
    Public Shared FaktorY As Double

End Class
