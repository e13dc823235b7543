''' <summary>
''' Draws one table of a seating plan as an owner-painted control: either an ellipse, or a rectangle
''' that can be shown turned by an angle. It also turns mouse input into the plan's editing and
''' opening actions. The constructors fix colours and size, ReCreateBrushes rebuilds the three
''' brushes after any colour, size, enabled or fore-colour change, and Paint renders into a bitmap
''' and clips the control with a Region of the same shape. MouseDown reads the mode flags of
''' frmTischplan.Tischplan and either acts at once or records start values. MouseMove drags or
''' resizes from those values, and MouseUp clamps, saves, restores the highlight and may open the
''' table.
''' </summary>
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1014:MarkAssembliesWithClsCompliant")> _
Public Class OvalButton

    ''' <summary>
    ''' Parameterless constructor: builds an 80 × 35 rectangle-style table, since oButtonAussehen
    ''' stays 0, with a Magenta-to-Blue gradient at 45 degrees. The caption is built from the shared
    ''' Counter.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Counter is shared and only ever incremented, so the third instance created in a session
        ' is captioned "OvalButton3" whichever constructor built the earlier two.
        Counter += 1
        Me.XText = "OvalButton" & Counter
        Me.xStartColor = Color.Magenta
        Me.xEndColor = Color.Blue
        Me.xColorAngle = 45
        Me.xWidth = 80
        Me.xHeight = 35
        ' The border colour is the RGB inverse of the start colour with full alpha. Magenta (255,
        ' 0, 255) gives (0, 255, 0).
        Dim FocusedButtonBorderColor As Color = Color.FromArgb(255, 255 - xStartColor.R, 255 - xStartColor.G, 255 - xStartColor.B)
        Me.FocusBrush = New SolidBrush(FocusedButtonBorderColor)

        ' TextBrush starts from whatever ForeColor the control has at this point. ReCreateBrushes
        ' replaces it on the first later colour, size or enabled change.
        Me.TextBrush = New SolidBrush(ForeColor)

        ' width and height read xWidth and xHeight, so this first gradient spans 80 × 35. All
        ' three brushes must exist before anything sets StartColor, EndColor, ColorAngle, width,
        ' height, Enabled or ForeColor, because each of those paths runs ReCreateBrushes, which
        ' disposes the old brushes first.
        Dim r As New Rectangle(0, 0, width, height)
        'VB.Net Bug! needed this Call for Design processing
        Me.ButtonBrush = New Drawing2D.LinearGradientBrush(r, xStartColor, xEndColor, xColorAngle)
        InitializeComponent()
        ' UserPaint together with AllPaintingInWmPaint and DoubleBuffer leaves all drawing to the
        ' Paint handler and skips a separate background erase, which keeps repeated repaints
        ' during drags from flickering.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)

    End Sub

    ''' <summary>
    ''' Constructor used when the plan builds a table. ButtonAussehen 1 means an ellipse sized
    ''' directly as ButtonWidth × ButtonHeight. Any other value means a rectangle whose unturned
    ''' size goes to Owidth/Oheight and whose on-screen box comes from OB_rechteck_berechnen. Note
    ''' the parameter order: height comes before width.
    ''' </summary>
    Public Sub New(ByVal StartFarbe As System.Drawing.Color, ByVal EndFarbe As System.Drawing.Color, ByVal Farbangle As Integer, ByVal ButtonHeight As Integer, ByVal ButtonWidth As Integer, ByVal ButtonAussehen As Integer, Optional ByVal aktuellerWinkel As Integer = 0)

        Counter += 1

        ' For rectangle tables this angle is overwritten inside OB_rechteck_berechnen by
        ' clsRotieren.rotWinkel, so the optional argument lasts only for ellipse tables.
        Owinkel = aktuellerWinkel

        xText = "OvalButton" & Counter
        ' Colours and angle are taken as given; no check that the two colours differ, since
        ' ReCreateBrushes handles equal colours with a solid border.
        xStartColor = StartFarbe
        xEndColor = EndFarbe
        xColorAngle = Farbangle
        ' Ellipses are never turned, so their box is simply the given size and the trigonometry is
        ' skipped.
        If ButtonAussehen = 1 Then
            xWidth = ButtonWidth
            xHeight = ButtonHeight
        Else
            Owidth = ButtonWidth
            Oheight = ButtonHeight

            ' Owidth/Oheight must be set before this call, because Paint later fills exactly
            ' Owidth × Oheight inside the box computed here. The call also leaves a2 and b2 in the
            ' fields that Paint uses as translation offsets for turned rectangles.
            OB_rechteck_berechnen(ButtonWidth, ButtonHeight)

        End If
        ' Read by Paint, Resize, MouseMove and the rotate mode. The value 1 selects ellipse
        ' drawing and blocks rotation; every other value is treated as a rectangle.
        oButtonAussehen = ButtonAussehen

        ' Same inverse-colour rule as the parameterless constructor, applied to the caller's start
        ' colour.
        Dim FocusedButtonBorderColor As Color = Color.FromArgb(255, 255 - xStartColor.R, 255 - xStartColor.G, 255 - xStartColor.B)
        FocusBrush = New SolidBrush(FocusedButtonBorderColor)

        TextBrush = New SolidBrush(ForeColor)

        ' width and height now return the computed bounding box, so for a turned rectangle the
        ' gradient covers the whole box rather than only the unturned size.
        Dim r As New Rectangle(0, 0, width, height)
        'VB.Net Bug! needed this Call for Design processing
        ButtonBrush = New Drawing2D.LinearGradientBrush(r, xStartColor, xEndColor, xColorAngle)
        InitializeComponent()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
    End Sub
    ''' <summary>
    ''' Computes the axis-aligned box that encloses an xw1 × xw2 rectangle turned by the current
    ''' angle. a1 and b1 are the sine and cosine legs of the width side, a2 and b2 those of the
    ''' height side. The box is a2 + b1 wide and a1 + b2 high. Each leg is rounded up unless its
    ''' fraction is below 0.05.
    ''' </summary>
    Private Sub OB_rechteck_berechnen(ByVal xw1 As Integer, ByVal xw2 As Integer)

        ' The angle comes from the shared clsRotieren.rotWinkel, not from the value passed to the
        ' constructor, so rotWinkel must hold the wanted angle before a rectangle table is built.
        aktWinkel = clsRotieren.rotWinkel
        Dim WertB, WertA As Double
        'Winkel in Bogenmaß umwandeln
        Dim Bogenmaß As Double = (aktWinkel * Math.PI) / 180
        ' 0 and 180 degrees keep the size and 90 swaps it. Every other angle goes through the
        ' sine/cosine legs below.
        If aktWinkel = 0 Or aktWinkel = 180 Then
            xWidth = xw1
            xHeight = xw2
        ElseIf aktWinkel = 90 Then
            xWidth = xw2
            xHeight = xw1

        Else
            '1. Fall A1 und B1 müssen errechnet werden
            'Katheten und Hypothenuse müssen errechnet werden
            a1 = xw1 * Math.Sin(Bogenmaß)
            WertA = a1
            ' Rounding rule: CInt rounds to nearest, so a negative difference means CInt already
            ' rounded up and that value is kept. A fraction from 0 up to 0.05 rounds down, and a
            ' larger fraction goes to the next integer. So 3.03 gives 3, 3.3 gives 4 and 3.7 gives
            ' 4.
            If a1 - CInt(a1) <> 0 Then
                If a1 - CInt(a1) < 0.05 Then
                    a1 = CInt(a1)
                Else
                    a1 = CInt(a1) + 1
                End If
            End If
            ' b1 is built from the unrounded WertA, so it is the exact cosine leg of xw1 before
            ' its own rounding and is not skewed by the rounding of a1.
            b1 = xw1 ^ 2 - WertA ^ 2
            b1 = Math.Sqrt(b1)
            If b1 - CInt(b1) <> 0 Then
                If b1 - CInt(b1) < 0.05 Then
                    b1 = CInt(b1)
                Else
                    b1 = CInt(b1) + 1
                End If
            End If
            '2. Fall A2 und B2 müssen errechnet werden
            a2 = xw2 * Math.Sin(Bogenmaß)
            WertB = a2
            ' Same rounding rule as for a1, applied to the sine leg of the height side. a2 is also
            ' the horizontal shift Paint uses for angles up to 90 degrees.
            If a2 - CInt(a2) <> 0 Then
                If a2 - CInt(a2) < 0.05 Then
                    a2 = CInt(a2)
                Else
                    a2 = CInt(a2) + 1
                End If
            End If
            ' b2 again uses the unrounded WertB. Paint uses b2 as the vertical shift for angles
            ' above 90 degrees.
            b2 = xw2 ^ 2 - WertB ^ 2
            b2 = Math.Sqrt(b2)
            If b2 - CInt(b2) <> 0 Then
                If b2 - CInt(b2) < 0.05 Then
                    b2 = CInt(b2)
                Else
                    b2 = CInt(b2) + 1
                End If
            End If

            ' Worked example, 80 × 35 at 30 degrees: a1 = 40 and b1 = √4800 ≈ 69.28 → 70; a2 =
            ' 17.5 → 18 and b2 = √918.75 ≈ 30.31 → 31. The box is therefore 88 wide and 71 high.
            xWidth = a2 + b1
            xHeight = a1 + b2
        End If
    End Sub

    ''' <summary>
    ''' Raised by MouseUp after every press that reaches it, MouseUp first and then Click; neither
    ''' carries arguments.
    ''' </summary>
    Public Event Click()
    Public Event MouseUp()

    ''' <summary>
    ''' Gradient end colours. MouseDown overwrites them directly for highlighting, and the restore
    ''' paths write them back from origStartColor/origEndColor.
    ''' </summary>
    Private xStartColor As Color
    Private xEndColor As Color
    ''' <summary>
    ''' Colours saved on MouseDown before the highlight colours go on. Each exit that cancels or
    ''' finishes an action copies them back.
    ''' </summary>
    Private origStartColor As Color
    Private origEndColor As Color
    Private origForecolor As Color
    ''' <summary>
    ''' Set on MouseDown when both gradient colours are in the listed ARGB set. The restore paths
    ''' then set ForeColor to Red before restoring, and MouseUp clears it.
    ''' </summary>
    Private Tischfarbe_rot As Boolean = False
    Private xtext As String = "OvalButton 1"
    ''' <summary>
    ''' xWidth/xHeight are the drawn bounding box. oW/oH are the unturned rectangle size behind
    ''' Owidth/Oheight, and aktWinkel is the turn angle behind Owinkel.
    ''' </summary>
    Private xWidth, xHeight, oW, oH, aktWinkel As Integer
    Dim obReo As New Rectangle()
    ''' <summary>
    ''' Recreated at xWidth × xHeight on every Paint, so the size has to be at least 1 × 1 whenever
    ''' the control paints.
    ''' </summary>
    Private back_buffer As Bitmap

    Private xColorAngle As Integer
    Private xShowFocus As Boolean = True

    Private xEnabled As Boolean = True

    ' keep track of whether we have focus.
    Private HaveFocus As Boolean = False
    ' used for drawing the focus rectangle.
    Private FocusBrush As Brush
    Private ButtonBrush As Brush
    Private TextBrush As Brush
    ''' <summary>
    ''' MoveX/MoveY hold the mouse position inside the control at MouseDown. MouseMove measures both
    ''' move and resize deltas from them.
    ''' </summary>
    Dim MoveX As Integer
    Dim oButtonAussehen As Integer
    Dim MoveY As Integer
    ''' <summary>
    ''' True only between a move-mode MouseDown and the next MouseUp; MouseMove drags the control
    ''' only while it is set.
    ''' </summary>
    Dim MoveMouseDown As Boolean = False
    ''' <summary>
    ''' Size at the start of a resize drag; MouseMove adds the mouse delta to these rather than to
    ''' the current size.
    ''' </summary>
    Private obWidth As Integer
    Private obHeight As Integer
    ''' <summary>
    ''' Minimum table size in resize mode, read from clsMaximieren when the instance is created and
    ''' read again at each resize MouseDown.
    ''' </summary>
    Private obuttonMindestWidth As Integer = clsMaximieren.Tischlaenge
    Private obuttonMindestHeight As Integer = clsMaximieren.Tischhoehe
    ''' <summary>
    ''' Plan limits before scaling. They are multiplied by Faktor_Maximieren and Faktor_MaximierenY,
    ''' so a factor of 1.5 puts the right-edge limit at 735.
    ''' </summary>
    Private maxXPosition As Integer = 490
    Private maxYPosition As Integer = 300
    ''' <summary>
    ''' Position at the start of a move. MouseUp puts the table back here when Tischzusammen is set
    ''' after the drop.
    ''' </summary>
    Dim OBXanfang As Integer
    Dim OBYanfang As Integer
    ''' <summary>
    ''' Legs computed by OB_rechteck_berechnen and kept for Paint, which uses a2 and b2 as
    ''' translation offsets when drawing a turned rectangle.
    ''' </summary>
    Dim a1, a2, b1, b2 As Double
    ''' <summary>
    ''' Shared by all instances and never reset, so default captions are numbered in creation order.
    ''' </summary>
    Shared Counter As Integer = 0

    Public Property Owinkel() As Integer
        Get
            Return aktWinkel
        End Get
        Set(ByVal Winkel As Integer)
            aktWinkel = Winkel
        End Set
    End Property
    ''' <summary>
    ''' Unturned rectangle size. Paint fills Owidth × Oheight under the rotation transform, while
    ''' width/height give the enclosing box.
    ''' </summary>
    Public Property Owidth() As Integer
        Get
            Return oW
        End Get
        Set(ByVal oButtonWidth As Integer)
            oW = oButtonWidth
        End Set
    End Property
    Public Property Oheight() As Integer
        Get
            Return oH
        End Get
        Set(ByVal oButtonHeight As Integer)
            oH = oButtonHeight
        End Set
    End Property
    ' ////////////////////////////////////////////////////
    ' Properties
    ' ////////////////////////////////////////////////////
    Public Shadows Property text() As String

        Get
            Return xtext
        End Get

        Set(ByVal Value As String)
            ' Only xtext changes. Because this property Shadows Control.Text, code that reads Text
            ' through a Control reference does not see this caption.
            xtext = Value
            Refresh()
        End Set

    End Property

    ''' <summary>
    ''' Start colour of the gradient; also the source of the inverted border colour when both ends
    ''' share a name.
    ''' </summary>
    Public Property StartColor() As Color
        Get
            Return xStartColor
        End Get

        Set(ByVal Value As Color)
            ' The colour setters rebuild the gradient and border brushes before repainting,
            ' because Paint only uses brushes that already exist.
            xStartColor = Value
            ReCreateBrushes()
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' End colour of the gradient; it is also the start of the reversed border gradient when the
    ''' two colour names differ.
    ''' </summary>
    Public Property EndColor() As Color
        Get
            Return xEndColor
        End Get

        Set(ByVal Value As Color)
            xEndColor = Value
            ReCreateBrushes()
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Angle of the gradient in degrees, passed unchanged to LinearGradientBrush; it is independent
    ''' of the table's turn angle.
    ''' </summary>
    Public Property ColorAngle() As Integer
        Get
            Return xColorAngle
        End Get

        Set(ByVal Value As Integer)
            xColorAngle = Value
            ReCreateBrushes()
            Refresh()
        End Set
    End Property
    Public Shadows Property width() As Integer
        Get
            Return xWidth
        End Get

        Set(ByVal Value As Integer)
            ' Values below 1 are rejected with a message and the old size stays. Otherwise
            ' MyBase.Width is set as well, which raises Resize, and the brushes are rebuilt for
            ' the new size.
            If Value < 1 Then
                MsgBox("Width Cannot be less than 1")
            Else
                xWidth = Value
                MyBase.Width = Value
                ReCreateBrushes()
                Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same rule as width: below 1 is refused with a message, otherwise both the drawn box and the
    ''' base height change.
    ''' </summary>
    Public Shadows Property height() As Integer
        Get
            Return xHeight
        End Get

        Set(ByVal Value As Integer)
            If Value < 1 Then
                MsgBox("Height Cannot be less than 1")
            Else
                xHeight = Value
                MyBase.Height = Value
                ReCreateBrushes()
                Refresh()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Paint and the pressed-state drawing read this flag together with HaveFocus.
    ''' </summary>
    Public Property ShowFocus() As Boolean
        Get
            Return xShowFocus
        End Get

        Set(ByVal Value As Boolean)
            ' Only stored; no repaint is triggered, so the change shows on the next paint.
            xShowFocus = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base Enabled but also sets it, so the control still stops taking input when
    ''' disabled.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean
        Get
            Return xEnabled
        End Get

        Set(ByVal Value As Boolean)
            xEnabled = Value
            ' The rebuild switches TextBrush to LightGray while disabled and back to ForeColor
            ' when enabled.
            MyBase.Enabled = Value
            ReCreateBrushes()
            Refresh()
        End Set
    End Property

    ' ////////////////////////////////////////////////////
    ' Private Procedures
    ' ////////////////////////////////////////////////////

    ' recreates the brushes used for drawing the control
    Private Sub ReCreateBrushes()
        ' if we were doing a lot of changes - changing both
        ' start and end color and end color the recreate
        ' twice durring a screen redraw this would cause flickering
        ' however this is not the case. changing width, 
        ' height, colors, etc all cause a recreation but this
        ' does not generally happen more than once between 
        ' screen refreshes
        ' recreate the background brush
        Dim r As New Rectangle(0, 0, width, height)

        ' Each brush is disposed before it is replaced, so all three must already exist; both
        ' constructors create them first.
        ButtonBrush.Dispose()
        ButtonBrush = New Drawing2D.LinearGradientBrush(r, xStartColor, xEndColor, xColorAngle)

        ' recreate the back brush
        Dim FocusedButtonBorderColor As Color = Color.FromArgb(255, 255 - xStartColor.R, 255 - xStartColor.G, 255 - xStartColor.B)

        FocusBrush.Dispose()
        ' When both colours have the same name, the border is the solid RGB inverse of the start
        ' colour; otherwise it is the gradient reversed, end to start, at the same angle.
        ' Color.Name is the known-colour name or the hex ARGB text, so a known colour and FromArgb
        ' of its value compare as different.
        If xStartColor.Name = xEndColor.Name Then
            FocusBrush = New SolidBrush(FocusedButtonBorderColor)
        Else
            FocusBrush = New Drawing2D.LinearGradientBrush(r, xEndColor, xStartColor, xColorAngle)
        End If

        ' FocusedButtonBorderColor is reused here as the text colour: ForeColor while enabled,
        ' LightGray while disabled.
        If xEnabled Then
            FocusedButtonBorderColor = ForeColor
        Else
            FocusedButtonBorderColor = Color.LightGray
        End If

        TextBrush.Dispose()
        TextBrush = New SolidBrush(FocusedButtonBorderColor)
    End Sub
    ''' <summary>
    ''' Returns False for tags whose trimmed text starts with "Zusatz" and True otherwise. In the
    ''' Zusatz case the final assignment writes True_False, which is still False. Substring(0, 6)
    ''' throws ArgumentOutOfRangeException for a trimmed tag shorter than six characters.
    ''' </summary>
    Private Function Button_enabled(ByVal bTag As String) As Boolean
        Dim True_False As Boolean
        'Leerzeichen löschen
        bTag = Trim(bTag)
        Select Case bTag.Substring(0, 6)

            Case "Zusatz"
                Button_enabled = False
            Case Else
                True_False = True
        End Select
        ' The result is always taken from True_False, so the earlier assignment to the function
        ' name is overwritten here.
        Button_enabled = True_False
    End Function

