' Holds one shared ArrayList of rotated buttons; it stays Nothing until assigned.
Imports System.collections
Public Class clsRotierteButtons
    Public Shared Rotierte_Buttons As ArrayList
End Class
