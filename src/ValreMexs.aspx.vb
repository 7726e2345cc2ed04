' Copies selected master tables from this page's database to every active brand database. A button
' click exports the chosen tables to a timestamped .sql file under App_Data with MySqlBackup, then
' imports that file into each brand database in turn. The two checkboxes decide through
' GetTableSql which tables are exported, and at least one must be ticked. The connection opened on
' load supplies both the brand list and the export connection string, and the Unload handler
' closes it.
Imports MySql.Data.MySqlClient
Imports System.Data
Imports POSMySQL

Partial Class ValreMexs
    Inherits System.Web.UI.Page
    Private objDB As New POSMySQL.POSControl.CDBUtil
    Private objCnn As New MySqlConnection
    ''' <summary>
    ''' Holds the current export or import instance; each backup or per-brand restore replaces it.
    ''' </summary>
    Private WithEvents mb As MySqlBackup

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            objCnn = objDB.EstablishConnection()
            ' Clears the previous summary on every request, including the sync button's postback,
            ' which then writes the new one.
            txtResultText.Text = ""
        Catch ex As Exception
            resultText.InnerText = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Each active, undeleted brand row supplies a host and database name. A connection is opened
    ''' only to obtain its connection string, then closed, and the string is handed to MySqlBackup
    ''' to import the file. A failure for one brand is recorded against its name and the loop moves
    ''' on, so the function returns True whatever the per-brand results; the summary replaces
    ''' resultText.
    ''' </summary>
    Private Function RestoreTables(ByVal fileName As String, ByRef resultText As String) As Boolean

        Dim strSQL As String = ""
        Dim dt As New DataTable
        Dim shopConn As New MySqlConnection
        Dim posDB As New POSMySQL.POSControl.CDBUtil
        Dim conn As String = ""
        Dim sb As System.Text.StringBuilder

        strSQL = "SELECT * FROM Brand WHERE activated=1 AND deleted=0"
        dt = objDB.List(strSQL, objCnn)
        sb = New System.Text.StringBuilder

        If dt.Rows.Count > 0 Then
            sb.Append("++ Syn Master Center ++" + vbCrLf)
            For i As Integer = 0 To dt.Rows.Count - 1
                Try
                    shopConn = posDB.EstablishConnection(dt.Rows(i)("ipaddress"), dt.Rows(i)("databasename"))
                    conn = shopConn.ConnectionString
                    shopConn.Close()

                    mb = New MySqlBackup(conn)
                    mb.ImportInfo.FileName = fileName
                    mb.Import()

                    sb.Append(dt.Rows(i)("brandname") & ": Done." & vbCrLf)
                Catch ex As Exception
                    sb.Append(dt.Rows(i)("brandname") & ": Fial." & vbCrLf)
                End Try
            Next
            sb.Append("++ Successfully. ++" + vbCrLf)
        Else
            sb.Append("++ No Data ++")
        End If

        resultText = sb.ToString
        Return True

    End Function

    Private Function BackupTables(ByVal fileName As String, ByRef resultText As String) As Boolean
        Try
            Dim constr As String
            constr = objCnn.ConnectionString
            mb = New MySqlBackup(constr)
            mb.ExportInfo.FileName = fileName

            mb.ExportInfo.RecordDumpTime = False
            mb.ExportInfo.AddCreateDatabase = False
            ' The export runs synchronously because the restore reads the file as soon as this
            ' method returns.
            mb.ExportInfo.AsynchronousMode = False
            mb.ExportInfo.EnableEncryption = False
            mb.ExportInfo.EncryptionKey = False
            mb.ExportInfo.ExportEvents = False
            mb.ExportInfo.ExportTriggers = False
            mb.ExportInfo.ExportViews = False
            mb.ExportInfo.ResetAutoIncrement = False
            mb.ExportInfo.ZipOutputFile = False

            'Set ExportInfo Property
            mb.ExportInfo.ExportFunctions = True
            mb.ExportInfo.ExportRows = True
            mb.ExportInfo.AutoCloseConnection = True
            mb.ExportInfo.ExportStoredProcedures = True
            mb.ExportInfo.ExportTableStructure = True
            mb.ExportInfo.CalculateTotalRowsFromDatabase = True
            mb.ExportInfo.MaxSqlLength = 1024

            'Select Data Condition
            mb.ExportInfo.TableCustomSql = GetTableSql()

            'Export to file
            mb.Export()

            Return True
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try
    End Function

    Private Function GetTableSql() As Dictionary(Of String, String)

        Dim strTable As String()
        Dim i As Integer
        Dim strSql As String = ""
        Dim strTableName As String

        ' Material alone gives six tables, vendor alone two, and both together all eight.
        If chkMaterial.Checked = True And chkVendor.Checked = True Then
            strTable = {"materialgroup", "materialdept", "materials", "unitsmall", "unitratio", "unitlarge", "vendorgroup", "vendors"}
        ElseIf chkMaterial.Checked = True And chkVendor.Checked = False Then
            strTable = {"materialgroup", "materialdept", "materials", "unitsmall", "unitratio", "unitlarge"}
        ElseIf chkMaterial.Checked = False And chkVendor.Checked = True Then
            strTable = {"vendorgroup", "vendors"}
        End If

        Dim _keepCond As New Dictionary(Of String, String)

        For i = 0 To strTable.Length - 1
            strTableName = strTable(i)

            strSql = String.Format("SELECT * FROM `{0}`;", strTableName)
            _keepCond.Add(strTableName, strSql)
        Next

        If _keepCond.Count = 0 Then
            Return Nothing
        End If

        Return _keepCond

    End Function

    Protected Sub btnSynMaster_Click(sender As Object, e As EventArgs) Handles btnSynMaster.Click
        Dim filename As String
        Dim filepath As String
        Dim resultText As String
        Try
            ' The timestamp to the second makes each file name distinct per click, e.g. a click at
            ' 2:05:09 PM gives a name ending in 140509.sql.
            filename = "MasterMaterial_" & Now.ToString("yyyyMMddHHmmss") & ".sql"
            filepath = Server.MapPath("~/App_Data/" + filename)
            resultText = ""

            ' Checked before any export, so GetTableSql only runs with at least one box ticked.
            If chkMaterial.Checked = False And chkVendor.Checked = False Then
                txtResultText.Text = "++ กรุณาเลือก Syn Master อย่างน้อย 1 รายการ ++"
                Exit Sub
            End If

            ' The import runs only if the export succeeded; otherwise resultText holds the
            ' exception text instead of a brand summary.
            If BackupTables(filepath, resultText) Then
                RestoreTables(filepath, resultText)
            End If

            txtResultText.Text = resultText
        Catch ex As Exception
            txtResultText.Text = ex.ToString()
        End Try
    End Sub
    Private Sub ValreMexs_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub
End Class
