' Holds program-wide settings as shared properties and keeps them between runs in Settings.xml in
' the program's directory. LoadSettings reads that file, if there is one, and overwrites each
' property whose element it finds. SaveSettings writes every stored property back as one element
' under a Settings root. JolieAvailable is the only public property neither written nor read.
' Errors in either direction go to clsError.ShowError and are not rethrown.
Imports System.IO

''' <summary>
''' The program's settings, kept in a file beside the program between runs.
''' </summary>
Public Class clsSettings

    Private Const SettingsFileName As String = "Settings.xml"

    Public Shared Property StartNumber As Integer
    Public Shared Property ShowAll As Boolean
    Public Shared Property ImagePath As String = String.Empty
    Public Shared Property Command As String = String.Empty
    Public Shared Property AutoVerify As Boolean
    Public Shared Property GreenLining As Boolean = True
    Public Shared Property FontSize As Double = 12
    Public Shared Property IPAddress As String = "127.0.0.1"
    Public Shared Property PortNum As Integer = 8080
    Public Shared Property Highest As Integer
    Public Shared Property LastUsedFile As String = String.Empty
    Public Shared Property Notes As String = String.Empty
    ''' <summary>
    ''' Defaults to the built-in update list address in clsUpdate. A VersionFile element in the
    ''' settings file replaces it, and clsUpdate.BuildDictionary reads this property, not the
    ''' constant.
    ''' </summary>
    Public Shared Property VersionFile As String = clsUpdate.VersionFile
    ''' <summary>
    ''' Set at start when the helper service answers; not stored.
    ''' </summary>
    Public Shared Property JolieAvailable As Boolean

    Private Shared ReadOnly Property SettingsFile As String
        Get
            ' Built from the assembly's directory, so the settings file moves with the program.
            Return Path.Combine(My.Application.Info.DirectoryPath, SettingsFileName)
        End Get
    End Property

    ''' <summary>
    ''' A setting missing from the file keeps its current value.
    ''' </summary>
    Public Shared Sub LoadSettings()
        Try
            ' With no file yet, every property keeps the default set in its declaration.
            If Not File.Exists(SettingsFile) Then Return
            Dim xe = XElement.Load(SettingsFile)
            ' The Integer? conversion yields Nothing for a missing element, so If keeps the
            ' current value. A present but non-numeric element such as
            ' <StartNumber>abc</StartNumber> throws FormatException, and every setting after it in
            ' this list stays unread.
            StartNumber = If(CType(xe.Element("StartNumber"), Integer?), StartNumber)
            ShowAll = If(CType(xe.Element("ShowAll"), Boolean?), ShowAll)
            ' The string conversion gives Nothing only for a missing element. An empty element
            ' gives "", which replaces the current value.
            ImagePath = If(CStr(xe.Element("ImagePath")), ImagePath)
            Command = If(CStr(xe.Element("Command")), Command)
            AutoVerify = If(CType(xe.Element("AutoVerify"), Boolean?), AutoVerify)
            GreenLining = If(CType(xe.Element("GreenLining"), Boolean?), GreenLining)
            FontSize = If(CType(xe.Element("FontSize"), Double?), FontSize)
            IPAddress = If(CStr(xe.Element("IPAddress")), IPAddress)
            PortNum = If(CType(xe.Element("PortNum"), Integer?), PortNum)
            Highest = If(CType(xe.Element("Highest"), Integer?), Highest)
            LastUsedFile = If(CStr(xe.Element("LastUsedFile")), LastUsedFile)
            Notes = If(CStr(xe.Element("Notes")), Notes)
            VersionFile = If(CStr(xe.Element("VersionFile")), VersionFile)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub SaveSettings()
        Try
            ' XElement writes numbers and Booleans in XML's invariant format, which is the format
            ' the nullable conversions in LoadSettings parse back.
            Dim xe As New XElement("Settings",
                New XElement("StartNumber", StartNumber),
                New XElement("ShowAll", ShowAll),
                New XElement("ImagePath", ImagePath),
                New XElement("Command", Command),
                New XElement("AutoVerify", AutoVerify),
                New XElement("GreenLining", GreenLining),
                New XElement("FontSize", FontSize),
                New XElement("IPAddress", IPAddress),
                New XElement("PortNum", PortNum),
                New XElement("Highest", Highest),
                New XElement("LastUsedFile", LastUsedFile),
                New XElement("Notes", Notes),
                New XElement("VersionFile", VersionFile))
            ' Replaces the whole file, so elements not listed above are lost.
            xe.Save(SettingsFile)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
