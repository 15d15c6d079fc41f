' Dialog for editing the language list held in clsLanguages, showing each language as a check box
' beside a text box of its characters in a two-column grid. On load the grid is built from the
' list and a snapshot is taken with SaveState. Context-menu actions copy the grid's edits into the
' list, change the list, and rebuild the grid from it. OK replaces the list with the grid's
' contents and saves, while Cancel or closing the window restores the snapshot.
Imports System.Windows
Imports System.Windows.Controls

Public Class WinLangs
    ''' <summary>
    ''' Returns clsLanguages to the snapshot taken with SaveState when the dialog loaded.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        clsLanguages.RestoreState()
        ' A non-Nothing DialogResult closes the window and stops WinLangs_Closing from restoring a
        ' second time.
        Me.DialogResult = False
    End Sub

    Private Sub WinLangs_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The close button leaves DialogResult unset; it cancels as btnCancel does.
        If Me.DialogResult Is Nothing Then clsLanguages.RestoreState()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            Dim chk As CheckBox
            Dim txtChar As TextBox
            ' The list is cleared and rebuilt from the grid pairs, so its order and contents
            ' follow the grid exactly.
            clsLanguages.Clear()
            For ii As Integer = 0 To grdLang.Children.Count - 1 Step 2
                chk = CType(grdLang.Children(ii), CheckBox)
                txtChar = CType(grdLang.Children(ii + 1), TextBox)
                clsLanguages.Add(chk.IsChecked.Value, CStr(chk.Content), txtChar.Text)
            Next
            clsLanguages.Save()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Me.DialogResult = True
    End Sub

    Private Sub cmnuAdd_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim strNew As String
            Dim blTopmost As Boolean
            ' Topmost is turned off while the input box is open so it can appear above this
            ' window, then set back afterwards.
            blTopmost = Me.Topmost
            Me.Topmost = False
            strNew = InputBox("Name of new language?")
            ' Blank or whitespace-only names add nothing, and cancelling the input box returns an
            ' empty string, so it adds nothing either.
            If strNew.Trim <> String.Empty Then
                ' Grid edits are copied into the list first because LoadLanguages rebuilds the
                ' grid from the list alone.
                KeepGridState()
                ' A new language starts unticked and with no characters.
                clsLanguages.Add(False, strNew, String.Empty)
                LoadLanguages()
            End If
            Me.Topmost = blTopmost
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub cmnuRemove_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim strLang As String
            ' Tag holds the language name that LoadLanguages put on the menu item.
            strLang = CType(sender.tag, String)
            If MessageBox.Show($"Remove language {strLang}?", "DpCharTool", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                KeepGridState()
                clsLanguages.Remove(strLang)
                LoadLanguages()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuRename_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim blTopmost As Boolean
            Dim strOld As String
            Dim strNew As String
            blTopmost = Me.Topmost
            strOld = CType(sender.tag, String)
            Me.Topmost = False
            strNew = InputBox($"New name for language {strOld}?")
            ' Grid state is kept while the entries still have their old names; the grid is rebuilt
            ' even when the new name is blank, and then only the kept edits show.
            KeepGridState()
            If strNew.Trim <> String.Empty Then
                clsLanguages.Rename(strOld, strNew)
            End If
            LoadLanguages()
            Me.Topmost = blTopmost
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the grid's ticks and characters into clsLanguages, so that LoadLanguages keeps them.
    ''' Index ii is the check box and ii + 1 its text box, as in btnOK_Click.
    ''' </summary>
    Private Sub KeepGridState()
        Dim chk As CheckBox
        Dim lang As clsLanguages.StructLang
        For ii As Integer = 0 To grdLang.Children.Count - 1 Step 2
            chk = CType(grdLang.Children(ii), CheckBox)
            ' Each check box's caption is the key of its entry, and the updated entry is written
            ' back under that same key.
            lang = clsLanguages.LanguageList(CStr(chk.Content))
            lang.Checked = chk.IsChecked.Value
            lang.Characters = CType(grdLang.Children(ii + 1), TextBox).Text
            clsLanguages.LanguageList(CStr(chk.Content)) = lang
        Next
    End Sub

    Private Sub LoadLanguages()
        Try
            Dim lang As clsLanguages.StructLang
            Dim chk As CheckBox

            ' Children are added in pairs, check box then text box, which is the even/odd layout
            ' that btnOK_Click and KeepGridState read back.
            grdLang.Children.Clear()
            For ii As Integer = 0 To clsLanguages.LanguageList.Count - 1
                lang = clsLanguages.LanguageList.Values(ii)
                chk = New CheckBox With {.Content = lang.Language}
                chk.IsChecked = lang.Checked
                ' Each language gets a new auto-height row, and RowDefinitions.Count - 1 is that
                ' row, where both controls of the pair go.
                grdLang.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(1, GridUnitType.Auto)})
                Grid.SetRow(chk, grdLang.RowDefinitions.Count - 1)
                Grid.SetColumn(chk, 0)
                Dim cmnu As New ContextMenu
                ' Rename and Remove carry the language name in Tag for their handlers, while Add
                ' needs none.
                Dim mnuItem As New MenuItem With {.Header = "Rename", .Tag = lang.Language}
                cmnu.Items.Add(mnuItem)
                mnuItem = New MenuItem With {.Header = "Remove", .Tag = lang.Language}
                cmnu.Items.Add(mnuItem)
                mnuItem = New MenuItem With {.Header = "Add new language"}
                cmnu.Items.Add(mnuItem)
                chk.ContextMenu = cmnu
                AddHandler CType(cmnu.Items(0), MenuItem).Click, AddressOf cmnuRename_Click
                AddHandler CType(cmnu.Items(1), MenuItem).Click, AddressOf cmnuRemove_Click
                AddHandler CType(cmnu.Items(2), MenuItem).Click, AddressOf cmnuAdd_Click
                grdLang.Children.Add(chk)
                Dim txt As TextBox
                txt = New TextBox With {.Text = lang.Characters}
                Grid.SetRow(txt, grdLang.RowDefinitions.Count - 1)
                Grid.SetColumn(txt, 1)
                grdLang.Children.Add(txt)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub WinLangs_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            LoadLanguages()
            ' The snapshot is taken after the grid is built, so Cancel and closing return to the
            ' list as it was when the dialog opened.
            clsLanguages.SaveState()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnReset_Click(sender As Object, e As RoutedEventArgs) Handles btnReset.Click
        If MessageBox.Show("Reset the language list to its initial state?", "DpCharTool", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            ' Edits made in the grid are not copied back first, so they are lost when the grid is
            ' rebuilt from the reloaded list.
            clsLanguages.Load(True)
            LoadLanguages()
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
