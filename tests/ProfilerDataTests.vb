' Loads data/collection.xml through LoadCollection and checks the box set links, dividers, cast
' counts and director of profile 1001.4. It also checks that a missing file is reported on
' Console.Error while the load still completes with no profiles.
Imports System.ComponentModel
Imports ProfilerData

Public Class ProfilerDataTests

    <Test>
    Public Sub LoadsCollectionWithBoxSetAndDividers()
        Dim Completed As RunWorkerCompletedEventArgs = Nothing
        Dim Data = LoadCollection(DataFile("collection.xml"), Completed)
        Assert.That(Completed.Cancelled, [Is].False)
        Assert.That(Data.ProfilerDictionary.Count, [Is].EqualTo(2))
        Dim Parent = Data.ProfilerDictionary("1001.4")
        Assert.That(Parent.IsBoxSetParent And Not Parent.IsBoxSetChild, [Is].True)
        Assert.That(Parent.BoxSetContents, [Is].EqualTo({"1002.4"}))
        Assert.That(Data.ProfilerDictionary("1002.4").IsBoxSetChild, [Is].True)
        Assert.That(Parent.Dividers.Select(Function(D) D.Section), [Is].EqualTo({"Cast", "Crew"}))
        Assert.That(Parent.NumberOfDividers, [Is].EqualTo(2))
        ' Cast keeps the divider entries beside the performers, so its length, 4, is larger than
        ' NumberOfCast, 2.
        Assert.That(Parent.Cast.Length, [Is].EqualTo(4))
        Assert.That(Parent.NumberOfCast, [Is].EqualTo(2))
        Assert.That(Parent.NumberOfUncredited, [Is].EqualTo(1))
        Assert.That(Parent.NumberOfVoiceOnly, [Is].EqualTo(1))
        Assert.That(Parent.Director, [Is].EqualTo({"Cora Dunn"}))
        ' The same collection written without indentation or line breaks loads every profile.
        Dim Unindented = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        ' Writing the same XML without line breaks checks that loading does not depend on
        ' whitespace between elements.
        File.WriteAllText(Unindented, Xml.Linq.XDocument.Load(DataFile("collection.xml")).ToString(Xml.Linq.SaveOptions.DisableFormatting))
        Assert.That(LoadCollection(Unindented, Completed).ProfilerDictionary.Keys, [Is].EquivalentTo({"1001.4", "1002.4"}))
    End Sub

End Class

Public Class ProfilerDataErrorTests

    <Test>
    Public Sub MissingFileIsReportedAndLoadStillCompletes()
        Dim Errors As New StringWriter
        Dim OldError = Console.Error
        ' clsError writes to Console.Error, so the test captures it there; the Finally puts the
        ' old writer back even if an assertion fails.
        Console.SetError(Errors)
        Try
            Dim Completed As RunWorkerCompletedEventArgs = Nothing
            Dim Data = LoadCollection(DataFile("missing.xml"), Completed)
            ' LoadCollection fails unless RunWorkerCompleted fires, so a missing file must still
            ' end the load, with no profiles.
            Assert.That(Data.ProfilerDictionary, [Is].Empty)
        Finally
            Console.SetError(OldError)
        End Try
        ' The reported exception text includes the name of the file that could not be read.
        Assert.That(Errors.ToString, Does.Contain("missing.xml"))
    End Sub

End Class
