Namespace ProfilerData

    ''' <summary>
    ''' Reads a collection export in the background. Load is called on the UI thread, so
    ''' BackgroundWorker raises ProgressChanged and RunWorkerCompleted there.
    ''' </summary>
    Public Class ProData
        Inherits BackgroundWorker

        Public Structure TitleID
            Public ID As String
            Public Title As String
        End Structure

        Public ProfilerDictionary As Dictionary(Of String, clsProfile)
        Public TitleList As TitleID()

        Private m_FileName As String
        Private m_CollectionType As String

        ''' <summary>
        ''' An empty CollectionType keeps every profile; any other keeps only the profiles whose
        ''' CollectionType equals it (Owned, Ordered, Wish List).
        ''' </summary>
        Public Sub Load(FileName As String, CollectionType As String)
            m_FileName = FileName
            m_CollectionType = CollectionType
            ProfilerDictionary = New Dictionary(Of String, clsProfile)
            TitleList = {}
            WorkerReportsProgress = True
            RunWorkerAsync()
        End Sub

        Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
            Dim Titles As New List(Of TitleID)
            Try
                ' Exports are windows-1252, which .NET reads only with the code pages registered.
                Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
                Dim DVDs As List(Of XElement) = XDocument.Load(m_FileName).Root.<DVD>.ToList
                For i As Integer = 0 To DVDs.Count - 1
                    Dim P As New clsProfile(DVDs(i))
                    If m_CollectionType = String.Empty OrElse P.CollectionType = m_CollectionType Then
                        ProfilerDictionary.Add(P.ID, P)
                        Titles.Add(New TitleID With {.ID = P.ID, .Title = P.Title})
                    End If
                    ReportProgress((i + 1) * 100 \ DVDs.Count)
                Next
            Catch ex As Exception
                clsError.ShowError(ex)
            End Try
            TitleList = Titles.ToArray
        End Sub

    End Class

End Namespace
