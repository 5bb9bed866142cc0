' Base class whose overridable members, for building a link and parsing HTML into an OwnerRecords,
' do nothing here.
Imports HtmlAgilityPack
Public Class People

    Overridable Function GetLink(Data As OwnerRecords) As String

    End Function

    Overridable Sub ParseData(doc As HtmlDocument, Data As OwnerRecords, HiyaToken As String, Hiya_Installation_Id As String)

    End Sub

    Overridable Sub ParseWireLessNums(doc As HtmlDocument, Data As OwnerRecords)

    End Sub

End Class
