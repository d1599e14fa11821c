''' <summary>
''' The main window's place and size, kept in Settings.xml in a DpStatistics folder under the
''' user's application-data folder.
''' </summary>
Public Class clsSettings
    Private Shared ReadOnly SettingsFile As String = IO.Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DpStatistics", "Settings.xml")

    ''' <summary>
    ''' With no file yet the window stays where MainWindow.xaml puts it.
    ''' </summary>
    Public Shared Sub Load()
        Try
            If Not IO.File.Exists(SettingsFile) Then Exit Sub
            Dim Settings As XElement = XElement.Load(SettingsFile)
            With Application.Current.MainWindow
                .Left = CDbl(Settings.<Left>(0))
                .Top = CDbl(Settings.<Top>(0))
                .Width = CDbl(Settings.<Width>(0))
                .Height = CDbl(Settings.<Height>(0))
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub Save()
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(SettingsFile))
            With Application.Current.MainWindow
                Dim Settings As XElement = <Settings>
                                               <Left><%= .Left %></Left>
                                               <Top><%= .Top %></Top>
                                               <Width><%= .Width %></Width>
                                               <Height><%= .Height %></Height>
                                           </Settings>
                Settings.Save(SettingsFile)
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
