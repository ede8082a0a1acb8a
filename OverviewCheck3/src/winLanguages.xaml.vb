' Lists the keys of AvaliableLanguages, which the caller must fill before the window loads; being
' a SortedList, they appear in key order.
Option Explicit On
Imports System.Windows

Public Class winLanguages
    Public AvaliableLanguages As New SortedList(Of String, String)

    Private Sub winLanguages_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        For Each lang As String In AvaliableLanguages.Keys
            Me.lstLanguages.Items.Add(lang)
        Next
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
