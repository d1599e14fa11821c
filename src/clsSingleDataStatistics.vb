''' <summary>
''' Counts titles under one value each, for example a rating or a year.
''' </summary>
Public Class clsSingleDataStatistics
    Public Property Stats As New SortedList(Of String, Integer)

    ''' <summary>
    ''' Starts a new list, so a list handed out by Stats keeps the counts of the file before.
    ''' </summary>
    Public Sub Initialize()
        Stats = New SortedList(Of String, Integer)
    End Sub

    Public Sub AddData(Data As String)
        Dim Count As Integer
        Stats.TryGetValue(Data, Count)
        Stats(Data) = Count + 1
    End Sub

    Public Sub AddYear(Year As Integer)
        AddData(Year.ToString)
    End Sub
End Class
