Imports System.IO
Imports VimApi_60
Imports Xunit

' The jobs share Config, AppState and the signal-file watcher, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A copy of the shipped stand-in inventory in a folder of its own, with Config pointed at it and a
''' session open.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Backups As String

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, "VMBackupSuite.sln"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Dim shipped As String = Path.Combine(root, "stubs/VimApi60/inventory")
        For Each file As String In Directory.GetFiles(shipped, "*", SearchOption.AllDirectories)
            Dim copy As String = Path.Combine(Folder, file.Substring(shipped.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(copy))
            IO.File.Copy(file, copy)
        Next
        Backups = Path.Combine(Folder, "backups")
        Config.Current = New Config(New Uri(Path.Combine(Folder, "inventory.xml")).AbsoluteUri, "backup", "backup-pass")
        Config.Primary = Config.Current
        Config.Current.Vim.OpenSession()
        AppState.Cancelled = False
        SignalFileWatcher.StopRequested = False
    End Sub

    Public Function Vm() As ManagedObjectReference
        Return VmLocator.FindVm("web01", Nothing, True, False)
    End Function

    Public Function GetProperty(ByVal propertyPath As String) As Object
        Return Config.Current.VimHelper.GetProperty(Vm(), propertyPath)
    End Function

    Public Function DiskFile(ByVal name As String) As String
        Return Path.Combine(Folder, "datastore1", "web01", name)
    End Function

    ''' <summary>
    ''' Copies of the file below Folder other than the datastore's own.
    ''' </summary>
    Public Function CopiesOf(ByVal name As String) As String()
        Return Directory.GetFiles(Folder, name & "*", SearchOption.AllDirectories).Where(Function(f) f <> DiskFile(name)).ToArray()
    End Function

    ''' <summary>
    ''' Runs the job the way the program's start does, and returns what it threw.
    ''' </summary>
    Public Function Run(ByVal job As BackupJob) As Exception
        Try
            job.RunBackup()
            Return Nothing
        Catch ex As Exception
            Return ex
        Finally
            SignalFileWatcher.StopRequested = True
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        SignalFileWatcher.StopRequested = True
        AppState.Cancelled = False
        Directory.Delete(Folder, True)
    End Sub
End Class
