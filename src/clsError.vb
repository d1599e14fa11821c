Public Class clsError
    ''' <summary>
    ''' Shows the exception's message; called from the UI thread and from worker threads alike.
    ''' </summary>
    Public Shared Sub ShowError(ex As Exception)
        MessageBox.Show(ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub
End Class
