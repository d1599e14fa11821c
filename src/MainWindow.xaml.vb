' Loads a profile collection from an XML export the user picks, then builds counts over it and
' shows them in a grid. A ProfilerData.ProData loader reports progress and completion through
' ProgressChanged and RunWorkerCompleted handlers. The completion handler calls Run, which on a
' thread-pool task resets the statistics helpers, feeds every loaded profile into them, then
' copies their results into fields. That order is required: results read before the feed would be
' empty, and a feed without the reset would add onto an earlier load. The option panel stays
' disabled until DataColletionDone re-enables it on the UI thread, and a checked radio button then
' picks which stored list the grid shows.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Threading.Tasks

''' <summary>
''' Each helper object is created once with the window and reused on every load, so its contents
''' persist until InitializeCounters resets them.
''' </summary>
Public Class MainWindow
    ' -------------------------------------------------------------------------
    '   Events
    ' -------------------------------------------------------------------------

#Region "Data colletion completed event"
    ''' <summary>
    ''' Raised at the end of the background task in Run, so its handler first runs on a worker
    ''' thread rather than the UI thread.
    ''' </summary>
    Private Event DataColletionDone()
#End Region

    ' -------------------------------------------------------------------------
    '   Objects
    ' -------------------------------------------------------------------------

#Region "Statistics helper classes"

    ''' <summary>
    ''' Cast and crew share one helper type and differ only in the flag passed to Initialize in
    ''' InitializeCounters: True for cast, False for crew.
    ''' </summary>
    Private CastStatistics As clsCastCrewStatistics = New clsCastCrewStatistics
    Private CrewStatistics As clsCastCrewStatistics = New clsCastCrewStatistics
    Private AspectRatioStatistics As clsSingleDataStatistics = New clsSingleDataStatistics
    Private AudioStatistics As clsAudioStatistics = New clsAudioStatistics
    Private BoxSetChildStatistics As clsCountStatistics = New clsCountStatistics
    Private BoxSetParentStatistics As clsCountStatistics = New clsCountStatistics
    Private CaseStatistics As clsSingleDataStatistics = New clsSingleDataStatistics
    Private CoOStatistics As clsSingleListStatistics = New clsSingleListStatistics
    Private DiscStatistics As clsDiscStatistics = New clsDiscStatistics
    Private FeatureStatistics As clsFeatureStatistics = New clsFeatureStatistics
    Private FormatStatistics As clsFormatStatistics = New clsFormatStatistics
    Private GenreStatistics As clsSingleListStatistics = New clsSingleListStatistics
    Private LocalityStatistics As clsSingleDataStatistics = New clsSingleDataStatistics
    Private MediaCompanyStatistics As clsSingleListStatistics = New clsSingleListStatistics
    Private MediaTypeStatistics As clsSingleListStatistics = New clsSingleListStatistics
    Private ProducedStatistics As clsSingleDataStatistics = New clsSingleDataStatistics
    Private PurchasePriceStatistics As clsPriceStatistics = New clsPriceStatistics
    Private PurchaseYearStatistics As clsSingleDataStatistics = New clsSingleDataStatistics
    Private RatingStatistics As clsSingleDataStatistics = New clsSingleDataStatistics
    Private RegionStatistics As clsSingleListStatistics = New clsSingleListStatistics
    Private ReleaseStatistics As clsSingleDataStatistics = New clsSingleDataStatistics
    Private ReviewStatistics As clsSingleDataStatistics = New clsSingleDataStatistics
    Private SellerStatistics As clsSingleDataStatistics = New clsSingleDataStatistics
    Private SrpStatistics As clsPriceStatistics = New clsPriceStatistics
    Private StudioStatistics As clsSingleListStatistics = New clsSingleListStatistics
    Private SubtitleStatistics As clsSingleListStatistics = New clsSingleListStatistics
    Private TagStatistics As clsSingleListStatistics = New clsSingleListStatistics
    Private VideoStatistics As clsSingleDataStatistics = New clsSingleDataStatistics

#End Region

    ' -------------------------------------------------------------------------
    '   Variables
    ' -------------------------------------------------------------------------

