Namespace ProfilerData

    ''' <summary>
    ''' One DVD element of the export. A missing or empty element gives "", 0, an empty array or
    ''' Date.MinValue, never Nothing.
    ''' </summary>
    Public Class clsProfile
        ''' <summary>
        ''' Every string field comes from Text, so a missing element leaves "" rather than Nothing.
        ''' </summary>
        Public ID, Title, CollectionType, Released, Rating, CaseType, ID_LocalityDesc As String
        Public MediaTypes, CountriesOfOrigin, Genres, Regions, Studios, MediaCompanies, Subtitles, Tags As String()
        Public ProductionYear, ReviewMovie As Integer
        Public BoxSetParent As String
        Public BoxSetContents As String()
        Public SRP, PurchasePrice As Decimal
        Public PurchaseInfo As clsPurchaseInfo
        Public Format As clsFormat
        Public Features, Discs, Actors As String()
        Public Audio As clsAudioTrack()
        Public Credits As clsCredit()

        Public Sub New(DVD As XElement)
            ' Text reads only the first matching element, so a repeated element contributes
            ' nothing after its first occurrence.
            ID = Text(DVD.<ID>)
            Title = Text(DVD.<Title>)
            CollectionType = Text(DVD.<CollectionType>)
            Released = Text(DVD.<Released>)
            Rating = Text(DVD.<Rating>)
            CaseType = Text(DVD.<CaseType>)
            ID_LocalityDesc = Text(DVD.<ID_LocalityDesc>)
            ' With an empty prefix, TrueFlags keeps each flag's element name whole: a DVD child
            ' holding "true" gives "DVD". The custom media type texts follow the flags, and empty
            ' strings are dropped from both.
            MediaTypes = TrueFlags(DVD.<MediaTypes>, "").Concat(Texts(DVD.<MediaTypes>.<CustomMediaType>)).Where(Function(S) S <> "").ToArray
            ' Up to three separate country elements are read in order. An absent element adds
            ' nothing, and an empty one is filtered out.
            CountriesOfOrigin = Texts(DVD.<CountryOfOrigin>, DVD.<CountryOfOrigin2>, DVD.<CountryOfOrigin3>).Where(Function(S) S <> "").ToArray
            Genres = Texts(DVD.<Genres>.<Genre>)
            Regions = Texts(DVD.<Regions>.<Region>)
            Studios = Texts(DVD.<Studios>.<Studio>)
            MediaCompanies = Texts(DVD.<MediaCompanies>.<MediaCompany>)
            Subtitles = Texts(DVD.<Subtitles>.<Subtitle>)
            ' A tag without a FullName attribute still gives one entry, "".
            Tags = DVD.<Tags>.<Tag>.Select(Function(E) If(E.@FullName, "")).ToArray
            ' Val reads the leading number and stops at the first character it cannot read, so
            ' "2001" gives 2001 and "" gives 0.
            ProductionYear = Val(Text(DVD.<ProductionYear>))
            ReviewMovie = Val(DVD.<Review>.@Film)
            BoxSetParent = Text(DVD.<BoxSet>.<Parent>)
            BoxSetContents = Texts(DVD.<BoxSet>.<Contents>.<Content>)
            ' A missing SRP gives 0, which clsPriceStatistics treats as not entered.
            SRP = Price(DVD.<SRP>)
            PurchasePrice = Price(DVD.<PurchaseInfo>.<PurchasePrice>)
            ' The date must be exactly yyyy-MM-dd. Any other non-empty text makes ParseExact throw
            ' out of this constructor, which ends ProData's whole loading loop in its Catch.
            Dim PurchaseDate As String = Text(DVD.<PurchaseInfo>.<PurchaseDate>)
            PurchaseInfo = New clsPurchaseInfo With {
                .PurchaseDate = If(PurchaseDate = "", Date.MinValue, Date.ParseExact(PurchaseDate, "yyyy-MM-dd", CultureInfo.InvariantCulture)),
                .PurchasePlace = Text(DVD.<PurchaseInfo>.<PurchasePlace>)}
            ' Format flags lose their "Format" prefix, so a Format16X9 child holding "true" gives
            ' "16X9".
            Format = New clsFormat With {
                .FormatAspectRatio = Text(DVD.<Format>.<FormatAspectRatio>),
                .FormatVideoStandard = Text(DVD.<Format>.<FormatVideoStandard>),
                .Flags = TrueFlags(DVD.<Format>, "Format")}
            ' Feature flags lose their "Feature" prefix.
            Features = TrueFlags(DVD.<Features>, "Feature")
            ' Each AudioTrack element gives one clsAudioTrack, in document order. A missing child
            ' leaves that field "".
            Audio = DVD.<Audio>.<AudioTrack>.Select(Function(E) New clsAudioTrack With {
                .AudioContent = Text(E.<AudioContent>), .AudioFormat = Text(E.<AudioFormat>)}).ToArray
            ' Only side A descriptions are collected, so the length counts the discs that have
            ' one.
            Discs = Texts(DVD.<Discs>.<Disc>.<DescriptionSideA>)
            Actors = DVD.<Actors>.<Actor>.Select(AddressOf PersonName).ToArray
            ' A credit without a CreditType attribute gets "", so it never matches "Direction" in
            ' the crew tally.
            Credits = DVD.<Credits>.<Credit>.Select(Function(E) New clsCredit With {
                .Name = PersonName(E), .CreditType = If(E.@CreditType, "")}).ToArray
        End Sub

        Private Shared Function Text(Elements As IEnumerable(Of XElement)) As String
            Return If(Elements.Value, "")
        End Function

        ''' <summary>
        ''' This flattens every sequence in argument order, giving one entry per element. Empty
        ''' values are kept, and callers filter them where needed.
        ''' </summary>
        Private Shared Function Texts(ParamArray Elements As IEnumerable(Of XElement)()) As String()
            Return Elements.SelectMany(Function(E) E).Select(Function(E) E.Value).ToArray
        End Function

        ''' <summary>
        ''' Prices use "." as decimal point whatever the culture; Val reads them that way.
        ''' </summary>
        Private Shared Function Price(Elements As IEnumerable(Of XElement)) As Decimal
            ' Val ignores culture, so "12.50" gives 12.5 everywhere. CDec then turns the Double
            ' into a Decimal, and "" becomes 0.
            Return CDec(Val(Text(Elements)))
        End Function

        ''' <summary>
        ''' The names of the children whose text is true, without Prefix. Children that hold
        ''' elements of their own (Format's Dimensions) are no flags.
        ''' </summary>
        Private Shared Function TrueFlags(Parent As IEnumerable(Of XElement), Prefix As String) As String()
            ' Parent.Elements covers the children of every matched parent. Only the exact text
            ' "true" counts, so "True" or "false" is skipped. A name that does not start with
            ' Prefix is kept whole.
            Return (From E In Parent.Elements Where Not E.HasElements AndAlso E.Value = "true"
                    Let Name = E.Name.LocalName
                    Select If(Name.StartsWith(Prefix), Name.Substring(Prefix.Length), Name)).ToArray
        End Function

        Private Shared Function PersonName(Person As XElement) As String
            ' A missing attribute is Nothing, which VB's <> treats as equal to "", so it is
            ' dropped with the empty ones. For example, first "A", no middle name and last "B"
            ' give "A B".
            Return String.Join(" ", {Person.@FirstName, Person.@MiddleName, Person.@LastName}.Where(Function(S) S <> ""))
        End Function
    End Class

    Public Class clsPurchaseInfo
        ''' <summary>
        ''' Date.MinValue when the export gives no purchase date.
        ''' </summary>
        Public PurchaseDate As Date
        Public PurchasePlace As String
    End Class

    Public Class clsFormat
        Public FormatAspectRatio, FormatVideoStandard As String
        ''' <summary>
        ''' Names of the format flags that are true, without their "Format" prefix.
        ''' </summary>
        Public Flags As String()
    End Class

    Public Class clsAudioTrack
        Public AudioContent, AudioFormat As String
    End Class

    Public Class clsCredit
        ''' <summary>
        ''' CreditType is the credit's CreditType attribute, or "" when it is absent.
        ''' </summary>
        Public Name, CreditType As String
    End Class

End Namespace
