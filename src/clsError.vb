''' <summary>
''' Shows an exception in a winError dialog, falling back to a message box.
''' </summary>
Public Class clsError

  Public Shared Sub ShowError(ex As Exception)
    Try
      Dim win As New winError(ex)
      win.ShowDialog()

    Catch
      MessageBox.Show("Sorry an ERROR occurred.", "Exception Error", MessageBoxButton.OK, MessageBoxImage.Error)

    End Try
  End Sub

End Class
