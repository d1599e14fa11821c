''' <summary>
''' Counts a title under its number of discs.
''' </summary>
Public Class clsDiscStatistics
    Inherits clsSingleDataStatistics

    Public Sub Add(Discs As String())
        AddData(Discs.Length.ToString)
    End Sub
End Class
