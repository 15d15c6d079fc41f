''' <summary>
''' Shows the program's name and version, read from My.Application.Info as winError does.
''' </summary>
Public Class winAbout
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim AppVers As Version = My.Application.Info.Version
        txtProgram.Text = My.Application.Info.ProductName
        txtVersion.Text = $"Version {AppVers.Major}.{AppVers.Minor}.{AppVers.Build}"
    End Sub
End Class
