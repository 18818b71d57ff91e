Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public Lang As String = ""
    End Class

    ' Reads the page texts of Resources\Language02.xml: <Language><Page ID><Type ID><Item ID><Lang ID>text</Lang>.
    Public Class pRoMiSeLanguage

        ' The texts of one page, type and language in their order: all of them when itemID is -1, else the one with that id.
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal typeID As Integer, ByVal itemID As Integer, ByVal langID As Integer, ByVal filePath As String) As List(Of Language_Data)
            Dim ListLangData As New List(Of Language_Data)()
            For Each xItem As XElement In XDocument.Load(filePath).<Language>.<Page>.Where(Function(p) p.@ID = pageID).<Type>.Where(Function(t) t.@ID = typeID).<Item>
                If itemID = -1 Or xItem.@ID = itemID Then
                    ListLangData.Add(New Language_Data With {.Lang = xItem.<Lang>.Where(Function(l) l.@ID = langID).Value})
                End If
            Next
            Return ListLangData
        End Function

    End Class

End Namespace
