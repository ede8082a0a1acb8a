' Tests the settings file, the locality lookup, the known words of a profile and the update check.
' The locality test edits LanguageCrossreference.csv in place and restores it in a Finally. It
' resets the cached list before and after, so other tests see the original mapping.
Imports OverviewCheck3
Imports ProfilerData

Public Class OverviewCheck3Tests

    Private Shared ReadOnly AppDir As String = My.Application.Info.DirectoryPath

    <Test>
    Public Sub SettingsSurviveSaveAndLoad()
        clsSettings.StartNumber = 57
        clsSettings.FontSize = 14
        clsSettings.Notes = "check 1001.4"
        clsSettings.SaveSettings()
        ' The values are changed after saving, so the asserts pass only if LoadSettings really
        ' reads the file back.
        clsSettings.StartNumber = 0
        clsSettings.FontSize = 10
        clsSettings.Notes = ""
        clsSettings.LoadSettings()
        Assert.That({clsSettings.StartNumber, clsSettings.FontSize}, [Is].EqualTo({57, 14}))
        Assert.That(clsSettings.Notes, [Is].EqualTo("check 1001.4"))
        ' The settings file is deleted so later runs start without it.
        File.Delete(Path.Combine(AppDir, "Settings.xml"))
    End Sub

    <Test>
    Public Sub LocalityLookupFollowsEditedFile()
        Dim CsvFile = Path.Combine(AppDir, "LanguageCrossreference.csv")
        Dim Original = File.ReadAllLines(CsvFile)
        ' Clears any list cached by an earlier test, so the lookup reads the current file.
        clsLocalities.ResetLocalityList()
        Assert.That(clsLocalities.GetLang("United States"), [Is].EqualTo("en-US"))
        ' "en_GB" is not a listed locality, so it is taken as the language itself and the
        ' underscore becomes a hyphen.
        Assert.That(clsLocalities.GetLang("en_GB"), [Is].EqualTo("en-GB"))
        Assert.That(clsLocalities.GetDictionaries, Does.Contain("en_US"))
        Try
            File.WriteAllLines(CsvFile, {"United States;de_DE"})
            ' The file has changed, but the cached list is kept until ResetLocalityList, so the
            ' old answer is still given.
            Assert.That(clsLocalities.GetLang("United States"), [Is].EqualTo("en-US"))
            clsLocalities.ResetLocalityList()
            Assert.That(clsLocalities.GetLang("United States"), [Is].EqualTo("de-DE"))
        Finally
            File.WriteAllLines(CsvFile, Original)
            clsLocalities.ResetLocalityList()
        End Try
    End Sub

    <Test>
    Public Sub KnownWordsComeFromTheProfile()
        Dim Data = LoadCollection(DataFile("collection.xml"), Nothing)
        Dim Known As New clsKnownWords
        Known.CollectAllWords(Data.ProfilerDictionary("1001.4"))
        ' "zorg" is found in lower case because the word set ignores case.
        Assert.That({"zorg", "Blom", "Kalt", "Dunn", "Pictures"}.All(AddressOf Known.HasWord), [Is].True)
        Assert.That(Known.HasWord("villige"), [Is].False)
        ' A profile with no cast, crew or studios adds only its title words.
        Dim Empty As New clsKnownWords
        Empty.CollectAllWords(Data.ProfilerDictionary("1002.4"))
        ' And evaluates both calls, so the check fails if "Extras" is missing or "Blom" leaked in
        ' from the other profile.
        Assert.That(Empty.HasWord("Extras") And Not Empty.HasWord("Blom"), [Is].True)
    End Sub

    <Test>
    Public Sub UpdateCheckReadsTheVersionsFile()
        Dim VersionsFile = Path.Combine(Path.GetTempPath, "Versions.txt")
        File.WriteAllLines(VersionsFile, {"OverviewCheck3 3.1.0", "broken line here"})
        ' A file URI keeps the check local; the second line of the file has no valid version.
        clsSettings.VersionFile = New Uri(VersionsFile).AbsoluteUri
        Assert.That(clsUpdate.CheckUpdate("OverviewCheck3", "3.0.0"), [Is].EqualTo("3.1.0"))
        Assert.That(clsUpdate.CheckUpdate("OverviewCheck3", "3.1.0"), [Is].Empty)
        ' Expects 3.10.0 to rank above the listed 3.1.0, so no update is offered.
        Assert.That(clsUpdate.CheckUpdate("OverviewCheck3", "3.10.0"), [Is].Empty)
        ' A versions file that does not exist is expected to give an empty answer, not an
        ' exception.
        clsSettings.VersionFile = New Uri(VersionsFile & ".none").AbsoluteUri
        Assert.That(clsUpdate.CheckUpdate("OverviewCheck3", "3.0.0"), [Is].Empty)
    End Sub

End Class
