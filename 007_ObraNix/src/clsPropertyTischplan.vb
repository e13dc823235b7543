''' <summary>
''' Stores one background colour for editing in a property grid: the constructor converts an ARGB
''' integer with Color.FromArgb, and BackColor only reads or replaces that stored value.
''' </summary>
Public Class clsPropertyTischplan

    #Region "Init"
    Sub New(ByVal rColor1 As Int32)
        BackColor = Color.FromArgb(rColor1)
    End Sub
#End Region

    #Region "Geerbte Eigenschaften"
    Protected back_Color As Color


    <System.ComponentModel.Category("Einstellungen"), _
    System.ComponentModel.Description("BackColor des Buttons"), _
    System.ComponentModel.DefaultValue("unknown")> _
    Public Property BackColor() As Color
        Get
            Return back_Color
        End Get
        Set(ByVal Value As Color)
            back_Color = Value
        End Set
    End Property

    #End Region
End Class
