' Stand-in for the maker's MySqlBackup in MySql.Data.MySqlClient, whose package is not served:
' Export writes the chosen tables to ExportInfo.FileName and Import runs ImportInfo.FileName on the
' database of the connection string, both handed on to MySqlBackup.NET (MySqlConnector).
Imports System.Collections.Generic

Namespace MySql.Data.MySqlClient
    Public Class MySqlBackup
        Public ExportInfo As New ExportInformations
        Public ImportInfo As New ImportInformations
        Private ReadOnly connectionString As String

        Public Sub New(ByVal connectionString As String)
            Me.connectionString = connectionString
        End Sub

        Public Sub Export()
            Run(Sub(backup)
                    backup.ExportInfo = ExportInfo
                    backup.ExportToFile(ExportInfo.FileName)
                End Sub)
        End Sub

        Public Sub Import()
            Run(Sub(backup)
                    backup.ImportInfo = ImportInfo
                    backup.ImportFromFile(ImportInfo.FileName)
                End Sub)
        End Sub

        Private Sub Run(ByVal work As Action(Of Global.MySqlConnector.MySqlBackup))
            Using cnn As New Global.MySqlConnector.MySqlConnection(connectionString), cmd As Global.MySqlConnector.MySqlCommand = cnn.CreateCommand()
                cnn.Open()
                Using backup As New Global.MySqlConnector.MySqlBackup(cmd)
                    work(backup)
                End Using
            End Using
        End Sub
    End Class

    ''' <summary>The package's export settings, with the pages' names for the ones it names otherwise.</summary>
    Public Class ExportInformations
        Inherits Global.MySqlConnector.ExportInformations
        Public FileName As String
        Public EncryptionKey As String
        ' Taken as the pages set them: this export is always synchronous, unencrypted and unzipped,
        ' and it closes its connection.
        Public AsynchronousMode, EnableEncryption, ZipOutputFile, AutoCloseConnection, CalculateTotalRowsFromDatabase As Boolean

        Public Property ExportStoredProcedures As Boolean
            Get
                Return ExportProcedures
            End Get
            Set(ByVal value As Boolean)
                ExportProcedures = value
            End Set
        End Property

        ''' <summary>The tables to export, each with the SELECT that gives its rows.</summary>
        Public Property TableCustomSql As Dictionary(Of String, String)
            Get
                Return TablesToBeExportedDic
            End Get
            Set(ByVal value As Dictionary(Of String, String))
                TablesToBeExportedDic = value
            End Set
        End Property
    End Class

    Public Class ImportInformations
        Inherits Global.MySqlConnector.ImportInformations
        Public FileName As String
    End Class
End Namespace
