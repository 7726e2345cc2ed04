Imports MySql.Data.MySqlClient

''' <summary>The site's central database, and the brand databases beside it, on 127.0.0.1.</summary>
Public Module Db
    ''' <summary>
    ''' Opens a new connection on each call, to the central database unless another one is named,
    ''' and the caller must dispose it.
    ''' </summary>
    Public Function Connect(Optional ByVal database As String = "valremex") As MySqlConnection
        Dim cnn As New MySqlConnection("server=127.0.0.1;uid=valremex;pwd=YOUR_DB_PASSWORD;database=" & database)
        cnn.Open()
        Return cnn
    End Function

    Public Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        ' The connection and the command are both disposed once the statement has run, so no
        ' connection outlives a call. The SQL always runs on the central database.
        Using cnn As MySqlConnection = Connect(), cmd As MySqlCommand = Command(sql, cnn, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cnn As MySqlConnection = Connect(), cmd As MySqlCommand = Command(sql, cnn, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Function Command(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal values() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(sql, cnn)
        For i As Integer = 0 To values.Length - 1
            ' The value at index i binds to @p followed by i, so SQL names its values @p0, @p1 and
            ' so on, and it may name one more than once.
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function
End Module
