' Shows a caught exception with product name, version, time, OS and shortened error text, and can
' open a mail client prefilled with them. The exception passed to the constructor is read only on
' Loaded.
Option Explicit On
Imports System.Windows

Public Class winError

    Private m_Ex As Exception

    Public Sub New(ex As Exception)
        InitializeComponent()
        m_Ex = ex
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Dim aInfo = My.Application.Info
        txtProgram.Text = aInfo.ProductName

        txtVersion.Text = String.Format("{0}.{1}.{2}", aInfo.Version.Major, aInfo.Version.Minor, aInfo.Version.Build)

        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString

        txtOS.Text = My.Computer.Info.OSFullName


        txtError.Text = FilterErrorText(m_Ex.ToString)
    End Sub

    Private Function FilterErrorText(ErrorText As String) As String
        ' Splitting on CR alone leaves each following piece starting with its LF, so appending
        ' without a separator keeps the line breaks; the first line (the message) is kept, plus
        ' only stack lines with a .vb: source position.
        Dim errorlines As String() = ErrorText.Split(vbCr)
        Dim sb As New Text.StringBuilder
        sb.Append(errorlines(0))
        For Each line As String In errorlines
            If line.Contains(".vb:") Then
                sb.Append(line)
            End If

        Next
        Return sb.ToString
    End Function

    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click
        Try
            Dim email As String = "support@mailhost.example"
            Dim subject As String = String.Format("Error in {0}", txtProgram.Text)
            ' Escaping turns the LFs into %0A, which are widened to CRLF for the mail body.
            Dim body As String = String.Format("{0} ver. {1}%0D%0ATime: {2}%0D%0AOS: {3}%0D%0A%0D%0A{4}", txtProgram.Text, txtVersion.Text, txtTime.Text, txtOS.Text, Uri.EscapeDataString(txtError.Text).Replace("%0A", "%0D%0A"))
            Process.Start(String.Format("mailto:{0}?subject={1}&body={2}", email, subject, body))
        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            Close()
        End Try
    End Sub
End Class
