Imports CommonLogic.Helpers
Imports System.ComponentModel


''' <summary>
''' This exception will be thrown when a compatibility problem is detected
''' </summary>
Public NotInheritable Class CompatibilityException
	Inherits ApplicationException

	''' <summary>
	''' The detected compatibility status
	''' </summary>
	Public Status As CompatibilityStatus

	''' <summary>
	''' Standard constructor
	''' </summary>
	''' <param name="reason">The detected compatibility status</param>
	''' <param name="msg">Exception message</param>
	Public Sub New(ByVal reason As CompatibilityStatus, ByVal msg As String)
		MyBase.New(msg)
		Status = reason
		' Logs the short Description of the status, not the enum name, followed by the message.
		Log.Write(Resources2.GetString(1028057717) & EnumHelper.GetEnumDescription(reason) & Resources2.GetString(1028057726) & msg)
	End Sub

	Public Enum CompatibilityStatus As Integer
		''' <summary>
		''' These descriptions are what the constructor writes to the log.
		''' </summary>
		<Description("NOC")>
		NotCompatible = 0
		<Description("UNC")>
		CompatibilityUnknown = 1
	End Enum

End Class
