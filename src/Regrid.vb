Imports System.Net.Http

Module Regrid
    Private serilizer As New System.Web.Script.Serialization.JavaScriptSerializer
    Private Site As String = If(Environment.GetEnvironmentVariable("REGRID_URL"), "https://app.regrid.com")

    Class Suggestion
        Public owner As String
        Public path As String
        Public score As String
        Public headline As String
        Public context As String
    End Class
    ''' <summary>
    ''' Returns the first result that has an owner, headline and context, whose owner has no "inc",
    ''' "llc" or "trust" word, whose path starts with /us/{state}, and whose headline starts with
    ''' the house number and a space. Otherwise returns Nothing.
    ''' </summary>
    Function Suggest(street As String, state As String) As Suggestion
        state = state.ToLower
        street = street.ToLower
        Dim house As String = street.Split(" ").FirstOrDefault

        If house Is Nothing Then
            Return Nothing
        End If


        Using HttpClient As HttpClient = New HttpClient
            Dim query = Uri.EscapeDataString($"{street},{state}")

            Dim url = $"{Site}/search.json?query={query}&autocomplete=1&context=/us&strict=false"

            ' Blocks on the request, and Redfin.SaveRecords calls this from parallel workers.
            Dim Response = HttpClient.GetAsync(url).Result

            Dim Content = Response.Content.ReadAsStringAsync.Result
            Dim Json = serilizer.Deserialize(Of List(Of Suggestion))(Content)

            Dim current As New List(Of Suggestion)
            For Each Result In Json
                If Result.owner IsNot Nothing AndAlso Result.headline IsNot Nothing AndAlso Result.context IsNot Nothing Then
                    Dim OwnerArr = Result.owner.ToLower.Split(" ")
                    Dim hasEnding = OwnerArr.Any(Function(O) O = "inc" OrElse O = "llc" OrElse O = "trust")
                    ' The trailing space keeps house "12" from accepting "123 ...".
                    If Not hasEnding AndAlso Result.path.StartsWith($"/us/{state}") AndAlso Result.headline.StartsWith(house & " ") Then
                        current.Add(Result)
                    End If
                End If
            Next

            Dim FirstSuggestion As Suggestion = current.FirstOrDefault

            Return FirstSuggestion
        End Using

    End Function

End Module
