Imports System.IO

''' <summary>
''' Maps a locality to its language with LanguageCrossreference.csv ("locality;language" lines,
''' edited by winEditLanguages), and lists the dictionaries beside the program.
''' </summary>
Public Class clsLocalities

    Private Shared m_Localities As Dictionary(Of String, String)

    ''' <summary>
    ''' Returns the language with a hyphen, e.g. "United States" gives "en-US". A name that is not
    ''' a listed locality, such as a dictionary name "de_DE", is taken as a language itself.
    ''' </summary>
    Public Shared Function GetLang(Locality As String) As String
        If m_Localities Is Nothing Then LoadLocalityList()
        Dim Lang As String = Nothing
        If Locality Is Nothing OrElse Not m_Localities.TryGetValue(Locality, Lang) Then Lang = Locality
        Return Lang?.Replace("_", "-")
    End Function

    ''' <summary>
    ''' The names of the dictionaries in the Dictionaries folder that have both an .aff and a .dic
    ''' file, e.g. "en_US".
    ''' </summary>
    Public Shared Function GetDictionaries() As String()
        Dim DictDir = Path.Combine(My.Application.Info.DirectoryPath, "Dictionaries")
        If Not Directory.Exists(DictDir) Then Return {}
        Return Directory.GetFiles(DictDir, "*.dic").
            Where(Function(Dic) File.Exists(Path.ChangeExtension(Dic, ".aff"))).
            Select(Function(Dic) Path.GetFileNameWithoutExtension(Dic)).ToArray
    End Function

    ''' <summary>
    ''' Called after the file is edited, so the next lookup reads it again.
    ''' </summary>
    Public Shared Sub ResetLocalityList()
        m_Localities = Nothing
    End Sub

    Private Shared Sub LoadLocalityList()
        m_Localities = New Dictionary(Of String, String)
        Try
            Dim LangFile = Path.Combine(My.Application.Info.DirectoryPath, "LanguageCrossreference.csv")
            If Not File.Exists(LangFile) Then Return
            For Each Line In File.ReadAllLines(LangFile)
                Dim Values = Line.Split(";"c)
                If Values.Length > 1 Then m_Localities(Values(0)) = Values(1).Trim
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
