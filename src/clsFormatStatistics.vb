''' <summary>
''' Counts a title once under each of its format flags.
''' </summary>
Public Class clsFormatStatistics
    Inherits clsSingleListStatistics

    Public Overloads Sub Add(Format As clsFormat)
        Add(Format.Flags)
    End Sub
End Class
