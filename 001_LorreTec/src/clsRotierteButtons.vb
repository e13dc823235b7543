''' <summary>
''' One shared ArrayList field, which stays Nothing until a caller assigns it.
''' </summary>
Public Class clsRotierteButtons
    Public Shared Rotierte_Buttons As ArrayList
End Class
