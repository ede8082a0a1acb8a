Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports Microsoft.Win32
Imports NHunspell
Imports ProfilerData
Imports Application = System.Windows.Application
Imports Brushes = System.Windows.Media.Brushes
Imports TextBox = System.Windows.Controls.TextBox

Public Class MainWindow
#Region "Members"
    Private Const VerifiedFileName As String = "Verified.txt"
    Private Const m_HelpFile As String = "OverviewCheck3.chm"
    Private m_avaliableLanguages As New SortedList(Of String, String) ' List of the different languages in one release (could be one or more)
    Private m_ClickedRun As Run ' Hold a reference to the currently clicked Run (ie word) to re-check
    Private m_DataTable As DataTable ' Hold the currently loaded data table
    Private m_Dict As Dictionary(Of String, clsProfile) ' Holding the current dict
    Private m_EditPending As Boolean ' Is true if the user pressed the Alt key and the left mouse button
    Private m_ImageHeight As Double ' Holds the (Height) Information of the current image
    Private m_ImageWidth As Double ' Holds the (Width) Information of the current image
    Private m_Index As Integer = -1 ' Holds the current index
    Private WithEvents m_objData As New ProData ' Holds a dataload instance
    Private m_Profile As clsProfile ' The current profile
    Private m_SelectedLinks() As DataRow ' Holds the current selected links
    Private m_SpellDicts As New Dictionary(Of String, Hunspell) ' The string is the locality name when loading the dictionary we us the langauge from the locality table in the database
    Private m_tdCollRed As TextDecorationCollection ' The textdecoration collection used for the decoration of the spellcheck
    Private m_tdCollGreen As TextDecorationCollection ' The textdecoration collection used for the decoration of the green light
    Private m_tdCollAmber As TextDecorationCollection ' The textdecoration collection used for the decoration of repeated words
    Private m_tdCollBlue As TextDecorationCollection ' The textdecoration collection used for the decoration of double spaces
    Private WithEvents m_Timer As New System.Windows.Threading.DispatcherTimer ' Serve as a timer when the window state has been changed to default
    Private m_VerifiedList As New SortedList(Of String, String) ' List of the verified
    Private m_OkInlineCharacters = "-'’" ' A list of characters that should not be removed by a <domove> exapnd seperator
    Private m_SelectPending As Boolean ' Is true if the user press down on the alt key
    Private m_KnownWords As clsKnownWords ' Hold the known words
    Private m_DoubleSpace As Boolean ' Is true if the overview contain duble space
    Private WithEvents m_BgwDoubleSpace As BackgroundWorker ' A background worker to double space in the overview
    Private m_TempFile As String = String.Empty
    Private m_Background As Brush = Brushes.White ' Background color = white, gives the possibility to change it.
#End Region

