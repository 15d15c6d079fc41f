Imports System.IO
Imports Xunit

''' <summary>
''' clsLanguages as MainWindow and WinLangs call it, on data/Languages.json beside DpCharTool.exe.
''' </summary>
Public Class LanguagesTests
  ''' <summary>
  ''' Path of the JSON file the tests expect clsLanguages to read and write; every test starts
  ''' without it, so Load(False) begins from the built-in list.
  ''' </summary>
  Private ReadOnly DataFile As String

  ''' <summary>
  ''' xUnit makes a new instance for each test, so this runs before every one of them.
  ''' </summary>
  Public Sub New()
    Dim dir As String = Path.Combine(Path.GetDirectoryName(GetType(clsLanguages).Assembly.Location), "data")
    Directory.CreateDirectory(dir)
    DataFile = Path.Combine(dir, "Languages.json")
    ' File.Delete does nothing when the file is missing, so a first run needs no check.
    File.Delete(DataFile)
  End Sub

  ''' <summary>
  ''' Assert.Equal compares these arrays item by item, so the key order after a first start or reset
  ''' is checked as well as the names.
  ''' </summary>
  Private Shared ReadOnly BuiltIn As String() = {"Bulgarian", "English", "French", "German", "Polish", "Russian"}

  <Fact>
  Public Sub FirstStartWritesTheBuiltInLanguagesTicked()
    clsLanguages.Load(False)

    Assert.Equal(BuiltIn, clsLanguages.LanguageList.Keys.ToArray())
    Assert.All(clsLanguages.LanguageList.Values, Sub(l) Assert.True(l.Checked AndAlso l.Static))
    Assert.True(File.Exists(DataFile))
  End Sub

  <Fact>
  Public Sub OkRebuildsTheListFromTheRowsAndSavesIt()
    clsLanguages.Load(False)

    clsLanguages.Clear()
    clsLanguages.Add(True, "Czech", "čďěňřšťůž")
    clsLanguages.Add(False, "English", "Aa")
    ' Save followed by Load(False) reads the list back from disk, so the asserts check what was
    ' written and not only what is in memory.
    clsLanguages.Save()
    clsLanguages.Load(False)

    Assert.Equal({"Czech", "English"}, clsLanguages.LanguageList.Keys.ToArray())
    Assert.True(clsLanguages.LanguageList("Czech").Checked)
    Assert.Equal("čďěňřšťůž", clsLanguages.LanguageList("Czech").Characters)
    Assert.False(clsLanguages.LanguageList("English").Checked)
    Assert.Equal("Aa", clsLanguages.LanguageList("English").Characters)
  End Sub

  <Fact>
  Public Sub CancelPutsBackTheListAsTheDialogOpenedIt()
    clsLanguages.Load(False)
    clsLanguages.Add(False, "Czech", String.Empty)
    ' A snapshot of the key/value pairs, so the later compares check both the names and their
    ' order.
    Dim before = clsLanguages.LanguageList.ToArray()

    clsLanguages.SaveState()
    clsLanguages.Rename("English", "British")
    clsLanguages.Remove("Czech")
    ' The reset comes between SaveState and RestoreState, so RestoreState must undo the rename,
    ' the removal and the reset together.
    clsLanguages.Load(True)
    clsLanguages.RestoreState()

    Assert.Equal(before, clsLanguages.LanguageList.ToArray())
    ' The reload shows the restored list is also what is on disk.
    clsLanguages.Load(False)
    Assert.Equal(before, clsLanguages.LanguageList.ToArray())
  End Sub

  <Fact>
  Public Sub ResetBringsBackTheBuiltInLanguages()
    clsLanguages.Load(False)
    clsLanguages.Clear()
    clsLanguages.Add(True, "Czech", "č")
    clsLanguages.Save()

    ' The reload afterwards expects Load(True) to replace the saved Czech-only list as well as the
    ' one in memory.
    clsLanguages.Load(True)

    Assert.Equal(BuiltIn, clsLanguages.LanguageList.Keys.ToArray())
    clsLanguages.Load(False)
    Assert.Equal(BuiltIn, clsLanguages.LanguageList.Keys.ToArray())
  End Sub

  <Fact>
  Public Sub RenameKeepsTickAndCharactersAndRefusesATakenName()
    clsLanguages.Load(False)
    Dim english = clsLanguages.LanguageList("English")

    clsLanguages.Rename("English", "British")

    Dim lang = clsLanguages.LanguageList("British")
    Assert.False(clsLanguages.LanguageList.ContainsKey("English"))
    Assert.Equal("British", lang.Language)
    Assert.True(lang.Checked AndAlso lang.Static)
    Assert.Equal(english.Characters, lang.Characters)

    ' A rename onto a taken name must throw and leave the renamed entry as it was.
    Assert.ThrowsAny(Of ArgumentException)(Sub() clsLanguages.Rename("British", "French"))
    Assert.Equal(english.Characters, clsLanguages.LanguageList("British").Characters)
  End Sub

  <Fact>
  Public Sub RemoveDropsAnAddedLanguageAndKeepsABuiltInOne()
    clsLanguages.Load(False)
    clsLanguages.Add(False, "Czech", String.Empty)

    clsLanguages.Remove("Czech")
    ' Removing a Static language is expected to do nothing and not throw.
    clsLanguages.Remove("English")

    Assert.Equal(BuiltIn, clsLanguages.LanguageList.Keys.ToArray())
  End Sub

  <Fact>
  Public Sub AddRefusesANameThatIsThere()
    clsLanguages.Load(False)

    Assert.ThrowsAny(Of ArgumentException)(Sub() clsLanguages.Add(False, "English", String.Empty))
    ' After the refused Add, the entry under that key is still the Static built-in one.
    Assert.True(clsLanguages.LanguageList("English").Static)
  End Sub
End Class
