Imports System.IO
Imports VimApi_60
Imports Xunit

''' <summary>
''' Each job from RunBackup on the stand-ins, up to where it ends. The program's strings are the ids'
''' digits, so every run stops at a step that uses one as structure (see the README).
''' </summary>
Public Class BackupJobTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own fixture,
    ''' which Dispose releases.
    ''' </summary>
    Private ReadOnly standIn As New StandIn()
    ''' <summary>
    ''' Resources2.GetString returns the id's digits, so the prefix is the text "1028057588".
    ''' </summary>
    Private ReadOnly snapshotPrefix As String = Resources2.GetString(1028057588)

    Public Sub Dispose() Implements IDisposable.Dispose
        standIn.Dispose()
    End Sub

    Private Function NewJob() As BackupJob
        ' The job covers VM "web01", writes into standIn.Backups, uses no folder filter and keeps
        ' 1.
        Return New BackupJob("web01", standIn.Backups, New List(Of String), 1)
    End Function

    <Fact>
    Public Sub ChangeTrackingBackupSwitchesTrackingOnRemovesEarlierRunSnapshotsAndCopiesTheVmFiles()
        Dim service As VimService = Config.Current.Vim.GetService()
        ' This snapshot carries the prefix, as a run's own snapshots do. The later asserts check
        ' that it is gone and that exactly one prefixed snapshot, the new one, remains.
        Config.Current.VimHelper.WaitForTask(service.CreateSnapshot_Task(standIn.Vm(), snapshotPrefix & "0badf00d", "left by an earlier run", False, False))
        Dim job As BackupJob = NewJob()
        job.ChangeTracking = True

        ' Run gives back the exception that ended the job instead of throwing it.
        Dim ended As Exception = standIn.Run(job)

        Assert.True(CBool(standIn.GetProperty("config.changeTrackingEnabled")))
        Dim snapshots As VirtualMachineSnapshotTree() = CType(standIn.GetProperty("snapshot"), VirtualMachineSnapshotInfo).rootSnapshotList
        ' Single throws unless exactly one root snapshot is left.
        Assert.StartsWith(snapshotPrefix, snapshots.Single().name)
        Assert.DoesNotContain("0badf00d", snapshots.Single().name)
        Assert.Equal(File.ReadAllText(standIn.DiskFile("web01.vmx")), File.ReadAllText(standIn.CopiesOf("web01.vmx").Single()))
        ' It ends reading the devices of its new snapshot, whose property path is hidden.
        Assert.Contains("InvalidProperty", Assert.IsType(Of ArgumentException)(ended).Message)
    End Sub

    <Fact>
    Public Sub FileCopyBackupCopiesTheVmFilesWithoutChangeTracking()
        Dim job As BackupJob = NewJob()
        job.IsFullBackup = True

        Dim ended As Exception = standIn.Run(job)

        Assert.False(CBool(standIn.GetProperty("config.changeTrackingEnabled")))
        Assert.Equal(File.ReadAllText(standIn.DiskFile("web01.nvram")), File.ReadAllText(standIn.CopiesOf("web01.nvram").Single()))
        Assert.Equal(File.ReadAllText(standIn.DiskFile("web01_1.vmdk")), File.ReadAllText(standIn.CopiesOf("web01_1.vmdk").Single()))
        ' A file-copy backup leaves no snapshot on the VM.
        Assert.Null(standIn.GetProperty("snapshot"))
        Dim manifest As New ManifestStore()
        ' The manifest is the one file in Folder whose name ends in the digits of id 1028057512.
        manifest.LoadXml(Directory.GetFiles(standIn.Folder, "*" & Resources2.GetString(1028057512)).Single())
        Assert.Equal(4, manifest.BuildFileList(String.Empty).Files.Count)
        ' It ends pruning old sets below the VM's folder, whose name is joined with a hidden separator.
        Assert.IsType(Of DirectoryNotFoundException)(ended)
    End Sub

    <Fact>
    Public Sub IncrementalRunContinuesTheChainWithTheChangedDisksNewChangeId()
        Dim chain As String = Path.Combine(standIn.Backups, "web01.chain")
        Dim first As BackupJob = NewJob()
        first.ChangeTracking = True
        first.IncrementalLevel = 2
        standIn.Run(first)
        Dim before As String() = File.ReadAllLines(chain)
        ' Appending data and moving the write time one minute ahead make web01.vmdk differ from
        ' what the first run saw.
        File.AppendAllText(standIn.DiskFile("web01.vmdk"), "changed block")
        File.SetLastWriteTimeUtc(standIn.DiskFile("web01.vmdk"), DateTime.UtcNow.AddMinutes(1))
        SignalFileWatcher.StopRequested = False
        Dim second As BackupJob = NewJob()
        second.ChangeTracking = True
        second.IncrementalLevel = 2

        standIn.Run(second)

        Dim after As String() = File.ReadAllLines(chain)
        Assert.Equal(1, before.Count(Function(l) l.StartsWith("set|")))
        Assert.Equal(2, after.Count(Function(l) l.StartsWith("set|")))
        ' Only the changed disk's line is new, because its new change id replaces the one the
        ' first run recorded.
        Assert.Equal(1, after.Except(before).Count(Function(l) l.StartsWith("disk|")))
    End Sub

    <Fact>
    Public Sub IncrementalLevelWithoutChangeTrackingRecordsTheDisksInTheChain()
        Dim job As BackupJob = NewJob()
        job.IncrementalLevel = 1

        standIn.Run(job)

        ' Two disk lines are expected, one for each of the VM's two disks, web01.vmdk and
        ' web01_1.vmdk.
        Assert.Equal(2, File.ReadAllLines(Path.Combine(standIn.Backups, "web01.chain")).Count(Function(l) l.StartsWith("disk|")))
    End Sub

    <Fact>
    Public Sub SignalFileCancelsTheRunBeforeAnyFileIsCopied()
        Dim signal As String = AppDomain.CurrentDomain.BaseDirectory & Resources2.GetString(1028058043)
        File.WriteAllText(signal, String.Empty)

        Dim ended As Exception = standIn.Run(NewJob())

        Assert.IsType(Of CancelledException)(ended)
        ' The run sets the shared cancel flag and deletes the signal file before anything is
        ' copied.
        Assert.True(AppState.Cancelled)
        Assert.False(File.Exists(signal))
        Assert.Empty(standIn.CopiesOf("web01.vmx"))
    End Sub

    <Fact>
    Public Sub IsValidNameNeedsOneMatchPerCharacter()
        Dim job As BackupJob = NewJob()

        Assert.True(job.IsValidName(String.Empty))
        Assert.False(job.IsValidName("web01"))
        ' The empty string passes, and Nothing throws ArgumentNullException instead of returning
        ' False.
        Assert.Throws(Of ArgumentNullException)(Function() job.IsValidName(Nothing))
    End Sub

    <Fact>
    Public Sub CountCharCountsExactMatches()
        Dim job As BackupJob = NewJob()

        Assert.Equal(2, job.CountChar("snapshot-12-3", "-"c))
        Assert.Equal(0, job.CountChar(String.Empty, "-"c))
        ' "snapshot-12-3" holds two '-' characters, and Nothing throws NullReferenceException.
        Assert.Throws(Of NullReferenceException)(Function() job.CountChar(Nothing, "-"c))
    End Sub

    <Fact>
    Public Sub GetBackupPathJoinsFolderVmAndStartTime()
        Dim separator As String = Resources2.GetString(1028057776)

        ' With no run, StartTime is Date.MinValue. A Nothing folder leaves only the leading
        ' separator before "web01".
        Assert.Equal(standIn.Backups & separator & "web01" & separator & Date.MinValue.ToString(Resources2.GetString(1028057784)), NewJob().GetBackupPath())
        Assert.Equal(separator & "web01" & separator & Date.MinValue.ToString(Resources2.GetString(1028057784)), New BackupJob("web01", Nothing, Nothing, 1).GetBackupPath())
    End Sub
End Class
