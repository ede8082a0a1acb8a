Imports System.Xml.Linq

''' <summary>
''' The parts of a profile that are plain name and value pairs. Values holds the element's own
''' attributes, the text of each child element without children, and each child's attributes as
''' "Child.Attribute".
''' </summary>
Public MustInherit Class clsElementValues
	Public ReadOnly Property Values As New Dictionary(Of String, String)

	Protected Sub ReadValues(ByVal Element As XElement)
		Try
			For Each Attr As XAttribute In Element.Attributes
				Values(Attr.Name.LocalName) = Attr.Value
			Next
			For Each Child As XElement In Element.Elements
				If Not Child.HasElements Then Values(Child.Name.LocalName) = Child.Value
				For Each Attr As XAttribute In Child.Attributes
					Values(Child.Name.LocalName & "." & Attr.Name.LocalName) = Attr.Value
				Next
			Next
		Catch ex As Exception
			clsError.ShowError(ex)
		End Try
	End Sub
End Class

''' <summary>
''' A price: Value is the element text, the currency is in Values("DenominationType").
''' </summary>
Public Class clsAmount
	Inherits clsElementValues
	Public Property Value As Double

	Sub SetAmount(ByVal Amount As XElement)
		ReadValues(Amount)
		Value = Val(Amount.Value)
	End Sub
End Class

Public Class clsFormat
	Inherits clsElementValues
	Sub SetFormat(ByVal Format As XElement)
		ReadValues(Format)
	End Sub
End Class

Public Class clsFeatures
	Inherits clsElementValues
	Sub SetFeatures(ByVal Features As XElement)
		ReadValues(Features)
	End Sub
End Class

Public Class clsAudioTrack
	Inherits clsElementValues
	Sub SetAudio(ByVal Audio As XElement)
		ReadValues(Audio)
	End Sub
End Class

Public Class clsDisc
	Inherits clsElementValues
	Sub SetDisc(ByVal Disc As XElement)
		ReadValues(Disc)
	End Sub
End Class

Public Class clsEvent
	Inherits clsElementValues
	Sub SetEvent(ByVal Ev As XElement)
		ReadValues(Ev)
	End Sub
End Class

Public Class clsMediaBanners
	Inherits clsElementValues
	Sub SetMediaBanners(ByVal Banners As XElement)
		ReadValues(Banners)
	End Sub
End Class

Public Class clsLoanInfo
	Inherits clsElementValues
	Sub SetLoanInfo(ByVal Info As XElement)
		ReadValues(Info)
	End Sub
End Class

Public Class clsLocks
	Inherits clsElementValues
	Sub SetLocks(ByVal Locks As XElement)
		ReadValues(Locks)
	End Sub
End Class

Public Class clsExclusions
	Inherits clsElementValues
	Sub SetExclusions(ByVal Exclusions As XElement)
		ReadValues(Exclusions)
	End Sub
End Class
