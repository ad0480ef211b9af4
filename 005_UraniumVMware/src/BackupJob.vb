' Backs up one virtual machine into a time-stamped set folder, either by copying its files or by
' reading changed disk blocks through an ESXiClass connection, then writes a manifest and prunes
' older sets. RunBackup drives the run: it resolves the VM into Session, prepares change tracking
' and a job snapshot, fixes destination through GetBackupPath and possibly BackupState, and then
' calls CreateDestination, CheckFreeSpace, QueryChangedAreas and DeleteOldBackups in that order of
' phases. The public flags and credentials must be set before RunBackup is called. During a disk
' read, OnBackupProgress shares currentFile, currentFileSize and readingCurrentFile with the read
' loop, and handled failures in the block phase remove the job snapshot before the error leaves
' RunBackup.
Imports System.Net
Imports System.Text.RegularExpressions
Imports CommonLogic.Components
Imports UraniumVMware
Imports VimApi_60

Partial Public NotInheritable Class BackupJob

    ''' <summary>
    ''' Set when RunBackup starts and used as the last part of the set folder name in GetBackupPath.
    ''' BackupState may replace it before the destination is final.
    ''' </summary>
    Private startTime As Date = Nothing
    ''' <summary>
    ''' Written once, when RunBackup reaches its end, after the manifest save and pruning.
    ''' </summary>
    Private endTime As Date = Nothing
    ''' <summary>
    ''' Holds a resource text that RunBackup sets when it starts and again when it finishes.
    ''' GetStatus returns it, and it stays empty until a run begins.
    ''' </summary>
    Private status As String = String.Empty
    ''' <summary>
    ''' When True, RunBackup removes earlier snapshots that carry the job prefix, creates its own
    ''' snapshot named with that prefix plus changeTrackingString, and removes that snapshot at the
    ''' end and on its handled failure paths.
    ''' </summary>
    Public UseSnapshot As Boolean = True
    Public Verbose As Boolean = False
    Public Suspended As Boolean = False
    ''' <summary>
    ''' When True, Session.Reset runs before any snapshot work, so the reset happens before the job
    ''' snapshot is taken.
    ''' </summary>
    Public ResetFirst As Boolean = False
    ''' <summary>
    ''' Passed to both FileTransfer calls, skips the upfront free-space check, chooses typeFull over
    ''' typeIncremental in the file-copy path, and is stored in the manifest record.
    ''' </summary>
    Public IsFullBackup As Boolean = False
    ''' <summary>
    ''' Together with IncrementalLevel &gt; 0, this selects the block-level path over plain file
    ''' copying. It is also passed to GetDiskFiles when listing disk files.
    ''' </summary>
    Public ChangeTracking As Boolean = False

    ''' <summary>
    ''' Host, UserName and Password are read only in the block-level path: Host for the certificate
    ''' request, and all three for esxi.InitializeConnection.
    ''' </summary>
    Public Host As String = String.Empty
    Public UserName As String = String.Empty
    Public Password As String = String.Empty

    ''' <summary>
    ''' Any value above zero turns on change tracking and the block-level path. The value is handed
    ''' to BackupState as its KeepCount.
    ''' </summary>
    Public IncrementalLevel As Integer

    ''' <summary>
    ''' Forces firstRun to True, skips the BackupState evaluation, and toggles change tracking off
    ''' and on before the run. When an incremental query fails, this flag sends the disk loop to
    ''' FromStart instead of Retry.
    ''' </summary>
    Public ResumeOnly As Boolean = False
    ''' <summary>
    ''' Built in RunBackup from VmLocator.FindVm. Every later VM query, snapshot step and manifest
    ''' record goes through it.
    ''' </summary>
    Public Session As VmSession = Nothing

    ''' <summary>
    ''' Starts as Incremental. A failed change query moves it to another mode: Incremental goes to
    ''' FromStart or Retry, and FromStart goes to Full. It is not reset between passes of the disk
    ''' loop, so every disk left for a repeat pass uses the mode the failure chose.
    ''' </summary>
    Private action As BackupAction = BackupAction.Incremental

    Private vmName As String = String.Empty
    Private backupFolder As String = String.Empty
    ''' <summary>
    ''' Passed unchanged to Session.GetDisks in both paths.
    ''' </summary>
    Private directories As List(Of String)
    ''' <summary>
    ''' The number of complete sets DeleteOldBackups keeps under the VM folder.
    ''' </summary>
    Private keepCount As Integer = 1
    ''' <summary>
    ''' Folders that DeleteOldBackups removes whether or not they are complete. RunBackup replaces
    ''' this list with the one BackupState returns.
    ''' </summary>
    Private toDelete As New List(Of String)
    ''' <summary>
    ''' Caches the set folder for the run. GetBackupPath returns it whenever it is not empty, so
    ''' clearing it to empty is how a rebuild from backupFolder, vmName and startTime is forced.
    ''' </summary>
    Private destination As String
    ''' <summary>
    ''' Created per VM name in the constructor. RunBackup adds an entry for each copied file and one
    ''' record, and then saves it as XML inside the set folder.
    ''' </summary>
    Private manifest As ManifestStore = Nothing
    ''' <summary>
    ''' currentFile, currentFileSize and readingCurrentFile are progress state shared with
    ''' OnBackupProgress. readingCurrentFile is set to True only around esxi.BackupDisk, so ESXi
    ''' events raised at other times produce no progress output.
    ''' </summary>
    Private currentFile As String = String.Empty
    Private currentFileSize As Long = 0
    Private readingCurrentFile As Boolean = False
    ''' <summary>
    ''' Created only in the block-level path. OnBackupProgress sets its abort flag on cancellation.
    ''' </summary>
    Private esxi As Global.Virtualization.ESXi.ESXiClass

    ''' <summary>
    ''' Win32 free-space query through the ANSI entry point. The three ByRef arguments receive the
    ''' bytes free to the caller, the total bytes and the total free bytes of the volume.
    ''' CheckFreeSpace uses the third value and ignores the return value.
    ''' </summary>
    Private Declare Ansi Function GetDiskFreeSpaceEx Lib "kernel32" Alias "GetDiskFreeSpaceExA" (ByVal lpDirectoryName As String, ByRef lpFreeBytesAvailable As Long, ByRef lpTotalNumberOfBytes As Long, ByRef lpTotalNumberOfFreeBytes As Long) As Long

    ''' <summary>
    ''' Stores the VM name, the backup root, the directory list and the keep count. Because List is
    ''' a reference type, directories keeps the caller's list and not a copy. The manifest is
    ''' created here, so every entry added during RunBackup belongs to this VM name.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal folder As String, ByVal dirs As List(Of String), ByVal keep As Integer)
        vmName = name
        backupFolder = folder
        directories = dirs
        keepCount = keep
        manifest = New ManifestStore(name)
    End Sub

    ''' <summary>
    ''' Handles esxi.ClassEvent once RunBackup attaches it after the connection opens. Progress goes
    ''' to Log.Progress only while a disk image is being read. On cancellation it sets esxi.abort,
    ''' which makes BackupDisk fail; the catch there sees AppState.Cancelled and throws
    ''' CancelledException.
    ''' </summary>
    Private Sub OnBackupProgress(ByVal sender As Object,
                                 ByVal e As Global.Virtualization.ESXi.ClassEventArgs)
        If readingCurrentFile Then
            Log.Progress(currentFile, e.bytesDone, currentFileSize)
        End If
        If AppState.Cancelled Then esxi.abort = True
    End Sub

    ''' <summary>
    ''' Returns status as last set by RunBackup: the start text during a run and the end text after
    ''' a run completes.
    ''' </summary>
    Public Function GetStatus() As String
        Return status
    End Function

    ''' <summary>
    ''' Builds backupFolder + separator + vmName + separator + startTime formatted by a resource
    ''' pattern, unless destination already holds a non-empty value. The separator resource is the
    ''' same one DeleteOldBackups uses to find the VM folder, so set folders land where pruning
    ''' looks.
    ''' </summary>
    Public Function GetBackupPath() As String
        ' An empty string counts as not set. The FromStart branch of RunBackup clears destination
        ' to empty so that this method rebuilds the path.
        If destination IsNot Nothing AndAlso destination.Length > 0 Then Return destination

        ' The two alerts do not stop the method. VB string concatenation treats a Nothing string
        ' as empty, so a path is still returned.
        If backupFolder Is Nothing Then
            Logger.alert(Resources2.GetString(1028057734))
        End If

        If (vmName Is Nothing) Then
            Logger.alert(Resources2.GetString(1028057755))
        End If
        Return backupFolder + Resources2.GetString(1028057776) + vmName + Resources2.GetString(1028057776) + startTime.ToString(Resources2.GetString(1028057784))
    End Function

    ''' <summary>
    ''' Logs, then creates the folder together with any missing parents; Directory.CreateDirectory
    ''' does nothing if the folder already exists. Any failure becomes BackupException code 4
    ''' carrying the original message, so callers see a single exception type.
    ''' </summary>
    Private Sub CreateDestination(ByVal s As String)
        Log.Write(Resources2.GetString(1028057814))
        Try
            IO.Directory.CreateDirectory(s)
        Catch ex As Exception
            Throw New BackupException(4, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' requiredSpace is in kilobytes, because it is compared with the free bytes divided by 1024.
    ''' For example, 10,485,760 free bytes give 10240 KB, so a request of 20000 logs an alert and
    ''' throws BackupException code 10. The / operator yields a Double, so the kilobyte value keeps
    ''' its fraction in both the comparison and the alert text.
    ''' </summary>
    Private Sub CheckFreeSpace(ByVal requiredSpace As Long)
        Const CUNIT As Long = 1024
        Dim availableSpace As Long = 0
        Dim totalSpace As Long = 0
        Dim FreeBytesAvailable As Long = 0
        Try
            ' Queries the volume of the backup root rather than the set folder. If the call itself
            ' throws, the check is skipped.
            GetDiskFreeSpaceEx(backupFolder, FreeBytesAvailable, totalSpace, availableSpace)
        Catch
            Return
        End Try

        ' A zero total means the query filled nothing usable, so the check passes rather than
        ' failing the backup.
        If totalSpace = 0 Then Return

        If requiredSpace > availableSpace / CUNIT Then
            Logger.alert(Resources2.GetString(1028057816) +
                         requiredSpace.ToString() + Resources2.GetString(1028057370) + (availableSpace / CUNIT).ToString() + Resources2.GetString(1028057401))
            Throw New BackupException(10, Resources2.GetString(1028057410), True)
        End If
    End Sub

    ''' <summary>
    ''' Splits the set folders under backupFolder\vmName into complete and incomplete ones. A set is
    ''' complete when it holds a file matching the prefix + vmName + suffix pattern; the suffix
    ''' resource is the one the manifest file name uses in RunBackup. Each deletion is wrapped on
    ''' its own, so one folder that cannot be removed does not stop the rest.
    ''' </summary>
    Private Sub DeleteOldBackups()
        Log.Write(Resources2.GetString(1028057458) + keepCount.ToString())
        Dim setFolders As String() = IO.Directory.GetDirectories(backupFolder + Resources2.GetString(1028057776) + vmName, Resources2.GetString(1028057479))
        Dim completeSets As New ArrayList
        Dim incompleteSets As New ArrayList
        For Each setFolder As String In setFolders
            ' A set counts as complete as soon as its manifest file exists.
            If IO.Directory.GetFiles(setFolder, Resources2.GetString(1028057501) + vmName + Resources2.GetString(1028057512)).Length <> 0 Then
                completeSets.Add(setFolder)
            Else
                incompleteSets.Add(setFolder)
            End If
        Next
        ' Sorts the full paths. Deletion takes entries from the front, so the folders kept are the
        ' ones that sort last.
        completeSets.Sort()
        If completeSets.Count > keepCount Then
            ' With 5 complete sets and keepCount 2, i runs from 0 to 2. That deletes the first
            ' three sorted sets and keeps the last two.
            For i As Integer = 0 To completeSets.Count - 1 - keepCount
                Try
                    CommonLogic.Components.FileSystem.FSHelper.SafeDeleteDirectory(CStr(completeSets.Item(i)), True)
                Catch
                End Try
            Next
        End If
        ' Every set without a manifest is removed, whatever its age.
        For Each folder As String In incompleteSets
            Try
                CommonLogic.Components.FileSystem.FSHelper.SafeDeleteDirectory(folder, True)
            Catch
            End Try
        Next
        ' Removes what BackupState queued, even if those folders are complete.
        For Each folder As String In toDelete
            Try
                CommonLogic.Components.FileSystem.FSHelper.SafeDeleteDirectory(folder, True)
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Runs one backup from start to end. It throws BackupException for setup failures, and passes
    ''' CancelledException and RetryException through unchanged so the caller can tell a cancel or a
    ''' retry request apart from other failures.
    ''' </summary>
    Public Sub RunBackup()

        Dim configuration As New Global.Virtualization.ESXi.BackupIniConfiguration

        ' The start time is fixed once here; GetBackupPath and the set folder name depend on it.
        startTime = DateTime.Now
        status = Resources2.GetString(1028057533)
        ' IsBackground is False, so this watcher thread keeps the process alive until
        ' WaitForSignalFile returns, even after RunBackup ends.
        Dim signalWatcher As New Threading.Thread(AddressOf SignalFileWatcher.WaitForSignalFile)
        signalWatcher.IsBackground = False
        signalWatcher.Start()

        Dim vmFolder As String = String.Empty
        ' The first destination. BackupState may still replace it before the folder is created.
        destination = GetBackupPath()

        Dim volumePath() As String = Nothing
        Dim confirmedChanged() As ThinDiskInfo = Nothing

        Dim firstRun As Boolean = True
        ' The job snapshot name is the prefix resource plus this string, which ends in the first 8
        ' characters of a new GUID, such as "3f2a9c1e". Each run therefore gets its own snapshot
        ' name, and each cleanup path removes that exact name.
        Dim changeTrackingString As String = Resources2.GetString(1028057539) + Guid.NewGuid().ToString().Substring(0, 8)

        Log.Write(Resources2.GetString(1028057557) + vmName + Resources2.GetString(1028057726) + destination)
        ' Resolves the VM by name through VmLocator and wraps it in a session that every later VM
        ' call uses.
        Session = New VmSession(vmName, VmLocator.FindVm(vmName, Nothing, True, False))

        Dim objBckName As String = Resources2.GetString(1028057566)

        Log.Write(objBckName + Session.GetName(Nothing).Replace(Resources2.GetString(1028057571), String.Empty))

        ' A power state value of 1 ends the run with code 13 before anything on the VM is changed.
        If Session.GetPowerState(Nothing) = 1 Then
            Throw New BackupException(13, vmName, True)
        End If
        ' vmFolder is the VM's folder. It is passed to every file transfer and manifest entry.
        vmFolder = VmLocator.GetVmFolder(Session.GetMoRef())

        ' Runs before any snapshot is created, so the reset does not touch the job snapshot.
        If ResetFirst Then
            Session.Reset()
        End If

        ' Any snapshot that still carries the job prefix is removed first, so that only this run's
        ' snapshot has that prefix.
        If UseSnapshot Then
            Session.RefreshSnapshots()
            Session.RemoveSnapshotsByPrefix(Resources2.GetString(1028057588))
            Logger.message(Resources2.GetString(1028057091))
        End If

        Dim changedBlocks As DiskChangeInfo

        ' Change tracking must be on for the block path. Enabling it fails with code 22 while the
        ' VM has snapshots, which is why that check comes before the reconfigure. Each reconfigure
        ' task is waited on before the next step.
        If ChangeTracking Or IncrementalLevel > 0 Then
            If Not Session.SupportsChangeTracking() Then Throw New BackupException(21, String.Empty, True)
            ' The Specified flag must be set, or the SOAP proxy does not send the boolean and the
            ' reconfigure has no effect on tracking.
            Dim vmConfigSpec = New VirtualMachineConfigSpec With {.changeTrackingEnabled = True, .changeTrackingEnabledSpecified = True}
            If Not Session.IsChangeTrackingEnabled() Then
                If Session.HasSnapshots() Then Throw New BackupException(22, String.Empty, True)
                Dim task As ManagedObjectReference = Config.Current.Vim.GetService().ReconfigVM_Task(Session.GetMoRef(), vmConfigSpec)
                Config.Current.VimHelper.WaitForTask(task)
            End If

            ' In resume mode, tracking is switched off and back on. At power state 2, a temporary
            ' snapshot is created and removed after each switch; in other states only the two
            ' reconfigures run. firstRun is later forced to True for resume, so every disk is then
            ' read as a full image.
            If ResumeOnly Then
                If Session.GetPowerState(Nothing) = 2 Then
                    vmConfigSpec = New VirtualMachineConfigSpec With {.changeTrackingEnabled = False, .changeTrackingEnabledSpecified = True}
                    Dim disableTask As ManagedObjectReference = Config.Current.Vim.GetService().ReconfigVM_Task(Session.GetMoRef(), vmConfigSpec)
                    Config.Current.VimHelper.WaitForTask(disableTask)
                    Session.CreateSnapshot(Resources2.GetString(1028057141), Resources2.GetString(1028057168), False, Verbose)
                    Session.RemoveSnapshot(Resources2.GetString(1028057141))
                    vmConfigSpec = New VirtualMachineConfigSpec With {.changeTrackingEnabled = True, .changeTrackingEnabledSpecified = True}
                    Dim enableTask As ManagedObjectReference = Config.Current.Vim.GetService().ReconfigVM_Task(Session.GetMoRef(), vmConfigSpec)
                    Config.Current.VimHelper.WaitForTask(enableTask)
                    Session.CreateSnapshot(Resources2.GetString(1028057254), Resources2.GetString(1028057168), False, Verbose)
                    Session.RemoveSnapshot(Resources2.GetString(1028057254))
                Else
                    vmConfigSpec = New VirtualMachineConfigSpec With {.changeTrackingEnabled = False, .changeTrackingEnabledSpecified = True}
                    Dim disableTask As ManagedObjectReference = Config.Current.Vim.GetService().ReconfigVM_Task(Session.GetMoRef(), vmConfigSpec)
                    Config.Current.VimHelper.WaitForTask(disableTask)
                    vmConfigSpec = New VirtualMachineConfigSpec With {.changeTrackingEnabled = True, .changeTrackingEnabledSpecified = True}
                    Dim enableTask As ManagedObjectReference = Config.Current.Vim.GetService().ReconfigVM_Task(Session.GetMoRef(), vmConfigSpec)
                    Config.Current.VimHelper.WaitForTask(enableTask)
                End If
            End If
        End If

        ' Reads the first character of the API version string. "6.0" gives 6 and "2.5" gives 2, so
        ' only versions whose first digit is 4 or higher refresh storage info, wait one second and
        ' use GetDiskFiles.
        If (Val(Config.Current.Vim.GetServiceContent().about.apiVersion(0)) >= 4) Then
            Config.Current.Vim.GetService().RefreshStorageInfo(Session.GetMoRef())
            Threading.Thread.Sleep(1000)
        End If

        Dim hardDiskFull As String()

        If (Val(Config.Current.Vim.GetServiceContent().about.apiVersion(0)) >= 4) Then
            ' The disk file list returned here is copied and added to the manifest in both paths.
            hardDiskFull = Session.GetDiskFiles(ChangeTracking)
        Else
            hardDiskFull = Session.GetDiskFilesLegacy()
        End If

        ' An incremental level switches change tracking on above, so it lists the disks for the
        ' block-level path as well.
        If ChangeTracking Or IncrementalLevel > 0 Then
            ' Only one of confirmedChanged and volumePath is filled. confirmedChanged is used by
            ' the block path and volumePath by the file-copy path.
            confirmedChanged = Convert.ChangeType(Session.GetDisks(directories, True, Nothing), GetType(ThinDiskInfo()))
        Else
            volumePath = Session.GetDisks(directories, False, Nothing)
        End If

        ' BackupState receives the current folders, start time, deletion list, full flag, disks
        ' and VM name, and may change any of them. All of them are copied back afterwards, so the
        ' manager's values win, including the destination.
        If IncrementalLevel > 0 And Not ResumeOnly Then
            Dim manager As New BackupState With {
            .KeepCount = IncrementalLevel,
            .BaseFolder = backupFolder,
            .Destination = destination,
            .StartTime = startTime,
            .ToDelete = toDelete,
            .IsFull = firstRun,
            .Disks = confirmedChanged,
            .VmName = vmName
            }
            If manager.Evaluate() Then
                firstRun = True
                destination = GetBackupPath()
            End If

            backupFolder = manager.BaseFolder
            destination = manager.Destination
            startTime = manager.StartTime
            toDelete = manager.ToDelete
            firstRun = manager.IsFull
            confirmedChanged = manager.Disks
            vmName = manager.VmName
            ' Logs only when BackupState queued folders for deletion.
            If toDelete.Count > 0 Then
                Log.Write(Resources2.GetString(1028057293) + CStr(202))
            End If
        End If

        ' Resume always writes a full set. The incremental path then queries each disk from the
        ' base change ID.
        If ResumeOnly Then
            firstRun = True
        End If

        Logger.message(Resources2.GetString(1028057302) + destination)

        ' Created only after BackupState has settled the destination, so the folder matches the
        ' final path.
        Me.CreateDestination(destination)
        ' The upfront check runs only for file-copy incremental sets. The block path checks each
        ' disk image again with its own size.
        If Not ChangeTracking AndAlso Not IsFullBackup Then

            Me.CheckFreeSpace(Session.GetTotalSize())

        End If

        Logger.message(Resources2.GetString(1028057332))

        ' The disk file list is copied before the job snapshot is taken, and each file is then
        ' listed in the manifest with the VM folder.
        FileTransfer.TransferFiles(hardDiskFull, destination, vmFolder, IsFullBackup, False)

        For Each vmFile As String In hardDiskFull
            manifest.AddEntry(vmFile, vmFolder)
        Next
        ' The snapshot is taken after the file copy. Its name carries changeTrackingString so that
        ' the cleanup paths can remove it by name.
        If UseSnapshot Then
            Logger.message(Resources2.GetString(1028056843))
            Session.CreateSnapshot(Resources2.GetString(1028057588) + changeTrackingString, Resources2.GetString(1028056885), False, Verbose)
        End If

        ' Remembers the last entry of Session.Snapshots (empty if none). When a disk fails to
        ' open, the loop checks whether this snapshot still exists to choose the error text.
        Dim previous As String = String.Empty
        If Session.Snapshots.Count > 0 Then
            previous = CType(Session.Snapshots(Session.Snapshots.Count - 1), BackupRecord).Snapshot.Value
        End If

        ' Block-level path: it maps snapshot disk files to the tracked disks, connects through
        ' ESXiClass, and reads each disk's changed areas into an image file in the set folder.
        If ChangeTracking Or IncrementalLevel > 0 Then
            configuration.bckType = Global.Virtualization.ESXi.BackupIniConfiguration.BackupType.typeFlat

            ' The last snapshot is the source of the disk device list, of the snapshot passed to
            ' the change queries, and of the snapshot ID given to the connection.
            Dim lastSnapshot As BackupRecord = CType(Session.Snapshots(Session.Snapshots.Count - 1), BackupRecord)

            ' Only disks with one of seven known backing types are handled. Any other backing
            ' leaves backing as Nothing, and that disk is skipped.
            For Each device As VirtualDevice In Config.Current.VimHelper.GetProperty(lastSnapshot.GetSnapshot(), Resources2.GetString(1028056913))
                If TypeOf device Is VirtualDisk Then
                    Dim backing As Object = Nothing

                    If TypeOf device.backing Is VirtualDiskFlatVer2BackingInfo Then
                        Logger.message(Resources2.GetString(1028056948))
                        backing = device.backing
                    End If
                    If TypeOf device.backing Is VirtualDiskFlatVer1BackingInfo Then
                        Logger.message(Resources2.GetString(1028056993))
                        backing = device.backing
                    End If
                    If TypeOf device.backing Is VirtualDiskPartitionedRawDiskVer2BackingInfo Then
                        Logger.message(Resources2.GetString(1028057042))
                        backing = device.backing
                    End If
                    If TypeOf device.backing Is VirtualDiskRawDiskMappingVer1BackingInfo Then
                        Logger.message(Resources2.GetString(1028056605))
                        backing = device.backing
                    End If
                    If TypeOf device.backing Is VirtualDiskRawDiskVer2BackingInfo Then
                        Logger.message(Resources2.GetString(1028056656))
                        backing = device.backing
                    End If
                    If TypeOf device.backing Is VirtualDiskSparseVer1BackingInfo Then
                        Logger.message(Resources2.GetString(1028056718))
                        backing = device.backing
                    End If
                    If TypeOf device.backing Is VirtualDiskSparseVer2BackingInfo Then
                        Logger.message(Resources2.GetString(1028056773))
                        backing = device.backing
                    End If

                    Try
                        Logger.message(Resources2.GetString(1028056816))
                        If backing IsNot Nothing Then
                            Dim filePath As String
                            Logger.message(Resources2.GetString(1028056338))
                            ' The file path is read through late binding before the chain walk, so
                            ' it belongs to the first backing object. The loop then follows the
                            ' resource-named property until it is Nothing, and the hash is taken
                            ' from the last object reached.
                            filePath = CStr(CallByName(backing, Resources2.GetString(1028056380), CallType.Get))
                            Do While CallByName(backing, Resources2.GetString(1028056431), CallType.Get) IsNot Nothing
                                Logger.message(Resources2.GetString(1028056397))
                                backing = CallByName(backing, Resources2.GetString(1028056431), CallType.Get)
                            Loop

                            ' A disk whose hash matches this value has its changeId replaced by
                            ' the snapshot's file path. Any failure is logged per device, and the
                            ' scan goes on.
                            Dim backingHash As String = HashHelper.EncryptMD5standardPelnorix(CStr(CallByName(backing, Resources2.GetString(1028056434), CallType.Get)), False)

                            Logger.message(Resources2.GetString(1028056451) + backingHash)

                            For Each myDiskInfo As ThinDiskInfo In confirmedChanged

                                Logger.message(Resources2.GetString(1028056495) + myDiskInfo.hash)

                                If myDiskInfo.hash = backingHash Then
                                    Logger.message(Resources2.GetString(1028056523) + myDiskInfo.changeId)
                                    Logger.message(Resources2.GetString(1028056553) + filePath)
                                    myDiskInfo.changeId = filePath
                                End If

                            Next

                        End If
                    Catch ex As Exception
                        Logger.error(Resources2.GetString(1028056071) + device.backing.GetType().Name + Resources2.GetString(1028056117) + ex.Message)
                    End Try

                End If

            Next
            Logger.message(Resources2.GetString(1028056127))

            ' A new connection object is created for each run. It is closed on every failure path
            ' below, and once more after the loop.
            esxi = New Global.Virtualization.ESXi.ESXiClass
            Dim SSLThumbPrint As String = String.Empty

            ' The thumbprint is fetched only for the Windows VDDK. Setting Proxy to Nothing
            ' bypasses any proxy, so the certificate read comes from Host itself. The response is
            ' closed at once; only the server certificate from the ServicePoint is kept, wrapped
            ' in X509Certificate2 to read its hash text.
            If (Global.Virtualization.ESXi.VDDKStatic.version = Global.Virtualization.ESXi.VDDKStatic.VDDKVersion.windows) Then
                Try
                    Dim request As HttpWebRequest = DirectCast(WebRequest.Create(Resources2.GetString(1028056158) + Host), HttpWebRequest)
                    request.Proxy = Nothing
                    Dim webResponse As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                    webResponse.Close()
                    Dim certificate = request.ServicePoint.Certificate
                    Dim certificate2 = New Global.System.Security.Cryptography.X509Certificates.X509Certificate2(certificate)
                    SSLThumbPrint = certificate2.Thumbprint
                Catch ex As Exception
                    ' A failure here closes the connection, removes the job snapshot and ends the
                    ' run with code 23.
                    Logger.error(Resources2.GetString(1028056175) + ex.Message)
                    esxi.CloseConnection(True)
                    If UseSnapshot Then
                        Session.RefreshSnapshots()
                        Session.RemoveSnapshot(Resources2.GetString(1028057588) + changeTrackingString)
                    End If
                    Throw New BackupException(23, Resources2.GetString(1028056218) + ex.Message, True)
                End Try

                ' The thumbprint is rewritten with the resource pattern and replacement, and
                ' trailing spaces are trimmed, before it is passed to InitializeConnection.
                SSLThumbPrint = Regex.Replace(SSLThumbPrint, Resources2.GetString(1028056263), Resources2.GetString(1028056266)).TrimEnd()
            End If

            Try
                Logger.message(Resources2.GetString(1028056284))
                Dim snapshotId As String = lastSnapshot.GetSnapshot().Value

                ' Normalizes the snapshot ID by its hyphen count. With no hyphen, a numeric value
                ' such as "42" gets the resource prefix and a non-numeric one becomes Nothing.
                ' With one hyphen, the value must already start with that prefix. With two, it is
                ' cut after the first separator when a marker is present. Three or more, as in
                ' "a-b-c-d", give Nothing.
                Select Case CountChar(snapshotId, "-"c)
                    Case 0
                        Dim numericId As Integer
                        If Integer.TryParse(snapshotId, numericId) Then
                            snapshotId = Resources2.GetString(1028056313) & snapshotId
                        Else
                            snapshotId = Nothing
                        End If
                    Case 1
                        If Not snapshotId.StartsWith(Resources2.GetString(1028056313)) Then
                            snapshotId = Nothing
                        End If
                    Case 2
                        If snapshotId.Contains(Resources2.GetString(1028055817)) Then
                            snapshotId = snapshotId.Substring(snapshotId.IndexOf(Resources2.GetString(1028055832)) + 1)
                        Else
                            snapshotId = Nothing
                        End If
                    Case Else
                        snapshotId = Nothing
                End Select

                ' Opens the ESXi connection for this VM and snapshot. A failure is logged, the
                ' connection closed, the job snapshot removed, and code 23 thrown.
                esxi.InitializeConnection(Session.MoRef.Value, snapshotId, UserName, Password, Host, True, 1UI, 0UI, SSLThumbPrint, String.Empty, String.Empty, String.Empty)
            Catch ex As Exception
                Logger.error(Resources2.GetString(1028055840) + ex.Message)
                esxi.CloseConnection(True)
                If UseSnapshot Then
                    Session.RefreshSnapshots()
                    Session.RemoveSnapshot(Resources2.GetString(1028057588) + changeTrackingString)
                End If
                Throw New BackupException(23, ex.Message, True)
            End Try
            ' Attached only after the connection succeeds, so the progress handler never runs
            ' without esxi.
            AddHandler esxi.ClassEvent, AddressOf Me.OnBackupProgress

            Try
                ' isFirstPass is True until the first area list of the run is built. After that, a
                ' failed incremental query can no longer ask for a Retry, and later Full or
                ' FromStart passes force firstRun to True.
                Dim isFirstPass As Boolean = True
                ' Set to True by a failed change query, which ends the disk loop early. The outer
                ' loop then runs another pass over the disks not yet done.
                Dim previousDiskFailed As Boolean = False
                Dim lastDiskBackedUp As ThinDiskInfo = Nothing
                Do
                    ' On a repeat pass, the disk stored in lastDiskBackedUp, matched by
                    ' GetHashCode, and the disks before it, which the last pass also backed up,
                    ' are dropped. The fallback mode chosen for the failed disk is kept for the
                    ' remaining disks.
                    If lastDiskBackedUp IsNot Nothing Then
                        ' With disks A, B and C, where A was done before B failed, the scan adds
                        ' nothing before A, clears at A, then adds B and C. If the first disk
                        ' failed, lastDiskBackedUp is Nothing and every disk is read again.
                        Dim remainingDisks As New List(Of ThinDiskInfo)
                        For Each confirmedChangedDisk As ThinDiskInfo In confirmedChanged
                            If confirmedChangedDisk.GetHashCode() <> lastDiskBackedUp.GetHashCode() Then remainingDisks.Add(confirmedChangedDisk) Else remainingDisks.Clear()
                        Next
                        confirmedChanged = remainingDisks.ToArray()
                        lastDiskBackedUp = Nothing
                    End If
                    ' On a FromStart repeat pass, the path is rebuilt from backupFolder, vmName
                    ' and startTime. If it differs from the folder in use, for example one
                    ' supplied by BackupState, the written folder is moved there.
                    If action = BackupAction.FromStart And Not isFirstPass Then
                        Logger.message(Resources2.GetString(1028055873))
                        Dim previousDestination As String = destination
                        destination = String.Empty

                        Logger.message(Resources2.GetString(1028055909))
                        destination = GetBackupPath()

                        If previousDestination <> destination Then
                            Logger.message(Resources2.GetString(1028055931) + previousDestination + Resources2.GetString(1028055963) + destination)
                            IO.Directory.Move(previousDestination, destination)
                        End If
                    End If

                    For Each myDiskInfo As ThinDiskInfo In confirmedChanged

                        Dim initHandle As IntPtr = IntPtr.Zero
                        changedBlocks = Nothing

                        Dim startOffset As Long = 0
                        Dim capacity As Long = 0
                        Try
                            Logger.message(Resources2.GetString(1028055980) + myDiskInfo.diskName)
                            Logger.message(Resources2.GetString(1028056002) + myDiskInfo.path)
                            Logger.message(Resources2.GetString(1028056039) + myDiskInfo.fileName)

                            ' The target image name is the part of the path after the last
                            ' separator; if there is no separator, LastIndexOf returns -1 and the
                            ' whole path is used. capacity comes from the opened handle and bounds
                            ' the area loop.
                            initHandle = esxi.InitDisk(myDiskInfo.path, IO.Path.Combine(destination, myDiskInfo.path.Substring(myDiskInfo.path.LastIndexOf(Resources2.GetString(1028056056)) + 1)), Global.Virtualization.ESXi.Operation.read, myDiskInfo.hash, True)

                            Logger.message(Resources2.GetString(1028055552))
                            capacity = esxi.GetDiskSize(initHandle)
                            currentFileSize = 0
                        Catch initEx As Exception
                            ' A disk that fails to open rethrows as cancellation if one is
                            ' pending. If any name fails IsValidName, a fixed message is thrown
                            ' instead. Otherwise, the remembered snapshot is looked up: if it is
                            ' still present, the original error is rethrown; if it is gone, the
                            ' current snapshot list is logged and a new error thrown. Every branch
                            ' ends the run.
                            If AppState.Cancelled Then
                                Throw New CancelledException()
                            End If
                            If (Not IsValidName(myDiskInfo.path)) Or (Not IsValidName(vmName)) Or (Not IsValidName(destination)) Then
                                Dim msg As String = Resources2.GetString(1028055588)

                                Logger.error(Resources2.GetString(1028055665) + initEx.Message)
                                Throw New Exception(msg)
                            Else
                                Session.RefreshSnapshots()
                                Dim snapshotStillPresent As Boolean = False
                                For Each record As BackupRecord In Session.Snapshots
                                    If record.Snapshot.Value = previous Then
                                        snapshotStillPresent = True
                                    End If
                                Next
                                If snapshotStillPresent Then
                                    Logger.error(Resources2.GetString(1028055742) + initEx.Message)
                                Else
                                    Dim message As String = Resources2.GetString(1028055771)

                                    Dim snaps As String = String.Empty
                                    For Each record As BackupRecord In Session.Snapshots
                                        snaps = snaps + record.Snapshot.Value + Resources2.GetString(1028055439)
                                    Next
                                    Logger.error(message & Resources2.GetString(1028055446) & previous & Resources2.GetString(1028055473) & snaps)
                                    Throw New Exception(message)
                                End If
                                Throw initEx
                            End If
                        End Try

                        ' Sector counting is reset once per disk, before its areas are added chunk
                        ' by chunk.
                        esxi.InitializeSectorsCount()

                        Do

                            Logger.message(Resources2.GetString(1028055499))
                            Dim diskConfiguration As New Global.Virtualization.ESXi.BackupConfiguration

                            ' Full mode adds one area covering 0 to capacity and leaves after a
                            ' single AddDiskSectorInfo call. It sets oldChangeId to the base ID
                            ' resource, so the disk is no longer tied to an earlier change ID.
                            If action = BackupAction.Full Then
                                Logger.message(Resources2.GetString(1028055514))
                                diskConfiguration.changedAreas.Add(New Global.Virtualization.ESXi.ChangedArea(0, capacity))

                                If Not isFirstPass Then firstRun = True

                                myDiskInfo.oldChangeId = Resources2.GetString(1028058889)
                                previousDiskFailed = False
                            ElseIf action = BackupAction.FromStart Then
                                Try
                                    Logger.message(Resources2.GetString(1028055069))
                                    Logger.message(Resources2.GetString(1028055111) + myDiskInfo.diskName + Resources2.GetString(1028055141) + myDiskInfo.path + Resources2.GetString(1028055159) + CStr(firstRun) + Resources2.GetString(1028055253) + myDiskInfo.changeId + Resources2.GetString(1028055275) + myDiskInfo.oldChangeId)
                                    changedBlocks = QueryChangedAreas(Session.GetMoRef(), lastSnapshot.Snapshot, myDiskInfo.key, startOffset, Resources2.GetString(1028058889))

                                    myDiskInfo.oldChangeId = Resources2.GetString(1028058889)
                                    previousDiskFailed = False

                                    Log.Write(Resources2.GetString(1028057293) + CStr(204) + Resources2.GetString(1028057726) + diskConfiguration.diskFileName)
                                Catch queryEx As Exception
                                    Logger.alert(Resources2.GetString(1028062986) + queryEx.Message)
                                    previousDiskFailed = True
                                    action = BackupAction.Full
                                    esxi.CloseDisk(initHandle)
                                    Exit For
                                End Try

                                ' A reply without areas adds none. startOffset still advances by
                                ' the reply's range.
                                If changedBlocks.changedArea IsNot Nothing Then
                                    For Each extent As DiskChangeExtent In changedBlocks.changedArea
                                        diskConfiguration.changedAreas.Add(New Global.Virtualization.ESXi.ChangedArea(extent.start, extent.length))
                                    Next
                                End If

                                If Not isFirstPass Then
                                    firstRun = True
                                End If

                            ElseIf action = BackupAction.Incremental Then
                                ' Uses the base change ID on a first run, otherwise the disk's
                                ' oldChangeId. On failure: with more than one snapshot, or in
                                ' resume mode, the mode becomes FromStart. If neither applies, it
                                ' becomes Retry on the very first pass, which throws
                                ' RetryException and ends the run after cleanup, and FromStart on
                                ' later passes.
                                Try
                                    Logger.message(Resources2.GetString(1028063024))
                                    Logger.message(Resources2.GetString(1028055111) + myDiskInfo.diskName + Resources2.GetString(1028055141) + myDiskInfo.path + Resources2.GetString(1028063068) + CStr(firstRun) + Resources2.GetString(1028055253) + myDiskInfo.changeId + Resources2.GetString(1028055275) + myDiskInfo.oldChangeId)
                                    changedBlocks = QueryChangedAreas(Session.GetMoRef(), lastSnapshot.Snapshot, myDiskInfo.key, startOffset, CStr(IIf(firstRun = True, Resources2.GetString(1028058889), myDiskInfo.oldChangeId)))
                                    previousDiskFailed = False

                                Catch queryEx As Exception
                                    Logger.alert(Resources2.GetString(1028062986) + queryEx.Message)
                                    previousDiskFailed = True
                                    If Session.Snapshots.Count > 1 Or ResumeOnly Then
                                        action = BackupAction.FromStart
                                    Else
                                        If isFirstPass Then
                                            action = BackupAction.Retry
                                            Throw New RetryException()
                                        Else
                                            action = BackupAction.FromStart
                                        End If
                                    End If
                                    esxi.CloseDisk(initHandle)
                                    Exit For
                                End Try

                                If changedBlocks.changedArea IsNot Nothing Then
                                    For Each extent As DiskChangeExtent In changedBlocks.changedArea
                                        diskConfiguration.changedAreas.Add(New Global.Virtualization.ESXi.ChangedArea(extent.start, extent.length))
                                    Next
                                End If
                            ElseIf action = BackupAction.Retry Then
                                ' A Retry mode still in the action field ends the pass with
                                ' RetryException.
                                Throw New RetryException()
                            End If

                            isFirstPass = False

                            ' These alerts only log; the values are copied into the configuration
                            ' even when they are Nothing.
                            If myDiskInfo.path Is Nothing Then
                                Logger.alert(Resources2.GetString(1028063147))
                            End If
                            diskConfiguration.path = myDiskInfo.path

                            If myDiskInfo.hash Is Nothing Then
                                Logger.alert(Resources2.GetString(1028063185))
                            End If
                            diskConfiguration.diskHash = myDiskInfo.hash

                            If myDiskInfo.diskName Is Nothing Then
                                Logger.alert(Resources2.GetString(1028063231))
                            End If
                            diskConfiguration.diskFileName = myDiskInfo.diskName
                            If myDiskInfo.oldChangeId Is Nothing Then
                                Logger.alert(Resources2.GetString(1028062752))
                            End If
                            diskConfiguration.oldChangeId = myDiskInfo.oldChangeId
                            If myDiskInfo.changeId Is Nothing Then
                                Logger.alert(Resources2.GetString(1028062801))
                            End If
                            diskConfiguration.changeId = myDiskInfo.changeId
                            diskConfiguration.capacity = capacity

                            ' firstRun decides whether the image is marked full or incremental.
                            ' Full and FromStart repeat passes set it to True first.
                            diskConfiguration.type = CInt(IIf(firstRun = True, Global.Virtualization.ESXi.BackupType.full, Global.Virtualization.ESXi.BackupType.incremental))
                            diskConfiguration.uuid = myDiskInfo.uuid

                            If Session Is Nothing Then
                                Logger.alert(Resources2.GetString(1028062842))
                            End If

                            ' Probes the session by reading the VM's devices. If the read throws
                            ' or returns Nothing, the session is closed (errors ignored) and
                            ' reopened. If the reopen fails, the outer catch ends the run with
                            ' code 23.
                            Try

                                Dim baseDisk As Object = Config.Current.VimHelper.GetProperty(Session.GetMoRef(), Resources2.GetString(1028056913))

                                If baseDisk Is Nothing Then
                                    Throw New Exception(Resources2.GetString(1028062909))
                                End If
                            Catch sessionEx As Exception
                                Try
                                    Config.Current.Vim.CloseSession()
                                Catch
                                End Try

                                Config.Current.Vim.OpenSession()
                            End Try

                            ' Finds the live VM disk whose key matches the tracked disk and copies
                            ' its controller key, device key and unit number. A FlatVer2 backing
                            ' supplies the thin flag; any other backing, or none, is treated as
                            ' thin.
                            For Each disk As VirtualDevice In Config.Current.VimHelper.GetProperty(Session.GetMoRef(), Resources2.GetString(1028056913))

                                If TypeOf disk Is VirtualDisk Then

                                    Dim virtualDisk As VirtualDisk = DirectCast(disk, VirtualDisk)
                                    If virtualDisk Is Nothing Then
                                        Logger.alert(Resources2.GetString(1028062919))
                                    End If

                                    If virtualDisk.key = myDiskInfo.key Then

                                        If myDiskInfo.unitNumber Is Nothing Then
                                            Logger.alert(Resources2.GetString(1028062959))
                                        End If
                                        Logger.message(Resources2.GetString(1028062464) + myDiskInfo.key.ToString() + Resources2.GetString(1028056056) + myDiskInfo.unitNumber + Resources2.GetString(1028062501) + virtualDisk.key.ToString() + Resources2.GetString(1028056056) + virtualDisk.unitNumber.ToString())
                                        diskConfiguration.controllerKey = virtualDisk.controllerKey
                                        diskConfiguration.deviceKey = virtualDisk.key
                                        diskConfiguration.unitNumber = virtualDisk.unitNumber

                                        If virtualDisk.backing Is Nothing Then
                                            Dim msg2 As String
                                            msg2 = Resources2.GetString(1028062524)
                                            Logger.message(msg2 & If(disk.deviceInfo IsNot Nothing AndAlso disk.deviceInfo.label IsNot Nothing, disk.deviceInfo.label, Resources2.GetString(1028062547)) & Resources2.GetString(1028062576))
                                        End If

                                        If virtualDisk.backing IsNot Nothing AndAlso TypeOf virtualDisk.backing Is VirtualDiskFlatVer2BackingInfo Then

                                            Dim flatBacking As VirtualDiskFlatVer2BackingInfo = DirectCast(virtualDisk.backing, VirtualDiskFlatVer2BackingInfo)

                                            diskConfiguration.thinProvisioned = flatBacking.thinProvisioned
                                        Else
                                            If virtualDisk.backing Is Nothing Then Logger.message(Resources2.GetString(1028062592))
                                            diskConfiguration.thinProvisioned = True
                                        End If

                                        ' Starts as Invalid and is set only when one of the five
                                        ' listed controller types has the disk's controllerKey. If
                                        ' no match is found, only an alert is logged, and Invalid
                                        ' is passed on.
                                        diskConfiguration.controller = Global.Virtualization.ESXi.ControllerType.Invalid

                                        For Each device As VirtualDevice In Config.Current.VimHelper.GetProperty(Session.GetMoRef(), Resources2.GetString(1028056913))
                                            If TypeOf device Is VirtualIDEController Then
                                                Logger.message(Resources2.GetString(1028062629))
                                                Dim ideController As VirtualIDEController = DirectCast(device, VirtualIDEController)
                                                If ideController.key = virtualDisk.controllerKey Then
                                                    diskConfiguration.controller = Global.Virtualization.ESXi.ControllerType.ide
                                                    diskConfiguration.busNumber = ideController.busNumber
                                                End If
                                            End If

                                            If TypeOf device Is VirtualBusLogicController Then
                                                Logger.message(Resources2.GetString(1028062654))
                                                Dim busLogicController As VirtualBusLogicController = DirectCast(device, VirtualBusLogicController)
                                                If busLogicController.key = virtualDisk.controllerKey Then
                                                    diskConfiguration.controller = Global.Virtualization.ESXi.ControllerType.buslogic
                                                    diskConfiguration.busNumber = busLogicController.busNumber
                                                End If
                                            End If

                                            If TypeOf device Is VirtualLsiLogicController Then
                                                Logger.message(Resources2.GetString(1028062681))

                                                Dim lsilogicController As VirtualLsiLogicController = DirectCast(device, VirtualLsiLogicController)
                                                If lsilogicController.key = virtualDisk.controllerKey Then
                                                    diskConfiguration.controller = Global.Virtualization.ESXi.ControllerType.lsilogic
                                                    diskConfiguration.busNumber = lsilogicController.busNumber
                                                End If
                                            End If

                                            If TypeOf device Is VirtualLsiLogicSASController Then
                                                Logger.message(Resources2.GetString(1028062712))

                                                Dim lsilogicSASController As VirtualLsiLogicSASController = DirectCast(device, VirtualLsiLogicSASController)
                                                If lsilogicSASController.key = virtualDisk.controllerKey Then
                                                    diskConfiguration.controller = Global.Virtualization.ESXi.ControllerType.lsilogicSAS
                                                    diskConfiguration.busNumber = lsilogicSASController.busNumber
                                                End If
                                            End If

                                            If TypeOf device Is ParaVirtualSCSIController Then
                                                Logger.message(Resources2.GetString(1028062247))

                                                Dim paravirtualController As ParaVirtualSCSIController = DirectCast(device, ParaVirtualSCSIController)

                                                If paravirtualController.key = virtualDisk.controllerKey Then
                                                    diskConfiguration.controller = Global.Virtualization.ESXi.ControllerType.paravirtual
                                                    diskConfiguration.busNumber = paravirtualController.busNumber
                                                End If
                                            End If
                                        Next

                                        If diskConfiguration.controller = Global.Virtualization.ESXi.ControllerType.Invalid Then
                                            Logger.alert(Resources2.GetString(1028062278))
                                        End If

                                    End If
                                End If
                            Next

                            ' The returned size is kept in currentFileSize; the value from the
                            ' last call is what the free-space check and the final size comparison
                            ' use. Full mode stops after one call. Otherwise the next query starts
                            ' where this reply's range ends: a reply at 0 with length
                            ' 1,073,741,824 on a 4,294,967,296-byte disk sets startOffset to 1
                            ' GiB, and the loop repeats.
                            currentFileSize = esxi.AddDiskSectorInfo(diskConfiguration, initHandle)
                            If action = BackupAction.Full Then
                                Log.Write(Resources2.GetString(1028057293) + CStr(203) + Resources2.GetString(1028057726) + diskConfiguration.diskFileName)
                                Exit Do
                            Else
                                startOffset = changedBlocks.startOffset + changedBlocks.length
                                Logger.message(Resources2.GetString(1028062296))
                            End If

                        Loop While startOffset < capacity

                        Logger.message(Resources2.GetString(1028062333))

                        ' Converts bytes to the kilobytes CheckFreeSpace expects. CLng rounds, so
                        ' 5,000,000 bytes become 4883.
                        CheckFreeSpace(CLng(currentFileSize / 1024))

                        Log.Write(Resources2.GetString(1028062354) + esxi.GetDiskCount().ToString() + Resources2.GetString(1028057726) + myDiskInfo.path)

                        ' The image file is named after the disk hash with a resource suffix in
                        ' the set folder. Its size is checked against currentFileSize after the
                        ' read.
                        Dim imageFile As String = IO.Path.Combine(destination, myDiskInfo.hash + Resources2.GetString(1028062375))
                        currentFile = imageFile
                        Log.Progress(imageFile, 0, currentFileSize)
                        ' From here until the read ends, OnBackupProgress reports bytes for this
                        ' image.
                        readingCurrentFile = True
                        Try
                            Logger.message(Resources2.GetString(1028062379))
                            esxi.BackupDisk(initHandle)
                        Catch backupEx As Exception
                            ' A read aborted by the progress handler shows up as a failure here.
                            ' Checking AppState.Cancelled first turns it into CancelledException,
                            ' so cancellation is not reported as a backup error.
                            If AppState.Cancelled Then
                                Throw New CancelledException()
                            End If
                            ' hasInvalidName is True when any of the three names fails IsValidName.
                            Dim hasInvalidName As Boolean = (Not IsValidName(myDiskInfo.path)) Or (Not IsValidName(vmName)) Or (Not IsValidName(destination))

                            If hasInvalidName Then
                                Dim msg As String = Resources2.GetString(1028062401)
                                Logger.error(Resources2.GetString(1028061984) + backupEx.Message)
                                Throw New Exception(msg)
                            Else
                                Logger.error(Resources2.GetString(1028062063) + backupEx.Message)
                                Throw backupEx
                            End If

                        End Try
                        readingCurrentFile = False
                        ' The disk is recorded as done as soon as the read returns, so a later
                        ' repeat pass starts after it.
                        lastDiskBackedUp = myDiskInfo
                        Logger.message(Resources2.GetString(1028062082))
                        esxi.ConsolidateDisk(initHandle)
                        Logger.message(Resources2.GetString(1028062132))
                        Dim fileInfo As New IO.FileInfo(imageFile)
                        ' An image whose length on disk differs from the expected size fails the
                        ' run through the outer catch with code 23.
                        If fileInfo.Length <> currentFileSize Then
                            Logger.error(Resources2.GetString(1028062167) + currentFileSize.ToString() + Resources2.GetString(1028062201) + fileInfo.Length.ToString())
                            Throw New Exception(Resources2.GetString(1028062167) + currentFileSize.ToString() + Resources2.GetString(1028062201) + fileInfo.Length.ToString())
                        End If
                        Log.Progress(imageFile, currentFileSize, currentFileSize)

                    Next

                Loop While previousDiskFailed
            Catch cancelEx As CancelledException
                ' Cancellation cleanup: the connection is closed, the session reopened, the job
                ' snapshot removed (errors ignored), and the same CancelledException rethrown.
                Logger.message(Resources2.GetString(1028061714))
                Try
                    esxi.CloseConnection(True)
                Catch
                End Try

                If UseSnapshot Then
                    Config.Current.Vim.OpenSession()
                    Try
                        Session.RefreshSnapshots()
                        Session.RemoveSnapshot(Resources2.GetString(1028057588) + changeTrackingString)
                        Logger.message(Resources2.GetString(1028061739))
                    Catch
                    End Try
                    Config.Current.Vim.CloseSession()
                End If
                Throw cancelEx
            Catch retryEx As RetryException
                ' Same cleanup as cancellation, then the RetryException is rethrown unchanged so
                ' the caller can start the backup again.
                Logger.message(Resources2.GetString(1028061789))
                Try
                    esxi.CloseConnection(True)
                Catch
                    Logger.message(Resources2.GetString(1028061812))
                End Try

                If UseSnapshot Then
                    Config.Current.Vim.OpenSession()
                    Try
                        Session.RefreshSnapshots()
                        Session.RemoveSnapshot(Resources2.GetString(1028057588) + changeTrackingString)
                        Logger.message(Resources2.GetString(1028061846))
                    Catch
                    End Try
                    Config.Current.Vim.CloseSession()
                End If
                Throw retryEx
            Catch ex As Exception
                ' This clause is listed after the cancel and retry clauses, so it catches only
                ' other failures. It cleans up the same way and wraps the message in
                ' BackupException code 23.
                Logger.error(Resources2.GetString(1028061880) + ex.Message)
                Try
                    esxi.CloseConnection(True)
                Catch
                    Logger.message(Resources2.GetString(1028061917))
                End Try

                If UseSnapshot Then
                    Config.Current.Vim.OpenSession()
                    Try
                        Session.RefreshSnapshots()
                        Session.RemoveSnapshot(Resources2.GetString(1028057588) + changeTrackingString)
                        Logger.message(Resources2.GetString(1028061951))
                    Catch
                    End Try
                    Config.Current.Vim.CloseSession()
                End If
                Throw New BackupException(23, ex.Message, True)
            End Try

            Try
                ' A close failure after a good run is only an alert; the set is still finished.
                esxi.CloseConnection(True)
            Catch ex As Exception
                Logger.alert(Resources2.GetString(1028061473) + ex.Message)
            End Try
        Else
            ' File-copy path: the session is closed before the copy. It is reopened only to remove
            ' the snapshot if the copy fails.
            Config.Current.Vim.CloseSession()
            If IsFullBackup Then
                configuration.bckType = Global.Virtualization.ESXi.BackupIniConfiguration.BackupType.typeFull
            Else
                configuration.bckType = Global.Virtualization.ESXi.BackupIniConfiguration.BackupType.typeIncremental
            End If
            Try
                Logger.message(Resources2.GetString(1028061516))
                ' On failure, the job snapshot is removed while UseSnapshot is set, then a second
                ' removal is tried regardless of the flag. Each attempt ignores its own errors,
                ' and the bare Throw rethrows the original exception with its stack trace.
                FileTransfer.TransferFiles(volumePath, destination, vmFolder, IsFullBackup, True)
            Catch ex As Exception
                Logger.error(Resources2.GetString(1028061530) + ex.Message)
                If UseSnapshot Then
                    Try
                        Config.Current.Vim.OpenSession()
                    Catch
                    End Try
                    Try
                        Session.RefreshSnapshots()
                        Session.RemoveSnapshot(Resources2.GetString(1028057588) + changeTrackingString)
                    Catch
                    End Try
                End If
                Try
                    Session.RefreshSnapshots()
                    Session.RemoveSnapshot(Resources2.GetString(1028057588) + changeTrackingString)
                    Logger.message(Resources2.GetString(1028061566))
                Catch
                End Try
                Throw
            End Try
            ' Each copied volume file is listed in the manifest with the VM folder.
            For Each volume As String In volumePath
                manifest.AddEntry(volume, vmFolder)
            Next
        End If

        ' Both paths meet here. The session is closed and reopened before the final snapshot
        ' removal and the manifest record, which needs the service content.
        Try
            Config.Current.Vim.CloseSession()
        Catch ex As Exception
            Logger.alert(Resources2.GetString(1028061600) + ex.Message)
        End Try

        Try
            Config.Current.Vim.OpenSession()
        Catch ex As Exception
            Logger.alert(Resources2.GetString(1028061656) + ex.Message)
            ' The retry budget equals the number of SecurityProtocolType values. Once TLS 1.0 to
            ' 1.2 are enabled, the open is retried with no wait, and the cancel flag is checked
            ' each round. When the budget reaches zero, the error is logged and the run goes on
            ' with the session closed.
            Dim protocolCount As Integer = [Enum].GetValues(GetType(SecurityProtocolType)).Length
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            Dim retry As Boolean = True
            While retry
                If AppState.Cancelled Then
                    Throw New CancelledException()
                End If
                Try
                    Config.Current.Vim.OpenSession()
                    retry = False
                Catch openEx As Exception
                    protocolCount -= 1
                    If protocolCount < 1 Then
                        Logger.error(Resources2.GetString(1028061202) + openEx.Message)
                        retry = False
                    Else
                        Logger.alert(Resources2.GetString(1028061265) + ServicePointManager.SecurityProtocol.ToString())
                    End If
                End Try
            End While
        End Try

        If UseSnapshot Then
            ' Removal is tried up to 10 times about a second apart, reopening the session each
            ' time; a failed reopen is ignored. After the last failure the run goes on.
            Dim attempts As Integer = 10
            While attempts > 0
                Try
                    Session.RefreshSnapshots()
                    Session.RemoveSnapshot(Resources2.GetString(1028057588) + changeTrackingString)
                    attempts = 0
                Catch
                    attempts -= 1
                    Try
                        Config.Current.Vim.OpenSession()
                    Catch
                    End Try
                    Threading.Thread.Sleep(1000)
                End Try
            End While
            Logger.message(Resources2.GetString(1028061325))
        End If

        ' Records the API full name, the VM name and the full flag; this reads the session
        ' reopened above.
        manifest.AddRecord(Config.Current.Vim.GetServiceContent().about.fullName, Session.GetName(Nothing), IsFullBackup)
        ' The save is tried up to 30 times a second apart. The alert after the first failure
        ' reports 29 remaining. The file name joins destination, vmName and the suffix resource
        ' that DeleteOldBackups looks for.
        Dim saveAttempts As Integer = 30
        Dim saved As Boolean = False
        While saveAttempts > 0
            Try
                manifest.SaveXml(destination + Resources2.GetString(1028061367) + vmName + Resources2.GetString(1028057512))
                saved = True
                saveAttempts = 0
            Catch ex As Exception
                saveAttempts -= 1
                Threading.Thread.Sleep(1000)
                Logger.alert(Resources2.GetString(1028061389) + ex.Message + Resources2.GetString(1028061409) + saveAttempts.ToString())
            End Try
        End While
        ' Old sets are pruned only once the manifest is saved. Without it, pruning would take the
        ' set just written for a failed one and delete it.
        If saved Then DeleteOldBackups()
        ' Reached even when the manifest could not be saved, so the end status is set in that case
        ' too.
        endTime = DateTime.Now
        status = Resources2.GetString(1028061433)
    End Sub

    ''' <summary>
    ''' Returns True only when the number of regex matches equals the string length; a 4-character
    ''' value needs exactly 4 matches. RunBackup calls it only to choose the error message when a
    ''' disk fails. Regex.Matches throws on a Nothing value.
    ''' </summary>
    Public Function IsValidName(ByVal value As String) As Boolean
        Dim matches As MatchCollection
        Dim pattern As New Regex(Resources2.GetString(1028060942))
        matches = pattern.Matches(value)
        If matches.Count.Equals(value.Length) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs one changed-area query. If the error message contains the resource marker, the session
    ''' is closed (errors ignored), reopened, and the query repeated once. A second failure, or any
    ''' other error, reaches the caller, whose catch changes the backup mode.
    ''' </summary>
    Public Function QueryChangedAreas(ByVal vm As ManagedObjectReference, ByVal snapshot As ManagedObjectReference, ByVal deviceKey As Integer, ByVal startOffset As Long, ByVal changeId As String) As DiskChangeInfo
        Dim result As DiskChangeInfo
        Try
            result = Config.Current.Vim.GetService().QueryChangedDiskAreas(vm, snapshot, deviceKey, startOffset, changeId)
        Catch ex As Exception
            If ex.Message.Contains(Resources2.GetString(1028060971)) Then
                Logger.message(Resources2.GetString(1028061008))
                Try
                    Config.Current.Vim.CloseSession()
                Catch
                End Try
                Config.Current.Vim.OpenSession()
                result = Config.Current.Vim.GetService().QueryChangedDiskAreas(vm, snapshot, deviceKey, startOffset, changeId)
            Else
                ' Throw ex rethrows the same exception object, but its stack trace restarts here.
                Throw ex
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Counts occurrences of ch by scanning every character, so "a-b-c" gives 2 for '-'. RunBackup
    ''' uses the count to pick how a snapshot ID is normalized.
    ''' </summary>
    Public Function CountChar(ByVal value As String, ByVal ch As Char) As Integer
        Dim count As Integer = 0
        For Each c As Char In value
            If c = ch Then
                count += 1
            End If
        Next
        Return count
    End Function

End Class
