' Stand-in for the virtual disk library that BackupJob reaches through Global.Virtualization.ESXi. It
' is not that library: it opens the disk files of the stand-in datastore (beside the inventory file
' that the host address names) and writes a plain image of the areas given to AddDiskSectorInfo,
' one after the other.
Imports VimApi_60

Namespace Virtualization.ESXi
    Public Class ESXiClass
        ''' <summary>
        ''' Set to stop BackupDisk; the running call then throws.
        ''' </summary>
        Public abort As Boolean = False

        Public Event ClassEvent(ByVal sender As Object, ByVal e As ClassEventArgs)

        Private datastore As VimService
        Private ReadOnly disks As New List(Of OpenDisk)
        Private current As OpenDisk

        Private Class OpenDisk
            Public Source As String
            Public Target As String
            Public ReadOnly Areas As New List(Of ChangedArea)
        End Class

        Public Sub InitializeConnection(ByVal vmMoRef As String, ByVal snapshotMoRef As String, ByVal userName As String, ByVal password As String, ByVal host As String,
                                        ByVal readOnlyMode As Boolean, ByVal transportModes As UInteger, ByVal port As UInteger, ByVal sslThumbprint As String,
                                        ByVal configFile As String, ByVal libraryDirectory As String, ByVal transportMode As String)
            datastore = New VimService With {.Url = host}
            datastore.Login(Nothing, userName, password, Nothing)
        End Sub

        Public Sub CloseConnection(ByVal closeDisks As Boolean)
            If closeDisks Then disks.Clear()
            datastore = Nothing
        End Sub

        ''' <summary>
        ''' Opens the disk at a datastore path; the image goes to targetPath.
        ''' </summary>
        Public Function InitDisk(ByVal sourcePath As String, ByVal targetPath As String, ByVal mode As Operation, ByVal diskHash As String, ByVal readOnlyMode As Boolean) As IntPtr
            If datastore Is Nothing Then Throw New InvalidOperationException("Not connected.")
            Dim disk As New OpenDisk With {.Source = datastore.LocalPath(sourcePath), .Target = targetPath}
            If Not IO.File.Exists(disk.Source) Then Throw New IO.FileNotFoundException("Disk not found: " & sourcePath, disk.Source)
            disks.Add(disk)
            current = disk
            Return New IntPtr(disks.Count)
        End Function

        Private Function DiskOf(ByVal handle As IntPtr) As OpenDisk
            Return disks(handle.ToInt32() - 1)
        End Function

        Public Function GetDiskSize(ByVal handle As IntPtr) As Long
            Return New IO.FileInfo(DiskOf(handle).Source).Length
        End Function

        Public Function GetDiskCount() As Integer
            Return disks.Count
        End Function

        ''' <summary>
        ''' Starts the area list of the disk opened last afresh.
        ''' </summary>
        Public Sub InitializeSectorsCount()
            current.Areas.Clear()
        End Sub

        ''' <summary>
        ''' Adds the configuration's areas to the disk and returns the byte size of its image so far.
        ''' </summary>
        Public Function AddDiskSectorInfo(ByVal configuration As BackupConfiguration, ByVal handle As IntPtr) As Long
            Dim disk As OpenDisk = DiskOf(handle)
            disk.Areas.AddRange(configuration.changedAreas)
            Dim capacity As Long = GetDiskSize(handle)
            Return disk.Areas.Sum(Function(a) Math.Max(0L, Math.Min(a.length, capacity - a.start)))
        End Function

        ''' <summary>
        ''' Writes the image: the bytes of each area in turn, reporting progress after each block.
        ''' </summary>
        Public Sub BackupDisk(ByVal handle As IntPtr)
            Dim disk As OpenDisk = DiskOf(handle)
            Dim buffer(1048575) As Byte
            Dim done As Long = 0
            Using source As New IO.FileStream(disk.Source, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite),
                  image As New IO.FileStream(disk.Target, IO.FileMode.Create, IO.FileAccess.Write)
                For Each area As ChangedArea In disk.Areas
                    source.Position = Math.Min(area.start, source.Length)
                    Dim left As Long = Math.Max(0L, Math.Min(area.length, source.Length - area.start))
                    While left > 0
                        If abort Then Throw New OperationCanceledException("The backup was aborted.")
                        Dim count As Integer = source.Read(buffer, 0, CInt(Math.Min(buffer.Length, left)))
                        image.Write(buffer, 0, count)
                        left -= count
                        done += count
                        RaiseEvent ClassEvent(Me, New ClassEventArgs With {.bytesDone = done})
                    End While
                Next
            End Using
        End Sub

        ''' <summary>
        ''' The images written here are plain, with nothing to merge; the disk's areas are released.
        ''' </summary>
        Public Sub ConsolidateDisk(ByVal handle As IntPtr)
            DiskOf(handle).Areas.Clear()
        End Sub

        Public Sub CloseDisk(ByVal handle As IntPtr)
            DiskOf(handle).Areas.Clear()
        End Sub
    End Class

    Public Class ClassEventArgs
        Inherits EventArgs

        Public bytesDone As Long
    End Class

    Public Class BackupIniConfiguration
        Public bckType As BackupType

        Public Enum BackupType
            typeFlat
            typeFull
            typeIncremental
        End Enum
    End Class

    Public NotInheritable Class VDDKStatic
        Public Shared version As VDDKVersion = If(Environment.OSVersion.Platform = PlatformID.Win32NT, VDDKVersion.windows, VDDKVersion.linux)

        Public Enum VDDKVersion
            windows
            linux
        End Enum
    End Class

    Public Enum Operation
        read
    End Enum

    Public Enum BackupType
        full
        incremental
    End Enum

    Public Enum ControllerType
        Invalid
        ide
        buslogic
        lsilogic
        lsilogicSAS
        paravirtual
    End Enum

    Public Class ChangedArea
        Public ReadOnly start As Long
        Public ReadOnly length As Long

        Public Sub New(ByVal start As Long, ByVal length As Long)
            Me.start = start
            Me.length = length
        End Sub
    End Class

    ''' <summary>
    ''' What one page of a disk backup covers, and the disk it belongs to.
    ''' </summary>
    Public Class BackupConfiguration
        Public changedAreas As New List(Of ChangedArea)
        Public path As String
        Public diskFileName As String
        Public diskHash As String
        Public oldChangeId As String
        Public changeId As String
        Public capacity As Long
        Public type As Integer
        Public uuid As String
        Public controllerKey As Integer
        Public deviceKey As Integer
        Public unitNumber As Integer
        Public thinProvisioned As Boolean
        Public controller As ControllerType
        Public busNumber As Integer
    End Class
End Namespace
