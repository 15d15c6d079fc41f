Public Class clsError

  Public Shared Sub ShowError(ex As Exception)
    ' Any failure while building or showing the detailed message falls through to the plain
    ' message in the Catch.
    Try
      Dim msg As String = "Exception Message: " & ex.Message
      If ex.InnerException IsNot Nothing Then
        msg &= vbCrLf & "Inner message: " & ex.InnerException.Message
      End If
      msg &= vbCrLf & vbCrLf & "Stack Trace: " & vbCrLf & ex.StackTrace

      MessageBox.Show(msg, "Exception Error", MessageBoxButton.OK, MessageBoxImage.Error)

    Catch
      MessageBox.Show("Sorry an ERROR occurred.", "Exception Error", MessageBoxButton.OK, MessageBoxImage.Error)

    End Try
  End Sub

End Class
