' Shows a guest's info text together with the guest's name and room number, scaled to the screen.
' Each constructor first records the designer layout of every control, nested ones included, into
' the array c through Resize_urspruenglich. Maximieren then multiplies the form size and each
' recorded control's position, size and font by the factors from clsFaktor. The shared resize
' routines are Friend, so other code in the assembly can call them with its own layout array.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms

Public Class frmGastinfo
#Region "Windows"
    'Deklaration der Steuerelemente!
#Region "Controls"
    ''' <summary>
    ''' Layout table: row 0 holds the control name, rows 1 to 4 Left, Top, Width and Height, row 5
    ''' the font size and row 6 the font style as a number. Column 0 stays empty, and entries start
    ''' at column 1.
    ''' </summary>
    Private c(6, 0) As String
    Private xx As Long
    Private yy As Long

#End Region

#Region " Windows - Form-Funktionen - Automatisch von Windows erzeugter Code"

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        xx = Me.ClientSize.Width
        ' Client size is captured before Maximieren changes the form.
        yy = Me.ClientSize.Height

        ' Must run before Maximieren, which reads c. Recording the designer values first means
        ' scaling always starts from the original layout.
        Resize_urspruenglich(c, Me, xx, yy)
        Maximieren(Me, c)

    End Sub

    Public Sub New(ByVal gastText As String, ByVal gastName As String, ByVal gastZimmer As Double)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        xx = Me.ClientSize.Width
        yy = Me.ClientSize.Height

        Resize_urspruenglich(c, Me, xx, yy)
        Maximieren(Me, c)
        '----
        lblGastinfo.Text = gastText
        ' Example: gastName Guest and gastZimmer 12 give two lines, Guest and Zimmer: 12.
        lblGastname.Text = "" & gastName & "" & Environment.NewLine & "Zimmer: " & "" & gastZimmer & ""
    End Sub

#End Region

#Region "Sub/Function ----"
#Region "Sub/Function Resize"

    ''' <summary>
    ''' Appends one column per control and walks the tree depth-first, so a container's entry comes
    ''' before its children's. c is ByRef because ReDim Preserve replaces the array.
    ''' </summary>
    Friend Shared Sub Resize_urspruenglich(ByRef c(,) As String, ByVal ct As Control, ByVal w As Long, ByVal h As Long)

        Dim c1 As Control
        Dim anzahl_controls As Integer
        Dim letzter_eintrag As Integer


        For Each c1 In ct.Controls

            letzter_eintrag = c.GetUpperBound(1)

            ' ReDim Preserve can resize only the last dimension, which is why each control is
            ' stored as a column.
            ReDim Preserve c(6, letzter_eintrag + 1)

            c(0, letzter_eintrag + 1) = c1.Name
            c(1, letzter_eintrag + 1) = CStr(c1.Left)
            c(2, letzter_eintrag + 1) = CStr(c1.Top)
            c(3, letzter_eintrag + 1) = CStr(c1.Width)
            c(4, letzter_eintrag + 1) = CStr(c1.Height)
            c(5, letzter_eintrag + 1) = CStr(c1.Font.Size)
            c(6, letzter_eintrag + 1) = CStr(c1.Font.Style)

            anzahl_controls = c1.Controls.Count

            If anzahl_controls > 0 Then
                Resize_urspruenglich(c, c1, c1.Width, c1.Height)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Searches cm and its descendants for the control named s. It applies column n of c, scaling
    ''' by x horizontally and y vertically.
    ''' </summary>
    Private Shared Sub Resize_Controls(ByVal c(,) As String, ByVal cm As Control, ByVal s As String, ByVal n As Integer, _
                                ByVal x As Double, ByVal y As Double)

        Dim c1 As Control
        Dim schriftgrad As Single

        For Each c1 In cm.Controls
            If c1.Name = s Then
                c1.Left = CInt(CDbl(c(1, n)) * x)
                c1.Top = CInt(CDbl(c(2, n)) * y)
                c1.Width = CInt(CDbl(c(3, n)) * x)
                c1.Height = CInt(CDbl(c(4, n)) * y)

                ' Font size uses the smaller factor. Example: x 1.5 and y 1.2 turn a stored size
                ' of 10 into 12.
                If x < y Then
                    schriftgrad = CSng(CDbl(c(5, n)) * x)
                    ' Controls named ppgButton never get a scaled font above 13 points.
                    If c1.Name = "ppgButton" Then
                        If schriftgrad > 13 Then schriftgrad = 13
                    End If

                    c1.Font = New System.Drawing.Font(c1.Font.Name, schriftgrad)
                Else

                    schriftgrad = CSng(CDbl(c(5, n)) * y)
                    If c1.Name = "ppgButton" Then
                        If schriftgrad > 13 Then schriftgrad = 13
                    End If

                    c1.Font = New System.Drawing.Font(c1.Font.Name, schriftgrad)
                End If

                ' Only the plain Regular, Bold and Italic values are reapplied. Any other stored
                ' style keeps the style of the font built above from name and size alone.
                Select Case CInt(c(6, n))
                    Case CInt(System.Drawing.FontStyle.Regular)
                        c1.Font = New System.Drawing.Font(c1.Font, _
                        System.Drawing.FontStyle.Regular)
                    Case CInt(System.Drawing.FontStyle.Bold)
                        c1.Font = New System.Drawing.Font(c1.Font, _
                        System.Drawing.FontStyle.Bold)
                    Case CInt(System.Drawing.FontStyle.Italic)
                        c1.Font = New System.Drawing.Font(c1.Font, _
                        System.Drawing.FontStyle.Italic)
                End Select

                ' Stops scanning this container once the named control is handled. Its children
                ' are not searched here, since they have their own columns.
                Exit Sub

            End If

            ' Descends into each non-matching control, so nested controls are found by name.
            Resize_Controls(c, c1, s, n, x, y)

        Next c1
    End Sub

    ''' <summary>
    ''' Scales the form itself, then each recorded control from column 1 on. Example: fx 1.5 turns a
    ''' width of 400 into 600.
    ''' </summary>
    Friend Shared Sub Maximieren(ByVal frm As Form, ByVal c(,) As String)

        Dim fx As Double
        Dim fy As Double
        'Position des Formulars an den Bildschirm anpassen

        fx = clsFaktor.FaktorX
        fy = clsFaktor.FaktorY

        'Schriftgrößen und Ränder auf Formular
        frm.Width = CInt(frm.Width * fx)
        frm.Height = CInt(frm.Height * fy)


        For i As Integer = 1 To c.GetUpperBound(1)
            Resize_Controls(c, frm, c(0, i), i, fx, fy)
        Next

    End Sub

#End Region
#End Region

#End Region

#Region "Private Sub"
    Private Sub frmGastinfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
#End Region

End Class
