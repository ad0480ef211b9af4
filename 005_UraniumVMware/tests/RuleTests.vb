Imports System.IO
Imports UraniumVMware
Imports Xunit

''' <summary>
''' Each test gets a new instance and with it its own folder, so chain files never carry over
''' between tests.
''' </summary>
Public Class BackupStateTests
    Implements IDisposable

    ''' <summary>
    ''' Guid format "N" gives 32 hex digits without dashes. Evaluate creates the folder on its first
    ''' write.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "state-" & Guid.NewGuid().ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The folder is deleted only when a test created it.
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Each call builds a new BackupState on the same folder, so only "web01.chain" carries the
    ''' chain between calls. The state is returned ByRef so a test can read its Disks and ToDelete
    ''' afterwards.
    ''' </summary>
    Private Function Evaluate(ByVal destination As String, ByVal changeId As String, ByRef state As BackupState) As Boolean
        state = New BackupState With {.KeepCount = 1, .BaseFolder = folder, .Destination = destination, .ToDelete = New List(Of String),
                                      .VmName = "web01", .Disks = {New ThinDiskInfo("[ds] web01/web01.vmdk", 2000, "", changeId, "web01")}}
        Return state.Evaluate()
    End Function

    <Fact>
    Public Sub NewChainWhenThereIsNoneAndWhenTheLevelIsReachedWithTheOldSetsToDelete()
        Dim state As BackupState = Nothing

        ' There is no chain file, so zero sets means a full set. The file then holds "set|set1"
        ' and the disk's line with c1.
        Assert.True(Evaluate("set1", "c1", state))
        Assert.True(state.IsFull)
        ' One recorded set is not more than KeepCount 1, so set2 continues the chain and nothing
        ' is queued for deletion.
        Assert.False(Evaluate("set2", "c2", state))
        Assert.False(state.IsFull)
        Assert.Empty(state.ToDelete)
        ' Two recorded sets are more than KeepCount 1, so set3 starts a new chain and set1 and
        ' set2 go to ToDelete in file order.
        Assert.True(Evaluate("set3", "c3", state))
        Assert.Equal({"set1", "set2"}, state.ToDelete)
    End Sub

    <Fact>
    Public Sub EachDiskGetsTheChangeIdRecordedByThePreviousRunOfItsChain()
        Dim state As BackupState = Nothing
        Evaluate("set1", "c1", state)
        ' Nothing is recorded yet for the disk's hash, so oldChangeId keeps the value the disk was
        ' built with.
        Assert.Equal("*", state.Disks(0).oldChangeId)

        Evaluate("set2", "c2", state)

        ' The second run reads c1 from the chain into oldChangeId and records c2 for the next run.
        Assert.Equal("c1", state.Disks(0).oldChangeId)
        Assert.Equal("c2", state.Disks(0).changeId)
    End Sub
End Class

