''' <summary>
''' A running total, for example of box set parents.
''' </summary>
Public Class clsCountStatistics
    Public Property Stats As Integer

    Public Sub Initialize()
        Stats = 0
    End Sub

    Public Sub Add(Count As Integer)
        Stats += Count
    End Sub
End Class
