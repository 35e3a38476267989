Imports System.Web.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        ''' <summary>
        ''' Opens a new connection from the POSMySQL connection string in the web configuration and
        ''' hands it back open; the caller owns it and must close it.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim cnn As New MySqlConnection(WebConfigurationManager.ConnectionStrings("POSMySQL").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ''' <summary>
        ''' Runs the query on the given open connection and returns all result rows in a new
        ''' DataTable; only the adapter is disposed, so the connection stays open for the caller.
        ''' </summary>
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using da As New MySqlDataAdapter(sql, cnn)
                da.Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Sends the text to the server as a command that returns no rows, on a connection the
        ''' caller has already opened.
        ''' </summary>
        Public Sub sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection)
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
