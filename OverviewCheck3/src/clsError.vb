Public Class clsError

    Public Shared Sub ShowError(ex As Exception)

        ' Shown modally, so the caller waits until the error window is closed.
        Dim win As New winError(ex)
        win.ShowDialog()

    End Sub

End Class
