Imports UraniumVMware
Imports VimApi_60

''' <summary>
''' One virtual machine on Config.Current. Methods that take a service use Config.Current's when it is
''' Nothing.
''' </summary>
Public Class VmSession
    Public ReadOnly Name As String
    Public MoRef As ManagedObjectReference
    ''' <summary>
    ''' The VM's snapshots as BackupRecord, oldest first, as of the last RefreshSnapshots.
    ''' </summary>
    Public Snapshots As New ArrayList

    Public Sub New(ByVal vmName As String, ByVal vm As ManagedObjectReference)
        Name = vmName
        MoRef = vm
    End Sub

    Public Function GetMoRef() As ManagedObjectReference
        Return MoRef
    End Function

    ''' <summary>
    ''' When the service is Nothing, Config.Current's is used, so Config.Current must be set before
    ''' any call that passes Nothing.
    ''' </summary>
    Private Shared Function ServiceOf(ByVal service As VimService) As VimService
        Return If(service, Config.Current.Vim.GetService())
    End Function

    Private Function GetProperty(ByVal propertyPath As String, Optional ByVal service As VimService = Nothing) As Object
        Return ServiceOf(service).RetrieveProperty(MoRef, propertyPath)
    End Function

    Public Function GetName(ByVal service As VimService) As String
        Return CStr(GetProperty("name", service))
    End Function

    ''' <summary>
    ''' 0 powered off, 1 suspended, 2 powered on.
    ''' </summary>
    Public Function GetPowerState(ByVal service As VimService) As Integer
        ' Only "poweredOn" and "suspended" are told apart. "poweredOff" and any other text give 0.
        Select Case CStr(GetProperty("runtime.powerState", service))
            Case "poweredOn"
                Return 2
            Case "suspended"
                Return 1
            Case Else
                Return 0
        End Select
    End Function

    Public Sub Reset()
        ' WaitForTask polls every 500 ms until the reset task succeeds, and it throws
        ' InvalidOperationException when the task fails.
        Config.Current.VimHelper.WaitForTask(ServiceOf(Nothing).ResetVM_Task(MoRef))
    End Sub

    Public Sub RefreshSnapshots()
        ' The list is cleared first so that it mirrors only the current tree. A VM without
        ' snapshots has a Nothing "snapshot" property, and the list stays empty.
        Snapshots.Clear()
        Dim info As VirtualMachineSnapshotInfo = TryCast(GetProperty("snapshot"), VirtualMachineSnapshotInfo)
        If info IsNot Nothing Then AddSnapshots(info.rootSnapshotList)
    End Sub

    ''' <summary>
    ''' The walk is depth-first and adds each parent before its children, so a linear chain root → A
    ''' → B is listed as root, A, B. Siblings keep the server's array order.
    ''' </summary>
    Private Sub AddSnapshots(ByVal trees As VirtualMachineSnapshotTree())
        If trees Is Nothing Then Return
        For Each tree As VirtualMachineSnapshotTree In trees
            Snapshots.Add(New BackupRecord(tree.name, tree.snapshot))
            AddSnapshots(tree.childSnapshotList)
        Next
    End Sub

    Public Sub RemoveSnapshotsByPrefix(ByVal prefix As String)
        ' The loop runs over a copy because RemoveSnapshot removes entries from Snapshots, and
        ' changing an ArrayList while enumerating it throws.
        For Each record As BackupRecord In Snapshots.ToArray()
            If record.Name.StartsWith(prefix) Then RemoveSnapshot(record.Name)
        Next
    End Sub

    Public Function SupportsChangeTracking() As Boolean
        ' CBool of a Nothing property value gives False.
        Return CBool(GetProperty("capability.changeTrackingSupported"))
    End Function

    Public Function IsChangeTrackingEnabled() As Boolean
        Return CBool(GetProperty("config.changeTrackingEnabled"))
    End Function

    Public Function HasSnapshots() As Boolean
        Return GetProperty("snapshot") IsNot Nothing
    End Function

    ''' <summary>
    ''' The new snapshot is added to Snapshots as the newest entry.
    ''' </summary>
    Public Sub CreateSnapshot(ByVal snapshotName As String, ByVal description As String, ByVal memory As Boolean, ByVal verbose As Boolean)
        ' The final False is the quiesce flag of CreateSnapshot_Task. Snapshots is reread from the
        ' server rather than appended to, so it matches the tree once the task has ended.
        Config.Current.VimHelper.WaitForTask(ServiceOf(Nothing).CreateSnapshot_Task(MoRef, snapshotName, description, memory, False))
        RefreshSnapshots()
        If verbose Then CommonLogic.Components.Logger.message("Snapshot created: " & snapshotName)
    End Sub

    Public Sub RemoveSnapshot(ByVal snapshotName As String)
        ' Names are compared exactly. When several snapshots share a name, only the first in tree
        ' order is removed.
        Dim record As BackupRecord = Snapshots.Cast(Of BackupRecord)().FirstOrDefault(Function(r) r.Name = snapshotName)
        If record Is Nothing Then Throw New ArgumentException("No snapshot named " & snapshotName)
        ' The arguments are removeChildren False and consolidate True, so child snapshots stay on
        ' the VM. Snapshots loses only this record.
        Config.Current.VimHelper.WaitForTask(ServiceOf(Nothing).RemoveSnapshot_Task(record.Snapshot, False, True))
        Snapshots.Remove(record)
    End Sub

    ''' <summary>
    ''' The VM's files other than its virtual disks (configuration, nvram, logs), with or without
    ''' change tracking; the disks come from GetDisks.
    ''' </summary>
    Public Function GetDiskFiles(ByVal changeTracking As Boolean) As String()
        ' Layout entries whose type starts with "disk" (descriptor and extent files) are left out,
        ' and the rest are returned by name.
        Return CType(GetProperty("layoutEx.file"), VirtualMachineFileLayoutExFileInfo()).Where(Function(f) Not f.type.StartsWith("disk")).Select(Function(f) f.name).ToArray()
    End Function

    Public Function GetDiskFilesLegacy() As String()
        Return GetDiskFiles(False)
    End Function

    Private Function VirtualDisks(ByVal directories As List(Of String), ByVal service As VimService) As IEnumerable(Of VirtualDisk)
        ' A directory matches by prefix on the disk's file name, so "[datastore1] web01" keeps
        ' "[datastore1] web01/web01.vmdk". A Nothing or empty list keeps every disk.
        Return CType(GetProperty("config.hardware.device", service), VirtualDevice()).OfType(Of VirtualDisk)().Where(
            Function(d) directories Is Nothing OrElse directories.Count = 0 OrElse directories.Any(Function(dir) FileNameOf(d).StartsWith(dir)))
    End Function

    Private Shared Function FileNameOf(ByVal disk As VirtualDisk) As String
        ' Disks without file backing get an empty name, which only an empty directory list lets
        ' through.
        Dim backing As VirtualDeviceFileBackingInfo = TryCast(disk.backing, VirtualDeviceFileBackingInfo)
        Return If(backing Is Nothing, String.Empty, backing.fileName)
    End Function

    ''' <summary>
    ''' The VM's disks in the given datastore folders (all of them when the list is empty): as
    ''' ThinDiskInfo() when asDiskInfo is set, else as their file paths, String().
    ''' </summary>
    Public Function GetDisks(ByVal directories As List(Of String), ByVal asDiskInfo As Boolean, ByVal service As VimService) As Object
        Dim disks As IEnumerable(Of VirtualDisk) = VirtualDisks(directories, service)
        If Not asDiskInfo Then Return disks.Select(Function(d) FileNameOf(d)).ToArray()
        Return disks.Select(Function(d)
                                Dim flat As VirtualDiskFlatVer2BackingInfo = TryCast(d.backing, VirtualDiskFlatVer2BackingInfo)
                                ' The change id is "*" when the backing is not FlatVer2 or has no
                                ' change id. The disk name is the file name without extension,
                                ' e.g. "web01_1" from "[ds] web01/web01_1.vmdk". The uuid is empty
                                ' for other backings.
                                Return New ThinDiskInfo(FileNameOf(d), d.key, String.Empty,
                                                        If(flat Is Nothing OrElse flat.changeId Is Nothing, "*", flat.changeId),
                                                        IO.Path.GetFileNameWithoutExtension(FileNameOf(d)), d.unitNumber.ToString(),
                                                        d.controllerKey, If(flat Is Nothing, String.Empty, flat.uuid))
                            End Function).ToArray()
    End Function

    ''' <summary>
    ''' Size of the VM's files and disks in KiB.
    ''' </summary>
    Public Function GetTotalSize() As Long
        ' File sizes are in bytes and are rounded up to whole KiB: 1025 bytes gives (1025 + 1023)
        ' \ 1024 = 2. Each disk's capacityInKB is then added, counting every disk on
        ' Config.Current's service.
        Dim files As Long = CType(GetProperty("layoutEx.file"), VirtualMachineFileLayoutExFileInfo()).Sum(Function(f) f.size)
        Return (files + 1023) \ 1024 + VirtualDisks(Nothing, Nothing).Sum(Function(d) d.capacityInKB)
    End Function
