''' <summary>
''' Counts people over the titles: the cast helper each distinct actor of a title once, the crew
''' helper each distinct director in a tally of its own and everyone else in the crew tally.
''' </summary>
Public Class clsCastCrewStatistics
    Private Cast As Boolean
    Private ReadOnly People As New clsSingleListStatistics
    Private ReadOnly Directors As New clsSingleListStatistics

    Public Sub Initialize(Cast As Boolean)
        Me.Cast = Cast
        People.Initialize()
        Directors.Initialize()
    End Sub

    Public Sub AddProfile(P As clsProfile)
        If Cast Then
            People.Add(P.Actors)
        Else
            Dim IsDirector = P.Credits.ToLookup(Function(C) C.CreditType = "Direction", Function(C) C.Name)
            Directors.Add(IsDirector(True).ToArray)
            People.Add(IsDirector(False).ToArray)
        End If
    End Sub

    Public ReadOnly Property Top100 As List(Of KeyValuePair(Of String, Integer))
        Get
            Return Top(People)
        End Get
    End Property

    Public ReadOnly Property Top100Directors As List(Of KeyValuePair(Of String, Integer))
        Get
            Return Top(Directors)
        End Get
    End Property

    ''' <summary>
    ''' The 100 names counted most, most first, equal counts in name order.
    ''' </summary>
    Private Shared Function Top(Tally As clsSingleDataStatistics) As List(Of KeyValuePair(Of String, Integer))
        Return Tally.Stats.OrderByDescending(Function(N) N.Value).ThenBy(Function(N) N.Key).Take(100).ToList
    End Function
End Class
