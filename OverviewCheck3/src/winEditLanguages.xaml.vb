' Loads semicolon-separated locality/language pairs from a CSV beside the executable into a
' DataTable shown in the dgLang grid, and writes them back only when OK is pressed; Cancel closes
' without saving. Each row change is checked against a language-code pattern, failing rows get a
' RowError and a pink background, and OK stays disabled while any row is flagged.
Option Explicit On
Imports System.Windows
Imports System.Windows.Controls
Imports System.Data
Imports System.IO

Public Class winEditLanguages

    Private cLangFile As String = String.Format("{0}\LanguageCrossreference.csv", My.Application.Info.DirectoryPath)
    Public m_DataTable As DataTable

    Private Sub winEditLanguages_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try

            m_DataTable = New DataTable()

            m_DataTable.Columns.Add("Locality")
            ' Locality is read-only, so only the Language code can be edited in the grid.
            m_DataTable.Columns(0).ReadOnly = True
            m_DataTable.Columns.Add("Language")

            Dim aLang As String() = File.ReadAllLines(cLangFile)
            For Each line As String In aLang
                ' Lines without ";" are skipped; any field after the second is dropped, e.g.
                ' "United States;en_US;English" gives Locality "United States", Language "en_US".
                If line.Contains(";") Then
                    Dim values As String() = line.Split(";")
                    Dim row As DataRow = m_DataTable.NewRow()
                    row(0) = values(0)
                    row(1) = values(1)
                    m_DataTable.Rows.Add(row)
                End If
            Next line

            dgLang.ItemsSource = m_DataTable.DefaultView

            ' The handler is attached after loading, so rows read from the file are not validated;
            ' only later edits are.
            AddHandler m_DataTable.RowChanging, AddressOf m_DataTable_RowChanging
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub SaveLanguageFile()
        Try
            Dim saveList As New List(Of String)
            For Each row As DataRow In m_DataTable.Rows
                ' Writes each row as Locality;Language, the same two-field shape the loader reads.
                saveList.Add(String.Format("{0};{1}", row(0), row(1)))
            Next

            IO.File.WriteAllLines(cLangFile, saveList.ToArray)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        SaveLanguageFile()
        Me.DialogResult = True
    End Sub

    Private Sub m_DataTable_RowChanging(sender As Object, e As DataRowChangeEventArgs)
        Try

            ' Requires the code to start with two lowercase letters, an underscore and two
            ' uppercase letters, e.g. "en_US" passes and "EN_us" is marked.
            Dim regex As New System.Text.RegularExpressions.Regex("^[a-z]{2}_[A-Z]{2}")
            Dim txt As String = e.Row.ItemArray(1)
            Dim row As DataGridRow = dgLang.ItemContainerGenerator.ContainerFromIndex(dgLang.SelectedIndex)
            If Not regex.IsMatch(txt) Then
                e.Row.RowError = "Incorrect code format"
                row.Background = Media.Brushes.Pink
                row.ToolTip = "Incorrect code format"
            Else
                e.Row.RowError = Nothing
                row.Background = Media.Brushes.White
                row.ToolTip = Nothing

            End If
            ' OK is re-enabled only when no row in the table still carries a RowError.
            Me.btnOK.IsEnabled = Not m_DataTable.HasErrors

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
