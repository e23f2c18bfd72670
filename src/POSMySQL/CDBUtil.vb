Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Opens the back office database and runs SQL on a connection that the caller keeps.
    ''' </summary>
    Public Class CDBUtil

        ''' <summary>
        ''' Returns an open connection to the database named by the "POS" connection string in
        ''' Web.config.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        ''' <summary>
        ''' Runs a statement that returns no rows and gives the number of rows it changed.
        ''' </summary>
        Public Function sqlExecute(ByVal strSql As String, ByVal objCnn As MySqlConnection) As Integer
            Using objCmd As New MySqlCommand(strSql, objCnn)
                Return objCmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' Runs the SQL and returns its rows. A statement that returns none, such as
        ''' INSERT ... SELECT, still runs and gives an empty table.
        ''' </summary>
        Public Function List(ByVal strSql As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using objAdapter As New MySqlDataAdapter(strSql, objCnn)
                objAdapter.Fill(dt)
            End Using
            Return dt
        End Function

    End Class

End Namespace
