''' <summary>
''' Loads collection.xml, three profiles in windows-1252, through ProData as the window does.
''' </summary>
Friend Module SampleExport
    ''' <summary>
    ''' Returns once RunWorkerCompleted has been raised and progress has reached 100.
    ''' </summary>
    Friend Async Function Load(Optional CollectionType As String = "") As Task(Of ProData)
        Dim Data As New ProData
        Dim Completed As New TaskCompletionSource
        Dim Progress As New TaskCompletionSource
        AddHandler Data.RunWorkerCompleted, Sub() Completed.SetResult()
        AddHandler Data.ProgressChanged, Sub(sender, e) If e.ProgressPercentage = 100 Then Progress.SetResult()
        Data.Load(IO.Path.Combine(AppContext.BaseDirectory, "collection.xml"), CollectionType)
        Await Task.WhenAll(Completed.Task, Progress.Task).WaitAsync(TimeSpan.FromSeconds(30))
        Return Data
    End Function
End Module
