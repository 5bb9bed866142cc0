' Builds a people-search address URL for an owner record and reads parsed pages from it into that
' record. GetLink forms the URL from the record's address, state and city. ParseData fills
' property facts, picks the listed occupant whose name best matches the record's owner through
' NameMatcher, and reads that person's age, phone numbers and relatives. Phone numbers pass
' through Hiya.Filter with the given token and installation id, and the profile link is stored
' only when more than one number remains. ParseWireLessNums reads a separate document for up to
' five wireless numbers.
Imports System.Net

Public Class SearchPeopleFree

    Inherits People

    ''' <summary>
    ''' The SEARCHPEOPLEFREE_URL environment variable wins when it is set, and the public site is
    ''' used otherwise; being Shared, it is read once per process.
    ''' </summary>
    Private Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SEARCHPEOPLEFREE_URL"), "https://www.searchpeoplefree.com")

    Public Sub New()
    End Sub

    Public Overrides Function GetLink(Data As OwnerRecords) As String

        ' Single-character parts such as a lone "N" are dropped, except the house number. For
        ' "123 Main St" the first part "123" is the house number and "Main", "St" form the street.
        Dim A As List(Of String) = Data.address.Split(" ").Where(Function(Part, Index) Index = 0 OrElse Part.Length > 1).ToList


        ' An empty address splits to a single empty part, so the house number and the street are
        ' both empty.
        Dim Num As String = A.First
        ' Remove deletes the first equal item, which is the house number at index 0, so a later
        ' identical part stays in the street.
        A.Remove(Num)

        ' The URL is lowercased and spaces become hyphens, so "123 Main St" in Austin becomes
        ' .../{state}/austin/main-st/123. The street is URL-encoded, so "#2" stays in the path.
        Dim URL As String = $"{Site}/address/{Data.mail_state2}/{Data.scity}/{Uri.EscapeDataString(String.Join("-", A))}/{Num}".ToLower.Replace(" ", "-")
        Return URL
    End Function

    Public Overrides Sub ParseData(doc As HtmlAgilityPack.HtmlDocument, Data As OwnerRecords, HiyaToken As String, Hiya_Installation_Id As String)

        ' Only h2 headings that mention both "bed" and "bath" count as the property summary, and
        ' the first such heading is used.
        Dim Cards = doc.DocumentNode.Descendants("h2").Where(Function(h) h.InnerText.Contains("bed") AndAlso h.InnerText.Contains("bath"))

        ' Each &middot; separator becomes a line break, so "3 bed &middot; 2 bath &middot; 1,500
        ' sq ft" yields one fact per line.
        Dim Bod_Bath_Sqft As String = Cards.Select(Function(Txt) Txt.InnerText.Replace(vbLf, String.Empty).Replace("&middot;", vbCrLf).Trim.ToLower).FirstOrDefault

        If Bod_Bath_Sqft IsNot Nothing Then

            ' Line breaks are normalized so that splitting on vbCr gives one fact per line. Each
            ' value is the first word of its trimmed line.
            For Each Lines As String In Bod_Bath_Sqft.Replace(vbCr, vbCrLf).Replace(vbLf, String.Empty).Replace(vbCrLf & vbCrLf, vbCrLf).Split(vbCr).Select(Function(Line) Line.Trim)
                If Lines.Contains("bed") Then Data.Bedrooms = Lines.Split(" ").First
                If Lines.Contains("bath") Then Data.Bathrooms = Lines.Split(" ").First
                ' A thousands comma becomes a dot, so "1,500 sq ft" is stored as "1.500".
                If Lines.Contains("sq ft") Then Data.Square_Feet = Lines.Split(" ").First.Replace(",", ".")
                ' The dollar sign stays, so "$250,000" is stored as "$250.000".
                If Lines.Contains("$") Then Data.Estimated_Value = Lines.Split(" ").First.Replace(",", ".")
            Next
        End If

        Dim Content = doc.DocumentNode.SelectSingleNode("//div[@class='content']")
        If Content IsNot Nothing Then
            Dim Paragraph = Content.SelectSingleNode(".//p")
            If Paragraph IsNot Nothing Then
                ' The lookbehind takes the four digits right after "built in", so "built in 1985"
                ' stores "1985".
                If Text.RegularExpressions.Regex.Match(Paragraph.InnerText, "(?<=built in )[0-9]{4}").Success Then Data.Year_Built = Text.RegularExpressions.Regex.Match(Paragraph.InnerText, "(?<=built in )[0-9]{4}").Value
                ' The text between "size of" and "sq ft" loses its spaces and has commas turned to
                ' dots, so "size of 6,000 sq ft" gives "6.000".
                If Text.RegularExpressions.Regex.Match(Paragraph.InnerText, "size of(.*?)sq ft").Success Then Data.Lot_Square_Feet = Text.RegularExpressions.Regex.Match(Paragraph.InnerText, "size of(.*?)sq ft").Groups(1).Value.Replace(",", ".").Replace(" ", String.Empty)
                ' The lazy group stops at the first " home", so "is a single family home" stores
                ' "single family".
                If Text.RegularExpressions.Regex.Match(Paragraph.InnerText, "is a (.*?) home").Success Then Data.Land_Use = Text.RegularExpressions.Regex.Match(Paragraph.InnerText, "is a (.*?) home").Groups(1).Value
            End If
        End If


        ' Only divs whose class is exactly "mb-3" after whitespace is collapsed are read as
        ' sections; the bold text is the key and the first nested div holds the value.
        Dim Sections = doc.DocumentNode.SelectNodes("//*[normalize-space(@class) = 'mb-3' and name() = 'div']")
        If Sections IsNot Nothing Then
            For Each n In Sections

                Dim B = n.SelectSingleNode(".//b")
                If B IsNot Nothing Then
                    Dim Key As String = B.InnerText.ToLower.Trim()
                    Dim Value As String = n.SelectSingleNode(".//div").InnerText
                    If Key = "ownership" Then Data.Ownership_Type = Value
                    ' The subdivision is HTML-decoded and its commas become spaces, so the stored
                    ' value holds no commas.
                    If Key = "subdivision" Then Data.Subdivision = WebUtility.HtmlDecode(Value).Replace(",", " ")
                    If Key = "current owners" Then Data.Occupancy_Type = Value
                End If
            Next
        End If

        ' Only the phone step for the chosen owner sets this flag, and it decides whether the
        ' profile link is stored.
        Dim Verify As Boolean = False

        Dim Possible_Owners = doc.DocumentNode.SelectNodes("//article")
        If Possible_Owners IsNot Nothing AndAlso Possible_Owners.Count > 0 Then
            Dim PossibleOwnersNodes As New List(Of HtmlAgilityPack.HtmlNode)
            For Each Occupant In Possible_Owners
                Dim Address = Occupant.SelectSingleNode(".//address/a").InnerText.Trim
                ' The trailing space stops house number "12" from matching an address such as "123
                ' Main St".
                Dim House As String = (Data.address.Split(" ").First & " ")

                Dim Heading = Occupant.SelectSingleNode(".//h2").InnerText.Replace(vbCrLf, String.Empty)
                ' An article is kept only when its heading ends with the record's state in upper
                ' case and its address starts with the same house number.
                Dim VerifyOwner As Boolean = Heading.EndsWith(Data.mail_state2.ToUpper)
                VerifyOwner = VerifyOwner AndAlso Address.StartsWith(House)
                If VerifyOwner Then PossibleOwnersNodes.Add(Occupant)
            Next

            ' Names are listed in the same order as PossibleOwnersNodes, so the index NameMatcher
            ' returns picks both the name and its article.
            Dim PossibleOnwerNames = PossibleOwnersNodes.Select(Function(A) A.SelectSingleNode(".//h2").FirstChild.InnerText.Replace(vbCrLf, String.Empty)).ToArray

            Dim BestOwner As Integer = NameMatcher.GetBestMatch(Data.owner, PossibleOnwerNames)

            ' A negative index leaves all owner fields unchanged.
            If BestOwner > -1 Then
                Dim OwnerName As String = PossibleOnwerNames(BestOwner)
                ' The owner becomes the name as the page spells it, and Hiya.Filter later receives
                ' this name.
                Data.owner = OwnerName

                ' Only direct i, ul and h3 children are kept in page order, so each i label is
                ' read together with the node right after it.
                Dim AvaibleData = PossibleOwnersNodes(BestOwner).ChildNodes.Where(Function(C) C.Name = "i" OrElse C.Name = "ul" OrElse C.Name = "h3").ToArray


                For Index As Integer = 0 To AvaibleData.Count - 1
                    Dim Node As HtmlAgilityPack.HtmlNode = AvaibleData(Index)
                    If Node.Name = "h3" Then
                        Dim OwnerDetails = Node.InnerText.Trim.Replace(vbLf, String.Empty).Split(vbCr)
                        ' The age is the first line of the h3 that parses as an integer; a name
                        ' line followed by "45" gives "45".
                        Dim age = OwnerDetails.Where(Function(A) Integer.TryParse(A, Nothing)).ToArray.FirstOrDefault

                        If age IsNot Nothing Then
                            Data.Age = age
                        End If

                    ElseIf Node.Name = "i" Then
                        If Node.InnerText.ToLower.Contains("number") Then
                            ' <i class="far fa-mobile-alt mt-3 mb-2"></i>
                            Dim Nums = AvaibleData(Index + 1).InnerText.Replace(vbLf, String.Empty).Split(vbCr).Where(Function(Num) Num.Contains("(") AndAlso Not Num.Contains("(972")).Select(Function(Num) Num.Replace(" ", String.Empty)).ToArray
                            Nums = Hiya.Filter(Data.owner, Nums, HiyaToken, Hiya_Installation_Id)
                            ' Verify is true only when more than one number is left after the Hiya
                            ' filter, and then the first number left is stored. It reflects the last
                            ' number list seen.
                            Verify = Nums.Length > 1
                            If Verify Then Data.Wireless_1_hiya_verified = Nums(1)
                        ElseIf Node.InnerText.ToLower.Contains("spouse") Then
                            ' A relative line needs a space and more than five characters, which
                            ' lets full names pass and drops short fragments; at most two are
                            ' stored.
                            Dim Fams = AvaibleData(Index + 1).InnerText.Replace(vbLf, String.Empty).Split(vbCr).Where(Function(Fam) Fam.Contains(" ") AndAlso Fam.Length > 5).ToArray

                            If Fams.Length > 0 Then Data.Relative_1 = Fams(0)
                            If Fams.Length > 1 Then Data.Relative_2 = Fams(1)
                        End If
                    End If
                Next


                ' The link is the first a child of the first direct div child whose class contains
                ' "mb-1".
                Dim Profil = PossibleOwnersNodes(BestOwner).ChildNodes.Where(Function(C) C.Name = "div" AndAlso C.Attributes("class").Value.Contains("mb-1")).Select(Function(D) D.ChildNodes.Where(Function(C) C.Name = "a").FirstOrDefault).FirstOrDefault
                If Profil IsNot Nothing AndAlso Verify Then
                    Data.ProfileLink = Profil.Attributes("href").Value
                End If

            End If
        End If
    End Sub


    Public Overrides Sub ParseWireLessNums(doc As HtmlAgilityPack.HtmlDocument, Data As OwnerRecords)

        ' Matches li items whose direct i child has the text-highlight class and text containing
        ' "Wireless"; each number is read from the li's direct a child.
        Dim NumNodes = doc.DocumentNode.SelectNodes("//li[i[contains(@class, 'text-highlight') and contains(text(), 'Wireless')]]")

        Dim Wireless_Phone_Numbers As New List(Of String)


        If NumNodes IsNot Nothing Then

            For Each NumNode In NumNodes
                Dim aNode = NumNode.SelectSingleNode("a")
                Dim aText = If(aNode IsNot Nothing, aNode.InnerText.Trim(), Nothing)

                ' Nur extrahieren, wenn Text vorhanden
                If Not String.IsNullOrEmpty(aText) Then
                    ' Nur Ziffern extrahieren
                    Dim digitsOnly = System.Text.RegularExpressions.Regex.Replace(aText, "[^0-9]", "")

                    ' Only digits remain, so "(512) 555-0100" is stored as "5125550100", and a
                    ' link without digits is skipped.
                    If Not String.IsNullOrEmpty(digitsOnly) Then
                        Wireless_Phone_Numbers.Add(digitsOnly)
                    End If
                End If
            Next
        End If


        ' The first five numbers in page order go to Wireless_2 through Wireless_6, and any
        ' further numbers are ignored; a field with no number keeps its earlier value.
        If Wireless_Phone_Numbers.Count > 0 Then Data.Wireless_2 = Wireless_Phone_Numbers(0)
        If Wireless_Phone_Numbers.Count > 1 Then Data.Wireless_3 = Wireless_Phone_Numbers(1)
        If Wireless_Phone_Numbers.Count > 2 Then Data.Wireless_4 = Wireless_Phone_Numbers(2)
        If Wireless_Phone_Numbers.Count > 3 Then Data.Wireless_5 = Wireless_Phone_Numbers(3)
        If Wireless_Phone_Numbers.Count > 4 Then Data.Wireless_6 = Wireless_Phone_Numbers(4)

    End Sub

End Class
