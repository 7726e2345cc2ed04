' Lists active materials as an HTML table with an editable supplier code per row, and saves edited
' codes back to the mappingsuppliermaterialcode table. A group drop-down and a department
' drop-down that depends on it filter the table. Page_Load opens the shared connection and, on the
' first request only, fills the group list, then the department list from the selected group, then
' the table; the change handlers repeat the later steps. ShowReport names its inputs txt_p_i and
' hdf_p_i and writes their count into hdftotalrecord, and btnUpdateMapping_Click reads the posted
' form by those same names, so the two must stay in step.
Imports POSMySQL
Imports MySql.Data.MySqlClient
Imports System.Data
Imports System.Globalization
Imports System.Text

Partial Class MappingSupplierMaterialCode
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared by all query methods; objCnn is replaced on each load by the connection objDB opens,
    ''' and the Unload handler closes it.
    ''' </summary>
    Private objDB As New POSMySQL.POSControl.CDBUtil
    Private objCnn As New MySqlConnection
    ''' <summary>
    ''' Used by HtmlText so numbers and other values render without depending on the server's
    ''' culture.
    ''' </summary>
    Private InvC As CultureInfo = CultureInfo.InvariantCulture

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        objCnn = objDB.EstablishConnection()


        ' On postbacks the drop-downs keep their items and selections through view state;
        ' rebinding here would reset the selections before the change handlers run.
        If Not Page.IsPostBack Then
            setMaterialGroupData()
            ' Must follow setMaterialGroupData because the department query uses the group list's
            ' selected value, which after binding is the first group.
            setMaterialDeptData()
            ShowReport()
        End If

    End Sub

    Sub setMaterialGroupData()
        Dim dtMaterial As New DataTable
        dtMaterial = getMaterialGroup()
        ' With no groups the list keeps its existing items rather than being cleared.
        If dtMaterial.Rows.Count > 0 Then
            ddlGroupMaterials.DataTextField = "materialgroupname"
            ddlGroupMaterials.DataValueField = "materialgroupid"
            ddlGroupMaterials.DataSource = dtMaterial
            ddlGroupMaterials.DataBind()
        End If
    End Sub

    Sub setMaterialDeptData()
        Dim dtMaterialDept As New DataTable()
        dtMaterialDept = getMaterialDept(ddlGroupMaterials.SelectedValue)
        If dtMaterialDept.Rows.Count > 0 Then
            ddlDeptMaterials.DataTextField = "materialdeptname"
            ddlDeptMaterials.DataValueField = "materialdeptid"
            ddlDeptMaterials.DataSource = dtMaterialDept
            ddlDeptMaterials.DataBind()
        Else
            ' A group with no departments offers only All, not the previous group's departments.
            ddlDeptMaterials.Items.Clear()
            ddlDeptMaterials.Items.Add(New ListItem("All", "-1"))
        End If
    End Sub

    Function getMaterialGroup() As DataTable

        Dim sql As String = ""
        Dim dtMaterialGroup As New DataTable
        sql = "" _
            & "SELECT * FROM materialgroup WHERE deleted=0"

        dtMaterialGroup = objDB.List(sql, objCnn)

        Return dtMaterialGroup

    End Function

    ''' <summary>
    ''' A group id of -1 returns the departments of every active group, otherwise only that group's;
    ''' both the group and the department must be undeleted.
    ''' </summary>
    Function getMaterialDept(ByVal materialGroupId As Integer) As DataTable

        Dim sql As String = ""
        Dim dtMaterialDept As New DataTable
        sql = "" _
            & "SELECT * FROM materialgroup g INNER JOIN materialdept d ON g.materialgroupid=d.materialgroupid WHERE g.deleted=0 AND d.deleted=0"

        If Not materialGroupId = -1 Then
            sql &= " AND d.materialgroupid=" & materialGroupId
        End If

        dtMaterialDept = objDB.List(sql, objCnn)

        Return dtMaterialDept
    End Function

    Function getMappingMaterials(materialGroupId As Integer, materialDeptId As Integer) As DataTable
        Dim sql As String = ""
        Dim dt As New DataTable
        sql = "" _
            & "SELECT * FROM materialgroup g INNER JOIN materialdept d ON g.materialgroupid=d.materialgroupid INNER JOIN materials m ON d.materialdeptid=m.materialdeptid" _
            & " LEFT JOIN mappingsuppliermaterialcode mp ON m.materialcode=mp.materialcode" _
            & " WHERE g.deleted=0 AND d.deleted=0 AND m.deleted=0"

        ' -1 skips a filter, so group -1 with department -1 lists every active material.
        If Not materialGroupId = -1 Then
            sql &= " and g.materialgroupid=" & materialGroupId
        End If
        If Not materialDeptId = -1 Then
            sql &= " and d.materialdeptid=" & materialDeptId
        End If

        sql &= " ORDER BY m.materialcode,m.materialname"

        dt = objDB.List(sql, objCnn)

        Return dt
    End Function

    Sub ShowReport()
        Dim sb As New StringBuilder

        Dim dtMaterials As New DataTable
        ' The drop-down values are strings converted to the Integer parameters; -1 is the All
        ' value that setMaterialDeptData adds.
        dtMaterials = getMappingMaterials(ddlGroupMaterials.SelectedValue, ddlDeptMaterials.SelectedValue)

        sb.Append("<table class=""blue"">" _
                  & "<tr><th style=""width:5%;"">#</th><th style=""width:10%;"">รหัสวัตถุดิบ</th><th>ชื่อวัตถุดิบ</th><th style=""width:20%;"">รหัสวัตถุดิบผู้จัดจำหน่าย</th></tr>")
        If dtMaterials.Rows.Count > 0 Then
            For i As Integer = 0 To dtMaterials.Rows.Count - 1
                sb.Append("<tr>")
                ' The displayed number is one-based while input names use the zero-based index,
                ' e.g. the third row shows 3 and posts as txt_p_2 and hdf_p_2.
                sb.Append("<td align=""center"">" & i + 1 & "</td>")
                sb.Append("<td>" & HtmlText(dtMaterials.Rows(i)("materialcode")) & "</td>")
                sb.Append("<td>" & HtmlText(dtMaterials.Rows(i)("materialname")) & "</td>")
                ' The visible box carries the current supplier code and the hidden field the
                ' material code, so the save handler can pair each posted code with its material
                ' by index alone; the materialid in the element id is not read back, since form
                ' values are looked up by name.
                sb.Append("<td align=""center""><input class=""txtMV"" name=""txt_p_" & i & """ type=""text"" id=""txt_p_" & i & "_" & HtmlText(dtMaterials.Rows(i)("materialid")) & """ style=""width:100%;"" value=""" & HtmlText(dtMaterials.Rows(i)("suppliermaterialcode")) _
                                        & """><input name=""hdf_p_" & i & """ type=""hidden"" id=""hdf_p_" & i & """ value=""" & HtmlText(dtMaterials.Rows(i)("materialcode")) & """></td>")

                sb.Append("</tr>")
            Next
        End If

        ' The posted row count bounds the save loop; with zero rows the save handler writes
        ' nothing.
        sb.Append("<input name=""hdftotalrecord"" type=""hidden"" id=""hdftotalrecord"" value=""" & dtMaterials.Rows.Count & """>")
        sb.Append("</table>")

        OutputString.InnerHtml = sb.ToString

    End Sub

    ''' <summary>
    ''' Encodes every value placed in the markup, attribute values included, so quotes and angle
    ''' brackets in data are written as entities rather than ending an attribute or tag.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        Return Server.HtmlEncode(Convert.ToString(value, InvC))
    End Function

    ''' <summary>
    ''' Nothing becomes an empty string; other values are escaped for placement inside single-quoted
    ''' SQL literals.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Return MySqlHelper.EscapeString(value)
    End Function

    ''' <summary>
    ''' Adds one row to erp_mappinglocation, stripping single quotes from each text value before
    ''' escaping. Returns True with an empty resultText, or False with the exception text, so
    ''' callers check the result instead of catching.
    ''' </summary>
    Function InsertCustomerCode(ByVal shopID As Integer, ByVal shopCode As String, ByVal faci As String, ByVal whlo As String, ByVal ortp As String, ByRef resultText As String) As Boolean

        Dim strSQL As String = ""

        Try

            strSQL = "INSERT INTO erp_mappinglocation(ShopId,ShopCode,FACI,WHLO,ORTP)VALUES(" _
                    & shopID _
                    & ",'" & SqlText(shopCode.Replace("'", "")) & "'" _
                    & ",'" & SqlText(faci.Replace("'", "")) & "'" _
                    & ",'" & SqlText(whlo.Replace("'", "")) & "'" _
                    & ",'" & SqlText(ortp.Replace("'", "")) & "');"

            objDB.sqlExecute(strSQL, objCnn)

            resultText = ""
            Return True
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Overwrites the text columns of every erp_mappinglocation row with a matching shopid, with
    ''' the same quote stripping and the same True/False and resultText contract as
    ''' InsertCustomerCode.
    ''' </summary>
    Function UpdateCustomerCode(ByVal shopID As Integer, ByVal shopCode As String, ByVal faci As String, ByVal whlo As String, ByVal ortp As String, ByRef resultText As String) As Boolean

        Dim strSQL As String = ""

        Try

            strSQL = "update erp_mappinglocation set " _
                    & "ShopCode='" & SqlText(shopCode.Replace("'", "")) & "'" _
                    & ",faci='" & SqlText(faci.Replace("'", "")) & "'" _
                    & ",whlo='" & SqlText(whlo.Replace("'", "")) & "'" _
                    & ",ortp='" & SqlText(ortp.Replace("'", "")) & "' where shopid=" & shopID & ";"

            objDB.sqlExecute(strSQL, objCnn)

            resultText = ""
            Return True
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

    End Function

    Protected Sub ddlGroupMaterials_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlGroupMaterials.SelectedIndexChanged
        ' Departments are rebuilt for the new group first, so the report filters on a department
        ' that belongs to that group.
        setMaterialDeptData()
        ShowReport()
    End Sub

    Protected Sub ddlDeptMaterials_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlDeptMaterials.SelectedIndexChanged
        ShowReport()
    End Sub

    Protected Sub btnUpdateMapping_Click(sender As Object, e As EventArgs) Handles btnUpdateMapping.Click

        Dim totalRecord As Integer = 0
        Dim materialCode As String = ""
        Dim suppliermaterialcode As String = ""
        Dim sb As New StringBuilder

        ' The count comes from the hidden field written by ShowReport and is converted implicitly
        ' to Integer.
        totalRecord = Request.Form("hdftotalrecord")

        If totalRecord > 0 Then
            For i As Integer = 0 To totalRecord - 1
                materialCode = Request.Form("hdf_p_" & i)
                suppliermaterialcode = Request.Form("txt_p_" & i)

                ' An empty box only removes the mapping; a filled one deletes and then inserts, so
                ' after the batch each material has at most one mapping row, e.g. changing a code
                ' from X to Y deletes the X row and inserts Y.
                If suppliermaterialcode = "" Then
                    sb.Append("DELETE FROM mappingsuppliermaterialcode WHERE materialcode='" & SqlText(materialCode) & "';")
                Else
                    sb.Append("DELETE FROM mappingsuppliermaterialcode WHERE materialcode='" & SqlText(materialCode) & "';")
                    sb.Append("INSERT INTO mappingsuppliermaterialcode(materialcode,SupplierMaterialCode)VALUES('" & SqlText(materialCode) & "','" & SqlText(suppliermaterialcode) & "');" & vbCrLf)

                End If
            Next

            ' All statements go to the database in one sqlExecute call as a single multi-statement
            ' batch.
            If sb.ToString() <> "" Then
                objDB.sqlExecute(sb.ToString(), objCnn)
            End If
        End If

        ' Rebuilt so the table shows the codes just saved.
        ShowReport()
    End Sub

    Private Sub MappingSupplierMaterialCode_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub
End Class
