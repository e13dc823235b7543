Public Class frmProperty
    Private pButton As clsPropertyButton
    Private pRaum As clsPropertyRaum
    Private pTischplan As clsPropertyTischplan
    Private pTischzuordnung As clsPropertyZuordnung
    ''' <summary>
    ''' Stores the design-time layout, one column per control: row 0 is the name, rows 1 to 4 are
    ''' Left, Top, Width and Height, row 5 is the font size and row 6 is the font style. Column 0 is
    ''' never filled, because the first append goes to index 1.
    ''' </summary>
    Dim c(6, 0) As String
    Dim xx, yy As Long
    Dim SNummer As Integer
    ''' <summary>
    ''' Each Show method sets its own mode flag before opening the dialog. btnUebernehmen_Click
    ''' checks the flags in this order: Raum, Tischplanzuordnung, Tischplanzuordnung2,
    ''' Tisch_inklzuordnung. The first flag that is True decides what gets saved.
    ''' </summary>
    Dim Raum As Boolean = False
    Dim ArtikelZuordnung As Boolean = False
    Dim ArtikelZuordnungvonbis As Boolean = False
    Dim Tischplanzuordnung As Boolean = False
    Dim Tischplanzuordnung2 As Boolean = False
    Dim Tisch_inklzuordnung As Boolean = False
    Dim Warengruppe As Boolean = False

    ''' <summary>
    ''' These come from the optional arguments of Show. Groesse_nichtveraendern picks the save call
    ''' without dimensions for buttons that are neither round nor table buttons.
    ''' </summary>
    Dim Groesse_nichtveraendern As Boolean = False
    Dim Form_nichtveraendern As Boolean = False

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' The layout must be recorded before Maximieren runs, because scaling multiplies the
        ' recorded design values, not the current ones.
        xx = ClientSize.Width
        yy = ClientSize.Height
        Resize_urspruenglich(Me, xx, yy)
        Maximieren()

    End Sub

    Public Sub InitializeText()
        ppgButton.Text = clsTransTischplan.clsTrans.TransText(1060)
        btnUebernehmen.Text = clsTransTischplan.clsTrans.TransText(1061)
        btnAbbrechen.Text = clsTransTischplan.clsTrans.TransText(1062)

    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first and appends a column for every control, nested ones
    ''' included, with each parent recorded before its children. ReDim Preserve can only grow the
    ''' last dimension, which is why controls are stored as columns.
    ''' </summary>
    Private Sub Resize_urspruenglich(ByVal ct As Control, ByVal w As Long, ByVal h As Long)
        For Each ctlp As Control In ct.Controls
            Dim ub As Integer
            ub = c.GetUpperBound(1)
            ReDim Preserve c(6, ub + 1)
            c(0, ub + 1) = ctlp.Name
            c(1, ub + 1) = CStr(ctlp.Left)
            c(2, ub + 1) = CStr(ctlp.Top)
            c(3, ub + 1) = CStr(ctlp.Width)
            c(4, ub + 1) = CStr(ctlp.Height)
            c(5, ub + 1) = CStr(ctlp.Font.Size)
            c(6, ub + 1) = CStr(ctlp.Font.Style)
            If ctlp.Controls.Count > 0 Then Resize_urspruenglich(ctlp, ctlp.Width, ctlp.Height)
        Next
    End Sub

    ''' <summary>
    ''' Searches the tree depth-first for the control named s. When found, it scales the stored
    ''' values in column n: x for horizontal values, y for vertical ones, and the smaller factor for
    ''' the font size. Example: a stored size of 12 with x=1.5 and y=1.2 gives 14.4, which is capped
    ''' at 13 for the property grid.
    ''' </summary>
    Private Sub Resize_Controls(ByVal cm As Control, ByVal s As String, ByVal n As Integer, ByVal x As Double, ByVal y As Double)

        For Each ctlr As Control In cm.Controls
            If ctlr.Name = s Then
                Dim groe As Single
                ' Reading from c rather than from the control keeps repeated scaling from
                ' compounding.
                ctlr.Left = CInt(CDbl(c(1, n)) * x)
                ctlr.Top = CInt(CDbl(c(2, n)) * y)
                ctlr.Width = CInt(CDbl(c(3, n)) * x)
                ctlr.Height = CInt(CDbl(c(4, n)) * y)
                If x < y Then
                    groe = CSng(CDbl(c(5, n)) * x)
                    If ctlr.Name = "ppgButton" Then
                        If groe > 13 Then groe = 13
                    End If
                    ctlr.Font = New System.Drawing.Font(ctlr.Font.Name, groe)
                Else
                    groe = CSng(CDbl(c(5, n)) * y)
                    If ctlr.Name = "ppgButton" Then
                        If groe > 13 Then groe = 13
                    End If
                    ctlr.Font = New System.Drawing.Font(ctlr.Font.Name, groe)
                End If

                ' The font created above has regular style. Only the stored values 0, 1 and 2 are
                ' reapplied, so a combined style such as 3 stays regular.
                Select Case CInt(c(6, n))
                    Case 0
                        ctlr.Font = New System.Drawing.Font(ctlr.Font, FontStyle.Regular)
                    Case 1
                        ctlr.Font = New System.Drawing.Font(ctlr.Font, FontStyle.Bold)
                    Case 2
                        ctlr.Font = New System.Drawing.Font(ctlr.Font, FontStyle.Italic)
                End Select

                ' Exit For leaves only the loop at the current level. A matched control's children
                ' are not searched, since each of them is resized through its own column.
                Exit For
            Else
                Resize_Controls(ctlr, s, n, x, y)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scales the form by the global factors, then each recorded control in order. The loop starts
    ''' at 1 because column 0 is empty.
    ''' </summary>
    Private Sub Maximieren()
        Dim x As Double = clsFaktor.FaktorX
        Dim y As Double = clsFaktor.FaktorY

        Width = CInt(Width * x)
        Height = CInt(Height * y)

        For i As Integer = 1 To c.GetUpperBound(1)
            Resize_Controls(Me, c(0, i), i, x, y)
        Next
    End Sub

    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
        ' Cancelling tells the table plan to reactivate the room before the dialog closes, so
        ' nothing edited is saved.
        frmTischplan.Tischplan.nachAbbrechen_Raumaktivieren()
        Close()
    End Sub

    Private Sub btnUebernehmen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUebernehmen.Click

        If Raum = True Then
            RaumUebernehmen()
            Exit Sub
        End If

        If Tischplanzuordnung = True Then
            TischplanordnungUebernehmen()
            Exit Sub
        End If

        If Tischplanzuordnung2 = True Then
            TischplanordnungUebernehmen2()
            Exit Sub
        End If

        If Tisch_inklzuordnung = True Then
            TischmitZuordnung_uebernehmen()
            Exit Sub
        End If


        ' Color.FromArgb(c.ToArgb).ToArgb gives the same packed ARGB integer as c.ToArgb. The save
        ' methods take colors in this integer form.
        Dim color1 As System.Drawing.Color = pButton.Color1
        Dim bgKolor As Integer = System.Drawing.Color.FromArgb(color1.ToArgb).ToArgb

        color1 = pButton.Color2
        Dim bgKolor2 As Integer = System.Drawing.Color.FromArgb(color1.ToArgb).ToArgb

        color1 = pButton.ForeColor
        Dim scKolor As Integer = System.Drawing.Color.FromArgb(color1.ToArgb).ToArgb
        Dim nf As System.Drawing.Font = pButton.Schriftart

        Dim name As String = nf.Name
        Dim size As Single = nf.Size

        ' For round shapes, the fifth argument is 1, and for angular shapes it is 0. Round table
        ' buttons whose OriginalForm is 1 pass Breite first. Every other round case passes Hoehe
        ' first.
        If pButton.Rund = True Then
            If pButton.TischButton = 1 Then
                If pButton.OriginalForm = 1 Then
                    frmTischplan.Tischplan.ButtonAenderungenSpeichern(CInt(pButton.Breite), CInt(pButton.Hoehe), bgKolor, bgKolor2, 1, pButton.Tischnummer, pButton.Tag, name, size, scKolor)
                Else
                    frmTischplan.Tischplan.ButtonAenderungenSpeichern(CInt(pButton.Hoehe), CInt(pButton.Breite), bgKolor, bgKolor2, 1, pButton.Tischnummer, pButton.Tag, name, size, scKolor)
                End If
            Else
                frmTischplan.Tischplan.ButtonAenderungenSpeichern(CInt(pButton.Hoehe), CInt(pButton.Breite), bgKolor, bgKolor2, 1, pButton.Tischnummer, pButton.Tag, name, size, scKolor)
            End If

        Else

            ' Angular table buttons pass Breite first. Other angular buttons pass Hoehe first, or,
            ' when size changes are locked, call the overload that takes no dimensions.
            If pButton.TischButton = 1 Then
                frmTischplan.Tischplan.ButtonAenderungenSpeichern(CInt(pButton.Breite), CInt(pButton.Hoehe), bgKolor, bgKolor2, 0, pButton.Tischnummer, pButton.Tag, name, size, scKolor)
            Else
                If Groesse_nichtveraendern = True Then
                    frmTischplan.Tischplan.ButtonAenderungenSpeichern(bgKolor, bgKolor2, 0, pButton.Tischnummer, pButton.Tag, name, size, scKolor)
                Else
                    frmTischplan.Tischplan.ButtonAenderungenSpeichern(CInt(pButton.Hoehe), CInt(pButton.Breite), bgKolor, bgKolor2, 0, pButton.Tischnummer, pButton.Tag, name, size, scKolor)
                End If
            End If
        End If

        ' Only this path and RaumUebernehmen mark the plan as changed. The color-assignment and
        ' table-with-assignment paths close without setting this flag.
        frmTischplan.Tischplan.Tischplan_geaendert = True
        Close()

    End Sub

    '**************************
    Public Sub Show(ByVal Width As Integer, _
                    ByVal Height As Integer, _
                    ByVal Color1 As Integer, _
                    ByVal Color2 As Integer, _
                    ByVal Tischnr As String, _
                    ByVal Tischform As Integer, _
                    ByVal Tag As String, _
                    ByVal TischButton As Integer, _
                    ByVal AlleTischnummern As String(), _
                    ByVal Color3 As Integer, _
                    ByVal Schriftart As String, _
                    ByVal Schriftgroesse As Single, _
                    Optional ByVal KeineGroessenaenderung As Boolean = False, _
                    Optional ByVal KeineFormaenderung As Boolean = False)

        ' Tischform 1 maps to round (tagform 1). Any other value, such as 2, maps to angular
        ' (tagform 0).
        Groesse_nichtveraendern = KeineGroessenaenderung
        Form_nichtveraendern = KeineFormaenderung

        Dim tagform As Integer
        Dim tagform_rund As Boolean

        If Tischform = 1 Then
            tagform_rund = True
            tagform = 1
        Else
            tagform_rund = False
            tagform = 0
        End If

        ' Clearing Raum lets the apply handler reach the button path, unless another mode flag is
        ' still True.
        Raum = False
        pButton = New clsPropertyButton(Width, Height, Color1, Color2, Tischnr, tagform_rund, Tag, TischButton, tagform, AlleTischnummern, Color3, Schriftart, Schriftgroesse, Groesse_nichtveraendern, Form_nichtveraendern)
        ppgButton.SelectedObject = pButton
        ' ShowDialog blocks until the dialog closes. Saving happens inside it through the button
        ' handlers, so when Show returns, any changes are already stored.
        ShowDialog()
        Application.DoEvents()
    End Sub

    Public Sub Show_Raum(ByVal rIndex As Integer, _
                         ByVal rBezeichnung As String, _
                         ByVal Color1 As Integer, _
                         ByVal Color2 As Integer, _
                         ByVal Schriftart As String, _
                         ByVal Schriftgroesse As Single, _
                         ByVal randerStelle As String, _
                         ByVal hoechsteRaumnr As Integer)

        ' The room's current position and the highest room number go into the grid object. On
        ' apply, RaumUebernehmen compares the old and new positions to decide whether rooms must
        ' be reordered.
        Raum = True
        pRaum = New clsPropertyRaum(rBezeichnung, Color1, Color2, rIndex, Schriftart, Schriftgroesse, randerStelle, hoechsteRaumnr)
        ppgButton.SelectedObject = pRaum
        ShowDialog()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Both colour dialogs show the same kind of grid object. Only the flag differs, and it selects
    ''' Tischplanfarbe_zuweisen or Tischplanfarbe2_zuweisen on apply.
    ''' </summary>
    Public Sub Show_TischplanFarbzuordnung(ByVal Color1 As Integer)
        Tischplanzuordnung = True
        pTischplan = New clsPropertyTischplan(Color1)
        ppgButton.SelectedObject = pTischplan
        ShowDialog()
        Application.DoEvents()
    End Sub

    Public Sub Show_TischplanFarbzuordnung2(ByVal Color1 As Integer)
        Tischplanzuordnung2 = True
        pTischplan = New clsPropertyTischplan(Color1)
        ppgButton.SelectedObject = pTischplan
        ShowDialog()
        Application.DoEvents()
    End Sub

    Public Sub Show_TischmitZuordnung(ByVal Width As Integer, _
                    ByVal Height As Integer, _
                    ByVal Color1 As Integer, _
                    ByVal Color2 As Integer, _
                    ByVal Tag As String, _
                    ByVal Color3 As Integer, _
                    ByVal Schriftart As String, _
                    ByVal Schriftgroesse As Single)

        ' This mode edits size, colors and font but has no round or angular choice. Its save call
        ' passes no shape value.
        Tisch_inklzuordnung = True
        pTischzuordnung = New clsPropertyZuordnung(Width, Height, Color1, Color2, Tag, Color3, Schriftart, Schriftgroesse)
        ppgButton.SelectedObject = pTischzuordnung
        ShowDialog()
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' First saves the name, colors and font for the room at Raum_index, then reorders only if the
    ''' position moved. Example: OriginalPosition 2 and Position 4 calls
    ''' RaumindexAenderungenSpeichern(2, 4). Equal positions skip the call.
    ''' </summary>
    Private Sub RaumUebernehmen()

        Dim bgKolor As Integer = System.Drawing.Color.FromArgb(pRaum.BackColor.ToArgb).ToArgb
        Dim scKolor As Integer = System.Drawing.Color.FromArgb(pRaum.ForeColor.ToArgb).ToArgb
        Dim nf As System.Drawing.Font = pRaum.Schriftart
        Dim name As String = nf.Name
        Dim size As Single = nf.Size
        Dim AltePosition As Integer = CInt(pRaum.OriginalPosition)
        Dim NeuePosition As Integer = CInt(pRaum.Position)
        frmTischplan.Tischplan.RaumAenderungenSpeichern(pRaum.RaumBezeichnung, bgKolor, scKolor, size, name, pRaum.Raum_index)

        If AltePosition <> NeuePosition Then
            frmTischplan.Tischplan.RaumindexAenderungenSpeichern(AltePosition, NeuePosition)
        End If

        frmTischplan.Tischplan.Tischplan_geaendert = True
        Close()
    End Sub

    ''' <summary>
    ''' Only the background color is passed. The plan's changed flag is left untouched.
    ''' </summary>
    Private Sub TischplanordnungUebernehmen()

        Dim bgKolor As Integer = System.Drawing.Color.FromArgb(pTischplan.BackColor.ToArgb).ToArgb
        frmTischplan.Tischplan.Tischplanfarbe_zuweisen(bgKolor)

        Close()
    End Sub

    Private Sub TischplanordnungUebernehmen2()

        Dim bgKolor As Integer = System.Drawing.Color.FromArgb(pTischplan.BackColor.ToArgb).ToArgb
        frmTischplan.Tischplan.Tischplanfarbe2_zuweisen(bgKolor)

        Close()
    End Sub

    ''' <summary>
    ''' Uses the save overload without a shape argument, passing Hoehe before Breite, like most of
    ''' the button cases. The plan is not marked as changed here.
    ''' </summary>
    Private Sub TischmitZuordnung_uebernehmen()
        Dim bgKolor As Integer = System.Drawing.Color.FromArgb(pTischzuordnung.Color1.ToArgb).ToArgb
        Dim bgKolor2 As Integer = System.Drawing.Color.FromArgb(pTischzuordnung.Color2.ToArgb).ToArgb
        Dim scKolor As Integer = System.Drawing.Color.FromArgb(pTischzuordnung.ForeColor.ToArgb).ToArgb
        Dim nf As System.Drawing.Font = pTischzuordnung.Schriftart
        Dim name As String = nf.Name
        Dim size As Single = nf.Size

        frmTischplan.Tischplan.ButtonAenderungenSpeichern(pTischzuordnung.Hoehe, pTischzuordnung.Breite, bgKolor, bgKolor2, pTischzuordnung.Tag, name, size, scKolor)

        Close()
    End Sub


End Class