#Region " Raise Windows Events "

    ' ////////////////////////////////////////////////////
    ' Raise Windows Events
    ' ////////////////////////////////////////////////////

    Private Sub OvalButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        ' Acts only when none of the move, resize, colour, number or split modes is on.
        If frmTischplan.Tischplan.Verschieben = False And frmTischplan.Tischplan.Veraendern = False And frmTischplan.Tischplan.Einfaerben = False And frmTischplan.Tischplan.Tischnummer = False And frmTischplan.Tischplan.Tisch_Komma = False Then
            Dim bSender As OvalButton = sender
            bSender.BringToFront()
            Dim tSender As String = bSender.Tag

            ' A pending ExitOvalbutton is cleared here, so it swallows exactly one click.
            If frmTischplan.Tischplan.ExitOvalbutton Then
                frmTischplan.Tischplan.ExitOvalbutton = False
            Else
                If Button_enabled(tSender) Then
                End If
            End If
        End If
    End Sub

    'Bei Mousedown Tisch aufmachen

    Private Sub OvalButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' MouseDown dispatches on the plan's mode flags, checked in order: number, delete, colour,
        ' split, room assignment, then dissolve, rotate, move, resize, and finally plain opening.
        Dim rotate As Boolean = False 'ob der Button gedreht ist oder nicht

        ' FocusPen is used only by the pressed-state drawing near the end of the Try block.
        Dim FocusPen As New Pen(FocusBrush)
        ' sender is this same control, because the handler is wired to its own MouseDown; bSender
        ' and Me name one object.
        Dim bSender As OvalButton = sender

        'Wenn Button rot eingefärbt ist
        If Not frmTischplan.Tischplan.Tischnummer And Not frmTischplan.Tischplan.Einfaerben And Not frmTischplan.Tischplan.Tisch_Komma And Not frmTischplan.Tischplan.Winkel And Not frmTischplan.Tischplan.Veraendern And Not frmTischplan.Tischplan.Einfaerben_beginn Then
            ' The saved values are kept in fields and read later by MouseUp, so a MouseDown that
            ' skips this block leaves the values of an earlier press in place.
            origStartColor = bSender.xStartColor
            origEndColor = bSender.xEndColor
            origForecolor = bSender.ForeColor

            ' Comparing ToArgb integers matches a colour by value regardless of whether it was
            ' created as a known colour or from ARGB.
            Dim origBackColor As Integer = origStartColor.ToArgb
            Dim origBackColor2 As Integer = origEndColor.ToArgb

            'Sonder : Gelb
            If origBackColor = -1 And origBackColor2 = -1 Then
                ' The colour fields are set before ForeColor. Setting ForeColor raises
                ' ForeColorChanged, whose ReCreateBrushes builds the gradient from the new fields.
                ' If ForeColor is already Black, no event is raised and the gradient is not
                ' rebuilt here.
                bSender.xStartColor = Color.Yellow
                bSender.xEndColor = Color.Yellow
                bSender.ForeColor = Color.Black

                'Reine Rottöne
            ElseIf origBackColor = -65536 Or origBackColor = -4565549 Or origBackColor = -32640 Or origBackColor = -65281 Then
                'Rot
                If origBackColor2 = -65536 Or origBackColor2 = -4565549 Or origBackColor2 = -32640 Or origBackColor2 = -65281 Then
                    ' Me and bSender are the same control, so ForeColor becomes White and then
                    ' Black a few lines later. The net effect is black text plus the
                    ' Tischfarbe_rot flag, with the brushes rebuilt from the white fields.
                    Me.ForeColor = Color.White
                    bSender.xStartColor = Color.White
                    bSender.xEndColor = Color.White
                    bSender.ForeColor = Color.Black

                    ' Only the case where both ends are in the listed set marks the table; a
                    ' single match gets the same white look without the flag.
                    Tischfarbe_rot = True
                Else
                    bSender.xStartColor = Color.White
                    bSender.xEndColor = Color.White
                    bSender.ForeColor = Color.Black
                End If

                'Alle anderen Farben
            Else
                bSender.xStartColor = Color.White
                bSender.xEndColor = Color.White
                bSender.ForeColor = Color.Black

            End If

        End If
        ' Computed outside the Try, so an exception from ButtonTag_Bezeichnungauslesen is not
        ' handled by the Catch below.
        Dim tischNr As String = frmTischplan.Tischplan.ButtonTag_Bezeichnungauslesen(Trim(bSender.Tag))

        Try
            bSender.BringToFront()

            ' Number mode opens frmProperty for this table. A table with a linked room goes to
            ' Show_TischmitZuordnung; otherwise Show gets flags chosen from TischButton_ausgeben,
            ' TischButton_Flach and ovalerButton_rotiert. An occupied table is left alone.
            If frmTischplan.Tischplan.Tischnummer Then

                'Neuanmeldung
                Dim fProperty As New frmProperty
                ' Filled only in the branch without TischButton_ausgeben, where it carries the
                ' result of ovalerButton_rotiert.
                Dim zimmer_vorhanden As Boolean = False

                If frmTischplan.Tischplan.Tisch_belegt(tischNr) Then
                    Exit Sub
                Else

                    ' A nonzero value from Tischnr_Zimmerauslesen means a room or regular guest is
                    ' linked to this table number.
                    If frmTischplan.Tischplan.Tischnr_Zimmerauslesen(tischNr) <> 0 Then
                        Dim tSender As String = Trim(bSender.Tag)
                        Dim xTag As Integer = bSender.StartColor.ToArgb
                        Dim sFarbeI As Integer = System.Drawing.Color.FromArgb(xTag).ToArgb
                        Dim eFarbeI As Integer = System.Drawing.Color.FromArgb(bSender.EndColor.ToArgb).ToArgb
                        Dim textColor As Integer = System.Drawing.Color.FromArgb(bSender.ForeColor.ToArgb).ToArgb
                        Dim fontname As String = bSender.Font.Name
                        Dim tischFaktorX As Double
                        Dim fontsize As Single
                        tischFaktorX = frmTischplan.Tischplan.Faktor_Maximieren
                        fontsize = bSender.Font.Size
                        ' The font size is normalised by the maximise factor and rounded to two
                        ' decimals, so 12 / 1.5 gives 8.0 and 10 / 1.5 gives 6.67.
                        fontsize = fontsize / tischFaktorX
                        fontsize = Math.Round(fontsize, 2)
                        Dim lp As Integer
                        Dim tp As Integer
                        lp = frmTischplan.Tischplan.Tischplan_positionL 'ursprüngliche linke Position
                        tp = frmTischplan.Tischplan.Tischplan_positionT 'ursprüngliche obere Position

                        ' The dialog is placed at fixed offsets from the plan's stored position,
                        ' scaled by clsFaktor; POSmax selects the second pair of offsets.
                        If Not clsMaximieren.POSmax Then
                            fProperty.Left = lp + CInt(398 * clsFaktor.FaktorX) 'Popup-Fenster wird zugeknallt, wenn ihm einmalig die Position gegeben wird (nur ganz am Anfang nicht verkleinert!!!)
                            fProperty.Top = tp + CInt(156 * clsFaktor.FaktorY)
                        Else
                            fProperty.Left = lp + CInt(395 * clsFaktor.FaktorX)
                            fProperty.Top = tp + CInt(135 * clsFaktor.FaktorY)
                        End If
                        ' Show_TischmitZuordnung gets no caption and no flags, only the size,
                        ' colours, tag and font.
                        fProperty.Show_TischmitZuordnung(bSender.width, bSender.height, sFarbeI, eFarbeI, tSender, textColor, fontname, fontsize)
                        Exit Sub

                    Else
                        Dim tSender As String = Trim(bSender.Tag)
                        Dim xTag As Integer = bSender.StartColor.ToArgb
                        Dim sFarbeI As Integer = System.Drawing.Color.FromArgb(xTag).ToArgb
                        Dim eFarbeI As Integer = System.Drawing.Color.FromArgb(bSender.EndColor.ToArgb).ToArgb
                        ' Trimmed caption; an empty caption is passed to Show as 0 instead of a
                        ' name.
                        Dim tName As String = Trim(bSender.text)
                        Dim textColor As Integer = System.Drawing.Color.FromArgb(bSender.ForeColor.ToArgb).ToArgb
                        Dim fontname As String = bSender.Font.Name
                        Dim tischFaktorX As Double
                        Dim fontsize As Single
                        tischFaktorX = frmTischplan.Tischplan.Faktor_Maximieren
                        fontsize = bSender.Font.Size
                        fontsize = fontsize / tischFaktorX
                        fontsize = Math.Round(fontsize, 2)
                        Dim lp As Integer
                        Dim tp As Integer
                        lp = frmTischplan.Tischplan.Tischplan_positionL 'ursprüngliche linke Position
                        tp = frmTischplan.Tischplan.Tischplan_positionT 'ursprüngliche obere Position

                        If Not clsMaximieren.POSmax Then
                            fProperty.Left = lp + CInt(398 * clsFaktor.FaktorX) 'Popup-Fenster wird zugeknallt, wenn ihm einmalig die Position gegeben wird (nur ganz am Anfang nicht verkleinert!!!)
                            fProperty.Top = tp + CInt(156 * clsFaktor.FaktorY)
                        Else
                            fProperty.Left = lp + CInt(395 * clsFaktor.FaktorX)
                            fProperty.Top = tp + CInt(135 * clsFaktor.FaktorY)
                        End If
                        ' The sixth Show argument is 1 when TischButton_ausgeben is true and 0 in
                        ' the branch below. The eighth is 0 when TischButton_Flach is true and 1
                        ' otherwise.
                        If frmTischplan.Tischplan.TischButton_ausgeben(tSender) Then
                            If frmTischplan.Tischplan.TischButton_Flach(tSender) Then
                                frmTischplan.Tischplan.Alle_Tischnummern()


                                If tName = "" Then
                                    ' Alle_Tischnummern is called just before, so AlleTischnummern
                                    ' is refreshed for each Show call.
                                    fProperty.Show(bSender.width, bSender.height, sFarbeI, eFarbeI, 0, 1, tSender, 0, frmTischplan.Tischplan.AlleTischnummern, textColor, fontname, fontsize, False, False)
                                Else
                                    fProperty.Show(bSender.width, bSender.height, sFarbeI, eFarbeI, tName, 1, tSender, 0, frmTischplan.Tischplan.AlleTischnummern, textColor, fontname, fontsize, False, False)
                                End If
                            Else
                                ' Same call as the flat case except the eighth argument, which is
                                ' 1 here.
                                frmTischplan.Tischplan.Alle_Tischnummern()

                                'den Namen des Tisches auch mitgeben
                                If tName = "" Then
                                    fProperty.Show(bSender.width, bSender.height, sFarbeI, eFarbeI, 0, 1, tSender, 1, frmTischplan.Tischplan.AlleTischnummern, textColor, fontname, fontsize, False, False)
                                Else
                                    fProperty.Show(bSender.width, bSender.height, sFarbeI, eFarbeI, tName, 1, tSender, 1, frmTischplan.Tischplan.AlleTischnummern, textColor, fontname, fontsize, False, False)
                                End If

                            End If
                        Else
                            frmTischplan.Tischplan.Alle_Tischnummern()
                            ' In this branch the 13th Show argument carries the result of
                            ' ovalerButton_rotiert; every other Show call passes False there.
                            zimmer_vorhanden = frmTischplan.Tischplan.ovalerButton_rotiert(Trim(bSender.Tag))

                            If zimmer_vorhanden Then
                                If tName = "" Then
                                    fProperty.Show(bSender.width, bSender.height, sFarbeI, eFarbeI, 0, 0, tSender, 0, frmTischplan.Tischplan.AlleTischnummern, textColor, fontname, fontsize, True, False)
                                Else
                                    fProperty.Show(bSender.width, bSender.height, sFarbeI, eFarbeI, tName, 0, tSender, 0, frmTischplan.Tischplan.AlleTischnummern, textColor, fontname, fontsize, True, False)
                                End If
                            Else
                                If tName = "" Then
                                    fProperty.Show(bSender.width, bSender.height, sFarbeI, eFarbeI, 0, 0, tSender, 0, frmTischplan.Tischplan.AlleTischnummern, textColor, fontname, fontsize, False, False)
                                Else
                                    fProperty.Show(bSender.width, bSender.height, sFarbeI, eFarbeI, tName, 0, tSender, 0, frmTischplan.Tischplan.AlleTischnummern, textColor, fontname, fontsize, False, False)
                                End If
                            End If
                        End If
                        Exit Sub
                    End If
                End If

                'Wenn der Button gelöscht werden soll
            ElseIf frmTischplan.Tischplan.Loeschen Then
                ' Delete mode skips joined tables and occupied tables, and warns while a room is
                ' still linked. Otherwise the record is removed by Button_loeschen and the control
                ' is hidden, not disposed.
                If frmTischplan.Tischplan.zusammengelegteTische_ausgeben(Trim(bSender.Name)) Then
                    Exit Sub
                Else
                    If frmTischplan.Tischplan.Tisch_belegt(tischNr) Then
                        Exit Sub
                    Else
                        'Warnung ausgeben, wenn noch Zimmer zugeordnet
                        If frmTischplan.Tischplan.Tischnr_Zimmerauslesen(tischNr) <> 0 Then
                            Dim myMessageBox As New frmMessagebox("Bitte heben Sie vor dem Löschen die Zimmerverknüpfung auf!", "Tischplan", 4, 1)
                            myMessageBox.ShowDialog()
                            ' Restore after a warning: the red flag re-applies Red to ForeColor,
                            ' then the saved colours go back. Setting ForeColor last rebuilds the
                            ' brushes through ForeColorChanged when its value differs.
                            If Tischfarbe_rot Then
                                Me.ForeColor = Color.Red

                            End If

                            bSender.xStartColor = origStartColor
                            bSender.xEndColor = origEndColor
                            bSender.ForeColor = origForecolor
                            Exit Sub
                        End If
                        ' The untrimmed tag is passed here, unlike most other plan calls, which
                        ' trim it.
                        Dim tSender As String = bSender.Tag
                        frmTischplan.Tischplan.Button_loeschen(tSender)
                        frmTischplan.Tischplan.Tischplan_geaendert = True
                        ' Hiding keeps the control in its parent, so its handlers and fields stay
                        ' alive.
                        bSender.Visible = False
                        Exit Sub
                    End If
                End If

                'Wenn Tisch eingefärbt werden soll
            ElseIf frmTischplan.Tischplan.Einfaerben Then
                If frmTischplan.Tischplan.Tisch_belegt(tischNr) Then
                    Exit Sub
                Else
                    Dim tSender As String = bSender.Tag


                    ' Colour mode applies no highlight, so nothing has to be restored afterwards.
                    ' Two-colour mode takes Aktuelle_Farbe and Aktuelle_Farbe2; otherwise both
                    ' ends come from Aktuelle_Farbe. The fields are set, the brushes rebuilt and
                    ' the pair stored with FarbeSpeichern.
                    If frmTischplan.Tischplan.ZweiFarben Then
                        Dim sFarbeI, eFarbeI As Integer
                        sFarbeI = Color.FromArgb(frmTischplan.Tischplan.Aktuelle_Farbe.ToArgb).ToArgb
                        eFarbeI = Color.FromArgb(frmTischplan.Tischplan.Aktuelle_Farbe2.ToArgb).ToArgb
                        ' Rebuilding from ARGB gives colours without a known-colour name, which
                        ' affects the Name comparison in ReCreateBrushes.
                        xStartColor = Color.FromArgb(sFarbeI)
                        xEndColor = Color.FromArgb(eFarbeI)
                        ReCreateBrushes()
                        frmTischplan.Tischplan.FarbeSpeichern(sFarbeI, eFarbeI, tSender)
                        frmTischplan.Tischplan.Tischplan_geaendert = True
                    Else
                        Dim einFarbe As Integer

                        ' Both ends come from the same colour, so ReCreateBrushes sees equal names
                        ' and uses the solid inverted border.
                        einFarbe = Color.FromArgb(frmTischplan.Tischplan.Aktuelle_Farbe.ToArgb).ToArgb
                        Dim einFarbe2 As Integer
                        einFarbe2 = Color.FromArgb(frmTischplan.Tischplan.Aktuelle_Farbe.ToArgb).ToArgb
                        xStartColor = Color.FromArgb(einFarbe)
                        xEndColor = Color.FromArgb(einFarbe2)
                        ReCreateBrushes()
                        frmTischplan.Tischplan.FarbeSpeichern(einFarbe, einFarbe2, tSender)
                        frmTischplan.Tischplan.Tischplan_geaendert = True
                    End If
                    Exit Sub

                End If

                'Wenn Tisch besonders gekennzeichnet werden soll
            ElseIf frmTischplan.Tischplan.Tisch_Komma Then
                ' Split mode does nothing while move mode is also on. A table without a caption
                ' cannot be split: names starting with "Zusa" exit silently, other names get a
                ' warning.
                If frmTischplan.Tischplan.Verschieben Then
                    Exit Sub
                End If

                If bSender.text = "" Then
                    If bSender.Name.Substring(0, 4) = "Zusa" Then

                    Else
                        Dim myMessageBox As New frmMessagebox("Bitte weisen Sie dem Tisch eine Nummer zu!", "Tischplan", 4, 1)
                        myMessageBox.ShowDialog()
                    End If
                    Exit Sub
                End If

                Dim letzteTischNr As Integer
                ' CInt(tischNr) throws for a non-numeric table number, which the Catch reports as
                ' a general error.
                If letzteTischNr = CInt(tischNr) Then
                    Exit Sub
                End If

                letzteTischNr = tischNr
                ' The table's divisions are read before RundeKommatische_anlegen creates the split
                ' tables for this control's name.
                frmTischplan.Tischplan.TischTeilungen_auslesen(Trim(bSender.Tag))
                frmTischplan.Tischplan.RundeKommatische_anlegen(bSender.Name)
                Exit Sub

                'Zimmer auf Tisch zuordnen
            ElseIf frmTischplan.Tischplan.Zimmerauf_Tischzuordnen Then

                ' Room-assignment mode links the room or regular guest selected by
                ' ausgewaehlte_Zimmerzuordnung to this table. A selection of 0 is allowed only
                ' when the caption already contains "/", and stammgast_da records that case.
                Dim stammgast_da As Boolean = False

                If bSender.text = "" Then
                    If bSender.Name.Substring(0, 4) = "Zusa" Then
                    Else
                        Dim myMessageBox As New frmMessagebox("Bitte weisen Sie dem Tisch eine Nummer zu!", "Tischplan", 4, 1)
                        myMessageBox.ShowDialog()
                        ' Blank caption: the highlight is undone here without the red step, unlike
                        ' the other restore paths.
                        bSender.xStartColor = origStartColor
                        bSender.xEndColor = origEndColor
                        bSender.ForeColor = origForecolor

                    End If

                    Exit Sub
                End If


                ' Wenn Tisch nicht vorhanden, abbrechen und Zimmer muss neu zugeordnet werden
                If frmTischplan.Tischplan.Tischnummer_vorhanden(tischNr) = False Then
                    ' A table number no longer in the plan cancels the whole assignment through
                    ' Abbrechen4.
                    Dim myMessageBox As New frmMessagebox("Dieser Tisch ist nicht mehr vorhanden!", "Fehler bei der Zimmerzuordnung", 5, 1)
                    myMessageBox.ShowDialog()
                    frmTischplan.Tischplan.Abbrechen4()
                    Exit Sub
                Else

                    Dim zimmernr As Long = frmTischplan.Tischplan.ausgewaehlte_Zimmerzuordnung()

                    ' Zero selected plus a caption without "/" means nothing to link and nothing
                    ' to dissolve, so the press ends with a warning.
                    If zimmernr = 0 Then
                        If bSender.xtext.IndexOf("/") = -1 Then
                            Dim myMessageBox As New frmMessagebox("Bitte wählen Sie ein Zimmer / einen Stammgast aus!", "Tischplan", 4, 1)
                            myMessageBox.ShowDialog()
                            If Tischfarbe_rot Then
                                Me.ForeColor = Color.Red
                            End If
                            bSender.xStartColor = origStartColor
                            bSender.xEndColor = origEndColor
                            bSender.ForeColor = origForecolor
                            Exit Sub
                        Else
                            stammgast_da = True
                            'Zimmer wurde bereits aufgehoben und muss neu angemeldet werden
                        End If
                    End If

                    'Wenn Tisch bereits anderem Zimmer zugeordnet
                    frmTischplan.Tischplan.Tischauf_Zimmer = False

                    ' Tischauf_Zimmer is cleared just before this call. When the call returns
                    ' True, its value afterwards selects between the table-side and the room-side
                    ' warning.
                    If frmTischplan.Tischplan.Zimmer_Tisch_zugeordnet(tischNr, zimmernr) Then

                        ' With a real selection, an existing link on either side is refused and
                        ' the room list is reloaded.
                        If stammgast_da = False Then

                            If frmTischplan.Tischplan.Tischauf_Zimmer Then       'Wenn Tisch auf Zimmer angemeldet werden soll und Tisch bereits mit einem Zimmer verknüpft ist - dann Warnung!
                                Dim myMessageBox As New frmMessagebox("Tischnummer " & tischNr & " ist bereits mit einem Zimmer/Stammgast verknüpft!", "Tischplan", 4, 1)
                                myMessageBox.ShowDialog()
                                frmTischplan.Tischplan.Abbrechen5()
                                frmTischplan.Tischplan.lstZimmer_neu()
                            Else                                                'Wenn Zimmer auf Tisch angemeldet werden soll und Zimmer bereits mit einem Tisch verknüpft ist - dann Warnung!
                                Dim myMessageBox As New frmMessagebox("Zimmernummer " & zimmernr & " ist bereits mit einem Tisch verknüpft!", "Tischplan", 4, 1)
                                myMessageBox.ShowDialog()
                                frmTischplan.Tischplan.Abbrechen5()
                                frmTischplan.Tischplan.lstZimmer_neu()
                            End If
                            If Tischfarbe_rot Then
                                Me.ForeColor = Color.Red
                            End If
                            bSender.xStartColor = origStartColor
                            bSender.xEndColor = origEndColor
                            bSender.ForeColor = origForecolor
                            Exit Sub
                        Else
                            ' Reached when the selection is 0 and the caption holds "/"; the
                            ' linked number is read back from the caption.
                            Dim indexA, indexB, differenz As Integer
                            Dim stammgastname As String
                            indexA = bSender.text.IndexOf("/")
                            indexB = bSender.text.IndexOf("-")
                            differenz = indexB - indexA
                            ' The number starts four characters after "/" and is differenz - 5
                            ' long. For example, "/" at 3 and "-" at 12 give Substring(7, 4). CLng
                            ' below throws when those characters are not a number.
                            stammgastname = bSender.text.Substring(indexA + 4, differenz - 5)
                            ' When the caption's number matches the linked one, flags are set to
                            ' dissolve the link. An occupied table linked to a regular guest must
                            ' be settled first. The flags are acted on by the
                            ' Tischzusammenaufheben block after this mode chain.
                            If frmTischplan.Tischplan.Tischnr_Zimmerauslesen(tischNr) = CLng(stammgastname) Then
                                If frmTischplan.Tischplan.Tisch_belegt(tischNr) Then
                                    If frmTischplan.Tischplan.Zimmernr_istStammgast(stammgastname) Then
                                        Dim myMessageBox As New frmMessagebox("Bitte rechnen Sie zuerst den Stammgast ab!", "Tischplan", 4, 1)
                                        myMessageBox.ShowDialog()
                                        If Tischfarbe_rot Then
                                            Me.ForeColor = Color.Red
                                        End If
                                        bSender.xStartColor = origStartColor
                                        bSender.xEndColor = origEndColor
                                        bSender.ForeColor = origForecolor
                                        Exit Sub

                                    Else
                                        ' Both flags together send the dissolve block to
                                        ' Abbrechen_nachZuordnungloeschen rather than to the
                                        ' joined-table reset.
                                        frmTischplan.Tischplan.Tischzusammenaufheben = True
                                        frmTischplan.Tischplan.Zimmerzuordnungaufheben = True
                                    End If
                                Else
                                    frmTischplan.Tischplan.Tischzusammenaufheben = True
                                    frmTischplan.Tischplan.Zimmerzuordnungaufheben = True

                                End If
                            End If

                        End If

                    End If

                    ' Skipped when an existing link is being dissolved; only real selections are
                    ' saved.
                    If stammgast_da = False Then
                        ' A plain room and a regular guest go through the same number checks; a
                        ' regular guest additionally requires a free table.
                        If frmTischplan.Tischplan.Zimmernr_istStammgast(zimmernr) = False Then

                            ' When the table number differs from the room number, the table must
                            ' not already be registered as a room table or a guest table. Equal
                            ' numbers skip both checks.
                            If Trim(tischNr) <> zimmernr Then               'Wenn der Tisch nicht wie das Zimmer durchnummeriert ist - Warnung!
                                If frmTischplan.Tischplan.Tischnummer_alsZimmervorhanden(tischNr) Then
                                    Dim myMessageBox As New frmMessagebox("Dieser Tisch ist einem Zimmer/Stammgast zugeordnet!", "Fehler bei der Tischanmeldung", 5, 1)
                                    myMessageBox.ShowDialog()
                                    If Tischfarbe_rot Then
                                        Me.ForeColor = Color.Red
                                    End If
                                    bSender.xStartColor = origStartColor
                                    bSender.xEndColor = origEndColor
                                    bSender.ForeColor = origForecolor
                                    Exit Sub
                                End If



                                If frmTischplan.Tischplan.Tischnummer_alsGastvorhanden(tischNr) Then
                                    Dim myMessageBox As New frmMessagebox("Dieser Tisch ist einem Zimmer/Stammgast zugeordnet!", "Fehler bei der Tischanmeldung", 5, 1)
                                    myMessageBox.ShowDialog()
                                    If Tischfarbe_rot Then
                                        Me.ForeColor = Color.Red
                                    End If
                                    bSender.xStartColor = origStartColor
                                    bSender.xEndColor = origEndColor
                                    bSender.ForeColor = origForecolor
                                    Exit Sub
                                End If

                            End If


                            ' After saving, the highlight is undone and Tisch_nicht_oeffnen is
                            ' set, so the following MouseUp does not open the table. MouseUp
                            ' clears the flag again.
                            frmTischplan.Tischplan.Zimmerzuordnung_speichern(tischNr, zimmernr)
                            If Tischfarbe_rot Then
                                Me.ForeColor = Color.Red
                            End If
                            bSender.xStartColor = origStartColor
                            bSender.xEndColor = origEndColor
                            bSender.ForeColor = origForecolor

                            ' This flag is what keeps MouseUp from treating the assignment press
                            ' as an opening press.
                            frmTischplan.Tischplan.Tisch_nicht_oeffnen = True

                            Exit Sub

                        Else

                            'Stammgast aufzumachen
                            If Trim(tischNr) <> zimmernr Then               'Wenn der Tisch nicht wie das Zimmer durchnummeriert ist - Warnung!
                                If frmTischplan.Tischplan.Tischnummer_alsZimmervorhanden(tischNr) Then
                                    Dim myMessageBox As New frmMessagebox("Dieser Tisch ist einem Zimmer/Stammgast zugeordnet!", "Fehler bei der Tischanmeldung", 5, 1)
                                    myMessageBox.ShowDialog()
                                    If Tischfarbe_rot Then
                                        Me.ForeColor = Color.Red
                                    End If
                                    bSender.xStartColor = origStartColor
                                    bSender.xEndColor = origEndColor
                                    bSender.ForeColor = origForecolor
                                    Exit Sub
                                End If

                                If frmTischplan.Tischplan.Tischnummer_alsGastvorhanden(tischNr) Then
                                    Dim myMessageBox As New frmMessagebox("Dieser Tisch ist einem Zimmer/Stammgast zugeordnet!", "Fehler bei der Tischanmeldung", 5, 1)
                                    myMessageBox.ShowDialog()
                                    If Tischfarbe_rot Then
                                        Me.ForeColor = Color.Red
                                    End If
                                    bSender.xStartColor = origStartColor
                                    bSender.xEndColor = origEndColor
                                    bSender.ForeColor = origForecolor
                                    Exit Sub
                                End If

                            End If

                            ' Regular guests can be linked only to tables that are not occupied.
                            If frmTischplan.Tischplan.Tisch_belegt(tischNr) Then
                                Dim myMessageBox As New frmMessagebox("Bereits belegte Tische können nicht mit einem Stammgast verknüpft werden!", "Tischplan", 3, 1)
                                myMessageBox.ShowDialog()
                                If Tischfarbe_rot Then
                                    Me.ForeColor = Color.Red
                                End If
                                bSender.xStartColor = origStartColor
                                bSender.xEndColor = origEndColor
                                bSender.ForeColor = origForecolor
                                Exit Sub

                            Else
                                ' Same save-and-restore sequence as the room case, ending with
                                ' Tisch_nicht_oeffnen set for the coming MouseUp.
                                frmTischplan.Tischplan.Zimmerzuordnung_speichern(tischNr, zimmernr)
                                If Tischfarbe_rot Then
                                    Me.ForeColor = Color.Red
                                End If
                                bSender.xStartColor = origStartColor
                                bSender.xEndColor = origEndColor
                                bSender.ForeColor = origForecolor

                                frmTischplan.Tischplan.Tisch_nicht_oeffnen = True

                                Exit Sub
                            End If

                        End If
                    End If


                End If
            End If

            'Wenn Tische/Zimmer-Zusammenlegung aufgehoben werden soll
            If frmTischplan.Tischplan.Tischzusammenaufheben Then
                ' Dissolve step, driven by flags that room-assignment mode or other code has set.
                ' With Zimmerzuordnungaufheben the link for tischNr is cancelled; otherwise the
                ' joined tables are read and reset. Either way the next MouseUp does not open the
                ' table.
                If frmTischplan.Tischplan.Zimmerzuordnungaufheben Then
                    frmTischplan.Tischplan.Abbrechen_nachZuordnungloeschen(tischNr)
                    frmTischplan.Tischplan.Tisch_nicht_oeffnen = True
                Else

                    ' The control itself and its tag are handed over so the plan can find the
                    ' tables joined with this one.
                    frmTischplan.Tischplan.TischZugehoerigkeit_auslesen(sender, bSender.Tag)
                    frmTischplan.Tischplan.Abbrechen2()
                    frmTischplan.Tischplan.Tisch_nicht_oeffnen = True

                End If
                Exit Sub

                'Wenn Button gedreht werden soll
            ElseIf frmTischplan.Tischplan.Winkel Then
                ' Only rectangle tables can be turned; oButtonAussehen 1 is the ellipse.
                If oButtonAussehen = 1 Then
                    Dim myMessageBox As New frmMessagebox("Es können nur eckige Buttons gedreht werden!", "Tischplan", 4, 1)
                    myMessageBox.ShowDialog()
                    Exit Sub
                End If
                ' The name is read before the control is disposed, because Winkel_aendern is
                ' addressed by name.
                Dim RotButton As String = bSender.Name
                bSender.Dispose(True)

                ' clsRotieren.aktRotButton holds the name of the table last turned, and holds
                ' "Button" when none has been. The first turn, or a repeat on the same table,
                ' calls Winkel_aendern with False. Switching to another table records the new name
                ' and passes True.
                Select Case clsRotieren.aktRotButton
                    Case "Button"
                        clsRotieren.aktRotButton = RotButton
                        frmTischplan.Tischplan.Winkel_aendern(RotButton, False)
                    Case Else
                        Select Case RotButton
                            Case clsRotieren.aktRotButton
                                frmTischplan.Tischplan.Winkel_aendern(RotButton, False)
                            Case Else
                                clsRotieren.aktRotButton = RotButton
                                frmTischplan.Tischplan.Winkel_aendern(RotButton, True)
                        End Select
                End Select
                ' Marks the plan as changed so the turn is treated as an unsaved edit.
                frmTischplan.Tischplan.Tischplan_geaendert = True
                Exit Sub

                'Wenn Button verschoben werden soll
            ElseIf frmTischplan.Tischplan.Verschieben Then
                ' Move mode only records the start. The original position is kept for MouseUp to
                ' restore, and the grab point for MouseMove; the moving itself happens in
                ' MouseMove.
                OBXanfang = bSender.Left
                OBYanfang = bSender.Top
                MoveMouseDown = True
                ' e is relative to this control, so MoveX/MoveY are the grab point inside the
                ' table.
                MoveX = e.X
                MoveY = e.Y

                'Wenn Button verändert werden soll
            ElseIf frmTischplan.Tischplan.Veraendern Then
                ' Resize mode records the grab point and start size, and re-reads the minimum size
                ' so that clsMaximieren values changed since construction apply.
                MoveX = e.X
                MoveY = e.Y
                obWidth = bSender.width
                obHeight = bSender.height
                'Minimalen Weite und Höhe neu festlegen, wenn Größe verändert wurde
                obuttonMindestWidth = (clsMaximieren.Tischlaenge)
                obuttonMindestHeight = (clsMaximieren.Tischhoehe)

            Else
                ' Plain open mode: shows this table's split tables, then refuses tables without a
                ' number, joined tables and tables no longer present. It checks that any room or
                ' regular-guest link matches and records the number in clsAktuellerTisch. The
                ' opening itself happens on MouseUp.
                Dim tSender As String = bSender.Tag
                frmTischplan.Tischplan.RundeKommatische_sichtbar(bSender.Name)

                ' With ExitOvalbutton set nothing is checked here, and execution falls through to
                ' the pressed-state drawing.
                If frmTischplan.Tischplan.ExitOvalbutton Then
                Else
                    If Button_enabled(tSender) Then
                        If Trim(bSender.text) = "" Then
                            Dim myMessageBox As New frmMessagebox("Bitte geben Sie für diesen Tisch eine Tischnummer an!", "Fehler bei der Tischanmeldung", 5, 1)
                            myMessageBox.ShowDialog()

                            bSender.xStartColor = origStartColor
                            bSender.xEndColor = origEndColor
                            bSender.ForeColor = origForecolor
                            Exit Sub
                        End If
                        'Wenn der Tisch zusammengelegt ist
                        If frmTischplan.Tischplan.zusammengelegtenTisch_ausgeben(bSender.Name) Then
                            Dim myMessageBox As New frmMessagebox("Dieser Tisch wurde mit einem anderen zusammengelegt!", "Fehler bei der Tischanmeldung", 5, 1)
                            myMessageBox.ShowDialog()
                            frmTischplan.Tischplan.Abbrechen3()
                            Exit Sub
                        End If
                        'Wenn Tisch nicht vorhanden, abbrechen
                        If frmTischplan.Tischplan.Tischnummer_vorhanden(tischNr) = False Then
                            Dim myMessageBox As New frmMessagebox("Dieser Tisch ist nicht mehr vorhanden!", "Fehler bei der Tischanmeldung", 5, 1)
                            myMessageBox.ShowDialog()
                            ' Both refusals cancel through Abbrechen3, leaving the highlight for
                            ' MouseUp to restore.
                            frmTischplan.Tischplan.Abbrechen3()
                            Exit Sub
                        End If

                        'Wenn Zimmer bereits geöffnet - Prüfung ob Zimmer bereits geöffnet
                        If frmTischplan.Tischplan.Zimmer_grafisch_aufgebaut Then
                            ' Whether the room view is built only changes the wording and whether
                            ' a plain zero link warns. Both branches refuse a zero link and a link
                            ' to a different number; the latter also cancels via
                            ' Abbrechen_nachZuordnungloeschen.
                            If frmTischplan.Tischplan.Tischnummer_alsZimmervorhanden(tischNr) Then
                                Dim zimmernr As Long = frmTischplan.Tischplan.Tischnr_Zimmerauslesen(tischNr)

                                ' A zero link on a table registered as a room means the link was
                                ' dissolved, or that the table must be opened through its room
                                ' button.
                                If zimmernr = 0 Then
                                    If bSender.text.IndexOf("/") <> -1 Then
                                        Dim myMessageBox As New frmMessagebox("Zuordnung für Tisch " & tischNr & " wurde aufgehoben, bitte über den zugehörigen Zimmerbutton öffnen!", "Fehler bei der Tischanmeldung", 5, 1)
                                        myMessageBox.ShowDialog()
                                        If Tischfarbe_rot Then
                                            Me.ForeColor = Color.Red
                                        End If
                                        bSender.xStartColor = origStartColor
                                        bSender.xEndColor = origEndColor
                                        bSender.ForeColor = origForecolor
                                        frmTischplan.Tischplan.Abbrechen5()
                                    Else
                                        Dim myMessageBox As New frmMessagebox("Bitte über den zugehörigen Zimmerbutton öffnen!", "Fehler bei der Tischanmeldung", 5, 1)
                                        myMessageBox.ShowDialog()
                                        If Tischfarbe_rot Then
                                            Me.ForeColor = Color.Red
                                        End If
                                        bSender.xStartColor = origStartColor
                                        bSender.xEndColor = origEndColor
                                        bSender.ForeColor = origForecolor
                                    End If
                                    Exit Sub
                                End If
                                ' A table registered as a room opens here only when the linked
                                ' number equals the table number. Table 12 linked to 12 passes; 12
                                ' linked to 15 is refused.
                                If zimmernr <> CLng(tischNr) Then
                                    Dim myMessageBox As New frmMessagebox("Dieser Tisch ist einem Zimmer/Stammgast zugeordnet!", "Fehler bei der Tischanmeldung", 5, 1)
                                    myMessageBox.ShowDialog()
                                    frmTischplan.Tischplan.Abbrechen_nachZuordnungloeschen(tischNr)
                                    frmTischplan.Tischplan.Tisch_nicht_oeffnen = False
                                    Exit Sub
                                End If
                            End If
                        Else
                            'Wenn Zimmer nicht grafisch aufgebaut - Prüfung auf bereits geöffneten Zimmerbutton
                            If frmTischplan.Tischplan.Tischnummer_alsZimmervorhanden(tischNr) Then
                                Dim zimmernr As Long = frmTischplan.Tischplan.Tischnr_Zimmerauslesen(tischNr)

                                If zimmernr = 0 Then
                                    If bSender.text.IndexOf("/") <> -1 Then
                                        Dim myMessageBox As New frmMessagebox("Zuordnung für Tisch " & tischNr & " wurde aufgehoben!", "Fehler bei der Tischanmeldung", 5, 1)
                                        myMessageBox.ShowDialog()
                                        If Tischfarbe_rot Then
                                            Me.ForeColor = Color.Red
                                        End If
                                        bSender.xStartColor = origStartColor
                                        bSender.xEndColor = origEndColor
                                        bSender.ForeColor = origForecolor
                                        frmTischplan.Tischplan.Abbrechen5()
                                    End If
                                    Exit Sub
                                End If

                                If zimmernr <> CLng(tischNr) Then
                                    Dim myMessageBox As New frmMessagebox("Dieser Tisch ist einem Zimmer/Stammgast zugeordnet!", "Fehler bei der Tischanmeldung", 5, 1)
                                    myMessageBox.ShowDialog()
                                    frmTischplan.Tischplan.Abbrechen_nachZuordnungloeschen(tischNr)
                                    frmTischplan.Tischplan.Tisch_nicht_oeffnen = False
                                    Exit Sub
                                End If

                            End If
                        End If
                        ' Same checks as for rooms, applied to tables registered as regular-guest
                        ' tables.
                        If frmTischplan.Tischplan.Stammgast_grafisch_aufgebaut Then
                            If frmTischplan.Tischplan.Tischnummer_alsGastvorhanden(tischNr) Then
                                Dim zimmernr As Long = frmTischplan.Tischplan.Tischnr_Zimmerauslesen(tischNr)

                                If zimmernr = 0 Then
                                    If bSender.text.IndexOf("/") <> -1 Then
                                        Dim myMessageBox As New frmMessagebox("Zuordnung für Tisch " & tischNr & " wurde aufgehoben, bitte über den zugehörigen Stammgastbutton öffnen!", "Fehler bei der Tischanmeldung", 5, 1)
                                        myMessageBox.ShowDialog()
                                        If Tischfarbe_rot Then
                                            Me.ForeColor = Color.Red
                                        End If
                                        bSender.xStartColor = origStartColor
                                        bSender.xEndColor = origEndColor
                                        bSender.ForeColor = origForecolor
                                        frmTischplan.Tischplan.Abbrechen5()
                                    Else
                                        Dim myMessageBox As New frmMessagebox("Bitte über den zugehörigen Stammgastbutton öffnen!", "Fehler bei der Tischanmeldung", 5, 1)
                                        myMessageBox.ShowDialog()
                                        If Tischfarbe_rot Then
                                            Me.ForeColor = Color.Red
                                        End If
                                        bSender.xStartColor = origStartColor
                                        bSender.xEndColor = origEndColor
                                        bSender.ForeColor = origForecolor
                                    End If
                                    Exit Sub
                                End If
                                If zimmernr <> CLng(tischNr) Then
                                    Dim myMessageBox As New frmMessagebox("Dieser Tisch ist einem Zimmer/Stammgast zugeordnet!", "Fehler bei der Tischanmeldung", 5, 1)
                                    myMessageBox.ShowDialog()
                                    frmTischplan.Tischplan.Abbrechen_nachZuordnungloeschen(tischNr)
                                    frmTischplan.Tischplan.Tisch_nicht_oeffnen = False
                                    Exit Sub
                                End If
                            End If
                        Else
                            'Wenn Zimmer nicht grafisch aufgebaut - Prüfung auf bereits geöffneten Zimmerbutton
                            If frmTischplan.Tischplan.Tischnummer_alsGastvorhanden(tischNr) Then
                                Dim zimmernr As Long = frmTischplan.Tischplan.Tischnr_Zimmerauslesen(tischNr)

                                If zimmernr = 0 Then
                                    If bSender.text.IndexOf("/") <> -1 Then
                                        Dim myMessageBox As New frmMessagebox("Zuordnung für Tisch " & tischNr & " wurde aufgehoben!", "Fehler bei der Tischanmeldung", 5, 1)
                                        myMessageBox.ShowDialog()
                                        If Tischfarbe_rot Then
                                            Me.ForeColor = Color.Red
                                        End If
                                        bSender.xStartColor = origStartColor
                                        bSender.xEndColor = origEndColor
                                        bSender.ForeColor = origForecolor
                                        frmTischplan.Tischplan.Abbrechen5()
                                    End If
                                    Exit Sub
                                End If
                                If zimmernr <> CLng(tischNr) Then
                                    Dim myMessageBox As New frmMessagebox("Dieser Tisch ist einem Zimmer/Stammgast zugeordnet!", "Fehler bei der Tischanmeldung", 5, 1)
                                    myMessageBox.ShowDialog()
                                    frmTischplan.Tischplan.Abbrechen_nachZuordnungloeschen(tischNr)
                                    frmTischplan.Tischplan.Tisch_nicht_oeffnen = False
                                    Exit Sub
                                End If
                            End If
                        End If
                        Dim intzf As Long
                        intzf = tischNr * 100
                        ' Captions starting with "," are sub-tables, and their current number
                        ' becomes Aktueller_Splittisch followed by the caption. The caption is not
                        ' blank here, because blank captions exited above.
                        If Trim(bSender.text.Substring(0, 1)) = "," Then
                            Dim teil As String = "" & clsAktuellerTisch.Aktueller_Splittisch & "" & Trim(bSender.text) & ""
                            clsAktuellerTisch.Aktuelle_Tischnummer = teil
                        Else
                            clsAktuellerTisch.Aktuelle_Tischnummer = Trim(tischNr)

                        End If
                        Exit Sub
                    End If
                End If
            End If
            ' Reached only on paths that did not exit above, such as move mode, resize mode, a
            ' Zusatz tag or a set ExitOvalbutton. It paints a pressed look straight onto the
            ' control, inset by one pixel, which the Refresh below replaces with a normal Paint.
            Dim g As Graphics = CreateGraphics()
            Dim sz As SizeF = g.MeasureString(xtext, Font)

            'Herausfinden, ob Button geklickt (nach unten gedrückt)
            g.Clear(BackColor)
            If oButtonAussehen = 1 Then
                g.FillEllipse(ButtonBrush, 1, 1, width - 2, height - 2)
                If HaveFocus And xShowFocus Then
                    g.DrawEllipse(FocusPen, 3, 3, width - 6, height - 6)
                End If
            Else
                g.FillRectangle(ButtonBrush, 1, 1, width - 2, height - 2)
                If HaveFocus And xShowFocus Then
                    g.DrawRectangle(FocusPen, 3, 3, width - 6, height - 6)
                End If
            End If

            g.DrawString(xtext, Font, TextBrush, (width - sz.Width) / 2, (height - sz.Height) / 2)

            ' Captions not starting with "," record their table number as Aktueller_Splittisch,
            ' which later sub-table presses prefix to their own caption.
            If bSender.text = "" Then
                Me.Refresh()
                Exit Sub
            Else
                If Trim(bSender.text.Substring(0, 1)) = "," Then
                Else
                    ' tischNr is the value read from the tag before the Try, not the caption.
                    clsAktuellerTisch.Aktueller_Splittisch = tischNr
                End If
            End If
            Me.Refresh() 'Wird die obere Schrift wieder angezeigt
        Catch ex As Exception
            ' Any error ends the plan session. The message depends on Datenbank_nichtgefunden;
            ' then "E" is passed as the table number, and the plan is reset and closed. MouseMove
            ' and MouseUp handle errors the same way.
            If frmTischplan.Tischplan.Datenbank_nichtgefunden Then
                'Datenbank wurde nicht gefunden / steht beim falschen Pfad
                Dim myMessageBox As New frmMessagebox("Es konnte keine Verbindung zur Datenbank hergestellt werden! " & ex.Message & "!", "Tischplan", 2, 1)
                myMessageBox.ShowDialog()
                frmTischplan.Tischplan.Tischnummer_uebergeben("E")
                frmTischplan.Tischplan.Abbrechen2()
                frmTischplan.Tischplan.Close()
            Else
                'Allgemeiner Fehler wenn Datei nicht gefunden
                Dim myMessageBox As New frmMessagebox("Es ist ein allgemeiner Fehler aufgetreten: " & ex.Message & "!", "Tischplan", 2, 1)
                myMessageBox.ShowDialog()
                frmTischplan.Tischplan.Tischnummer_uebergeben("E")
                frmTischplan.Tischplan.Abbrechen2()
                frmTischplan.Tischplan.Close()

            End If
        End Try
    End Sub
    ''' <summary>
    ''' Handles both drags. Moving adds the offset from the grab point to Left/Top, and because e is
    ''' relative to the moving control, the grab point stays under the cursor. Grabbed at (10, 5), a
    ''' mouse at (14, 5) moves the table 4 to the right, after which the cursor is again at (10, 5)
    ''' inside it.
    ''' </summary>
    Private Sub OvalButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Try
            If MoveMouseDown Then
                Dim bSender As OvalButton = sender
                bSender.BringToFront()
                ' Each move event applies only the remaining offset; no accumulated total is kept.
                bSender.Left = bSender.Left + (e.X - MoveX)
                bSender.Top = bSender.Top + (e.Y - MoveY)
            End If

            ' Resizing needs the left button. It is refused for joined tables, for tables already
            ' past the scaled plan limits and for turned tables listed in clsRotierteButtons.
            If frmTischplan.Tischplan.Veraendern Then
                If e.Button <> MouseButtons.Left Then
                    Exit Sub
                End If
                Dim bSender As OvalButton = sender
                'Zusammengelegte Tische nicht ändern
                If frmTischplan.Tischplan.zusammengelegteTische_ausgeben(Trim(bSender.Name)) Then
                    Exit Sub
                End If
                ' Replaced at once by the shared list, which may be Nothing; the loop below checks
                ' for that.
                Dim rotButtonArray As New ArrayList
                rotButtonArray = clsRotierteButtons.Rotierte_Buttons

                ' The product is stored in an Integer, so a fractional limit is rounded to
                ' nearest.
                Dim maxbreite As Integer = maxXPosition * frmTischplan.Tischplan.Faktor_Maximieren 'eigentlich 490
                Dim maxhoehe As Integer = maxYPosition * frmTischplan.Tischplan.Faktor_MaximierenY
                If bSender.Left + bSender.width > maxbreite Then
                    Exit Sub
                End If
                If bSender.Top + bSender.height > maxhoehe Then
                    Exit Sub
                End If
                If IsNothing(rotButtonArray) Then
                Else
                    ' A name match ends the event, so turned tables keep their size.
                    For Each buttonez As String In rotButtonArray
                        If buttonez = bSender.Name Then
                            Exit Sub
                        End If
                    Next
                End If

                Dim obuttonWidth As Integer
                Dim obuttonHeight As Integer
                bSender.BringToFront()
                ' Names starting with "Zusa" get small fixed minimums, 12 for an ellipse and 3
                ' otherwise; tables use the clsMaximieren minimum. Substring(0, 4) needs a name of
                ' at least four characters.
                If bSender.Name.Substring(0, 4) = "Zusa" Then 'Zusatzbuttons aufmachen
                    If oButtonAussehen = 1 Then
                        obuttonWidth = 12
                        obuttonHeight = 12
                    Else
                        obuttonWidth = 3
                        obuttonHeight = 3
                    End If

                Else
                    obuttonWidth = obuttonMindestWidth
                    obuttonHeight = obuttonMindestHeight
                End If
                'Tisch nach unten vergrößern
                If (e.Y - MoveY) > (obuttonHeight - obHeight) Then
                    ' The delta is measured from the MouseDown point, because the control's origin
                    ' does not move while resizing. The new size is taken only if it exceeds the
                    ' minimum: with obHeight 35 and minimum 20, a delta of -10 gives 25. A delta
                    ' of -20 keeps the height and raises it to 20 only if it is already below
                    ' that.
                    bSender.height = obHeight + (e.Y - MoveY)
                    'Tischgröße kleiner als Minimalhöhe wird abgefangen
                Else
                    If bSender.height < obuttonHeight Then
                        bSender.height = obuttonHeight
                    End If
                End If
                'Tisch nach rechts vergrößern
                If (e.X - MoveX) > (obuttonWidth - obWidth) Then
                    ' Same rule for the width, growing to the right from the start width.
                    bSender.width = obWidth + (e.X - MoveX)
                    'Tischgröße kleiner als Minimalbreite wird abgefangen
                Else
                    If bSender.width < obuttonWidth Then
                        bSender.width = obuttonWidth
                    End If
                End If
            End If
        Catch ex As Exception
            If frmTischplan.Tischplan.Datenbank_nichtgefunden Then
                'Datenbank wurde nicht gefunden / steht beim falschen Pfad
                Dim myMessageBox As New frmMessagebox("Es konnte keine Verbindung zur Datenbank hergestellt werden! " & ex.Message & "!", "Tischplan", 2, 1)
                myMessageBox.ShowDialog()
                frmTischplan.Tischplan.Tischnummer_uebergeben("E")
                frmTischplan.Tischplan.Abbrechen2()
                frmTischplan.Tischplan.Close()
            Else
                'Allgemeiner Fehler wenn Datei nicht gefunden
                Dim myMessageBox As New frmMessagebox("Es ist ein allgemeiner Fehler aufgetreten: " & ex.Message & "!", "Tischplan", 2, 1)
                myMessageBox.ShowDialog()
                frmTischplan.Tischplan.Tischnummer_uebergeben("E")
                frmTischplan.Tischplan.Abbrechen2()
                frmTischplan.Tischplan.Close()

            End If
        End Try

    End Sub
    ''' <summary>
    ''' Ends every press. It repaints, raises MouseUp and then Click, stops dragging, pulls the
    ''' table back inside the plan, checks the position with ButtonPosition_pruefen, and saves the
    ''' position or size. In plain open mode it then restores the highlight, verifies the link,
    ''' passes the table number on and closes the plan.
    ''' </summary>
    Private Sub OvalButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Dim bSender As OvalButton = sender
        Dim maxbreite As Integer
        Dim maxhoehe As Integer
        ' Replaced by the shared list inside the Try, and may end up as Nothing.
        Dim rotButtonArray As New ArrayList
        Dim rButton As String
        Dim tischNr As String = frmTischplan.Tischplan.ButtonTag_Bezeichnungauslesen(Trim(bSender.Tag))

        Try
            rotButtonArray = clsRotierteButtons.Rotierte_Buttons

            ' The repaint comes first, so the pressed look drawn in MouseDown is replaced before
            ' any dialog opens.
            Me.Refresh()
            RaiseEvent MouseUp()
            RaiseEvent Click()

            ' Clearing the flag stops later MouseMove events from dragging.
            MoveMouseDown = False
            bSender.BringToFront()

            ' Clamp to the plan. Negative coordinates go to 0. At or past the scaled right or
            ' bottom limit, a resize shrinks the size to fit and a move shifts the table back.
            ' Example: limit 490, Left 450, width 60 gives width 40 when resizing and Left 430
            ' when moving.
            If bSender.Left < 0 Then
                bSender.Left = 0
            End If
            If bSender.Top < 0 Then
                bSender.Top = 0
            End If
            maxbreite = maxXPosition * frmTischplan.Tischplan.Faktor_Maximieren 'eigentlich 490
            maxhoehe = maxYPosition * frmTischplan.Tischplan.Faktor_MaximierenY

            'Wenn Button aus der Tischansicht geschoben wird
            If bSender.Left + bSender.width >= maxbreite Then
                ' In resize mode the table keeps its left edge and loses width. The width setter
                ' rejects results below 1.
                If frmTischplan.Tischplan.Veraendern Then
                    bSender.width = maxbreite - bSender.Left
                End If
                bSender.Left = maxbreite - bSender.width
            End If

            If bSender.Top + bSender.height >= maxhoehe Then
                If frmTischplan.Tischplan.Veraendern Then
                    bSender.height = maxhoehe - bSender.Top
                End If
                bSender.Top = maxhoehe - bSender.height
            End If


            ' "Zusa" elements skip the position check.
            If bSender.Name.Substring(0, 4) = "Zusa" Then
            Else
                'Testung ob Neuanmeldung oder Umbuchung z.B. von Tisch auf Zimmer
                If bSender.text.IndexOf("/") = -1 Then
                    ' The last ButtonPosition_pruefen argument tells whether the caption contains
                    ' "/", that is, whether the table carries a link.
                    frmTischplan.Tischplan.ButtonPosition_pruefen(bSender.Left, bSender.Top, bSender.width, bSender.height, bSender.Name, sender, True, tischNr, False)
                Else
                    frmTischplan.Tischplan.ButtonPosition_pruefen(bSender.Left, bSender.Top, bSender.width, bSender.height, bSender.Name, sender, True, tischNr, True)
                End If
            End If

            'Wenn er nicht zu nah an einem anderen Tisch vorbeigeschoben wurde

            If Not frmTischplan.Tischplan.Tischzusammen Then        'Wenn nicht zusammengelegt

                'Wenn alles verschoben werden soll
                If frmTischplan.Tischplan.Verschieben Then

                    ' Tischzusammen is read right after ButtonPosition_pruefen. When it is False
                    ' the drop is stored here; sub-tables follow through Kommatische_verschieben,
                    ' and move mode stays on for further moves.
                    frmTischplan.Tischplan.PositionsaenderungSpeichern(bSender.Left, bSender.Top, bSender.Tag)
                    frmTischplan.Tischplan.Kommatische_verschieben(Trim(bSender.Tag), True)
                    frmTischplan.Tischplan.Verschieben = True

                    'Wenn alles verändert werden soll
                ElseIf frmTischplan.Tischplan.Veraendern Then

                    ' Turned tables are skipped, matching MouseMove, which never resizes them.
                    ' GroessenaenderungSpeichern below takes height before width.
                    If IsNothing(rotButtonArray) Then
                    Else
                        For Each rButton In rotButtonArray
                            If rButton = bSender.Name Then
                                Exit Sub
                            End If
                        Next
                    End If
                    '-----------------------------------
                    'Unterprogramm Grösse verändern
                    '-----------------------------------


                    frmTischplan.Tischplan.GroessenaenderungSpeichern(bSender.height, bSender.width, bSender.Tag, 1)
                    ' Sub-tables are moved after the size change too, since their position depends
                    ' on the table's outline.
                    frmTischplan.Tischplan.Kommatische_verschieben(Trim(bSender.Tag), True)
                    frmTischplan.Tischplan.Veraendern = True
                    frmTischplan.Tischplan.Tischplan_geaendert = True

                End If

                'Wenn Tisch zusammengelegt werden soll und nicht zusammengelegt wurde
            Else

                ' A set Tischzusammen puts the table back to where the move started, then the join
                ' attempt is cancelled and the flag cleared.
                bSender.Left = OBXanfang
                bSender.Top = OBYanfang
                ' Abbrechen_nachzusammenlegen runs before the flag is cleared, so it still sees
                ' the join state.
                frmTischplan.Tischplan.Abbrechen_nachzusammenlegen()
                frmTischplan.Tischplan.Tischzusammen = False

                ' Tisch_nichtzusammengelegt decides whether the current mode stays on with all
                ' buttons re-enabled, or the mode is cancelled and the extra elements are
                ' disabled.
                If frmTischplan.Tischplan.Tisch_nichtzusammengelegt Then
                    If frmTischplan.Tischplan.Veraendern Then
                        frmTischplan.Tischplan.Veraendern = True
                        frmTischplan.Tischplan.alleButtons_enablen()
                    ElseIf frmTischplan.Tischplan.Verschieben Then
                        frmTischplan.Tischplan.Verschieben = True
                        frmTischplan.Tischplan.alleButtons_enablen()
                    End If
                Else
                    If frmTischplan.Tischplan.Veraendern Then
                        frmTischplan.Tischplan.Abbrechen()
                    ElseIf frmTischplan.Tischplan.Verschieben Then
                        frmTischplan.Tischplan.Abbrechen()
                    End If
                    frmTischplan.Tischplan.Zusatzelemente_disablen()
                End If
            End If

            ' "Zusa" elements go behind the tables after every press.
            If bSender.Name.Substring(0, 4) = "Zusa" Then
                bSender.SendToBack()
            End If

            ' Highlight undo for plain open mode, unless Tisch_nicht_oeffnen was set during
            ' MouseDown. Both branches restore the same colours; the red branch sets ForeColor to
            ' Red first.
            If Not frmTischplan.Tischplan.Tischnummer And Not frmTischplan.Tischplan.Einfaerben And Not frmTischplan.Tischplan.Tisch_Komma And Not frmTischplan.Tischplan.Winkel And Not frmTischplan.Tischplan.Veraendern And Not frmTischplan.Tischplan.Einfaerben_beginn And Not frmTischplan.Tischplan.Tisch_nicht_oeffnen Then
                If Tischfarbe_rot Then
                    Me.ForeColor = Color.Red

                    bSender.xStartColor = origStartColor
                    bSender.xEndColor = origEndColor
                    bSender.ForeColor = origForecolor
                Else

                    bSender.xStartColor = origStartColor
                    bSender.xEndColor = origEndColor
                    bSender.ForeColor = origForecolor
                End If
                ' Clearing the flag ends the red state of this press.
                Tischfarbe_rot = False
            End If
            ' Opening needs no mode at all and no Tisch_nicht_oeffnen. The caption decides the
            ' bill target: a plain caption must equal tischNr and have no link, and a caption with
            ' "/" must still be linked to this table. Any mismatch warns and cancels.
            If Not frmTischplan.Tischplan.Tischnummer And Not frmTischplan.Tischplan.Loeschen And Not frmTischplan.Tischplan.Einfaerben And Not frmTischplan.Tischplan.Tisch_Komma And Not frmTischplan.Tischplan.Tischzusammenaufheben And Not frmTischplan.Tischplan.Winkel And Not frmTischplan.Tischplan.Verschieben And Not frmTischplan.Tischplan.Veraendern And Not frmTischplan.Tischplan.Einfaerben_beginn And Not frmTischplan.Tischplan.Tisch_nicht_oeffnen Then
                Dim lokalTischNr As String
                If bSender.text.IndexOf("/") <> -1 Then

                    Dim IndexA As Integer = bSender.text.IndexOf("/")
                    Dim IndexB As Integer = bSender.text.IndexOf("-")
                    If IndexA + 2 >= IndexB Then
                    Else
                        ' Takes the text between "/" and "-", leaving out the character just
                        ' before "-": "/" at 4 and "-" at 9 give Substring(5, 3). When "-" is at
                        ' most two places after "/", lokalTischNr stays unset.
                        lokalTischNr = bSender.text.Substring(IndexA + 1, IndexB - IndexA - 2)
                    End If
                Else
                    ' A plain caption is compared as trimmed text with tischNr.
                    lokalTischNr = Trim(bSender.text)
                End If
                ' Equal text means a plain table. It opens only when no room is linked, and
                ' Rechnungstraeger_uebergeben gets 0.
                If lokalTischNr = tischNr Then

                    ' A link that appeared after the caption was set is reported, and the press is
                    ' cancelled.
                    If frmTischplan.Tischplan.Tischnr_Zimmerauslesen(tischNr) = 0 Then
                        frmTischplan.Tischplan.Rechnungstraeger_uebergeben(0)
                    Else
                        Dim myMessageBox As New frmMessagebox("Neue Zuordnung für Tisch " & tischNr & " vorhanden!", "Tischplan", 4, 1)
                        myMessageBox.ShowDialog()
                        frmTischplan.Tischplan.Tisch_nicht_oeffnen = False
                        frmTischplan.Tischplan.Abbrechen5()
                        Exit Sub
                    End If
                Else
                    Dim vglstring As String
                    vglstring = lokalTischNr
                    ' The first three characters are dropped before the lookup. Substring(3)
                    ' throws for shorter text, which the Catch reports.
                    vglstring = vglstring.Substring(3)
                    ' The link is accepted only if the room still points at this table number.
                    If frmTischplan.Tischplan.Zimmernr_Tischauslesen(vglstring) = CLng(tischNr) Then
                        frmTischplan.Tischplan.Rechnungstraeger_uebergeben(vglstring)
                    Else
                        Dim myMessageBox As New frmMessagebox("Zuordnung für Tisch " & tischNr & " wurde geändert / aufgehoben!", "Tischplan", 4, 1)
                        myMessageBox.ShowDialog()
                        frmTischplan.Tischplan.Tisch_nicht_oeffnen = False
                        frmTischplan.Tischplan.Abbrechen5()
                        Exit Sub
                    End If

                End If
                ' Opening: hands over the number, resets the plan, saves the database, restores
                ' the highlight and closes the plan form.
                frmTischplan.Tischplan.Tischnummer_uebergeben(tischNr)
                frmTischplan.Tischplan.Abbrechen2()
                frmTischplan.Tischplan.Datenbank_sichern()
                If Tischfarbe_rot Then
                    Me.ForeColor = Color.Red


                    bSender.xStartColor = origStartColor
                    bSender.xEndColor = origEndColor
                    bSender.ForeColor = origForecolor
                Else

                    bSender.xStartColor = origStartColor
                    bSender.xEndColor = origEndColor
                    bSender.ForeColor = origForecolor

                End If
                Tischfarbe_rot = False

                ' Both branches close the plan form.
                If frmTischplan.Tischplan.mitKellnerschloss Then
                    frmTischplan.Tischplan.Close()
                Else
                    frmTischplan.Tischplan.Close()
                End If
            End If
            ' Tisch_nicht_oeffnen lasts for one press: it is cleared on every MouseUp that gets
            ' this far.
            frmTischplan.Tischplan.Tisch_nicht_oeffnen = False
        Catch ex As Exception
            If frmTischplan.Tischplan.Datenbank_nichtgefunden Then
                'Datenbank wurde nicht gefunden / steht beim falschen Pfad
                Dim myMessageBox As New frmMessagebox("Es konnte keine Verbindung zur Datenbank hergestellt werden! " & ex.Message & "!", "Tischplan", 2, 1)
                myMessageBox.ShowDialog()
                frmTischplan.Tischplan.Tischnummer_uebergeben("E")
                frmTischplan.Tischplan.Abbrechen2()
                frmTischplan.Tischplan.Close()
            Else
                'Allgemeiner Fehler wenn Datei nicht gefunden
                Dim myMessageBox As New frmMessagebox("Es ist ein allgemeiner Fehler aufgetreten: " & ex.Message & "!", "Tischplan", 2, 1)
                myMessageBox.ShowDialog()
                frmTischplan.Tischplan.Tischnummer_uebergeben("E")
                frmTischplan.Tischplan.Abbrechen2()
                frmTischplan.Tischplan.Close()

            End If
        End Try

    End Sub


    ''' <summary>
    ''' Every resize that reaches here sets the size back to xWidth × xHeight through the width and
    ''' height setters. Size changes made elsewhere, such as the designer Size, therefore do not
    ''' stick. What it draws here is unturned, so Paint draws the table again after it (turned).
    ''' </summary>
    Private Sub OvalButton_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        Dim g As Graphics = CreateGraphics()
        Dim sz As SizeF = g.MeasureString(xtext, Font)
        ' Assigning the size the base control already has raises no further Resize, so this
        ' settles after at most one repeat.
        width = xWidth
        height = xHeight
        g.Clear(BackColor)
        If oButtonAussehen = 1 Then
            ' Drawn at the full box without the one-pixel inset used by the pressed look.
            g.FillEllipse(ButtonBrush, 0, 0, xWidth, xHeight)
        Else
            g.FillRectangle(ButtonBrush, 0, 0, xWidth, xHeight)
        End If

        g.DrawString(xtext, Font, TextBrush, (width - sz.Width) / 2, (height - sz.Height) / 2)
        Refresh()
    End Sub

    Private Sub OvalButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' A new bitmap of the bounding-box size each time. All drawing goes into it, and each
        ' branch copies it to the screen in one step.
        back_buffer = New Bitmap(xWidth, xHeight)
        Dim g As Graphics = Graphics.FromImage(back_buffer)
        ' The path becomes the control's Region, so the clickable and visible area follows the
        ' drawn shape.
        Dim gpath As New Drawing2D.GraphicsPath
        Dim format As New StringFormat()
        format.Alignment = StringAlignment.Center

        Dim bSender As OvalButton = sender
        ' Measured on the bitmap graphics, so the centring below uses the same font metrics as the
        ' drawing.
        Dim sz As SizeF = g.MeasureString(xtext, Font)
        Dim rect1 As Rectangle

        g.Clear(BackColor)

        Dim sFarbe As Color = bSender.xStartColor
        Dim eFarbe As Color = bSender.xEndColor
        Dim sFarbeI As Integer = sFarbe.ToArgb
        Dim eFarbeI As Integer = eFarbe.ToArgb


        ' When both colours are in the listed ARGB set, the border brush becomes black. It stays
        ' black until ReCreateBrushes runs again.
        If sFarbeI = -65536 Or sFarbeI = -4565549 Or sFarbeI = -32640 Or sFarbeI = -65281 Then
            If eFarbeI = -65536 Or eFarbeI = -4565549 Or eFarbeI = -32640 Or eFarbeI = -65281 Then
                FocusBrush = New SolidBrush(Color.Black)
            End If
        End If
        ' Ellipse: anti-aliased fill, a border two pixels in (skipped for "Zusa" names), and a
        ' Region of the same ellipse, so clicks in the corners do not reach this control.
        If oButtonAussehen = 1 Then
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.FillEllipse(ButtonBrush, 0, 0, xWidth, xHeight)

            If bSender.Name.Substring(0, 4) = "Zusa" Then
            Else
                ' The border uses FocusBrush, so its colour is the inverse or reversed gradient
                ' chosen in ReCreateBrushes.
                g.DrawEllipse(New Pen(FocusBrush), 2, 2, width - 4, height - 4)
            End If

            If HaveFocus And ShowFocus Then
                g.DrawEllipse(New Pen(FocusBrush), 2, 2, width - 4, height - 4)
            End If
            ' The Region is reset on every paint, so a size change is followed by the new outline.
            gpath.AddEllipse(0, 0, xWidth, xHeight)
            Dim Regionbnew As New Region(gpath)
            Me.Region = Regionbnew
        Else
            ' Outside resize mode, a rectangle table that overhangs the scaled plan limits is
            ' pulled back and its new position saved. Any repaint can therefore move it.
            If frmTischplan.Tischplan.Veraendern Then
            Else
                Dim OBposneu As Boolean = False
                Dim maxbreiteOB As Integer = maxXPosition * frmTischplan.Tischplan.Faktor_Maximieren
                Dim maxhoeheOB As Integer = maxYPosition * frmTischplan.Tischplan.Faktor_MaximierenY
                ' Uses xWidth, the bounding box, so a turned table is kept inside by its full box.
                If bSender.Left + xWidth > maxbreiteOB Then
                    bSender.Left = maxbreiteOB - xWidth
                    OBposneu = True
                End If

                If bSender.Top + xHeight > maxhoeheOB Then
                    bSender.Top = maxhoeheOB - xHeight
                    OBposneu = True
                End If
                If OBposneu Then
                    frmTischplan.Tischplan.PositionsaenderungSpeichern(bSender.Left, bSender.Top, bSender.Tag)
                End If
            End If


            ' At 0 and 180 degrees the rectangle is drawn unturned, and the caption is added by
            ' the shared step at the end.
            If aktWinkel = 0 Or aktWinkel = 180 Then
                'Kein Winkel
                g.FillRectangle(ButtonBrush, 0, 0, xWidth, xHeight)
                If bSender.Name.Substring(0, 4) = "Zusa" Then
                Else
                    g.DrawRectangle(New Pen(FocusBrush), 2, 2, width - 4, height - 4)
                End If

                If HaveFocus And ShowFocus Then
                    g.DrawRectangle(New Pen(FocusBrush), 2, 2, width - 4, height - 4)
                End If
                ' rect1 is kept for the shared caption step, which lays text out inside it.
                rect1 = New Rectangle(0, 0, xWidth, xHeight)
                gpath.AddRectangle(rect1)
                Dim Regionbnew As New Region(gpath)
                Me.Region = Regionbnew
            Else
                'Winkel
                Dim g2 As Graphics = Graphics.FromImage(back_buffer)
                ' g2 draws into the same back buffer as g; only g2 carries the rotation transform.
                g2.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

                Dim sz2 As SizeF = g2.MeasureString(xtext, Font)

                g2.Clear(BackColor)

                ' At 90 degrees xWidth/xHeight already hold the swapped size, so the rectangle is
                ' drawn upright at that size without a transform.
                If aktWinkel = 90 Then
                    'Neuer 90°-Winkel-Button

                    g.FillRectangle(ButtonBrush, 0, 0, xWidth, xHeight)

                    If bSender.Name.Substring(0, 4) = "Zusa" Then
                    Else
                        g.DrawRectangle(New Pen(FocusBrush), 2, 2, width - 4, height - 4)
                    End If

                    If HaveFocus And ShowFocus Then
                        g.DrawRectangle(New Pen(FocusBrush), 2, 2, width - 4, height - 4)
                    End If

                    'Neuer Button für Komma-Tische (besondere Formatierung)
                    If bSender.text.IndexOf("/") = -1 Then
                        ' Plain captions are centred in the box. Captions with "/" are drawn into
                        ' a rectangle from (2, 2), centred horizontally and wrapped by DrawString.
                        g.DrawString(xtext, Font, TextBrush, (width - sz.Width) / 2, (height - sz.Height) / 2)
                    Else
                        ' All three size cases use the same rectangle and format.
                        If CSng(Oheight / clsFaktor.FaktorX) < 30 Then
                            Dim rectF As New RectangleF(2, 2, width, height)
                            g.DrawString(xtext, Font, TextBrush, rectF, format)
                        ElseIf CSng(Owidth / clsFaktor.FaktorX) < 30 Then
                            Dim rectF As New RectangleF(2, 2, width, height)
                            g.DrawString(xtext, Font, TextBrush, rectF, format)
                        Else
                            Dim rectF As New RectangleF(2, 2, width, height)
                            g.DrawString(xtext, Font, TextBrush, rectF, format)
                        End If
                    End If


                    ' The Region matches the full upright box.
                    rect1 = New Rectangle(0, 0, xWidth, xHeight)
                    gpath.AddRectangle(rect1)
                    Dim Regionbnew As New Region(gpath)
                    Me.Region = Regionbnew
                    g.Dispose()

                    '..and last but not least copy the buffer over the control
                    e.Graphics.DrawImageUnscaled(back_buffer, 0, 0)
                    Exit Sub
                Else

                    Dim aussenpath As New Drawing2D.GraphicsPath
                    Dim matrix As New Drawing2D.Matrix
                    ' The rectangle is translated, then turned about its new origin. Up to 90
                    ' degrees the shift is a2, the height's sine leg, which brings the turned
                    ' bottom-left corner to x = 0. Above that the origin moves to (xWidth, b2).
                    ' The chosen x shift is left in clsRotieren.ErsterWert.
                    If aktWinkel < 91 Then
                        g2.TranslateTransform(CInt(a2), 0)
                        clsRotieren.ErsterWert = 0


                    Else
                        g2.TranslateTransform(xWidth, CInt(b2))
                        clsRotieren.ErsterWert = xWidth


                    End If
                    g2.RotateTransform(aktWinkel)

                    ' Filled at the unturned size Owidth × Oheight; the transform maps it into the
                    ' xWidth × xHeight box.
                    g2.FillRectangle(ButtonBrush, 0, 0, Owidth, Oheight)

                    If aktWinkel < 91 Then
                        If bSender.Name.Substring(0, 4) = "Zusa" Then
                        Else
                            ' The border is drawn in the rotated space, so it turns with the
                            ' table.
                            g2.DrawRectangle(New Pen(FocusBrush), 2, 2, Owidth - 4, Oheight - 4)
                        End If

                        If bSender.text.IndexOf("/") = -1 Then
                            ' Plain captions are drawn after ResetTransform, so they stay
                            ' horizontal and centred in the box. Captions with "/" are drawn
                            ' before the reset, so they turn with the table.
                            g2.ResetTransform()
                            g2.DrawString(xtext, Font, TextBrush, (width - sz2.Width) / 2, (height - sz2.Height) / 2)

                        Else
                            If CSng(Oheight / clsFaktor.FaktorX) < 30 Then
                                Dim rectF As New RectangleF(2, 2, Owidth, Oheight)
                                g2.DrawString(xtext, Font, TextBrush, rectF, format)
                                g2.ResetTransform()
                            ElseIf CSng(Owidth / clsFaktor.FaktorX) < 30 Then
                                Dim rectF As New RectangleF(2, 2, Owidth, Oheight)
                                g2.DrawString(xtext, Font, TextBrush, rectF, format)
                                g2.ResetTransform()
                            Else
                                Dim rectF As New RectangleF(2, 2, Owidth, Oheight)
                                g2.DrawString(xtext, Font, TextBrush, rectF, format)
                                g2.ResetTransform()
                            End If
                        End If
                        ' The Region is built from the same rectangle with the same translate and
                        ' rotate, so the clickable area matches the turned table as drawn.
                        rect1 = New Rectangle(0, 0, Owidth, Oheight)
                        aussenpath.AddRectangle(rect1)

                        ' These must match the TranslateTransform and RotateTransform used for
                        ' drawing, or the clip would cut the drawn table.
                        matrix.Translate(CInt(a2), 0)
                        matrix.Rotate(aktWinkel)
                        aussenpath.Transform(matrix)
                        Dim Regionbnew As New Region(aussenpath)
                        Me.Region = Regionbnew
                        g2.Dispose()

                        '..and last but not least copy the buffer over the control
                        e.Graphics.DrawImageUnscaled(back_buffer, 0, 0)
                        Exit Sub
                    Else
                        If bSender.Name.Substring(0, 4) = "Zusa" Then
                            g2.DrawRectangle(New Pen(FocusBrush), 2, 2, Owidth - 4, Oheight - 4)

                        End If

                        ' Above 90 degrees the caption is drawn untransformed and centred in the
                        ' box.
                        g2.ResetTransform()
                        g2.DrawString(xtext, Font, TextBrush, (width - sz2.Width) / 2, (height - sz2.Height) / 2)

                        rect1 = New Rectangle(0, 0, Owidth, Oheight)
                        aussenpath.AddRectangle(rect1)
                        ' Mirrors the drawing transform for angles above 90 degrees.
                        matrix.Translate(xWidth, CInt(b2))

                        matrix.Rotate(aktWinkel)
                        aussenpath.Transform(matrix)

                        Dim Regionbnew As New Region(aussenpath)
                        Me.Region = Regionbnew
                        g2.Dispose()

                        '..and last but not least copy the buffer over the control
                        e.Graphics.DrawImageUnscaled(back_buffer, 0, 0)
                        Exit Sub
                    End If


                End If
            End If

        End If

        'Text oder Bild wieder aufzeichnen
        If oButtonAussehen = 1 Then
            ' Shared caption step for the ellipse and the 0/180-degree rectangle. With a centred
            ' StringFormat, the point form centres the caption on x = width / 2.
            g.DrawString(xtext, Font, TextBrush, width / 2, (height - sz.Height) / 2, format)
        Else
            If bSender.text.IndexOf("/") = -1 Then
                ' A plain caption is laid out in rect1 from the vertical centre, centred
                ' horizontally.
                Dim rectF As New RectangleF(rect1.X, (height - sz.Height) / 2, rect1.Width, rect1.Height)
                g.DrawString(xtext, Font, TextBrush, rectF, format)

            Else
                ' Captions with "/" are placed by size. If height / FaktorX is below 25 (for
                ' example 30 / 1.5 = 20), the text is centred and lowered by 10. Otherwise, if
                ' width / FaktorX is below 55, it starts 10 below the top. Larger tables centre
                ' it.
                If CSng(height / clsFaktor.FaktorX) < 25 Then
                    Dim rectF As New RectangleF(rect1.X, (height - sz.Height) / 2 + 10, rect1.Width, rect1.Height)
                    g.DrawString(xtext, Font, TextBrush, rectF, format)
                Else
                    If CSng(width / clsFaktor.FaktorX) < 55 Then
                        Dim rectF As New RectangleF(rect1.X, rect1.Y + 10, rect1.Width, rect1.Height)
                        g.DrawString(xtext, Font, TextBrush, rectF, format)
                    Else
                        Dim rectF As New RectangleF(rect1.X, (height - sz.Height) / 2, rect1.Width, rect1.Height)
                        g.DrawString(xtext, Font, TextBrush, rectF, format)
                    End If
                End If
            End If
        End If
        ' Only g is disposed; the back buffer stays referenced in back_buffer until the next Paint
        ' replaces it.
        g.Dispose()

        '..and last but not least copy the buffer over the control
        e.Graphics.DrawImageUnscaled(back_buffer, 0, 0)
    End Sub

    ''' <summary>
    ''' Focus changes only set the flag and repaint; Paint reads HaveFocus together with ShowFocus.
    ''' </summary>
    Private Sub OvalButton_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.GotFocus
        HaveFocus = False
        Refresh()
    End Sub
    Private Sub OvalButton_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LostFocus
        HaveFocus = False
        Refresh()
    End Sub

    ''' <summary>
    ''' Any ForeColor change rebuilds all brushes. This is what makes the colour-field swaps in the
    ''' mouse handlers visible when ForeColor is set after them.
    ''' </summary>
    Private Sub OvalButton_ForeColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ForeColorChanged
        ReCreateBrushes()
        Refresh()
    End Sub

#End Region

End Class
