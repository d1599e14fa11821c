''' <summary>
''' Counts a title once under each distinct audio content and each distinct audio format of its
''' tracks.
''' </summary>
Public Class clsAudioStatistics
    Private ReadOnly Contents As New clsSingleListStatistics
    Private ReadOnly Formats As New clsSingleListStatistics

    Public ReadOnly Property AudioContents As SortedList(Of String, Integer)
        Get
            Return Contents.Stats
        End Get
    End Property

    Public ReadOnly Property AudioFormats As SortedList(Of String, Integer)
        Get
            Return Formats.Stats
        End Get
    End Property

    Public Sub Initialize()
        Contents.Initialize()
        Formats.Initialize()
    End Sub

    Public Sub Add(Audio As clsAudioTrack())
        Contents.Add(Audio.Select(Function(T) T.AudioContent).ToArray)
        Formats.Add(Audio.Select(Function(T) T.AudioFormat).ToArray)
    End Sub
End Class
