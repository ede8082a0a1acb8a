' Runs clsJolie and clsProfiler against the helper executables found in the test directory. Each
' test points clsSettings at a free local port or at the Profiler executable. It then checks the
' status codes, the answer bodies or the log file that the helpers produce.
Imports System.Net
Imports System.Net.Sockets
Imports OverviewCheck3

''' <summary>
''' clsJolie against the Jolie stand-in, and clsProfiler starting the Profiler stand-in.
''' </summary>
Public Class OutsideProgramTests

    Private Shared ReadOnly AppDir As String = TestContext.CurrentContext.TestDirectory

    Private Shared Function StartProgram(Exe As String, Arguments As String) As Process
        ' Under Mono a .exe cannot be started directly, so it is passed to the mono command with
        ' its path quoted.
        If Type.GetType("Mono.Runtime") Is Nothing Then Return Process.Start(Exe, Arguments)
        Return Process.Start("mono", $"""{Exe}"" {Arguments}")
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system pick a free port; once Stop runs, that port is free again but
        ' nothing holds it until Jolie binds to it.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    <Test>
    Public Sub JolieGivesVersionOverviewAndSetsIt()
        Dim Collection = Path.Combine(Path.GetTempPath, "jolie-collection.xml")
        ' setdata rewrites the collection, so the test works on a temporary copy and leaves
        ' data/collection.xml unchanged for the other tests.
        File.Copy(DataFile("collection.xml"), Collection, True)
        clsSettings.IPAddress = "127.0.0.1"
        clsSettings.PortNum = FreePort()
        Using Jolie = StartProgram(Path.Combine(AppDir, "Jolie.exe"), $"{clsSettings.PortNum} ""{Collection}""")
            Try
                Dim Ver As Version = New Version()
                ' The helper needs time to start listening. Until then Ping gives 0.0, so up to 50
                ' tries are made 100 ms apart, and Major > 0 marks the first real answer.
                For Attempt = 1 To 50
                    Ver = clsJolie.Ping()
                    If Ver.Major > 0 Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Assert.That(Ver >= New Version(1, 23), [Is].True)

                ' The helper reads only cmd and pid for xml, so the extra raw and sync pairs must
                ' not change the answer.
                Dim Fetched = clsJolie.GetResult("?cmd=""xml""&pid=""1001.4""&raw=""true""&sync=""now""")
                Assert.That(Fetched.HTTPResult, [Is].EqualTo("200"))
                Assert.That(XDocument.Parse(Fetched.RawData).Element("DVD").Element("Overview").Value, Does.StartWith("Zorg must save"))

                Dim TempFile = Path.GetTempFileName
                ' WriteAllLines ends the file with a line break; the helper trims trailing CR and
                ' LF, so the overview equals the text without it.
                File.WriteAllLines(TempFile, {"Zorg saves the village."})
                Dim SetResult = clsJolie.GetResult($"?cmd=""setdata""&pid=""1001.4""&field=""overview""&file=""{TempFile}""")
                Assert.That(SetResult.HTTPResult, [Is].EqualTo("200"))
                Dim Again = clsJolie.GetResult("?cmd=""xml""&pid=""1001.4""")
                Assert.That(XDocument.Parse(Again.RawData).Element("DVD").Element("Overview").Value, [Is].EqualTo("Zorg saves the village."))

                Dim Unknown = clsJolie.GetResult("?cmd=""xml""&pid=""9999""")
                ' An unknown pid makes the helper answer "400 Unknown profile", and GetResult
                ' keeps only the code.
                Assert.That(Unknown.HTTPResult, [Is].EqualTo("400"))
            Finally
                ' The helper loops forever, so it has to be killed even when an assertion fails.
                Jolie.Kill()
            End Try
        End Using
    End Sub

    <Test>
    Public Sub UnreachableJolieGivesNoVersion()
        clsSettings.IPAddress = "127.0.0.1"
        ' Nothing listens on a fresh port, so the connection fails: Ping gives 0.0, HTTPResult
        ' stays empty and Description holds the exception message.
        clsSettings.PortNum = FreePort()
        Assert.That(clsJolie.Ping(), [Is].EqualTo(New Version()))
        Dim Result = clsJolie.GetResult("?cmd=""xml""&pid=""1001.4""")
        Assert.That(Result.HTTPResult, [Is].Not.EqualTo("200"))
        Assert.That(Result.Description, [Is].Not.Empty)
    End Sub

    <Test>
    Public Sub ProfilerReceivesTheProfileToEdit()
        Dim Log = Path.Combine(AppDir, "Profiler.log")
        File.Delete(Log)
        ' The Profiler helper appends each request to Profiler.log in its own directory, which is
        ' AppDir here; the log is deleted first so only this test's lines are compared.
        clsSettings.Command = Path.Combine(AppDir, "Profiler.exe")
        Dim Profile As New ProfilerData.clsProfile With {.ID = "1001.4"}
        clsProfiler.EditProfile(Profile.ID)
        Assert.That(clsProfiler.txtMessage, Does.Contain("edit 1001.4"))
        ' IsOpen turns False once the started edit process has exited; this waits up to ten
        ' seconds for that.
        For Attempt = 1 To 100
            If Not clsEditWindow.IsOpen(Profile) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.That(clsEditWindow.IsOpen(Profile), [Is].False)
        clsProfiler.SelectProfile("1002.4")
        ' SelectProfile keeps no process to wait on, so a fixed pause gives the helper time to
        ' write its line.
        Threading.Thread.Sleep(1500)
        Assert.That(File.ReadAllLines(Log), [Is].EqualTo({"edit 1001.4", "select 1002.4"}))
    End Sub

End Class
