''' <summary>
''' Runs two jobs per zip code from the form's fields. Both are refused unless InputIsValid passes,
''' and Zips splits the comma list, trims each part and drops blanks ("78701, ,78702" gives two
''' zips). FindOwners asks Redfin for each zip's region and hands SaveRecords the last underscore
''' piece of the region id ("2_123" gives "123"). FindPeople reads those cached owners back, fetches
''' each People link through Download, then any ProfileLink resolved against it, logging web errors
''' but still writing the row. An expired Hiya token only warns. Each zip's rows, under a header of
''' OwnerRecords property names, go to Output/{state}/{zip}.csv, and the last file written fills
''' Results.
''' </summary>
Public Class MainForm

    Private People As People = New SearchPeopleFree

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Setting.Setings(Me)
    End Sub

    ''' <summary>
    ''' The zip codes need a digit and the state letters only; otherwise a red line names the field
    ''' and no job runs.
    ''' </summary>
    Private Function InputIsValid() As Boolean
        If Not ExcelFile.ContainsNum(ZipCodes.Text) Then
            Logger.WriteLine("Zip codes: enter one or more zip codes, separated by commas.", ConsoleColor.Red)
            Return False
        End If
        If Not ExcelFile.IsAllowed(State.Text) Then
            Logger.WriteLine("State: enter the state's two letters.", ConsoleColor.Red)
            Return False
        End If
        Return True
    End Function

    Private Function Zips() As String()
        Return ZipCodes.Text.Split(",").Select(Function(Z) Z.Trim).Where(Function(Z) Z <> String.Empty).ToArray
    End Function

    Friend Sub FindOwners_Click(sender As Object, e As EventArgs) Handles FindOwners.Click
        If Not InputIsValid() Then Return
        For Each Zip In Zips()
            Dim Region = Redfin.getSuggestions(Zip)
            If Region Is Nothing Then
                Logger.WriteLine($"No region found for {Zip}.", ConsoleColor.Red)
            Else
                Redfin.SaveRecords(Zip, Region.id.Split("_").Last, State.Text)
            End If
        Next
    End Sub

    Friend Sub FindPeople_Click(sender As Object, e As EventArgs) Handles FindPeople.Click
        If Not InputIsValid() Then Return
        If Not Hiya.IsValidToken(HiyaToken.Text.Split(".").ElementAtOrDefault(1)) Then Logger.WriteLine("The Hiya token is missing or expired.", ConsoleColor.Yellow)
        Dim Props = GetType(OwnerRecords).GetProperties
        Dim Csv As String = Nothing
        For Each Zip In Zips()
            Dim Lines As New List(Of String) From {String.Join(",", Props.Select(Function(P) P.Name))}
            For Each Record In ExcelFile.Read($"Cache/Owners/{State.Text}/{Zip}.sqlite3")
                Dim Link = People.GetLink(Record)
                Try
                    People.ParseData(Download(Link), Record, HiyaToken.Text, InstallationId.Text)
                    If Record.ProfileLink IsNot Nothing Then People.ParseWireLessNums(Download(New Uri(New Uri(Link), Record.ProfileLink).ToString), Record)
                Catch ex As Net.WebException
                    Logger.WriteLine($"{Link}: {ex.Message}", ConsoleColor.Red)
                End Try
                Lines.Add(String.Join(",", Props.Select(Function(P) P.GetValue(Record))))
            Next
            Csv = $"Output/{State.Text}/{Zip}.csv"
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Csv))
            IO.File.WriteAllLines(Csv, Lines)
            Logger.WriteLine($"{Lines.Count - 1} records written to {Csv}", ConsoleColor.Green)
        Next
        If Csv IsNot Nothing Then Results.DataSource = ExcelFile.ConvertCSVtoDataTable(Csv)
    End Sub

    Private Function Download(URL As String) As HtmlAgilityPack.HtmlDocument
        Using DL As New Net.WebClient
            DL.Headers.Add(Net.HttpRequestHeader.UserAgent, Driver.RandDevice().User_Agent)
            Dim Doc As New HtmlAgilityPack.HtmlDocument
            Doc.LoadHtml(DL.DownloadString(URL))
            Return Doc
        End Using
    End Function

End Class
