Imports System.Data
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Imports POSInventoryStockCardModule
Imports POSInventoryPOROModule
Imports pRoMiSeLanguage

Partial Class Inventory_Stock
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' objDB opens the MySQL connection in Page_Load, and every data call on this page gets it
    ''' together with objCnn; Page_Unload closes objCnn after the page has rendered.
    ''' </summary>
    Dim objDB As POSMySQL.POSControl.CDBUtil = New POSMySQL.POSControl.CDBUtil()
    Dim objCnn As New MySqlConnection
    Dim docData As Document_Data

    Dim xUtilsFunc As POSMySQL.POSControl.UtilityFunction = New POSMySQL.POSControl.UtilityFunction()
    Dim formatObject As POSMySQL.POSControl.FormatClass = New POSMySQL.POSControl.FormatClass()

    Dim Zero As Decimal = 0
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Dim InvC As System.Globalization.CultureInfo
    ''' <summary>
    ''' This default is replaced in Page_Load by the InvenID query value, so only the code before
    ''' that assignment ever sees 1.
    ''' </summary>
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0
    ''' <summary>
    ''' langID, staffID and staffRoleID keep the value 2 unless the query string supplies a numeric
    ''' value for them.
    ''' </summary>
    Dim langID As Int32 = 2
    Dim staffID As Int32 = 2
    Dim staffRoleID As Int32 = 2
    Dim ListLangData As List(Of Language_Data) = New List(Of Language_Data)()
    ''' <summary>
    ''' Built in Page_Load and appended to each detail-window URL, so the child page gets the same
    ''' language, staff, role and inventory context.
    ''' </summary>
    Dim pms_url As String = ""
    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""

    Dim DocumentTypeID As Integer = 0
    Dim headHQOrBranch As Integer = 0
    Dim checkConHQ As Boolean = True
    Dim objDBHQ As New POSMySQL.POSControl.CDBUtil()
    Dim objCnnHQ As New MySqlConnection
    ''' <summary>
    ''' Filled on every request in Page_Load; ddlSelectGroup_SelectedIndexChanged reads its
    ''' PrintDefaultCystalOrPrintOtherCystal flag to decide whether to rebuild the material lists.
    ''' </summary>
    Dim ReceiveSetting As New ClsWebInventory.PropertyValue_Data()
    Dim IPServer As String = ""
    Dim DBName As String = ""

    ''' <summary>
    ''' Runs on every request, postbacks included, and before any button or dropdown handler of the
    ''' same postback. It opens the connection, reads the query-string context, loads labels and
    ''' number formats, and fills the date and filter dropdowns on the first load only. On a
    ''' postback that carries a numeric ddlDisplay and ticked inventory levels, it regenerates the
    ''' report.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        objCnn = objDB.EstablishConnection()

        ' In VB, IsNumeric(Nothing) returns False, so a missing parameter fails the test and the
        ' default stays in place; using And instead of AndAlso only means both sides are
        ' evaluated.
        If (Not (Request.QueryString("LangID") Is Nothing) And IsNumeric(Request.QueryString("LangID"))) Then
            langID = CInt(Request.QueryString("LangID"))
        End If

        If (Not (Request.QueryString("StaffID") Is Nothing) And IsNumeric(Request.QueryString("StaffID"))) Then
            staffID = CInt(Request.QueryString("StaffID"))
        End If

        If (Not (Request.QueryString("StaffRoleID") Is Nothing) And IsNumeric(Request.QueryString("StaffRoleID"))) Then
            staffRoleID = CInt(Request.QueryString("StaffRoleID"))
        End If


        ' The string starts with "&" so it can be appended to a URL that already has a query. For
        ' example, LangID 1, StaffID 5, StaffRoleID 3 and InvenID 7 give
        ' "&LangID=1&StaffID=5&StaffRoleID=3&InvenID=7".
        pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & HttpUtility.UrlEncode(Request.QueryString("InvenID"))

        Dim xMessage As String = ""

        Dim listShops As List(Of ClsWebInventory.Shop_Data) = New List(Of ClsWebInventory.Shop_Data)()
        ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, listShops, xMessage)
        InvId = Request.QueryString("InvenID")

        ' InvenID 1 sets headHQOrBranch to 0, and any other value sets it to 1.
        If (Request.QueryString("InvenID") = 1) Then
            headHQOrBranch = 0
        Else
            headHQOrBranch = 1
        End If

        docData = New Document_Data()
        ' The stock module is created with the staff, inventory and language values resolved
        ' above, so it must come after the query-string parsing.
        objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

        'Get Receive Setting
        ReceiveSetting = ClsWebInventory.Shops.GetPropertyValue(objDB, objCnn)
        ' SetLanguage has to run before either PrepareColumns overload, because both copy the lh1,
        ' lh2 and lh3 label texts into the table headers.
        SetLanguage()
        xUtilsFunc.FormatParam(formatObject, langID, objCnn)
        InvC = New System.Globalization.CultureInfo("en-US")

        ' The dropdowns are filled only on the first load. On later postbacks their items come
        ' back from view state, which is what keeps the user's selections.
        If (Not Page.IsPostBack) Then
            ' Default set date
            ShowYear(0)
            ' Each SelectedValue is set after its list is filled, because the matching item must
            ' exist. The "from" date defaults to the first day of the current month and the "to"
            ' date defaults to today.
            RdoDocs_DdlYear.SelectedValue = Now.Year

            ShowDueYear()
            RdoDues_DdlYear.SelectedValue = Now.Year

            ShowMonth(0)
            RdoDocs_DdlMonth.SelectedValue = Now.Month

            ShowDueMonth()
            RdoDues_DdlMonth.SelectedValue = Now.Month

            ShowDay(0)
            RdoDocs_DdlDay.SelectedValue = 1

            ShowDueDay()
            RdoDues_DdlDay.SelectedValue = Now.Day

            ' The leading "0," makes sure the string always contains a comma, so ShopInfo builds
            ' its ID list even for one inventory. With InvId 7 the list is {0,7}, and the level 7
            ' checkbox starts ticked.
            ShopInfo("0," + CStr(InvId))
            ListMaterialGroup()
            ListMaterialDept()
            ' The parameterless overload draws an empty table with headers only, so the result
            ' area has a layout before the first search.
            PrepareColumns()
        End If

        ' The checkboxes all share the name "chk", so the browser posts the ticked values as one
        ' comma-joined string such as "3,5". If nothing is ticked the report is not rebuilt.
        If Not Request.Form("ddlDisplay") Is Nothing AndAlso IsNumeric(Request.Form("ddlDisplay")) Then
            Dim listInvLevel As String = ""
            listInvLevel = Request.Form("chk")
            If listInvLevel <> "" Then
                StockCardData(cbMaterialHasMovement.Checked, ddlSelectGroup.SelectedValue, listInvLevel, RdoDocs_DdlDay.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlYear.SelectedValue, RdoDues_DdlDay.SelectedValue, RdoDues_DdlMonth.SelectedValue, RdoDues_DdlYear.SelectedValue, ddlMaterialGroup.SelectedValue, ddlMaterialDept.SelectedValue, txtMaterialCode.Text, langID)
                ShopInfo("0," + listInvLevel)
            End If
        End If

    End Sub

