' Holds a button's display settings for a property grid. The two colors, the fore color and the
' font can be edited, while width and height are fixed at construction and exposed read-only. The
' constructor unpacks ARGB integers into Color values and builds the font from a face name and
' size. No setter validates its input.
Imports System
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Drawing

''' <summary>
''' Makes Color1 the property a property grid selects first.
''' </summary>
<DefaultPropertyAttribute("Color1")> _
Public Class clsPropertyZuordnung

    'privater Datenbereich der Klassenmerkmale
    Protected bWidth As Integer
    Protected bHeight As Integer
    Protected bColor1, bColor2 As Color
    Protected bTag As String
    Protected windowFont As Font = New Font("Arial", 8.0!, FontStyle.Regular)
    Protected fore_Color As Color


    Protected PTag As String


    'Konstruktor der Klasse
    Public Sub New(ByVal pWidth As Integer, _
                    ByVal pHeight As Integer, _
                    ByVal pColor1 As Integer, _
                    ByVal pColor2 As Integer, _
                    ByVal opTag As String, _
                    ByVal fColor As Integer, _
                    ByVal fSchriftart As String, _
                    ByVal fSchriftgroesse As Single)

        'Re-Initialisierung der Merkmale
        bWidth = pWidth
        ' Width and height stay integers, taken unchanged, and have no setters, so only the
        ' constructor fixes them.
        bHeight = pHeight
        bColor1 = Color.FromArgb(CType(pColor1, Integer))
        bColor2 = Color.FromArgb(CType(pColor2, Integer))
        ' Set through the ForeColor property, which stores the color as given.
        ForeColor = Color.FromArgb(CType(fColor, Integer))
        bTag = opTag
        ' Replaces the default Arial 8 font with the requested face and size in regular style.
        windowFont = New Font("" & fSchriftart & "", fSchriftgroesse, FontStyle.Regular)

    End Sub

    'Get- und Set-Funktionen der Klassenmerkmale
    <CategoryAttribute("03 Groesse"), _
    DefaultValue("unknown"), _
        Description("Breite des Buttons")> ReadOnly Property Breite() As Integer
        Get
            Return bWidth
        End Get
    End Property

    <CategoryAttribute("03 Groesse"), _
    DefaultValue("unknown"), _
        Description("Höhe des Buttons")> ReadOnly Property Hoehe() As Integer
        Get
            Return bHeight
        End Get
    End Property

    ''' <summary>
    ''' The numeric prefixes make an alphabetical category sort show appearance, settings and size
    ''' in that order.
    ''' </summary>
    <CategoryAttribute("01 Aussehen"), _
    DefaultValue("unknown"), _
    Description("1.Farbe des Buttons")> Public Property Color1() As Color
        Get
            Return bColor1
        End Get

        Set(ByVal Value As Color)
            bColor1 = Value
        End Set
    End Property
    <CategoryAttribute("01 Aussehen"), _
    DefaultValue("unknown"), _
        Description("2.Farbe des Buttons")> Public Property Color2() As Color
        Get
            Return bColor2
        End Get

        Set(ByVal Value As Color)
            bColor2 = Value
        End Set
    End Property


    ''' <summary>
    ''' Hidden from the property grid by Browsable(False).
    ''' </summary>
    <Browsable(False)> Public Property Tag() As String
        Get
            Return bTag
        End Get

        Set(ByVal Value As String)
            bTag = Value
        End Set
    End Property

    <CategoryAttribute("02 Einstellungen"), _
     DefaultValue("unknown"), _
     Description("ForeColor des Buttons")> Public Overloads Property ForeColor() As Color
        Get
            Return fore_Color
        End Get
        Set(ByVal Value As Color)
            fore_Color = Value
        End Set
    End Property
    <CategoryAttribute("02 Einstellungen"), _
         DefaultValue("unknown"), _
         Description("Schriftart")> Public Overloads Property Schriftart() As Font
        Get
            Return windowFont
        End Get
        Set(ByVal Value As Font)
            windowFont = Value
        End Set
    End Property

End Class
