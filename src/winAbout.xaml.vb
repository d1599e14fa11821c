''' <summary>
''' Shows the main window's title and the assembly version once loaded.
''' </summary>
Public Class winAbout
    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        lblName.Text = Application.Current.MainWindow.Title
        lblVersion.Text = $"Version {GetType(winAbout).Assembly.GetName.Version}"
    End Sub
End Class
