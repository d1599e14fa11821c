''' <summary>
''' Total, average, lowest and highest of the prices added; a price of 0 was never entered and
''' is left out.
''' </summary>
Public Class clsPriceStatistics
    Private Prices As New List(Of Decimal)

    Public Sub Initialize()
        Prices = New List(Of Decimal)
    End Sub

    Public Sub Add(Price As Decimal)
        If Price <> 0 Then Prices.Add(Price)
    End Sub

    Public ReadOnly Property Stats As SortedList(Of String, Decimal)
        Get
            Stats = New SortedList(Of String, Decimal)
            If Prices.Count > 0 Then
                Stats.Add("Total", Prices.Sum)
                Stats.Add("Average", Prices.Average)
                Stats.Add("Lowest", Prices.Min)
                Stats.Add("Highest", Prices.Max)
            End If
        End Get
    End Property
End Class
