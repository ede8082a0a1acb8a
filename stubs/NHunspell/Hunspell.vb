' Stand-in for the NHunspell library (not to be had here): the Hunspell members OverviewCheck3
' calls, handing the checking on to the WeCantSpell.Hunspell package, which reads the same .aff
' and .dic files.
Imports WeCantSpell.Hunspell

Public Class Hunspell

    Private ReadOnly m_Words As WordList

    Public Sub New(affFile As String, dictFile As String)
        m_Words = WordList.CreateFromFiles(dictFile, affFile)
    End Sub

    Public Function Spell(word As String) As Boolean
        Return m_Words.Check(word)
    End Function

    Public Function Suggest(word As String) As List(Of String)
        Return m_Words.Suggest(word).ToList
    End Function

    ''' <summary>
    ''' Adds a word to this instance only, for as long as it lives.
    ''' </summary>
    Public Function Add(word As String) As Boolean
        Return m_Words.Add(word)
    End Function

End Class
