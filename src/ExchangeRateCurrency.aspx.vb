Imports System.Data
Imports POSMySQL.POSControl
Imports System.Text
Imports MySql.Data.MySqlClient

Public Class ExchangeRateCurrency
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Data-access helper whose EstablishConnection and List calls supply every query on this page.
    ''' </summary>
    Private objDB As New CDBUtil
    ''' <summary>
    ''' This placeholder is replaced in Page_Load by the connection EstablishConnection returns, so
    ''' every data method depends on Page_Load running first. The Unload handler closes whichever
    ''' connection is held at the end of each request.
    ''' </summary>
    Private objCnn As New MySqlConnection

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            objCnn = objDB.EstablishConnection

            ' "action" selects the mode: 1 edits the row named by "id", 2 soft-deletes it, and
            ' anything else shows the list with the add form. A non-numeric action fails the
            ' implicit comparison and lands in the Catch below.
            If (Request.QueryString("action") = 1) Then
                ' The form is filled only on the first request, so on postback the user's typed
                ' values are kept and reach btUpdate_Click unchanged.
                If Not (Me.Page.IsPostBack) Then
                    btUpdate.Visible = True
                    btCancel.Visible = True
                    btAdd.Visible = False
                    Dim oDtb As New DataTable
                    ' "id" is implicitly converted to Integer. If the id is non-numeric, or
                    ' belongs to a missing or deleted row, Rows(0) throws and the message is shown
                    ' instead of the form.
                    oDtb = GetCurrencyInfo(Request.QueryString("id"))
                    Me.txtCurrencyName.Text = oDtb.Rows(0)("currencyname")
                    Me.txtCurrencyShortName.Text = oDtb.Rows(0)("currencyshortname")
                    Me.txtCountryName.Text = oDtb.Rows(0)("countryname")
                    Me.txtOrdering.Text = oDtb.Rows(0)("ordering")
                    Call ShowReport()
                End If
            ElseIf (Request.QueryString("action") = 2) Then
                ' The delete runs on a plain GET from the Del link. Its Boolean result is not
                ' checked, so the page redirects whether or not the update succeeded. The redirect
                ' drops the query string, so refreshing the list does not repeat the delete.
                Call DeleteCurrencyInfo(Request.QueryString("id"))
                Response.Redirect("ExchangeRateCurrency.aspx")
            Else
                If Not (Me.Page.IsPostBack) Then
                    Call ShowReport()
                End If
            End If
        Catch ex As Exception
            ' InnerText encodes the message, so exception text is shown literally rather than
            ' parsed as markup.
            ResultMsg.InnerText = ex.Message
        End Try
    End Sub

    Sub ShowReport()
        Dim sbTable As New System.Text.StringBuilder

        Dim oDtb As New DataTable
        oDtb = GetCurrencyInfo()
        ' The header row is always written, so an empty result still renders a table with only
        ' headings.
        sbTable.Append("<table class=""blue""><tr><th>#</th><th>CurrencyName</th><th>CurrencyShortName</th><th>CountryName</th><th>Edit</th><th>Del</th></tr>")
        If (oDtb.Rows.Count > 0) Then
            For i As Integer = 0 To oDtb.Rows.Count - 1
                sbTable.Append("<tr>")
                ' This is the display position, not CurrencyID; for example, the third row shown
                ' gets 3.
                sbTable.Append("<td align=""center"">" & CStr(i + 1) & "</td>")
                ' The ID is URL-encoded once and reused in both the Edit and Del links.
                Dim currencyIdText As String = System.Web.HttpUtility.UrlEncode(Convert.ToString(oDtb.Rows(i)("CurrencyID")))
                sbTable.Append("<td>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(oDtb.Rows(i)("CurrencyName"))) & "</td>")
                sbTable.Append("<td>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(oDtb.Rows(i)("CurrencyShortName"))) & "</td>")
                sbTable.Append("<td>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(oDtb.Rows(i)("CountryName"))) & "</td>")
                sbTable.Append("<td align=""center""><a href=""ExchangeRateCurrency.aspx?action=1&id=" & currencyIdText & """>Edit</a></td>")
                ' The name is JavaScript-string-encoded first and attribute-encoded second. The
                ' browser undoes these in reverse order: it decodes the attribute, then parses the
                ' script literal. If confirm returns false, navigation is cancelled, so the
                ' action=2 request is sent only after the user agrees.
                sbTable.Append("<td align=""center""><a href=""ExchangeRateCurrency.aspx?action=2&id=" & currencyIdText & """ onClick=""return confirm('คุณต้องการลบข้อมูล " & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(oDtb.Rows(i)("currencyname")))) & " นี้ใช่หรือไม่');"">Del</a></td>")
                sbTable.Append("</tr>")
            Next
        End If
        sbTable.Append("</table>")
        OutputString.InnerHtml = sbTable.ToString
    End Sub

    Function GetCurrencyInfo() As DataTable
        Dim strSQL As String = ""
        Dim oDtb As New DataTable
        ' Soft-deleted rows are excluded. There is no ORDER BY, so rows come in whatever order the
        ' database returns, and the Ordering column plays no part in the list.
        strSQL = "SELECT * FROM ExchangeRate_Currency WHERE deleted=0"
        oDtb = objDB.List(strSQL, objCnn)
        Return oDtb
    End Function

    Function GetCurrencyInfo(Id As Integer) As DataTable
        Dim strSQL As String = ""
        Dim oDtb As New DataTable
        ' Id is an Integer, so only digits are concatenated into the statement.
        strSQL = "SELECT * FROM ExchangeRate_Currency WHERE deleted=0 AND CurrencyId=" & Id
        oDtb = objDB.List(strSQL, objCnn)
        Return oDtb
    End Function

    Function InsertCurrencyInfo(currencyName As String, currencyShortName As String, countryName As String, Ordering As Integer, ByRef ErrMsg As String) As Boolean
        Dim strSQL As String = ""
        Dim oDtb As New DataTable
        Dim CurrencyId As Integer = 0

        Try
            ' MAX runs over all rows, including soft-deleted ones, so their IDs are not reused.
            ' For example, a maximum of 7 gives 8, and an empty table gives a NULL MAX, which
            ' falls back to 1.
            strSQL = "SELECT MAX(currencyid)as maxid FROM ExchangeRate_Currency"
            oDtb = objDB.List(strSQL, objCnn)
            If (oDtb.Rows.Count > 0) Then
                If Not IsDBNull(oDtb.Rows(0)("maxid")) Then
                    CurrencyId = oDtb.Rows(0)("maxid") + 1
                Else
                    CurrencyId = 1
                End If
            Else
                CurrencyId = 1
            End If

            ' CurrencyID and Ordering are Integers joined into the text. The three names are sent
            ' as parameters. The deleted column is left to its database default.
            strSQL = "INSERT INTO ExchangeRate_Currency(CurrencyID,CurrencyName,CurrencyShortName,CountryName,Ordering)VALUES(" & CurrencyId & ",@currencyname,@currencyshortname,@countryname," & Ordering & ");"
            Using cmd As New MySqlCommand(strSQL, objCnn)
                cmd.Parameters.AddWithValue("@currencyname", currencyName)
                cmd.Parameters.AddWithValue("@currencyshortname", currencyShortName)
                cmd.Parameters.AddWithValue("@countryname", countryName)
                cmd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            ' The message is HTML-encoded because callers place it in ResultMsg.InnerHtml.
            ErrMsg = Server.HtmlEncode(ex.Message)
            Return False
        End Try
    End Function

    Function UpdateCurrencyInfo(id As Integer, currencyName As String, currencyShortName As String, countryName As String, Ordering As Integer, ByRef ErrMsg As String) As Boolean
        Dim strSQL As String = ""
        Try
            ' The WHERE clause does not filter on deleted, so an id of a soft-deleted row is still
            ' updated.
            strSQL = "update ExchangeRate_Currency set currencyname=@currencyname,currencyshortname=@currencyshortname,countryname=@countryname,ordering=" & Ordering & " where currencyid=" & id & ";"
            Using cmd As New MySqlCommand(strSQL, objCnn)
                cmd.Parameters.AddWithValue("@currencyname", currencyName)
                cmd.Parameters.AddWithValue("@currencyshortname", currencyShortName)
                cmd.Parameters.AddWithValue("@countryname", countryName)
                cmd.ExecuteNonQuery()
            End Using
            Return True
        Catch ex As Exception
            ErrMsg = Server.HtmlEncode(ex.Message)
            Return False
        End Try
    End Function

    Function DeleteCurrencyInfo(id As Integer) As Boolean
        Dim strSQL As String = ""
        Try
            ' The row stays in the table with its flag set, which hides it from both
            ' GetCurrencyInfo queries while MAX in InsertCurrencyInfo still counts it.
            strSQL = "update ExchangeRate_Currency set deleted=1 where currencyid=" & id & ";"
            objDB.sqlExecute(strSQL, objCnn)
            Return True
        Catch ex As Exception
            ' The exception is discarded, and the caller gets no message.
            Return False
        End Try
    End Function

    Protected Sub btAdd_Click(sender As Object, e As EventArgs) Handles btAdd.Click
        Dim ErrMsg As String = ""
        ' Checks run in order and stop at the first failure, focusing that box. Only truly empty
        ' text fails, so input made of spaces passes.
        If (txtCurrencyName.Text = "") Then
            ResultMsg.InnerHtml = "Please check currency name."
            txtCurrencyName.Focus()
            Exit Sub
        ElseIf (txtCurrencyShortName.Text = "") Then
            ResultMsg.InnerHtml = "Please check currency short name"
            txtCurrencyShortName.Focus()
            Exit Sub
        ElseIf (txtCountryName.Text = "") Then
            ResultMsg.InnerHtml = "Please check country name."
            txtCountryName.Focus()
            Exit Sub
        ElseIf (txtOrdering.Text = "") Then
            ResultMsg.InnerHtml = "Please check ordering."
            txtOrdering.Focus()
            Exit Sub
        ElseIf Not IsNumeric(txtOrdering.Text) Then
            ResultMsg.InnerHtml = "Please check ordering."
            txtOrdering.Focus()
            Exit Sub
        Else
            If Not InsertCurrencyInfo(txtCurrencyName.Text, txtCurrencyShortName.Text, txtCountryName.Text, txtOrdering.Text, ErrMsg) Then
                ResultMsg.InnerHtml = ErrMsg
            Else
                ' Redirecting without a query string returns to list mode and clears the form.
                Response.Redirect("ExchangeRateCurrency.aspx")
            End If
        End If
    End Sub

    Protected Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        ' Reloading the plain page discards any edits and leaves edit mode.
        Response.Redirect("ExchangeRateCurrency.aspx")
    End Sub

    Protected Sub btUpdate_Click(sender As Object, e As EventArgs) Handles btUpdate.Click
        Dim ErrMsg As String = ""
        If (txtCurrencyName.Text = "") Then
            ResultMsg.InnerHtml = "Please check currency name."
            txtCurrencyName.Focus()
            Exit Sub
        ElseIf (txtCurrencyShortName.Text = "") Then
            ResultMsg.InnerHtml = "Please check currency short name"
            txtCurrencyShortName.Focus()
            Exit Sub
        ElseIf (txtCountryName.Text = "") Then
            ResultMsg.InnerHtml = "Please check country name."
            txtCountryName.Focus()
            Exit Sub
        ElseIf (txtOrdering.Text = "") Then
            ResultMsg.InnerHtml = "Please check ordering."
            txtOrdering.Focus()
            Exit Sub
        ElseIf Not IsNumeric(txtOrdering.Text) Then
            ResultMsg.InnerHtml = "Please check ordering."
            txtOrdering.Focus()
            Exit Sub
        Else
            ' On postback the form posts back to the same URL, so "id" is read from the query
            ' string the edit link supplied.
            If Not UpdateCurrencyInfo(Request.QueryString("id"), txtCurrencyName.Text, txtCurrencyShortName.Text, txtCountryName.Text, txtOrdering.Text, ErrMsg) Then
                ResultMsg.InnerHtml = ErrMsg
            Else
                Response.Redirect("ExchangeRateCurrency.aspx")
            End If
        End If
    End Sub

    Private Sub ExchangeRateCurrency_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        ' This runs after rendering on every request and closes the connection that every query on
        ' this page shared.
        objCnn.Close()
    End Sub
End Class
