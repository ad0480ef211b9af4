Imports System.ComponentModel
Imports System.Reflection
Imports System.Security.Cryptography

Namespace CommonLogic.Components
    ''' <summary>
    ''' Levelled log lines, written through Log.
    ''' </summary>
    Public NotInheritable Class Logger
        Public Shared Sub message(ByVal text As String, Optional ByVal level As CommonLogic.Const.ServiceEvent = CommonLogic.Const.ServiceEvent.Info, Optional ByVal source As String = "")
            Log.Write(level.ToString().ToUpperInvariant() & ": " & If(source = String.Empty, String.Empty, source & ": ") & text)
        End Sub

        Public Shared Sub alert(ByVal text As String)
            message(text, CommonLogic.Const.ServiceEvent.Alert)
        End Sub

        Public Shared Sub [error](ByVal text As String)
            message(text, CommonLogic.Const.ServiceEvent.Error)
        End Sub
    End Class

    Public NotInheritable Class HashHelper
        ''' <summary>
        ''' MD5 of the text's UTF-8 bytes as hexadecimal digits, upper case when upperCase is set.
        ''' </summary>
        Public Shared Function EncryptMD5standardPelnorix(ByVal value As String, ByVal upperCase As Boolean) As String
            Using md5Hash As MD5 = MD5.Create()
                Dim digits As String = BitConverter.ToString(md5Hash.ComputeHash(Text.Encoding.UTF8.GetBytes(value))).Replace("-", String.Empty)
                Return If(upperCase, digits, digits.ToLowerInvariant())
            End Using
        End Function
    End Class
End Namespace

Namespace CommonLogic.Components.FileSystem
    Public NotInheritable Class FSHelper
        ''' <summary>
        ''' Deletes the directory when it exists; a missing directory is not an error.
        ''' </summary>
        Public Shared Sub SafeDeleteDirectory(ByVal path As String, ByVal recursive As Boolean)
            If IO.Directory.Exists(path) Then IO.Directory.Delete(path, recursive)
        End Sub
    End Class
End Namespace

Namespace CommonLogic.[Const]
    Public Enum ServiceEvent
        Info
        Alert
        [Error]
    End Enum
End Namespace

Namespace CommonLogic.Helpers
    Public NotInheritable Class EnumHelper
        ''' <summary>
        ''' The text of the member's Description attribute, or the member's name when it has none.
        ''' </summary>
        Public Shared Function GetEnumDescription(ByVal value As [Enum]) As String
            Dim member As FieldInfo = value.GetType().GetField(value.ToString())
            Dim description As DescriptionAttribute = If(member Is Nothing, Nothing, member.GetCustomAttribute(Of DescriptionAttribute)())
            Return If(description Is Nothing, value.ToString(), description.Description)
        End Function
    End Class
End Namespace
