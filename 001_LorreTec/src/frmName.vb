''' <summary>
''' Collects a short uppercase name from either the physical keyboard or an on-screen keyboard
''' control and returns it in the public TischName field. Keys from the on-screen keyboard are
''' replayed into the text box with SendKeys. Enter confirms the name; Escape or Cancel clears
''' TischName. The text box holds at most eight characters and forces upper case.
''' </summary>
Public Class frmName
    Public TischName As String


#Region "Subs & Funcions"

    Private Sub ctrlKeyBoard_UserKeyPressed(ByVal sender As Object, ByVal e As KeyboardClassLibrary.KeyboardEventArgs) Handles ctrlKeyBoard.UserKeyPressed
        ' Focus is set first because SendKeys types into whichever control has focus.
        txtName.Focus()
        If e.KeyboardKeyPressed = "{ENTER}" Then
            TischName = txtName.Text.Trim
            ' TischName is set before DialogResult, because setting DialogResult ends a modal
            ' dialog and the caller then reads TischName.
            Me.DialogResult = DialogResult.OK
        Else
            SendKeys.Send(e.KeyboardKeyPressed)
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
        TischName = txtName.Text.Trim
    End Sub

    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
        TischName = ""
        Me.Close()
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        ' Moves the caret to the end. A ninth character gives length 9, and Remove(8, 1) cuts it
        ' back to eight.
        txtName.Select(txtName.Text.Length, 0)
        If txtName.Text.Length > 8 Then
            txtName.Text = txtName.Text.Remove(txtName.Text.Length - 1, 1)
        End If

        ' Assigning Text runs this handler again, which then finds the text within eight
        ' characters and already uppercase.
        txtName.Text = txtName.Text.ToUpper
    End Sub

    Private Sub frmName_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtName.Focus()
        txtName.Text = ""
        txtName.Focus()

    End Sub

    Private Sub frmName_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        txtName.Focus()

    End Sub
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
        Me.btnOK.Text = clsTransTischplan.clsTrans.TransText(1045) ' OK
        Me.btnAbbrechen.Text = clsTransTischplan.clsTrans.TransText(1061) 'Cancel
        Me.Label1.Text = clsTransTischplan.clsTrans.TransText(1056) 'Name
    End Sub
#End Region

    Private Sub ctrlKeyBoard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctrlKeyBoard.Load

    End Sub

    Private Sub txtName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Escape and Enter reuse the Cancel and OK button handlers.
            btnAbbrechen_Click(sender, New System.EventArgs)
        End If
        If e.KeyCode = Keys.Enter Then
            btnOK_Click(sender, New System.EventArgs)
        End If

    End Sub
End Class
