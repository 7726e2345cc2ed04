Imports Xunit

Public Class HomePageTests
    <Fact>
    Public Sub HomePageLinksToTheSevenPages()
        ' An empty path opens the site root. Each of the seven page names must appear there as a
        ' relative link.
        Dim html As String = New Browser().Open("")
        For Each page As String In {"ExchangeRateCurrency", "ExchangeRateCurrencyGroup", "ExchangeRate", "MappingDatabaseBrand",
                                    "MappingSupplierMaterialCode", "SynMasterMembers", "ValreMexs"}
            Assert.Contains("href=""" & page & ".aspx""", html)
        Next
    End Sub
End Class
