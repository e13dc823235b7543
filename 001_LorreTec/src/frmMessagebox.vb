Public Class frmMessagebox
#Region "Parameter"
    Dim labelText As String
    Dim frmBezeichnung As String
    Dim sysIcon As Integer
    Dim anzahlButtons As Integer

    ''' <summary>Icon codes of the four-argument constructor (any code outside 1 to 5 draws Warning).</summary>
    Public Enum MessageType
        Information = 4
        Warning = 6
    End Enum

    ''' <summary>Button counts of the four-argument constructor.</summary>
    Public Enum MessageButtons
        OK = 1
    End Enum
#End Region

#Region "Sub New"
    Sub New()
        MyBase.New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Inintialisierung Texte in jeweilige Sprache
    ''' </summary>
    ''' <remarks></remarks>
    Sub InitializeText()
        Me.btnJa.Text = clsTransTischplan.clsTrans.TransText(1062) 'Ja
        Me.btnNein.Text = clsTransTischplan.clsTrans.TransText(1063) 'Nein
    End Sub

    ''' <summary>
    ''' Auf die genaue Bezeichnung muss geachtet werden. FrmBezeichnung sollte mit e=in eindeutiges Wort sein.
    ''' </summary>
    ''' <param name="lblText">String für das Label</param>
    ''' <param name="frmBez">Bezeichnung der Titelliste von diesem Fenstert</param>
    ''' <param name="msgboxIcon">Anzuzeigendes Meldungssymbol</param>
    ''' <param name="anzButtons">Anzahl anzuzeigender Kommandobuttons</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal lblText As String, ByVal frmBez As String, ByVal msgboxIcon As Integer, ByVal anzButtons As Integer)

        MyBase.New()
        labelText = lblText
        frmBezeichnung = frmBez
        sysIcon = msgboxIcon
        anzahlButtons = anzButtons
        InitializeComponent()

    End Sub
#End Region

#Region "Properties"

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim CP As System.Windows.Forms.CreateParams = MyBase.CreateParams
            ' Replaces the base class style with CS_NOCLOSE (&H200) and CS_DBLCLKS (&H8), so the
            ' close box is disabled and the user must answer with a button.
            CP.ClassStyle = &H208
            Return CP
        End Get
    End Property
#End Region

#Region "Subs & Functions"

    ''' <summary>
    ''' Kontrolle des Textes für Grösse und Position der Kommandobuttons
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMessagebox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' labelText is set only by the four-argument constructor; after the parameterless one it
        ' is Nothing and Length throws here.
        Dim myWidth As Integer
        Dim mySize As Single
        Dim mydist As Integer
        Dim myLeft As Integer
        'The font size of the message label depends on the length of the text.
        If labelText.Length > 145 Then
            ' Over 165 characters gives 8 pt, 146 to 165 gives 10 pt, up to 145 keeps 12 pt.
            If labelText.Length > 165 Then
                mySize = 8
                Me.Label1.Font = New Font(Me.Label1.Font.Name, mySize)
            Else
                mySize = 10
                Me.Label1.Font = New Font(Me.Label1.Font.Name, mySize)
            End If
        Else
            mySize = 12
            Me.Label1.Font = New Font(Me.Label1.Font.Name, mySize)
        End If
        Me.Label1.Text = labelText

        'The form header is adjusted.
        Me.Text = frmBezeichnung
        ' Label1 is AutoSize, so its width is known only after Text is set. Example: a 350 pixel
        ' label widens the form to 450.
        If Me.Label1.Width >= 300 Then
            Me.Width = Me.Label1.Width + 100
            btnNein.Left = btnNein.Left + 20
        End If

        'Depending on the number of buttons shown in the form the buttons are positioned on the bottom.
        If anzahlButtons = 1 Then
            btnNein.Visible = False
            btnJa.Left = CInt(Me.Width / 2) - CInt(btnJa.Width / 2)
            ' The single button keeps DialogResult.Yes, so OK returns Yes to the caller.
            btnJa.Text = "Ok"
        Else
            ' Splits the free width into three equal gaps. Example: Width 400 with buttons of 120
            ' and 128 leaves 152, gap 51, Ja at 51, Nein at 222.
            myWidth = Me.Width - (btnJa.Width + btnNein.Width)
            mydist = CInt(myWidth / 3)
            btnJa.Left = mydist
            btnNein.Left = 2 * mydist + btnJa.Width
        End If
        ' Recentres horizontally after the width change; the vertical position from CenterScreen
        ' stays.
        Me.Left = CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2)
    End Sub

    ''' <summary>
    ''' sysIcon 1 to 5 selects Application, Error, Exclamation, Information or Question; any other
    ''' value draws Warning, at (14, 32) left of the label.
    ''' </summary>
    Private Sub frmMessagebox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        'MessageBox icon is depending on the integer variable 'sysIcon' drawn at the respective position.
        If sysIcon = 1 Then
            e.Graphics.DrawIcon(System.Drawing.SystemIcons.Application, 14, 32)
        ElseIf sysIcon = 2 Then
            e.Graphics.DrawIcon(System.Drawing.SystemIcons.Error, 14, 32)
        ElseIf sysIcon = 3 Then
            e.Graphics.DrawIcon(System.Drawing.SystemIcons.Exclamation, 14, 32)
        ElseIf sysIcon = 4 Then
            e.Graphics.DrawIcon(System.Drawing.SystemIcons.Information, 14, 32)
        ElseIf sysIcon = 5 Then
            e.Graphics.DrawIcon(System.Drawing.SystemIcons.Question, 14, 32)
        Else
            e.Graphics.DrawIcon(System.Drawing.SystemIcons.Warning, 14, 32)
        End If
    End Sub

#End Region
End Class
