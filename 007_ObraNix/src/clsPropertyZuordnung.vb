''' <summary>
''' Holds a button's settings for a property grid: width and height, two colours, a foreground
''' colour, a font and a hidden tag. The constructor converts the raw inputs (ARGB integers and a
''' font name and size) into Color and Font values. After that, Breite and Hoehe can only be read,
''' while the colours, font and tag can be replaced. DefaultProperty makes Color1 the entry a grid
''' selects first, and the numeric category prefixes order the groups when the grid sorts them by
''' name.
''' </summary>
<System.ComponentModel.DefaultProperty("Color1")> _
Public Class clsPropertyZuordnung

    #Region "Init"

    ''' <summary>
    ''' Placeholder font, disposed and replaced by the constructor.
    ''' </summary>
    Protected windowFont As Font = New Font("Arial", 8, FontStyle.Regular)


    ''' <summary>
    ''' pColor1, pColor2 and fColor are ARGB integers, e.g. &amp;HFFFF0000 (-65536) gives opaque
    ''' red. fSchriftart and fSchriftgroesse build a regular-style font.
    ''' </summary>
    Sub New(ByVal pWidth As Integer, ByVal pHeight As Integer, ByVal pColor1 As Int32, ByVal pColor2 As Int32, ByVal opTag As String, ByVal fColor As Integer, ByVal fSchriftart As String, ByVal fSchriftgroesse As Single)
        bWidth = pWidth
        bHeight = pHeight
        bColor1 = Color.FromArgb(pColor1)
        bColor2 = Color.FromArgb(pColor2)
        ForeColor = Color.FromArgb(fColor)
        bTag = opTag
        windowFont.Dispose()
        windowFont = New Font("" & fSchriftart & "", fSchriftgroesse, FontStyle.Regular)
    End Sub

#End Region

    #Region "Geerbte Eigenschaften"
    Protected bWidth As Integer
    Protected bHeight As Integer

    ''' <summary>
    ''' Read-only, so in this class the size is set only by the constructor's pWidth and pHeight.
    ''' </summary>
    <System.ComponentModel.Category("03 Groesse"), _
    System.ComponentModel.Description("Breite des Buttons"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public ReadOnly Property Breite() As Integer
        Get
            Return bWidth
        End Get
    End Property

    <System.ComponentModel.Category("03 Groesse"), _
    System.ComponentModel.Description("Höhe des Buttons"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public ReadOnly Property Hoehe() As Integer
        Get
            Return bHeight
        End Get
    End Property

    Protected bColor1 As Color
    Protected bColor2 As Color

    <System.ComponentModel.Category("01 Aussehen"), _
    System.ComponentModel.Description("1.Farbe des Buttons"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public Property Color1() As Color
        Get
            Return bColor1
        End Get
        Set(ByVal Value As Color)
            bColor1 = Value
        End Set
    End Property

    <System.ComponentModel.Category("01 Aussehen"), _
       System.ComponentModel.Description("2.Farbe des Buttons"), _
       System.ComponentModel.DefaultValue("unknown")> _
    Public Property Color2() As Color
        Get
            Return bColor2
        End Get
        Set(ByVal Value As Color)
            bColor2 = Value
        End Set
    End Property

    Protected bTag As String

    ''' <summary>
    ''' Hidden from the grid; carries the opTag string passed to the constructor.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property Tag() As String
        Get
            Return bTag
        End Get
        Set(ByVal Value As String)
            bTag = Value
        End Set
    End Property
#End Region
#Region "Spezifische Properties"

    Protected fore_Color As Color
    <System.ComponentModel.Category("02 Einstellungen"), _
    System.ComponentModel.Description("ForeColor des Buttons"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public Property ForeColor() As Color
        Get
            Return fore_Color
        End Get
        Set(ByVal Value As Color)
            fore_Color = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and replaces the same windowFont the constructor built; assigning a new font only
    ''' swaps the reference.
    ''' </summary>
    <System.ComponentModel.Category("02 Einstellungen"), _
    System.ComponentModel.Description("Schriftart"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public Property Schriftart() As Font
        Get
            Return windowFont
        End Get
        Set(ByVal Value As Font)
            windowFont = Value
        End Set
    End Property

    Protected PTag As String

#End Region


End Class
