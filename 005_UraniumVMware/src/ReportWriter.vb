' Reads virtual machine, datastore and vCenter data through Config.Current.Vim and
' Config.Current.Session, and writes it out as records via CsvWriter.UpsertDataRecord. Each record
' field is built by joining values with CRLF, and each value is first passed through CleanField.
' WriteInventoryReport uses the private helpers to find the datacenter, the guest classification,
' the snapshot state and a per-disk flag. WriteHostReport writes one datastore record per VM, and
' WriteVersionInfo writes one record with the vCenter version and build.
Imports VimApi_60
Imports CommonLogic.Objects

Partial Public NotInheritable Class ReportWriter

    ''' <summary>
    ''' Replaces CRLF before the lone CR and LF so that one line break becomes one space, not two:
    ''' "a" CRLF "b" gives "a b", not "a  b". Double quotes are doubled, in CSV style, so that say
    ''' "hi" becomes say ""hi"".
    ''' </summary>
    Private Function CleanField ( _
    ByVal fieldToClean As String) _
    As String

        Dim cleanedfield As String = fieldToClean
        cleanedfield = cleanedfield.Replace(Chr(13) & Chr(10), " ")
        cleanedfield = cleanedfield.Replace(Chr(10), " ")
        cleanedfield = cleanedfield.Replace(Chr(13), " ")
        cleanedfield = cleanedfield.Replace("""", """""")

        Return CStr(cleanedfield)
    End Function

    Public Function GetDatacenterReference(ByVal vmMoRef As ManagedObjectReference) As ManagedObjectReference

        Dim parentMoRef As ManagedObjectReference = Config.Current.Vim.GetManagedObjectProperty(vmMoRef, "parent")

        ' The VM's direct parent, a folder, is never tested; the first check is on the
        ' grandparent, and the walk returns the first Datacenter above it.
        Do
            parentMoRef = Config.Current.Vim.GetManagedObjectProperty(parentMoRef, "parent")

        Loop Until parentMoRef.type.Equals("Datacenter")

        ' WriteInventoryReport uses this reference's name and Value as the first field of its
        ' records.
        Return parentMoRef

    End Function

    ''' <summary>
    ''' Maps three guest.guestId strings to PowerState members, and any other id falls through to
    ''' InvalidState. If anything in the Try throws, VirtualMachineX86 is returned instead. For
    ''' example, when the property comes back as Nothing, ToString throws and the result is
    ''' VirtualMachineX86.
    ''' </summary>
    Private Function resolveGuest(ByVal vmdmoref As ManagedObjectReference) As PowerState

        Try
            Dim guestID As String
            guestID = Config.Current.Vim.GetManagedObjectProperty(vmdmoref, "guest.guestId").ToString()

            If guestID = "windows7Server64Guest" Then
                Return PowerState.VirtualMachineServerX64
            ElseIf guestID = "windows7_64Guest" Then
                Return PowerState.VirtualMachineX64
            ElseIf guestID = "windows7Guest" Then
                Return PowerState.VirtualMachineX86
            End If

        Catch Ex As Exception
            Return PowerState.VirtualMachineX86

        End Try

        Return PowerState.InvalidState

    End Function

    ''' <summary>
    ''' Collects the root snapshot and then follows only the first child at each level, so sibling
    ''' branches are not added. The collected count matters only as zero or more than zero, and it
    ''' is combined with runtime.powerState. A suspended VM with one snapshot returns HasSnapshots,
    ''' and one with none returns Suspended. Any power state other than the three tested returns
    ''' Invalid.
    ''' </summary>
    Private Function resolveSnapshots(ByVal vmMORef As ManagedObjectReference) As SnapshotState

        Dim vmSnapshots As New SnapshotCollector
        Dim vmSnapshotInfo As VirtualMachineSnapshotInfo = CType(Config.Current.Vim.GetManagedObjectProperty(vmMORef, "snapshot"), VirtualMachineSnapshotInfo)

        If Not (vmSnapshotInfo Is Nothing) Then
            vmSnapshots.AddSnapshot(vmSnapshotInfo.rootSnapshotList(0))
            Dim snapshotTree As VirtualMachineSnapshotTree() = vmSnapshotInfo.rootSnapshotList(0).childSnapshotList

            ' The walk stops when a snapshot has no child list.
            Do Until snapshotTree Is Nothing
                vmSnapshots.AddSnapshot(snapshotTree(0))
                snapshotTree = snapshotTree(0).childSnapshotList
            Loop
        End If

        'Return the status of the snapshots added
        Dim vmPowerState As String = Config.Current.Vim.GetManagedObjectProperty(vmMORef, "runtime.powerState").ToString()
        If vmPowerState = "poweredOff" Then
            If vmSnapshots.Count > 0 Then
                Return SnapshotState.OfflineSnaphots

            Else
                Return SnapshotState.NoSnapshots
            End If
        ElseIf vmPowerState = "poweredOn" Then
            If vmSnapshots.Count > 0 Then
                Return SnapshotState.HasOnlyOnlineSnaphots

            Else
                Return SnapshotState.OnlineNoSnapshots
            End If
        ElseIf vmPowerState = "suspended" Then
            If vmSnapshots.Count > 0 Then
                Return SnapshotState.HasSnapshots

            Else
                Return SnapshotState.Suspended
            End If
        Else
            Return SnapshotState.Invalid
        End If

    End Function

    ''' <summary>
    ''' Returns a 0/1 flag, not a size: 0 when the backing file name contains "-flat", otherwise 1.
    ''' Backing is late-bound as Object, so fileName is resolved at run time.
    ''' </summary>
    Private Function GetSize(ByVal VirtualDisk As VirtualDisk) As Integer

        Dim VdiskBacking As Object = VirtualDisk.backing
        If VdiskBacking.fileName.Contains("-flat") Then
            Return 0
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Each entry from GetallReference is indexed, with (0) a managed object reference and (1) a
    ''' value used as the first line of the settings key. Entries with no config, or whose
    ''' config.template equals 0, are skipped.
    ''' </summary>
    Public Sub WriteInventoryReport()

        Dim vmDidList As New ArrayList
        Dim hddidList As New ArrayList

        Log.WriteLog("Reading virtual machine list")

        vmDidList = Config.Current.Vim.GetallReference(Nothing, "VirtualMachine")
        Dim vmTemplateMoref As ManagedObjectReference
        For Each vmDevice As Object In vmDidList
            Dim vmDevicedList As Object = Config.Current.Vim.GetManagedObjectProperty(vmDevice(0), "config")
            If vmDevicedList Is Nothing Then
                Continue For
            End If
            If vmDevicedList.template = 0 Then
                Continue For
            End If
            vmTemplateMoref = GetDatacenterReference(vmDevicedList(0))
            Dim ConfigfileSB As String = String.Empty
            ' Each pass upserts one record keyed "VMList" plus the cleaned config path. Its first
            ' field is the datacenter name and Value, and its third field holds the disk lines.
            For Each moRef As ManagedObjectReference In vmDevicedList
                Dim configFile As String = CStr(Config.Current.Vim.GetManagedObjectProperty(moRef, "config.files.vmPathName"))
                If IsNothing(configFile) Then
                    Continue For
                End If
                ' Each entry adds two lines: the config path and the text of its snapshot state.
                ConfigfileSB += CleanField(configFile) + Chr(13) + Chr(10)
                ConfigfileSB += CleanField(CStr(resolveSnapshots(moRef))) + Chr(13) + Chr(10)
                Dim diskstextsb As String = String.Empty

                For Each VMVirtualDevice As VirtualDevice In Config.Current.Vim.GetManagedObjectProperty(moRef, "config.hardware.device")
                    If TypeOf VMVirtualDevice Is VirtualDisk Then
                        Dim VMVirtualDeviceBacking As Object = VMVirtualDevice.backing
                        ' Follows the backing's parent chain to its top, so the file name written
                        ' is that of the last ancestor. Each disk adds three lines: the file name,
                        ' the GetSize flag and the VM name.
                        Do While Not VMVirtualDeviceBacking.parent Is Nothing
                            VMVirtualDeviceBacking = VMVirtualDeviceBacking.parent
                        Loop

                        diskstextsb += CleanField(VMVirtualDeviceBacking.fileName) + Chr(13) + Chr(10) + CStr(GetSize(CType(VMVirtualDevice, VirtualDisk))) & Chr(13) & Chr(10) & CleanField(CStr(Config.Current.Vim.GetManagedObjectProperty(moRef, "summary.config.name"))) & Chr(13) & Chr(10)
                    End If
                Next

                Dim customtext As String = CleanField(Config.Current.Vim.GetManagedObjectProperty(vmTemplateMoref, "name").ToString()) + Chr(13) + Chr(10) + CleanField(vmTemplateMoref.Value)
                Dim PrimaryKey As String = "VMList" + CleanField(configFile)
                ' Trim("|"c) strips only leading and trailing pipe characters, and the CRLF
                ' separators stay.
                CsvWriter.UpsertDataRecord(customtext, PrimaryKey, diskstextsb.Trim("|"c))

            Next

            Dim folderText As String = CleanField(Config.Current.Vim.GetManagedObjectProperty(vmTemplateMoref, "name").ToString()) + Chr(13) + Chr(10) + CleanField(vmTemplateMoref.Value)
            Dim Settingsstring As String = CleanField(CStr(vmDevice(1))) + Chr(13) + Chr(10) + CleanField(CStr(vmDevice(0).Value)) + Chr(13) + Chr(10) + CleanField(CStr(resolveGuest(vmDevice(0))))
            ' After the inner loop, a per-entry record is written with the datacenter text, a
            ' settings key (value, reference Value and guest classification) and the accumulated
            ' config and snapshot lines.
            CsvWriter.UpsertDataRecord(folderText, Settingsstring, ConfigfileSB.Trim("|"c))
        Next

        ' Any failure while reading or printing host info is swallowed, so the records already
        ' written stand and the method returns normally.
        Try
            Dim serviceInstance As HostInfo = Config.Current.Session.CurrentHostInfo()

            'Send serviceInstance content data properties to the console
            Console.WriteLine("vCenter host: " + serviceInstance.ToCypherString())
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For each VM, builds a field listing its datastores and keys the record on the same
    ''' three-line settings string as WriteInventoryReport.
    ''' </summary>
    Public Sub WriteHostReport()
        Dim datacenterString As String
        Dim vmDidList As New ArrayList
        Dim hostList As New ArrayList
        Dim datastoreList As New ArrayList
        Dim datacenterlist() As ManagedObjectReference = Nothing

        Log.WriteLog("Reading host and datastore list")
        vmDidList = Config.Current.Vim.GetallReference(Nothing, "VirtualMachine")

        For Each vmDevice As Object In vmDidList
            datacenterString = String.Empty
            datacenterlist = Config.Current.Vim.GetManagedObjectProperty(vmDevice(0), "datastore")

            For Each dataMoref As ManagedObjectReference In datacenterlist
                ' Each datastore adds two lines: its summary name, then its Value and capacity
                ' joined by a colon, such as "datastore-12:1073741824".
                datacenterString = datacenterString + CleanField(CStr(Config.Current.Vim.GetManagedObjectProperty(dataMoref, "summary.name"))) + Chr(13) + Chr(10) + CleanField(dataMoref.Value) + ":" + CleanField(CStr(Config.Current.Vim.GetManagedObjectProperty(dataMoref, "summary.capacity"))) + Chr(13) + Chr(10)
            Next
            ' Climbs exactly three parent levels from the VM with no type check, and that
            ' ancestor's name and Value form the record's first field.
            Dim hostMoref As ManagedObjectReference = Config.Current.Vim.GetManagedObjectProperty(vmDevice(0), "parent")
            hostMoref = Config.Current.Vim.GetManagedObjectProperty(hostMoref, "parent")
            hostMoref = Config.Current.Vim.GetManagedObjectProperty(hostMoref, "parent")
            Dim custom1Text As String = CleanField(CStr(Config.Current.Vim.GetManagedObjectProperty(hostMoref, "name"))).ToString() + Chr(13) + Chr(10) + CleanField(hostMoref.Value)
            Dim SettingString As String = CleanField(CStr(vmDevice(1))) + Chr(13) + Chr(10) + CleanField(CStr(vmDevice(0).Value)) + Chr(13) + Chr(10) + CleanField(CStr(resolveGuest(vmDevice(0))))
            CsvWriter.UpsertDataRecord(custom1Text, SettingString, datacenterString.Trim("|"c))
        Next

    End Sub

    ''' <summary>
    ''' Writes one record: the label "vCenter", then the version and build from the session's about
    ''' data, each passed through CleanField.
    ''' </summary>
    Public Sub WriteVersionInfo()
        CsvWriter.UpsertDataRecord(CleanField("vCenter"), CleanField(Config.Current.Session.CurrentvCenterHost().about.version), CleanField(Config.Current.Session.CurrentvCenterHost().about.build))
    End Sub

End Class
