' Loads a collection XML file of DVD profiles on a BackgroundWorker, and builds three things from
' it: a dictionary of profiles keyed by ID, a list of ID and title pairs, and a sorted set of the
' names of users who watched them. Load first scans the file as plain text to estimate how many
' profiles there are, then starts the worker. DoWork reads each DVD element into a clsProfile,
' reports progress every 100 profiles and, unless cancelled, repairs box sets whose children were
' not loaded. The worker's progress and completion events are raised again to callers, who should
' read the collections only after completion, because DoWork fills them on another thread.
Imports System.Xml
Imports System.IO
Imports System.ComponentModel

Public Class ProData

	''' <summary>
	''' Declared WithEvents so the Handles clauses below attach to it; LoadFile replaces it with a
	''' new worker on each load.
	''' </summary>
	Private WithEvents m_bgwLoad As BackgroundWorker
	Private m_FileName As String
	Private m_ImageDir As String
	Private m_NumProfiles As Integer
	''' <summary>
	''' Keyed by the ID returned from clsProfile.BuildProfile; Add throws on a duplicate ID, which
	''' the DoWork catch reports, and that ends the load.
	''' </summary>
	Private m_PDict As Dictionary(Of String, clsProfile)
	''' <summary>
	''' Holds entries in file order, one for each profile added to m_PDict.
	''' </summary>
	Private m_TList As List(Of TitleID)
	Private m_Users As SortedList(Of String, String)

	Public Structure TitleID
		Dim ID As String
		Dim Title As String
	End Structure

	Public Event ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
	Public Event RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

	ReadOnly Property ProfilerDictionary() As Dictionary(Of String, clsProfile)
		Get
			Return m_PDict
		End Get
	End Property

	ReadOnly Property TitleList() As TitleID()
		Get
			' Returns a new array each time, so callers cannot change the internal list through
			' it.
			Return m_TList.ToArray
		End Get
	End Property

	ReadOnly Property Users() As SortedList(Of String, String)
		Get
			' Stays Nothing until a load finishes without being cancelled.
			Return m_Users
		End Get
	End Property

	Sub Load(ByVal Filename As String, ByVal ImageDir As String)
		LoadFile(Filename, ImageDir)
	End Sub

	Sub CancelLoad()
		If m_bgwLoad IsNot Nothing Then
			If m_bgwLoad.IsBusy Then
				' CancelAsync only sets CancellationPending, and DoWork checks it once per DVD, so
				' the profile being built is finished first.
				m_bgwLoad.CancelAsync()
			End If
		End If
	End Sub

	Private _MeasureImageSizes As Boolean
	''' <summary>
	''' Copied into each clsProfile as it is built, so changing it during a load affects only the
	''' profiles that come after.
	''' </summary>
	Property MeasureImageSizes() As Boolean
		Get
			Return _MeasureImageSizes
		End Get
		Set(ByVal value As Boolean)
			_MeasureImageSizes = value
		End Set
	End Property

	Private Sub CheckMissingChildren()
		Try
			' For each profile, the first absent child ID triggers one rebuild, which rescans all
			' of its children, so the inner loop exits after that.
			For Each P As clsProfile In m_PDict.Values
				For Each PID As String In P.BoxSetContents
					If Not m_PDict.ContainsKey(PID) Then
						P.HasMissingBoxsetChildren = True
						RebuildBoxsetChildren(P)
						Exit For
					End If
				Next
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Counts lines whose trimmed text starts with "&lt;DVD&gt;" and halves the result, so 2400
	''' such lines give 1200; the figure is only used to scale progress percentages.
	''' </summary>
	Private Function CountProfiles(ByVal FileName As String)
		Dim NumberOfProfiles As Integer
		Try
			Dim sr As New StreamReader(FileName)
			Dim LineIn As String = sr.ReadLine
			Do While LineIn IsNot Nothing
				If LineIn.Trim.StartsWith("<DVD>") Then NumberOfProfiles += 1
				LineIn = sr.ReadLine
			Loop
			sr.Close()
			NumberOfProfiles /= 2

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return NumberOfProfiles
	End Function

	Public Sub Dispose()

	End Sub

	Private Sub LoadFile(ByVal Filename As String, ByVal ImageDir As String)
		Try
			m_FileName = Filename
			m_ImageDir = ImageDir
			' New collections on each load, so profiles from an earlier load are dropped.
			m_PDict = New Dictionary(Of String, clsProfile)
			m_TList = New List(Of TitleID)
			m_NumProfiles = CountProfiles(Filename)
			m_bgwLoad = New BackgroundWorker
			m_bgwLoad.WorkerReportsProgress = True
			m_bgwLoad.WorkerSupportsCancellation = True
			' Returns at once; the results arrive through RunWorkerCompleted.
			m_bgwLoad.RunWorkerAsync()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub
	Private Sub m_bgwLoad_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_bgwLoad.DoWork
		Try
			Using reader As XmlReader = XmlReader.Create(m_FileName)
				Dim Index As Integer = 0
				Dim UsersDict As New SortedList(Of String, String)
				' Requires the root element to be Collection; ReadStartElement throws otherwise,
				' and the catch reports it.
				reader.ReadStartElement("Collection")
				If reader.Name <> "DVD" Then reader.ReadToFollowing("DVD")
				' XNode.ReadFrom leaves the reader after the element, which is already the next DVD
				' in a file without indentation. When ReadToFollowing finds no further DVD, Name is
				' no longer "DVD" and the loop ends.
				Do While reader.Name = "DVD" AndAlso m_bgwLoad.CancellationPending = False
					Index += 1
					Dim D As XElement = XNode.ReadFrom(reader)
					Dim P As New clsProfile
					P.ImageDirectory = m_ImageDir
					P.MeasureImageSizes = MeasureImageSizes
					Dim ProfileID As String = P.BuildProfile(D)
					m_PDict.Add(ProfileID, P)
					Dim TI As TitleID
					TI.ID = ProfileID
					TI.Title = P.Title
					m_TList.Add(TI)

					If P.WatchedBy.Count > 0 Then
						For Each WB As clsWatchedBy In P.WatchedBy
							If Not UsersDict.ContainsKey(WB.UserName) Then
								UsersDict.Add(WB.UserName, WB.UserName)
							End If
						Next
					End If

					If Index Mod 100 = 0 Then
						' Gives the percentage of the estimated total, so 300 profiles read out of
						' 1200 reports 25.
						m_bgwLoad.ReportProgress((Index * 100) \ m_NumProfiles)
					End If

					If reader.Name <> "DVD" Then reader.ReadToFollowing("DVD")
				Loop
				' After a cancel, the partial m_PDict and m_TList remain, but m_Users is not
				' updated and the box set check is skipped.
				If m_bgwLoad.CancellationPending Then
					e.Cancel = True
				Else
					CheckMissingChildren()
					m_Users = UsersDict
				End If
			End Using
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	Private Sub m_bgwLoad_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles m_bgwLoad.ProgressChanged
		RaiseEvent ProgressChanged(sender, e)
	End Sub

	Private Sub m_bgwLoad_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_bgwLoad.RunWorkerCompleted
		RaiseEvent RunWorkerCompleted(sender, e)
	End Sub

	''' <summary>
	''' Splits the box set's child IDs into those loaded and those missing, then stores both arrays
	''' and their counts, and clears IsBoxSetParent when no child is loaded. For children A, B and C
	''' with only B loaded, the result is contents {B}, missing {A, C}, and counts 1 and 2.
	''' </summary>
	Private Sub RebuildBoxsetChildren(ByVal Profile As clsProfile)
		Try
			Dim Children As New List(Of String)
			Dim MissingChildren As New List(Of String)
			For Each C As String In Profile.BoxSetContents
				If m_PDict.ContainsKey(C) Then
					Children.Add(C)
				Else
					MissingChildren.Add(C)
				End If
				Profile.BoxSetContents = Children.ToArray
				Profile.MissingChildren = MissingChildren.ToArray
				Profile.NumberOfMissingChildren = MissingChildren.Count
				Profile.NumberOfBoxsetChildren = Children.Count
				If Children.Count = 0 Then Profile.IsBoxSetParent = False
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

End Class
