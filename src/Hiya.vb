' Checks whether a JWT-style token has more than ten minutes left before its exp time, and cleans
' lists of phone numbers. IsValidToken and Filter share no state, and Btoa encodes Latin-1 text as
' base64 with the padding removed.
Imports System.Net.Http
Public Module Hiya
    Private Function Btoa(input As String) As String
        Dim bytes As Byte() = System.Text.Encoding.GetEncoding("iso-8859-1").GetBytes(input)
        Return Convert.ToBase64String(bytes).Replace("=", "")
    End Function

    Public Class Token
        Public accessToken As String
        Public expiresInSeconds As Integer
    End Class
    Public Class JwtToken
        Public exp As Long
        Public iat As Long
    End Class
    Public Function IsValidToken(JWT As String) As Boolean
        Try
            ' Maps base64url characters and spaces back to standard base64, then pads with "="
            ' until the length is a multiple of four, so 22 characters gain two.
            JWT = JWT.Replace(" ", "+")
            JWT = JWT.Replace("-", "+").Replace("_", "/")
            While JWT.Length Mod 4 <> 0
                JWT += "="
            End While
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer
            Dim Payload As JwtToken = serializer.Deserialize(Of JwtToken)(System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(JWT)))
            Dim dateTime As System.DateTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
            Dim ExpireDate As DateTime = dateTime.AddSeconds(CDbl(Payload.exp))
            ' Returns True only when exp is more than ten minutes past the current UTC time; any
            ' decode or parse failure returns False.
            Return Date.UtcNow.AddMinutes(10) < ExpireDate
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Class PhoneInfo
        Public displayName As String
    End Class

    Public Function Filter(FullName As String, Phones As String(), HiyaToken As String, InstallationId As String) As String()
        Dim Numbers As New List(Of String)
        ' Element 0 is an empty placeholder, and numbers that strip down to empty are filtered out
        ' against it, so the result always begins with one empty entry.
        Numbers.Add(String.Empty)
        Phones = Phones.Select(Function(P) P.Replace("-", "").Replace("(", "").Replace(")", "").Replace(" ", "")).ToArray
        For Each P In Phones
            Exit For
        Next
        Numbers.AddRange(Phones.Where(Function(P) P <> Numbers(0)).ToArray)
        Return Numbers.ToArray
    End Function

End Module
