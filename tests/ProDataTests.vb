''' <summary>
''' Checks that ProData turns each DVD of the sample export into a profile with the fields
''' clsProfile derives. It also checks that a collection type filter keeps only the matching
''' profiles, in both the dictionary and the title list.
''' </summary>
Public Class ProDataTests
    <Fact>
    Public Async Function Load_ReadsEveryProfileOfTheExport() As Task
        Dim Data As ProData = Await SampleExport.Load()

        Assert.Equal({"1001.1", "1002.1", "1003.1"}, Data.ProfilerDictionary.Keys)
        Assert.Equal({"Café Box", "Part One", "Later"}, Data.TitleList.Select(Function(T) T.Title))
        ' TitleList pairs each kept profile's ID with its title, in the order they were read.
        Assert.Equal("1001.1", Data.TitleList(0).ID)

        Dim Box As clsProfile = Data.ProfilerDictionary("1001.1")
        Assert.Equal({"DVD"}, Box.MediaTypes)
        Assert.Equal({"France", "Germany"}, Box.CountriesOfOrigin)
        ' The flags appear without their "Format" prefix and in element order.
        Assert.Equal({"LetterBox", "16X9"}, Box.Format.Flags)
        Assert.Equal({"SceneAccess", "MakingOf"}, Box.Features)
        ' Actors keeps a person listed twice. Only the statistics helpers count each distinct name
        ' once per title.
        Assert.Equal({"Zoe Abel", "Zoe Abel", "Bob Crane"}, Box.Actors)
        Assert.Equal("Anna Maria Berg", Box.Credits(0).Name)
        Assert.Equal("Direction", Box.Credits(0).CreditType)
        Assert.Equal(26.98D, Box.SRP)
        Assert.Equal(19.99D, Box.PurchasePrice)
        ' A profile without a purchase date gets Date.MinValue rather than failing.
        Assert.Equal(Date.MinValue, Box.PurchaseInfo.PurchaseDate)
        Assert.Equal({"Seen/2005"}, Box.Tags)
        Assert.Equal(2001, Box.ProductionYear)
        Assert.Equal(8, Box.ReviewMovie)
        Assert.Equal({"1002.1"}, Box.BoxSetContents)

        Dim Child As clsProfile = Data.ProfilerDictionary("1002.1")
        Assert.Equal({"BluRay"}, Child.MediaTypes)
        Assert.Equal("1001.1", Child.BoxSetParent)
        Assert.Equal(New Date(2005, 3, 1), Child.PurchaseInfo.PurchaseDate)

        Dim Later As clsProfile = Data.ProfilerDictionary("1003.1")
        ' Flagged media types come first and the custom one last, because of the Concat order.
        Assert.Equal({"DVD", "BluRay", "Steelbook"}, Later.MediaTypes)
        Assert.Equal("", Later.Rating)
        Assert.Empty(Later.Genres)
        Assert.Empty(Later.Format.Flags)
        Assert.Equal("", Later.PurchaseInfo.PurchasePlace)
    End Function

    <Fact>
    Public Async Function Load_KeepsOnlyTheGivenCollectionType() As Task
        ' Only one of the three profiles has the Ordered collection type.
        Dim Data As ProData = Await SampleExport.Load("Ordered")

        Assert.Equal({"1002.1"}, Data.ProfilerDictionary.Keys)
        Assert.Equal("Part One", Data.TitleList.Single.Title)
    End Function
End Class
