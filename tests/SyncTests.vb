Imports Xunit

''' <summary>The sync pages, run from the page against brand databases on 127.0.0.1.</summary>
Public Class SyncTests
    Implements IDisposable
    Private ReadOnly browser As New Browser
    Private ReadOnly tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Each list is sorted ordinally, as Tables returns its names. Materials followed by vendors is
    ''' therefore already in order for the combined sync.
    ''' </summary>
    Private Shared ReadOnly memberTables As String() = {"membergroup", "members", "uddprop", "uddtype", "userdefinedata", "userdefinedatagroup", "userdefineoption", "userdefinevalue"}
    Private Shared ReadOnly materialTables As String() = {"materialdept", "materialgroup", "materials", "unitlarge", "unitratio", "unitsmall"}
    Private Shared ReadOnly vendorTables As String() = {"vendorgroup", "vendors"}

    ''' <summary>A brand row named name and tag, whose database (created when exists) is name and tag too.</summary>
    Private Function AddBrand(ByVal name As String, Optional ByVal exists As Boolean = True, Optional ByVal activated As Integer = 1, Optional ByVal deleted As Integer = 0) As String
        ' The brand database is created empty when it exists, and otherwise the brand row names a
        ' database that is absent.
        If exists Then Db.Execute("CREATE DATABASE " & name & tag)
        ' @p0 fills both the brand name and the database name, and every brand points at
        ' 127.0.0.1.
        Db.Execute("INSERT INTO brand(brandcode,brandname,ipaddress,databasename,activated,deleted) VALUES('S',@p0,'127.0.0.1',@p0,@p1,@p2)", name & tag, activated, deleted)
        Return name & tag
    End Function

    Private Function Tables(ByVal database As String) As String()
        ' Opens the brand's own database, not the central one.
        Using cnn = Db.Connect(database), cmd As New MySql.Data.MySqlClient.MySqlCommand("SHOW TABLES", cnn), reader = cmd.ExecuteReader()
            Dim names As New List(Of String)
            While reader.Read()
                names.Add(reader.GetString(0))
            End While
            Return names.OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Drops every database a test here can create. Brands named missing never get one.
        Db.Execute("UPDATE brand SET deleted=1 WHERE brandname LIKE @p0", "%" & tag)
        For Each name As String In {"one", "two", "inactive", "removed"}
            Db.Execute("DROP DATABASE IF EXISTS " & name & tag)
        Next
    End Sub

    <Fact>
    Public Sub MembersAreCopiedIntoEachActiveBrand()
        Dim brand As String = AddBrand("one")
        ' One more than the largest member id, so the new member is unique.
        Dim memberId As Integer = CInt(Db.Scalar("SELECT COALESCE(MAX(memberid),0)+1 FROM members"))
        Db.Execute("INSERT INTO members(memberid,membername) VALUES(@p0,@p1)", memberId, "Member" & tag)
        browser.Open("SynMasterMembers.aspx")
        ' "on" is what a browser sends for a ticked box that has no value attribute.
        browser.Click("btnSynMaster", "chkMember", "on")
        Assert.Contains(brand & ": Done.", browser.Field("txtResultText"))
        Assert.Equal(memberTables, Tables(brand))
        Assert.Equal("Member" & tag, CStr(Db.Scalar("SELECT membername FROM " & brand & ".members WHERE memberid=@p0", memberId)))
        ' Exactly one log row with ActionType 7 reports this brand as done.
        Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM actiondatalog WHERE ActionType=7 AND ActionNote LIKE @p0", "%" & brand & ": Done.%"))
    End Sub

    <Fact>
    Public Sub MaterialsAndVendorsAreCopiedIntoEachActiveBrand()
        Dim brand As String = AddBrand("one")
        browser.Open("ValreMexs.aspx")
        browser.Click("btnSynMaster", "chkMaterial", "on", "chkVendor", "on")
        Assert.Contains(brand & ": Done.", browser.Field("txtResultText"))
        Assert.Equal(materialTables.Concat(vendorTables), Tables(brand))
    End Sub

    <Fact>
    Public Sub MaterialOnlyAndVendorOnlyCopyTheirOwnTables()
        Dim materialBrand As String = AddBrand("one")
        browser.Open("ValreMexs.aspx")
        browser.Click("btnSynMaster", "chkMaterial", "on")
        Assert.Equal(materialTables, Tables(materialBrand))

        Db.Execute("UPDATE brand SET activated=0 WHERE brandname=@p0", materialBrand)
        Dim vendorBrand As String = AddBrand("two")
        ' Nothing removes chkMaterial from the post, as unticking does. By then the first brand is
        ' inactive, so only the second brand receives the vendor tables.
        browser.Click("btnSynMaster", "chkMaterial", Nothing, "chkVendor", "on")
        Assert.Equal(vendorTables, Tables(vendorBrand))
    End Sub

    <Fact>
    Public Sub NothingTickedCopiesNothing()
        Dim brand As String = AddBrand("one")
        browser.Open("SynMasterMembers.aspx")
        browser.Click("btnSynMaster")
        ' The two pages word their prompts differently, and each is compared after trimming.
        Assert.Equal("++ กรุณาเลือก Sync Master ++", browser.Field("txtResultText").Trim())
        browser.Open("ValreMexs.aspx")
        browser.Click("btnSynMaster")
        Assert.Equal("++ กรุณาเลือก Syn Master อย่างน้อย 1 รายการ ++", browser.Field("txtResultText").Trim())
        Assert.Empty(Tables(brand))
    End Sub

    <Fact>
    Public Sub OnlyActiveBrandsGetTheDataAndAnUnreachableOneFailsAlone()
        ' The brand whose database is absent must fail while the reachable brand still completes.
        ' Inactive and deleted brands are left out of the report and get no tables.
        Dim missing As String = AddBrand("missing", exists:=False)
        Dim reachable As String = AddBrand("two")
        Dim inactive As String = AddBrand("inactive", activated:=0)
        Dim removed As String = AddBrand("removed", deleted:=1)
        browser.Open("ValreMexs.aspx")
        Dim report As String = browser.Click("btnSynMaster", "chkVendor", "on")
        Assert.Contains(missing & ": Fial.", report)
        Assert.Contains(reachable & ": Done.", report)
        Assert.DoesNotContain(inactive, report)
        Assert.DoesNotContain(removed, report)
        Assert.Equal(vendorTables, Tables(reachable))
        Assert.Empty(Tables(inactive))
        Assert.Empty(Tables(removed))
    End Sub
End Class
