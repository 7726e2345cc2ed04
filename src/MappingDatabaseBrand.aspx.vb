' Lists the brand rows not flagged as deleted as an HTML table, and lets a user add a row or edit
' one through text boxes and a dropdown. Page_Load opens the single connection held in objCnn,
' which every query and command on the page uses, and Unload closes it. With action=1 and an id in
' the query string, the page loads that row into the fields and shows Update and Cancel instead of
' Add. Both save buttons check the fields, write through a parameterized command, and on success
' redirect to the plain page, which lists the rows again.
Imports POSMySQL
Imports MySql.Data.MySqlClient
Imports System.Text

Public Class MappingDatabaseBrand
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' objDB opens connections and runs reads; objCnn starts unopened and is replaced in Page_Load.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    Dim objCnn As New MySqlConnection

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Each request, postbacks included, needs this before any read or write below, because
            ' every method uses objCnn.
            objCnn = objDB.EstablishConnection

            ' Edit mode is action=1; any other or absent action leaves the buttons as they are and
            ' only draws the list.
            If Request.QueryString("action") = 1 Then
                ' The fields are filled only on the first request; Load runs before the click
                ' handlers, so refilling on postback would overwrite the user's edits before
                ' btUpdate_Click reads them.
                If Not Page.IsPostBack Then
                    btUpdate.Visible = True
                    btCancel.Visible = True
                    btAdd.Visible = False

                    Dim ObjDT As New DataTable
                    ' CInt throws on a missing or non-numeric id, and the Catch then shows the
                    ' message.
                    ObjDT = GetBrandInfo(CInt(Request.QueryString("id")))

                    ' Row 0 must exist, meaning the id must match a brand that is not deleted.
                    ' Otherwise this throws, the Catch below shows why, and the page shows neither
                    ' the fields nor the list.
                    txtDept.Text = CStr(ObjDT.Rows(0).Item("brandcode"))
                    txtFACI.Text = CStr(ObjDT.Rows(0).Item("brandname"))
                    txtWHLO.Text = CStr(ObjDT.Rows(0).Item("ipaddress"))
                    txtORTP.Text = CStr(ObjDT.Rows(0).Item("databasename"))
                    ' If no ddlShop item has this value, setting it fails and the Catch reports
                    ' it.
                    ddlShop.SelectedValue = CStr(ObjDT.Rows(0).Item("activated"))

                    Call ShowReport()
                End If
            Else
                If Not Page.IsPostBack Then
                    Call ShowReport()
                End If
            End If
        Catch ex As Exception
            ResultMsg.InnerText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Builds the whole table in one StringBuilder and assigns it at once; the header row is always
    ''' written, so an empty result gives a header-only table.
    ''' </summary>
    Sub ShowReport()


        Dim strList As New StringBuilder
        Dim ObjDT As New DataTable
        ObjDT = GetBrandInfo()

        strList.Append("<table class=""blue""><tr><th>#</th><th>Status</th><th>Code</th><th>BrandName</th><th>IPAddress</th><th>Database</th><th>Edit</th></tr>")
        If ObjDT.Rows.Count > 0 Then
            For i As Integer = 0 To ObjDT.Rows.Count - 1
                strList.Append("<tr>")
                ' The # column is the display position, so the first row shows 1 whatever its id
                ' is.
                strList.Append("<td align=""center"">" & (i + 1) & "</td>")

                ' A value of 0 shows a cross and 1 shows a check, while null gives an empty cell;
                ' any other value adds no cell for this column.
                If Not IsDBNull(ObjDT.Rows(i).Item("activated")) Then
                    If ObjDT.Rows(i).Item("activated") = 0 Then
                        strList.Append("<td style=""text-align:center;""><img src=""../images/BackOffice/crossbl.gif"" ></td>")
                    ElseIf ObjDT.Rows(i).Item("activated") = 1 Then
                        strList.Append("<td style=""text-align:center;""><img src=""../images/BackOffice/checkbl.gif"" ></td>")
                    End If
                Else
                    strList.Append("<td></td>")
                End If

                ' Convert.ToString turns a null into an empty string, and HtmlEncode keeps stored
                ' text from being read as markup.
                strList.Append("<td>" & Server.HtmlEncode(Convert.ToString(ObjDT.Rows(i).Item("brandcode"))) & "</td>")
                strList.Append("<td>" & Server.HtmlEncode(Convert.ToString(ObjDT.Rows(i).Item("brandname"))) & "</td>")
                strList.Append("<td>" & Server.HtmlEncode(Convert.ToString(ObjDT.Rows(i).Item("ipaddress"))) & "</td>")
                strList.Append("<td>" & Server.HtmlEncode(Convert.ToString(ObjDT.Rows(i).Item("databasename"))) & "</td>")
                ' The link sends the row's id back to this page with action=1, which Page_Load
                ' reads as edit mode.
                strList.Append("<td align=""center""><a href=""MappingDatabaseBrand.aspx?action=1&id=" & ObjDT.Rows(i).Item("id") & """>Edit</a></td>")
                strList.Append("</tr>")
            Next
        End If
        strList.Append("</table>")
        OutputString.InnerHtml = strList.ToString
    End Sub

    Public Function GetBrandInfo() As DataTable
        Dim sqlStr As String = ""
        Dim ObjDT As New DataTable
        sqlStr = "SELECT * FROM brand WHERE deleted=0"
        ' objDB.List runs the query on the shared connection opened in Page_Load.
        ObjDT = objDB.List(sqlStr, objCnn)
        Return ObjDT
    End Function

    Public Function GetBrandInfo(ByVal Id As Integer) As DataTable
        Dim sqlStr As String = ""
        Dim ObjDT As New DataTable
        ' Id is an Integer, so only digits reach the SQL text; the table has no rows when no
        ' non-deleted brand has this id.
        sqlStr = "SELECT * FROM brand WHERE deleted=0 AND id=" & Id
        ObjDT = objDB.List(sqlStr, objCnn)
        Return ObjDT
    End Function

    ''' <summary>
    ''' Any database error comes back as False, with its reason in ErrMsg, rather than being thrown.
    ''' </summary>
    Function InsertBrandInfo(ByVal code As String, ByVal name As String, ByVal ipaddress As String, ByVal databasename As String, ByVal activated As String, ByRef ErrMsg As String) As Boolean
        Dim sqlStr As String = ""
        Try
            ' Values go in as parameters, and activated is the dropdown's selected value as a
            ' string.
            sqlStr = "INSERT into brand(brandcode,brandname,ipaddress,databasename,activated)VALUES(@code,@name,@ipaddress,@databasename,@activated);"
            Using objCmd As New MySqlCommand(sqlStr, objCnn)
                objCmd.Parameters.AddWithValue("@code", code)
                objCmd.Parameters.AddWithValue("@name", name)
                objCmd.Parameters.AddWithValue("@ipaddress", ipaddress)
                objCmd.Parameters.AddWithValue("@databasename", databasename)
                objCmd.Parameters.AddWithValue("@activated", activated)
                objCmd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            ' Encoded here because callers place ErrMsg into InnerHtml.
            ErrMsg = Server.HtmlEncode(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Behaves like InsertBrandInfo; an id that matches no row still returns True, since the
    ''' affected-row count is not checked.
    ''' </summary>
    Function UpdateBrandInfo(ByVal id As Integer, ByVal code As String, ByVal name As String, ByVal ipaddress As String, ByVal databasename As String, ByVal activated As String, ByRef ErrMsg As String) As Boolean
        Dim sqlStr As String = ""
        Try
            sqlStr = "update brand set brandcode=@code,brandname=@name,ipaddress=@ipaddress,databasename=@databasename,activated=@activated where id=@id;"
            Using objCmd As New MySqlCommand(sqlStr, objCnn)
                objCmd.Parameters.AddWithValue("@code", code)
                objCmd.Parameters.AddWithValue("@name", name)
                objCmd.Parameters.AddWithValue("@ipaddress", ipaddress)
                objCmd.Parameters.AddWithValue("@databasename", databasename)
                objCmd.Parameters.AddWithValue("@activated", activated)
                objCmd.Parameters.AddWithValue("@id", id)
                objCmd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            ErrMsg = Server.HtmlEncode(ex.Message)
            Return False
        End Try
    End Function

    Protected Sub btAdd_Click(sender As Object, e As EventArgs) Handles btAdd.Click
        Dim ErrMsg As String = ""

        ' The checks run in field order and stop at the first empty box, which gets focus; only an
        ' empty string is rejected, so spaces pass.
        If txtDept.Text = "" Then
            ResultMsg.InnerHtml = "Please check code."
            txtDept.Focus()
            Exit Sub
        End If

        If txtFACI.Text = "" Then
            ResultMsg.InnerHtml = "Please check barnd name."
            txtFACI.Focus()
            Exit Sub
        End If

        If txtWHLO.Text = "" Then
            ResultMsg.InnerHtml = "Please check IPAddress."
            txtWHLO.Focus()
            Exit Sub
        End If

        If txtORTP.Text = "" Then
            ResultMsg.InnerHtml = "Please check database."
            txtORTP.Focus()
            Exit Sub
        End If

        Dim status As Boolean = InsertBrandInfo(txtDept.Text, txtFACI.Text, txtWHLO.Text, txtORTP.Text, ddlShop.SelectedValue, ErrMsg)
        If status = False Then
            ResultMsg.InnerHtml = ErrMsg
        Else
            ' Redirecting after a successful save drops the posted form and reloads the page, so
            ' the list shows the new row.
            Response.Redirect("MappingDatabaseBrand.aspx")
        End If

    End Sub

    Protected Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        Response.Redirect("MappingDatabaseBrand.aspx")
    End Sub

    Protected Sub btUpdate_Click(sender As Object, e As EventArgs) Handles btUpdate.Click
        Dim ErrMsg As String = ""

        If txtDept.Text = "" Then
            ResultMsg.InnerHtml = "Please check code."
            txtDept.Focus()
            Exit Sub
        End If

        If txtFACI.Text = "" Then
            ResultMsg.InnerHtml = "Please check barnd name."
            txtFACI.Focus()
            Exit Sub
        End If

        If txtWHLO.Text = "" Then
            ResultMsg.InnerHtml = "Please check IPAddress."
            txtWHLO.Focus()
            Exit Sub
        End If

        If txtORTP.Text = "" Then
            ResultMsg.InnerHtml = "Please check database."
            txtORTP.Focus()
            Exit Sub
        End If

        ' The id comes from the query string the edit page was opened with, which stays in the URL
        ' when the form posts back.
        Dim status As Boolean = UpdateBrandInfo(CInt(Request.QueryString("id")), txtDept.Text, txtFACI.Text, txtWHLO.Text, txtORTP.Text, ddlShop.SelectedValue, ErrMsg)
        If status = False Then
            ResultMsg.InnerHtml = ErrMsg
        Else
            Response.Redirect("MappingDatabaseBrand.aspx")
        End If

    End Sub

    Private Sub MappingDatabaseBrand_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        ' Runs after rendering and after the event handlers, so the connection stays open for all
        ' of them.
        objCnn.Close()
    End Sub

End Class
