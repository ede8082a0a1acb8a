Imports System.IO
Imports System.Windows

''' <summary>
''' Keeps the main window's place and size between runs, in a file beside the program.
''' </summary>
Public Class clsWindowPosition

    Private Shared ReadOnly Property PositionFile As String
        Get
            Return Path.Combine(My.Application.Info.DirectoryPath, "WindowPosition.txt")
        End Get
    End Property

    ''' <summary>
    ''' Line: left;top;width;height;maximized. Without a file the window keeps its XAML size.
    ''' </summary>
    Public Shared Sub SetWindowPos()
        Try
            If Not File.Exists(PositionFile) Then Return
            Dim values = File.ReadAllText(PositionFile).Trim.Split(";"c)
            Dim win = Application.Current.MainWindow
            win.Left = CDbl(values(0))
            win.Top = CDbl(values(1))
            win.Width = CDbl(values(2))
            win.Height = CDbl(values(3))
            If CBool(values(4)) Then win.WindowState = WindowState.Maximized
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A maximized window stores its normal place, so it comes back there when restored.
    ''' </summary>
    Public Shared Sub SaveWindowPos()
        Try
            Dim win = Application.Current.MainWindow
            Dim r = win.RestoreBounds
            If r.IsEmpty Then r = New Rect(win.Left, win.Top, win.Width, win.Height)
            File.WriteAllText(PositionFile, String.Join(";", r.Left, r.Top, r.Width, r.Height,
                                                        win.WindowState = WindowState.Maximized))
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
