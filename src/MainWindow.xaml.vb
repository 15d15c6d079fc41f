''' <summary>
''' Shows the characters of one language as buttons and appends the pressed one to txtSpecial.
''' cboLanguage lists the ticked languages from clsLanguages, and choosing one fills wrpChars with
''' lowercase buttons. Holding Shift rebuilds them in uppercase until it is released. Ctrl+S or the
''' Shrink menu collapses the menu and top panel, with FixSizeToContent refitting the height.
''' Loading reads the languages before the combo is built and then restores the window position,
''' which closing saves again.
''' </summary>
Class MainWindow
  Dim MenuVisible As Boolean = True

  Private Sub AddCharacter(Character As String)
    Try
      ' Focus returns to the text box, and the caret is moved to the end so the next character
      ' follows this one.
      txtSpecial.Focus()
      txtSpecial.Text &= Character
      txtSpecial.SelectionStart = txtSpecial.Text.Length
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub BuildCharacterButtons(Upper As Boolean)
    Try
      ' Combo items are plain language names, so SelectedValue is the name used as the
      ' LanguageList key.
      Dim lang As String = cboLanguage.SelectedValue
      Dim chars As String = clsLanguages.LanguageList(lang).Characters
      Dim btn As Button
      Dim text As String

      wrpChars.Children.Clear()

      For i As Integer = 0 To chars.Length - 1
        text = chars.Substring(i, 1)

        ' Each character is case-mapped on its own, so a pair such as "Aa" yields two "A" buttons
        ' when Upper is True and two "a" buttons otherwise.
        If Upper Then
          text = text.ToUpper
        Else
          text = text.ToLower
        End If

        ' Characters that are blank after mapping get no button.
        If text.Trim = String.Empty Then Continue For

        btn = New Button
        With btn
          .Content = text
          .Padding = New Thickness(5, 0, 5, 0)
          .Margin = New Thickness(0, 0, 2, 0)
          .FontWeight = FontWeights.Bold
          .FontSize = Me.FontSize + 2
        End With

        ' The character goes in on press rather than on Click, and the release hands focus back to
        ' txtSpecial, since pressing a button moves focus to it.
        AddHandler btn.PreviewMouseDown, AddressOf Button_PreviewMouseDown
        AddHandler btn.PreviewMouseUp, AddressOf Button_PreviewMouseUp

        wrpChars.Children.Add(btn)
      Next


    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub BuildComboBox()
    Try
      ' Clearing the items drops the selection, so the old buttons are cleared here too.
      cboLanguage.Items.Clear()
      wrpChars.Children.Clear()

      For Each lang As clsLanguages.StructLang In clsLanguages.LanguageList.Values
        ' Only ticked languages are offered, in dictionary order.
        If lang.Checked Then
          cboLanguage.Items.Add(lang.Language)
        End If
      Next

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub Button_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
    Try
      ' Content is the one-character string set in BuildCharacterButtons.
      Dim btn As Button = sender
      AddCharacter(btn.Content)
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub Button_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)
    txtSpecial.Focus()
  End Sub

  Private Sub cboLanguage_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboLanguage.SelectionChanged
    Try
      ' SelectedIndex is -1 while BuildComboBox clears the items, so nothing is built then, and a
      ' new choice always starts lowercase.
      If cboLanguage.SelectedIndex >= 0 Then
        BuildCharacterButtons(False)
      End If

      txtSpecial.Focus()
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub FixSizeToContent()
    'Once the window has been resized it does not grow again by itself
    'when its content becomes larger. Switching SizeToContent to Manual
    'before setting it back to Height makes it resize properly.

    SizeToContent = SizeToContent.Manual
    SizeToContent = SizeToContent.Height
  End Sub

  Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    clsWindowPosition.SaveWindowPos(Me)
  End Sub

  Private Sub MainWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
    Try
      If My.Computer.Keyboard.CtrlKeyDown = True Then
        If e.Key = Key.S Then
          Shrink()
        End If
      End If

      If e.Key = Key.LeftShift Or e.Key = Key.RightShift Then
        ' With no buttons there is nothing to recase, and uppercase buttons can be wider, so the
        ' height is refitted.
        If wrpChars.Children.Count > 0 Then
          BuildCharacterButtons(True)
          FixSizeToContent()

        End If
      End If

    Catch ex As Exception
      clsError.ShowError(ex)

    End Try
  End Sub

  Private Sub MainWindow_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
    If e.Key = Key.LeftShift Or e.Key = Key.RightShift Then
      If wrpChars.Children.Count > 0 Then
        BuildCharacterButtons(False)
      End If
    End If
  End Sub

  Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Try
      clsLanguages.Load(False)
      BuildComboBox()
      clsWindowPosition.SetWindowPos(Me)

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
    Try
      ' Topmost is lifted while the About dialog is open and restored afterwards, so the unowned
      ' dialog is not kept behind this window.
      Dim blTopmost As Boolean = Me.Topmost
      Me.Topmost = False

      Dim win As New winAbout
      win.ShowDialog()

      Me.Topmost = blTopmost

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
    Me.Close()
  End Sub

  Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click
    Try
      Dim path = IO.Path.Combine(My.Application.Info.DirectoryPath, "DpCharTool.chm")

      If IO.File.Exists(path) Then
        System.Diagnostics.Process.Start(path)
      Else
        MessageBox.Show("Help file not found", "DpCharTool", MessageBoxButton.OK, MessageBoxImage.Error)
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuLanguages_Click(sender As Object, e As RoutedEventArgs) Handles mnuLanguages.Click
    Try
      Dim win As New WinLangs
      win.Topmost = True
      win.Owner = Me
      win.ShowDialog()

      ' The language dialog may have changed names or ticks, so the combo is rebuilt, clearing
      ' selection and buttons.
      BuildComboBox()

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub mnuShrink_Click(sender As Object, e As RoutedEventArgs) Handles mnuShrink.Click
    Shrink()
  End Sub

  Private Sub mnuTopmost_Click(sender As Object, e As RoutedEventArgs) Handles mnuTopmost.Click
    Me.Topmost = Not Me.Topmost
  End Sub

  Private Sub Shrink()
    Try
      ' MenuVisible starts True, so the first call collapses and the next restores.
      MenuVisible = Not MenuVisible

      If MenuVisible Then
        mnuMain.Visibility = Visibility.Visible
        dpTop.Visibility = Visibility.Visible

      Else
        mnuMain.Visibility = Visibility.Collapsed
        dpTop.Visibility = Visibility.Collapsed

      End If

      FixSizeToContent()

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub txtTop_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles txtTop.MouseDown
    Try
      ' LeftButton is a MouseButtonState, where Pressed converts to True and Released to False, so
      ' only a held left button starts DragMove.
      If e.LeftButton Then
        Me.DragMove()
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub vbClose_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles vbClose.PreviewMouseDown
    Try
      ' Close raises the Closing event, which saves the window position.
      Me.Close()
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub vbMinimize_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles vbMinimize.MouseDown
    Try
      Me.WindowState = WindowState.Minimized
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Sub grdWrap_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles grdWrap.MouseDown
    If e.LeftButton Then
      Me.DragMove()
    End If
  End Sub


End Class
