''' <summary>
''' This exception will be thrown when a problem has already been reported
''' </summary>
Public NotInheritable Class ReportedException
	Inherits ApplicationException

	''' <summary>
	''' Detail text of the problem
	''' </summary>
	Public Detail As String = String.Empty

	''' <summary>
	''' Standard constructor
	''' </summary>
	''' <param name="detailText">Optional detail text</param>
	Public Sub New(Optional ByVal detailText As String = "")
		' Detail is kept separately; the base exception message is not set from it.
		Detail = detailText
		Log.Write(Resources2.GetString(1028053271))
	End Sub
End Class
