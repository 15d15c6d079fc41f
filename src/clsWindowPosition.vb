' Keeps each window's size, position and size limits in a dictionary keyed by the window's Name,
' stored as indented JSON in the data folder beside the application. SetWindowPos reads the file
' on first use and applies a saved entry, or falls back to the window's SizeToContent resource.
' SaveWindowPos copies the window's current values into its entry and writes the whole dictionary
' back. Windows sharing a Name share one entry.
Imports System.IO
Imports Newtonsoft.Json

Public Class clsWindowPosition
  Private Const FileName As String = "WindowPos.json"

  ''' <summary>
  ''' HighX holds the window's MaxHeight and HighY its MaxWidth. SetWindowPos applies them again.
  ''' </summary>
  Public HighX As Double
  Public HighY As Double
  Public Left As Double
  Public Top As Double
  Public Height As Double
  Public Width As Double
  
  Public Structure StructPos

    Dim Window As String
    Dim clsWindowPos As clsWindowPosition

  End Structure

  ''' <summary>
  ''' It starts empty, so the first SetWindowPos call triggers LoadPos.
  ''' </summary>
  Public Shared WindowPos As New Dictionary(Of String, clsWindowPosition)

  Public Shared Sub LoadPos()
    Try
      ' Clearing first means a missing file, or one that deserializes to Nothing, ends in a fresh
      ' empty dictionary below.
      WindowPos = Nothing
      Dim path As String = ConstructFilePath()

      If File.Exists(path) Then
        WindowPos = JsonConvert.DeserializeObject(Of Dictionary(Of String, clsWindowPosition))(File.ReadAllText(path))
      End If

      If WindowPos Is Nothing Then
        WindowPos = New Dictionary(Of String, clsWindowPosition)
      End If

    Catch ex As Exception
      ' An unreadable file leaves no saved places, and the next save writes it anew.
      WindowPos = New Dictionary(Of String, clsWindowPosition)
      clsError.ShowError(ex)
    End Try
  End Sub

  Public Shared Sub SaveWindowPos(Win As Window)
    Try
      If WindowPos.Count = 0 Then
        Save()
      End If

      Dim winpos As clsWindowPosition

      ' A window seen for the first time gets a new entry, and since entries are class instances,
      ' the assignments below update the stored one.
      If WindowPos.Keys.Contains(Win.Name) = False Then
        winpos = New clsWindowPosition
        WindowPos.Add(Win.Name, winpos)
      Else
        winpos = WindowPos(Win.Name)
      End If

      winpos.Left = Win.Left
      winpos.Top = Win.Top
      winpos.Height = Win.Height
      winpos.Width = Win.Width

      ' Only positive limits are recorded, and otherwise the stored value stays as it was.
      If Win.MaxHeight > 0 Then
        winpos.HighX = Win.MaxHeight
      End If

      If Win.MaxWidth > 0 Then
        winpos.HighY = Win.MaxWidth
      End If

      Save()

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Public Shared Sub SetWindowPos(Win As Window)
    Try
      If WindowPos.Count = 0 Then
        LoadPos()
      End If

      If WindowPos.ContainsKey(Win.Name) Then
        Dim winPos As clsWindowPosition = WindowPos(Win.Name)

        ' A height of zero means none was stored, because new entries default to 0, so the window
        ' sizes itself from its resource instead.
        If winPos.Height > 0 Then
          Win.Height = winPos.Height
        Else
          Win.SizeToContent = CType(Win.FindResource("SizeToContent"), SizeToContent)
        End If

        If winPos.Width > 0 Then Win.Width = winPos.Width

        Win.Left = winPos.Left
        Win.Top = winPos.Top

        If winPos.HighX > 0 Then Win.MaxHeight = winPos.HighX
        If winPos.HighY > 0 Then Win.MaxWidth = winPos.HighY
      Else
        Win.SizeToContent = CType(Win.FindResource("SizeToContent"), SizeToContent)
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Sub Save()
    Try
      Dim json As String = JsonConvert.SerializeObject(WindowPos, Formatting.Indented)

      File.WriteAllText(ConstructFilePath(), json)
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Function ConstructFilePath() As String
    Dim dir As String = Path.Combine(My.Application.Info.DirectoryPath, "data")
    Return Path.Combine(dir, FileName)
  End Function

End Class
