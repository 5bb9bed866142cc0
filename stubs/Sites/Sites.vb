' Stand-in for the three web sites that FinderBot reads (Redfin, Regrid and SearchPeopleFree),
' which can't be reached from here. It answers their five requests on http://127.0.0.1:{port}/
' from sites.json beside it: a list of homes (parcels), each with its owner, facts and residents.
Imports System.Net
Imports System.Web.Script.Serialization

Public Module Program
    Public Class Home
        Public house, street, city, state, zip, region, owner, beds, baths, sqft, value, built, lot, use, ownership, subdivision, owners As String
        Public residents As New List(Of Resident)
    End Class

    Public Class Resident
        Public name, age, address As String
        Public phones, relatives, wireless As New List(Of String)
    End Class

    Private Serializer As New JavaScriptSerializer
    Private Homes As List(Of Home)

    Sub Main(args As String())
        Serve(Start(Integer.Parse(args(0))))
    End Sub

    Public Function Start(port As Integer) As HttpListener
        Homes = Serializer.Deserialize(Of List(Of Home))(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sites.json")))
        Dim Listener As New HttpListener
        Listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        Listener.Start()
        Return Listener
    End Function

    Public Sub Serve(listener As HttpListener)
        While listener.IsListening
            Dim Context = listener.GetContext
            Dim Answer = Respond(Context.Request.Url)
            Context.Response.StatusCode = If(Answer Is Nothing, 404, 200)
            Dim Bytes = Text.Encoding.UTF8.GetBytes(If(Answer, "Not found"))
            Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Context.Response.Close()
        End While
    End Sub

    Private Function Slug(text As String) As String
        Return text.ToLower.Replace(" ", "-")
    End Function

    Private Function Respond(url As Uri) As String
        Dim Query = Web.HttpUtility.ParseQueryString(url.Query)
        Dim Parts = url.AbsolutePath.Trim("/"c).Split("/"c).Select(AddressOf Uri.UnescapeDataString).ToArray
        Select Case Parts(0)
            Case "stingray"
                If url.AbsolutePath.EndsWith("location-autocomplete") Then
                    Dim Rows = Homes.Where(Function(H) H.zip = Query("location") AndAlso H.region <> "").Take(1).Select(Function(H) New With {.id = $"2_{H.region}", .type = "2", .subName = $"{H.city}, {H.state}, USA", .url = $"/zipcode/{H.zip}", .countryCode = "US"})
                    Return "{}&&" & Serializer.Serialize(New With {.payload = New With {.sections = {New With {.name = "Places", .rows = Rows.ToArray}}}})
                End If
                Dim Sold = Homes.Where(Function(H) H.region = Query("region_id")).Select(Function(H) New With {.streetLine = New With {.value = $"{H.house} {H.street}"}, .city = H.city, .state = H.state})
                Return "{}&&" & Serializer.Serialize(New With {.payload = New With {.homes = Sold.ToArray}})
            Case "search.json"
                ' Like a loose search, it answers the parcels of every state whose address starts
                ' with the query's street.
                Dim Street = Query("query").Split(","c).First
                Dim Parcels = Homes.Where(Function(H) $"{H.house} {H.street}".ToLower.StartsWith(Street.ToLower)).Select(Function(H) New With {.owner = H.owner, .path = $"/us/{Slug(H.state)}/{Slug(H.city)}/{H.house}", .score = "1", .headline = $"{H.house} {H.street}", .context = $"{H.city}, {H.state} {H.zip}"})
                Return Serializer.Serialize(Parcels.ToArray)
            Case "address"
                Dim Home = Homes.FirstOrDefault(Function(H) Slug(H.state) = Parts(1) AndAlso Slug(H.city) = Parts(2) AndAlso Slug(H.street) = Parts(3) AndAlso H.house = Parts(4))
                If Home IsNot Nothing Then Return AddressPage(Home)
            Case "find"
                Dim Person = Homes.SelectMany(Function(H) H.residents).FirstOrDefault(Function(R) Slug(R.name) = Parts(1))
                If Person IsNot Nothing Then Return $"<html><body><ul>{String.Concat(Person.wireless.Select(Function(N) $"<li><i class=""fas text-highlight"">Wireless</i> <a href=""#"">{N}</a></li>"))}</ul></body></html>"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The facts are joined by &amp;middot;, and lines end in CRLF, as the page that
    ''' SearchPeopleFree.ParseData reads.
    ''' </summary>
    Private Function AddressPage(home As Home) As String
        Dim Page As New Text.StringBuilder("<html><body>" & vbCrLf)
        Page.Append($"<h2>{home.beds} beds &middot; {home.baths} baths &middot; {home.sqft} sq ft &middot; {home.value} est. value</h2>{vbCrLf}")
        Page.Append($"<div class=""content""><p>This home was built in {home.built} and has a lot size of {home.lot} sq ft. It is a {home.use} home.</p></div>{vbCrLf}")
        Page.Append($"<div class=""mb-3""><b>Ownership</b><div>{home.ownership}</div></div>{vbCrLf}")
        Page.Append($"<div class=""mb-3""><b>Subdivision</b><div>{home.subdivision}</div></div>{vbCrLf}")
        Page.Append($"<div class=""mb-3""><b>Current Owners</b><div>{home.owners}</div></div>{vbCrLf}")
        For Each Person In home.residents
            Page.Append($"<article>{vbCrLf}<div class=""mb-1""><a href=""/find/{Slug(Person.name)}"">View details</a></div>{vbCrLf}")
            Page.Append($"<h2>{Person.name}<span>{home.city}, {home.state}</span></h2>{vbCrLf}")
            Page.Append($"<address><a href=""#"">{If(Person.address, $"{home.house} {home.street}, {home.city}, {home.state} {home.zip}")}</a></address>{vbCrLf}")
            Page.Append($"<h3>Age{vbCrLf}{Person.age}</h3>{vbCrLf}")
            Page.Append($"<i>Phone numbers</i>{vbCrLf}<ul>{String.Join(vbCrLf, Person.phones.Select(Function(N) $"<li>{N}</li>"))}</ul>{vbCrLf}")
            Page.Append($"<i>Relatives, spouse and associates</i>{vbCrLf}<ul>{String.Join(vbCrLf, Person.relatives.Select(Function(N) $"<li>{N}</li>"))}</ul>{vbCrLf}</article>{vbCrLf}")
        Next
        Return Page.Append("</body></html>").ToString
    End Function
End Module
