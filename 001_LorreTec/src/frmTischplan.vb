' Declares the fields of a Windows Forms form class: native imports of the Win32
' window-positioning and bit-block-copy functions with their flag constants, controls wired for
' event handling, public and private state values, and one ADO.NET adapter, DataSet and DataTable
' per data area. The class is Partial, so its methods and control setup live in other declarations
' of the same class and share every field here. Fields have no initializers, so numbers start at
' zero, Booleans at False, strings and objects at Nothing.
Imports System.Data.SqlClient
Imports System.Data
Imports System
Imports System.Object

Partial Public Class frmTischplan
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declare binds to the user32 export; every argument is passed ByVal as a 32-bit integer, and
    ''' the function returns nonzero on success and zero on failure.
    ''' </summary>
    Private Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" (
     ByVal hwnd As Int32, ByVal hWndInsertAfter As Int32,
     ByVal x As Int32, ByVal y As Int32,
     ByVal cx As Int32, ByVal cy As Int32,
     ByVal wFlags As Int32) As Int32

    ''' <summary>
    ''' The flags are single bits combined with Or; for example SWP_SHOWWINDOW Or SWP_NOMOVE Or
    ''' SWP_NOSIZE gives &amp;H43, which makes SetWindowPos ignore x, y, cx and cy and change only
    ''' z-order and visibility.
    ''' </summary>
    Private Const SWP_SHOWWINDOW As Int32 = &H40
    Private Const SWP_NOMOVE As Int32 = &H2
    Private Const SWP_NOSIZE As Int32 = &H1

    ''' <summary>
    ''' This raster operation copies source pixels straight to the destination without mixing them
    ''' with the pixels already there.
    ''' </summary>
    Private Const SRCCOPY As Int32 = &HCC0020 ' BitBlt dwRop parameter

    ''' <summary>
    ''' Copies a Width by Height block starting at (xSrc, ySrc) in the source device context to (x,
    ''' y) in the destination; device contexts are passed as IntPtr, and False signals failure.
    ''' </summary>
    Private Declare Function BitBlt Lib "gdi32.dll" Alias "BitBlt" (
    ByVal hdcDest As IntPtr, ByVal x As Int32, ByVal y As Int32,
    ByVal Width As Int32, ByVal Height As Int32, ByVal hdcSrc As IntPtr,
    ByVal xSrc As Int32, ByVal ySrc As Int32, ByVal dwRop As Int32) As Boolean

    ''' <summary>
    ''' Container for components that are not controls; the form can release them as a group by
    ''' disposing it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#Region "Hauptform Buttons"
    ''' <summary>
    ''' WithEvents lets Handles clauses attach event handlers to this field; assigning a new control
    ''' to the field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents btnErzeugen As System.Windows.Forms.Button

    Friend WithEvents btnVerschieben As System.Windows.Forms.Button

    Friend WithEvents btnRunderButton As System.Windows.Forms.Button

    Friend WithEvents btnVeraendern As System.Windows.Forms.Button

    Friend WithEvents cmdAbbrechen As System.Windows.Forms.Button

    Friend WithEvents rbNormal As System.Windows.Forms.RadioButton

    Friend WithEvents rbFlach As System.Windows.Forms.RadioButton

    Friend WithEvents chkBezeichnung As System.Windows.Forms.CheckBox

    Friend WithEvents cmdLoeschen As System.Windows.Forms.Button

    Friend WithEvents btnFarbauswahl As System.Windows.Forms.Button

    Friend WithEvents lblAktuelleFarbe As System.Windows.Forms.Label

    Friend WithEvents lblZweiteFarbe As System.Windows.Forms.Label

    Friend WithEvents btnTischnummer As System.Windows.Forms.Button

    Friend WithEvents btnRaumloeschen As System.Windows.Forms.Button

    Friend WithEvents btnRaumanlegen As System.Windows.Forms.Button

    Friend WithEvents btnKommatische As System.Windows.Forms.Button

    Friend WithEvents lblBediener As System.Windows.Forms.Label

    Friend WithEvents pnlRaum As System.Windows.Forms.Panel

    Friend WithEvents pnlTisch As System.Windows.Forms.Panel

    Friend WithEvents btnTischgestaltung As System.Windows.Forms.Button

    Friend WithEvents btnRaumgestaltung As System.Windows.Forms.Button

    Friend WithEvents btnRaumbeenden As System.Windows.Forms.Button


#End Region

    Friend WithEvents txtHoehe As System.Windows.Forms.TextBox

    Friend WithEvents txtLaenge As System.Windows.Forms.TextBox

    Friend WithEvents btnWinkel As System.Windows.Forms.Button

    Friend WithEvents txtWinkel As System.Windows.Forms.TextBox

    Friend WithEvents btnTextanlegen As System.Windows.Forms.Button

    Friend WithEvents btnTextverschieben As System.Windows.Forms.Button

    Friend WithEvents btnTextloeschen As System.Windows.Forms.Button

    Friend WithEvents txtText As System.Windows.Forms.TextBox

    Friend WithEvents chkFett As System.Windows.Forms.CheckBox

    Friend WithEvents chkKursiv As System.Windows.Forms.CheckBox

    Friend WithEvents chkTextdrehen As System.Windows.Forms.CheckBox

    Friend WithEvents btnBitmapanlegen As System.Windows.Forms.Button

    Friend WithEvents btnBitmaploeschen As System.Windows.Forms.Button

    Friend WithEvents btnBitmapverschieben As System.Windows.Forms.Button

    Friend WithEvents btnBitmapveraendern As System.Windows.Forms.Button

    ''' <summary>
    ''' The field has the same name as its type, so inside the class the bare name means the field
    ''' and the type must be written fully qualified, as here.
    ''' </summary>
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog

    Friend WithEvents btnKartei As System.Windows.Forms.Button

    Friend WithEvents btnZimmer As System.Windows.Forms.Button

    Friend WithEvents btnChip As System.Windows.Forms.Button

    Friend WithEvents btnFunktionen As System.Windows.Forms.Button

    Friend WithEvents btnRAUMbenennen As System.Windows.Forms.Button

    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button

    Friend WithEvents btnTEloeschen As System.Windows.Forms.Button

    Friend WithEvents btnTE9 As System.Windows.Forms.Button

    Friend WithEvents btnTE8 As System.Windows.Forms.Button

    Friend WithEvents btnTE6 As System.Windows.Forms.Button

    Friend WithEvents btnTE5 As System.Windows.Forms.Button

    Friend WithEvents btnTE4 As System.Windows.Forms.Button

    Friend WithEvents btnTE3 As System.Windows.Forms.Button

    Friend WithEvents btnTE2 As System.Windows.Forms.Button

    Friend WithEvents btnTE1 As System.Windows.Forms.Button

    Friend WithEvents btnTEKomma As System.Windows.Forms.Button

    Friend WithEvents btnTE0 As System.Windows.Forms.Button

    Friend WithEvents btnTE7 As System.Windows.Forms.Button

    Friend WithEvents btnTEok As System.Windows.Forms.Button


    ''' <summary>
    ''' Dynamic array with no bounds yet; it stays Nothing until ReDim or an assignment, and
    ''' indexing it before then throws NullReferenceException.
    ''' </summary>
    Public AlleTischnummern() As String
    Public sqlConnTP As clsSQLConnection

    ''' <summary>
    ''' Shared, so there is one slot for the whole class rather than one per form instance,
    ''' reachable as frmTischplan.Tischplan without an object reference.
    ''' </summary>
    Public Shared Tischplan As frmTischplan
    ''' <summary>
    ''' Long is a 64-bit signed integer in VB.NET, while Integer fields such as Raumnummer_GALRETOR
    ''' are 32-bit.
    ''' </summary>
    Public Tischnummer_GALRETOR As Long
    Public Tischnummer_Fkt_GALRETOR As Long
    Public Raumnummer_GALRETOR As Integer
    Public Rechnungstraeger_GALRETOR As Long
    Public aktueller_Bediener As String
    Public aktueller_Bediener2 As String
    Public txtBonst1 As String
    Public txtBonst2 As String
    Public txtBonst3 As String
    Public Bonsteuerung As Long
    Private fName As frmName
    Private vglButtonZimmer As System.Windows.Forms.Button
    Private Kassen_verzeichnis As String
    Private pnlRaumL As Integer
    Private pnlRaumT As Integer
    Private XAnfang As Integer
    Private YAnfang As Integer
    Private XEnde As Integer
    Private YEnde As Integer
    Private BXAnfang As Integer
    Private BYAnfang As Integer
    Private TischplanLeft As Integer
    Private TischplanTop As Integer
    Private buttonXPos As Integer
    Private buttonYPos As Integer
    Private cRow As DataRow
    Private startX As Integer
    Private startY As Integer
    Private endX As Integer
    Private endY As Integer
    Private GleicherRaum As Integer
    Private bHeight As Integer
    Private bWidth As Integer
    ''' <summary>
    ''' These Doubles start at 0.0, so any coordinate multiplied by them before they are assigned
    ''' comes out as 0.
    ''' </summary>
    Private FaktorAufloesungX As Double
    Private FaktorAufloesungY As Double
    Private XAufloesung As Double
    Private YAufloesung As Double
    Private lstZimmerindex As Integer
    Private Komma_Tischname As String

    Private aktuellgedrueckterZimmerbutton As Integer
    Private zButtonWidth As Integer
    Private zButtonHeight As Integer
    ''' <summary>
    ''' System.Int32 is the same type as Integer; the declaration differs only in spelling.
    ''' </summary>
    Public vglbelegteTischeDT As System.Int32
    Private AnzahlZimmer_gesamt As Integer
    Private AnzahlBelegtetische_gesamt As Integer
    Private aktuelleZimmerbuttonnummer As Integer
    ''' <summary>
    ''' Color is a structure whose default value is Color.Empty, not black, until one of these
    ''' fields is assigned.
    ''' </summary>
    Private origForecolor As Color
    Private origBackColor As Color
    Private origRaumForecolor As Color
    Private origRaumBackcolor As Color
    Private vglZimmeraktiv As Boolean
    Private belegterTischgastname As String
    Private bScreen As Boolean
    Private psZeile As Integer
    Private psSeite As Integer
    Private bnRekorr As Boolean
    Private lblSchrift As Single
    ''' <summary>
    ''' Int64 is the same type as Long.
    ''' </summary>
    Private TeilungsTischnummer As Int64
    Private xx As Int64
    Private yy As Int64
    Private MitBelegteTischeStarten As Boolean
    Public TischName As String
    Public bnTischnameInsert As Boolean
    Private Vollbild As Boolean
    Private nurEigeneTiChecked As Boolean
    Private nurEigeneTiVisible As Boolean
    Private NeuerRunderButton As OvalButton
    Private MoveMouseDown As Boolean
    Private MoveX As Single
    Private MoveY As Single
    ''' <summary>
    ''' Each data area below has its own adapter, DataSet and DataTable; an adapter's Fill loads
    ''' query rows into a table of a DataSet, and the DataTable field can keep a direct reference to
    ''' that table.
    ''' </summary>
    Private connButtonTP As SqlConnection
    Private allgemeinerDa As SqlDataAdapter
    Private dsAllgemein As DataSet
    Private dtAllgemein As DataTable

    ''' <summary>
    ''' A separate triple per area keeps each area's rows in its own DataSet, so clearing or
    ''' refilling one does not touch the rows of another.
    ''' </summary>
    Private buttonDa As SqlDataAdapter
    Private dsButtonsAuslesen As DataSet
    Private dtButtonsAuslesen As DataTable

    Private raumDa As SqlDataAdapter
    Private dsRaumAuslesen As DataSet
    Private dtRaumAuslesen As DataTable

    Private TischzusammenDA As SqlDataAdapter
    Private TischzusammenDS As DataSet
    Private TischzusammenDT As DataTable

    Private LabelDA As SqlDataAdapter
    Private LabelDS As DataSet
    Private LabelDT As DataTable

    Private bmpDA As SqlDataAdapter
    Private bmpDS As DataSet
    Private bmpDT As DataTable

    ''' <summary>
    ''' The Int32 field vglbelegteTischeDT, declared above, is a number and not part of this
    ''' DataTable triple despite the similar name.
    ''' </summary>
    Private belegteTischeDA As SqlDataAdapter
    Private belegteTischeDS As DataSet
    Private belegteTischeDT As DataTable

    Private belegteTischeTeilDA As SqlDataAdapter
    Private belegteTischeTeilDS As DataSet
    Private belegteTischeTeilDT As DataTable

    Private TischevernachlaessigtDA As SqlDataAdapter
    Private TischevernachlaessigtDS As DataSet
    Private TischevernachlaessigtDT As DataTable

    Private eingecheckteZimmerDA As SqlDataAdapter
    Private eingecheckteZimmerDS As DataSet
    Private eingecheckteZimmerDT As DataTable

    Private StammgaesteDA As SqlDataAdapter
    Private StammgaesteDS As DataSet
    Private StammgaesteDT As DataTable

    Private UebungskellnerDA As SqlDataAdapter
    Private UebungskellnerDS As DataSet
    Private UebungskellnerDT As DataTable

    Private ZimmerzuordnungDA As SqlDataAdapter
    Private ZimmerzuordnungDS As DataSet
    Private ZimmerzuordnungDT As DataTable
    ''' <summary>
    ''' A Bitmap holds GDI+ resources that are released by calling Dispose, not by setting the field
    ''' to Nothing.
    ''' </summary>
    Private formImage As Bitmap
End Class
