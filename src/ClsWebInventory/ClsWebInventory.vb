Namespace ClsWebInventory

    ''' <summary>
    ''' One inventory as ListInventory reads it from ProductLevel: its id and name, copied from a
    ''' single row of the join.
    ''' </summary>
    Public Class Shop_Data
        Public ProductLevelID As Integer
        Public ProductLevelName As String = ""
    End Class

    Public Class Staff_Data
        Public StaffFirstName As String = ""
        Public StaffLastName As String = ""
    End Class

    Public Class PropertyValue_Data
        ''' <summary>
        ''' GetPropertyValue fills this from the PropertyValue text of ProgramProperty; the text
        ''' becomes an Integer by implicit conversion, so a value that is not a number throws there.
        ''' </summary>
        Public PrintDefaultCystalOrPrintOtherCystal As Integer
    End Class

    ''' <summary>
    ''' Value is the number that a drop-down posts back; Text is only what the list shows, for
    ''' example Value 2 with Text 2 + 543 for a Thai year.
    ''' </summary>
    Public Class DropDownListDate_Data
        Public Text As String = ""
        Public Value As Integer
    End Class

    Public Class Shops

        ' The inventories that a staff role may view (StaffRoleInventory), in id order, narrowed by xCondition.
        Private Shared Function ListInventory(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByVal xCondition As String, Optional ByVal invID As Integer = 0) As List(Of Shop_Data)
            Dim listShop As New List(Of Shop_Data)()
            ' xCondition goes between the role filter and ORDER BY, so it must start with " AND";
            ' @InvID is bound on every call, 0 when the caller passes none, so a condition may use
            ' it and one that does not simply leaves it unread.
            Dim objData As DataTable = objDB.List("SELECT p.ProductLevelID, p.ProductLevelName FROM ProductLevel p INNER JOIN StaffRoleInventory a ON a.ProductLevelID = p.ProductLevelID" & _
                                                  " WHERE a.StaffRoleID = @StaffRoleID" & xCondition & " ORDER BY p.ProductLevelID", objCnn, _
                                                  New MySqlParameter("@StaffRoleID", staffRoleID), New MySqlParameter("@InvID", invID))
            For i As Integer = 0 To objData.Rows.Count - 1
                ' Both fields take the row's objects by implicit conversion; a row whose
                ' ProductLevelName is DBNull would throw here rather than give an empty name.
                listShop.Add(New Shop_Data With {.ProductLevelID = objData.Rows(i)("ProductLevelID"), .ProductLevelName = objData.Rows(i)("ProductLevelName")})
            Next
            Return listShop
        End Function

        Public Shared Function GetInventoryViewForStock(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' Every inventory of the role, with no extra condition.
            Return ListInventory(objDB, objCnn, staffRoleID, "")
        End Function

        Public Shared Function GetInventoryView(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal invID As Integer, ByVal staffRoleID As Integer) As List(Of Shop_Data)
            ' At most the one inventory invID, and only when the role is linked to it; otherwise
            ' the list comes back empty.
            Return ListInventory(objDB, objCnn, staffRoleID, " AND p.ProductLevelID = @InvID", invID)
        End Function

        Public Shared Sub InventoryDefault(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef listShops As List(Of Shop_Data), ByRef xMessage As String)
            ' AddRange keeps what the caller's list already held, so the count below includes
            ' those entries; xMessage is written only when the list is still empty, and is
            ' otherwise left as the caller passed it.
            listShops.AddRange(ListInventory(objDB, objCnn, staffRoleID, " AND a.IsDefault = 1"))
            If listShops.Count = 0 Then
                xMessage = "Staff role " & staffRoleID & " has no default inventory"
            End If
        End Sub

        Public Shared Function GetPropertyValue(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection) As PropertyValue_Data
            ' Only the first row is read; when ProgramProperty has no such row, Rows(0) throws
            ' instead of returning a default.
            Dim objData As DataTable = objDB.List("SELECT PropertyValue FROM ProgramProperty WHERE PropertyName = 'PrintDefaultCystalOrPrintOtherCystal'", objCnn)
            Return New PropertyValue_Data With {.PrintDefaultCystalOrPrintOtherCystal = objData.Rows(0)("PropertyValue")}
        End Function

        ' The values of the date drop-downs: the plain number, with its text in the language (1 English, 2 Thai).
        Public Class DropDownListDate

            ' count years ending with this one; Thai years are in the Buddhist era.
            Public Shared Function Year(ByVal langID As Integer, ByVal count As Integer) As List(Of DropDownListDate_Data)
                Dim listYear As New List(Of DropDownListDate_Data)()
                ' Ascending, ending at the current year: count 3 gives Now.Year - 2, Now.Year - 1,
                ' Now.Year, and a count of 0 or less gives an empty list.
                For i As Integer = Now.Year - count + 1 To Now.Year
                    listYear.Add(New DropDownListDate_Data With {.Value = i, .Text = If(langID = 2, i + 543, i)})
                Next
                Return listYear
            End Function

            Public Shared Function Month(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim listMonth As New List(Of DropDownListDate_Data)()
                ' Mono's th-TH culture has no month names
                Dim thaiMonths() As String = {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฎาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}
                For i As Integer = 1 To 12
                    ' Every langID other than 2 gets the invariant culture's English month name,
                    ' so an unknown language falls back to English rather than failing.
                    listMonth.Add(New DropDownListDate_Data With {.Value = i, .Text = If(langID = 2, thaiMonths(i - 1), Globalization.CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(i))})
                Next
                Return listMonth
            End Function

            Public Shared Function Day(ByVal langID As Integer) As List(Of DropDownListDate_Data)
                Dim listDay As New List(Of DropDownListDate_Data)()
                ' Always 1 to 31 whatever the month, so a pick such as day 31 of month 2 can still
                ' be posted; the date is checked only where it is built, as New Date in the detail
                ' page, which throws on it.
                For i As Integer = 1 To 31
                    listDay.Add(New DropDownListDate_Data With {.Value = i, .Text = i})
                Next
                Return listDay
            End Function

        End Class

    End Class

    Public Class Staffs

        Public Shared Function StaffInfo(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByRef staff As Staff_Data, ByRef xMessage As String) As Boolean
            ' The id is a parameter; a StaffID matching no row is handled below rather than by an
            ' exception.
            Dim objData As DataTable = objDB.List("SELECT StaffFirstName, StaffLastName FROM Staffs WHERE StaffID = @StaffID", objCnn, New MySqlParameter("@StaffID", staffID))
            If objData.Rows.Count = 0 Then
                ' On failure staff is left as the caller passed it and only xMessage is set.
                xMessage = "No staff with id " & staffID
                Return False
            End If
            ' staff is replaced by a new object, not filled in place, so a Nothing passed in is
            ' fine.
            staff = New Staff_Data With {.StaffFirstName = objData.Rows(0)("StaffFirstName"), .StaffLastName = objData.Rows(0)("StaffLastName")}
            Return True
        End Function

    End Class

End Namespace
