' Stand-in for the Profiler program (not to be had here). Usage: Profiler.exe edit|select ID
' Prints what it was asked and appends it to Profiler.log beside itself.
Imports System.IO

Module Profiler

    Sub Main(args As String())
        Dim Request = String.Join(" ", args)
        Console.WriteLine($"Profiler stand-in: {Request}")
        File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profiler.log"), Request & Environment.NewLine)
    End Sub

End Module
