Imports System.Data
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports CLRUtility
Imports System.Text
''' <summary>
''' Page for maintaining exchange groups, each tied to one main currency and a start/end date range.
''' Without the action=1 query value it is in add mode; with action=1 and an id it is in edit mode
''' and loads that group. Both modes list every group below the form. The buttons post back, save,
''' and redirect to the bare page URL.
''' </summary>
Public Class ExchangeRateCurrencyGroup
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Database helper and the connection shared by every query method. Page_Load opens the
    ''' connection and the Unload handler closes it, so the data methods only work between those two
    ''' events.
    ''' </summary>
    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' Written into UpdateStaffID on insert and update. It falls back to 1 when the session holds
    ''' no staff id.
    ''' </summary>
    Dim staffId As Integer = 1
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' This must come first: on a postback, Load runs before the button click handlers, so
            ' they find objCnn already open.
            objCnn = objDB.EstablishConnection

            If Session("staffid") = Nothing Then
                staffId = 1
            Else
                staffId = Session("staffid")
            End If

            ' Edit mode. The form is filled from the group named by the id query value, and
            ' Update/Cancel are shown instead of Add.
            If Request.QueryString("action") = 1 Then
                ' Only on the first GET. On postbacks the text box and currency list keep their
                ' posted values, and the click handlers rebuild the date dropdowns themselves.
                If Not Page.IsPostBack Then
                    btUpdate.Visible = True
                    btCancel.Visible = True
                    btAdd.Visible = False
                    Dim dt As New DataTable
                    ' The id query value is converted to Integer implicitly. A non-numeric id, or
                    ' an id with no matching row, throws in this block and is reported through the
                    ' outer Catch into ResultMsg.
                    dt = GetGroupInfo(Request.QueryString("id"))
                    txtCurrencyName.Text = dt.Rows(0).Item("ExchangeGroupName")
                    Dim startDate As Date = dt.Rows(0).Item("StartDate")
                    Dim endDate As Date = dt.Rows(0).Item("EndDate")
                    ' This is set before showCurrency binds the list. The list control keeps the
                    ' value and selects the matching item once the data arrives.
                    ddlCurrency.SelectedValue = dt.Rows(0).Item("MainCurrencyId")
                    ' Date rendering errors are swallowed here, so the rest of the edit form still
                    ' loads and the date areas are left unfilled.
                    Try
                        ' The prefix passed here is what the click handlers read back as
                        ' date_startdate_Day, _Month and _Year from Request.Form. It must stay in
                        ' step with those handlers.
                        date_startdate.InnerHtml = Utilitys.ShowDropDownListDate("date_startdate", "font_large_black", 2, startDate.Day, startDate.Month, startDate.Year, 1, 1, True, True, True, True)
                        date_enddate.InnerHtml = Utilitys.ShowDropDownListDate("date_enddate", "font_large_black", 2, endDate.Day, endDate.Month, endDate.Year, 1, 1, True, True, True, True)
                    Catch ex As Exception

                    End Try

                    showCurrency()
                    ShowReport()
                End If
            Else
                If Not Page.IsPostBack Then
                    ' Add-mode defaults: the start is day 1 of the current month and the end is
                    ' today. For example, on the 17th of a month the dropdowns show the 1st to the
                    ' 17th of that month.
                    date_startdate.InnerHtml = Utilitys.ShowDropDownListDate("date_startdate", "font_large_black", 2, 1, Now.Month, Now.Year, 1, 1, True, True, True, True)
                    date_enddate.InnerHtml = Utilitys.ShowDropDownListDate("date_enddate", "font_large_black", 2, Now.Day, Now.Month, Now.Year, 1, 1, True, True, True, True)
                    showCurrency()
                    ShowReport()
                End If

            End If
        Catch ex As Exception
            ResultMsg.InnerText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Fills the currency list from the undeleted currencies. CurrencyName is the visible text and
    ''' CurrencyID the value, which the click handlers pass on as mainCurrencyId.
    ''' </summary>
    Public Sub showCurrency()
        Dim dt As New DataTable
        dt = GetCurrencyName()
        ddlCurrency.DataTextField = "CurrencyName"
        ddlCurrency.DataValueField = "CurrencyID"

        ddlCurrency.DataSource = dt
        ddlCurrency.DataBind()
    End Sub

    Public Function GetCurrencyName() As DataTable
        Dim strSQL As String = ""
        Dim dt As New DataTable
        strSQL = "SELECT * FROM ExchangeRate_Currency WHERE deleted=0"
        dt = objDB.List(strSQL, objCnn)
        Return dt
    End Function

    ''' <summary>
    ''' Same query as the parameterless overload, filtered to a single CurrencyId.
    ''' </summary>
    Public Function GetCurrencyName(ByVal Id As Integer) As DataTable
        Dim strSQL As String = ""
        Dim dt As New DataTable
        strSQL = "SELECT * FROM ExchangeRate_Currency WHERE deleted=0 AND CurrencyId=" & Id
        dt = objDB.List(strSQL, objCnn)
        Return dt
    End Function

    ''' <summary>
    ''' Builds the group list as an HTML string in OutputString. Group and currency names are
    ''' HTML-encoded. Dates are formatted as a two-digit day, the full month name and a four-digit
    ''' year.
    ''' </summary>
    Public Sub ShowReport()
        Dim builder As StringBuilder = New StringBuilder
        Dim dt As New DataTable
        dt = GetGroupInfo()
        builder.Append("<table class=""blue""><tr><th>#</th><th>Group Name</th><th>Start Date</th><th>End Date</th><th>Currency</th><th>Edit</th><th>Apply To Shop</th></tr>")
        If dt.Rows.Count > 0 Then
            For index = 0 To dt.Rows.Count - 1
                builder.Append("<tr>")
                ' Row numbers are 1-based display counters, not database ids.
                builder.Append("<td align=""center"">" & index + 1 & "</td>")
                builder.Append("<td>" & Server.HtmlEncode(dt.Rows(index).Item("ExchangeGroupName").ToString()) & "</td>")
                builder.Append("<td align=""center"">" & Format(dt.Rows(index).Item("StartDate"), "dd MMMM yyyy") & "</td>")
                builder.Append("<td align=""center"">" & Format(dt.Rows(index).Item("EndDate"), "dd MMMM yyyy") & "</td>")
                builder.Append("<td>" & Server.HtmlEncode(dt.Rows(index).Item("CurrencyName").ToString()) & "</td>")
                ' The Edit link reloads this page in edit mode for that group's ExchangeGroupID.
                builder.Append("<td align=""center""><a href=""ExchangeRateCurrencyGroup.aspx?action=1&id=" & dt.Rows(index).Item("ExchangeGroupID") & """>Edit</a></td>")
                ' This opens a separate popup page for the group, passing the group id, Action=2
                ' and this page's name as requestFormID.
                builder.Append("<td align=""center""><a href=""#"" onclick=""javascript:window.open('ExchangeRateCurrencyGroupApplyToShop.aspx?Action=2&requestFormID=ExchangeRateCurrencyGroup&groupid=" & dt.Rows(index).Item("ExchangeGroupID") & "','_blank','location=1,status=1,scrollbars=1,width=580,height=600')"">Apply To Shop</a></td>")
                builder.Append("</tr>")
            Next
        End If
        builder.Append("</table>")
        OutputString.InnerHtml = builder.ToString
    End Sub

    Public Function GetGroupInfo() As DataTable
        Dim strSQL As String = ""
        Dim dt As New DataTable
        ' The Deleted=0 test sits in the join condition of an inner join. Any group whose main
        ' currency is deleted therefore drops out of the list and cannot be loaded for editing.
        strSQL = "SELECT * FROM exchangerate_exchangegroup a INNER JOIN exchangerate_currency b ON a.MainCurrencyID=b.CurrencyID AND b.Deleted=0"
        dt = objDB.List(strSQL, objCnn)
        Return dt
    End Function

    Public Function GetGroupInfo(ByVal Id As Integer) As DataTable
        Dim strSQL As String = ""
        Dim dt As New DataTable
        strSQL = "SELECT * FROM exchangerate_exchangegroup a INNER JOIN exchangerate_currency b ON a.MainCurrencyID=b.CurrencyID AND b.Deleted=0 WHERE a.ExchangeGroupID=" & Id
        dt = objDB.List(strSQL, objCnn)
        Return dt
    End Function

    ''' <summary>
    ''' Picks the new key as MAX(ExchangeGroupID)+1. On an empty table MAX returns NULL, so the id
    ''' is 1; if the highest id is 7, the new row gets 8. On failure it returns False with the
    ''' exception message HTML-encoded in ErrMsg.
    ''' </summary>
    Public Function InsertGroupInfo(ByVal groupName As String, ByVal startDate As Date, ByVal toDate As Date, ByVal mainCurrencyId As Integer, ByRef ErrMsg As String) As Boolean
        Dim strSQL As String = ""
        Dim dt As New DataTable
        Dim id As Integer = 0
        Try

            strSQL = "SELECT MAX(ExchangeGroupID)AS maxid FROM exchangerate_exchangegroup"
            dt = objDB.List(strSQL, objCnn)
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0).Item("maxid")) Then
                    id = dt.Rows(0).Item("maxid") + 1
                Else
                    id = 1
                End If
            Else
                id = 1
            End If


            ' The group name is escaped with MySqlHelper.EscapeString. The Utilitys.FormatDate
            ' results are placed without surrounding quotes, so that helper must produce the whole
            ' SQL date literal. InsertDate and UpdateDate both take the current time.
            strSQL = "INSERT INTO exchangerate_exchangegroup(ExchangeGroupID,ExchangeGroupName,MainCurrencyID,StartDate,EndDate,InsertDate,UpdateStaffID,UpdateDate) VALUES(" & id & ",'" & MySqlHelper.EscapeString(groupName) & "'," & mainCurrencyId & "," & Utilitys.FormatDate(startDate) & "," & Utilitys.FormatDate(toDate) & "," & Utilitys.FormatDate(Now) & "," & staffId & "," & Utilitys.FormatDate(Now) & ");"
            objDB.sqlExecute(strSQL, objCnn)

            Return True
        Catch ex As Exception
            ErrMsg = Server.HtmlEncode(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every editable column plus UpdateStaffID and UpdateDate for the given group,
    ''' leaving InsertDate as it was. Errors come back the same way as in InsertGroupInfo.
    ''' </summary>
    Public Function UpdateGroupInfo(ByVal id As Integer, ByVal groupName As String, ByVal startDate As Date, ByVal toDate As Date, ByVal mainCurrencyId As Integer, ByRef ErrMsg As String) As Boolean
        Dim strSQL As String = ""


        Try
            strSQL = "update exchangerate_exchangegroup set ExchangeGroupName='" & MySqlHelper.EscapeString(groupName) & "',StartDate=" & Utilitys.FormatDate(startDate) & ",EndDate=" & Utilitys.FormatDate(toDate) & ",MainCurrencyID=" & mainCurrencyId & ",UpdateStaffID=" & staffId & ",UpdateDate=" & Utilitys.FormatDate(Now) & " where ExchangeGroupID=" & id & ";"
            objDB.sqlExecute(strSQL, objCnn)
            Return True
        Catch ex As Exception
            ErrMsg = Server.HtmlEncode(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Validates the name, then builds both dates from the posted day/month/year fields. It inserts
    ''' the row and, on success, redirects so the list is reloaded in add mode.
    ''' </summary>
    Protected Sub btAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btAdd.Click
        Dim startDate As Date
        Dim ErrMsg As String = ""


        If txtCurrencyName.Text = "" Then
            ResultMsg.InnerHtml = "Please check group name."
            txtCurrencyName.Focus()
            Exit Sub
        End If

        Dim toDate As Date
        Try
            ' If any posted date part is empty, the handler exits without a message. A part
            ' combination that is not a real date, such as day 31 with month 2, makes the Date
            ' constructor throw, and the Catch shows "Please check date."
            If Request.Form("date_startdate_Day") <> "" And Request.Form("date_startdate_Month") <> "" And Request.Form("date_startdate_Year") <> "" And Request.Form("date_startdate_Day") <> "" Then
                startDate = New Date(CInt(Request.Form("date_startdate_Year")), CInt(Request.Form("date_startdate_Month")), CInt(Request.Form("date_startdate_Day")))
            Else
                Exit Sub
            End If

            If Request.Form("date_enddate_Day") <> "" And Request.Form("date_enddate_Month") <> "" And Request.Form("date_enddate_Year") <> "" And Request.Form("date_enddate_Day") <> "" Then
                toDate = New Date(CInt(Request.Form("date_enddate_Year")), CInt(Request.Form("date_enddate_Month")), CInt(Request.Form("date_enddate_Day")))
            Else
                Exit Sub
            End If

            ' Re-renders the dropdowns with the posted dates, so that a failed save still shows
            ' the user's choices.
            date_startdate.InnerHtml = Utilitys.ShowDropDownListDate("date_startdate", "font_large_black", 2, startDate.Day, startDate.Month, startDate.Year, 1, 1, True, True, True, True)
            date_enddate.InnerHtml = Utilitys.ShowDropDownListDate("date_enddate", "font_large_black", 2, toDate.Day, toDate.Month, toDate.Year, 1, 1, True, True, True, True)
        Catch ex As Exception
            ResultMsg.InnerHtml = "Please check date."
            Exit Sub
        End Try


        ' SelectedValue is a string that is converted to Integer implicitly for mainCurrencyId.
        If Not InsertGroupInfo(txtCurrencyName.Text, startDate, toDate, ddlCurrency.SelectedValue, ErrMsg) Then
            ResultMsg.InnerHtml = ErrMsg
        Else
            Response.Redirect("ExchangeRateCurrencyGroup.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Drops the query string, which returns the page to add mode.
    ''' </summary>
    Protected Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btCancel.Click
        Response.Redirect("ExchangeRateCurrencyGroup.aspx")
    End Sub

    ''' <summary>
    ''' Follows the same steps as btAdd_Click. The group id still comes from the query string,
    ''' because the postback goes to the same edit-mode URL.
    ''' </summary>
    Protected Sub btUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btUpdate.Click
        Dim startDate As Date
        Dim ErrMsg As String = ""
        If txtCurrencyName.Text = "" Then
            ResultMsg.InnerHtml = "Please check group name."
            txtCurrencyName.Focus()
            Exit Sub
        End If

        Dim toDate As Date
        Try
            If Request.Form("date_startdate_Day") <> "" And Request.Form("date_startdate_Month") <> "" And Request.Form("date_startdate_Year") <> "" And Request.Form("date_startdate_Day") <> "" Then
                startDate = New Date(CInt(Request.Form("date_startdate_Year")), CInt(Request.Form("date_startdate_Month")), CInt(Request.Form("date_startdate_Day")))
            Else
                Exit Sub
            End If

            If Request.Form("date_enddate_Day") <> "" And Request.Form("date_enddate_Month") <> "" And Request.Form("date_enddate_Year") <> "" And Request.Form("date_enddate_Day") <> "" Then
                toDate = New Date(CInt(Request.Form("date_enddate_Year")), CInt(Request.Form("date_enddate_Month")), CInt(Request.Form("date_enddate_Day")))
            Else
                Exit Sub
            End If

            date_startdate.InnerHtml = Utilitys.ShowDropDownListDate("date_startdate", "font_large_black", 2, startDate.Day, startDate.Month, startDate.Year, 1, 1, True, True, True, True)
            date_enddate.InnerHtml = Utilitys.ShowDropDownListDate("date_enddate", "font_large_black", 2, toDate.Day, toDate.Month, toDate.Year, 1, 1, True, True, True, True)
        Catch ex As Exception
            ResultMsg.InnerHtml = "Please check date."
            Exit Sub
        End Try

        ' On success the redirect leaves edit mode. On failure the form stays filled and shows the
        ' encoded error.
        If Not UpdateGroupInfo(Request.QueryString("id"), txtCurrencyName.Text, startDate, toDate, ddlCurrency.SelectedValue, ErrMsg) Then
            ResultMsg.InnerHtml = ErrMsg
        Else
            Response.Redirect("ExchangeRateCurrencyGroup.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Closes the shared connection at the end of each request.
    ''' </summary>
    Private Sub ExchangeRateCurrencyGroup_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub
End Class
