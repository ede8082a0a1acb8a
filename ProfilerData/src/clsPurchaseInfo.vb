' Holds purchase and viewing details read from a profile's XML. clsPurchaseInfo goes through the
' child elements of a purchase block and fills one property for each name it recognises, ignoring
' the rest. clsWatchedBy reads one watched entry's user, timestamp and note. Both report any parse
' failure through clsError and keep whatever values were set before the failure.
Imports System.Xml.Linq


Public Class clsPurchaseInfo
	Private _PurchasePrice As clsAmount
	Property PurchasePrice() As clsAmount
		Get
			Return _PurchasePrice
		End Get
		Set(ByVal value As clsAmount)
			_PurchasePrice = value
		End Set
	End Property

	Private _PurchasePlace As String
	Property PurchasePlace() As String
		Get
			Return _PurchasePlace
		End Get
		Set(ByVal value As String)
			_PurchasePlace = value
		End Set
	End Property

	Private _PurchasePlaceType As String
	Property PurchasePlaceType() As String
		Get
			Return _PurchasePlaceType
		End Get
		Set(ByVal value As String)
			_PurchasePlaceType = value
		End Set
	End Property

	Private _PurchasePlaceWebsite As String
	Property PurchasePlaceWebsite() As String
		Get
			Return _PurchasePlaceWebsite
		End Get
		Set(ByVal value As String)
			_PurchasePlaceWebsite = value
		End Set
	End Property

	Private _PurchaseDate As Date
	Property PurchaseDate() As Date
		Get
			Return _PurchaseDate
		End Get
		Set(ByVal value As Date)
			_PurchaseDate = value
		End Set
	End Property

	Private _ReceivedAsGift As Boolean
	Property ReceivedAsGift() As Boolean
		Get
			Return _ReceivedAsGift
		End Get
		Set(ByVal value As Boolean)
			_ReceivedAsGift = value
		End Set
	End Property

	Private _GiftFrom As String
	Property GiftFrom() As String
		Get
			Return _GiftFrom
		End Get
		Set(ByVal value As String)
			_GiftFrom = value
		End Set
	End Property

	''' <summary>
	''' Element order does not matter, and a repeated element overwrites the earlier value.
	''' PurchaseDate and ReceivedAsGift rely on Visual Basic's implicit string conversion, so text
	''' that cannot convert throws and stops the loop, leaving later elements unread.
	''' </summary>
	Sub SetPurchaseInfo(ByVal Info As XElement)
		Try
			For Each Element As XElement In Info.Elements
				Select Case Element.Name.LocalName
					Case "PurchasePrice"
						Dim PurchasePrice As New clsAmount
						PurchasePrice.SetAmount(Element)
						Me.PurchasePrice = PurchasePrice
					Case "PurchasePlace"
						Me.PurchasePlace = Element.Value
					Case "PurchasePlaceType"
						Me.PurchasePlaceType = Element.Value
					Case "PurchasePlaceWebsite"
						Me.PurchasePlaceWebsite = Element.Value
					Case "PurchaseDate"
						Me.PurchaseDate = Element.Value
					Case "ReceivedAsGift"
						Me.ReceivedAsGift = Element.Value
					Case "GiftFrom"
						' CStr of a missing attribute gives Nothing, which Join treats as empty,
						' so a gift with only a first name yields that name followed by a trailing
						' space.
						Me.GiftFrom = String.Join(" ", {CStr(Element.Attribute("FirstName")), CStr(Element.Attribute("LastName"))})
				End Select
			Next

		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub

End Class

Public Class clsWatchedBy
	Private _UserName As String
	Property UserName() As String
		Get
			Return _UserName
		End Get
		Set(ByVal value As String)
			_UserName = value
		End Set
	End Property

	Private _WatchDate As Date
	Property WatchDate() As Date
		Get
			Return _WatchDate
		End Get
		Set(ByVal value As Date)
			_WatchDate = value
		End Set
	End Property

	Private _FullWatched As String
	Property FullWatched() As String
		Get
			Return _FullWatched
		End Get
		Set(ByVal value As String)
			_FullWatched = value
		End Set
	End Property

	Private _Note As String
	Property Note() As String
		Get
			Return _Note
		End Get
		Set(ByVal value As String)
			_Note = value
		End Set
	End Property

	''' <summary>
	''' Needs a User and a Timestamp child element and both name attributes on User; if any is
	''' missing, the code throws, the error is reported, and the properties after that point stay
	''' unset.
	''' </summary>
	Sub SetWatchedBy(ByVal Watched As XElement)
		Try
			Dim User As XElement = Watched.Element("User")
			WatchDate = Watched.Element("Timestamp").Value
			' Trim removes the extra space left when one part of the name is empty, unlike
			' GiftFrom above.
			UserName = String.Format("{0} {1}", User.Attribute("FirstName").Value, User.Attribute("LastName").Value).Trim
			' Depends on UserName and WatchDate being set on the lines above; ToShortDateString
			' formats the date in the current culture.
			FullWatched = String.Format("{0} {1}", UserName, WatchDate.ToShortDateString)
			Note = Watched.Element("Note")
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub
End Class