#Region "Profile and word handling"
    ''' <summary>
    '''  Click to edit
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs) _
        Handles btnEdit.Click
        Try
            ' With left Alt held, the click only sets m_EditPending, and the edit runs when left
            ' Alt is released.
            If Keyboard.IsKeyDown(Key.LeftAlt) Then
                m_EditPending = True
            Else
                m_EditPending = False
                clsProfiler.EditProfile(m_Profile.ID)
                txtTrace.Text = clsProfiler.txtMessage
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Click to do the next
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnNext_Click(sender As Object, e As RoutedEventArgs) _
        Handles btnNext.Click
        Try
            ' Navigation is refused while the edit window is open for the current profile.
            If clsEditWindow.IsOpen(m_Profile) Then
                Return
            End If

            ' m_Index starts at -1, so the first press shows index 0. With no selected links,
            ' Count - 1 is -1, so nothing is shown and both buttons end up disabled.
            If m_Index < m_SelectedLinks.Count - 1 Then
                m_Index += 1
                ShowProfile()
            End If

            btnNext.IsEnabled = m_Index < m_SelectedLinks.Count - 1
            btnPrev.IsEnabled = m_Index > 0
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Click to do the previous
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnPrev_Click(sender As Object, e As RoutedEventArgs) _
        Handles btnPrev.Click
        Try
            If clsEditWindow.IsOpen(m_Profile) Then
                Return
            End If

            If m_Index > 0 Then
                m_Index -= 1
                ShowProfile()
            End If

            btnNext.IsEnabled = m_Index < m_SelectedLinks.Count - 1
            btnPrev.IsEnabled = m_Index > 0
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Add the current spell error word to the added words file
    '''  We only add error to the currently loaded spell checker
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cmnuAdd_Click(sender As Object, e As RoutedEventArgs) _
        Handles cmnuAdd.Click
        Try
            Dim strWord As String = m_ClickedRun.Text
            ' The word is ignored in this session before it is appended to the file, which
            ' StreamWriter creates if it is missing.
            IgnoreWord(strWord)

            Dim strLanguage = FallbackCheck(clsLocalities.GetLang(m_Profile.ID_LocalityDesc))
            Dim strFile = $"{ My.Application.Info.DirectoryPath}\AddedWords-{strLanguage}.txt"
            Using sw As New StreamWriter(strFile, True)
                sw.WriteLine(strWord)
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Add the last error to the ignore
    '''  We only ingore error on the current loaded spell checker
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cmnuIgnore_Click(sender As Object, e As RoutedEventArgs) _
        Handles cmnuIgnore.Click
        Try
            IgnoreWord(m_ClickedRun.Text)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  shows the suggestions
    '''  We only use the default spell checker
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cmnuSuggestions_Click(sender As Object, e As RoutedEventArgs) _
        Handles cmnuSuggestions.Click
        Try
            Dim winSug As New winSuggestions
            ' An "Error" Run exists only when this locality has a dictionary, so this lookup
            ' succeeds whenever the menu item is visible.
            Dim spell As Hunspell = m_SpellDicts(m_Profile.ID_LocalityDesc)
            winSug.suggestions = spell.Suggest(m_ClickedRun.Text)
            winSug.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Ingores a word
    '''  We only ingore error on the current loaded spell checker
    ''' </summary>
    ''' <param name="Word">The word to ignore</param>
    Private Sub IgnoreWord(Word As String)
        Try
            ' Hunspell.Add affects only the instance for this locality, and only for this session.
            ' cmnuAdd also appends the word to the added-words file.
            If m_SpellDicts.ContainsKey(m_Profile.ID_LocalityDesc) Then
                m_SpellDicts(m_Profile.ID_LocalityDesc).Add(Word)
                m_ClickedRun.TextDecorations = Nothing
            End If

            For Each para As Paragraph In rtbOverview.Document.Blocks
                SpellCheck(para)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Called when the user select the contectxt menu
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub rtbOverview_ContextMenuOpening(sender As Object, e As Controls.ContextMenuEventArgs) _
        Handles rtbOverview.ContextMenuOpening
        ' Setting Handled cancels the menu when no profile is shown.
        If m_Profile Is Nothing Then
            e.Handled = True
            Return
        End If

        If m_ClickedRun Is Nothing Then
            cmnuAdd.Visibility = Visibility.Collapsed
            cmnuIgnore.Visibility = Visibility.Collapsed
            cmnuSuggestions.Visibility = Visibility.Collapsed
            cmnuRecheck.Visibility = Visibility.Visible
            cmnuSelect.Visibility = Visibility.Visible
        Else
            cmnuAdd.Visibility = Visibility.Visible
            cmnuIgnore.Visibility = Visibility.Visible
            cmnuSuggestions.Visibility = Visibility.Visible
            cmnuRecheck.Visibility = Visibility.Collapsed
            cmnuSelect.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Handles mouse right button down on a Run (word)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Run_PreviewMouseRightButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        Try
            Dim myRun As Run = CType(sender, Run)
            ' A Run is stored only when it carries the "Error" tag; the context menu then shows
            ' the word items.
            If myRun.Tag = "Error" Then
                m_ClickedRun = myRun
            Else
                m_ClickedRun = Nothing
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Initialises the data table
    ''' </summary>
    Private Sub InitializeDatatable()
        Try
            m_DataTable = New DataTable("DataLink")
            m_DataTable.Columns.Add("CollectionNumber", GetType(Integer))
            m_DataTable.Columns.Add("ID", GetType(String))
            m_DataTable.Columns.Add("HasOverview", GetType(Boolean))
            m_DataTable.Columns.Add("IsVerified", GetType(Boolean))

            For Each Profile In m_Dict.Values
                Dim dr = m_DataTable.NewRow
                dr("CollectionNumber") = Profile.CollectionNumber
                dr("ID") = Profile.ID
                dr("HasOverview") = Not Profile.Overview Is Nothing
                ' Verified state is read only once, here. Later clicks change m_VerifiedList
                ' alone, so SetSelectedLinks keeps using the state from load time. HasOverview is
                ' True for an empty string.
                dr("IsVerified") = IsInVerifiedList(Profile.ID)
                m_DataTable.Rows.Add(dr)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the links that we should show
    ''' </summary>
    Private Sub SetSelectedLinks()
        Try
            If m_DataTable Is Nothing Then
                Return
            End If

            Dim sort = "CollectionNumber ASC"
            ' Example: with StartNumber 100 and ShowAll off, this keeps entries numbered 100 and
            ' up that have an overview and were unverified at load, sorted by number.
            Dim strFilter = $"CollectionNumber >= {clsSettings.StartNumber} and HasOverview = True"
            If Not clsSettings.ShowAll Then
                strFilter &= " and IsVerified = False"
            End If
            m_SelectedLinks = m_DataTable.Select(strFilter, sort)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the image if possible and set the window
    ''' </summary>
    ''' <param name="Profile">The current profile</param>
    Private Sub LoadImage(Profile As clsProfile)
        Try
            ' Add the imagepath
            Dim strImage = clsSettings.ImagePath
            If Not strImage.EndsWith("\") Then
                strImage &= "\"
            End If

            ' load the image itself
            strImage &= Profile.ID & "b.jpg"
            If File.Exists(strImage) Then
                imgBack.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strImage))
                imgBack.Visibility = Visibility.Visible
                txtNotFound.Visibility = Visibility.Collapsed

                ' The 50 ms tick lets layout settle before SetDefaultImageSize reads the viewport
                ' size.
                m_Timer.Interval = New TimeSpan(0, 0, 0, 0, 50)
                m_Timer.Start()
            Else
                imgBack.Source = Nothing
                txtNotFound.Visibility = Visibility.Visible
                imgBack.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#End Region

