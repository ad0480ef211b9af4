Imports System.Net

''' <summary>
''' Files listed by a manifest, for TransferBatch.
''' </summary>
Public Class FileCatalog
    Public Files As New List(Of FileEntry)
    Public BaseFolder As String = String.Empty
End Class

Public Class FileEntry
    Public FullPath As String
    Public Folder As String

    Public Sub New(ByVal fullPath As String, ByVal folder As String)
        Me.FullPath = fullPath
        Me.Folder = folder
    End Sub
End Class

''' <summary>
''' Moves one file between datastore addresses (file, http or ftp URLs) and local paths with
''' WebClient. Each call throws CancelledException once a cancel has been requested.
''' </summary>
Public Class FtpSession
    ''' <summary>
    ''' Downloads source to the local target, replacing a file already there.
    ''' </summary>
    Public Sub CopyOverwrite(ByVal source As String, ByVal target As String)
        Download(source, target)
    End Sub

    ''' <summary>
    ''' Downloads source to the local target unless the target already exists; True once the target
    ''' is there.
    ''' </summary>
    Public Function TryCopy(ByVal source As String, ByVal target As String, ByVal progress As Object) As Boolean
        If IO.File.Exists(target) Then
            ThrowIfCancelled()
            Return True
        End If
        Download(source, target)
        Return True
    End Function

    ''' <summary>
    ''' Uploads the local source to the target address and waits for the end.
    ''' </summary>
    Public Sub CopySync(ByVal source As String, ByVal target As String)
        ThrowIfCancelled()
        Using client As New WebClient
            client.UploadFile(New Uri(target), "PUT", source)
        End Using
    End Sub

    ''' <summary>
    ''' Starts uploading the local source to the target address and returns at once.
    ''' </summary>
    Public Sub CopyAsync(ByVal source As String, ByVal target As String)
        ThrowIfCancelled()
        Dim client As New WebClient
        AddHandler client.UploadFileCompleted, Sub(sender, e) client.Dispose()
        client.UploadFileAsync(New Uri(target), "PUT", source)
    End Sub

    ''' <summary>
    ''' Copies a file from one datastore address to another through a local temporary file.
    ''' </summary>
    Public Function TryTransfer(ByVal source As String, ByVal target As String) As Boolean
        Dim temporary As String = IO.Path.GetTempFileName()
        Try
            Download(source, temporary)
            CopySync(temporary, target)
        Finally
            IO.File.Delete(temporary)
        End Try
        Return True
    End Function

    Private Shared Sub Download(ByVal source As String, ByVal target As String)
        ThrowIfCancelled()
        Dim folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(target))
        IO.Directory.CreateDirectory(folder)
        Using client As New WebClient
            client.DownloadFile(New Uri(source), target)
        End Using
    End Sub

    Private Shared Sub ThrowIfCancelled()
        If AppState.Cancelled Then Throw New CancelledException()
    End Sub
End Class

''' <summary>
''' Addresses of datastore files: a datastore path "[datastore] folder/file" lies at
''' Connection.Address's base plus "datastore/folder/file".
''' </summary>
Public NotInheritable Class PathHelper
    ''' <summary>
    ''' The text escaped for use in an address.
    ''' </summary>
    Public Shared Function Build(ByVal value As String) As String
        Return Uri.EscapeUriString(value)
    End Function

    ''' <summary>
    ''' The address of a datastore file on the configuration's host; a bare file name is taken from
    ''' the datastore folder directory.
    ''' </summary>
    Public Shared Function Build(ByVal datastorePath As String, ByVal directory As String, ByVal config As Config) As String
        If Not datastorePath.StartsWith("[") Then datastorePath = directory & "/" & datastorePath
        Dim close As Integer = datastorePath.IndexOf("]"c)
        Dim relative As String = datastorePath.Substring(1, close - 1) & "/" & datastorePath.Substring(close + 1).Trim()
        Return New Uri(New Uri(config.Connection.Address), relative).AbsoluteUri
    End Function

    ''' <summary>
    ''' The address of the source's file name in directory on the given datastore of the
    ''' configuration's host. Datastore addresses have no datacenter level, so datacenter is not used.
    ''' </summary>
    Public Shared Function Build(ByVal source As String, ByVal directory As String, ByVal datastore As String, ByVal datacenter As String, ByVal config As Config) As String
        Return Build("[" & datastore & "] " & directory & "/" & IO.Path.GetFileName(source), directory, config)
    End Function
End Class
