''' <summary>
''' Holds one shared ArrayList, which is Nothing until assigned.
''' </summary>
Public Class clsRotierteButtons
    Public Shared Rotierte_Buttons As ArrayList
End Class
