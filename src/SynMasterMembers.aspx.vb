Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports System.IO
Imports System.Web
Imports System.Text

Public Class SynMasterMembers
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared database helper; it opens the central connection in Page_Load and runs the Brand
    ''' lookup and the action log insert.
    ''' </summary>
    Dim objDB As New CDBUtil
    ''' <summary>
    ''' Central connection, opened on every request in Page_Load and closed in the Unload handler.
    ''' The backup reads its connection string, and the Brand query and log insert run over it.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' One backup object per operation. It is replaced for the export and again for each branch
    ''' import, so it only ever holds the latest run.
    ''' </summary>
    Private WithEvents mb As MySql.Data.MySqlClient.MySqlBackup

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Any failure while connecting is shown in the resultText element instead of being
            ' thrown, and the page still renders.
            objCnn = objDB.EstablishConnection()
            txtResultText.Text = ""
        Catch ex As Exception
            resultText.InnerText = ex.ToString
        End Try
    End Sub
    ''' <summary>
    ''' function 
    ''' กู้คืนสำรองจากแม่ข่าราย สาขา
    ''' </summary>
    Private Function RestoreTables(ByVal fileName As String, ByRef resultText As String) As Boolean
        '##################################################
        '############ Declare Value ######################
        '##################################################
        Dim tmpSQL As String
        Dim connString As String
        Dim tmpdb As CDBUtil = New CDBUtil
        Dim tmpcon As MySqlConnection = New MySqlConnection
        Dim rs As DataTable = New DataTable
        Dim tmpResult As New StringBuilder
        tmpSQL = ""
        connString = ""

        'Restore Member Data
        tmpSQL = "SELECT * FROM Brand WHERE activated=1 AND deleted=0"
        ' Each active, non-deleted Brand row names a branch database by its ipaddress and
        ' databasename columns.
        rs = objDB.List(tmpSQL, objCnn)
        If rs.Rows.Count > 0 Then
            tmpResult.Append("++ Sync Master Center ++" & vbNewLine)
            For i = 0 To rs.Rows.Count - 1
                Try
                    ' The connection is opened only to obtain a connection string for this branch.
                    ' MySqlBackup takes a string, not the open connection, so it is closed right
                    ' away.
                    tmpcon = tmpdb.EstablishConnection(rs.Rows(i).Item("ipaddress"), rs.Rows(i).Item("databasename"))
                    connString = tmpcon.ConnectionString
                    tmpcon.Close()

                    mb = New MySql.Data.MySqlClient.MySqlBackup(connString)
                    mb.ImportInfo.FileName = fileName

                    ' Replays the exported .sql file into the branch database.
                    mb.Import()
                    tmpResult.Append(rs.Rows(i).Item("brandname") & ": Done." & vbNewLine)

                Catch exa As Exception
                    ' A failed branch adds a failure line and the loop moves on. For three brands
                    ' where the second fails, the text reads header, first done, second failed,
                    ' third done, then the success footer.
                    tmpResult.Append(rs.Rows(i).Item("brandname") & ": Fial." & vbNewLine)
                    Continue For
                End Try
            Next
            tmpResult.Append("++ Successfully. ++" & vbNewLine)
        Else
            tmpResult.Append("++ No Data ++")
        End If
        ' Overwrites whatever resultText held. The function returns True whether or not any branch
        ' import failed.
        resultText = tmpResult.ToString
        Return True
    End Function
    ''' <summary>
    ''' function
    ''' สำรองข้อมูลสำหรับ sync จาก แม่ ข่าย ไปหา ข่าย สาขา
    ''' </summary>
    Private Function BackupTables(ByVal fileName As String, ByRef resultText As String) As Boolean

        '##################################################
        '############ Declare Value ######################
        '##################################################
        Try
            'Export Member Data
            Dim connString As String
            ' Exports from the central database that this page is connected to.
            connString = objCnn.ConnectionString

            mb = New MySql.Data.MySqlClient.MySqlBackup(connString)
            mb.ExportInfo.FileName = fileName
            mb.ExportInfo.RecordDumpTime = False
            ' The dump omits CREATE DATABASE, so the same file can be imported into branch
            ' databases with other names.
            mb.ExportInfo.AddCreateDatabase = False
            mb.ExportInfo.AsynchronousMode = False
            mb.ExportInfo.EnableEncryption = False
            mb.ExportInfo.EncryptionKey = False
            mb.ExportInfo.ExportEvents = False
            mb.ExportInfo.ExportTriggers = False
            mb.ExportInfo.ExportViews = False
            mb.ExportInfo.ResetAutoIncrement = False
            mb.ExportInfo.ZipOutputFile = False

            mb.ExportInfo.ExportFunctions = True
            mb.ExportInfo.ExportRows = True
            mb.ExportInfo.AutoCloseConnection = True
            mb.ExportInfo.ExportStoredProcedures = True
            mb.ExportInfo.ExportTableStructure = True
            mb.ExportInfo.CalculateTotalRowsFromDatabase = True
            ' Limits each generated INSERT to about 1024 characters, so large tables are split
            ' into many statements.
            mb.ExportInfo.MaxSqlLength = 1024
            ' Custom per-table SQL restricts the export to the tables returned by GetTableSql.
            ' Each one is dumped with its full contents.
            mb.ExportInfo.TableCustomSql = GetTableSql()
            mb.Export()

            Return True
        Catch ex As Exception
            ' On failure the caller receives False and the exception text. On success resultText
            ' is left unchanged.
            resultText = ex.ToString
            Return False
        End Try
    End Function
    Private Function GetTableSql() As Dictionary(Of String, String)
        '##################################################
        '############ Declare Value ######################
        '##################################################
        Dim tableName() As String
        Dim dic As Dictionary(Of String, String)
        Dim i As Integer
        Dim tmpSql As String
        Dim tb As String

        'Select 8 table Member;
        'membergroup, members, uddprop, uddtype, userdefinedata
        'userdefinedatagroup, userdefineoption, userdefinevalue
        If chkMember.Checked = True Then
            tableName = {"membergroup", _
                         "members", _
                         "uddprop", _
                         "uddtype", _
                         "userdefinedata", _
                         "userdefinedatagroup", _
                         "userdefineoption", _
                         "userdefinevalue"}
        End If

        dic = New Dictionary(Of String, String)
        For i = 0 To tableName.Length - 1
            tb = tableName(i)
            ' Each table maps to a full-table select, so "members" becomes SELECT * FROM
            ' `members`; with the name quoted by backticks.
            tmpSql = String.Format("SELECT * FROM `{0}`;", tb)
            ' Dictionary.Add throws if a table name appears twice in the list.
            dic.Add(tb, tmpSql)
        Next

        If dic.Count = 0 Then Return Nothing
        Return dic
    End Function

    Protected Sub btnSynMaster_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSynMaster.Click
        '##################################################
        '############ Declare Value ######################
        '##################################################
        Dim strSQL_log As String = ""
        Dim actionAtShop As Integer = 0
        Dim strGUID As String = ""
        strSQL_log = "INSERT INTO actiondatalog(ActionUDID,ActionType,ActionTime,ActionAtShopID,ActionNote,ActionStaffID)"
        strGUID = CLRUtility.Utilitys.GenerateGUID

        If Session("staffid") IsNot Nothing Then
            ' The ActionStaffID column receives the session staffid value, or 0 when no session
            ' value is present.
            actionAtShop = Session("staffid")
        End If

        Try
            '##########################################################################################
            Dim FileName As String = "MasterMember_" & Now.ToString("yyyyMMddHHmmss") & ".sql"
            Dim fullPathFileName As String = Server.MapPath("~/App_Data/SynMember")
            If Not Directory.Exists(fullPathFileName) Then Directory.CreateDirectory(fullPathFileName)

            ' The dated file is written to App_Data/SynMember, which is created on first use.
            fullPathFileName = fullPathFileName & "/" & FileName

            Dim tmpMessage As String = ""

            '############################################################################################
            If chkMember.Checked = False Then
                txtResultText.Text = "++ กรุณาเลือก Sync Master ++"
            Else
                'Member
                If BackupTables(fullPathFileName, tmpMessage) = True Then
                    RestoreTables(fullPathFileName, tmpMessage)
                End If

                txtResultText.Text = tmpMessage
            End If
            '############################################################################################
            strSQL_log = strSQL_log & "values('" & strGUID & "',7," & _
                CLRUtility.Utilitys.FormatDateTime(DateTime.Now) & ",1,'" & _
                MySqlHelper.EscapeString(tmpMessage) & "'," & actionAtShop & ");"

            objDB.sqlExecute(strSQL_log, objCnn)

        Catch ex As Exception
            ' The error path logs only the exception message but shows the full exception text on
            ' the page.
            strSQL_log = strSQL_log & "values('" & strGUID & "',7," & _
                CLRUtility.Utilitys.FormatDateTime(DateTime.Now) & ",1,'" & _
                MySqlHelper.EscapeString(ex.Message) & "'," & actionAtShop & ");"

            objDB.sqlExecute(strSQL_log, objCnn)
            Me.txtResultText.Text = ex.ToString()

        End Try

    End Sub

    Private Sub SynMasterMembers_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        ' Closes the shared connection opened in Page_Load at the end of each request.
        objCnn.Close()
    End Sub
End Class
