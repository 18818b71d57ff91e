Namespace POSInventoryPOROModule

    ' A document of the inventory; the stock page only creates one.
    Public Class Document_Data
    End Class

    ' The inventory documents' module, made with the page's connection, staff, inventory and language.
    Public Class POSInventoryPOROModule
        Private objDB As POSMySQL.POSControl.CDBUtil
        Private objCnn As MySqlConnection
        Private staffID As Integer
        Private invID As Integer
        Private langID As Integer

        Public Sub New(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objDB = objDB
            Me.objCnn = objCnn
            Me.staffID = staffID
            Me.invID = invID
            Me.langID = langID
        End Sub
    End Class

End Namespace
