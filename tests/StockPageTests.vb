<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The stock card page (Inventory/stock.aspx) and its detail window, on tests/data.sql: inventories 1 and 2 are searched,
' 3 stays out; February of this year is the period.
Public Class StockPageTests
    ''' <summary>
    ''' InvenID is the inventory ticked when the page opens; StaffRoleID 1 can see inventories 1, 2
    ''' and 3.
    ''' </summary>
    Const Page As String = "stock.aspx?InvenID=1&StaffID=2&StaffRoleID=1"
    ''' <summary>
    ''' From day 1 to day 28 of month 2; RdoDocs_DdlYear is not sent, so the page's own selection of
    ''' the current year is posted.
    ''' </summary>
    ReadOnly February() As String = {"RdoDocs_DdlDay=1", "RdoDocs_DdlMonth=2", "RdoDues_DdlDay=28", "RdoDues_DdlMonth=2", "RdoDues_DdlYear=" & Now.Year}

    Private Function Search(browser As Browser, target As String, ParamArray fields() As String) As String
        ' Inventories 1 and 2 are ticked unless the test passes its own chk fields; the test's
        ' fields come last, so they override the February ones.
        Dim inventories() As String = If(fields.Any(Function(field) field.StartsWith("chk=")), {}, {"chk=1", "chk=2"})
        Return browser.PostBack(target, February.Concat(inventories).Concat(fields).ToArray())
    End Function

    <Fact>
    Sub PageOpensWithEveryControlOfTheForm()
        Dim html As String = New Browser().Open(Page)
        For Each id As String In {"form1", "lb1", "lb2", "chkInv", "Panel1", "lb3", "ddlSelectGroup", "lb7", "RdoDocs_DdlDay", "RdoDocs_DdlMonth", "RdoDocs_DdlYear",
                                  "RequiredFieldValidator1", "RequiredFieldValidator2", "RequiredFieldValidator3", "lb4", "ddlMaterialGroup", "lb8", "RdoDues_DdlDay",
                                  "RdoDues_DdlMonth", "RdoDues_DdlYear", "RequiredFieldValidator4", "RequiredFieldValidator5", "RequiredFieldValidator6", "lb5",
                                  "ddlMaterialDept", "cbMaterialHasMovement", "lb9", "lb6", "txtMaterialCode", "btnSearch", "btnExportExcel", "xButton", "responseText", "msgResponse"}
            Assert.Contains("id=""" & id & """", html)
        Next
        ' Value 0 selects material groups, 1 the report grouping.
        Assert.Equal("0=Material group|1=Report grouping", Browser.Options(html, "ddlSelectGroup"))
    End Sub

    <Fact>
    Sub TextsAreEnglishAtLangID1AndThaiOtherwise()
        ' LangID 1 gives English; both LangID 2 and no LangID give Thai.
        Dim english As String = New Browser().Open(Page & "&LangID=1")
        Assert.Contains(">Search</button>", english)
        Assert.Contains(">Export Excel</button>", english)
        Assert.Contains("<span id=""lb1"">Stock Card</span>", english)
        Assert.Contains("<span id=""lb9"">Only materials with movement</span>", english)
        Assert.Contains(">Code</th><th nowrap=""nowrap"" style=""width:15%;"">Material</th><th nowrap=""nowrap"" style=""width:15%;"">Unit</th>", english)
        For Each thai As String In {New Browser().Open(Page & "&LangID=2"), New Browser().Open(Page)}
            Assert.Contains(">ค้นหา</button>", thai)
            Assert.Contains("<span id=""lb1"">สต็อกการ์ด</span>", thai)
            Assert.Contains("<span id=""lb8"">ถึงวันที่</span>", thai)
            Assert.Contains(">รหัสสินค้า</th><th nowrap=""nowrap"" style=""width:15%;"">รายการสินค้า</th><th nowrap=""nowrap"" style=""width:15%;"">หน่วย</th>", thai)
        Next
    End Sub

    <Fact>
    Sub DateListsOpenOnThisMonthFromDay1ToToday()
        Dim thai As String = New Browser().Open(Page & "&LangID=2")
        ' The start date opens on day 1 and the end date on today, both in this month.
        Assert.Equal("1=1", Browser.Selected(thai, "RdoDocs_DdlDay"))
        Assert.Equal(Now.Day & "=" & Now.Day, Browser.Selected(thai, "RdoDues_DdlDay"))
        Assert.Equal(Browser.Selected(thai, "RdoDocs_DdlMonth"), Browser.Selected(thai, "RdoDues_DdlMonth"))
        Assert.StartsWith("1=มกราคม|2=กุมภาพันธ์|", Browser.Options(thai, "RdoDocs_DdlMonth"))
        ' Thai year texts are the year plus 543; each year list holds three years, the current one
        ' last.
        Assert.Equal(Now.Year & "=" & (Now.Year + 543), Browser.Selected(thai, "RdoDocs_DdlYear"))
        Assert.Equal((Now.Year - 2) & "=" & (Now.Year + 541) & "|" & (Now.Year - 1) & "=" & (Now.Year + 542) & "|" & Now.Year & "=" & (Now.Year + 543), Browser.Options(thai, "RdoDues_DdlYear"))
        Dim english As String = New Browser().Open(Page & "&LangID=1")
        Assert.Equal(Now.Month & "=" & Now.ToString("MMMM", Globalization.CultureInfo.InvariantCulture), Browser.Selected(english, "RdoDocs_DdlMonth"))
        Assert.Equal(Now.Year & "=" & Now.Year, Browser.Selected(english, "RdoDues_DdlYear"))
    End Sub

    <Fact>
    Sub InventoriesAreThoseOfTheStaffRoleWithInvenIDTicked()
        Dim boxes As String = "name=""chk"" value=""(\d+)"" ?(checked)?"
        Dim html As String = New Browser().Open(Page)
        Dim role1 = Regex.Matches(html, boxes).Select(Function(m) m.Groups(1).Value & m.Groups(2).Value)
        ' Role 1 sees all three inventories, with only InvenID 1 ticked; the next line checks that
        ' an inventory name is HTML-encoded.
        Assert.Equal({"1checked", "2", "3"}, role1)
        Assert.Contains("<span>บาร์ &lt;ชั้น 2&gt;</span>", html)
        ' Role 2 sees only 2 and 3, and InvenID 3 is ticked.
        Dim role2 = Regex.Matches(New Browser().Open("stock.aspx?InvenID=3&StaffID=2&StaffRoleID=2"), boxes).Select(Function(m) m.Groups(1).Value & m.Groups(2).Value)
        Assert.Equal({"2", "3checked"}, role2)
    End Sub

    <Fact>
    Sub SearchShowsGroupsDepartmentsAndEachMaterialsStock()
        Dim browser As New Browser()
        browser.Open(Page & "&LangID=1")
        Dim html As String = Search(browser, "btnSearch")
        ' Group and material names are data, so they stay Thai even at LangID 1.
        Assert.Equal("Group :อาหาร|Dept :เนื้อสัตว์|M001|M002|Dept :ผัก|V001|Group :เครื่องดื่ม|Dept :กาแฟ|D001", Browser.Rows(html))
        Assert.Contains(">Code</th><th nowrap=""nowrap"" style=""width:15%;"">Material</th><th style=""width:5%;"">Opening stock</th><th style=""width:5%;"">Received</th>", html)
        ' before February 100 + 20 - 30; in it +50 -10 -25 -5; March and inventory 3 stay out
        Assert.Equal({"1.", "M001", "หมู", "90.00", "50.00", "0.00", "10.00", "25.00", "-5.00", "100.00", "kg"}, Browser.Cells(html, "M001"))
        Assert.Equal("ผักกาด <ห่อ>", WebUtility.HtmlDecode(Browser.Cells(html, "V001")(2)))
        ' D001 has no stock before month 2; 12 in its third column gives a closing stock of 12.
        Assert.Equal({"1.", "D001", "กาแฟคั่ว", "0.00", "0.00", "12.00", "0.00", "0.00", "0.00", "12.00", "bag"}, Browser.Cells(html, "D001"))
        Assert.Contains("StockCardDetail.aspx?MaterialID=1&amp;", html)
        ' The tick on inventory 2 survives the search postback.
        Assert.Contains("checked=""checked""", Regex.Match(html, "value=""2"" [^>]*>").Value)
    End Sub

    <Fact>
    Sub SearchFiltersNarrowTheRows()
        Dim browser As New Browser()
        browser.Open(Page & "&LangID=1")
        ' V001 has no movement in the period in inventories 1 and 2, so the movement filter drops
        ' it and its department.
        Assert.Equal("Group :อาหาร|Dept :เนื้อสัตว์|M001|M002|Group :เครื่องดื่ม|Dept :กาแฟ|D001", Browser.Rows(Search(browser, "btnSearch", "cbMaterialHasMovement=on")))
        Assert.Equal("Group :อาหาร|Dept :เนื้อสัตว์|M001|M002", Browser.Rows(Search(browser, "btnSearch", "txtMaterialCode=M00")))
        ' The page keeps the previous code in its text box, so txtMaterialCode= must clear it
        ' before the department filter is tried.
        Assert.Equal("Group :อาหาร|Dept :ผัก|V001", Browser.Rows(Search(browser, "btnSearch", "txtMaterialCode=", "ddlMaterialDept=2")))
        ' ddlMaterialDept=-1 undoes the previous filter; with only inventory 1 M001 opens at 70
        ' and closes at 90.
        Assert.Equal({"1.", "M001", "หมู", "70.00", "50.00", "0.00", "0.00", "25.00", "-5.00", "90.00", "kg"}, Browser.Cells(Search(browser, "btnSearch", "ddlMaterialDept=-1", "chk=1"), "M001"))
    End Sub

    <Fact>
    Sub NoInventoryOrAnImpossibleDateRunsNoSearch()
        Dim browser As New Browser()
        browser.Open(Page & "&LangID=1")
        ' With no inventory ticked, and then with day 31 of month 2, no table rows are produced.
        Assert.Equal("", Browser.Rows(browser.PostBack("btnSearch", February)))
        Assert.Equal("", Browser.Rows(Search(browser, "btnSearch", "RdoDocs_DdlDay=31")))
    End Sub

    <Fact>
    Sub ExportDownloadsTheTableAsAnExcelFile()
        Dim browser As New Browser()
        browser.Open(Page)
        Dim file As String = Search(browser, "btnExportExcel")
        ' The Content-Disposition header gives a file name with twelve digits and the .xls
        ' extension.
        Assert.Matches("^attachment; filename=StockCard_\d{12}\.xls$", browser.Response.Content.Headers.GetValues("Content-Disposition").Single())
        Assert.StartsWith("<table class=""adminlist""", file)
        Assert.Equal("Group :อาหาร|Dept :เนื้อสัตว์|M001|M002|Dept :ผัก|V001|Group :เครื่องดื่ม|Dept :กาแฟ|D001", Browser.Rows(file))
        Assert.Equal({"1.", "M001", "หมู", "90.00", "50.00", "0.00", "10.00", "25.00", "-5.00", "100.00", "kg"}, Browser.Cells(file, "M001"))
        ' The exported table has no links, and its headers are Thai because no LangID was given.
        Assert.DoesNotContain("<a ", file)
        Assert.Contains(">ยอดยกมา</th>", file)
    End Sub

    <Fact>
    Sub MaterialGroupNarrowsTheDepartments()
        Dim browser As New Browser()
        Assert.Equal("-1=-- All --|1=เนื้อสัตว์|2=ผัก|3=กาแฟ", Browser.Options(browser.Open(Page), "ddlMaterialDept"))
        Assert.Equal("-1=-- All --|1=อาหาร|2=เครื่องดื่ม", Browser.Options(browser.Html, "ddlMaterialGroup"))
        ' Choosing group 2 limits the departments to department 3.
        Assert.Equal("-1=-- All --|3=กาแฟ", Browser.Options(browser.PostBack("ddlMaterialGroup", "ddlMaterialGroup=2"), "ddlMaterialDept"))
    End Sub

    <Fact>
    Sub ReportGroupingListsAndGroupsOnlyWhenTheSettingIs1()
        Dim browser As New Browser()
        browser.Open(Page & "&LangID=1")
        ' While the property is 0, choosing report grouping still lists the material groups.
        browser.PostBack("ddlSelectGroup", "ddlSelectGroup=1")
        Assert.Equal("-1=-- All --|1=อาหาร|2=เครื่องดื่ม", Browser.Options(browser.Html, "ddlMaterialGroup"))
        ' Parallel runs are turned off for the assembly, so this change is seen only by this test;
        ' Finally restores 0 for the tests that follow.
        Browser.Sql("UPDATE ProgramProperty SET PropertyValue = '1' WHERE PropertyName = 'PrintDefaultCystalOrPrintOtherCystal'")
        Try
            browser.Open(Page & "&LangID=1")
            browser.PostBack("ddlSelectGroup", "ddlSelectGroup=1")
            ' Under report grouping the group list has no "All" entry.
            Assert.Equal("1=วัตถุดิบ|2=เบเกอรี่", Browser.Options(browser.Html, "ddlMaterialGroup"))
            Assert.Equal("-1=-- All --|11=ของสด", Browser.Options(browser.Html, "ddlMaterialDept"))
            Assert.Equal("Group :วัตถุดิบ|Dept :ของสด|M001|M002|V001", Browser.Rows(Search(browser, "btnSearch")))
            Assert.Equal("-1=-- All --|21=ขนมและเครื่องดื่ม", Browser.Options(browser.PostBack("ddlMaterialGroup", "ddlMaterialGroup=2"), "ddlMaterialDept"))
        Finally
            Browser.Sql("UPDATE ProgramProperty SET PropertyValue = '0' WHERE PropertyName = 'PrintDefaultCystalOrPrintOtherCystal'")
        End Try
    End Sub

    <Fact>
    Sub PagingPostShowsTheSameTable()
        Dim browser As New Browser()
        browser.Open(Page & "&LangID=1")
        ' A postback from no button, with only ddlDisplay changed, still rebuilds the same table.
        Dim html As String = Search(browser, "", "ddlDisplay=1")
        Assert.Equal("Group :อาหาร|Dept :เนื้อสัตว์|M001|M002|Dept :ผัก|V001|Group :เครื่องดื่ม|Dept :กาแฟ|D001", Browser.Rows(html))
        Assert.Equal({"1.", "M001", "หมู", "90.00", "50.00", "0.00", "10.00", "25.00", "-5.00", "100.00", "kg"}, Browser.Cells(html, "M001"))
    End Sub

    <Fact>
    Sub DetailWindowAgreesWithTheSearchRow()
        For Each lang As String In {"1", "2"}
            Dim browser As New Browser()
            browser.Open(Page & "&LangID=" & lang)
            Dim link As String = Regex.Match(Search(browser, "btnSearch"), "window.open\( '\.\./Inventory/(StockCardDetail\.aspx\?MaterialID=1&[^']*)'").Groups(1).Value
            Dim html As String = browser.Open(WebUtility.HtmlDecode(link).Replace("\u0026", "&"))
            Dim rows As String() = Regex.Matches(html, "<tr>(.*?)</tr>").Select(Function(m) Regex.Replace(m.Groups(1).Value, "<[^>]*>", "|")).ToArray()
            ' The date format depends on the language: English puts the month before the day, Thai
            ' the day before the month.
            Dim dayMonth As String() = If(lang = "1", {"02/01/", "02/10/"}, {"01/02/", "10/02/"})
            Assert.Contains("M001 หมู", html)
            Assert.Equal(If(lang = "1", "|Date||Inventory||Document type||In||Out||Balance|", "|วันที่||คลังสินค้า||ประเภทเอกสาร||รับ||จ่าย||คงเหลือ|"), rows(0))
            Assert.Equal(If(lang = "1", "|Opening stock||90.00|", "|ยอดยกมา||90.00|"), rows(1))
            Assert.Equal("|" & dayMonth(0) & Now.Year & "||คลังกลาง||รับสินค้า||50.00||0.00||140.00|", rows(2))
            Assert.Equal("|" & dayMonth(1) & Now.Year & "||ครัว||โอนออก||0.00||10.00||130.00|", rows(3))
            ' Same-day lines follow document order, so the 5 out comes before the 25 out.
            Assert.EndsWith("||0.00||5.00||125.00|", rows(4))
            Assert.EndsWith("||0.00||25.00||100.00|", rows(5))
            Assert.Equal(If(lang = "1", "|Closing stock||100.00|", "|คงเหลือ||100.00|"), rows(6))
            ' Seven rows (header, opening, four documents, closing) show that inventory 3 and the
            ' following month stay out of the window.
            Assert.Equal(7, rows.Length)
        Next
    End Sub
End Class
