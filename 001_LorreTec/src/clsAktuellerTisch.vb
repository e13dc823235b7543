' Holds two shared values, Aktuelle_Tischnummer and Aktueller_Splittisch, that any code may read
' or overwrite.
Option Strict Off
Option Explicit On
Public Class clsAktuellerTisch

    'Öffentliche Variablen.
    Public Shared Aktuelle_Tischnummer As String
    Public Shared Aktueller_Splittisch As Long

End Class
