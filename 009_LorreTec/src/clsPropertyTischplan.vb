' Holds the plan's background color as an editable property; the constructor turns an ARGB integer
' into a Color and stores it through the BackColor setter.
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.ComponentModel

Public Class clsPropertyTischplan
    'privater Datenbereich der Klassenmerkmale
    Protected back_Color As Color
    'Konstruktor der Klasse

    Public Sub New(ByVal rColor1 As Integer)

        'Re-Initialisierung der Merkmale
        BackColor = Color.FromArgb(CType(rColor1, Integer))

    End Sub


    <CategoryAttribute("Einstellungen"), _
    DefaultValue("unknown"), _
        Description("BackColor des Buttons")> Public Overloads Property BackColor() As Color
        Get
            Return back_Color
        End Get
        Set(ByVal Value As Color)
            back_Color = Value
        End Set
    End Property


End Class