Public Class ManifestStoreTests
    Implements IDisposable

    ''' <summary>
    ''' GetTempFileName creates an empty file, which each test overwrites through SaveXml or
    ''' WriteAllText.
    ''' </summary>
    Private ReadOnly file As String = Path.GetTempFileName()

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' A datastore-style path written with the separators the store looks for, ending in folder\name.
    ''' </summary>
    Private Shared Function EntryPath(ByVal name As String) As String
        ' The path is the digits of id 1028059294, "datastore1", the digits of id 1028060305, then
        ' "web01\" and the name.
        Return Resources2.GetString(1028059294) & "datastore1" & Resources2.GetString(1028060305) & "web01\" & name
    End Function

    Private Function SavedAndLoaded(ByVal names As String()) As ManifestStore
        Dim store As New ManifestStore("web01")
        ' The True passed here is saved as the text "True", which the flag test below replaces.
        store.AddRecord("vCenter 6.0", "web01", True)
        For Each name As String In names
            store.AddEntry(EntryPath(name), "[datastore1] web01")
        Next
        store.SaveXml(file)
        Dim loaded As New ManifestStore()
        loaded.LoadXml(file)
        Return loaded
    End Function

    <Fact>
    Public Sub RecordAndEntriesAreSavedAndLoadedAgain()
        Dim loaded As ManifestStore = SavedAndLoaded({"web01.vmx", "web01.vmdk"})

        Assert.Equal("vCenter 6.0", loaded.GetPrimaryValue())
        Assert.Equal("web01", loaded.GetSecondaryValue())
        Assert.Equal("web01", loaded.GetListTableName())
        Assert.InRange(loaded.GetSavedTicks(), DateTime.Now.AddMinutes(-1).Ticks, DateTime.Now.Ticks)
        ' Without a base path, each FullPath is the bare name, in the order the entries were
        ' added.
        Assert.Equal({"web01.vmx", "web01.vmdk"}, loaded.BuildFileList(String.Empty).Files.Select(Function(f) f.FullPath))
    End Sub

    <Fact>
    Public Sub BuildFileListLeavesOutExcludedNamesPrefixesTheBasePathAndTakesTheBaseFolderFromTheHash()
        Dim marker As String = "web01" & Resources2.GetString(1028059205)
        ' Of the four names, only "web01.vmx" and the marker are expected back. The other two are
        ' built from the digits of ids that the asserts treat as excluded endings.
        Dim loaded As ManifestStore = SavedAndLoaded({"web01.vmx", "web01" & Resources2.GetString(1028059214), "disk" & Resources2.GetString(1028062375), marker})

        Dim catalog As FileCatalog = loaded.BuildFileList("base")

        ' Each kept name is prefixed with "base" and the digits of id 1028057776.
        Assert.Equal({"base" & Resources2.GetString(1028057776) & "web01.vmx", "base" & Resources2.GetString(1028057776) & marker}, catalog.Files.Select(Function(f) f.FullPath))
        ' BaseFolder is the lower-case MD5 of an entry's path with the file name removed and the
        ' trailing backslash trimmed.
        Assert.Equal(CommonLogic.Components.HashHelper.EncryptMD5standardPelnorix(EntryPath(String.Empty).TrimEnd("\"c), False), catalog.BaseFolder)
    End Sub

    <Fact>
    Public Sub FindFirstPathGivesTheFirstNameWithTheSuffixOrNothing()
        Dim suffix As String = Resources2.GetString(1028060685)

        Assert.Equal("a" & suffix, SavedAndLoaded({"web01.vmx", "a" & suffix, "b" & suffix}).FindFirstPath())
        ' No match gives String.Empty, not Nothing.
        Assert.Equal(String.Empty, SavedAndLoaded({"web01.vmx"}).FindFirstPath())
    End Sub

    <Fact>
    Public Sub IsFlaggedComparesTheFlagCellWithTheMarkerAndATwoColumnHeaderIsNotFlagged()
        SavedAndLoaded({})
        ' Replacing ">True<" rewrites the flag cell saved by AddRecord with the digits of id
        ' 1028059184.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(">True<", ">" & Resources2.GetString(1028059184) & "<"))
        Dim flagged As New ManifestStore()
        flagged.LoadXml(file)
        Dim twoColumns As New ManifestStore()
        ' This file has a header of only two cells, which IsFlagged must treat as not flagged.
        IO.File.WriteAllText(file, "<m><h><a>1</a><b>2</b></h><l><n>x</n></l></m>")
        twoColumns.LoadXml(file)

        Assert.True(flagged.IsFlagged())
        Assert.False(SavedAndLoaded({}).IsFlagged())
        Assert.False(twoColumns.IsFlagged())
    End Sub

    <Fact>
    Public Sub SavedTicksAreZeroWhenTheCellIsNotANumber()
        Dim ticks As String = SavedAndLoaded({}).GetSavedTicks().ToString()
        ' The saved ticks are found by their decimal text and replaced with text that does not
        ' parse.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(ticks, "not ticks"))
        Dim loaded As New ManifestStore()
        loaded.LoadXml(file)

        Assert.Equal(0, loaded.GetSavedTicks())
    End Sub
End Class

Public Class ThinDiskInfoTests
    <Fact>
    Public Sub HashIsTheMd5OfThePathWithTheDiskNameInPlaceOfTheFileName()
        ' The named argument sets only the disk name, and the rest keep their defaults.
        Dim disk As New ThinDiskInfo("ds\vm\a.vmdk", 2000, _diskName:="b")

        Assert.Equal("a.vmdk", disk.fileName)
        ' The hash is taken of the path with the file name swapped for the disk name plus the old
        ' extension: "ds\vm\a.vmdk" with "b" gives "ds\vm\b.vmdk".
        Assert.Equal(CommonLogic.Components.HashHelper.EncryptMD5standardPelnorix("ds\vm\b.vmdk", False), disk.hash)
        ' MD5 gives 16 bytes, which is 32 hex digits.
        Assert.Equal(32, disk.hash.Length)
    End Sub

    <Fact>
    Public Sub EqualityAndHashCodeCoverTheChangeFieldsButNotUnitControllerOrUuid()
        Dim first As New ThinDiskInfo("ds\vm\a.vmdk", 2000, "c", "52 1", "a", "0", 1000, "u1")
        ' This disk differs from the first only in unit number, controller key and uuid.
        Dim same As New ThinDiskInfo("ds\vm\a.vmdk", 2000, "c", "52 1", "a", "1", 1001, "u2")
        Dim changed As New ThinDiskInfo("ds\vm\a.vmdk", 2000, "c", "52 2", "a", "0", 1000, "u1")
        Dim reordered As New ThinDiskInfo("ds\vm\a.vmdk", 2000, "c", "25 1", "a", "0", 1000, "u1")

        Assert.True(first.Equals(same))
        Assert.Equal(first.GetHashCode(), same.GetHashCode())
        Assert.False(first.Equals(changed))
        Assert.NotEqual(first.GetHashCode(), changed.GetHashCode())
        ' The change ids "52 1" and "25 1" differ, yet the hash codes are equal, so equal hash
        ' codes do not imply equal disks.
        Assert.Equal(first.GetHashCode(), reordered.GetHashCode())
    End Sub

    <Fact>
    Public Sub IsSameUnitIsFalseForAnotherControllerWithoutReadingTheDefaultUnitNumber()
        ' The configuration is unit 0 on controller 1000, for device key 2000.
        Dim configuration As New Global.Virtualization.ESXi.BackupConfiguration With {.controllerKey = 1000, .unitNumber = 0, .deviceKey = 2000}

        ' A disk built without unit or controller does not match controller 1000.
        Assert.False(ThinDiskInfo.IsSameUnit(New ThinDiskInfo("ds\vm\a.vmdk", 2000), configuration))
        Assert.True(ThinDiskInfo.IsSameUnit(New ThinDiskInfo("ds\vm\a.vmdk", 2000, _unitNumber:="0", _controllerKey:=1000), configuration))
    End Sub
End Class

Public Class FileTransferTests
    Implements IDisposable

    Private ReadOnly standIn As New StandIn()
    Private ReadOnly target As String

    Public Sub New()
        target = Path.Combine(standIn.Folder, "target")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        standIn.Dispose()
    End Sub

    <Fact>
    Public Sub CopiesEachFileAndOverwritesWhenAsked()
        ' The arguments after the VM folder are overwrite and synchronous. This first copy runs
        ' without overwrite.
        FileTransfer.TransferFiles({"[datastore1] web01/web01.vmx"}, target, "[datastore1] web01", False, False)
        File.WriteAllText(standIn.DiskFile("web01.nvram"), "new nvram")
        FileTransfer.TransferFiles({"[datastore1] web01/web01.nvram"}, target, "[datastore1] web01", True, False)
        ' Copying twice with overwrite still leaves a single copy, holding the new nvram text.
        FileTransfer.TransferFiles({"[datastore1] web01/web01.nvram"}, target, "[datastore1] web01", True, False)

        Assert.Equal(File.ReadAllText(standIn.DiskFile("web01.vmx")), File.ReadAllText(standIn.CopiesOf("web01.vmx").Single()))
        Assert.Equal("new nvram", File.ReadAllText(standIn.CopiesOf("web01.nvram").Single()))
    End Sub

    <Theory>
    <InlineData(False, 6)>
    <InlineData(True, 7)>
    Public Sub AFailedOverwriteCopyFailsAtOnceWithTheCodeOfItsMode(ByVal synchronous As Boolean, ByVal code As Integer)
        Dim watch As Stopwatch = Stopwatch.StartNew()

        ' A missing source makes the copy fail, which is reported as BackupException with the code
        ' of the mode: 6 asynchronous, 7 synchronous.
        Dim failure As BackupException = Assert.Throws(Of BackupException)(Sub() FileTransfer.TransferFiles({"[datastore1] web01/missing.vmx"}, target, "[datastore1] web01", True, synchronous))

        Assert.Equal(code, failure.Code)
        ' The failure must come within 4 seconds, so no waiting or retrying happens before it is
        ' reported.
        Assert.InRange(watch.ElapsedMilliseconds, 0, 4000)
    End Sub

    <Fact>
    Public Sub CancelPassesThroughUnwrapped()
        AppState.Cancelled = True

        ' The cancel reaches the caller as CancelledException, not wrapped in BackupException.
        Assert.Throws(Of CancelledException)(Sub() FileTransfer.TransferFiles({"[datastore1] web01/web01.vmx"}, target, "[datastore1] web01", False, False))
    End Sub
End Class

Public Class SignalFileWatcherTests
    <Fact>
    Public Sub TheSignalFileSetsCancelledAndIsRemoved()
        Dim signal As String = AppDomain.CurrentDomain.BaseDirectory & Resources2.GetString(1028058043)
        File.WriteAllText(signal, String.Empty)
        AppState.Cancelled = False
        SignalFileWatcher.StopRequested = False
        Try
            ' WaitForSignalFile returns once it has found the file, set Cancelled and deleted the
            ' file.
            SignalFileWatcher.WaitForSignalFile()

            Assert.True(AppState.Cancelled)
            Assert.False(File.Exists(signal))
        Finally
            ' Cancelled is shared, so it is reset for the tests that run after this one.
            AppState.Cancelled = False
        End Try
    End Sub
End Class