#Region "Size change detector"
    ''' <summary>
    ''' Handles size change if changed to a non minized state
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) _
        Handles Me.SizeChanged
        Try
            If WindowState <> WindowState.Minimized Then
                SetDefaultImageSize()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Handles the minimize event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) _
        Handles Me.StateChanged
        Try
            If Not WindowState = WindowState.Minimized Then
                ' Just wait for a while after been resumed
                m_Timer.Interval = New TimeSpan(0, 0, 0, 0, 50)
                m_Timer.Start()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Handles the timertick event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        Try
            m_Timer.Stop()
            SetDefaultImageSize()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Sets the default size
    ''' </summary>
    Private Sub SetDefaultImageSize()
        Try
            ' The default is 100%, saving this information on the current image
            sldZoom.Value = 100
            imgBack.Height = svImage.ViewportHeight
            imgBack.Width = svImage.ViewportWidth
            m_ImageHeight = svImage.ViewportHeight
            m_ImageWidth = svImage.ViewportWidth
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Handles the change of the slider
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub sldZoom_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) _
        Handles sldZoom.ValueChanged
        Try
            ' Slider.Value defaults to 0, so the Value="100" in XAML raises ValueChanged while the
            ' window is still being built and before imgBack exists; this check skips that first
            ' call. Example: a stored height of 400 with the slider at 150 gives an image height
            ' of 600.
            If Not imgBack Is Nothing Then
                imgBack.Height = m_ImageHeight * sldZoom.Value / 100
                imgBack.Width = m_ImageWidth * sldZoom.Value / 100
                txtProcent.Text = $"{CInt(sldZoom.Value)}%"
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
#End Region

#Region "Menu events"
    Private Sub mnuLoad_Click(sender As Object, e As RoutedEventArgs) _
        Handles mnuLoad.Click
        Try
            Dim fdOpen As New OpenFileDialog
            With fdOpen
                .Filter = "Profiler exports (*.xml)|*.xml"
                .FilterIndex = 0
                .Title = "Select exported collection"
                If .ShowDialog Then
                    LoadFile(.FileName)
                End If
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Load the last used file
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub mnuLoadLastUsed_Click(sender As Object, e As RoutedEventArgs) _
        Handles mnuLoadLastUsed.Click
        LoadFile(clsSettings.LastUsedFile)
    End Sub

    ''' <summary>
    ''' Handles Progress changed events
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub m_objData_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) _
        Handles m_objData.ProgressChanged
        Try
            mnuShowProcessing.Header = $"Processing {e.ProgressPercentage}%"
            pBarLoad.Value = e.ProgressPercentage
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Handles the worked completed event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub m_objData_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) _
        Handles m_objData.RunWorkerCompleted
        Try
            m_Dict = m_objData.ProfilerDictionary
            mnuShowProcessing.Header = $"{m_Dict.Count} profiles loaded."
            pBarLoad.Value = 100
            ' Only Next is enabled; the first profile of the new list is shown when it is pressed.
            m_Index = -1
            btnNext.IsEnabled = True
            InitializeDatatable()
            SetSelectedLinks()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Loads an xml file
    ''' </summary>
    ''' <param name="Filename">The xml file to load</param>
    Private Sub LoadFile(Filename As String)
        Try
            ' m_objData is declared WithEvents, so assigning a new ProData moves the
            ' ProgressChanged and RunWorkerCompleted handlers to it.
            m_objData = New ProData
            mnuShowProcessing.Header = "Loading the xml file"
            pBarLoad.Value = 0
            m_objData.Load(Filename, "")
            clsSettings.LastUsedFile = Filename
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) _
        Handles mnuAbout.Click
        Try
            Dim winAbout As New winAbout
            winAbout.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuEditLanguages_Click(sender As Object, e As RoutedEventArgs) _
        Handles mnuEditLanguages.Click
        Try
            Dim winEditLang As New winEditLanguages
            If winEditLang.ShowDialog = True Then
                clsLocalities.ResetLocalityList()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) _
        Handles mnuExit.Click
        Close()
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) _
        Handles mnuHelp.Click
        Try
            ' A relative name, resolved against the current directory. Loaded has already disabled
            ' this menu item if the file was missing at startup.
            If File.Exists(m_HelpFile) Then
                Process.Start(m_HelpFile)
            Else
                MessageBox.Show(
                    $"Egads! Someone stole the help file!{vbCrLf}Close the exits and search everybody!{vbCrLf}The stolen item is {m_HelpFile}",
                    "OverviewCheck2", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Shows the available languages
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub mnuLanguages_Click(sender As Object, e As RoutedEventArgs) _
        Handles mnuLanguages.Click
        Try
            Dim winLanguages As New winLanguages With {
                .AvaliableLanguages = m_avaliableLanguages
                }
            winLanguages.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) _
        Handles mnuSettings.Click
        Try
            Dim winSet As New winSettings
            If winSet.ShowDialog = True Then
                SetSelectedLinks()
                m_Index = -1
                btnNext.IsEnabled = m_SelectedLinks IsNot Nothing
                btnPrev.IsEnabled = False
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
#End Region

#Region "TextDecoration Collection"
    ''' <summary>
    '''  Builds the Textdecoration collection
    ''' </summary>
    ''' <param name="color">Color to be used</param>
    ''' <returns>A textdecoration collection</returns>
    Private Function BuildDecoration(color As Brush) As TextDecorationCollection
        ' All most the same as a squigly red line as in ms-word
        Dim tdcolLocal As New TextDecorationCollection
        Try
            Dim td As New TextDecoration
            Dim myPen As New System.Windows.Media.Pen With {.Brush = color, .Thickness = 3, .DashStyle = System.Windows.Media.DashStyles.Dash}
            td.Pen = myPen
            td.PenOffset = 1
            ' FontRecommended makes the thickness of 3 relative to the font's recommended
            ' decoration thickness rather than a fixed pixel value.
            td.PenThicknessUnit = TextDecorationUnit.FontRecommended
            tdcolLocal.Add(td)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return tdcolLocal
    End Function
#End Region

