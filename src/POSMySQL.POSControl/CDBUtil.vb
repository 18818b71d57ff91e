Namespace POSMySQL.POSControl

    ' The connection to the database named in web.config, and the queries run on it.
    Public Class CDBUtil

        ''' <summary>
        ''' The connection is already open when it is returned; the caller owns it and must close
        ''' it, as the detail page does in Page_Unload.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("POSConnection").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        ''' <summary>
        ''' ParamArray allows no parameters at all; because the adapter gets an open connection,
        ''' Fill leaves it open for the next query.
        ''' </summary>
        Public Function List(ByVal xSQL As String, ByVal objCnn As MySqlConnection, ByVal ParamArray xParams() As MySqlParameter) As DataTable
            Dim objData As New DataTable()
            Dim objCmd As New MySqlCommand(xSQL, objCnn)
            objCmd.Parameters.AddRange(xParams)
            Using objAdapter As New MySqlDataAdapter(objCmd)
                objAdapter.Fill(objData)
            End Using
            Return objData
        End Function

    End Class

End Namespace
