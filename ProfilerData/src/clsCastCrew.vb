' Reads one cast or crew line from a profile's XML into clsActor or clsCredit, and a divider line
' into clsDivider. Each class is filled by its Set method from one element. A missing attribute
' gives Nothing through CStr. clsCredit reuses GetDividerType and JoinName from clsActor, so both
' classes type dividers and build full names the same way. SetActor and SetCredit report a failure
' through clsError and return with the fields set so far, while SetDivider lets the exception
' reach its caller.
Imports System.Xml.Linq

''' <summary>
''' One cast entry: a performer, or a divider line (group, episode or end of group).
''' </summary>
Public Class clsActor
	''' <summary>
	''' clsCredit.SetCredit converts this enum into its own by numeric value, so both enums must
	''' keep the same members in the same order.
	''' </summary>
	Public Enum eDividerType
		Performer
		EndDivider
		EpisodeDivider
		Divider
	End Enum

	Public Property DividerType As eDividerType
	Public Property FirstName As String
	Public Property MiddleName As String
	Public Property LastName As String
	Public Property FullName As String
	Public Property Role As String
	Public Property CreditedAs As String
	Public Property Caption As String
	Public Property Episode As String
	Public Property Uncredited As Boolean
	Public Property Voice As Boolean
	Public Property Puppeteer As Boolean

	''' <summary>
	''' An Actor element is a performer; a Divider element is typed by its Type attribute.
	''' </summary>
	Sub SetActor(ByVal Performer As XElement, ByVal Episode As String)
		Try
			Me.Episode = Episode
			DividerType = GetDividerType(Performer)
			Caption = CStr(Performer.Attribute("Caption"))
			FirstName = CStr(Performer.Attribute("FirstName"))
			MiddleName = CStr(Performer.Attribute("MiddleName"))
			LastName = CStr(Performer.Attribute("LastName"))
			' Empty or missing parts are skipped, so FirstName "Cora" with no MiddleName and
			' LastName "Dunn" gives "Cora Dunn" with one space.
			FullName = JoinName(FirstName, MiddleName, LastName)
			Role = CStr(Performer.Attribute("Role"))
			CreditedAs = CStr(Performer.Attribute("CreditedAs"))
			' Only the exact text "true" sets a flag; "True", "1" or a missing attribute all give
			' False.
			Uncredited = CStr(Performer.Attribute("Uncredited")) = "true"
			Voice = CStr(Performer.Attribute("Voice")) = "true"
			Puppeteer = CStr(Performer.Attribute("Puppeteer")) = "true"
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

	Friend Shared Function GetDividerType(ByVal Entry As XElement) As eDividerType
		' Only the local name is compared, so any element not named Divider counts as a performer,
		' whatever its namespace.
		If Entry.Name.LocalName <> "Divider" Then Return eDividerType.Performer
		Select Case CStr(Entry.Attribute("Type"))
			Case "Episode"
				Return eDividerType.EpisodeDivider
			Case "EndDiv"
				Return eDividerType.EndDivider
			' A missing Type attribute or an unlisted value makes a plain group divider.
			Case Else
				Return eDividerType.Divider
		End Select
	End Function

	Friend Shared Function JoinName(ParamArray Parts As String()) As String
		' When every part is empty this gives an empty string, not Nothing.
		Return String.Join(" ", Parts.Where(Function(Part) Not String.IsNullOrEmpty(Part)))
	End Function
End Class

''' <summary>
''' One crew entry: a credited person, or a divider line, typed as for the cast.
''' </summary>
Public Class clsCredit
	Public Enum eDividerType
		Performer
		EndDivider
		EpisodeDivider
		Divider
	End Enum

	Public Property DividerType As eDividerType
	Public Property FirstName As String
	Public Property MiddleName As String
	Public Property LastName As String
	Public Property FullName As String
	Public Property CreditType As String
	Public Property CreditSubtype As String
	Public Property CreditedAs As String
	Public Property Caption As String
	Public Property Episode As String

	Sub SetCredit(ByVal CrewMember As XElement, ByVal Episode As String)
		Try
			Me.Episode = Episode
			' The cast as Integer works only while both eDividerType enums list Performer,
			' EndDivider, EpisodeDivider and Divider in this order.
			DividerType = CType(clsActor.GetDividerType(CrewMember), eDividerType)
			Caption = CStr(CrewMember.Attribute("Caption"))
			FirstName = CStr(CrewMember.Attribute("FirstName"))
			MiddleName = CStr(CrewMember.Attribute("MiddleName"))
			LastName = CStr(CrewMember.Attribute("LastName"))
			FullName = clsActor.JoinName(FirstName, MiddleName, LastName)
			CreditType = CStr(CrewMember.Attribute("CreditType"))
			CreditSubtype = CStr(CrewMember.Attribute("CreditSubtype"))
			CreditedAs = CStr(CrewMember.Attribute("CreditedAs"))
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub
End Class

''' <summary>
''' A divider line of the cast or crew list; Section tells which list it came from.
''' </summary>
Public Class clsDivider
	Public Property Caption As String
	Public Property Type As String
	Public Property Section As String

	''' <summary>
	''' This method has no Try block, unlike SetActor and SetCredit, so an exception here goes to
	''' the caller.
	''' </summary>
	Sub SetDivider(ByVal Divider As XElement, ByVal Section As String)
		Caption = CStr(Divider.Attribute("Caption"))
		Type = CStr(Divider.Attribute("Type"))
		Me.Section = Section
	End Sub
End Class
