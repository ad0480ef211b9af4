' Describes one virtual disk by path, device key, controller key, unit number and change-tracking
' ids, and works out its file name and a hash when it is built. Equals compares eight fields, and
' GetHashCode sums the ASCII bytes of all but one of them into a Long, then keeps its low 32 bits
' through an overlapping structure. IsSameUnit matches a disk to a BackupConfiguration by
' controller, unit number and device key.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace UraniumVMware
Public Class ThinDiskInfo
    Public path As String
    Public fileName As String
    Public diskName As String
    Public key As Integer
    Public contentId As String
    Public changeId As String
    Public oldChangeId As String
    ''' <summary>
    ''' oldChangeId and oldChangeIdDate always start as "*" and 0; the constructor takes no values
    ''' for them.
    ''' </summary>
    Public oldChangeIdDate As Long
    Public hash As String
    Public unitNumber As String
    Public controllerKey As Integer
    Public uuid As String

    Public Sub New(_path As String, _key As Integer,
                   Optional _contentId As String = "", Optional _changeId As String = "*",
                   Optional _diskName As String = "", Optional _unitNumber As String = "",
                   Optional _controllerKey As Integer = -100,
                   Optional _uuid As String = "")
        path = _path
        key = _key
        contentId = _contentId
        changeId = _changeId
        diskName = _diskName
        oldChangeId = "*"
        oldChangeIdDate = 0

        controllerKey = _controllerKey
        uuid = _uuid
        Try
            ' With no backslash, LastIndexOf gives -1, so Substring(0) leaves the whole path as
            ' the file name.
            fileName = path.Substring(path.LastIndexOf("\") + 1)
        Catch
            fileName = path
        End Try

        ' The file name inside the path is replaced by diskName and ".vmdk" is added: path
        ' "D:\vm\a-flat.vmdk" with diskName "a" hashes "D:\vm\a.vmdk".
        hash = CommonLogic.Components.HashHelper.EncryptMD5standardPelnorix(path.Replace(fileName, diskName) & ".vmdk", False)
        unitNumber = _unitNumber
    End Sub


    ''' <summary>
    ''' hash, unitNumber, controllerKey and uuid take no part in equality.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim objInstance As ThinDiskInfo = CType(obj, ThinDiskInfo)
        With objInstance
            Return .changeId = changeId AndAlso
               .contentId = contentId AndAlso
               .diskName = diskName AndAlso
               .fileName = fileName AndAlso
               .key = key AndAlso
               .oldChangeId = oldChangeId AndAlso
               .oldChangeIdDate = oldChangeIdDate AndAlso
               .path = path

        End With
    End Function

    Public Overrides Function GetHashCode() As Integer
        Dim hash As Long
        ' The bytes are summed with no regard to order, so fields giving "ab" and "ba" produce the
        ' same code. Characters outside ASCII become '?' before summing.
        For Each c As Byte In Encoding.ASCII.GetBytes(changeId & contentId & diskName & fileName & key.ToString & oldChangeIdDate.ToString & path)
            hash += c
        Next
        Return LongToInteger(hash)
    End Function

    ''' <summary>
    ''' Both structure fields sit at offset 0, so IntValue reads the Long's first four bytes. On
    ''' little-endian hardware 4294967297 becomes 1.
    ''' </summary>
    Public Function LongToInteger(ByVal value As Long) As Integer
        Dim converter As New LongIntUnion
        converter.LongValue = value
        Return converter.IntValue
    End Function
    Public Shared Function IsSameUnit(first As ThinDiskInfo, second As Virtualization.ESXi.BackupConfiguration) As Boolean
        ' AndAlso stops at the first part that differs, so the unit number is converted only for
        ' a disk on the same controller, and the default "" of another controller gives False.
        Return second.controllerKey.Equals(first.controllerKey) AndAlso
                    second.unitNumber.Equals(Convert.ToInt32(first.unitNumber)) AndAlso
                    second.deviceKey.Equals(first.key)
    End Function


    <StructLayout(LayoutKind.Explicit)> _
    Private Structure LongIntUnion

        <FieldOffset(0)> _
        Public LongValue As Long

        <FieldOffset(0)> _
        Public IntValue As Integer

    End Structure

End Class
End Namespace
