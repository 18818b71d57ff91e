Namespace POSInventoryStockCardModule

    ' The stock card over Materials and the documents (Document, DocDetail, DocumentType) of the ticked inventories.
    Public Class StockCardModule

        ' The columns in display order: the first is the opening stock, the last the closing stock, the others a kind of movement each.
        Public Shared Function StockCardViewColumn(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
            ' ColumnOrder fixes the positions StockcardViewDetail relies on: it treats index 0 as
            ' opening, the last index as closing and the rest as movement columns.
            Return objDB.List("SELECT ColumnName, ColumnGroupName, GroupHeader FROM StockCardColumn ORDER BY ColumnOrder", objCnn)
        End Function

        ' The inventory ids of a list such as "1,3" as parameters @Inv0, @Inv1, ...; returns their names for IN ( ).
        Private Shared Function InventoryParams(ByVal groupOfInvId As String, ByVal xParams As List(Of MySqlParameter)) As String
            ' Example: "1,3" adds @Inv0 = 1 and @Inv1 = 3 to xParams and returns "@Inv0, @Inv1";
            ' an empty string splits to one empty item and CInt throws, which the callers' Try
            ' turns into xError.
            Dim invNames As New List(Of String)()
            For Each invID As String In groupOfInvId.Split(",")
                ' Numbering by the list's count keeps each name unique within one call, so a query
                ' calling this once binds each name once.
                invNames.Add("@Inv" & invNames.Count)
                xParams.Add(New MySqlParameter(invNames(invNames.Count - 1), CInt(invID)))
            Next
            Return String.Join(", ", invNames)
        End Function

        ' One row per material with a column per ColumnName, each group and department led by a row of its own
        ' (MaterialDeptID and MaterialID -1 for a group, MaterialID -1 for a department).
        ' selectGroupType 0 groups by MaterialGroup and MaterialDept, 1 by report_material_grouping.
        ' The page passes unusedFlag, unusedID1 to unusedID4, sessionId and unusedOption as fixed values; the stock card reads none of them.
        Public Shared Function StockcardViewDetail(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal dtStockColumns As DataTable, _
                ByVal selectGroupType As Integer, ByVal unusedFlag As Boolean, ByVal materialHasMovement As Boolean, ByVal groupOfInvId As String, _
                ByVal dateFrom As Date, ByVal dateTo As Date, ByVal materialGroupId As Integer, ByVal materialDeptId As Integer, ByVal materialCode As String, _
                ByVal unusedID1 As Integer, ByVal unusedID2 As Integer, ByVal unusedID3 As Integer, ByVal unusedID4 As Integer, _
                ByVal sessionId As String, ByVal unusedOption As Integer, ByRef xError As String) As DataTable
            ' Each of these holds a SQL expression, not a value; the material group and department
            ' columns are the defaults, and all four are swapped together for report grouping.
            Dim xParams As New List(Of MySqlParameter)()
            Dim groupID As String = "d.MaterialGroupID"
            Dim groupName As String = "g.MaterialGroupName"
            Dim deptID As String = "m.MaterialDeptID"
            Dim deptName As String = "d.MaterialDeptName"
            Dim deptOrder As String = "m.MaterialDeptID"
            Dim xSQL As String = ""

            Try
                ' .Date drops the time part, so the comparisons below work on whole days.
                xParams.Add(New MySqlParameter("@DateFrom", dateFrom.Date))
                xParams.Add(New MySqlParameter("@DateTo", dateTo.Date))
                xSQL = "SELECT m.MaterialID, m.MaterialCode, m.MaterialName, m.UnitName"
                If selectGroupType = 1 Then
                    groupID = "r.groupingid"
                    ' The group name is fixed text chosen only by groupingid: 1 gives the first
                    ' literal, any other id the second.
                    groupName = "IF(r.groupingid = 1, 'วัตถุดิบ', 'เบเกอรี่')"
                    deptID = "r.subgroupingid"
                    deptName = "r.groupingname"
                    deptOrder = "r.ordering"
                End If
                ' The aliases stay the same for both groupings, so the header loop below reads the
                ' same column names either way.
                xSQL &= ", " & deptID & " AS MaterialDeptID, " & deptName & " AS MaterialDeptName, " & groupID & " AS MaterialGroupID, " & groupName & " AS MaterialGroupName"
                For i As Integer = 0 To dtStockColumns.Rows.Count - 1
                    If i = 0 Then
                        ' Opening stock: every movement dated before DateFrom, signed by
                        ' MovementInStock; IFNULL gives 0 for a material with no document lines at
                        ' all.
                        xSQL &= ", IFNULL(SUM(IF(h.DocumentDate < @DateFrom, l.Amount * t.MovementInStock, 0)), 0)"
                    ElseIf i = dtStockColumns.Rows.Count - 1 Then
                        ' Closing stock: every signed movement the join lets through, which the ON
                        ' clause limits to DateTo or earlier. Example: opening 90 and period
                        ' movements +50, -10, -25, -5 give 100.
                        xSQL &= ", IFNULL(SUM(l.Amount * t.MovementInStock), 0)"
                    Else
                        ' Movement columns count only period documents whose type's ColumnName
                        ' matches, adding Amount as stored, without the MovementInStock sign.
                        xSQL &= ", IFNULL(SUM(IF(h.DocumentDate >= @DateFrom AND t.ColumnName = @Column" & i & ", l.Amount, 0)), 0)"
                        ' Parameters are named by index, so a ColumnName never enters the SQL
                        ' text; it appears only as the quoted alias below.
                        xParams.Add(New MySqlParameter("@Column" & i, dtStockColumns.Rows(i)("ColumnName")))
                    End If
                    xSQL &= " AS `" & dtStockColumns.Rows(i)("ColumnName") & "`"
                Next
                xSQL &= " FROM Materials m INNER JOIN MaterialDept d ON d.MaterialDeptID = m.MaterialDeptID INNER JOIN MaterialGroup g ON g.MaterialGroupID = d.MaterialGroupID"
                If selectGroupType = 1 Then
                    xSQL &= " INNER JOIN report_material_grouping r ON r.MaterialDeptID = m.MaterialDeptID"
                End If
                ' LEFT JOIN keeps materials that have no lines, with zero sums; the date and
                ' inventory limits sit in ON rather than WHERE, because in WHERE they would drop
                ' those materials.
                xSQL &= " LEFT JOIN (DocDetail l INNER JOIN Document h ON h.DocumentID = l.DocumentID INNER JOIN DocumentType t ON t.DocumentTypeID = h.DocumentTypeID)" & _
                        " ON l.MaterialID = m.MaterialID AND h.DocumentDate <= @DateTo AND h.ProductLevelID IN (" & InventoryParams(groupOfInvId, xParams) & ")" & _
                        " WHERE 1 = 1"
                ' -1 means no filter; the value is compared with the same expression the rows are
                ' grouped by, so with report grouping it is a grouping id.
                If materialGroupId > -1 Then
                    xSQL &= " AND " & groupID & " = @MaterialGroupID"
                    xParams.Add(New MySqlParameter("@MaterialGroupID", materialGroupId))
                End If
                If materialDeptId > -1 Then
                    xSQL &= " AND " & deptID & " = @MaterialDeptID"
                    xParams.Add(New MySqlParameter("@MaterialDeptID", materialDeptId))
                End If
                If materialCode <> "" Then
                    ' Prefix match: "M00" finds M001 and M002; the code is a parameter, so % or _
                    ' typed in it still act as wildcards.
                    xSQL &= " AND m.MaterialCode LIKE CONCAT(@MaterialCode, '%')"
                    xParams.Add(New MySqlParameter("@MaterialCode", materialCode))
                End If
                ' Grouping by deptID as well as material keeps a separate row for each department
                ' value the joins give a material.
                xSQL &= " GROUP BY m.MaterialID, " & deptID
                If materialHasMovement Then
                    ' Joined lines dated from DateFrom on (DateTo is already set in ON); a
                    ' material with no lines has a NULL date, counts nothing and is dropped.
                    xSQL &= " HAVING COUNT(IF(h.DocumentDate >= @DateFrom, 1, NULL)) > 0"
                End If
                ' Group first, then department, so each group and department comes as one unbroken
                ' run, which the header loop needs.
                xSQL &= " ORDER BY " & groupID & ", " & deptOrder & ", " & deptID & ", m.MaterialCode"

                Dim dtMaterial As DataTable = objDB.List(xSQL, objCnn, xParams.ToArray())
                ' Clone copies only the columns, so heading rows and materials can be added in the
                ' output order.
                Dim dtStockData As DataTable = dtMaterial.Clone()
                Dim drHead As DataRow
                Dim newGroup As Boolean
                For i As Integer = 0 To dtMaterial.Rows.Count - 1
                    ' OrElse stops at i = 0, so Rows(i - 1) is never read for the first row.
                    newGroup = i = 0 OrElse dtMaterial.Rows(i)("MaterialGroupID") <> dtMaterial.Rows(i - 1)("MaterialGroupID")
                    If newGroup Then
                        ' A group heading has MaterialID and MaterialDeptID -1 and only its name
                        ' set; its amount columns stay DBNull.
                        drHead = dtStockData.NewRow()
                        drHead("MaterialID") = -1
                        drHead("MaterialDeptID") = -1
                        drHead("MaterialGroupName") = dtMaterial.Rows(i)("MaterialGroupName")
                        drHead("UnitName") = ""
                        dtStockData.Rows.Add(drHead)
                    End If
                    ' A new group always opens a department heading too, even when the department
                    ' id equals the previous row's. Example: M001 and M002 (group 1, dept 1), V001
                    ' (group 1, dept 2), D001 (group 2, dept 3) give G1, D1, M001, M002, D2, V001,
                    ' G2, D3, D001.
                    If newGroup OrElse dtMaterial.Rows(i)("MaterialDeptID") <> dtMaterial.Rows(i - 1)("MaterialDeptID") Then
                        drHead = dtStockData.NewRow()
                        drHead("MaterialID") = -1
                        drHead("MaterialDeptID") = dtMaterial.Rows(i)("MaterialDeptID")
                        drHead("MaterialDeptName") = dtMaterial.Rows(i)("MaterialDeptName")
                        drHead("UnitName") = ""
                        dtStockData.Rows.Add(drHead)
                    End If
                    ' ImportRow copies the material's values into the cloned table.
                    dtStockData.ImportRow(dtMaterial.Rows(i))
                Next
                Return dtStockData
            Catch ex As Exception
                ' Any failure, including a bad inventory list, returns Nothing with the message in
                ' xError, so callers must check before reading rows.
                xError = ex.Message
                Return Nothing
            End Try
        End Function

        ' One material's rows for the detail window: first the opening stock (as its AmountIn), then each document line in the ticked
        ' inventories from dateFrom to dateTo in date order; Balance is the stock after each row, the last one's the closing stock.
        Public Shared Function StockCardViewDocument(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal materialId As Integer, ByVal groupOfInvId As String, _
                ByVal dateFrom As Date, ByVal dateTo As Date, ByRef xError As String) As DataTable
            Dim xParams As New List(Of MySqlParameter)()
            Dim xFrom As String = ""
            Dim balance As Decimal = 0

            Try
                xParams.Add(New MySqlParameter("@MaterialID", materialId))
                xParams.Add(New MySqlParameter("@DateFrom", dateFrom.Date))
                xParams.Add(New MySqlParameter("@DateTo", dateTo.Date))
                ' Both halves of the UNION use this text, and InventoryParams is called once, so
                ' both read the same material and inventories with one set of @Inv parameters.
                xFrom = " FROM DocDetail l INNER JOIN Document h ON h.DocumentID = l.DocumentID INNER JOIN DocumentType t ON t.DocumentTypeID = h.DocumentTypeID" & _
                        " INNER JOIN ProductLevel p ON p.ProductLevelID = h.ProductLevelID WHERE l.MaterialID = @MaterialID AND h.ProductLevelID IN (" & InventoryParams(groupOfInvId, xParams) & ")"
                ' The first SELECT aggregates without GROUP BY, so it always gives exactly one
                ' row, 0 when there are no lines; its NULL date sorts before any date in ascending
                ' order, keeping it first.
                Dim dtStockCard As DataTable = objDB.List("SELECT NULL AS DocumentDate, 0 AS DocumentID, 0 AS DocDetailID, '' AS ProductLevelName, '' AS DocumentTypeName," & _
                        " IFNULL(SUM(l.Amount * t.MovementInStock), 0) AS AmountIn, 0 AS AmountOut" & xFrom & " AND h.DocumentDate < @DateFrom" & _
                        " UNION ALL SELECT h.DocumentDate, h.DocumentID, l.DocDetailID, p.ProductLevelName, t.DocumentTypeName, GREATEST(l.Amount * t.MovementInStock, 0), GREATEST(-l.Amount * t.MovementInStock, 0)" & _
                        xFrom & " AND h.DocumentDate BETWEEN @DateFrom AND @DateTo ORDER BY DocumentDate, DocumentID, DocDetailID", objCnn, xParams.ToArray())
                ' Balance is not in the SQL; it is added after the fill and computed in the sorted
                ' order.
                dtStockCard.Columns.Add("Balance", GetType(Decimal))
                For i As Integer = 0 To dtStockCard.Rows.Count - 1
                    ' Running total: opening 90, then +50 gives 140, -10 gives 130, -5 gives 125
                    ' and -25 gives 100; a negative opening stock shows as a negative AmountIn and
                    ' still adds up.
                    balance += dtStockCard.Rows(i)("AmountIn") - dtStockCard.Rows(i)("AmountOut")
                    dtStockCard.Rows(i)("Balance") = balance
                Next
                Return dtStockCard
            Catch ex As Exception
                xError = ex.Message
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