#Region "Save / load"
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) _
        Handles Me.Closing
        Try
            ' Notes are persisted here, together with the StartNumber and Highest values updated
            ' by ShowProfile.
            clsSettings.Notes = txtNotes.Text
            clsSettings.SaveSettings()
            clsWindowPosition.SaveWindowPos()
            SaveVerifiedList()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) _
        Handles Me.Loaded
        If Not File.Exists(m_HelpFile) Then
            mnuHelp.IsEnabled = False ' no help file in the path so disable help menu
        End If

        ' Load the setttings
        clsSettings.LoadSettings()
        clsWindowPosition.SetWindowPos()
        ' Add jolie
        If clsJolie.Ping >= New Version(1, 23) Then
            clsSettings.JolieAvailable = True
        End If

        If clsSettings.JolieAvailable Then
            btnDoubleSpace.Visibility = Visibility.Visible
            cmnuRecheck.IsEnabled = True
        End If

        txtNotes.Text = clsSettings.Notes

        LoadVerifiedList()
        ' Builds the Textdecoration collection
        m_tdCollRed = BuildDecoration(System.Windows.Media.Brushes.Red)
        m_tdCollGreen = BuildDecoration(System.Windows.Media.Brushes.Green)
        m_tdCollAmber = BuildDecoration(System.Windows.Media.Brushes.Orange)
        m_tdCollBlue = BuildDecoration(System.Windows.Media.Brushes.Blue)
        If Not String.IsNullOrEmpty(clsSettings.LastUsedFile) Then
            mnuLoadLastUsed.Header = "Load " & Path.GetFileName(clsSettings.LastUsedFile)
            mnuLoadLastUsed.Visibility = Visibility.Visible
        End If

        ' Avaliable dictionaries
        For Each sourcelang In clsLocalities.GetDictionaries
            ' Keys are dictionary names and must be unique, because a duplicate throws. The values
            ' are the language codes that CheckDictionary and FallbackCheck search.
            m_avaliableLanguages.Add(sourcelang, clsLocalities.GetLang(sourcelang))
        Next
    End Sub
#End Region

#Region "Handles keyboards"
    ''' <summary>
    '''  handles keyboards shorcuts
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MainWindow_PreviewKeyDown(sender As Object, e As KeyEventArgs) _
        Handles Me.PreviewKeyDown
        ' While Alt is held, WPF reports Key.System and puts the real key in SystemKey. Alt+S
        ' defers SelectProfile until Alt is released, and only while a profile is shown.
        If e.Key = Key.System AndAlso e.SystemKey = Key.S AndAlso m_Profile IsNot Nothing Then ' Alt is a system button, S is the select button
            m_SelectPending = True
        End If
        ' Keys typed in the notes stay there.
        If e.OriginalSource Is txtNotes Then Return
        Select Case e.Key
            Case Key.Left
                If btnPrev.IsEnabled Then
                    ' Handlers called from keys receive Nothing for e, so they must not use it.
                    ' Left and Right are marked handled only when the button acted; otherwise the
                    ' RichTextBox still receives them.
                    btnPrev_Click(btnPrev, Nothing)
                    e.Handled = True
                End If
            Case Key.Right
                If btnNext.IsEnabled Then
                    btnNext_Click(btnNext, Nothing)
                    e.Handled = True
                End If
            Case Key.Up
                If btnEdit.IsEnabled Then
                    btnEdit_Click(btnEdit, Nothing)
                    e.Handled = True
                End If
            Case Key.Down
                If btnDoubleSpace.IsEnabled Then
                    ' Down is not marked handled, so the focused control still receives it.
                    btnDoubleSpace_Click(btnDoubleSpace, Nothing)
                End If
        End Select
    End Sub

    ' Handles edititng
    Private Sub MainWindow_PreviewKeyUp(sender As Object, e As KeyEventArgs) _
        Handles Me.PreviewKeyUp
        Try
            If e.Key = Key.LeftAlt Then
                ' An edit pending from Alt+click on Edit takes precedence over a pending select.
                If m_EditPending Then
                    btnEdit_Click(btnEdit, Nothing)
                    m_EditPending = False
                ElseIf m_SelectPending Then
                    m_SelectPending = False
                    clsProfiler.SelectProfile(m_Profile.ID)
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
#End Region

