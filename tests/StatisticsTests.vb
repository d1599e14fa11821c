''' <summary>
''' Feeds the helpers from the profiles of collection.xml as MainWindow.UpdateCounters does.
''' </summary>
Public Class StatisticsTests
    ''' <summary>
    ''' Each call loads the sample export again through SampleExport and returns the parsed
    ''' profiles.
    ''' </summary>
    Private Shared Async Function Profiles() As Task(Of IEnumerable(Of clsProfile))
        Return (Await SampleExport.Load()).ProfilerDictionary.Values
    End Function

    <Fact>
    Public Async Function CountHelpers_CountTitlesPerKey_AndInitializeForgetsTheFileBefore() As Task
        Dim Ratings As New clsSingleDataStatistics, Produced As New clsSingleDataStatistics
        Dim Genres As New clsSingleListStatistics, Discs As New clsDiscStatistics
        Dim Features As New clsFeatureStatistics, Formats As New clsFormatStatistics
        Dim BoxSetParents As New clsCountStatistics
        Dim Loaded As IEnumerable(Of clsProfile) = Await Profiles()
        ' The second pass feeds the same profiles after Initialize. The counts still equal one
        ' pass, for example "R" stays 2 rather than 4, which shows Initialize starts every tally
        ' fresh.
        For Pass As Integer = 1 To 2
            Ratings.Initialize() : Produced.Initialize() : Genres.Initialize() : Discs.Initialize()
            Features.Initialize() : Formats.Initialize() : BoxSetParents.Initialize()
            For Each P As clsProfile In Loaded
                Ratings.AddData(P.Rating)
                Produced.AddYear(P.ProductionYear)
                Genres.Add(P.Genres)
                Discs.Add(P.Discs)
                Features.Add(P.Features)
                Formats.Add(P.Format)
                ' A title counts as a box set parent when it lists contents, and one title does.
                If P.BoxSetContents.Length > 0 Then BoxSetParents.Add(1)
            Next
        Next

        ' A missing rating is tallied under "", which SortedList places before "R".
        Assert.Equal({KeyValuePair.Create("", 1), KeyValuePair.Create("R", 2)}, Ratings.Stats)
        ' A missing production year becomes 0 and is tallied as "0".
        Assert.Equal({KeyValuePair.Create("0", 1), KeyValuePair.Create("2001", 2)}, Produced.Stats)
        Assert.Equal({KeyValuePair.Create("Comedy", 1), KeyValuePair.Create("Drama", 2)}, Genres.Stats)
        ' The keys are disc counts as text. A title with no side A descriptions lands under "0".
        Assert.Equal({KeyValuePair.Create("0", 1), KeyValuePair.Create("1", 1), KeyValuePair.Create("2", 1)}, Discs.Stats)
        Assert.Equal({KeyValuePair.Create("MakingOf", 1), KeyValuePair.Create("SceneAccess", 2)}, Features.Stats)
        Assert.Equal({KeyValuePair.Create("16X9", 2), KeyValuePair.Create("LetterBox", 1)}, Formats.Stats)
        Assert.Equal(1, BoxSetParents.Stats)
    End Function

    <Fact>
    Public Async Function Audio_CountsATitleOnceUnderEachDistinctContentAndFormat() As Task
        Dim Audio As New clsAudioStatistics
        Audio.Initialize()
        For Each P As clsProfile In Await Profiles()
            Audio.Add(P.Audio)
        Next

        ' Each content is counted once per title, however many of that title's tracks share it.
        Assert.Equal({KeyValuePair.Create("Commentary", 1), KeyValuePair.Create("English", 1), KeyValuePair.Create("French", 1)}, Audio.AudioContents)
        Assert.Equal({KeyValuePair.Create("Dolby Digital", 1), KeyValuePair.Create("DTS", 2)}, Audio.AudioFormats)
    End Function

    <Fact>
    Public Async Function Prices_LeaveOutZero_AndHaveNoRowsWithoutAPrice() As Task
        Dim PurchasePrices As New clsPriceStatistics, SRPs As New clsPriceStatistics
        PurchasePrices.Initialize() : SRPs.Initialize()
        For Each P As clsProfile In Await Profiles()
            PurchasePrices.Add(P.PurchasePrice)
            ' Leaving out the first profile's SRP leaves only zeros, which Add drops. Stats then
            ' has no rows, since it skips Sum, Average, Min and Max on an empty list.
            If P.ID <> "1001.1" Then SRPs.Add(P.SRP)
        Next

        ' Two non-zero prices total 25, so the average is 25 / 2 = 12.5. The third profile's 0 is
        ' left out, or the average would be 25 / 3.
        Assert.Equal({KeyValuePair.Create("Average", 12.5D), KeyValuePair.Create("Highest", 19.99D),
                      KeyValuePair.Create("Lowest", 5.01D), KeyValuePair.Create("Total", 25D)}, PurchasePrices.Stats)
        Assert.Empty(SRPs.Stats)
    End Function

    <Fact>
    Public Async Function CastAndCrew_Top100_CountEachPersonOncePerTitle_WithDirectorsApart() As Task
        Dim Cast As New clsCastCrewStatistics, Crew As New clsCastCrewStatistics
        Cast.Initialize(True)
        Crew.Initialize(False)
        For Each P As clsProfile In Await Profiles()
            Cast.AddProfile(P)
            Crew.AddProfile(P)
        Next

        ' Equal counts are ordered by name. An actor listed twice in one title counts only once
        ' for that title.
        Assert.Equal({KeyValuePair.Create("Bob Crane", 2), KeyValuePair.Create("Zoe Abel", 2), KeyValuePair.Create("Ann Young", 1)}, Cast.Top100)
        ' Only "Direction" credits reach this tally. A person with both a direction credit and
        ' another credit appears here and in Top100.
        Assert.Equal({KeyValuePair.Create("Anna Maria Berg", 2), KeyValuePair.Create("Eve Fox", 1)}, Crew.Top100Directors)
        Assert.Equal({KeyValuePair.Create("Carl Dorn", 2), KeyValuePair.Create("Anna Maria Berg", 1)}, Crew.Top100)
    End Function
End Class
