' Stand-in for Utilitys of the maker's CLRUtility library, which can't be had: the SQL literals,
' GUIDs and date drop-down lists that the pages ask it for.
Imports System.Globalization
Imports System.Text

Namespace CLRUtility
    Public Class Utilitys
        Public Shared Function GenerateGUID() As String
            Return Guid.NewGuid().ToString()
        End Function

        ''' <summary>A quoted MySQL date literal, 'yyyy-MM-dd'.</summary>
        Public Shared Function FormatDate(ByVal value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>A quoted MySQL date and time literal, 'yyyy-MM-dd HH:mm:ss'.</summary>
        Public Shared Function FormatDateTime(ByVal value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>
        ''' Three lists named name_Day, name_Month and name_Year with the given date selected; the
        ''' years run from yearsAround before the given year to yearsAround after it. The display
        ''' options that follow are the maker's; the pages always pass the same ones and this
        ''' stand-in ignores them.
        ''' </summary>
        Public Shared Function ShowDropDownListDate(ByVal name As String, ByVal cssClass As String, ByVal yearsAround As Integer,
                                                    ByVal day As Integer, ByVal month As Integer, ByVal year As Integer,
                                                    ByVal ParamArray displayOptions() As Object) As String
            Dim html As New StringBuilder
            AppendList(html, name & "_Day", cssClass, 1, 31, day, Function(i) CStr(i))
            AppendList(html, name & "_Month", cssClass, 1, 12, month, Function(i) CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(i))
            AppendList(html, name & "_Year", cssClass, year - yearsAround, year + yearsAround, year, Function(i) CStr(i))
            Return html.ToString()
        End Function

        Private Shared Sub AppendList(ByVal html As StringBuilder, ByVal name As String, ByVal cssClass As String, ByVal first As Integer,
                                      ByVal last As Integer, ByVal selected As Integer, ByVal text As Func(Of Integer, String))
            html.Append("<select name=""" & name & """ id=""" & name & """ class=""" & cssClass & """>")
            For i As Integer = first To last
                html.Append("<option value=""" & i & """" & If(i = selected, " selected=""selected""", "") & ">" & text(i) & "</option>")
            Next
            html.Append("</select>")
        End Sub
    End Class
End Namespace
