' Runs one page that lists, adds and edits the exchange rates each exchange group holds for its
' currencies, kept in the MySQL table exchangerate_exchangetable. Page_Load opens the connection
' that every query method shares through objCnn, and ExchangeRate_Unload closes it, so the queries
' only work between those two events. Without action=1 in the query string, the page fills the
' group list, offers the currencies the selected group has no rate for yet, and shows that group's
' rate table. With action=1 it loads the single row named by groupid and id for editing. Add and
' Update check the form, write the row, remember the group in Session and redirect back to the
' plain page, whose first load reselects that group.
Imports System.Data
Imports POSMySQL
Imports System.Text.RegularExpressions
Imports System
Imports MySql.Data
Imports MySql.Data.MySqlClient

Partial Class ExchangeRate
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' All database work goes through this helper: EstablishConnection supplies the connection,
    ''' List fills the DataTables read here and sqlExecute runs the insert and the update.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    ''' <summary>
    ''' Shared by every query method; it is replaced in Page_Load by the connection from
    ''' EstablishConnection and closed in ExchangeRate_Unload.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    ''' <summary>
    ''' Holds the name of the selected group's main currency, which ShowReport uses as the heading
    ''' of the rate column, so it must be set before ShowReport runs; as a page field it lasts one
    ''' request and stays Nothing when the group has no main currency.
    ''' </summary>
    Dim mainCurrency As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Comes first because every branch below, and every event handler that runs after
            ' Load, reads objCnn.
            objCnn = objDB.EstablishConnection
            ' action=1 comes from the Edit links that ShowReport writes and puts the page into
            ' edit mode.
            If Request.QueryString("action") = 1 Then
                ' The lists are filled only on the first request; later postbacks are handled by
                ' the button and dropdown events.
                If Not Page.IsPostBack Then
                    btUpdate.Visible = True
                    btCancel.Visible = True
                    btAdd.Visible = False
                    Dim dtMainCurrency As DataTable
                    Dim dt As New DataTable
                    ' Groups are bound first so that the row's group can be selected afterwards,
                    ' which overrides any group remembered in Session.
                    getGroupCurrency()
                    ' Reads the one rate row for the group and currency in the query string; if
                    ' there is none, Rows(0) throws and the Catch shows the message.
                    dt = GetCurrencyInfo(CInt(Request.QueryString("groupid")), CInt(Request.QueryString("id")))
                    ddlGroupName.SelectedValue = CStr(dt.Rows(0).Item("ExchangeGroupID"))
                    ' In edit mode the currency list holds only the currency being edited, so
                    ' Update cannot move the rate to another currency.
                    GetCurrencyNameInfo(CInt(dt.Rows(0).Item("CurrencyID")))
                    ddlCurrencyName.SelectedValue = CStr(dt.Rows(0).Item("CurrencyID"))
                    txtExchangeRate.Text = CStr(dt.Rows(0).Item("ExchangeRate"))
                    txtRatio.Text = CStr(dt.Rows(0).Item("MainCurrencyRatio"))
                    dtMainCurrency = GetMainCurrencyInfo(CInt(dt.Rows(0).Item("ExchangeGroupID")))
                    If dtMainCurrency.Rows.Count > 0 Then
                        If IsDBNull(dtMainCurrency.Rows(0).Item("currencyname")) = False Then
                            currencyInfo.InnerText = CStr(dtMainCurrency.Rows(0).Item("currencyname"))
                            mainCurrency = CStr(dtMainCurrency.Rows(0).Item("currencyname"))
                        End If
                    End If
                    ' Runs after mainCurrency is set so that the table heading shows the main
                    ' currency name.
                    ShowReport()
                End If
            Else
                If Not Page.IsPostBack Then
                    Dim dtMainCurrency As DataTable
                    getGroupCurrency()
                    ' Uses the group that getGroupCurrency left selected: the Session group if one
                    ' is remembered, else the first row, or the placeholder 0 when there are no
                    ' groups.
                    getCurrency(CInt(ddlGroupName.SelectedValue))
                    dtMainCurrency = GetMainCurrencyInfo(CInt(ddlGroupName.SelectedValue))
                    If dtMainCurrency.Rows.Count > 0 Then
                        If IsDBNull(dtMainCurrency.Rows(0).Item("currencyname")) = False Then
                            currencyInfo.InnerText = CStr(dtMainCurrency.Rows(0).Item("currencyname"))
                            mainCurrency = CStr(dtMainCurrency.Rows(0).Item("currencyname"))
                        End If
                    End If
                    ShowReport()
                End If
            End If

        Catch ex As Exception
            ' Any failure while loading, such as a non-numeric id in the query string, ends here
            ' and is shown as plain text.
            ResultMsg.InnerText = ex.Message
        End Try

    End Sub
    ''' <summary>
    ''' Binds the currency list to the single non-deleted currency with this ID; when none matches,
    ''' the list holds only the placeholder with value 0.
    ''' </summary>
    Sub GetCurrencyNameInfo(ByVal Id As Integer)
        Dim strSQL As String = ""
        Dim dtCurrencyInfo As New DataTable
        strSQL = "SELECT * FROM ExchangeRate_Currency WHERE deleted=0 AND CurrencyId=" & Id
        dtCurrencyInfo = objDB.List(strSQL, objCnn)
        ddlCurrencyName.DataTextField = "CurrencyName"
        ddlCurrencyName.DataValueField = "CurrencyID"
        ddlCurrencyName.DataSource = dtCurrencyInfo
        ddlCurrencyName.DataBind()
        If dtCurrencyInfo.Rows.Count = 0 Then
            ddlCurrencyName.Items.Insert(0, "-- select --")
            ddlCurrencyName.Items(0).Value = "0"
        End If
    End Sub
    ''' <summary>
    ''' Offers only currencies that can still be added to the group: those that are not deleted,
    ''' have no rate row in the group yet and are not the group's main currency.
    ''' </summary>
    Sub getCurrency(ByVal groupId As Integer)
        Dim dtMainCurrency As DataTable
        Dim strSQL As String = ""
        Dim dt As New DataTable
        ' Stays 0 when the group has no main currency row, and the last condition then compares
        ' against 0.
        Dim mainCurrencyId As Integer = 0
        dtMainCurrency = GetMainCurrencyInfo(groupId)
        If dtMainCurrency.Rows.Count > 0 Then
            If IsDBNull(dtMainCurrency.Rows(0).Item("MainCurrencyID")) = False Then
                mainCurrencyId = CInt(dtMainCurrency.Rows(0).Item("MainCurrencyID"))
            End If
        End If
        ' Example: for group 3 with main currency 1 and rates for currencies 2 and 5, every
        ' non-deleted currency except 1, 2 and 5 is offered.
        strSQL = "SELECT * FROM exchangerate_currency WHERE deleted=0 AND CurrencyID NOT IN(SELECT CurrencyID FROM exchangerate_exchangetable WHERE ExchangeGroupID=" & groupId & ") AND CurrencyID <>" & mainCurrencyId
        dt = objDB.List(strSQL, objCnn)
        ddlCurrencyName.DataTextField = "CurrencyName"
        ddlCurrencyName.DataValueField = "CurrencyID"
        ddlCurrencyName.DataSource = dt
        ddlCurrencyName.DataBind()
        ' btAdd_Click rejects the placeholder value 0, which is all the list holds when nothing
        ' can be added.
        If dt.Rows.Count = 0 Then
            ddlCurrencyName.Items.Insert(0, "-- select --")
            ddlCurrencyName.Items(0).Value = "0"
        End If
    End Sub
    ''' <summary>
    ''' Lists every group; the placeholder 0 appears only when the table is empty.
    ''' </summary>
    Sub getGroupCurrency()
        Dim strSQL As String = ""
        Dim dt As New DataTable
        strSQL = "SELECT * FROM exchangerate_exchangegroup"
        dt = objDB.List(strSQL, objCnn)
        ddlGroupName.DataTextField = "ExchangeGroupName"
        ddlGroupName.DataValueField = "ExchangeGroupID"
        ddlGroupName.DataSource = dt
        ddlGroupName.DataBind()
        If dt.Rows.Count = 0 Then
            ddlGroupName.Items.Insert(0, "-- select --")
            ddlGroupName.Items(0).Value = "0"
        End If

        ' Restores the group last written by InsertCurrencyInfo or UpdateCurrencyInfo, so after
        ' their redirect the page reopens on the same group.
        If Not (Session("crrGroupId") Is Nothing) Then

            ddlGroupName.SelectedValue = CStr(Session("crrGroupId"))
        End If
    End Sub
    ''' <summary>
    ''' Returns the group row joined to its main currency; the table is empty when the group has
    ''' none or that currency is deleted, so callers check Rows.Count and DBNull before reading
    ''' currencyname.
    ''' </summary>
    Function GetMainCurrencyInfo(ByVal Id As Integer) As DataTable
        Dim strSQL As String = ""
        Dim dtCurrencyInfo As New DataTable
        strSQL = "SELECT * FROM exchangerate_exchangegroup a INNER JOIN " & _
                   "exchangerate_currency b ON a.MainCurrencyID=b.CurrencyID AND b.Deleted=0 WHERE a.ExchangeGroupID=" & Id

        dtCurrencyInfo = objDB.List(strSQL, objCnn)
        Return dtCurrencyInfo
    End Function
    ''' <summary>
    ''' Rebuilds the rate table for the selected group as HTML and places it in OutputString.
    ''' </summary>
    Sub ShowReport()
        Dim dt As New DataTable
        Dim code As New Text.StringBuilder

        dt = GetCurrencyInfo(CInt(ddlGroupName.SelectedValue))
        code.Append("<table class=""blue"">")
        code.Append("<tr><th>#</th><th></th><th>CurrencyName</th><th>" & mainCurrency & "</th><th>Edit</th></tr>")
        If dt.Rows.Count > 0 Then

            For i As Integer = 0 To dt.Rows.Count - 1
                code.Append("<tr>")
                ' Numbering starts at 1: the first row, i = 0, shows "1.".
                code.Append("<td align=""center"">" & i + 1 & ".</td>")
                ' The unlabeled second column holds the ratio, and the column headed by the main
                ' currency holds the rate.
                code.Append("<td align=""right"">" & dt.Rows(i).Item("MainCurrencyRatio") & "</td>")
                code.Append("<td>" & dt.Rows(i).Item("CurrencyShortName") & " (" & dt.Rows(i).Item("CurrencyName") & ")</td>")
                code.Append("<td align=""right"">" & dt.Rows(i).Item("ExchangeRate") & "</td>")
                ' Each link reopens this page with action=1 and the row's currency and group,
                ' which Page_Load reads in its edit branch.
                code.Append("<td align=""center""><a href=""ExchangeRate.aspx?action=1&id=" & dt.Rows(i).Item("CurrencyID") & "&groupid=" & dt.Rows(i).Item("ExchangeGroupID") & """>Edit</a></td>")
                code.Append("</tr>")

            Next
        End If
        code.Append("</table>")

        OutputString.InnerHtml = code.ToString

    End Sub
    ''' <summary>
    ''' Returns every non-deleted currency that has a rate row in the group, together with the rate
    ''' columns from exchangerate_exchangetable.
    ''' </summary>
    Function GetCurrencyInfo(ByVal groupId As Integer) As DataTable
        Dim strSQL As String = ""
        Dim dtCurrencyInfo As New DataTable
        strSQL = "SELECT * FROM exchangerate_currency a INNER JOIN exchangerate_exchangetable b ON a.CurrencyID=b.CurrencyID AND a.deleted=0 WHERE b.ExchangeGroupID = " & groupId
        dtCurrencyInfo = objDB.List(strSQL, objCnn)
        Return dtCurrencyInfo
    End Function
    ''' <summary>
    ''' Uses the same join narrowed to one currency; it loads the edit form and tests whether a
    ''' group holds that currency.
    ''' </summary>
    Function GetCurrencyInfo(ByVal groupId As Integer, ByVal Id As Integer) As DataTable
        Dim strSQL As String = ""
        Dim dtCurrencyInfo As New DataTable
        strSQL = "SELECT * FROM exchangerate_currency a INNER JOIN exchangerate_exchangetable b ON a.CurrencyID=b.CurrencyID AND a.deleted=0 WHERE b.ExchangeGroupID = " & groupId & " AND b.CurrencyID=" & Id
        dtCurrencyInfo = objDB.List(strSQL, objCnn)
        Return dtCurrencyInfo
    End Function
    Function InsertCurrencyInfo(ByVal groupId As Integer, ByVal currencyId As Integer, ByVal exchangeRate As Decimal, ByVal ratio As Decimal, ByRef ErrMsg As String) As Boolean
        Dim sqlString As String = ""
        Try
            ' Set before the insert, so the group is remembered even when the insert fails.
            Session("crrGroupId") = groupId
            sqlString = "INSERT INTO exchangerate_exchangetable(ExchangeGroupID,CurrencyID,ExchangeRate,MainCurrencyRatio)VALUES(" & groupId & "," & currencyId & "," & exchangeRate & "," & ratio & ");"
            objDB.sqlExecute(sqlString, objCnn)
            Return True
        Catch ex As Exception
            ' A failure returns False with its reason in ErrMsg; the caller then stays on the page
            ' and shows it.
            ErrMsg = Server.HtmlEncode(ex.Message)
            Return False
        End Try
    End Function
    Function UpdateCurrencyInfo(ByVal groupId As Integer, ByVal currencyId As Integer, ByVal exchangeRate As Decimal, ByVal ratio As Decimal, ByRef ErrMsg As String) As Boolean
        Dim sqlString As String = ""
        Try
            ' As in the insert, the group is remembered before the statement runs.
            Session("crrGroupId") = groupId
            ' Matches on the group and currency pair, so only the rate and the ratio change.
            sqlString = "update exchangerate_exchangetable set ExchangeRate=" & exchangeRate & ",MainCurrencyRatio=" & ratio & " where ExchangeGroupID=" & groupId & " AND CurrencyID=" & currencyId & " ;"
            objDB.sqlExecute(sqlString, objCnn)
            Return True
        Catch ex As Exception
            ErrMsg = Server.HtmlEncode(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The checks run in the order rate, ratio, group, currency; the first that fails writes its
    ''' message and stops, so only one message shows at a time.
    ''' </summary>
    Protected Sub btAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btAdd.Click
        Dim ErrMsg As String = ""
        If IsNumeric(txtExchangeRate.Text) = False Then
            ResultMsg.InnerHtml = "Please check ExchangeRate."
            txtExchangeRate.Focus()
            Exit Sub
        End If
        If IsNumeric(txtRatio.Text) = False Then
            ResultMsg.InnerHtml = "Please check Ratio."
            txtRatio.Focus()
            Exit Sub
        End If
        ' 0 is the placeholder value, which is present only when there are no groups.
        If ddlGroupName.SelectedValue = 0 Then
            ResultMsg.InnerHtml = "Please check group currency."
            Exit Sub
        End If
        ' 0 here means the group has no currency left to add.
        If ddlCurrencyName.SelectedValue = 0 Then
            ResultMsg.InnerHtml = "Please check currency name."
            Exit Sub
        End If
        If InsertCurrencyInfo(CInt(ddlGroupName.SelectedValue), CInt(ddlCurrencyName.SelectedValue), CDec(txtExchangeRate.Text), CDec(txtRatio.Text), ErrMsg) = False Then
            ResultMsg.InnerHtml = ErrMsg
            Exit Sub
        Else
            ' Redirecting without a query string returns to add mode and rebuilds the page on a
            ' fresh request.
            Response.Redirect("ExchangeRate.aspx")
        End If
    End Sub
    Protected Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btCancel.Click
        ' Drops action, id and groupid, so the page returns to add mode.
        Response.Redirect("ExchangeRate.aspx")
    End Sub
    ''' <summary>
    ''' Runs the same checks as btAdd_Click, then updates the row for the selected group and
    ''' currency, which in edit mode is the currency being edited.
    ''' </summary>
    Protected Sub btUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btUpdate.Click
        Dim ErrMsg As String = ""
        If IsNumeric(txtExchangeRate.Text) = False Then
            ResultMsg.InnerHtml = "Please check ExchangeRate."
            txtExchangeRate.Focus()
            Exit Sub
        End If
        If IsNumeric(txtRatio.Text) = False Then
            ResultMsg.InnerHtml = "Please check Ratio."
            txtRatio.Focus()
            Exit Sub
        End If
        If ddlGroupName.SelectedValue = 0 Then
            ResultMsg.InnerHtml = "Please check group currency."
            Exit Sub
        End If
        ' 0 here means the selected group holds no rate for the edited currency.
        If ddlCurrencyName.SelectedValue = 0 Then
            ResultMsg.InnerHtml = "Please check currency name."
            Exit Sub
        End If
        If UpdateCurrencyInfo(CInt(ddlGroupName.SelectedValue), CInt(ddlCurrencyName.SelectedValue), CDec(txtExchangeRate.Text), CDec(txtRatio.Text), ErrMsg) = False Then
            ResultMsg.InnerHtml = ErrMsg
            Exit Sub
        Else
            Response.Redirect("ExchangeRate.aspx")
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the main currency label, the currency list and the rate table for a newly chosen
    ''' group.
    ''' </summary>
    Private Sub ddlGroupName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlGroupName.SelectedIndexChanged
        Try
            ' mainCurrency starts empty on each request, so it is filled here before ShowReport
            ' uses it for the heading.
            Dim dtMainCurrency As DataTable = GetMainCurrencyInfo(CInt(ddlGroupName.SelectedValue))
            If dtMainCurrency.Rows.Count > 0 Then
                If IsDBNull(dtMainCurrency.Rows(0).Item("currencyname")) = False Then
                    currencyInfo.InnerText = CStr(dtMainCurrency.Rows(0).Item("currencyname"))
                    mainCurrency = CStr(dtMainCurrency.Rows(0).Item("currencyname"))
                End If
            End If
            ' Edit mode keeps only the edited currency, and only while the chosen group has a rate
            ' for it; otherwise the list holds only the placeholder, which Update rejects.
            If Request.QueryString("action") = 1 Then
                GetCurrencyNameInfo(If(GetCurrencyInfo(CInt(ddlGroupName.SelectedValue), CInt(Request.QueryString("id"))).Rows.Count > 0, CInt(Request.QueryString("id")), 0))
            Else
                ' In add mode the list shows only the currencies the new group can still take.
                getCurrency(CInt(ddlGroupName.SelectedValue))
            End If
            ' Redraws the table for the new group, with the heading taken from mainCurrency as set
            ' above.
            ShowReport()
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Closes the connection opened in Page_Load at the end of every request, postbacks included.
    ''' </summary>
    Private Sub ExchangeRate_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub
End Class
