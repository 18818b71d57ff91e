Namespace POSMySQL.POSControl

    ' The number and date formats of a language, as FormatParam reads them from ProgramProperty.
    Public Class FormatClass
        Public DateFormat As String = ""
        Public NumberFormat As String = ""
    End Class

    Public Class UtilityFunction

        ' Rows of LangID 0 hold for every language.
        Public Sub FormatParam(ByVal formatObject As FormatClass, ByVal langID As Integer, ByVal objCnn As MySqlConnection)
            ' ORDER BY LangID reads the shared LangID 0 values first, so a row for the language
            ' itself, read later, overwrites them. Example: with langID 1, a DateFormat at LangID
            ' 1 replaces the one at LangID 0.
            Dim objData As DataTable = New CDBUtil().List("SELECT PropertyName, PropertyValue FROM ProgramProperty WHERE PropertyName IN ('DateFormat', 'NumberFormat') AND LangID IN (0, @LangID) ORDER BY LangID", _
                                                          objCnn, New MySqlParameter("@LangID", langID))
            For i As Integer = 0 To objData.Rows.Count - 1
                ' The IN list selects only two names, so every row that is not DateFormat is
                ' NumberFormat.
                If objData.Rows(i)("PropertyName") = "DateFormat" Then
                    formatObject.DateFormat = objData.Rows(i)("PropertyValue")
                Else
                    formatObject.NumberFormat = objData.Rows(i)("PropertyValue")
                End If
            Next
        End Sub

    End Class

End Namespace
