' Holds the display properties of an assignment button for editing in a property browser. Two
' colours, a fore colour and a font are writable, while width and height are fixed at construction
' and exposed read-only. The constructor unpacks ARGB integers with Color.FromArgb and replaces
' the default Arial 8 font with the caller's family and size. None of the setters checks its
' input.
Imports System.ComponentModel

''' <summary>
''' Color1 is the property a property browser selects first; the Category prefixes "01 " to "03 "
''' set the group order.
''' </summary>
<DefaultProperty("Color1")> Public Class clsPropertyZuordnung
    Protected bWidth As Integer
    Protected bHeight As Integer
    Protected bColor1 As Color
    Protected bColor2 As Color
    Protected bTag As String
    Protected windowFont As Font = New Font("Arial", 8, FontStyle.Regular)
    Protected fore_Color As Color
    Protected PTag As String

    Public Sub New(ByVal pWidth As Integer, ByVal pHeight As Integer, ByVal pColor1 As Integer, ByVal pColor2 As Integer, ByVal opTag As String, ByVal fColor As Integer, ByVal fSchriftart As String, ByVal fSchriftgroesse As Single)
        'Eigenschaften der Komp.
        Me.bWidth = pWidth
        Me.bHeight = pHeight
        Me.bColor1 = Color.FromArgb(pColor1)
        Me.bColor2 = Color.FromArgb(pColor2)
        Me.ForeColor = Color.FromArgb(fColor)

        Me.bTag = opTag
        ' The Arial 8 font from the field initializer is disposed before the caller's font
        ' replaces it.
        Me.windowFont.Dispose()
        Me.windowFont = New Font("" & fSchriftart & "", fSchriftgroesse, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Read-only, so the size can be shown but not edited; a different size needs a new instance.
    ''' </summary>
    <Category("03 Groesse"), Description("Breite des Buttons"), DefaultValue("unknown")> Public ReadOnly Property Breite() As Integer
        Get
            Return bWidth
        End Get
    End Property

    <Category("03 Groesse"), Description("Höhe des Buttons"), DefaultValue("unknown")> Public ReadOnly Property Hoehe() As Integer
        Get
            Return bHeight
        End Get
    End Property

    <Category("01 Aussehen"), Description("1.Farbe des Buttons"), DefaultValue("unknown")> Public Property Color1() As Color
        Get
            Return bColor1
        End Get
        Set(ByVal NeueColor1 As Color)
            bColor1 = NeueColor1
        End Set
    End Property

    <Description("2.Farbe des Buttons"), DefaultValue("unknown"), Category("01 Aussehen")> Public Property Color2() As Color
        Get
            Return bColor2
        End Get
        Set(ByVal NeueColor2 As Color)
            bColor2 = NeueColor2
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) keeps Tag out of property browsers while code can still read and write it.
    ''' </summary>
    <Browsable(False)> Public Property Tag() As String
        Get
            Return bTag
        End Get
        Set(ByVal NeuerTag As String)
            bTag = NeuerTag
        End Set
    End Property

    <Category("02 Einstellungen"), Description("ForeColor des Buttons"), DefaultValue("unknown")> Public Property ForeColor() As Color
        Get
            Return Me.fore_Color
        End Get
        Set(ByVal Value As Color)
            Me.fore_Color = Value
        End Set
    End Property


    <Category("02 Einstellungen"), Description("Schriftart"), DefaultValue("unknown")> Public Property Schriftart() As Font
        Get
            Return windowFont
        End Get
        Set(ByVal NeueSchriftart As Font)
            windowFont = NeueSchriftart
        End Set
    End Property
End Class
