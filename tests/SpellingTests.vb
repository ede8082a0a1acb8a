Imports NHunspell
Imports OverviewCheck3

''' <summary>
''' The parts the spelling jobs of MainWindow call, joined as CheckDictionary and SpellCheck join
''' them: the dictionary for the profile's locality, the added-words file and the known words.
''' </summary>
Public Class SpellingTests

    Private Shared ReadOnly AppDir As String = My.Application.Info.DirectoryPath

    Private Shared Function LoadSpeller(Locality As String) As Hunspell
        Dim Lang = clsLocalities.GetLang(Locality).Replace("-", "_")
        Return New Hunspell($"{AppDir}\Dictionaries/{Lang}.aff", $"{AppDir}\Dictionaries/{Lang}.dic")
    End Function

    <Test>
    Public Sub OverviewMarksOnlyUnknownWords()
        Dim Data = LoadCollection(DataFile("collection.xml"), Nothing)
        Dim Profile = Data.ProfilerDictionary("1001.4")
        Dim Known As New clsKnownWords
        Known.CollectAllWords(Profile)
        Dim Spell = LoadSpeller(Profile.ID_LocalityDesc)
        Dim Words = Profile.Overview.TrimEnd("."c).Split(" "c)
        Dim Unknown = Words.Where(Function(W) Not (Spell.Spell(W) OrElse Known.HasWord(W))).ToArray
        Assert.That(Unknown, [Is].EqualTo({"villige", "tyrrant"}))
    End Sub

    <Test>
    Public Sub SuggestionsAndAddedWords()
        Dim Spell = LoadSpeller("United States")
        Assert.That(Spell.Suggest("villige"), Does.Contain("village"))
        Assert.That(Spell.Spell("tyrrant"), [Is].False)
        Spell.Add("tyrrant")
        Assert.That(Spell.Spell("tyrrant"), [Is].True)
        ' Added to one instance only: a new load does not know it.
        Assert.That(LoadSpeller("United States").Spell("tyrrant"), [Is].False)
    End Sub

End Class