#Region "Statistics"
    ''' <summary>
    ''' Filled by GetStatistics on the worker thread and read by RadioButton_Click as grid sources.
    ''' They are Nothing until the first load completes. The two price lists hold Decimal sums and
    ''' the rest hold Integer counts.
    ''' </summary>
    Private AspectRatios As SortedList(Of String, Integer)
    Private AudioContents As SortedList(Of String, Integer)
    Private AudioFormats As SortedList(Of String, Integer)
    Private BoxSetChildren As Integer
    Private BoxSetParents As Integer
    Private CaseStats As SortedList(Of String, Integer)
    Private CoOs As SortedList(Of String, Integer)
    Private Discs As SortedList(Of String, Integer)
    Private Features As SortedList(Of String, Integer)
    Private Formats As SortedList(Of String, Integer)
    Private Genres As SortedList(Of String, Integer)
    Private Localities As SortedList(Of String, Integer)
    Private MediaCompanies As SortedList(Of String, Integer)
    Private MediaTypes As SortedList(Of String, Integer)
    Private Produced As SortedList(Of String, Integer)
    Private PurchasePrices As SortedList(Of String, Decimal)
    Private PurchaseYears As SortedList(Of String, Integer)
    Private Ratings As SortedList(Of String, Integer)
    Private Regions As SortedList(Of String, Integer)
    Private Releases As SortedList(Of String, Integer)
    Private Reviews As SortedList(Of String, Integer)
    Private Sellers As SortedList(Of String, Integer)
    Private SRPs As SortedList(Of String, Decimal)
    Private Studios As SortedList(Of String, Integer)
    Private Subtitles As SortedList(Of String, Integer)
    Private Tags As SortedList(Of String, Integer)
    Private Top100Cast As List(Of KeyValuePair(Of String, Integer))
    Private Top100Crew As List(Of KeyValuePair(Of String, Integer))
    Private Top100Directors As List(Of KeyValuePair(Of String, Integer))
    Private Video As SortedList(Of String, Integer)
#End Region

    ''' <summary>
    ''' m_Dict is the profile set that UpdateCounters walks; both it and m_List are taken from the
    ''' loader in its completion handler.
    ''' </summary>
    Private m_Dict As Generic.Dictionary(Of String, ProfilerData.clsProfile)
    Private m_List As ProfilerData.ProData.TitleID()
    ''' <summary>
    ''' Replaced by a new loader on each Open, with fresh handlers attached to it.
    ''' </summary>
    Private m_objData As ProfilerData.ProData

    ' -------------------------------------------------------------------------
    '   Main functionality
    ' -------------------------------------------------------------------------

    Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click
        ' The UI is reset and the menu disabled only after the user confirms a file, so cancelling
        ' the dialog leaves the current statistics untouched.
        Try
            ' Show Open dialog.
            Dim dlgOpen As New Microsoft.Win32.OpenFileDialog
            dlgOpen.Filter = "Profiler exports (*.xml)|*.xml"
            dlgOpen.FilterIndex = 0
            dlgOpen.Title = "Select exported collection"
            If dlgOpen.ShowDialog Then
                ' Clear all settings.
                ClearRadioButtons()
                ' The panel stays disabled and grey until MainWindow_DataColletionDone restores
                ' it, so no selection can read lists still being rebuilt.
                spOptions.IsEnabled = False
                spOptions.Background = New BrushConverter().ConvertFrom("#e5e5e5")
                ' Clears the grid so counts from the previous file are not shown during the new
                ' load.
                grdStats.ItemsSource = Nothing

                ' Disable the top menu.
                mnuMain.IsEnabled = False

                ' Start processing.
                m_objData = New ProfilerData.ProData
                ' Handlers are attached before Load is called, so progress and completion from
                ' this loader all reach the window.
                AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
                AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkedCompleted
                mnuShowProcessing.Header = "Loading the xml file"
                Me.pbarLoad.Value = 0
                ' The bar range 0 to 100 matches the ProgressPercentage values the progress
                ' handler writes into it.
                Me.pbarLoad.Maximum = 100
                m_objData.Load(dlgOpen.FileName, "")
            End If

            ' Cleanup.
            dlgOpen = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors loader progress in the menu header and bar; a report of 40 gives "Processing 40%"
    ''' and a bar at 40 of 100.
    ''' </summary>
    Private Sub objData_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            Me.mnuShowProcessing.Header = $"Processing {e.ProgressPercentage}%"
            pbarLoad.Value = e.ProgressPercentage
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the loader's dictionary and title list, reports the outcome, re-enables the menu and
    ''' starts the statistics pass. Run is called on both the cancelled and the completed path.
    ''' </summary>
    Private Sub objData_RunWorkedCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            ' Make the dictionary available.
            m_Dict = m_objData.ProfilerDictionary
            m_List = m_objData.TitleList

            ' Update status...
            If e.Cancelled Then
                Me.mnuShowProcessing.Header = "Aborted!"
            Else
                ' With 250 entries in the dictionary the header reads "250 profiles loaded.".
                Me.mnuShowProcessing.Header = $"{m_Dict.Count} profiles loaded."
                pbarLoad.Value = 100
            End If

            ' Enable the top menu.
            mnuMain.IsEnabled = True

            ' Start processing the data.
            Run()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Settings read when the window loads are written back here when it closes.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Save settings.
        clsSettings.Save()
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Load settings.
        clsSettings.Load()
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim Dlg As New winAbout
        Dlg.ShowDialog()
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Resets every helper so a new file is counted from zero; it must run before UpdateCounters.
    ''' Any exception stops the resets after the failing helper.
    ''' </summary>
    Private Sub InitializeCounters()
        Try

            ' Add new objects, and initialize existing ones.
            CastStatistics.Initialize(True)
            CrewStatistics.Initialize(False)
            AspectRatioStatistics.Initialize
            AudioStatistics.Initialize()
            BoxSetChildStatistics.Initialize()
            BoxSetParentStatistics.Initialize()
            CaseStatistics.Initialize
            CoOStatistics.Initialize()
            DiscStatistics.Initialize
            FeatureStatistics.Initialize()
            FormatStatistics.Initialize()
            GenreStatistics.Initialize()
            LocalityStatistics.Initialize
            MediaCompanyStatistics.Initialize()
            MediaTypeStatistics.Initialize
            ProducedStatistics.Initialize()
            PurchasePriceStatistics.Initialize
            PurchaseYearStatistics.Initialize
            RatingStatistics.Initialize
            RegionStatistics.Initialize()
            ReleaseStatistics.Initialize
            ReviewStatistics.Initialize()
            SellerStatistics.Initialize()
            SrpStatistics.Initialize
            StudioStatistics.Initialize()
            SubtitleStatistics.Initialize()
            TagStatistics.Initialize()
            VideoStatistics.Initialize()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One pass over the loaded profiles, handing each profile's fields to the matching helper.
    ''' Because one Try encloses the whole loop, an exception on any profile ends the pass, and the
    ''' counts gathered so far stay as they are.
    ''' </summary>
    Private Sub UpdateCounters()
        Try
            For Each P As ProfilerData.clsProfile In m_Dict.Values
                AspectRatioStatistics.AddData(P.Format.FormatAspectRatio)
                AudioStatistics.Add(P.Audio)
                ' Box set counts are flags: a profile with a parent counts once as a child, and a
                ' profile with contents counts once as a parent, so one profile can count as both.
                If P.BoxSetParent <> String.Empty Then BoxSetChildStatistics.Add(1)
                If P.BoxSetContents.Length > 0 Then BoxSetParentStatistics.Add(1)
                CaseStatistics.AddData(P.CaseType)
                CastStatistics.AddProfile(P)
                CoOStatistics.Add(P.CountriesOfOrigin)
                CrewStatistics.AddProfile(P)
                DiscStatistics.Add(P.Discs)
                FeatureStatistics.Add(P.Features)
                FormatStatistics.Add(P.Format)
                GenreStatistics.Add(P.Genres)
                LocalityStatistics.AddData(P.ID_LocalityDesc)
                MediaCompanyStatistics.Add(P.MediaCompanies)
                MediaTypeStatistics.Add(P.MediaTypes)
                ProducedStatistics.AddYear(P.ProductionYear)
                PurchasePriceStatistics.Add(P.PurchasePrice)
                ' The purchase year goes through PurchaseYearFix; a year of 1, the year of a
                ' default Date value, is filed under a no-date label instead.
                PurchaseYearStatistics.AddData(PurchaseYearFix(P.PurchaseInfo.PurchaseDate.Year.ToString))
                RatingStatistics.AddData(P.Rating)
                RegionStatistics.Add(P.Regions)
                ReleaseStatistics.AddData(P.Released)
                ' A movie review of 0 is counted under a label rather than as the score "0".
                If P.ReviewMovie = 0 Then
                    ReviewStatistics.AddData(" ** Not reviewed **")
                Else
                    ReviewStatistics.AddData(P.ReviewMovie.ToString)
                End If
                SellerStatistics.AddData(P.PurchaseInfo.PurchasePlace)
                SrpStatistics.Add(P.SRP)
                StudioStatistics.Add(P.Studios)
                SubtitleStatistics.Add(P.Subtitles)
                TagStatistics.Add(P.Tags)
                ' Only the first media type is checked: a profile whose MediaTypes are ("Blu-ray",
                ' "DVD") is counted as "n/a", while ("DVD") records its video standard.
                If P.MediaTypes(0) = "DVD" Then
                    VideoStatistics.AddData(P.Format.FormatVideoStandard)
                Else
                    VideoStatistics.AddData("n/a")
                End If
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each helper's results into the fields the grid binds to; it must follow
    ''' UpdateCounters. The crew helper supplies both the crew and the directors top lists.
    ''' </summary>
    Private Sub GetStatistics()
        Try
            AspectRatios = AspectRatioStatistics.Stats
            AudioContents = AudioStatistics.AudioContents
            AudioFormats = AudioStatistics.AudioFormats
            BoxSetChildren = BoxSetChildStatistics.Stats
            BoxSetParents = BoxSetParentStatistics.Stats
            CaseStats = CaseStatistics.Stats
            CoOs = CoOStatistics.Stats
            Discs = DiscStatistics.Stats
            Features = FeatureStatistics.Stats
            Formats = FormatStatistics.Stats
            Genres = GenreStatistics.Stats
            Localities = LocalityStatistics.Stats
            MediaCompanies = MediaCompanyStatistics.Stats
            MediaTypes = MediaTypeStatistics.Stats
            Produced = ProducedStatistics.Stats
            PurchasePrices = PurchasePriceStatistics.Stats
            PurchaseYears = PurchaseYearStatistics.Stats
            Ratings = RatingStatistics.Stats
            Regions = RegionStatistics.Stats
            Releases = ReleaseStatistics.Stats
            Reviews = ReviewStatistics.Stats
            Sellers = SellerStatistics.Stats
            SRPs = SrpStatistics.Stats
            Studios = StudioStatistics.Stats
            Subtitles = SubtitleStatistics.Stats
            Tags = TagStatistics.Stats
            Top100Cast = CastStatistics.Top100
            Top100Crew = CrewStatistics.Top100
            Top100Directors = CrewStatistics.Top100Directors
            Video = VideoStatistics.Stats
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the year string "1" to the no-date label; any other year, such as "2015", is returned
    ''' unchanged.
    ''' </summary>
    Private Function PurchaseYearFix(Data As String) As String
        If Data = "1" Then Data = " ** No date ***"
        Return Data
    End Function

    ''' <summary>
    ''' Picks the grid source by matching the clicked button's Content text exactly; text that
    ''' matches no case raises an exception, which is shown through clsError. The SortedList sources
    ''' show as Key and Value pairs.
    ''' </summary>
    Private Sub RadioButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            Select Case CType(sender, RadioButton).Content
                Case "Aspect ratios"
                    grdStats.ItemsSource = AspectRatios
                Case "Audio contents"
                    grdStats.ItemsSource = AudioContents
                Case "Audio formats"
                    grdStats.ItemsSource = AudioFormats
                Case "Box sets"
                    grdStats.ItemsSource = GetBoxsetData()
                Case "Case types"
                    grdStats.ItemsSource = CaseStats
                Case "Countries of origin"
                    grdStats.ItemsSource = CoOs
                Case "Discs"
                    grdStats.ItemsSource = Discs
                Case "Features"
                    grdStats.ItemsSource = Features
                Case "Formats"
                    grdStats.ItemsSource = Formats
                Case "Genres"
                    grdStats.ItemsSource = Genres
                Case "Localities"
                    grdStats.ItemsSource = Localities
                Case "Media companies"
                    grdStats.ItemsSource = MediaCompanies
                Case "Media types"
                    grdStats.ItemsSource = MediaTypes
                Case "Produced"
                    grdStats.ItemsSource = Produced
                Case "Purches prices"
                    grdStats.ItemsSource = PurchasePrices
                    ' The price lists hold Decimals, so the second grid column is rebound to Value
                    ' with format N2, showing 12.5 as 12.50 with the current culture's separators.
                    ' This expects the grid to have at least two columns.
                    CType(grdStats.Columns(1), DataGridTextColumn).Binding = New System.Windows.Data.Binding("Value") With {
                        .StringFormat = "N2"
                        }
                Case "Purchase years"
                    grdStats.ItemsSource = PurchaseYears
                Case "Ratings"
                    grdStats.ItemsSource = Ratings
                Case "Regions"
                    grdStats.ItemsSource = Regions
                Case "Releases"
                    grdStats.ItemsSource = Releases
                Case "Reviews"
                    grdStats.ItemsSource = Reviews
                Case "Sellers"
                    grdStats.ItemsSource = Sellers
                Case "SRPs"
                    grdStats.ItemsSource = SRPs
                    CType(grdStats.Columns(1), DataGridTextColumn).Binding = New System.Windows.Data.Binding("Value") With {
                        .StringFormat = "N2"
                        }
                Case "Studios"
                    grdStats.ItemsSource = Studios
                Case "Subtitles"
                    grdStats.ItemsSource = Subtitles
                Case "Tags"
                    grdStats.ItemsSource = Tags
                Case "Top 100 cast"
                    grdStats.ItemsSource = Top100Cast
                Case "Top 100 other crew"
                    grdStats.ItemsSource = Top100Crew
                Case "Top 100 directors"
                    grdStats.ItemsSource = Top100Directors
                Case "Video standard"
                    grdStats.ItemsSource = Video
                Case Else
                    Throw New Exception("Unexpected selection name")
            End Select
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a two-row list on demand from the box set totals. The SortedList orders the rows by
    ''' key, so "Children" appears before "Parents".
    ''' </summary>
    Private Function GetBoxsetData() As SortedList(Of String, Integer)
        GetBoxsetData = New SortedList(Of String, Integer)
        Try
            GetBoxsetData.Add("Parents", BoxSetParents)
            GetBoxsetData.Add("Children", BoxSetChildren)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Function

    Public Sub ClearRadioButtons()
        Try
            ' Every child of the options panel is cast to RadioButton; any other kind of child
            ' raises an exception, which is caught and shown.
            For Each R As RadioButton In spOptions.Children
                R.IsChecked = False
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs first on the worker thread that raised the event. Dispatcher.Invoke then calls this
    ''' same method synchronously on the UI thread, and the first call exits, so the control updates
    ''' below happen only on the UI thread.
    ''' </summary>
    Public Sub MainWindow_DataColletionDone() Handles Me.DataColletionDone
        If Not Dispatcher.CheckAccess Then
            Dispatcher.Invoke(New dlgCollectionDone(AddressOf MainWindow_DataColletionDone))
            Exit Sub
        End If

        Try
            spOptions.IsEnabled = True
            spOptions.Background = Brushes.White
            ' Ends the endless bar animation started in Run and leaves the bar empty.
            pbarLoad.IsIndeterminate = False
            pbarLoad.Value = 0
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Matches the parameterless handler above so Dispatcher.Invoke can call it.
    ''' </summary>
    Private Delegate Sub dlgCollectionDone()

    ''' <summary>
    ''' Async Sub started from the completion handler. The indeterminate bar is set on the UI
    ''' thread, then the three steps run in fixed order on a thread-pool task, and Await returns to
    ''' the UI context afterwards. Each step catches and shows its own errors, so a failing step
    ''' does not stop the later steps or the completion event.
    ''' </summary>
    Private Async Sub Run()
        Try
            pbarLoad.IsIndeterminate = True
            Await Task.Run(Sub()
                               Call InitializeCounters()
                               Call UpdateCounters()
                               Call GetStatistics()
                               RaiseEvent DataColletionDone()
                           End Sub)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
