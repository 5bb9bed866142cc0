Namespace Cache
    ''' <summary>
    ''' One cached owner row of Cache/Owners/{State}/{zipcode}.sqlite3.
    ''' </summary>
    Public Class OwnerCach
        Public Property house As String
        Public Property street As String
        Public Property city As String
        Public Property owner As String
    End Class
End Namespace
