' Shared directory path that clsDatei joins with its TPG0001.bew file name.
Option Strict Off
Option Explicit On
Public Class clsKassenverzeichnis

    Public Shared aktKassenverzeichnis As String

End Class
