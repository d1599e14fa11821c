''' <summary>
''' Counts a title once under each distinct item of a list, for example its genres.
''' </summary>
Public Class clsSingleListStatistics
    Inherits clsSingleDataStatistics

    Public Sub Add(Data As String())
        For Each Item As String In Data.Distinct
            AddData(Item)
        Next
    End Sub
End Class
