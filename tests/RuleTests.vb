''' <summary>
''' Pins helper rules one input at a time. GetBestMatch gives the first index among tied top scorers
''' and -1 for a weak match or an empty list. IsValidToken is true with an hour left and false with
''' five minutes left or for a non-token. Payload builds an unpadded base64url {"exp":seconds} from
''' a time. Filter turns "(512) 555-0101" into bare digits. Regrid.Suggest drops companies and other
''' states but keeps a unit. GetLink ends with the state, the city, the street slug with "#" as %23,
''' then the house.
''' </summary>
Public Class RuleTests
    Inherits WorkingDirectory

    <Fact>
    Sub GetBestMatchTakesTheFirstTopScorerOrNone()
        Assert.Equal(1, NameMatcher.GetBestMatch("smith john", {"Mary Smith", "John Smith", "John Smith"}))
        Assert.Equal(-1, NameMatcher.GetBestMatch("j s", {"John Smith"}))
        Assert.Equal(-1, NameMatcher.GetBestMatch("smith john", {}))
    End Sub

    Private Function Payload(Expires As DateTime) As String
        Dim Seconds = CLng((Expires.ToUniversalTime - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes($"{{""exp"":{Seconds}}}")).TrimEnd("="c).Replace("+", "-").Replace("/", "_")
    End Function

    <Fact>
    Sub IsValidTokenNeedsMoreThanTenMinutesLeft()
        Assert.True(Hiya.IsValidToken(Payload(Now.AddHours(1))))
        Assert.False(Hiya.IsValidToken(Payload(Now.AddMinutes(5))))
        Assert.False(Hiya.IsValidToken("not a token"))
    End Sub

    <Fact>
    Sub FilterCleansTheNumbersAndDropsEmptyOnes()
        Assert.Equal({"", "5125550101"}, Hiya.Filter("john smith", {"(512) 555-0101", "( ) -"}, "", ""))
    End Sub

    <Fact>
    Sub SuggestDropsCompaniesAndOtherStatesAndKeepsTheUnit()
        Assert.Equal("SMITH JOHN A", Regrid.Suggest("1204 Oak St", "TX").owner)
        Assert.Equal("KIM PAUL", Regrid.Suggest("9 Oak St #2", "TX").owner)
        Assert.Null(Regrid.Suggest("310 Pine Ave", "TX"))
    End Sub

    <Fact>
    Sub GetLinkKeepsAOneDigitHouseAndEncodesTheStreet()
        Dim Record As New OwnerRecords With {.address = "9 N Oak St #2", .mail_state2 = "TX", .scity = "austin"}
        Assert.EndsWith("/address/tx/austin/oak-st-%232/9", New SearchPeopleFree().GetLink(Record))
    End Sub
End Class
