Namespace RestoreDatabase

    ''' <summary>
    ''' Asks a SQL Server instance (the setup's Server_name, e.g. "KASSE1\KASSE") in T-SQL for the folder
    ''' of its data files and for its version, with the login that the setup writes into ParamTP.ini.
    ''' </summary>
    Public Class clsRestore_Tischplan

        ''' <summary>The instance's default data folder, without a trailing "\".</summary>
        Public Function GetSqlServerPath(ByVal server As String) As String
            Return CStr(Abfragen(server, "SELECT SERVERPROPERTY('InstanceDefaultDataPath')")).TrimEnd("\"c)
        End Function

        Public Function GetSqlServerVersion(ByVal server As String) As String
            Return CStr(Abfragen(server, "SELECT @@VERSION"))
        End Function

        Private Function Abfragen(ByVal server As String, ByVal sql As String) As Object
            Using con As New SqlConnection("Server=" & server & ";User ID=sa;Password=SA_PASSWORD")
                con.Open()
                Using cmd As New SqlCommand(sql, con)
                    Return cmd.ExecuteScalar()
                End Using
            End Using
        End Function

    End Class

End Namespace
