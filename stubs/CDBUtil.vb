' Stand-in for CDBUtil of the maker's POSMySQL library, which can't be had: opens MySQL
' connections from the "ValreMex" connection string in the site's Web.config and runs SQL on them.
' Each thread keeps one connection per connection string and hands it out again, reopened if a page
' closed it or the server dropped it.
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        <ThreadStatic> Private Shared connections As Dictionary(Of String, MySqlConnection)

        Private Shared ReadOnly Property Setting As String
            Get
                Return ConfigurationManager.ConnectionStrings("ValreMex").ConnectionString
            End Get
        End Property

        Public Function EstablishConnection() As MySqlConnection
            Return Connect(Setting)
        End Function

        ''' <summary>Opens the named database on the named server, with the account of the setting.</summary>
        Public Function EstablishConnection(ByVal ipaddress As String, ByVal databasename As String) As MySqlConnection
            Dim builder As New MySqlConnectionStringBuilder(Setting)
            builder.Server = ipaddress
            builder.Database = databasename
            Return Connect(builder.ConnectionString)
        End Function

        Private Function Connect(ByVal connectionString As String) As MySqlConnection
            If connections Is Nothing Then connections = New Dictionary(Of String, MySqlConnection)
            Dim cnn As MySqlConnection = Nothing
            If Not connections.TryGetValue(connectionString, cnn) Then cnn = New MySqlConnection(connectionString)
            If cnn.State = ConnectionState.Open AndAlso Not cnn.Ping() Then cnn.Close()
            If cnn.State <> ConnectionState.Open Then cnn.Open()
            connections(connectionString) = cnn
            Return cnn
        End Function

        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection) As DataTable
            Dim table As New DataTable
            Using adapter As New MySqlDataAdapter(sql, cnn)
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>Runs the text, which may hold several statements.</summary>
        Public Sub sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection)
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
