' Error window for an exception passed to its constructor, showing the program name, version,
' time, OS name and a shortened exception text. The text boxes are filled when the window loads.
' The email button builds a mailto link from their contents, and the window closes after OK or
' after any email attempt.
Imports System.Text
Imports System.Windows

Public Class winError
    ''' <summary>
    ''' Exception given to the constructor, read only when the window loads.
    ''' </summary>
    Dim m_Ex As Exception
    Public Sub New(ex As Exception)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_Ex = ex
    End Sub
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim AppInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Dim AppVers As Version
        AppInfo = My.Application.Info
        txtProgram.Text = AppInfo.ProductName
        AppVers = AppInfo.Version
        ' Only major, minor and build are shown, so the revision number is left out.
        txtVersion.Text = $"{AppVers.Major}.{AppVers.Minor}.{AppVers.Build}"
        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        txtOS.Text = My.Computer.Info.OSFullName
        txtError.Text = FilterErrorText(m_Ex.ToString)
    End Sub
    Private Function FilterErrorText(ErrorText As String) As String
        Dim StackRows() As String
        Dim Msg As StringBuilder
        StackRows = ErrorText.Split(vbCr)
        Msg = New StringBuilder
        Msg.Append(StackRows(0))
        For Each Row As String In StackRows
            If Row.Contains(".vb:") Then
                Msg.Append(Row)
            End If
        Next
        Return Msg.ToString
    End Function
    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click
        Try
            Dim strReceiver As String
            Dim strSubject As String
            Dim strMessage As String
            strReceiver = "developer@mail.example"
            strSubject = $"Error in {txtProgram.Text}"
            ' Uri.EscapeDataString encodes the line breaks and any & # % ? in the text, so the mailto
            ' link carries the whole report.
            strMessage = $"{txtProgram.Text} ver. {txtVersion.Text}{vbCrLf}Time: {txtTime.Text}{vbCrLf}OS: {txtOS.Text}{vbCrLf}{vbCrLf}{txtError.Text}"
            Process.Start($"mailto:{strReceiver}?subject={Uri.EscapeDataString(strSubject)}&body={Uri.EscapeDataString(strMessage)}")
        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            ' The window closes whether or not the mail program could be started.
            Me.Close()
        End Try
    End Sub
End Class
