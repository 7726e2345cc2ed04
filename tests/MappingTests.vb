Imports Xunit

''' <summary>The brand-database and supplier-material-code pages, each job done from its page.</summary>
Public Class MappingTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit creates a new instance for each test, so the browser session and the tag belong to one
    ''' test.
    ''' </summary>
    Private ReadOnly browser As New Browser
    Private ReadOnly tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' xUnit calls Dispose after each test. It marks every brand whose name ends with the tag as
    ''' deleted rather than removing the row.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Db.Execute("UPDATE brand SET deleted=1 WHERE brandname LIKE @p0", "%" & tag)
    End Sub

    ''' <summary>
    ''' LIKE '%' plus the tag matches names that end with the tag, so the brand is still found after
    ''' a rename, for example from Brand to New. If several rows match, ExecuteScalar gives the
    ''' first row's id.
    ''' </summary>
    Private Function BrandId() As Integer
        Return CInt(Db.Scalar("SELECT id FROM brand WHERE brandname LIKE @p0", "%" & tag))
    End Function

    <Fact>
    Public Sub BrandIsAddedWithItsStatusAndEdited()
        browser.Open("MappingDatabaseBrand.aspx")
        ' txtWHLO carries the IP address and txtORTP the database name, as the grid's columns and
        ' the error messages show. ddlShop 0 shows as crossbl.gif and 1 as checkbl.gif.
        browser.Click("btAdd", "txtDept", "C" & tag, "txtFACI", "Brand" & tag, "txtWHLO", "127.0.0.1", "txtORTP", "db" & tag, "ddlShop", "0")
        Assert.Matches("crossbl.gif"" ></td><td>C" & tag & "</td><td>Brand" & tag & "</td><td>127.0.0.1</td><td>db" & tag & "</td>", browser.Html)
        ' Each status image's src must resolve against the page address and serve an image type.
        browser.LoadImages()

        browser.Open("MappingDatabaseBrand.aspx?action=1&id=" & BrandId())
        Assert.Equal({"C" & tag, "Brand" & tag, "127.0.0.1", "db" & tag, "0"},
                     {browser.Field("txtDept"), browser.Field("txtFACI"), browser.Field("txtWHLO"), browser.Field("txtORTP"), browser.Field("ddlShop")})
        browser.Click("btUpdate", "txtFACI", "New" & tag, "ddlShop", "1")
        Assert.Matches("checkbl.gif"" ></td><td>C" & tag & "</td><td>New" & tag & "</td>", browser.Html)
        browser.LoadImages()

        browser.Open("MappingDatabaseBrand.aspx?action=1&id=" & BrandId())
        Assert.Equal("1", browser.Field("ddlShop"))
        ' A 51-character code is refused by the database. The form then stays in edit mode, so
        ' Cancel can still be pressed, and its changed name must not be stored.
        browser.Click("btUpdate", "txtDept", New String("C"c, 51))
        Assert.Contains(">Data too long for column &#39;brandcode&#39; at row 1<", browser.Html)
        browser.Click("btCancel", "txtFACI", "Lost" & tag)
        Assert.Equal("New" & tag, CStr(Db.Scalar("SELECT brandname FROM brand WHERE id=@p0", BrandId())))
    End Sub

    <Fact>
    Public Sub BrandWithAnEmptyFieldOrWhatTheDatabaseRefusesIsNotSaved()
        ' Each case gives the field, its value and the message expected. The last case is a code
        ' too long for the column.
        For Each c In {("txtDept", "", "Please check code."), ("txtFACI", "", "Please check barnd name."), ("txtWHLO", "", "Please check IPAddress."), ("txtORTP", "", "Please check database."),
                       ("txtDept", New String("C"c, 51), "Data too long for column &#39;brandcode&#39; at row 1")}
            browser.Open("MappingDatabaseBrand.aspx")
            browser.Click("btAdd", "txtDept", "C", "txtFACI", "Brand" & tag, "txtWHLO", "127.0.0.1", "txtORTP", "db", c.Item1, c.Item2)
            Assert.Contains(">" & c.Item3 & "<", browser.Html)
        Next
        Assert.Equal(0L, Db.Scalar("SELECT COUNT(*) FROM brand WHERE brandname LIKE @p0", "%" & tag))
    End Sub

    ''' <summary>Puts in two groups: the first with departments d and d+1, the second with d+2; a material in each department, two in d.</summary>
    Private Function AddMaterials() As Integer
        ' The id is one more than the largest id found in any of the three tables, so every id
        ' used below is unused. For example, with largest ids 10, 4 and 12, id is 13. Groups are
        ' then 13 and 14, departments 13 to 15 and materials 13 to 16.
        Dim id As Integer = CInt(Db.Scalar("SELECT 1+GREATEST((SELECT COALESCE(MAX(materialgroupid),0) FROM materialgroup)," &
                                           "(SELECT COALESCE(MAX(materialdeptid),0) FROM materialdept),(SELECT COALESCE(MAX(materialid),0) FROM materials))"))
        Db.Execute("INSERT INTO materialgroup(materialgroupid,materialgroupname) VALUES(@p0,'G1'),(@p1,'G2')", id, id + 1)
        ' @p0 appears twice in one row, so department id also belongs to group id.
        Db.Execute("INSERT INTO materialdept(materialdeptid,materialgroupid,materialdeptname) VALUES(@p0,@p0,'D1'),(@p1,@p0,'D2'),(@p2,@p1,'D3')", id, id + 1, id + 2)
        Db.Execute("INSERT INTO materials(materialid,materialcode,materialname,materialdeptid) VALUES(@p0,@p4,'Rice',@p0),(@p1,@p5,'Salt',@p0),(@p2,@p6,'Milk',@p1),(@p3,@p7,'Tea',@p2)",
                   id, id + 1, id + 2, id + 3, "A" & tag, "B" & tag, "C" & tag, "D" & tag)
        ' Ends with the page showing group id, so its grid lists that group's materials.
        browser.Open("MappingSupplierMaterialCode.aspx")
        browser.Change("ddlGroupMaterials", CStr(id))
        Return id
    End Function

    <Fact>
    Public Sub SupplierCodesAreSavedFromTheGrid()
        AddMaterials()
        ' txt_p_0 and txt_p_1 are the supplier-code boxes of the grid's first two rows, materials
        ' A and B.
        browser.Click("btnUpdateMapping", "txt_p_0", "SUP-1", "txt_p_1", "SUP-2")
        Assert.Equal({"SUP-1", "SUP-2"}, {browser.Field("txt_p_0"), browser.Field("txt_p_1")})
        Assert.Equal("SUP-2", CStr(Db.Scalar("SELECT SupplierMaterialCode FROM mappingsuppliermaterialcode WHERE materialcode=@p0", "B" & tag)))

        ' Clearing the box of row 0 removes A's mapping row instead of storing an empty code, and
        ' B's row stays.
        browser.Click("btnUpdateMapping", "txt_p_0", "")
        Assert.Equal("", browser.Field("txt_p_0"))
        Assert.Equal(0L, Db.Scalar("SELECT COUNT(*) FROM mappingsuppliermaterialcode WHERE materialcode=@p0", "A" & tag))
        Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM mappingsuppliermaterialcode WHERE materialcode=@p0", "B" & tag))
    End Sub

    <Fact>
    Public Sub GroupAndDepartmentListsFilterTheGrid()
        Dim id As Integer = AddMaterials()
        ' The department list holds only the chosen group's two departments. The hidden hdf_p_
        ' fields carry each row's material code.
        Assert.Equal({CStr(id), CStr(id + 1)}, browser.Options("ddlDeptMaterials"))
        Assert.Equal({"A" & tag, "B" & tag}, {browser.Field("hdf_p_0"), browser.Field("hdf_p_1")})
        ' Group id has just two materials, so there is no third row.
        Assert.Null(browser.Field("hdf_p_2"))

        browser.Change("ddlDeptMaterials", CStr(id + 1))
        ' Department id+1 holds only Milk, code C.
        Assert.Equal({"C" & tag, Nothing}, {browser.Field("hdf_p_0"), browser.Field("hdf_p_1")})

        browser.Change("ddlGroupMaterials", CStr(id + 1))
        ' Choosing the second group refreshes both the department list and the grid, which then
        ' hold id+2 and Tea.
        Assert.Equal({CStr(id + 2)}, browser.Options("ddlDeptMaterials"))
        Assert.Equal({"D" & tag, Nothing}, {browser.Field("hdf_p_0"), browser.Field("hdf_p_1")})

        browser.Change("ddlGroupMaterials", "-1")
        ' The value -1 lists departments from every group, so other departments in the database
        ' may appear too. The check asks only that the three new ones are among them.
        Assert.Subset(New HashSet(Of String)(browser.Options("ddlDeptMaterials")), New HashSet(Of String)({CStr(id), CStr(id + 1), CStr(id + 2)}))
    End Sub
End Class
