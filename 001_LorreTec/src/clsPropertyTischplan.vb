' Holds one background colour for editing: the constructor unpacks an ARGB integer with
' Color.FromArgb, and BackColor reads or writes it unchecked.
Imports System.ComponentModel

Public Class clsPropertyTischplan
    Protected back_Color As Color

    Public Sub New(ByVal rColor1 As Integer)
        'Eigenschaften der Komp.
        Me.BackColor = Color.FromArgb(rColor1)

    End Sub
    <Category("Einstellungen"), Description("BackColor des Buttons"), DefaultValue("unknown")> Public Property BackColor() As Color
        Get
            Return Me.back_Color
        End Get
        Set(ByVal Value As Color)
            Me.back_Color = Value
        End Set
    End Property
End Class
