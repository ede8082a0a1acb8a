''' <summary>
''' Reports an error caught while loading. A library has no window of its own, so the error is
''' written to the standard error stream and the load goes on.
''' </summary>
Friend Class clsError

	Friend Shared Sub ShowError(ByVal ex As Exception)
		Console.Error.WriteLine(ex.ToString)
	End Sub

End Class
