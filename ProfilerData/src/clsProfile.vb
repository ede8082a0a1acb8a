' Turns one DVD profile XML element into flat properties plus derived counts and flags.
' BuildProfile passes each child element to Selector, which converts it by element name. Selector
' collects cast and crew dividers in m_LstDividers and carries the current episode in m_Episode
' from entry to entry. BuildProfile then, in this order, compacts the countries of origin,
' publishes the dividers, fills the NumberOf counts, reads the cover image files and sets the
' box-set flags. Every error ends in clsError.ShowError rather than being rethrown, so a bad
' element leaves its properties unchanged and parsing goes on. Properties are not reset between
' calls, so a second BuildProfile on the same instance keeps values for elements the new profile
' lacks.
Option Explicit On
Option Strict On

Public Class clsProfile
	''' <summary>
	''' Dividers from the Actors and Credits sections in the order those sections appear; recreated
	''' at the start of each BuildProfile and published as Dividers.
	''' </summary>
	Private m_LstDividers As List(Of clsDivider)
	Private m_MediaTypes As New SortedList(Of String, String)
	''' <summary>
	''' Episode label from the first attribute of the latest episode divider; it is passed to every
	''' following actor or credit and cleared at the end of each Actors or Credits section, so cast
	''' episodes do not carry into crew.
	''' </summary>
	Private m_Episode As String

	''' <summary>
	''' Returns ID as set by Selector even when a later step fails, because exceptions are shown
	''' rather than rethrown; with no ID element the result is Nothing.
	''' </summary>
	Friend Function BuildProfile(ByVal DvdElement As XElement) As String
		Try
			m_LstDividers = New List(Of clsDivider)
			For Each SubElement As XElement In DvdElement.Elements
				' Selector catches its own errors, so one malformed child does not stop the rest
				' of the loop.
				Selector(SubElement)
			Next
			SetCountriesOfOrigin()
			' Dividers collected from both the cast and crew sections are published before
			' SetNumberOf, which counts them.
			Me.Dividers = m_LstDividers.ToArray
			SetNumberOf()
			' CStr on a missing ID element gives Nothing, which String.Format turns into an empty
			' segment of the image file names.
			ScanImages(CStr(DvdElement.Element("ID")))
			' Runs last because it reads BoxSetContents, BoxSetParent and MediaTypes, including
			' any CustomMediaType that Selector appended.
			CheckBoxSet()

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

		Return ID
	End Function
	''' <summary>
	''' Collects the three single country fields in order and skips empty ones; under VB string
	''' comparison a field left Nothing equals String.Empty and is skipped too. Example: first and
	''' third set, second empty gives a two-element array.
	''' </summary>
	Private Sub SetCountriesOfOrigin()
		Try
			Dim LstCoO As List(Of String) = New List(Of String)()
			If CountryOfOrigin <> String.Empty Then LstCoO.Add(CountryOfOrigin)
			If CountryOfOrigin2 <> String.Empty Then LstCoO.Add(CountryOfOrigin2)
			If CountryOfOrigin3 <> String.Empty Then LstCoO.Add(CountryOfOrigin3)
			CountriesOfOrigin = LstCoO.ToArray()
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub
	''' <summary>
	''' A profile with exactly one content entry counts as a combo when it has more than one media
	''' type, and otherwise as having a bonus feature; one child with BluRay and DVD sets IsCombo.
	''' Flags are only set to True here, never cleared. Exceptions reach the handler in
	''' BuildProfile.
	''' </summary>
	Private Sub CheckBoxSet()
		If BoxSetContents.Count > 0 Then
			IsBoxSetParent = True
		End If
		If BoxSetParent <> String.Empty Then
			IsBoxSetChild = True
		End If
		If BoxSetContents.Count = 1 Then
			If MediaTypes.Count() > 1 Then
				IsCombo = True
			Else
				HasBonusFeature = True
			End If
		End If
	End Sub
	''' <summary>
	''' Maps a raw score above zero by half plus 0.5: raw 1 gives 1.0, raw 10 gives 5.5, raw 19
	''' gives 10.0. Zero or negative input gives 0.
	''' </summary>
	Private Function ConvertReview(ByVal Raw As Double) As Double
		Dim Result As Double = 0
		If Raw > 0 Then
			Result = Raw * (9.5 / 19.0) + 0.5
		End If
		Return Result
	End Function

	''' <summary>
	''' Returns the text of each child element in document order; on an error the items gathered so
	''' far are returned.
	''' </summary>
	Private Function GetMulti(ByVal Element As XElement) As String()
		Dim List As New List(Of String)
		Try
			For Each Item As XElement In Element.Elements
				List.Add(Item.Value)
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return List.ToArray
	End Function
	''' <summary>
	''' Parses every attribute in attribute order with CDbl, which follows the current culture; a
	''' value that fails ends the list there, and the partial array is returned.
	''' </summary>
	Private Function GetMultiDouble(ByVal Element As XElement) As Double()
		Dim List As New List(Of Double)
		Try
			For Each Item As XAttribute In Element.Attributes
				List.Add(CDbl(Item.Value))
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return List.ToArray
	End Function
	''' <summary>
	''' Does nothing unless ImageDirectory exists, leaving size and dimension properties as they
	''' were. Cover files are the ID followed by f for the front or b for the back, with a .jpg
	''' extension.
	''' </summary>
	Private Sub ScanImages(ByVal ID As String)
		Try
			If IO.Directory.Exists(ImageDirectory) Then
				Dim FrontImageFile As String = String.Format("{0}\{1}f.jpg", ImageDirectory, ID)
				Dim BackImageFile As String = String.Format("{0}\{1}b.jpg", ImageDirectory, ID)
				Dim FrontImageSize As Long
				If IO.File.Exists(FrontImageFile) Then
					Dim fiFile As New IO.FileInfo(FrontImageFile)
					FrontImageSize = fiFile.Length
				Else
					FrontImageSize = 0
				End If
				Dim BackImageSize As Long
				If IO.File.Exists(BackImageFile) Then
					Dim fiFile As New IO.FileInfo(BackImageFile)
					BackImageSize = fiFile.Length
				Else
					BackImageSize = 0
				End If
				' CInt throws OverflowException for a file over Int32.MaxValue bytes; the handler
				' below catches it before FrontEqualsBack is set.
				Me.FrontImageSize = CInt(FrontImageSize)
				Me.BackImageSize = CInt(BackImageSize)
				' Two missing files both give 0, so the size check keeps them from being reported
				' as equal; equal byte counts are taken as the same image without comparing
				' contents.
				Me.FrontEqualsBack = Me.FrontImageSize > 0 AndAlso Me.FrontImageSize = Me.BackImageSize

				' Decoding pixel dimensions opens each file, so it is done only when requested;
				' only the first frame is measured.
				' The decoding lives in its own method, so runtimes without PresentationCore load it
				' only when sizes are measured.
				If Me.MeasureImageSizes Then MeasureImages(FrontImageFile, BackImageFile)

			End If
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Measures each file independently, and a missing file leaves its height and width untouched.
	''' With no handler here, a decode error on the front image goes to ScanImages and the back
	''' image is then not measured.
	''' </summary>
	Private Sub MeasureImages(ByVal FrontImageFile As String, ByVal BackImageFile As String)
		If IO.File.Exists(FrontImageFile) Then
			Using File As IO.FileStream = IO.File.OpenRead(FrontImageFile)
				Dim decoder As System.Windows.Media.Imaging.BitmapDecoder = System.Windows.Media.Imaging.BitmapDecoder.Create(File,
			   System.Windows.Media.Imaging.BitmapCreateOptions.IgnoreColorProfile,
			   System.Windows.Media.Imaging.BitmapCacheOption.Default)
				Me.FrontImageHeight = decoder.Frames(0).PixelHeight
				Me.FrontImageWidth = decoder.Frames(0).PixelWidth
			End Using
		End If
		If IO.File.Exists(BackImageFile) Then
			Using File As IO.FileStream = IO.File.OpenRead(BackImageFile)
				Dim decoder As System.Windows.Media.Imaging.BitmapDecoder = System.Windows.Media.Imaging.BitmapDecoder.Create(File,
			   System.Windows.Media.Imaging.BitmapCreateOptions.IgnoreColorProfile,
			   System.Windows.Media.Imaging.BitmapCacheOption.Default)
				Me.BackImageHeight = decoder.Frames(0).PixelHeight
				Me.BackImageWidth = decoder.Frames(0).PixelWidth
			End Using
		End If
	End Sub

	''' <summary>
	''' Stores one child element by its local name, converting text with CDate, CInt or CBool, which
	''' follow the current culture. A conversion error is shown and swallowed, so the property keeps
	''' its earlier value and BuildProfile moves to the next element.
	''' </summary>
	Private Sub Selector(ByVal SubElement As XElement)
		Try
			Select Case SubElement.Name.LocalName
				Case "ProfileTimestamp"
					Me.ProfileTimestamp = CDate(SubElement.Value)
				Case "ID"
					Me.ID = SubElement.Value
				Case "ID_Base"
					Me.ID_Base = SubElement.Value
				Case "ID_VariantNum"
					Me.ID_VariantNum = SubElement.Value
				Case "ID_LocalityID"
					Me.ID_LocalityID = SubElement.Value
				Case "ID_LocalityDesc"
					Me.ID_LocalityDesc = SubElement.Value
				Case "ID_Type"
					Me.ID_Type = SubElement.Value
				Case "MediaTypes"
					Dim LstMediaType As New List(Of String)
					For Each MediaType As XElement In SubElement.Elements
						' Keeps only entries whose value is exactly the lowercase text true, then
						' reverses them: DVD true, HDDVD false, BluRay true yields BluRay, DVD.
						If MediaType.Value = "true" Then
							LstMediaType.Add(MediaType.Name.LocalName)
						End If
					Next
					LstMediaType.Reverse()
					Me.MediaTypes = LstMediaType.ToArray
				Case "UPC"
					Me.UPC = SubElement.Value
				Case "CollectionNumber"
					' Val reads the leading number and gives 0 for non-numeric text instead of
					' throwing, unlike the CInt calls elsewhere.
					Me.CollectionNumber = CInt(Val(SubElement.Value))
				Case "CollectionType"
					Me.CollectionType = SubElement.Value
					' Set after CollectionType, so CollectionType is kept even when this attribute
					' is missing or not a Boolean.
					Me.IsOwned = CBool(SubElement.Attribute("IsPartOfOwnedCollection"))
				Case "Title"
					Me.Title = SubElement.Value
				Case "DistTrait"
					Me.DistTrait = SubElement.Value
				Case "OriginalTitle"
					Me.OriginalTitle = SubElement.Value
				Case "CountryOfOrigin"
					Me.CountryOfOrigin = SubElement.Value
				Case "CountryOfOrigin2"
					Me.CountryOfOrigin2 = SubElement.Value
				Case "CountryOfOrigin3"
					Me.CountryOfOrigin3 = SubElement.Value
				Case "ProductionYear"
					Me.ProductionYear = CInt(SubElement.Value)
				Case "Released"
					Me.Released = CDate(SubElement.Value)
				Case "RunningTime"
					Me.RunningTime = CInt(SubElement.Value)
				Case "RatingSystem"
					Me.RatingSystem = SubElement.Value
				Case "Rating"
					Me.Rating = SubElement.Value
				Case "RatingAge"
					Me.RatingAge = CInt(SubElement.Value)
				Case "RatingVariant"
					Me.RatingVariant = CInt(SubElement.Value)
				Case "RatingDetails"
					Me.RatingDetails = SubElement.Value
				Case "CaseType"
					Me.CaseType = SubElement.Value
				Case "CaseSlipCover"
					Me.CaseSlipCover = CBool(SubElement.Value)
				Case "Genres"
					Me.Genres = GetMulti(SubElement)
				Case "Regions"
					Me.Regions = GetMulti(SubElement)
				Case "Format"
					Dim Format As New clsFormat
					Format.SetFormat(SubElement)
					Me.Format = Format
				Case "Features"
					Dim Features As New clsFeatures
					Features.SetFeatures(SubElement)
					Me.Features = Features
				Case "Studios"
					Me.Studios = GetMulti(SubElement)
				Case "MediaCompanies"
					Me.MediaCompanies = GetMulti(SubElement)
				Case "Audio"
					Dim LstAudio As New List(Of clsAudioTrack)
					For Each AudioTrack As XElement In SubElement.Elements
						Dim Audio As New clsAudioTrack
						Audio.SetAudio(AudioTrack)
						LstAudio.Add(Audio)
					Next
					Me.Audio = LstAudio.ToArray
				Case "Subtitles"
					Me.Subtitles = GetMulti(SubElement)
				Case "SRP"
					Dim SRP As New clsAmount
					SRP.SetAmount(SubElement)
					Me.SRP = SRP
				Case "Actors"
					Dim DictActors As New Dictionary(Of String, clsActor)
					Dim LstCast As New List(Of clsActor)
					' Performers are de-duplicated by FullName into DictActors, the first entry
					' winning, while LstCast keeps every entry, dividers included, in document
					' order. Any divider type other than an end divider also becomes a clsDivider
					' tagged Cast.
					For Each Performer As XElement In SubElement.Elements
						Dim Actor As New clsActor
						Actor.SetActor(Performer, m_Episode)
						If Actor.DividerType = clsActor.eDividerType.Performer Then
							If Not DictActors.ContainsKey(Actor.FullName) Then
								DictActors.Add(Actor.FullName, Actor)
							End If
							LstCast.Add(Actor)
						ElseIf Actor.DividerType = clsActor.eDividerType.EndDivider Then
							LstCast.Add(Actor)
						Else
							Dim Divider As New clsDivider
							Divider.SetDivider(Performer, "Cast")
							m_LstDividers.Add(Divider)
							LstCast.Add(Actor)
						End If
						If Actor.DividerType = clsActor.eDividerType.EpisodeDivider Then
							' Actors after an episode divider receive this label through SetActor
							' until the next episode divider or the end of the section.
							m_Episode = Performer.FirstAttribute.Value
						End If
					Next
					Me.Actors = DictActors.Values.ToArray
					Me.Cast = LstCast.ToArray
					m_Episode = String.Empty
				Case "Credits"
					Dim DictCredits As New Dictionary(Of String, clsCredit)
					Dim LstDirector As New List(Of String)
					Dim LstCrew As New List(Of clsCredit)
					For Each CrewMember As XElement In SubElement.Elements
						Dim Credit As New clsCredit
						Credit.SetCredit(CrewMember, m_Episode)
						If Credit.DividerType = clsCredit.eDividerType.Performer Then
							' Keyed by name and subtype, so one person credited as both Director
							' and Writer keeps two entries, while a repeated identical credit is
							' kept once.
							Dim CreditKey As String = String.Format("{0}/{1}", Credit.FullName, Credit.CreditSubtype)
							If Not DictCredits.ContainsKey(CreditKey) Then
								DictCredits.Add(CreditKey, Credit)
							End If
							LstCrew.Add(Credit)
						ElseIf Credit.DividerType = clsCredit.eDividerType.EndDivider Then
							LstCrew.Add(Credit)
						Else
							Dim Divider As New clsDivider
							Divider.SetDivider(CrewMember, "Crew")
							m_LstDividers.Add(Divider)
							LstCrew.Add(Credit)
						End If
						' Checked for every entry whatever its divider type; each name is kept
						' once, in order of first appearance.
						If Credit.CreditSubtype = "Director" AndAlso Not LstDirector.Contains(Credit.FullName) Then
							LstDirector.Add(Credit.FullName)
						End If
						If Credit.DividerType = clsCredit.eDividerType.EpisodeDivider Then
							m_Episode = CrewMember.FirstAttribute.Value
						End If
					Next
					Me.Credits = DictCredits.Values.ToArray
					Me.Crew = LstCrew.ToArray
					m_Episode = String.Empty
					Me.Director = LstDirector.ToArray
				Case "Overview"
					Me.Overview = SubElement.Value
				Case "EasterEggs"
					Me.EasterEggs = SubElement.Value
				Case "Discs"
					Dim LstDisc As New List(Of clsDisc)
					For Each DiscElement As XElement In SubElement.Elements
						Dim Disc As New clsDisc
						Disc.SetDisc(DiscElement)
						LstDisc.Add(Disc)
					Next
					Me.Discs = LstDisc.ToArray
				Case "SortTitle"
					Me.SortTitle = SubElement.Value
				Case "LastEdited"
					Me.LastEdited = CDate(SubElement.Value)
				Case "WishPriority"
					Dim Priority() As String = {
						"0 - Not Set",
						"1 - Vague Interest",
						"2 - Like to Have It",
						"3 - Want It",
						"4 - Really Want It",
						"5 -Need It"
					}
					' The numeric value indexes the six labels, so 3 gives 3 - Want It; a value
					' outside 0 to 5 throws and WishPriority keeps its earlier value.
					Me.WishPriority = Priority(CInt(SubElement.Value))
				Case "CountAs"
					Me.CountAs = CInt(SubElement.Value)
				Case "PurchaseInfo"
					Dim PI As New clsPurchaseInfo
					PI.SetPurchaseInfo(SubElement)
					Me.PurchaseInfo = PI
					Me.PurchasePrice = PI.PurchasePrice
				Case "Review"
					' Expects at least four attributes, taken as movie, video, audio and extras;
					' with fewer, indexing throws and the remaining review properties stay unset.
					Me.Review = GetMultiDouble(SubElement)
					Me.ReviewMovie = ConvertReview(Me.Review(0))
					Me.ReviewVideo = ConvertReview(Me.Review(1))
					Me.ReviewAudio = ConvertReview(Me.Review(2))
					Me.ReviewExtras = ConvertReview(Me.Review(3))
				Case "MediaBanners"
					Dim MB As New clsMediaBanners
					MB.SetMediaBanners(SubElement)
					Me.MediaBanners = MB
				Case "Events"
					Dim LstEvents As New List(Of clsEvent)
					Dim LstWatchedBy As New List(Of clsWatchedBy)
					For Each ev As XElement In SubElement.Elements
						Dim ProfileEvent As New clsEvent
						ProfileEvent.SetEvent(ev)
						LstEvents.Add(ProfileEvent)
						' CStr of a missing EventType child gives Nothing, which does not match
						' Watched, so such an event goes only into Events.
						Dim EventType As String = CStr(ev.Element("EventType"))
						If EventType = "Watched" Then
							Dim WB As New clsWatchedBy
							WB.SetWatchedBy(ev)
							LstWatchedBy.Add(WB)
						End If
					Next
					Me.Events = LstEvents.ToArray
					Me.WatchedBy = LstWatchedBy.ToArray
				Case "BoxSet"
					' A BoxSet without a Parent child throws here, and BoxSetContents is then left
					' unset.
					Me.BoxSetParent = SubElement.Element("Parent").Value
					Dim LStr As New List(Of String)
					For Each Item As XElement In SubElement.Element("Contents").Elements
						LStr.Add(Item.Value)
					Next
					Me.BoxSetContents = LStr.ToArray
				Case "LoanInfo"
					Dim LI As New clsLoanInfo
					LI.SetLoanInfo(SubElement)
					Me.LoanInfo = LI
				Case "Notes"
					Me.Notes = SubElement.Value
				Case "Tags"
					Dim Tagslist As New List(Of String)
					For Each tag As XElement In SubElement.Elements
						' A tag without a Name attribute adds Nothing to the list.
						Tagslist.Add(CStr(tag.Attribute("Name")))
					Next
					Me.Tags = Tagslist.ToArray

				Case "Locks"
					Dim Locks As New clsLocks
					Locks.SetLocks(SubElement)
					Me.Locks = Locks
				Case "Exclusions"
					Dim Exclusions As New clsExclusions
					Exclusions.SetExclusions(SubElement)
					Me.Exclusions = Exclusions
				' Listed so these known elements do not reach Case Else.
				Case "MyLinks", "PluginCustomData"
					' Do Nothing
				Case "CustomMediaType"
					' Appends to the media types stored so far; if this element comes before
					' MediaTypes in the profile, the MediaTypes case later replaces the array and
					' drops it.
					Dim MTl As List(Of String) = Me.MediaTypes.ToList
					MTl.Add(SubElement.Value)
					Me.MediaTypes = MTl.ToArray
				Case Else
					' Caught by the handler below like any other error, so an unknown element is
					' reported and parsing continues.
					Throw New FormatException(String.Format("Node {0} was not expected!", SubElement.Name.LocalName))
			End Select
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub
	''' <summary>
	''' Must run after Selector, SetCountriesOfOrigin and the publishing of Dividers, since it
	''' counts their arrays. Array properties default to empty, so an absent section gives 0; the
	''' first exception stops the remaining assignments.
	''' </summary>
	Private Sub SetNumberOf()
		Try
			NumberOfAudiotracks = Audio.Count()
			NumberOfBoxsetChildren = BoxSetContents.Count()
			NumberOfCast = NumCast()
			NumberOfCoOs = CountriesOfOrigin.Count()
			NumberOfCrew = NumCrew()
			NumberOfDirectors = Director.Count()
			NumberOfDiscs = Discs.Count()
			NumberOfDividers = Dividers.Count()
			NumberOfEvents = Events.Count()
			NumberOfGenres = Genres.Count()
			NumberOfMediaCompanies = MediaCompanies.Count()
			NumberOfMediaTypes = MediaTypes.Count()
			NumberOfMissingChildren = MissingChildren.Count()
			NumberOfPuppeteer = NumPuppeteer()
			NumberOfRegions = Regions.Count()
			NumberOfStudios = Studios.Count()
			NumberOfSubtitles = Subtitles.Count()
			NumberOfTags = Tags.Count()
			NumberOfUncredited = NumUncredited()
			NumberOfVoiceOnly = NumVoice()
			NumberOfWatchedBys = WatchedBy.Count()
		Catch ex As Exception
			clsError.ShowError(ex)

		End Try

	End Sub
	''' <summary>
	''' Actors, as filled by Selector, holds only performers de-duplicated by FullName, so a person
	''' listed twice in the cast counts once.
	''' </summary>
	Private Function NumCast() As Integer
		Dim Num As Integer = 0
		Try
			For Each Actor As clsActor In Me.Actors
				If Actor.DividerType = clsActor.eDividerType.Performer Then
					Num += 1
				End If
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

		Return Num
	End Function
	''' <summary>
	''' Counts unique performers flagged Uncredited; NumVoice and NumPuppeteer below follow the same
	''' pattern for their own flags.
	''' </summary>
	Private Function NumUncredited() As Integer
		Dim Num As Integer = 0
		Try
			For Each Actor As clsActor In Me.Actors
				If Actor.DividerType = clsActor.eDividerType.Performer AndAlso Actor.Uncredited Then
					Num += 1
				End If
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
		Return Num
	End Function
	Private Function NumVoice() As Integer
		Dim Num As Integer = 0
		Try
			For Each Actor As clsActor In Me.Actors
				If Actor.DividerType = clsActor.eDividerType.Performer AndAlso Actor.Voice Then
					Num += 1
				End If
			Next
		Catch ex As Exception
			clsError.ShowError(ex)

		End Try
		Return Num
	End Function
	Private Function NumPuppeteer() As Integer
		Dim Num As Integer = 0
		Try
			For Each Actor As clsActor In Me.Actors
				If Actor.DividerType = clsActor.eDividerType.Performer AndAlso Actor.Puppeteer Then
					Num += 1
				End If
			Next
		Catch ex As Exception
			clsError.ShowError(ex)

		End Try
		Return Num
	End Function
	''' <summary>
	''' Counts performer-type entries in Credits, which are unique per name and subtype, so one
	''' person with two roles counts twice.
	''' </summary>
	Private Function NumCrew() As Integer
		Dim Num As Integer = 0
		Try
			For Each Crew As clsCredit In Me.Credits
				If Crew.DividerType = clsCredit.eDividerType.Performer Then
					Num += 1
				End If
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try

		Return Num
	End Function

	''' <summary>
	''' Array properties start empty rather than Nothing, so SetNumberOf and CheckBoxSet can count
	''' them when a section is absent.
	''' </summary>
	Public Property Actors As clsActor() = {}
	Public Property Audio As clsAudioTrack() = {}
	Public Property BackImageSize As Integer
	Public Property BackImageHeight As Integer
	Public Property BackImageWidth As Integer
	Public Property BoxSetContents As String() = {}
	Public Property BoxSetParent As String
	Public Property CaseSlipCover As Boolean
	Public Property CaseType As String
	Public Property Cast As clsActor() = {}
	Public Property CollectionNumber As Integer
	Public Property CollectionType As String
	Public Property CountAs As Integer
	Public Property CountryOfOrigin As String
	Public Property CountryOfOrigin2 As String
	Public Property CountryOfOrigin3 As String
	Public Property CountriesOfOrigin As String() = {}
	Public Property Credits As clsCredit() = {}
	Public Property Crew As clsCredit() = {}
	Public Property Director As String() = {}
	Public Property Discs As clsDisc() = {}
	Public Property DistTrait As String
	Public Property Dividers As clsDivider() = {}
	Public Property EasterEggs As String
	Public Property Events As clsEvent() = {}
	Public Property Exclusions As New clsExclusions
	Public Property Features As clsFeatures
	Public Property Format As clsFormat
	Public Property FrontEqualsBack As Boolean
	Public Property FrontImageSize As Integer
	Public Property FrontImageHeight As Integer
	Public Property FrontImageWidth As Integer
	Public Property Genres As String() = {}
	Public Property HasBonusFeature As Boolean
	Public Property HasMissingBoxsetChildren As Boolean
	Public Property ID As String
	Public Property ID_Base As String
	Public Property ID_LocalityDesc As String
	Public Property ID_LocalityID As String
	Public Property ID_Type As String
	Public Property ID_VariantNum As String
	Public Property ImageDirectory As String
	Public Property IsBoxSetChild As Boolean
	Public Property IsBoxSetParent As Boolean
	Public Property IsCombo As Boolean
	Public Property IsOwned As Boolean
	Public Property LastEdited As Date
	Public Property LoanInfo As clsLoanInfo
	Public Property Locks As clsLocks
	Public Property MediaBanners As clsMediaBanners
	Public Property MediaCompanies As String() = {}
	Public Property MediaTypes As String() = {}
	Public Property MissingChildren As String() = {}
	Public Property Notes As String
	Public Property NumberOfAudiotracks As Integer
	Public Property NumberOfBoxsetChildren As Integer
	Public Property NumberOfCast As Integer
	Public Property NumberOfCoOs As Integer
	Public Property NumberOfCrew As Integer
	Public Property NumberOfDirectors As Integer
	Public Property NumberOfDiscs As Integer
	Public Property NumberOfDividers As Integer
	Public Property NumberOfEvents As Integer
	Public Property NumberOfGenres As Integer
	Public Property NumberOfMediaCompanies As Integer
	Public Property NumberOfMediaTypes As Integer
	Public Property NumberOfMissingChildren As Integer
	Public Property NumberOfPuppeteer As Integer
	Public Property NumberOfRegions As Integer
	Public Property NumberOfStudios As Integer
	Public Property NumberOfSubtitles As Integer
	Public Property NumberOfTags As Integer
	Public Property NumberOfUncredited As Integer
	Public Property NumberOfVoiceOnly As Integer
	Public Property NumberOfWatchedBys As Integer
	Public Property OriginalTitle As String
	Public Property Overview As String
	Public Property ProductionYear As Integer
	Public Property ProfileTimestamp As Date
	Public Property PurchaseInfo As clsPurchaseInfo
	Public Property PurchasePrice As clsAmount
	Public Property Rating As String
	Public Property RatingAge As Integer
	Public Property RatingDetails As String
	Public Property RatingSystem As String
	Public Property RatingVariant As Integer
	Public Property Regions As String() = {}
	Public Property Released As Date
	''' <summary>
	''' No default: stays Nothing until a Review element is parsed.
	''' </summary>
	Public Property Review As Double()
	Public Property ReviewAudio As Double
	Public Property ReviewExtras As Double
	Public Property ReviewMovie As Double
	Public Property ReviewVideo As Double
	Public Property RunningTime As Integer
	Public Property SortTitle As String
	Public Property SRP As clsAmount
	Public Property Studios As String() = {}
	Public Property Subtitles As String() = {}
	Public Property Tags As String() = {}
	Public Property Title As String
	Public Property UPC As String
	Public Property WatchedBy As clsWatchedBy() = {}
	Public Property WishPriority As String

	''' <summary>
	''' When True, ScanImages also decodes the cover images for pixel dimensions; it must be set
	''' before BuildProfile to take effect.
	''' </summary>
	Friend Property MeasureImageSizes As Boolean

End Class
