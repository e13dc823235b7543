' Builds connection strings for the Tischplan database and loads query results into a DataSet.
' Credentials come either from constructor arguments or from lines in PARAMTP.INI, which
' ausgelesener_Text reads from the directory that GetAppDLLPath returns. CreateDataSet and
' CreateDataSet_alt each open a fresh SqlConnection from strConn, fill one named table and close
' the connection. They hand the connection, adapter, dataset and table back through ByRef
' parameters. A successful fill sets Verbindungbereitsaufgebaut, which stores its value in
' DidPreviouslyConnect.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Public Class clsSQLConnection
    Private ReadOnly key() As Byte = New Byte(23) {}
    Private ReadOnly iv() As Byte = New Byte(7) {}
    ''' <summary>
    ''' Checked by ausgelesener_Text, which reads the INI file only while this is False; nothing in
    ''' this class sets it.
    ''' </summary>
    Private Parameintrag As Boolean = False
    Dim clsEinst As New clsEinstellungen(key, iv)
    Public Server_name As String
    Public User_name As String
    Public Pass_wort As String
    Protected SQL_CONNECTION_STRING As String
    'Datenbankinstanz (Verbindung zum SQL-Server)!
    Protected strConn As String = SQL_CONNECTION_STRING
    Protected DidPreviouslyConnect As Boolean = False

    Public Sub New(ByVal sqlserver As String, ByVal sqluser As String, ByVal sqlpw As String)
        Server_name = sqlserver
        User_name = sqluser
        Pass_wort = sqlpw

        ' The database name is fixed and the three values are inserted as given. Example: SRV1, u1
        ' and p1 give Server=SRV1;DataBase=Tischplan;Persist Security Info=True;User
        ' ID=u1;Password=p1.
        SQL_CONNECTION_STRING = "Server=" & Server_name & ";DataBase=Tischplan;Persist Security Info=True;User ID=" & User_name & ";Password=" & Pass_wort & ""

        strConn = SQL_CONNECTION_STRING

    End Sub
    Public Sub New()
        ' Each call reopens PARAMTP.INI and scans it for one key. An empty string comes back when
        ' the file is missing.
        Server_name = ausgelesener_Text("S") 'Datenbanktyp der Tischplan-Datenbank
        User_name = ausgelesener_Text("U")
        Pass_wort = ausgelesener_Text("P")

        SQL_CONNECTION_STRING = "Server=" & Server_name & ";DataBase=Tischplan;Persist Security Info=True;User ID=" & User_name & ";Password=" & Pass_wort & ""

        strConn = SQL_CONNECTION_STRING
    End Sub

    ''' <summary>
    ''' Reports failures to the user itself. A SqlException or any other exception shows a dialog,
    ''' sets DB_nichtvorhanden to True and returns. The Finally block still closes the connection.
    ''' </summary>
    Public Sub CreateDataSet_alt(ByRef connSQL As SqlConnection, ByRef sDA As SqlDataAdapter, ByRef sDataset As DataSet, ByRef sDataTable As DataTable, ByVal strSQL As String, ByVal SQLTable As String, ByRef DB_nichtvorhanden As Boolean)
        Dim suc As Boolean = True
        ' The loop body runs once, because success sets suc to False and each failure leaves
        ' through Exit Sub.
        While suc = True
            Try
                'Objekte für die Datenbank ( frmMain - mDataConnection & mDataAdapter )
                connSQL = New SqlConnection(strConn)
                Dim command As New SqlCommand(strSQL, connSQL)
                sDA = New SqlDataAdapter(command)
                sDataset = New DataSet()

                connSQL.Open()

                sDA.Fill(sDataset, SQLTable)

                connSQL.Close()

                sDataTable = sDataset.Tables(SQLTable)
                suc = False
                Verbindungbereitsaufgebaut = True
                DB_nichtvorhanden = False
            Catch SQLerror As SqlException
                Dim mbox As New frmMessagebox("Es konnte keine Verbindung zur Datenbank hergestellt werden! " & SQLerror.Message & "!", "Tischplananmeldung", 2, 1)
                mbox.ShowDialog()
                DB_nichtvorhanden = True
                Exit Sub
            Catch ex As Exception
                Dim mbox As New frmMessagebox("Um dieses Programm ausführen zu können benötigen Sie einen SQL-Server!", "Tischplananmeldung", 2, 1)
                mbox.ShowDialog()
                DB_nichtvorhanden = True
                Exit Sub
            Finally
                If connSQL IsNot Nothing Then connSQL.Close()
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Unlike CreateDataSet_alt, exceptions from Open or Fill propagate to the caller.
    ''' DB_nichtvorhanden is set to True before Open, so it stays True in that case, and Finally
    ''' still closes the connection.
    ''' </summary>
    Public Sub CreateDataSet(ByRef connSQL As SqlConnection, ByRef sDA As SqlDataAdapter, ByRef sDataset As DataSet, ByRef sDataTable As DataTable, ByVal strSQL As String, ByVal SQLTable As String, ByRef DB_nichtvorhanden As Boolean)
        Dim suc As Boolean = True

        While suc = True
            connSQL = New SqlConnection(strConn)
            Dim command As New SqlCommand(strSQL, connSQL)
            sDA = New SqlDataAdapter(command)
            sDataset = New DataSet()

            DB_nichtvorhanden = True

            Try
                connSQL.Open()

                sDA.Fill(sDataset, SQLTable)
            Finally
                connSQL.Close()
            End Try

            ' Tables(SQLTable) finds the table because Fill was given the same table name.
            sDataTable = sDataset.Tables(SQLTable)
            suc = False
            Verbindungbereitsaufgebaut = True
            DB_nichtvorhanden = False
        End While
    End Sub
    ''' <summary>
    ''' Returns the text after the key for S (SQLSERVER), U (SQLUSER) or P (SQLPW). When several
    ''' lines match, the first one wins because of Exit Do.
    ''' </summary>
    Private Function ausgelesener_Text(ByVal Wert As String) As String
        Dim dateigefunden As Boolean
        Dim strText As String

        Dim strDatei As String = "PARAMTP.INI" 'Inidatei mit den Verbindungseinstellungen
        Dim Verzeichnis As String

        Verzeichnis = GetAppDLLPath() & "\" & strDatei
        Dim datei As New clsDatei
        'abfrage ob existent?
        If Parameintrag = False Then

            dateigefunden = datei.Datei_vorhanden(Verzeichnis)

            If dateigefunden = True Then
                Dim f As New StreamReader(New FileStream(Verzeichnis, FileMode.Open), System.Text.Encoding.Default)
                ' Finally closes the reader and its FileStream even if reading throws.
                Try
                    f.BaseStream.Seek(0, SeekOrigin.Begin)

                    Do While f.Peek() > -1
                        'alles auslesen!
                        strText = f.ReadLine()
                        If Wert = "S" Then
                            If strText.StartsWith("SQLSERVER") Then
                                ' Skips the 9-character key plus one separator character, so
                                ' SQLSERVER=SRV1 yields SRV1.
                                ausgelesener_Text = strText.Substring(10, strText.Length - 10)
                                Exit Do
                            End If

                        ElseIf Wert = "U" Then
                            If strText.StartsWith("SQLUSER") Then
                                ' SQLUSER has 7 characters, so an offset of 8 drops the key and
                                ' the separator: SQLUSER=u1 yields u1.
                                ausgelesener_Text = strText.Substring(8, strText.Length - 8)
                                Exit Do
                            End If

                        ElseIf Wert = "P" Then
                            If strText.StartsWith("SQLPW") Then
                                ' SQLPW has 5 characters, so an offset of 6 drops the key and the
                                ' separator.
                                ausgelesener_Text = strText.Substring(6, strText.Length - 6)
                                Exit Do
                            End If
                        End If
                    Loop
                Finally
                    f.Close()
                End Try
                ' If no line matched, the implicit return variable is still Nothing, so Nothing is
                ' returned.
                Return ausgelesener_Text
            Else
                Return ""
            End If
        End If
    End Function

    Private Function GetAppDLLPath() As String
        Dim strDLLPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location
        Dim fiDLL As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)

        ' The INI path is built from the directory held in
        ' clsKassenverzeichnis.aktKassenverzeichnis.
        Return clsKassenverzeichnis.aktKassenverzeichnis
    End Function

    ''' <summary>
    ''' Set to True by both CreateDataSet variants after a successful fill, and backed by
    ''' DidPreviouslyConnect.
    ''' </summary>
    Public Property Verbindungbereitsaufgebaut() As Boolean
        Get
            Return Me.DidPreviouslyConnect
        End Get
        Set(ByVal Value As Boolean)
            Me.DidPreviouslyConnect = Value
        End Set
    End Property
End Class
