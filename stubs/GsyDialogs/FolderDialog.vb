' Stand-in for the GsyDialogs library (not to be had here): a FolderDialog with the members
' winSettings calls, picking the folder with the Windows Forms folder browser, which runs under
' Mono too.
Imports System.Windows.Forms

Public Class FolderDialog

    Public Property InitialFolder As String
    Public Property Description As String
    Public Property SelectedFolder As String

    ''' <summary>
    ''' True when a folder was picked; SelectedFolder then holds it.
    ''' </summary>
    Public Function ShowDialog() As Boolean
        Using dlg As New FolderBrowserDialog With {.SelectedPath = InitialFolder, .Description = Description}
            If dlg.ShowDialog() <> DialogResult.OK Then Return False
            SelectedFolder = dlg.SelectedPath
            Return True
        End Using
    End Function

End Class
