' The detail window that a material code of the stock card opens: its documents between the dates, in the ticked inventories.
Partial Class Inventory_StockCardDetail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The page object exists only for one request, so these fields, and the connection in
    ''' particular, are never shared between requests.
    ''' </summary>
    Dim objDB As POSMySQL.POSControl.CDBUtil = New POSMySQL.POSControl.CDBUtil()
    Dim objCnn As New MySqlConnection
    Dim xUtilsFunc As POSMySQL.POSControl.UtilityFunction = New POSMySQL.POSControl.UtilityFunction()
    Dim formatObject As POSMySQL.POSControl.FormatClass = New POSMySQL.POSControl.FormatClass()
    ''' <summary>
    ''' 2 is kept when the query string has no numeric LangID, so a link without LangID shows the
    ''' Thai texts.
    ''' </summary>
    Dim langID As Int32 = 2

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Opened once here and closed in Page_Unload; FormatParam and the stock card query both
        ' run on this same open connection.
        objCnn = objDB.EstablishConnection()
        langID = QueryNumber("LangID", langID)
        ' Fills formatObject.DateFormat, which the document dates below are formatted with.
        xUtilsFunc.FormatParam(formatObject, langID, objCnn)

        Dim pPath As String = Request.PhysicalApplicationPath & "\Resources\Language02.xml"
        ' Labels of page 10013 by position: 0 is the title, 1 heads the opening row and 2 the
        ' closing row; the type 2 texts become the header cells in order.
        Dim ListLabel As List(Of pRoMiSeLanguage.Language_Data) = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10013, 1, -1, langID, pPath)
        Dim ListHeader As List(Of pRoMiSeLanguage.Language_Data) = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10013, 2, -1, langID, pPath)
        lbTitle.Text = ListLabel(0).Lang
        ' Both parts come from the query string, so they are encoded before they go into the page.
        lbMaterial.Text = System.Web.HttpUtility.HtmlEncode(Request.QueryString("MaterialCode") & " " & Request.QueryString("MaterialName"))

        Dim dtStockCard As DataTable
        Dim xError As String = ""
        Dim sb As New System.Text.StringBuilder()
        Try
            ' A missing or non-numeric part defaults to 0, and New Date then throws; the Catch
            ' below shows that message.
            Dim dateFrom As Date = New Date(QueryNumber("fromYear", 0), QueryNumber("fromMonth", 0), QueryNumber("fromDay", 0))
            Dim dateTo As Date = New Date(QueryNumber("toYear", 0), QueryNumber("toMonth", 0), QueryNumber("toDay", 0))
            ' groupInvID is passed as it stands; a bad id makes the module return Nothing with
            ' xError set, and the Rows(0) below then throws, which is why the Catch prefers
            ' xError.
            dtStockCard = POSInventoryStockCardModule.StockCardModule.StockCardViewDocument(objDB, objCnn, QueryNumber("MaterialID", 0), Request.QueryString("groupInvID"), dateFrom, dateTo, xError)

            sb.Append("<table class=""adminlist""><thead><tr>")
            For i As Integer = 0 To ListHeader.Count - 1
                sb.Append("<th>" & ListHeader(i).Lang & "</th>")
            Next
            sb.Append("</tr></thead><tbody>")
            ' Row 0 is always the opening row of the module; its Balance equals its AmountIn, and
            ' the five spanned cells line up with the first five headers.
            sb.Append("<tr><td colspan=""5"">" & ListLabel(1).Lang & "</td><td>" & dtStockCard.Rows(0)("Balance") & "</td></tr>")
            ' Starts at 1 so the opening row is not listed again as a document.
            For i As Integer = 1 To dtStockCard.Rows.Count - 1
                sb.Append("<tr><td>" & Format(dtStockCard.Rows(i)("DocumentDate"), formatObject.DateFormat) & "</td>")
                sb.Append("<td>" & System.Web.HttpUtility.HtmlEncode(dtStockCard.Rows(i)("ProductLevelName")) & "</td>")
                sb.Append("<td>" & dtStockCard.Rows(i)("DocumentTypeName") & "</td>")
                sb.Append("<td>" & dtStockCard.Rows(i)("AmountIn") & "</td>")
                sb.Append("<td>" & dtStockCard.Rows(i)("AmountOut") & "</td>")
                sb.Append("<td>" & dtStockCard.Rows(i)("Balance") & "</td></tr>")
            Next
            ' The closing figure is the last row's Balance; with no documents in the period that
            ' row is the opening row, so both totals match.
            sb.Append("<tr><td colspan=""5"">" & ListLabel(2).Lang & "</td><td>" & dtStockCard.Rows(dtStockCard.Rows.Count - 1)("Balance") & "</td></tr>")
            sb.Append("</tbody></table>")
            responseText.InnerHtml = sb.ToString()
        Catch ex As Exception
            responseText.InnerHtml = System.Web.HttpUtility.HtmlEncode(If(xError <> "", xError, ex.Message))
        End Try
    End Sub

    ' A number of the query string, or defaultValue when it holds none.
    Private Function QueryNumber(ByVal name As String, ByVal defaultValue As Integer) As Integer
        ' An absent key gives Nothing, which IsNumeric rejects, so defaultValue is returned rather
        ' than an exception.
        If IsNumeric(Request.QueryString(name)) Then
            Return CInt(Request.QueryString(name))
        End If
        Return defaultValue
    End Function

    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

End Class
