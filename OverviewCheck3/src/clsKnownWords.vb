Imports ProfilerData

''' <summary>
''' Words that count as correct in one profile's overview although the dictionary lacks them: the
''' words of its titles, names, roles, studios and media companies.
''' </summary>
Public Class clsKnownWords

    Private ReadOnly m_Words As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)

    Public Sub CollectAllWords(Profile As clsProfile)
        Try
            Dim Texts As New List(Of String) From {Profile.Title, Profile.OriginalTitle}
            Texts.AddRange(Profile.Cast.SelectMany(Function(A) {A.FullName, A.Role, A.CreditedAs}))
            Texts.AddRange(Profile.Crew.SelectMany(Function(C) {C.FullName, C.CreditedAs}))
            Texts.AddRange(Profile.Studios)
            Texts.AddRange(Profile.MediaCompanies)
            For Each Line In Texts.Where(Function(T) Not String.IsNullOrEmpty(T))
                ' Letters, digits, hyphens and apostrophes stay inside a word, as in an overview.
                For Each Word In Line.Split(Line.Where(Function(c) Not Char.IsLetterOrDigit(c) AndAlso Not "-'’".Contains(c)).ToArray)
                    If Word.Length > 1 Then m_Words.Add(Word)
                Next
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Function HasWord(Word As String) As Boolean
        Return m_Words.Contains(Word)
    End Function

End Class
