Imports Xunit

''' <summary>The currencies, exchange groups and rates pages, each job done from its page.</summary>
Public Class ExchangeRateTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own browser
    ''' session and its own tag.
    ''' </summary>
    Private ReadOnly browser As New Browser
    ''' <summary>
    ''' The first eight hex digits of a new GUID are appended to every name a test creates. This
    ''' keeps rows from different tests and runs apart, so a lookup by name finds only this test's
    ''' row. Hex digits also hold no regex metacharacters, so the tag is safe inside Assert.Matches
    ''' patterns.
    ''' </summary>
    Private ReadOnly tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' Adds the currency through the page's form, then reads back its id by name. This relies on
    ''' the tagged name being unique.
    ''' </summary>
    Private Function AddCurrency(ByVal name As String) As Integer
        browser.Open("ExchangeRateCurrency.aspx")
        browser.Click("btAdd", "txtCurrencyName", name, "txtCurrencyShortName", "S" & tag, "txtCountryName", "Land", "txtOrdering", "1")
        Return CInt(Db.Scalar("SELECT CurrencyID FROM exchangerate_currency WHERE CurrencyName=@p0", name))
    End Function

    ''' <summary>
    ''' The start date is 5 March of this year and the end date is 20 November of next year. Each
    ''' date is posted as the three name_Day, name_Month and name_Year lists that make it up.
    ''' </summary>
    Private Function AddGroup(ByVal name As String, ByVal mainCurrencyId As Integer) As Integer
        browser.Open("ExchangeRateCurrencyGroup.aspx")
        browser.Click("btAdd", "txtCurrencyName", name, "ddlCurrency", CStr(mainCurrencyId),
                      "date_startdate_Day", "5", "date_startdate_Month", "3", "date_startdate_Year", CStr(Now.Year),
                      "date_enddate_Day", "20", "date_enddate_Month", "11", "date_enddate_Year", CStr(Now.Year + 1))
        Return CInt(Db.Scalar("SELECT ExchangeGroupID FROM exchangerate_exchangegroup WHERE ExchangeGroupName=@p0", name))
    End Function

    <Fact>
    Public Sub CurrencyIsAddedEditedAndDeleted()
        Dim id As Integer = AddCurrency("Baht" & tag)
        Assert.Contains("<td>Baht" & tag & "</td>", browser.Html)

        ' With action=1 and an id the page opens its edit form for that row, and with action=2 it
        ' deletes the row.
        browser.Open("ExchangeRateCurrency.aspx?action=1&id=" & id)
        Assert.Equal("Baht" & tag, browser.Field("txtCurrencyName"))
        browser.Click("btUpdate", "txtCurrencyName", "Dong" & tag, "txtOrdering", "7")
        Assert.Contains("<td>Dong" & tag & "</td>", browser.Html)
        Assert.Equal(7, Db.Scalar("SELECT Ordering FROM exchangerate_currency WHERE CurrencyID=@p0", id))

        browser.Open("ExchangeRateCurrency.aspx?action=2&id=" & id)
        Assert.DoesNotContain("Dong" & tag, browser.Html)
        ' The delete only sets Deleted to 1, so the row stays in the table. Opening it for edit
        ' afterwards finds no row, and the page shows the DataTable's own message.
        Assert.Equal(1, Db.Scalar("SELECT Deleted FROM exchangerate_currency WHERE CurrencyID=@p0", id))

        browser.Open("ExchangeRateCurrency.aspx?action=1&id=" & id)
        Assert.Contains(">There is no row at position 0.<", browser.Html)
    End Sub

    <Fact>
    Public Sub CurrencyFormRejectsEachEmptyFieldANonNumericOrderingAndWhatTheDatabaseRefuses()
        Dim id As Integer = AddCurrency("Kip" & tag)
        ' Each case pairs a field override with the message the page must show. The last case is a
        ' 21-character short name that the database refuses. Its error reaches the page
        ' HTML-encoded, with &#39; for each apostrophe.
        Dim cases = {({"txtCurrencyName", ""}, "Please check currency name."), ({"txtCurrencyShortName", ""}, "Please check currency short name"),
                     ({"txtCountryName", ""}, "Please check country name."), ({"txtOrdering", ""}, "Please check ordering."),
                     ({"txtOrdering", "abc"}, "Please check ordering."),
                     ({"txtCurrencyShortName", New String("R"c, 21)}, "Data too long for column &#39;CurrencyShortName&#39; at row 1")}
        For Each button As String In {"btAdd", "btUpdate"}
            For Each c In cases
                browser.Open(If(button = "btAdd", "ExchangeRateCurrency.aspx", "ExchangeRateCurrency.aspx?action=1&id=" & id))
                ' Changes are applied in order, so the case's pair comes last and overrides the
                ' valid value given earlier for the same field.
                browser.Click(button, "txtCurrencyName", "Riel" & tag, "txtCurrencyShortName", "R", "txtCountryName", "C", "txtOrdering", "2", c.Item1(0), c.Item1(1))
                Assert.Contains(">" & c.Item2 & "<", browser.Html)
            Next
        Next
        ' None of the rejected posts, whether adds or updates, stored the name. COUNT(*) comes
        ' back from MySQL as a 64-bit integer, so the expected value is 0L.
        Assert.Equal(0L, Db.Scalar("SELECT COUNT(*) FROM exchangerate_currency WHERE CurrencyName=@p0", "Riel" & tag))
    End Sub

    <Fact>
    Public Sub CancelLeavesEditModeUnsaved()
        Dim id As Integer = AddCurrency("Yen" & tag)
        browser.Open("ExchangeRateCurrency.aspx?action=1&id=" & id)
        Assert.Null(browser.Field("btAdd"))
        ' Cancel is pressed with a changed name, to show that what was typed is dropped.
        browser.Click("btCancel", "txtCurrencyName", "Won" & tag)
        Assert.Contains("name=""btAdd""", browser.Html)
        Assert.DoesNotContain("name=""btUpdate""", browser.Html)
        Assert.Equal("Yen" & tag, CStr(Db.Scalar("SELECT CurrencyName FROM exchangerate_currency WHERE CurrencyID=@p0", id)))
    End Sub

    <Fact>
    Public Sub GroupIsAddedWithItsDatesAndCurrencyThenEdited()
        Dim currencyId As Integer = AddCurrency("Euro" & tag)
        Dim otherId As Integer = AddCurrency("Pound" & tag)
        Dim id As Integer = AddGroup("Group" & tag, currencyId)
        ' Date cells read as a two-digit day, the month name and the year, for example 05 March.
        ' The pattern allows attributes on those cells.
        Assert.Matches("<td>Group" & tag & "</td><td[^>]*>05 March " & Now.Year & "</td><td[^>]*>20 November " & (Now.Year + 1) & "</td><td>Euro" & tag & "</td>", browser.Html)

        browser.Open("ExchangeRateCurrencyGroup.aspx?action=1&id=" & id)
        Assert.Equal("Group" & tag, browser.Field("txtCurrencyName"))
        Assert.Equal(CStr(currencyId), browser.Field("ddlCurrency"))
        Assert.Equal({"5", "3", CStr(Now.Year), "20", "11", CStr(Now.Year + 1)},
                     {browser.Field("date_startdate_Day"), browser.Field("date_startdate_Month"), browser.Field("date_startdate_Year"),
                      browser.Field("date_enddate_Day"), browser.Field("date_enddate_Month"), browser.Field("date_enddate_Year")})
        ' Only the end day changes, from 20 to 21. The grid must then show 21 November of next
        ' year and the other currency.
        browser.Click("btUpdate", "txtCurrencyName", "Renamed" & tag, "ddlCurrency", CStr(otherId), "date_enddate_Day", "21")
        Assert.Contains("<td>Renamed" & tag & "</td>", browser.Html)
        Assert.Contains("21 November " & (Now.Year + 1) & "</td><td>Pound" & tag & "</td>", browser.Html)
    End Sub

    <Fact>
    Public Sub GroupWithAnEmptyNameAnImpossibleDateOrWhatTheDatabaseRefusesIsNotSaved()
        Dim currencyId As Integer = AddCurrency("Peso" & tag)
        Dim id As Integer = AddGroup("Kept" & tag, currencyId)
        Dim before As Object = Db.Scalar("SELECT COUNT(*) FROM exchangerate_exchangegroup")
        ' Start month 4 is posted in every case, so day 31 makes the impossible date 31 April. The
        ' 101-character name is refused by the database.
        Dim cases = {({"txtCurrencyName", ""}, "Please check group name."), ({"date_startdate_Day", "31"}, "Please check date."),
                     ({"txtCurrencyName", New String("N"c, 101)}, "Data too long for column &#39;ExchangeGroupName&#39; at row 1")}
        For Each button As String In {"btAdd", "btUpdate"}
            For Each c In cases
                browser.Open(If(button = "btAdd", "ExchangeRateCurrencyGroup.aspx", "ExchangeRateCurrencyGroup.aspx?action=1&id=" & id))
                browser.Click(button, "txtCurrencyName", "New" & tag, "ddlCurrency", CStr(currencyId), "date_startdate_Month", "4", c.Item1(0), c.Item1(1))
                Assert.Contains(">" & c.Item2 & "<", browser.Html)
            Next
        Next
        ' Neither the failed adds nor the failed updates changed the number of groups.
        Assert.Equal(before, Db.Scalar("SELECT COUNT(*) FROM exchangerate_exchangegroup"))
        ' The kept group still starts on 5 March, so no failed update touched it.
        Assert.Equal(New Date(Now.Year, 3, 5), Db.Scalar("SELECT StartDate FROM exchangerate_exchangegroup WHERE ExchangeGroupID=@p0", id))
    End Sub

    <Fact>
    Public Sub RateIsAddedForAGroupAndEdited()
        Dim mainId As Integer = AddCurrency("Main" & tag)
        Dim rateId As Integer = AddCurrency("Rated" & tag)
        Dim groupId As Integer = AddGroup("Rates" & tag, mainId)

        browser.Open("ExchangeRate.aspx")
        ' Change posts back with __EVENTTARGET set to the list. The page reloads for that group
        ' and shows its main currency as the column header and as a label.
        browser.Change("ddlGroupName", CStr(groupId))
        Assert.Contains("<th>Main" & tag & "</th>", browser.Html)
        Assert.Contains(">Main" & tag & "</span>", browser.Html)
        browser.Click("btAdd", "ddlCurrencyName", CStr(rateId), "txtExchangeRate", "35.5", "txtRatio", "2")
        Assert.Equal(CStr(groupId), browser.Field("ddlGroupName"))
        ' The rate is stored and shown with four decimals, so 35.5 appears as 35.5000.
        Assert.Contains("(Rated" & tag & ")</td><td align=""right"">35.5000</td>", browser.Html)

        ' The edit address carries both the rated currency's id and the group's id.
        browser.Open("ExchangeRate.aspx?action=1&id=" & rateId & "&groupid=" & groupId)
        Assert.Equal({CStr(groupId), CStr(rateId), "35.5000", "2.0000"},
                     {browser.Field("ddlGroupName"), browser.Field("ddlCurrencyName"), browser.Field("txtExchangeRate"), browser.Field("txtRatio")})
        browser.Click("btUpdate", "txtExchangeRate", "36.25")
        Assert.Contains("(Rated" & tag & ")</td><td align=""right"">36.2500</td>", browser.Html)

        Dim otherId As Integer = AddGroup("Other" & tag, mainId)
        browser.Open("ExchangeRate.aspx?action=1&id=" & rateId & "&groupid=" & groupId)
        ' Moving the edited rate into another group through the list, then updating it, is
        ' answered with the currency-name message.
        browser.Change("ddlGroupName", CStr(otherId))
        browser.Click("btUpdate", "txtExchangeRate", "40")
        Assert.Contains(">Please check currency name.<", browser.Html)
    End Sub

    <Fact>
    Public Sub CurrencyListLeavesOutTheMainCurrencyAndThoseAlreadyRated()
        Dim mainId As Integer = AddCurrency("Main" & tag)
        Dim ratedId As Integer = AddCurrency("Rated" & tag)
        Dim freeId As Integer = AddCurrency("Free" & tag)
        Dim groupId As Integer = AddGroup("List" & tag, mainId)
        browser.Open("ExchangeRate.aspx")
        browser.Change("ddlGroupName", CStr(groupId))
        browser.Click("btAdd", "ddlCurrencyName", CStr(ratedId), "txtExchangeRate", "1", "txtRatio", "1")
        ' Read after the add, so the currency list reflects the rate just stored.
        Dim offered As List(Of String) = browser.Options("ddlCurrencyName")
        Assert.DoesNotContain(CStr(mainId), offered)
        Assert.DoesNotContain(CStr(ratedId), offered)
        Assert.Contains(CStr(freeId), offered)
    End Sub

    <Fact>
    Public Sub RateOrRatioThatIsNotANumberOrThatTheDatabaseRefusesIsNotSaved()
        Dim mainId As Integer = AddCurrency("Main" & tag)
        Dim rateId As Integer = AddCurrency("Rated" & tag)
        Dim groupId As Integer = AddGroup("Bad" & tag, mainId)
        Dim tooLarge As String = "Out of range value for column &#39;ExchangeRate&#39; at row 1"
        ' Each case gives the rate, the ratio and the expected message. The value 100000000000000
        ' passes the page's number check but is refused by the database as out of range.
        For Each c In {({"x", "1"}, "Please check ExchangeRate."), ({"1", "x"}, "Please check Ratio."), ({"100000000000000", "1"}, tooLarge)}
            browser.Open("ExchangeRate.aspx")
            browser.Change("ddlGroupName", CStr(groupId))
            browser.Click("btAdd", "ddlCurrencyName", CStr(rateId), "txtExchangeRate", c.Item1(0), "txtRatio", c.Item1(1))
            Assert.Contains(">" & c.Item2 & "<", browser.Html)
        Next
        Assert.Equal(0L, Db.Scalar("SELECT COUNT(*) FROM exchangerate_exchangetable WHERE ExchangeGroupID=@p0", groupId))

        ' The browser still holds the last error page with this group chosen, so the add goes to
        ' it. The edit that follows shows that an update is refused the same way.
        browser.Click("btAdd", "ddlCurrencyName", CStr(rateId), "txtExchangeRate", "1", "txtRatio", "1")
        browser.Open("ExchangeRate.aspx?action=1&id=" & rateId & "&groupid=" & groupId)
        browser.Click("btUpdate", "txtExchangeRate", "100000000000000")
        Assert.Contains(">" & tooLarge & "<", browser.Html)
    End Sub
End Class
