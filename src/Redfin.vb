' Finds homes in a Redfin region and caches their owners per zip code. getSuggestions queries the
' location autocomplete endpoint and returns the first "Places" row whose id lacks "null".
' SaveRecords fetches the region's homes from the gis endpoint and keeps the JSON in a per-zip
' temp file. For each home not yet cached, it asks Regrid.Suggest for an owner and inserts hits
' into Cache/Owners/{State}/{zip}.sqlite3, the layout ExcelFile.Read expects. Both responses have
' a leading "{}&&" stripped before deserializing.
Imports System.Web

Module Redfin
    Private StartChunk As String = "{}&&"
    ''' <summary>
    ''' When the REDFIN_URL environment variable is set, it replaces the default host.
    ''' </summary>
    Private Site As String = If(Environment.GetEnvironmentVariable("REDFIN_URL"), "https://www.redfin.com")

    Class getSuggestion
        Public payload As payload
    End Class
    Class payload
        Public sections As List(Of section)
    End Class
    Class section
        Public name As String
        Public rows As List(Of Row)
    End Class
    Class Row
        Public id As String
        Public type As String

        Public subName As String
        Public url As String
        Public countryCode As String
    End Class

    Function getSuggestions(Search As String) As Row
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Using DL As New Net.WebClient
            Dim URL As String = $"{Site}/stingray/do/location-autocomplete?location={Search}&v=2"
            Dim Json As String = DL.DownloadString(URL)
            If Json.StartsWith(StartChunk) Then Json = Json.Substring(StartChunk.Length, Json.Length - StartChunk.Length)

            Dim Serilizer As New Script.Serialization.JavaScriptSerializer
            Dim Suggestions = Serilizer.Deserialize(Of getSuggestion)(Json)
            Dim SelectItem = Suggestions.payload.sections.Where(Function(S) S.name = "Places").FirstOrDefault
            If SelectItem IsNot Nothing Then
                ' Rows whose id contains "null" are skipped; the function returns Nothing when
                ' there is no "Places" section or no such row.
                Dim FirstItem = SelectItem.rows.Where(Function(R) Not R.id.Contains("null")).FirstOrDefault
                If FirstItem IsNot Nothing Then Return FirstItem
            End If
        End Using
        Return Nothing

    End Function


    Sub SaveRecords(zipcode As String, region_id As String, State As String)

        Dim params As New Dictionary(Of String, String)()
        params.Add("al", "1")
        params.Add("num_homes", "100000")
        params.Add("ord", "redfin-recommended-asc")
        params.Add("region_id", region_id)
        params.Add("region_type", "2")
        params.Add("sold_within_days", "1825")
        params.Add("start", "0")
        params.Add("status", "9")
        params.Add("uipt", "1")
        params.Add("v", "8")

        Dim Prefix = $"{Site}/stingray/api/gis?"

        Dim stringified = New Text.StringBuilder(Prefix)

        For Each parameter In params
            stringified.Append([Uri].EscapeDataString(parameter.Key) & "=" + [Uri].EscapeDataString(parameter.Value) & "&")
        Next

        Dim URL As String = stringified.ToString.TrimEnd("&")
        Dim Directory = $"Cache/Owners/{State}"
        IO.Directory.CreateDirectory(Directory)
        ' Forward slashes give the SQLite data source the same form that Read builds.
        Dim CachePath As String = IO.Path.GetFullPath(IO.Path.Combine(Directory, $"{zipcode}.sqlite3")).Replace("\", "/")
        Dim JsonFolder = $"C:\Users\{Environment.UserName}\AppData\Local\Temp"
        IO.Directory.CreateDirectory(JsonFolder)
        Dim JsonPath As String = IO.Path.Combine(JsonFolder, $"{zipcode}.json")
        Dim Builder As New FreeSql.FreeSqlBuilder
        Builder.UseConnectionString(FreeSql.DataType.Sqlite, $"Data Source={CachePath}")
        Builder.UseAutoSyncStructure(True)
        Dim SQLConnection = Builder.Build
        SQLConnection.CodeFirst.SyncStructure(GetType(Cache.OwnerCach))
        Dim Caches = SQLConnection.Select(Of Cache.OwnerCach)().ToList
        Dim Json As String
        ' The JSON is downloaded only when no file for this zip exists yet, so an older file is
        ' reused as it is; deleting it forces a fresh fetch.
        If Not IO.File.Exists(JsonPath) Then
            Using DL As New Net.WebClient
                Json = DL.DownloadString(URL)
                If Json.StartsWith(StartChunk) Then Json = Json.Substring(StartChunk.Length, Json.Length - StartChunk.Length)
                IO.File.WriteAllText(JsonPath, Json)
            End Using
        End If

        Json = IO.File.ReadAllText(JsonPath)
        ' MaxJsonLength is raised to Integer.MaxValue because a region's list of homes can exceed
        ' the serializer's default limit.
        Dim Serilizer As New Script.Serialization.JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
        Dim Homes = Serilizer.Deserialize(Of SaveRecord)(Json).payload.homes.Where(Function(H) Not String.IsNullOrEmpty(H.streetLine.value) AndAlso Not String.IsNullOrEmpty(H.city) AndAlso Not String.IsNullOrEmpty(H.state)).ToArray
        Logger.WriteLine($"{Homes.Length} records fetched...", ConsoleColor.Cyan)
        If Homes.Count > 0 Then
            Dim I As Integer = 0
            Dim MaxRecord As Integer = Homes.Length
            Parallel.ForEach(Homes, Sub(Home)
                                        Dim rawStreet As String = Home.streetLine.value
                                        Dim rawHouse = rawStreet.Split(" ").First
                                        ' For "123 Main St", house is "123" and street is "Main
                                        ' St"; a one-word line such as "Main" keeps the whole text
                                        ' as both.
                                        Dim street As String = If(rawStreet.StartsWith(rawHouse & " "), rawStreet.Substring(rawHouse.Length + 1), rawStreet)


                                        ' Caches is read once before the loop, so only addresses
                                        ' stored before this call are skipped.
                                        If Not Caches.Any(Function(R) R.street = street AndAlso R.house = rawHouse) Then
                                            Dim Result As Regrid.Suggestion = Regrid.Suggest(Home.streetLine.value, Home.state)
                                            If Result IsNot Nothing Then

                                                Dim NewRecord As New Cache.OwnerCach
                                                NewRecord.house = rawHouse
                                                NewRecord.street = street

                                                ' City is the lowercased text before the first comma
                                                ' of Regrid's context.
                                                NewRecord.city = Result.context.Split(",").First.ToLower
                                                NewRecord.owner = Result.owner
                                                SQLConnection.Insert(Of Cache.OwnerCach)(NewRecord).ExecuteAffrows()
                                            End If
                                        End If
                                        ' Interlocked.Increment gives each parallel iteration its
                                        ' own count, and subtracting 1 makes Done start at 0, so
                                        ' progress prints on the first home and every 100th after.
                                        Dim Done = Threading.Interlocked.Increment(I) - 1
                                        ' With 250 homes this prints 250, 150 and 50 left.
                                        If Done Mod 100 = 0 Then Logger.WriteLine($"{MaxRecord - Done} Left...", ConsoleColor.Cyan)
                                    End Sub)
            Logger.WriteLine("Completed", ConsoleColor.Green)
        End If
        ' Disposed only after Parallel.ForEach returns, once every iteration has finished its
        ' insert.
        SQLConnection.Dispose()

    End Sub

    ''' <summary>
    ''' Shapes for the gis response; only payload.homes, with each home's street line, city and
    ''' state, are read.
    ''' </summary>
    Class commonVal
        Public value As String
    End Class

    Class home
        Public streetLine As commonVal
        Public city As String
        Public state As String
    End Class

    Class payload2
        Public homes As List(Of home)
    End Class

    Class SaveRecord
        Public payload As payload2
    End Class


End Module
