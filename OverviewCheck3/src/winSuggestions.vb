' Lists the strings a caller places in the public suggestions field and shows a placeholder when
' the list is empty. Double-clicking an entry copies it to the clipboard and closes the window.
Imports System.Xaml
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup

Public Class winSuggestions

    ''' <summary>
    ''' Must be set before the window loads. If it is Nothing, loading throws and the error is
    ''' shown.
    ''' </summary>
    Public suggestions As List(Of String)

    Private Sub winSuggestions_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        Try
            For Each suggestion As String In suggestions
                lstSuggestions.Items.Add(suggestion)
            Next
            If suggestions.Count = 0 Then
                lstSuggestions.Items.Add("[no suggestions]")
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

    Private Sub lstSuggestions_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lstSuggestions.MouseDoubleClick

        Try

            If lstSuggestions.SelectedIndex > -1 Then
                ' The placeholder is an ordinary item, so double-clicking it copies that text too.
                Clipboard.SetDataObject(lstSuggestions.SelectedItem)
                Me.Close()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