End Class

Public NotInheritable Class VmLocator
    ''' <summary>
    ''' The virtual machine of that name below startFolder (the root folder when Nothing), looking in
    ''' sub-folders when recursive is set.
    ''' </summary>
    Public Shared Function FindVm(ByVal vmName As String, ByVal startFolder As ManagedObjectReference, ByVal recursive As Boolean, ByVal matchCase As Boolean) As ManagedObjectReference
        ' When startFolder is Nothing, the search starts at the root folder taken from the cached
        ' service content.
        Dim found As ManagedObjectReference = Search(vmName, If(startFolder, Config.Current.Vim.GetServiceContent().rootFolder), recursive, matchCase)
        If found Is Nothing Then Throw New ArgumentException("Virtual machine not found: " & vmName)
        Return found
    End Function

    Private Shared Function Search(ByVal vmName As String, ByVal folder As ManagedObjectReference, ByVal recursive As Boolean, ByVal matchCase As Boolean) As ManagedObjectReference
        ' Each child costs one property call for its list and one more for a VM's name.
        For Each child As ManagedObjectReference In CType(Config.Current.VimHelper.GetProperty(folder, "childEntity"), ManagedObjectReference())
            If child.type = "VirtualMachine" Then
                ' The third argument is ignoreCase, so matchCase False makes "WEB01" equal
                ' "web01". The first match in depth-first order wins.
                If String.Compare(CStr(Config.Current.VimHelper.GetProperty(child, "name")), vmName, Not matchCase) = 0 Then Return child
            ElseIf recursive Then
                Dim found As ManagedObjectReference = Search(vmName, child, True, matchCase)
                If found IsNot Nothing Then Return found
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The datastore folder of the VM's configuration file, such as "[datastore1] web01".
    ''' </summary>
    Public Shared Function GetVmFolder(ByVal vm As ManagedObjectReference) As String
        ' The path is cut before its last '/': "[datastore1] web01/web01.vmx" gives "[datastore1]
        ' web01". A path without '/' makes Substring throw.
        Dim vmPath As String = CStr(Config.Current.VimHelper.GetProperty(vm, "config.files.vmPathName"))
        Return vmPath.Substring(0, vmPath.LastIndexOf("/"c))
    End Function
End Class

''' <summary>
''' One snapshot of a virtual machine.
''' </summary>
Public Class BackupRecord
    Public ReadOnly Name As String
    Public ReadOnly Snapshot As ManagedObjectReference

    Public Sub New(ByVal snapshotName As String, ByVal snapshotRef As ManagedObjectReference)
        Name = snapshotName
        Snapshot = snapshotRef
    End Sub

    Public Function GetSnapshot() As ManagedObjectReference
        Return Snapshot
    End Function
End Class

''' <summary>
''' The members take the values 0 to 3 in this order.
''' </summary>
Public Enum BackupAction
    Incremental
    FromStart
    Full
    Retry
End Enum
