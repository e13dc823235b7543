' Label subclass that paints its own text vertically in gold Arial, sized by Faktor and styled by
' Schrift.
Option Strict Off
Option Explicit On
Public Class clsLabeldrehen
    Inherits Label
    Private lblText As String
    Private XFaktor As Double
    Private lSchrift As Integer

    ''' <summary>
    ''' Text is kept in lblText, and the base Label text is left unchanged; Invalidate forces a
    ''' repaint so the new text shows.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return lblText
        End Get
        Set(ByVal value As String)
            lblText = value
            Invalidate()
        End Set
    End Property

    Public Property Faktor() As Double
        Get
            Return XFaktor
        End Get
        Set(ByVal value As Double)
            XFaktor = value
        End Set
    End Property

    Public Property Schrift() As Integer
        Get
            Return lSchrift
        End Get
        Set(ByVal value As Integer)
            lSchrift = value
        End Set
    End Property

    ''' <summary>
    ''' MyBase.OnPaint is not called, so only the text drawn here appears over the background.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim g = e.Graphics

        Dim sf As Font
        ' Schrift 0 gives regular, 1 bold, 2 italic, and any other value bold italic.
        If lSchrift = 0 Then
            ' Size is CInt(10 * Faktor), e.g. 1.26 gives 12.6, rounded to 13; Faktor 0 gives size
            ' 0, which the Font constructor rejects.
            sf = New Font("Arial", CInt(10 * Faktor), FontStyle.Regular)
        ElseIf lSchrift = 1 Then
            sf = New Font("Arial", CInt(10 * Faktor), FontStyle.Bold)
        ElseIf lSchrift = 2 Then
            sf = New Font("Arial", CInt(10 * Faktor), FontStyle.Italic)
        Else
            sf = New Font("Arial", CInt(10 * Faktor), FontStyle.Bold Or FontStyle.Italic)
        End If

        Dim sb As New SolidBrush(Color.Gold)

        Dim nominalWidth As New StringFormat(System.Drawing.StringFormatFlags.DirectionVertical)

        g.DrawString(Text, sf, sb, 0, 0, nominalWidth)

        sf.Dispose()
        sb.Dispose()
        nominalWidth.Dispose()

    End Sub
End Class
