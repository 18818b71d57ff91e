Namespace POSInventoryPOROModule

    ' A document of the inventory; the stock page only creates one.
    Public Class Document_Data
    End Class

    ' The inventory documents' module, made with the page's connection, staff, inventory and language; the stock page calls nothing on it.
    Public Class POSInventoryPOROModule
        Public Sub New(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
        End Sub
    End Class

End Namespace
