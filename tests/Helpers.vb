' Lets tests load a collection synchronously. LoadCollection starts ProData's load, blocks until
' RunWorkerCompleted fires, and returns the event arguments through ByRef.
Imports System.ComponentModel
Imports System.Threading
Imports ProfilerData

''' <summary>
''' Loads a collection as MainWindow does and waits for the completed event.
''' </summary>
Module Helpers

    Function DataFile(Name As String) As String
        Return Path.Combine(TestContext.CurrentContext.TestDirectory, "data", Name)
    End Function

    Function LoadCollection(FileName As String, ByRef Completed As RunWorkerCompletedEventArgs) As ProData
        Dim Data As New ProData
        Dim Done As New ManualResetEventSlim
        Dim Result As RunWorkerCompletedEventArgs = Nothing
        ' The handler is attached before Load, so a completion raised at once is not missed.
        AddHandler Data.RunWorkerCompleted, Sub(s, e)
                                                Result = e
                                                Done.Set()
                                            End Sub
        Data.Load(FileName, "")
        ' Waits ten seconds at most, so a load that never completes fails the test instead of
        ' hanging it.
        Assert.That(Done.Wait(10000), "the load did not complete")
        Completed = Result
        Return Data
    End Function

End Module