#Region "Is verified"
    Private Sub chkVerified_Click(sender As Object, e As RoutedEventArgs) _
        Handles chkVerified.Click
        Try
            If m_Profile Is Nothing Then
                Return
            End If

            If chkVerified.IsChecked Then
                ' SortedList.Add throws on an existing key. Because the box starts from the list
                ' or from AutoVerify, a user click never adds an ID twice.
                m_VerifiedList.Add(m_Profile.ID, m_Profile.ID)
            Else
                m_VerifiedList.Remove(m_Profile.ID)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Function IsInVerifiedList(ID As String) As Boolean
        Try
            Return m_VerifiedList.ContainsKey(ID)
        Catch ex As Exception
            clsError.ShowError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    '''  Loads the verified list
    ''' </summary>
    Private Sub LoadVerifiedList()
        Try
            ' The file name is relative, so it resolves against the current directory rather than
            ' the application folder used for dictionaries and added words.
            If File.Exists(VerifiedFileName) Then
                Dim StrList = File.ReadAllLines(VerifiedFileName)
                For Each strLine In StrList
                    ' A duplicate line makes Add throw; the error is shown and the lines after it
                    ' are not loaded.
                    m_VerifiedList.Add(strLine, strLine)
                Next
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Saves the verifies list as a text file
    ''' </summary>
    Private Sub SaveVerifiedList()
        Try
            ' An empty list empties an existing file. Lines are written in ID order, because
            ' SortedList keeps its values sorted by key.
            If m_VerifiedList.Count > 0 OrElse File.Exists(VerifiedFileName) Then
                If File.Exists(VerifiedFileName) Then
                    File.Delete(VerifiedFileName)
                End If

                File.WriteAllLines(VerifiedFileName, m_VerifiedList.Values.ToArray)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
#End Region

#Region "Document handling"
    Private Function BuildParagraph(Text As String) As Paragraph
        Dim para As New Paragraph
        Try
            Dim straText = SplitIntoWords(Text.Trim)
            Dim cleanedText As New List(Of String)
            Dim sb As New StringBuilder
            For Each strWord In straText
                ' A space is appended to each word before it is split into characters. "a b"
                ' therefore becomes the Runs "a", " ", "b", " ", and each " " word from
                ' SplitIntoWords becomes two more space Runs.
                Dim word = (strWord & " ").ToCharArray
                For Each c In word
                    If Not Char.IsLetterOrDigit(c) And Not m_OkInlineCharacters.Contains(c) Then ' Attach letters, numbers, - or ' in lists, a-1 = one word
                        If sb.Length > 0 Then
                            cleanedText.Add(sb.ToString)
                            sb = New StringBuilder
                        End If

                        ' A line feed never becomes a Run. All other separators, spaces included,
                        ' become their own one-character Run.
                        If c <> vbLf Then
                            cleanedText.Add(c)
                        End If
                    Else
                        sb.Append(c)
                    End If
                Next

                If sb.Length > 0 Then
                    cleanedText.Add(sb.ToString)
                    sb = New StringBuilder
                End If
            Next

            For Each word In cleanedText
                ' A word of three or more characters ending in 's or ’s is split into stem, "'"
                ' and "s". Only the stem gets the right-click handler and is spell checked as a
                ' word; the other two are one-character Runs. Both apostrophe forms are shown as a
                ' straight one, so "Zorg’s" shows as "Zorg's".
                If word.Length > 2 AndAlso (word.EndsWith("'s") OrElse word.EndsWith("’s")) Then
                    Dim wd = word.Substring(0, word.Length - 2)
                    Dim runText As New Run(wd)
                    AddHandler runText.PreviewMouseRightButtonDown, AddressOf Run_PreviewMouseRightButtonDown
                    Dim runApostroph As New Run("'")
                    Dim runS As New Run("s")
                    para.Inlines.Add(runText)
                    para.Inlines.Add(runApostroph)
                    para.Inlines.Add(runS)
                Else
                    Dim runText As New Run(word)
                    AddHandler runText.PreviewMouseRightButtonDown, AddressOf Run_PreviewMouseRightButtonDown
                    para.Inlines.Add(runText)
                End If
            Next

            SpellCheck(para)
            para.FontSize = clsSettings.FontSize
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return para
    End Function

    Private Function SplitIntoWords(Text As String) As String()
        Dim words As New List(Of String)
        Try
            ' Character 173 is a soft hyphen
            Dim arr = Text.Replace(Chr(173), "").Split(" ")

            For i = 0 To arr.Length - 1
                If arr(i) = "" Then ' Spaces
                    words.Add(" ")
                Else
                    words.Add(arr(i))
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return words.ToArray
    End Function

    ''' <summary>
    ''' Will load the corret spell check dicts
    '''     If the localityID is not found for the profile, then we will use the language as default.
    ''' </summary>
    ''' <param name="Locality"></param>
    Private Sub CheckDictionary(Locality As String)
        Try
            ' There is one Hunspell per locality, so two localities with the same language load
            ' separate instances and ignored words do not carry across.
            If Not m_SpellDicts.ContainsKey(Locality) Then
                Dim Lang = clsLocalities.GetLang(Locality)
                Lang = FallbackCheck(Lang)
                If m_avaliableLanguages.Values.Contains(Lang) Then
                    ' The added-words file name keeps the hyphen; only the .aff and .dic names use
                    ' the underscore form. Example: "de-DE" reads AddedWords-de-DE.txt and
                    ' Dictionaries/de_DE.aff.
                    Dim strAddedFile = $"{My.Application.Info.DirectoryPath}\AddedWords-{Lang}.txt"
                    Lang = Lang.Replace("-", "_")
                    Dim spell As New Hunspell($"{My.Application.Info.DirectoryPath}\Dictionaries/{Lang}.aff",
                                              $"{My.Application.Info.DirectoryPath}\Dictionaries/{Lang}.dic")
                    m_SpellDicts.Add(Locality, spell)
                    ' Load added words
                    If File.Exists(strAddedFile) Then
                        Dim sAddedWords = File.ReadAllLines(strAddedFile)
                        For Each addWord In sAddedWords
                            spell.Add(addWord)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' if the localityID is not found for the profile, then we will use the language as default 
    ''' </summary>
    ''' <param name="lang"></param>
    ''' <returns></returns>
    Private Function FallbackCheck(lang As String) As String
        Dim sTempLang = String.Empty
        Try
            If m_avaliableLanguages.Values.Contains(lang) Then ' Check if it is exactly the same ie: de-DE
                sTempLang = lang
            Else 'This is not optimal, but can be used if we only supports one dictionary of each language
                ' Example: "en-GB", when not in the list, becomes "en-US". A prefix outside these
                ' five is returned unchanged and so matches no dictionary. Input shorter than two
                ' characters throws here; the error is shown and an empty string is returned.
                Select Case lang.Substring(0, 2)
                    Case "de"
                        sTempLang = "de-DE"
                    Case "en"
                        sTempLang = "en-US"
                    Case "fr"
                        sTempLang = "fr-FR"
                    Case "pt"
                        sTempLang = "pt-PT"
                    Case "es"
                        sTempLang = "es-ES"
                    Case Else
                        sTempLang = lang
                End Select
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return sTempLang
    End Function

    ''' <summary>
    ''' Inserting the overview
    ''' </summary>
    ''' <param name="Text"></param>
    Private Sub LoadOverview(Text As String)
        Try
            'reset the double space marker and background colour
            m_DoubleSpace = False
            ' Both fields are set while the paragraphs are spell checked and are read only after
            ' all of them are built, so they must be reset here first.
            m_Background = Brushes.White
            ' We now have an overview and we can go on
            Dim fd As New FlowDocument
            ' Only the literal <b>, </b>, <i> and </i> tags are removed. CR is dropped so that
            ' lines split on LF alone; empty lines give no paragraph, so an empty overview leaves
            ' an empty document.
            Text = Text.Replace("<b>", "").Replace("</b>", "").Replace("<i>", "").Replace("</i>", "").Replace(vbCr, "")
            For Each strLine In Text.Split(vbLf)
                If Not String.IsNullOrEmpty(strLine) Then
                    Dim p = BuildParagraph(strLine)
                    fd.Blocks.Add(p)
                End If
            Next
            rtbOverview.Document = fd
            btnDoubleSpace.IsEnabled = m_DoubleSpace AndAlso clsSettings.JolieAvailable
            rtbOverview.Background = m_Background
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
#End Region

#Region "Single profile handling"
    ''' <summary>
    ''' Builds a spell checker if one is needed
    ''' Speel check current profile
    ''' </summary>
    Private Sub ShowProfile()
        Try
            m_KnownWords = New clsKnownWords
            Dim dr = m_SelectedLinks(m_Index)
            m_Profile = m_Dict(CStr(dr("ID")))
            ' The known words and the spell dictionary must be ready before LoadOverview, which
            ' spell checks each paragraph as it builds it.
            m_KnownWords.CollectAllWords(m_Profile)
            CheckDictionary(m_Profile.ID_LocalityDesc)
            LoadImage(m_Profile)
            LoadOverview(m_Profile.Overview)
            txtTitle.Text = $"{m_Profile.Title} ({m_Profile.CollectionNumber}) [{m_Profile.ID_LocalityDesc}]"
            ' Saving StartNumber makes the filter in SetSelectedLinks, applied after the settings
            ' dialog or on the next start, begin at the entry shown last. Example: stopping at
            ' collection number 57 restarts the list at 57.
            clsSettings.StartNumber = m_Profile.CollectionNumber
            btnEdit.IsEnabled = True
            chkVerified.IsEnabled = True
            If clsSettings.AutoVerify Then
                ' Setting IsChecked in code does not raise Click, so the ID is added here.
                chkVerified.IsChecked = True
                If Not IsInVerifiedList(m_Profile.ID) Then m_VerifiedList.Add(m_Profile.ID, m_Profile.ID)
            Else
                chkVerified.IsChecked = IsInVerifiedList(m_Profile.ID)
            End If

            ' Highest keeps the largest collection number shown so far.
            If m_Profile.CollectionNumber > clsSettings.Highest Then
                clsSettings.Highest = m_Profile.CollectionNumber
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Strips at most one non-letter, non-digit character from each end, then a trailing "s" after
    ''' a number. "(word)" gives "word" and "1990s" gives "1990"; one-character input is returned as
    ''' it is.
    ''' </summary>
    Private Function CleanseWord(word As String) As String
        Dim sTemp As String = word
        Try
            If sTemp.Length > 1 Then ' 1 letter words will simply remain as they are as " " 
                If Not Char.IsLetterOrDigit(CChar(sTemp.Substring(0, 1))) Then ' remove first letter if not character or number
                    sTemp = sTemp.Substring(1, sTemp.Length - 1)
                End If
                If sTemp.Length > 1 Then
                    If Not Char.IsLetterOrDigit(CChar(sTemp.Substring(sTemp.Length - 1, 1))) Then ' remove last letter if not character or number
                        sTemp = sTemp.Substring(0, sTemp.Length - 1)
                    End If
                End If

                If sTemp.Length > 1 AndAlso sTemp.EndsWith("s") Then
                    If IsNumeric(sTemp.Substring(0, sTemp.Length - 1)) Then ' remove " s " after a number
                        sTemp = sTemp.Substring(0, sTemp.Length - 1)
                    End If
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return sTemp
    End Function

    ''' <summary>
    '''  Spell a paragraph and sets the textbox to reflect the paragraph
    ''' </summary>
    ''' <param name="para">The paragraph that we will spell check</param>
    ''' <returns>True if there are no errors</returns>
    Private Function SpellCheck(para As Paragraph) As Boolean
        Dim flgSpellcheck As Boolean = True ' true if the paragraph pass the spell check or don't contain a bad sentence
        Dim strSentenceSeperator = ".!?" ' a word that contain this characters will be treated as the start of a new sentence
        Dim WordCounts As New SortedList(Of String, Integer)
        Dim LocalityIDsForTrailingS() As Integer = {0, 1, 2, 3, 4, 44}
        Try
            ' Without a dictionary for this locality nothing is marked and the background turns
            ' light yellow. CheckDictionary adds a dictionary only when the language is in
            ' m_avaliableLanguages.
            If m_SpellDicts.ContainsKey(m_Profile.ID_LocalityDesc) Then 'for dictionaries that aren't supported by the Spell Check yet.
                Dim spell As Hunspell = m_SpellDicts(m_Profile.ID_LocalityDesc)
                Dim FirstSentence As Boolean = True
                Dim FirstSpace As Boolean = False

                For Each inline As Run In para.Inlines
                    inline.Tag = Nothing
                    ' Every Run built by BuildParagraph has at least one character, which this
                    ' Substring relies on. Punctuation is its own Run, so a "." Run marks the next
                    ' word as a sentence start, and the spaces after it keep the flag because
                    ' one-character Runs never reset it.
                    If strSentenceSeperator.Contains(inline.Text.Substring(inline.Text.Length - 1, 1)) Then ' want to continue counting for a new 'Sentence'
                        FirstSentence = True
                    End If
                    Dim strInline As String = CleanseWord(inline.Text)
                    ' CleanseWord returns one-character input unchanged and can shrink longer
                    ' input to one character, e.g. "a-" to "a". All of these count as correct.
                    If strInline.Length = 1 Then ' instances where there is the 1 letter word, " ", there is no need tocontinue the calculation to identify the spellcheck.
                        inline.TextDecorations = Nothing 'any 1 letter word is going to be spellchecked as correct
                        ' Two " " Runs in a row mark the second and any further one blue and set
                        ' m_DoubleSpace, while the first space stays plain. Any other
                        ' one-character Run or any longer word clears FirstSpace. Example: "a  b"
                        ' gives the Runs "a", " ", " ", " ", "b", " ", and only the third and
                        ' fourth are blue.
                        If FirstSpace AndAlso strInline = " " Then ' Boolean no double space policy, is to have only 1 space after a punctuation.
                            inline.TextDecorations = m_tdCollBlue
                            m_DoubleSpace = True
                        Else
                            If strInline = " " Then
                                FirstSpace = True
                            Else
                                FirstSpace = False
                            End If
                        End If
                    ElseIf spell.Spell(strInline) OrElse m_KnownWords.HasWord(strInline) Or IsNumeric(strInline) Then ' word does not need to be tracked
                        FirstSpace = False
                        inline.TextDecorations = Nothing
                        FirstSentence = False ' ho ho, it is not the start of a new sentence
                    ElseIf strInline.EndsWith("s") AndAlso LocalityIDsForTrailingS.Contains(CInt(m_Profile.ID_LocalityID)) Then ' Single word sp  may not handle 
                        Dim strwithout_s As String = strInline.Substring(0, strInline.Length - 1)
                        If spell.Spell(strwithout_s) Then
                            FirstSpace = False
                            inline.TextDecorations = Nothing
                            FirstSentence = False
                        Else
                            FirstSpace = False
                            TestWord(inline, FirstSentence)
                            inline.Tag = "Error"
                            FirstSentence = False
                            flgSpellcheck = False
                        End If
                    Else
                        FirstSpace = False
                        TestWord(inline, FirstSentence)
                        inline.Tag = "Error"
                        FirstSentence = False
                        flgSpellcheck = False
                    End If

                    ' Runs without a decoration are drawn gray, while flagged Runs keep the
                    ' default foreground.
                    If inline.TextDecorations Is Nothing Then
                        inline.Foreground = System.Windows.Media.Brushes.Gray
                    End If
                    'Capture a list of words in each paragraph
                    If strInline.Length > 1 Then
                        ' Counts every cleansed word longer than one character, correct ones
                        ' included, keyed in lower case.
                        If Not WordCounts.ContainsKey(strInline.ToLower) Then
                            WordCounts.Add(strInline.ToLower, 1)
                        Else
                            WordCounts(strInline.ToLower) += 1
                        End If
                    End If
                Next

                If flgSpellcheck = False Then
                    para.Tag = "Error" 'Identify the paragraph has been through the Spell Check process, and a word was not spell checked as correct.
                    'Locate if there are any more instances of the spell checked words.
                    If clsSettings.GreenLining Then
                        For Each inline As Run In para.Inlines
                            Dim Word As String = CleanseWord(inline.Text.ToLower)
                            ' A flagged word that appears more than once in the same paragraph
                            ' turns amber and overrides its red or green mark; cleansed words are
                            ' compared case-insensitively. Counts are per paragraph, so a word
                            ' found once in each of two paragraphs keeps its red or green mark.
                            If inline.Tag = "Error" AndAlso WordCounts.ContainsKey(Word) AndAlso WordCounts(Word) > 1 Then
                                inline.TextDecorations = m_tdCollAmber
                                inline.Foreground = System.Windows.Media.Brushes.DarkSlateGray
                            End If
                        Next

                    End If
                End If
            Else
                ' Not supported
                para.Tag = "Not supported"
                m_Background = Brushes.LightYellow
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return flgSpellcheck
    End Function

    ''' <summary>
    ''' Given a Run, then we will check if it upper case or lower case
    ''' </summary>
    ''' <param name="Word">     The word to handle</param>
    ''' <param name="newLine">  Is true if it is the first word that follows a dot</param>
    Private Sub TestWord(Word As Run, newLine As Boolean)
        Try
            If clsSettings.GreenLining Then
                Dim strFirst = Word.Text.Substring(0, 1)
                Dim strSecond = Word.Text.Substring(1, 1)

                ' Green needs a first character that is a letter equal to its upper case, followed
                ' by a second character equal to its lower case. "Zorg" is green, "zorg" and
                ' "ZORG" are red, and "A1" is green because a digit equals its own lower case.
                ' Word.Text has at least two characters here, since only cleansed words longer
                ' than one character reach TestWord.
                If Char.IsLetter(CChar(strFirst)) AndAlso strFirst = strFirst.ToUpper AndAlso strSecond = strSecond.ToLower Then ' We are on the right track
                    Word.TextDecorations = m_tdCollGreen
                    If m_Background Is Brushes.White Then
                        ' Green only replaces a white background, and red always overwrites it. An
                        ' overview with any red word therefore stays red, whatever order its words
                        ' come in.
                        m_Background = CType(New BrushConverter().ConvertFrom("#EEFFDE"), SolidColorBrush)
                    End If
                Else
                    Word.TextDecorations = m_tdCollRed
                    m_Background = CType(New BrushConverter().ConvertFrom("#FBEBDC"), SolidColorBrush)
                End If
            Else
                Word.TextDecorations = m_tdCollRed
                m_Background = CType(New BrushConverter().ConvertFrom("#FBEBDC"), SolidColorBrush)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''  Double space the current overview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnDoubleSpace_Click(sender As Object, e As RoutedEventArgs) _
        Handles btnDoubleSpace.Click
        DisableWhileFixingDoubeSpace(True)
        ' WithEvents attaches DoWork and RunWorkerCompleted to each new worker. RunWorkerCompleted
        ' runs on the UI thread because the worker is started from it.
        m_BgwDoubleSpace = New BackgroundWorker
        m_BgwDoubleSpace.RunWorkerAsync()
    End Sub

    ''' <summary>
    '''  Reads the current data from the server
    ''' </summary>
    ''' <param name="ID">The ID to read</param>
    ''' <returns>The xml data read</returns>
    Private Function ReadLocalProfile(ID As String) As XDocument
        Dim xdocResult As XDocument = Nothing
        Try
            Dim tcpRes = clsJolie.GetResult($"?cmd=""xml""&pid=""{ID}""&raw=""true""&sync=""now""")
            ' The status is compared as the string "200". Any other status becomes an exception
            ' that is shown, and Nothing is returned, which callers check for.
            If tcpRes.HTTPResult = "200" Then
                xdocResult = XDocument.Parse(tcpRes.RawData)
            Else
                Throw New Exception(tcpRes.Description)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return xdocResult
    End Function

    ''' <summary>
    '''  Disables the gui while fixing doublespace
    ''' </summary>
    ''' <param name="Disable">shows if it should be enabled / disabled</param>
    Private Sub DisableWhileFixingDoubeSpace(Disable As Boolean)
        btnEdit.IsEnabled = Not Disable
        btnNext.IsEnabled = Not Disable
        btnPrev.IsEnabled = Not Disable
        chkVerified.IsEnabled = Not Disable
        If Disable Then btnDoubleSpace.IsEnabled = False
        If Disable Then
            pbarWait.Visibility = Visibility.Visible
        Else
            pbarWait.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Recheck overview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cmnuRecheck_Click(sender As Object, e As RoutedEventArgs) _
        Handles cmnuRecheck.Click
        Try
            Dim xdoc = ReadLocalProfile(m_Profile.ID)
            If xdoc IsNot Nothing Then
                ' Expects a root element DVD with an Overview child. The fetched text is only
                ' displayed; m_Profile.Overview keeps the exported text.
                Dim xelOverview = xdoc.Element("DVD").Element("Overview")
                LoadOverview(xelOverview.Value)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Select current profile
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cmnuSelect_Click(sender As Object, e As RoutedEventArgs) _
        Handles cmnuSelect.Click
        clsProfiler.SelectProfile(m_Profile.ID)
    End Sub

    ''' <summary>
    ''' Start the background worker for double space
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub m_BgwDoubleSpace_DoWork(sender As Object, e As DoWorkEventArgs) _
        Handles m_BgwDoubleSpace.DoWork
        Dim tcpResult As TCPResult = Nothing
        Try
            ' Runs on the worker thread and reads m_Profile. The navigation buttons are disabled
            ' meanwhile, so m_Profile stays the profile being fixed.
            Dim xdoc = ReadLocalProfile(m_Profile.ID)
            If xdoc IsNot Nothing Then
                Dim strOverview = xdoc.Element("DVD").Element("Overview").ToString
                ' Replaces all double spaces
                strOverview = RegularExpressions.Regex.Replace(strOverview, " {2,}", " ")
                Dim xe = XElement.Parse(strOverview)
                Dim straLines() = xe.Value.Split(Environment.NewLine.ToCharArray)
                ' The helper service reads this file during setdata. It is deleted in
                ' RunWorkerCompleted after the reload, so it has to stay until then. WriteAllLines
                ' writes UTF-8, matching the encoding used when the file is read back.
                m_TempFile = $"{Path.GetTempPath}{Path.GetRandomFileName}"
                File.WriteAllLines(m_TempFile, straLines)
                tcpResult = clsJolie.GetResult($"?cmd=""setdata""&pid=""{m_Profile.ID}""&field=""overview""&file=""{m_TempFile}""")
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        e.Result = tcpResult
    End Sub

    ''' <summary>
    '''  Handles the background resutls of the double checker
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub m_BgwDoubleSpace_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) _
        Handles m_BgwDoubleSpace.RunWorkerCompleted
        Try
            Dim tcpRes As TCPResult
            tcpRes = CType(e.Result, TCPResult)
            ' tcpRes is Nothing when ReadLocalProfile failed or when DoWork caught an exception.
            If tcpRes Is Nothing OrElse tcpRes.HTTPResult <> "200" Then
                MessageBox.Show("Failed to update overview", "OverviewCheck", MessageBoxButton.OK,
                                MessageBoxImage.Warning)
            Else
                ' The overview is reloaded from the temporary file rather than fetched again, so
                ' it must be read before the file is deleted below.
                LoadOverview(File.ReadAllText(m_TempFile, Encoding.UTF8))
            End If

            If File.Exists(m_TempFile) Then
                File.Delete(m_TempFile)
            End If

            ' The double-space button is not enabled here. LoadOverview sets it from
            ' m_DoubleSpace, so after a failed update it stays disabled.
            DisableWhileFixingDoubeSpace(False)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    '''   avoid to show the reccheck / select menuitems if we click on a spell checked word
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub rtbOverview_PreviewMouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) _
        Handles rtbOverview.PreviewMouseRightButtonDown
        ' Preview events tunnel from the RichTextBox down to the Run, so this clears m_ClickedRun
        ' before Run_PreviewMouseRightButtonDown runs. A click on plain text, or on a Run without
        ' that handler, leaves it Nothing, and ContextMenuOpening then shows Recheck and Select
        ' instead of the word items.
        m_ClickedRun = Nothing
    End Sub

#End Region
End Class
