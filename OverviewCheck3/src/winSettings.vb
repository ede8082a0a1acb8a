' Dialog code that edits clsSettings. On load it copies the current settings into the controls. OK
' validates the input, writes it back and closes with DialogResult True, while Cancel closes with
' False. Changes stay in memory, since nothing here calls SaveSettings. Highest is never written
' from its text box; it can only be copied into the start number or reset to zero.
Imports GsyDialogs
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class winSettings

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click

        DialogResult = False

    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        Try
            ' The parsed address is discarded; parsing only validates. This step and the port
            ' conversion come first, so bad input throws before any setting is changed.
            IPAddress.Parse(txtIpAddress.Text)
            clsSettings.PortNum = CInt(txtPortNo.Text)
            clsSettings.IPAddress = txtIpAddress.Text
            ' Val reads leading digits and never throws, e.g. "12abc" gives 12 and "abc" gives 0.
            clsSettings.StartNumber = Val(txtFrom.Text)
            clsSettings.ImagePath = txtImagePath.Text
            clsSettings.Command = txtCommand.Text
            clsSettings.ShowAll = chkShowAll.IsChecked
            clsSettings.AutoVerify = chkAutoVerify.IsChecked
            clsSettings.GreenLining = chkGreenline.IsChecked
            ' With no size selected, the current FontSize is kept.
            If cboFontSize.SelectedItem IsNot Nothing Then clsSettings.FontSize = CDbl(CType(cboFontSize.SelectedItem, ComboBoxItem).Content)
            DialogResult = True
        Catch ex As InvalidCastException
            ' Neither validation handler sets DialogResult, so the dialog stays open for the user
            ' to correct the value.
            MessageBox.Show("Port number must be numeric", "OverviewCheck")
        Catch ex As FormatException
            MessageBox.Show($"{txtIpAddress.Text} is not a valid IP address")
        Catch ex As Exception
            clsError.ShowError(ex)
            DialogResult = False
        End Try

    End Sub

    Private Sub btnPath_Click(sender As Object, e As RoutedEventArgs) Handles btnPath.Click

        Try

            Dim path = New FolderDialog()
            path.InitialFolder = txtImagePath.Text
            path.Description = "Select image directory"
            ' The text box changes only when the folder dialog returns True.
            If path.ShowDialog Then txtImagePath.Text = path.SelectedFolder

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        Try
            txtFrom.Text = clsSettings.StartNumber.ToString
            txtImagePath.Text = clsSettings.ImagePath
            txtCommand.Text = clsSettings.Command
            chkShowAll.IsChecked = clsSettings.ShowAll
            chkAutoVerify.IsChecked = clsSettings.AutoVerify
            txtHeighest.Text = clsSettings.Highest.ToString
            chkGreenline.IsChecked = clsSettings.GreenLining
            txtIpAddress.Text = clsSettings.IPAddress
            txtPortNo.Text = clsSettings.PortNum.ToString

            ' Selects the item whose numeric content equals FontSize. If none matches, nothing is
            ' selected, and OK leaves FontSize unchanged.
            For Each cbi As ComboBoxItem In cboFontSize.Items
                If CDbl(cbi.Content) = clsSettings.FontSize Then
                    cboFontSize.SelectedItem = cbi
                    Exit For
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub txtHeighest_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles txtHeighest.PreviewMouseDown

        Try

            ' A left double-click copies the highest number into the start field.
            If e.LeftButton = MouseButtonState.Pressed And e.ClickCount = 2 Then
                txtFrom.Text = txtHeighest.Text
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub cmnuReset_Click(sender As Object, e As RoutedEventArgs) Handles cmnuReset.Click
        ' Takes effect at once, so it holds even if the dialog is later cancelled.
        clsSettings.Highest = 0
        txtHeighest.Text = "0"
    End Sub

End Class
