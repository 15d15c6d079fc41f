Imports System.IO
Imports Newtonsoft.Json

Public Class clsLanguages
  Private Const FileName As String = "Languages.json"

  Public Shared LanguageList As Dictionary(Of String, StructLang)

  ''' <summary>
  ''' The copy that SaveState takes and RestoreState puts back.
  ''' </summary>
  Private Shared SavedList As Dictionary(Of String, StructLang)


  Public Structure StructLang
    Dim Language As String
    ''' <summary>
    ''' Only checked languages are listed in the main window's combo box.
    ''' </summary>
    Dim Checked As Boolean
    ''' <summary>
    ''' Each character becomes one button after case conversion, so "Aa" gives two "A" buttons while
    ''' Shift is held.
    ''' </summary>
    Dim Characters As String
    Dim [Static] As Boolean 'Built in - cannot be deleted
  End Structure

  ''' <summary>
  ''' With Reset True, or a missing file, or JSON that deserializes to Nothing, the built-in
  ''' languages are rebuilt and written back. If reading throws, the error is shown and LanguageList
  ''' stays Nothing.
  ''' </summary>
  Public Shared Function Load(Reset As Boolean) As Boolean
    Try
      Dim path As String = ConstructFilePath()

      ' Cleared first so that a reset or an empty file falls through to the defaults below.
      LanguageList = Nothing

      If Reset = False Then
        If File.Exists(path) Then
          LanguageList = JsonConvert.DeserializeObject(Of Dictionary(Of String, StructLang))(File.ReadAllText(path))
        End If
      End If

      If LanguageList Is Nothing Then
        LanguageList = New Dictionary(Of String, StructLang)

        AddBulgarian()
        AddEnglish()
        AddFrench()
        AddGerman()
        AddPolish()
        AddRussian()

        ' File.WriteAllText does not create the data folder, so it must already exist. Save only
        ' shows a failure and does not rethrow it.
        Save()

      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Function

  Public Shared Sub Save()
    Try
      Dim json As String = JsonConvert.SerializeObject(LanguageList, Formatting.Indented)

      File.WriteAllText(ConstructFilePath(), json)
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Added languages are never built in. Dictionary.Add throws on a name that is already there,
  ''' and the caller shows the error.
  ''' </summary>
  Public Shared Sub Add(Checked As Boolean, Language As String, Characters As String)
    Dim struct As New StructLang
    With struct
      .Language = Language
      .Characters = Characters
      .Checked = Checked
      .[Static] = False
    End With

    LanguageList.Add(struct.Language, struct)
  End Sub

  Public Shared Sub Clear()
    LanguageList.Clear()
  End Sub

  ''' <summary>
  ''' A built-in language stays.
  ''' </summary>
  Public Shared Sub Remove(Language As String)
    If LanguageList(Language).[Static] = False Then
      LanguageList.Remove(Language)
    End If
  End Sub

  ''' <summary>
  ''' The entry is added under the new name before the old one goes, so a name that is already
  ''' there throws and nothing is lost. Tick, characters and [Static] stay.
  ''' </summary>
  Public Shared Sub Rename(OldName As String, NewName As String)
    Dim struct As StructLang = LanguageList(OldName)
    struct.Language = NewName

    LanguageList.Add(NewName, struct)
    LanguageList.Remove(OldName)
  End Sub

  ''' <summary>
  ''' StructLang is a value type, so a new dictionary over the same entries is a full copy.
  ''' </summary>
  Public Shared Sub SaveState()
    SavedList = New Dictionary(Of String, StructLang)(LanguageList)
  End Sub

  ''' <summary>
  ''' Saved too, since Reset has already written the built-in languages to the file.
  ''' </summary>
  Public Shared Sub RestoreState()
    LanguageList = New Dictionary(Of String, StructLang)(SavedList)
    Save()
  End Sub

  Private Shared Sub AddLang(Language As String, Characters As String)
    Try
      Dim struct As New StructLang
      With struct
        .Language = Language
        .Characters = Characters
        .Checked = True
        .[Static] = True
      End With

      ' Dictionary.Add throws on a duplicate name, so built-in names must be distinct. Each
      ' language has its own Try, so the others are still added.
      LanguageList.Add(struct.Language, struct)

    Catch ex As Exception
      clsError.ShowError(ex)

    End Try
  End Sub

  Private Shared Sub AddBulgarian()
    Try
      AddLang("Bulgarian", "аБвГгДдЕеЖжЗзИиЙйКкЛлмНнОоПпРСсТтУуФфХУчЩщЪЯюЬьЯя")
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Sub AddEnglish()
    Try
      AddLang("English", "AaBbCcDdEeFfGgHhIiJjKkLlMmNnOoPpQqRrSsTtUuVvWwXxYyZz¿?¡!")
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Sub AddFrench()
    Try
      AddLang("French", "AaÀÆæBbCcÇçDdEeÉÈÊËFfGgHhIiÎÏJjKkLlMmNnÑOoŒÖÛPpQqRrSsTtUuÙÜVvWwXxYyZz")
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Sub AddGerman()
    Try
      AddLang("German", "AaÄäBbCcDdEeFfGgHhIiJjKkLlMmNnOoÖöPpQqRrSsẞßTtUuÜüVvWwXxYyZz")
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Sub AddPolish()
    Try
      AddLang("Polish", "aąbcćdeęfghijkłlmnńoópqrsśtuvwxyzżź")
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Sub AddRussian()
    Try
      AddLang("Russian", "АаБбВвГгДдЕеЁёЖжЗзИиЙйКкЛлМмНнОоПпРрСсТтУуФфХхЦцЧчШшЩщЪъЫыЬьЭэЮюЯя")
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  Private Shared Function ConstructFilePath() As String
    Dim dir As String = Path.Combine(My.Application.Info.DirectoryPath, "data")
    Return Path.Combine(dir, FileName)
  End Function

End Class
