Option Explicit On

Imports Pervasive.Data.SqlClient
Imports MaskeTransTischplan.LorreTecVO

Public Class clsSQLConnection

#Region "Variabeln"

    ''' <summary>
    ''' Reads the server, user, password and database entries from the INI file, with a fresh scan
    ''' of the file for each one, then builds the Pervasive connection string that CreateDataSet
    ''' uses.
    ''' </summary>
    Sub New()

        clsEinst = New clsEinstellungen(key, iv)
        Server_name = ausgelesener_Text("S")
        User_name = ausgelesener_Text("U")
        Pass_wort = ausgelesener_Text("P")
        database_name = ausgelesener_Text("D")

        ' Only the database entry (as ServerDSN) and the server go into this string: with server
        ' ABC and database DEF it reads ServerDSN=DEF;Server=ABC. A missing entry comes back as
        ' Nothing or empty and concatenates as empty text. User and password are used only by
        ' CreateDataSet_alt.
        SQL_CONNECTION_STRING = "ServerDSN=" & database_name & ";Server=" & Server_name
        strConn = SQL_CONNECTION_STRING

    End Sub


    Protected SQL_CONNECTION_STRING As String
    Protected strConn As String
    Private clsEinst As clsEinstellungen
    Private Server_name As String
    Private User_name As String
    Private Pass_wort As String
    Private database_name As String
    Private ReadOnly key() As Byte = New Byte(23) {}
    Private ReadOnly iv() As Byte = New Byte(7) {}
    Private Parameintrag As Boolean = False
    Protected DidPreviouslyConnect As Boolean = False

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' Both CreateDataSet methods set this to True after a successful fill; nothing in this class
    ''' sets it back to False.
    ''' </summary>
    Public Property Verbindungbereitsaufgebaut() As Boolean
        Get
            Return DidPreviouslyConnect
        End Get
        Set(ByVal Value As Boolean)
            DidPreviouslyConnect = Value
        End Set
    End Property

  
#End Region

#Region "Methoden"

    ''' <summary>
    ''' Builds a SQL Server connection from all four INI values and fills a table named SQLTable.
    ''' The loop makes a single pass: success clears schleifen and each Catch returns. If Open or
    ''' Fill fails, sDataset is already a new empty DataSet while sDataTable keeps its old value.
    ''' </summary>
    Public Sub CreateDataSet_alt(ByRef connSQL As System.Data.SqlClient.SqlConnection, ByRef sDA As System.Data.SqlClient.SqlDataAdapter, ByRef sDataset As DataSet, ByRef sDataTable As DataTable, ByVal strSQL As String, ByVal SQLTable As String, ByRef DB_nichtvorhanden As Boolean)

        Dim schleifen As Boolean = True

        While schleifen

            Try

                Dim sBuilder As New System.Data.SqlClient.SqlConnectionStringBuilder
                sBuilder.DataSource = Server_name
                sBuilder.InitialCatalog = database_name
                sBuilder.UserID = User_name
                sBuilder.Password = Pass_wort
                connSQL = New System.Data.SqlClient.SqlConnection(sBuilder.ConnectionString)
                Dim sCMD As New System.Data.SqlClient.SqlCommand(strSQL, connSQL)
                sDA = New System.Data.SqlClient.SqlDataAdapter(sCMD)
                sDataset = New DataSet
                connSQL.Open()
                ' Naming the table in Fill lets the lines below fetch it by that same name from
                ' Tables.
                sDA.Fill(sDataset, SQLTable)
                connSQL.Close()
                sDataTable = sDataset.Tables.Item(SQLTable)
                schleifen = False
                Me.Verbindungbereitsaufgebaut = True
                DB_nichtvorhanden = False

            Catch ex As System.Data.SqlClient.SqlException

                Dim frm As frmMessagebox
                frm = New frmMessagebox("Es konnte keine Verbindung zur Datenbank hergestellt werden! " & ex.Message & "!", "Tischplananmeldung", frmMessagebox.MessageType.Warning, frmMessagebox.MessageButtons.OK)
                frm.ShowDialog()

                DB_nichtvorhanden = True
                Return

            Catch ex As Exception

                Dim frm As frmMessagebox
                frm = New frmMessagebox("Um dieses Programm ausführen zu können benötigen Sie einen SQL-Server!", "Tischplananmeldung", frmMessagebox.MessageType.Warning, frmMessagebox.MessageButtons.OK)
                frm.ShowDialog()

                DB_nichtvorhanden = True
                Return

            Finally
                ' This also runs after Return, so the connection is closed on every exit path.
                If connSQL IsNot Nothing Then connSQL.Close()
            End Try

        End While

    End Sub

    ''' <summary>
    ''' Uses the caller's connection if one is passed and otherwise creates one from strConn. It
    ''' opens the connection only when its state is Closed and leaves it open afterwards, so the
    ''' caller must close it. There is no exception handling, so errors from Open or Fill reach the
    ''' caller.
    ''' </summary>
    Public Sub CreateDataSet(ByRef connSQL As PsqlConnection, ByRef sDA As PsqlDataAdapter, ByRef sDataset As DataSet, ByRef sDataTable As DataTable, ByVal strSQL As String, ByVal SQLTable As String, ByRef DB_nichtvorhanden As Boolean)
        Dim schleifen As Boolean = True
        While schleifen
            If connSQL Is Nothing Then
                connSQL = New Pervasive.Data.SqlClient.PsqlConnection(strConn)
            End If

            If connSQL.State = ConnectionState.Closed Then
                connSQL.Open()
            End If

            Dim sCMD As New Pervasive.Data.SqlClient.PsqlCommand(strSQL, connSQL)
            sDA = New PsqlDataAdapter(sCMD)
            sDataset = New Data.DataSet
            ' The flag is raised before Fill and cleared only after Fill succeeds, so a Fill that
            ' throws leaves it True.
            DB_nichtvorhanden = True
            sDA.Fill(sDataset, SQLTable)
            sDataTable = sDataset.Tables.Item(SQLTable)
            schleifen = False
            Verbindungbereitsaufgebaut = True
            DB_nichtvorhanden = False
        End While
    End Sub


    ''' <summary>
    ''' Returns the INI value for key S, U, P or D: Nothing when Parameintrag is set or no line
    ''' matches, and an empty string when the file is missing.
    ''' </summary>
    Private Function ausgelesener_Text(ByVal Wert As String) As String
        Dim Textinhalt1 As String
        Dim endwert As String
        Dim FileName As String = "PARAMTPVSW.INI"
        Dim TexteintragFilePath As String = Me.GetAppDLLPath & "\" & FileName
        Dim clsDatei = New clsDatei
        If Parameintrag = True Then
            Return Nothing
        End If
        If clsDatei.Datei_vorhanden(TexteintragFilePath) = True Then
            Dim sr As New System.IO.StreamReader(New System.IO.FileStream(TexteintragFilePath, System.IO.FileMode.Open), System.Text.Encoding.Default)
            Try
                sr.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
                ' Reads until the first line with the wanted prefix. Substring skips the prefix
                ' plus one separator, so "SQLUSER=abc" yields "abc" via Substring(8). A matching
                ' line must be at least one character longer than its prefix, or Substring throws.
                While sr.Peek > -1
                    Textinhalt1 = sr.ReadLine
                    If Wert = "S" Then
                        If Textinhalt1.StartsWith("SQLSERVER") Then
                            endwert = Textinhalt1.Substring(10)
                            Exit While
                        End If
                    ElseIf Wert = "U" Then
                        If Textinhalt1.StartsWith("SQLUSER") Then
                            endwert = Textinhalt1.Substring(8)
                            Exit While
                        End If
                    ElseIf Wert = "P" Then
                        If Textinhalt1.StartsWith("SQLPW") Then
                            endwert = Textinhalt1.Substring(6)
                            Exit While
                        End If
                    ElseIf Wert = "D" Then
                        If Textinhalt1.StartsWith("SQLDATENBANK") Then
                            endwert = Textinhalt1.Substring(13)
                            Exit While
                        End If
                    End If
                End While
            Finally
                ' Closing the reader also closes the underlying FileStream.
                sr.Close()
            End Try
            Return endwert
        Else
            endwert = ""
            Return endwert
        End If

    End Function



    'Zuständig get Position des Programms
    Private Function GetAppDLLPath() As String

        'Der Pfad wird ausgelesen
        Dim CodeBase As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim CodeLocationInfo As New IO.FileInfo(CodeBase)

        ' The constructor reaches this value through ausgelesener_Text, so it decides which folder
        ' PARAMTPVSW.INI is looked up in.
        Return clsKassenverzeichnis.aktKassenverzeichnis

    End Function


#End Region

End Class
