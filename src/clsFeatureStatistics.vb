''' <summary>
''' Counts a title once under each feature it has.
''' </summary>
Public Class clsFeatureStatistics
    Inherits clsSingleListStatistics
End Class