#Region "Language and Date"
    ''' <summary>
    ''' Loads label texts from Resources\Language02.xml under the application root for screen 10012,
    ''' taking sections 1 (buttons), 2 (filter labels) and 3 (table headers) by fixed position. Any
    ''' failure, including a section with fewer entries than the code reads, is swallowed. Controls
    ''' set before the failure keep their new text, and the rest keep their markup text.
    ''' </summary>
    Public Sub SetLanguage()

        Try
            Dim LngPath As String = "Language02.xml"

            Dim pPath As String = Request.PhysicalApplicationPath
            pPath &= "\Resources\"
            pPath &= LngPath
            '--------------- button ---------------------------
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10012, 1, -1, langID, pPath)
            btnSearch.InnerText = ListLangData(0).Lang
            btnExportExcel.InnerText = ListLangData(1).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10012, 2, -1, langID, pPath)
            lb1.Text = ListLangData(0).Lang
            lb2.Text = ListLangData(1).Lang
            lb3.Text = ListLangData(2).Lang
            lb4.Text = ListLangData(3).Lang
            lb5.Text = ListLangData(4).Lang
            lb6.Text = ListLangData(5).Lang
            lb7.Text = ListLangData(6).Lang
            lb8.Text = ListLangData(7).Lang
            lb9.Text = ListLangData(8).Lang

            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10012, 3, -1, langID, pPath)
            lh1.Text = ListLangData(0).Lang
            lh2.Text = ListLangData(1).Lang
            lh3.Text = ListLangData(2).Lang

        Catch ex As Exception

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' With selYear 0 the list gets every year from the shared year list; any other value adds only
    ''' the first matching year. If no year matches, the list is left empty.
    ''' </summary>
    Public Sub ShowYear(ByVal selYear As Integer)
        Me.RdoDocs_DdlYear.Items.Clear()
        Dim listYear As List(Of ClsWebInventory.DropDownListDate_Data)
        listYear = ClsWebInventory.Shops.DropDownListDate.Year(langID, 3)
        If listYear.Count > 0 Then
            Dim lstItem As ListItem
            If selYear = 0 Then
                For i As Integer = 0 To listYear.Count - 1
                    lstItem = New ListItem()
                    lstItem.Text = listYear(i).Text
                    lstItem.Value = listYear(i).Value
                    Me.RdoDocs_DdlYear.Items.Add(lstItem)
                Next
            Else
                For i As Integer = 0 To listYear.Count - 1
                    If selYear = listYear(i).Value Then
                        lstItem = New ListItem()
                        lstItem.Text = listYear(i).Text
                        lstItem.Value = listYear(i).Value
                        Me.RdoDocs_DdlYear.Items.Add(lstItem)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the "to" year list from the same source as ShowYear but always adds every year,
    ''' because Page_Load selects the current year afterwards.
    ''' </summary>
    Public Sub ShowDueYear()
        Me.RdoDues_DdlYear.Items.Clear()
        Dim listYear As List(Of ClsWebInventory.DropDownListDate_Data)
        listYear = ClsWebInventory.Shops.DropDownListDate.Year(langID, 3)
        If listYear.Count > 0 Then
            Dim lstItem As ListItem
            For i As Integer = 0 To listYear.Count - 1
                lstItem = New ListItem()
                lstItem.Text = listYear(i).Text
                lstItem.Value = listYear(i).Value
                Me.RdoDues_DdlYear.Items.Add(lstItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works like ShowYear for months: 0 loads all months, and any other value keeps only the month
    ''' whose Value equals selMonth.
    ''' </summary>
    Public Sub ShowMonth(ByVal selMonth As Integer)
        Me.RdoDocs_DdlMonth.Items.Clear()
        Dim listMonth As List(Of ClsWebInventory.DropDownListDate_Data)
        listMonth = ClsWebInventory.Shops.DropDownListDate.Month(langID)
        If listMonth.Count > 0 Then
            Dim lstItem As ListItem
            If selMonth = 0 Then
                For i As Integer = 0 To listMonth.Count - 1
                    lstItem = New ListItem()
                    lstItem.Text = listMonth(i).Text
                    lstItem.Value = listMonth(i).Value
                    Me.RdoDocs_DdlMonth.Items.Add(lstItem)
                Next
            Else
                For i As Integer = 0 To listMonth.Count - 1
                    If selMonth = listMonth(i).Value Then
                        lstItem = New ListItem()
                        lstItem.Text = listMonth(i).Text
                        lstItem.Value = listMonth(i).Value
                        Me.RdoDocs_DdlMonth.Items.Add(lstItem)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always loads the full month list for the "to" date, so Page_Load can select the current
    ''' month in it.
    ''' </summary>
    Public Sub ShowDueMonth()
        Me.RdoDues_DdlMonth.Items.Clear()
        Dim listMonth As List(Of ClsWebInventory.DropDownListDate_Data)
        listMonth = ClsWebInventory.Shops.DropDownListDate.Month(langID)
        If listMonth.Count > 0 Then
            Dim lstItem As ListItem
            For i As Integer = 0 To listMonth.Count - 1
                lstItem = New ListItem()
                lstItem.Text = listMonth(i).Text
                lstItem.Value = listMonth(i).Value
                Me.RdoDues_DdlMonth.Items.Add(lstItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works like ShowYear for days: 0 loads all days, and any other value keeps only the first
    ''' matching day.
    ''' </summary>
    Public Sub ShowDay(ByVal selDay As Integer)
        Me.RdoDocs_DdlDay.Items.Clear()
        Dim listDay As List(Of ClsWebInventory.DropDownListDate_Data)
        listDay = ClsWebInventory.Shops.DropDownListDate.Day(langID)
        If listDay.Count > 0 Then
            Dim lstItem As ListItem
            If selDay = 0 Then
                For i As Integer = 0 To listDay.Count - 1
                    lstItem = New ListItem()
                    lstItem.Text = listDay(i).Text
                    lstItem.Value = listDay(i).Value
                    Me.RdoDocs_DdlDay.Items.Add(lstItem)
                Next
            Else
                For i As Integer = 0 To listDay.Count - 1
                    If selDay = listDay(i).Value Then
                        lstItem = New ListItem()
                        lstItem.Text = listDay(i).Text
                        lstItem.Value = listDay(i).Value
                        Me.RdoDocs_DdlDay.Items.Add(lstItem)
                        Exit For
                    End If

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always loads the full day list for the "to" date, so Page_Load can select today's day
    ''' number.
    ''' </summary>
    Public Sub ShowDueDay()
        Me.RdoDues_DdlDay.Items.Clear()
        Dim listDay As List(Of ClsWebInventory.DropDownListDate_Data)
        listDay = ClsWebInventory.Shops.DropDownListDate.Day(langID)
        If listDay.Count > 0 Then
            Dim lstItem As ListItem
            For i As Integer = 0 To listDay.Count - 1
                lstItem = New ListItem()
                lstItem.Text = listDay(i).Text
                lstItem.Value = listDay(i).Value
                Me.RdoDues_DdlDay.Items.Add(lstItem)
            Next
        End If
    End Sub


#Region "Show Shop"
    ''' <summary>
    ''' Turns a comma-separated list of inventory level IDs into an integer array, then renders the
    ''' checkbox table into chkInv. The table has a "Select All" header row and one row for each
    ''' level returned for the staff role, and a row is ticked when its ProductLevelID is in the
    ''' list. The IDs must be numeric, because CInt throws on any other text.
    ''' </summary>
    Public Sub ShopInfo(selShop As String)
        Dim str_Checked As String()
        Dim InventoryLevelIDList As Integer()
        Dim i As Integer
        Dim j As Integer

        Dim listShop As List(Of ClsWebInventory.Shop_Data) = New List(Of ClsWebInventory.Shop_Data)()
        Dim listShopLV As List(Of ClsWebInventory.Shop_Data)
        Dim xMessage As String = ""
        Dim checked As String = ""
        Dim strList As String = ""

        If selShop <> "" Then
            If selShop.IndexOf(",") >= 0 Then
                str_Checked = selShop.Split(",")
                InventoryLevelIDList = New Integer() {}
                For j = 0 To str_Checked.Length - 1
                    ' The array grows by one slot per item, so "0,3,5" gives lengths 1, 2 and 3
                    ' and ends as {0,3,5}.
                    ReDim Preserve InventoryLevelIDList(InventoryLevelIDList.Length)
                    InventoryLevelIDList(InventoryLevelIDList.Length - 1) = CInt(str_Checked(j))
                Next
            End If
        End If
        strList += ("<table style=""margin:0px; padding:0px; width:100%;""><tr><td style=""width:2%;""><input type=""checkbox"" id=""chks_11"" type=""checkbox"" class=""chks_11""></td><td>Select All</td></tr>")

        'Begin 20140929 JIRA POS-544
        listShop = ClsWebInventory.Shops.GetInventoryView(objDB, objCnn, InvId, staffRoleID)
        listShopLV = New List(Of ClsWebInventory.Shop_Data)()
        ' Only this list, which depends on the staff role, decides which checkboxes are drawn; the
        ' inventory chosen in the query string does not filter it.
        listShopLV = ClsWebInventory.Shops.GetInventoryViewForStock(objDB, objCnn, staffRoleID)
        If listShopLV.Count > 0 Then
            For i = 0 To listShopLV.Count - 1
                ' The match sets checked and leaves the loop early. A level that matches no ID
                ' ends with checked empty, because the last pass always resets it.
                For j = 0 To InventoryLevelIDList.Count - 1
                    If listShopLV(i).ProductLevelID = InventoryLevelIDList(j) Then
                        checked = "checked=""checked"""
                        Exit For
                    Else
                        checked = ""
                    End If
                Next
                strList += "<tr>"
                ' The value attribute carries the ProductLevelID, which is what comes back in
                ' Request.Form("chk") on the next postback.
                strList += "<td><input type=""checkbox"" id=""cb" & i & """ class=""chks_12"" name=""chk"" value=""" & listShopLV(i).ProductLevelID & """ " & checked & "></td>"
                strList += "<td><span>" & HttpUtility.HtmlEncode(listShopLV(i).ProductLevelName) & "</span></td>"
                strList += "</tr>"
            Next
        End If
        'End 20140929 JIRA POS-544
        strList += ("</table>")
        chkInv.InnerHtml = strList
    End Sub
#End Region

    ''' <summary>
    ''' Returns the staff member's first and last names joined by two spaces, or an empty string
    ''' when the lookup reports failure.
    ''' </summary>
    Public Function StaffInfo(ByVal staffId As Integer) As String
        Dim staff As ClsWebInventory.Staff_Data
        Dim xMessage As String = ""
        Dim staffName As String = ""
        If (ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, staffId, staff, xMessage)) Then
            staffName = staff.StaffFirstName + "  " + staff.StaffLastName
        Else
            staffName = ""
        End If
        StaffInfo = staffName

    End Function

    ''' <summary>
    ''' Closes the connection opened at the start of Page_Load, once the page has rendered.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' When ddlSelectGroup is 0, the group list comes from the non-deleted MaterialGroup rows, with
    ''' "-- All --" (value -1) added at the top. For any other choice, a fixed two-row table with
    ''' IDs 1 and 2 is bound instead, and no "All" entry is added.
    ''' </summary>
    Private Sub ListMaterialGroup()
        Dim objData As DataTable = New DataTable()
        If ddlSelectGroup.SelectedValue = 0 Then
            objData = objDB.List("SELECT MaterialGroupID,MaterialGroupName FROM MaterialGroup WHERE Deleted=0", objCnn)
            ddlMaterialGroup.DataTextField = "MaterialGroupName"
            ddlMaterialGroup.DataValueField = "MaterialGroupID"
            ddlMaterialGroup.DataSource = objData
            ddlMaterialGroup.DataBind()
            ddlMaterialGroup.Items.Insert(0, "-- All --")
            ' ListMaterialDept treats -1 as "no group filter", so this entry must keep that value.
            ddlMaterialGroup.Items(0).Value = -1
            'Begin 20140929 JIRA POS-544
        Else
            'New Material_Grouik_ Dropdown
            'In gp_report_material_grouping_processing
            objData.Clear()
            ' These column names match the DataTextField and DataValueField set by the standard
            ' branch, so the same binding works for both branches.
            objData.Columns.Add("MaterialGroupName")
            objData.Columns.Add("MaterialGroupID")

            Dim drow As DataRow = objData.NewRow()
            drow("MaterialGroupName") = "วัตถุดิบ"
            drow("MaterialGroupID") = 1
            objData.Rows.Add(drow)

            drow = objData.NewRow()
            drow("MaterialGroupName") = "เบเกอรี่"
            drow("MaterialGroupID") = 2
            objData.Rows.Add(drow)

            ddlMaterialGroup.DataSource = objData
            ddlMaterialGroup.DataBind()
            'End 20140929 JIRA POS-544
        End If
    End Sub

    ''' <summary>
    ''' Must run after ListMaterialGroup, because it reads ddlMaterialGroup's current value. Right
    ''' after a rebind, that value is the first item: -1 in the standard mode, or ID 1 in the
    ''' grouping mode.
    ''' </summary>
    Private Sub ListMaterialDept()
        Dim objData As DataTable
        Dim xSQL As String = ""
        If ddlSelectGroup.SelectedValue = 0 Then
            xSQL = "SELECT MaterialDeptID,MaterialDeptName FROM MaterialDept  WHERE Deleted=0"
            If ddlMaterialGroup.SelectedValue > -1 Then
                ' Val and CLng force the selected value into a number before it is concatenated
                ' into the SQL. Group 4, for example, gives "... WHERE Deleted=0 AND
                ' MaterialGroupID=4".
                xSQL &= " AND MaterialGroupID=" & CLng(Val(ddlMaterialGroup.SelectedValue))
            End If
            objData = objDB.List(xSQL, objCnn)
            ddlMaterialDept.DataTextField = "MaterialDeptName"
            ddlMaterialDept.DataValueField = "MaterialDeptID"
            ddlMaterialDept.DataSource = objData
            ddlMaterialDept.DataBind()
            ddlMaterialDept.Items.Insert(0, "-- All --")
            ddlMaterialDept.Items(0).Value = -1
            'Begin 20140929 JIRA POS-544
        Else
            'New Material_Grouik_ Dropdown
            'In gp_report_material_grouping_processing
            xSQL = "select distinct subgroupingid,groupingname from report_material_grouping where groupingid =" & CLng(Val(ddlMaterialGroup.SelectedValue)) & " order by ordering"
            objData = objDB.List(xSQL, objCnn)
            ddlMaterialDept.DataTextField = "groupingname"
            ddlMaterialDept.DataValueField = "subgroupingid"
            ddlMaterialDept.DataSource = objData
            ddlMaterialDept.DataBind()
            ddlMaterialDept.Items.Insert(0, "-- All --")
            ddlMaterialDept.Items(0).Value = -1
            'End 20140929 JIRA POS-544
        End If
    End Sub

    ''' <summary>
    ''' Renders the stock report as an HTML table. The header holds No., the lh1 and lh2 texts, one
    ''' column for each row of dtStockColumns, and lh3. The body draws up to 5000 data rows for the
    ''' current page, and the finished markup goes both to responseText and back to the caller
    ''' through resultData. Language 1 uses the ColumnGroupName captions, and any other language
    ''' uses GroupHeader.
    ''' </summary>
    Private Sub PrepareColumns(ByVal dtStockColumns As DataTable, ByVal dtStockData As DataTable, ByVal langId As Integer _
                               , ByVal materialHasMovement As Boolean, ByVal groupOfInvId As String, ByVal dayFrom As Integer _
                               , ByVal monthFrom As Integer, ByVal yearFrom As Integer, ByVal dayTo As Integer _
                               , ByVal monthTo As Integer, ByVal yearTo As Integer, ByVal materialGroupId As Integer _
                               , ByVal materialDeptId As Integer, ByVal materialCode As String, ByRef resultData As String _
                               , ByVal optionGenData As Integer)
        Dim colspan, subGroup As Integer
        Dim CurPage As Integer
        ' The page number comes from the posted ddlDisplay. If that field is posted but not
        ' numeric, the query string is tried next. If neither is numeric, CurPage stays 0.
        If Request.Form("ddlDisplay") Is Nothing Then
            CurPage = 1
        ElseIf IsNumeric(Request.Form("ddlDisplay")) Then
            CurPage = CInt(Request.Form("ddlDisplay"))
        ElseIf IsNumeric(Request.QueryString("ddlDisplay")) Then
            CurPage = CInt(Request.QueryString("ddlDisplay"))
        End If

        Dim i As Integer = 0
        Dim StockCount As Integer = 0
        Dim pageNumber As Integer = 0
        Dim Offset As Integer = 0
        Dim LastShowRecord As Integer = 0
        Dim configPageSize As Integer = 5000
        Dim ColumnGroupDesc As String = "ColumnGroupName"
        Dim detailOnClick As String = ""
        Dim ListOfLink As String = ""
        Dim x As Integer
        Dim sb As New StringBuilder()

        x = 0
        LastShowRecord = 0
        pageNumber = 0
        Offset = 0
        ListOfLink = ""

        '-- select Column Group Name
        If langId = 1 Then
            ColumnGroupDesc = "ColumnGroupName"
        Else
            ColumnGroupDesc = "GroupHeader"
        End If


        '-- just headers will be visible, clicking them will fetch the data asynchronously
        sb.Append("<table class=""adminlist"" cellspacing""1"">")
        sb.Append("<thead>")
        sb.Append("<tr style=""height:30px;"">")
        sb.Append("<th style=""width:2%;"">No.</th>")
        sb.Append("<th nowrap=""nowrap"" style=""width:5%;"">" & lh1.Text & "</th>")
        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh2.Text & "</th>")

        For i = 0 To dtStockColumns.Rows.Count - 1
            sb.Append("<th style=""width:5%;"">" & dtStockColumns.Rows(i)(ColumnGroupDesc) & "</th>")
            ' colspan starts at VB's default of 0 and counts only the dynamic columns; the fixed
            ' columns are added on top where spans are written.
            colspan += 1
        Next

        sb.Append("<th  style=""width:8%;"">" & lh3.Text & "</th>")
        sb.Append("</tr>")
        sb.Append("<thead>")

        sb.Append("<tbody>")

        '------------- calculate page number ----------------------
        StockCount = dtStockData.Rows.Count
        ' Page count is the number of rows divided by 5000, rounded up: 12000 rows give 3 pages
        ' and 0 rows give 0 pages.
        pageNumber = CInt(Math.Ceiling(StockCount / configPageSize))

        ' A requested page past the end is clamped to the last page. With 12000 rows and page 5
        ' requested, CurPage becomes 3 and Offset becomes 10000.
        If (CurPage > pageNumber) Then
            CurPage = pageNumber
            Offset = (pageNumber - 1) * configPageSize
        Else
            Offset = (CurPage - 1) * configPageSize
        End If

        ' The last page runs to the final row (10000 to 11999 in that example); every other page
        ' shows exactly 5000 rows, such as 0 to 4999 for page 1.
        If (CurPage = pageNumber) Then
            LastShowRecord = (StockCount - 1)
        Else
            LastShowRecord = Offset + (configPageSize - 1)
        End If

        subGroup = 0
        ' With no rows the body is skipped, so the offsets worked out from a page count of 0 are
        ' never used as indexes.
        If dtStockData.Rows.Count > 0 Then
            For i = Offset To LastShowRecord
                ' x toggles between 1 and 0 so consecutive rows alternate the row1 and row0
                ' classes.
                If (x = 0) Then
                    sb.Append("<tr class=""row1"" >")
                    x = 1
                Else
                    sb.Append("<tr class=""row0"" >")
                    x = 0
                End If


                ' A row's kind is chosen by -1 markers. When both MaterialDeptID and MaterialID
                ' are -1 it is a group heading; when only MaterialID is -1 it is a department
                ' heading; anything else is a material.
                If (dtStockData.Rows(i)("MaterialDeptID") = -1 And dtStockData.Rows(i)("MaterialID") = -1) Then
                    'New Material_Grouik_ Dropdown
                    'In gp_report_material_grouping_processing
                    subGroup = 0
                    ' A heading cell spans the three fixed columns plus the dynamic ones. The
                    ' UnitName cell added below brings the row to colspan+4, the same width as the
                    ' footer.
                    sb.Append("<td style=""text-align:left;""  colspan=""" & colspan + 3 & """><b>Group :" & HttpUtility.HtmlEncode(dtStockData.Rows(i)("MaterialGroupName")) & "</b></td>")
                ElseIf (dtStockData.Rows(i)("MaterialDeptID") <> -1 And dtStockData.Rows(i)("MaterialID") = -1) Then
                    'New Material_Grouik_ Dropdown
                    'In gp_report_material_grouping_processing
                    subGroup = 0
                    sb.Append("<td style=""text-align:left;"" colspan=""" & colspan + 3 & """><b>Dept :" & HttpUtility.HtmlEncode(dtStockData.Rows(i)("MaterialDeptName")) & "</b></td>")
                Else
                    'End 20140929 JIRA POS-544
                    Dim detailUrl As String = "../Inventory/StockCardDetail.aspx?MaterialID=" & HttpUtility.UrlEncode(Convert.ToString(dtStockData.Rows(i)("MaterialID"))) & _
                            "&MaterialDeptID=" & HttpUtility.UrlEncode(Convert.ToString(dtStockData.Rows(i)("MaterialDeptID"))) & _
                            "&fromDay=" & HttpUtility.UrlEncode(RdoDocs_DdlDay.SelectedValue) & _
                            "&fromMonth=" & HttpUtility.UrlEncode(RdoDocs_DdlMonth.SelectedValue) & _
                            "&fromYear=" & HttpUtility.UrlEncode(RdoDocs_DdlYear.SelectedValue) & _
                            "&toDay=" & HttpUtility.UrlEncode(RdoDues_DdlDay.SelectedValue) & _
                            "&toMonth=" & HttpUtility.UrlEncode(RdoDues_DdlMonth.SelectedValue) & _
                            "&toYear=" & HttpUtility.UrlEncode(RdoDues_DdlYear.SelectedValue) & _
                            "&groupInvID=" & HttpUtility.UrlEncode(Request.Form("chk")) & _
                            "&MaterialCode=" & HttpUtility.UrlEncode(Convert.ToString(dtStockData.Rows(i)("MaterialCode"))) & _
                            "&MaterialName=" & HttpUtility.UrlEncode(Convert.ToString(dtStockData.Rows(i)("MaterialName"))) & pms_url
                    ' The URL sits inside a JavaScript string that is itself inside an HTML
                    ' attribute, so it is JavaScript-encoded first and attribute-encoded second.
                    ' Clicking it opens a resizable 800x600 window.
                    detailOnClick = "onclick=""JavaScript: newWindow = window.open( '" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(detailUrl)) & "', '', 'width=800,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"""
                    sb.Append("<td style=""text-align:center;"">" & subGroup & ".</td>")

                    ' An optionGenData of 1, the on-screen report, makes the code a link to the
                    ' detail window; 0, used for export, writes the code as plain text.
                    If (optionGenData = 1) Then
                        sb.Append("<td style=""text-align:left;""><a href=""#"" " & detailOnClick & " >" & HttpUtility.HtmlEncode(dtStockData.Rows(i)("MaterialCode")) & "</a></td>")
                    Else
                        sb.Append("<td style=""text-align:left;"">" & HttpUtility.HtmlEncode(dtStockData.Rows(i)("MaterialCode")) & "</td>")
                    End If



                    ' Double quotes are removed from the material name before it is HTML-encoded.
                    sb.Append("<td style=""text-align:left;"">" & HttpUtility.HtmlEncode(dtStockData.Rows(i)("MaterialName").ToString.Replace(Chr(34), "")) & "</td>")

                    For j As Integer = 0 To dtStockColumns.Rows.Count - 1
                        ' Each value is looked up in the data row by the ColumnName of the
                        ' matching column definition, and the header caption is repeated in the
                        ' cell's title tooltip.
                        sb.Append("<td style=""text-align:center;"" title=""" & dtStockColumns.Rows(j)(ColumnGroupDesc) & """>" & dtStockData.Rows(i)(dtStockColumns.Rows(j)("ColumnName")) & "</td>")
                    Next
                End If



                sb.Append("<td style=""text-align:left;"">" & HttpUtility.HtmlEncode(dtStockData.Rows(i)("UnitName")) & "</td>")
                sb.Append("</tr>")
                ' The counter also advances on heading rows, which is why a heading's reset to 0
                ' ends up as 1 for the next material.
                subGroup += 1
            Next
        End If

        sb.Append("</tbody>")
        sb.Append("<tfoot>")
        sb.Append("<tr style=""height:25px;"">")
        sb.Append("<td colspan=""" & colspan + 4 & """>")
        sb.Append("<div class=""pagination"">")
        sb.Append("</div>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</tfoot>")
        sb.Append("</table>")
        ' resultData is ByRef, so the caller gets the same markup that is placed in responseText.
        resultData = sb.ToString
        responseText.InnerHtml = sb.ToString()


    End Sub

    ''' <summary>
    ''' Draws the headers-only version of the report: No. plus the three label texts, an empty body,
    ''' and a footer spanning those 4 columns. Page_Load shows it on first load, before any search
    ''' has been run.
    ''' </summary>
    Private Sub PrepareColumns()
        Dim pagination As String = ""
        Dim currentPage As Integer = 0

        Dim sb As New StringBuilder()
        Dim tableCSS As String = ""

        '-- just headers will be visible, clicking them will fetch the data asynchronously
        sb.Append("<table class=""adminlist"" cellspacing""1"">")
        sb.Append("<thead>")
        sb.Append("<tr style=""height:30px;"">")
        sb.Append("<th style=""width:2%;"">No.</th>")


        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh1.Text & "</th>")
        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh2.Text & "</th>")
        sb.Append("<th nowrap=""nowrap"" style=""width:15%;"">" & lh3.Text & "</th>")

        sb.Append("</tr>")
        sb.Append("<thead>")

        sb.Append("<tbody>")

        sb.Append("</tbody>")
        sb.Append("<tfoot>")
        sb.Append("<tr style=""height:25px;"">")
        sb.Append("<td colspan=""4"">")
        sb.Append("<div class=""pagination"">")
        sb.Append("</div>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</tfoot>")
        sb.Append("</table>")
        responseText.InnerHtml = sb.ToString()
    End Sub

    ''' <summary>
    ''' Builds the date range from the six selector values, loads the report's column definitions,
    ''' then loads the detail rows for the chosen filters, keyed by the session ID. It passes both
    ''' to PrepareColumns with optionGenData 1, so material codes are rendered as detail links.
    ''' </summary>
    Private Sub StockCardData(ByVal materialHasMovement As Boolean, ByVal selectGroupType As Integer, ByVal groupOfInvId As String, _
                        ByVal dayFrom As Integer, ByVal monthFrom As Integer, ByVal yearFrom As Integer, _
                        ByVal dayTo As Integer, ByVal monthTo As Integer, ByVal yearTo As Integer, _
                        ByVal materialGroupId As Integer, ByVal materialDeptId As Integer, ByVal materialCode As String, ByVal langId As Integer)
        Dim dtStockColumns As New DataTable
        Dim dtStockData As New DataTable
        Dim Session_Id As String = Session.SessionID
        Dim xError As String = ""

        Try
            ' An impossible date such as day 31 in a 30-day month makes this constructor throw,
            ' and the Catch below shows that message instead of a report.
            Dim dateFrom As Date = New Date(yearFrom, monthFrom, dayFrom)
            Dim dateTo As Date = New Date(yearTo, monthTo, dayTo)

            dtStockColumns = StockCardModule.StockCardViewColumn(objDB, objCnn)

            ' On failure the module's error text comes back in xError; the Catch prefers that text
            ' over the exception message.
            dtStockData = StockCardModule.StockcardViewDetail(objDB, objCnn, dtStockColumns, selectGroupType, False, materialHasMovement, groupOfInvId, dateFrom, dateTo, materialGroupId, materialDeptId, materialCode, 0, 0, 0, 0, Session_Id, 2, xError)

            ' xError is passed as the ByRef resultData, so after success it holds the rendered
            ' HTML rather than an error.
            PrepareColumns(dtStockColumns, dtStockData, langId, materialHasMovement, groupOfInvId, dayFrom, monthFrom, yearFrom, dayTo, monthTo, yearTo, materialGroupId, materialDeptId, materialCode, xError, 1)

        Catch ex As Exception
            ' The message is HTML-encoded because it may contain text from the database or from
            ' the exception.
            msgResponse.Text = HttpUtility.HtmlEncode(If(xError <> "", xError, ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Runs the same queries as StockCardData, but renders with optionGenData 0 so codes have no
    ''' links. The HTML table returned through xError is then sent as a downloaded .xls attachment.
    ''' </summary>
    Public Sub ExportData(ByVal materialHasMovement As Boolean, ByVal selectGroupType As Integer, ByVal groupOfInvId As String, _
                        ByVal dayFrom As Integer, ByVal monthFrom As Integer, ByVal yearFrom As Integer, _
                        ByVal dayTo As Integer, ByVal monthTo As Integer, ByVal yearTo As Integer, _
                        ByVal materialGroupId As Integer, ByVal materialDeptId As Integer, ByVal materialCode As String, ByVal langId As Integer)
        Dim dtStockColumns As New DataTable
        Dim dtStockData As New DataTable
        Dim Session_Id As String = Session.SessionID
        Dim xError As String = ""
        Dim fileName As String

        Try
            Dim dateFrom As Date = New Date(yearFrom, monthFrom, dayFrom)
            Dim dateTo As Date = New Date(yearTo, monthTo, dayTo)

            dtStockColumns = StockCardModule.StockCardViewColumn(objDB, objCnn)

            dtStockData = StockCardModule.StockcardViewDetail(objDB, objCnn, dtStockColumns, selectGroupType, False, materialHasMovement, groupOfInvId, dateFrom, dateTo, materialGroupId, materialDeptId, materialCode, 0, 0, 0, 0, Session_Id, 2, xError)

            PrepareColumns(dtStockColumns, dtStockData, langId, materialHasMovement, groupOfInvId, dayFrom, monthFrom, yearFrom, dayTo, monthTo, yearTo, materialGroupId, materialDeptId, materialCode, xError, 0)

        Catch ex As Exception
            msgResponse.Text = HttpUtility.HtmlEncode(If(xError <> "", xError, ex.Message))
            ' On failure the method returns before touching the response, so the page renders
            ' normally with the message instead of a download.
            Exit Sub
        End Try

        ' The name is "StockCard_" followed by the current day, month, two-digit year, hours,
        ' minutes and seconds.
        fileName = "StockCard_" & DateTime.Now.ToString("ddMMyyHHmmss")

        Dim context As HttpContext = HttpContext.Current
        context.Response.ContentType = "text/csv"
        context.Response.Charset = "utf-8"
        context.Response.ContentEncoding = System.Text.Encoding.GetEncoding("utf-8")

        ' The attachment disposition makes the browser save the body under that name instead of
        ' showing it.
        context.Response.AppendHeader("Content-Disposition", "attachment; filename=" & fileName & ".xls")
        ' The body is the report table's HTML markup, which came back through xError from
        ' PrepareColumns.
        context.Response.Write(xError)
        ' Response.End stops the page here, so the normal page markup is not appended to the file.
        context.Response.End()

    End Sub

    ''' <summary>
    ''' Builds a flat table for export in the DataTable passed in and returns that same table. It
    ''' has a code column and a name column (English captions, or Thai captions for LangID 2), one
    ''' string column per stock column named by its language-dependent caption, and UnitName. The
    ''' captions must be unique, because DataTable.Columns.Add throws when a name is already used.
    ''' </summary>
    Private Function PrepareDataForExport(ByVal dtStockColumns As DataTable, ByVal dtStockData As DataTable, ByRef dt As DataTable, ByVal LangID As Integer) As DataTable
        Dim message As String = ""
        Dim dr As DataRow

        Dim ColumnDescription As String = ""
        Dim ColumnMaterialCode As String = ""
        Dim ColumnMaterialName As String = ""
        If LangID = 1 Then
            ColumnMaterialCode = "Code"
            ColumnMaterialName = "Item"
            ColumnDescription = "ColumnGroupName"
        ElseIf LangID = 2 Then
            ColumnMaterialCode = "รหัสสินค้า"
            ColumnMaterialName = "รายการสินค้า"
            ColumnDescription = "GroupHeader"
        Else
            ColumnMaterialCode = "Code"
            ColumnMaterialName = "Item"
            ColumnDescription = "ColumnGroupName"
        End If

        dt.Columns.Add(ColumnMaterialCode, Type.GetType("System.String"))
        dt.Columns.Add(ColumnMaterialName, Type.GetType("System.String"))

        For i As Integer = 0 To dtStockColumns.Rows.Count - 1
            dt.Columns.Add(dtStockColumns.Rows(i)(ColumnDescription), Type.GetType("System.String"))
        Next

        dt.Columns.Add("UnitName")
        For j As Integer = 0 To dtStockData.Rows.Count - 1
            dr = dt.NewRow()

            ' Heading rows follow the same -1 rules as PrepareColumns: the code is left blank, and
            ' the name is prefixed with "Group :" or "Dept :".
            If (dtStockData.Rows(j)("MaterialDeptID") = -1 And dtStockData.Rows(j)("MaterialID") = -1) Then
                'New Material_Grouik_ Dropdown
                'In gp_report_material_grouping_processing
                dr(ColumnMaterialCode) = ""
                dr(ColumnMaterialName) = "Group :" & dtStockData.Rows(j)("MaterialGroupName")


            ElseIf (dtStockData.Rows(j)("MaterialDeptID") <> -1 And dtStockData.Rows(j)("MaterialID") = -1) Then
                'New Material_Grouik_ Dropdown
                'In gp_report_material_grouping_processing
                dr(ColumnMaterialCode) = ""
                dr(ColumnMaterialName) = "Dept :" & dtStockData.Rows(j)("MaterialDeptName")

            Else
                'End 20140929 JIRA POS-544


                dr(ColumnMaterialCode) = dtStockData.Rows(j)("MaterialCode")
                dr(ColumnMaterialName) = dtStockData.Rows(j)("MaterialName")


            End If
            ' The values of the dynamic columns are copied for every row, headings included, by
            ' matching each column definition's ColumnName in the source row.
            For k As Integer = 0 To dtStockColumns.Rows.Count - 1
                dr(dtStockColumns.Rows(k)(ColumnDescription)) = dtStockData.Rows(j).Item(dtStockColumns.Rows(k)("ColumnName"))

            Next
            dr("UnitName") = dtStockData.Rows(j)("UnitName")
            dt.Rows.Add(dr)

        Next
        Return dt

    End Function

    ''' <summary>
    ''' Rebuilds the report from the current filters and the ticked inventory levels, then redraws
    ''' the checkbox list with the same levels ticked. With nothing ticked it does nothing.
    ''' </summary>
    Protected Sub btnSearch_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.ServerClick

        Dim listInvLevel As String = ""
        Dim listInvLevel2 As String = ""
        listInvLevel = Request.Form("chk")
        If listInvLevel <> "" Then
            StockCardData(cbMaterialHasMovement.Checked, ddlSelectGroup.SelectedValue, listInvLevel, RdoDocs_DdlDay.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlYear.SelectedValue, RdoDues_DdlDay.SelectedValue, RdoDues_DdlMonth.SelectedValue, RdoDues_DdlYear.SelectedValue, ddlMaterialGroup.SelectedValue, ddlMaterialDept.SelectedValue, txtMaterialCode.Text, langID)
            ShopInfo("0," + listInvLevel)
        End If
    End Sub

    ''' <summary>
    ''' The export always uses language 2, whatever language the page is displayed in. Nothing
    ''' happens when no inventory level is ticked.
    ''' </summary>
    Protected Sub btnExportExcel_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportExcel.ServerClick

        Dim listInvLevel As String = ""
        Dim listInvLevel2 As String = ""
        listInvLevel = Request.Form("chk")
        If listInvLevel <> "" Then
            ExportData(cbMaterialHasMovement.Checked, ddlSelectGroup.SelectedValue, listInvLevel, RdoDocs_DdlDay.SelectedValue, RdoDocs_DdlMonth.SelectedValue, RdoDocs_DdlYear.SelectedValue, RdoDues_DdlDay.SelectedValue, RdoDues_DdlMonth.SelectedValue, RdoDues_DdlYear.SelectedValue, ddlMaterialGroup.SelectedValue, ddlMaterialDept.SelectedValue, txtMaterialCode.Text, 2)
            ShopInfo("0," + listInvLevel)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the department list so it only offers departments belonging to the newly chosen
    ''' group.
    ''' </summary>
    Protected Sub ddlMaterialGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlMaterialGroup.SelectedIndexChanged
        ListMaterialDept()
    End Sub

    ''' <summary>
    ''' The group and department lists are rebuilt only when the receive setting flag equals 1;
    ''' otherwise, changing the mode keeps the lists that are already loaded.
    ''' </summary>
    Protected Sub ddlSelectGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlSelectGroup.SelectedIndexChanged
        If (ReceiveSetting.PrintDefaultCystalOrPrintOtherCystal = 1) Then
            ListMaterialGroup()
            ListMaterialDept()
        End If
    End Sub

    ''' <summary>
    ''' Initail is -1, and the remaining members take the values 0 to 6 in the order declared.
    ''' </summary>
    Public Enum FocusControl
        Initail = -1
        Code = 0
        Amount = 1
        Price = 2
        Unit = 3
        Discount = 4
        isDiscount = 5
        VAT = 6
    End Enum

End Class
