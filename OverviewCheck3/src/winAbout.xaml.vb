Option Explicit On
Imports System.Windows

''' <summary>
''' Shows the program's name and version, and whether a newer version is listed.
''' </summary>
Public Class winAbout

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            Dim aInfo = My.Application.Info
            txtProgram.Text = aInfo.ProductName
            txtVersion.Text = String.Format("Version {0}.{1}.{2}", aInfo.Version.Major, aInfo.Version.Minor, aInfo.Version.Build)
            ' CheckUpdate gives an empty string unless a newer version is listed.
            Dim newVersion = clsUpdate.CheckUpdate()
            txtUpdate.Text = If(newVersion = String.Empty, "No newer version found.", $"Version {newVersion} is available.")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
