''' <summary>
''' The WPF application class, declaring no members of its own.
''' </summary>
Class Application
End Class
