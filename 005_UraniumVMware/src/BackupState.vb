Imports UraniumVMware

''' <summary>
''' The incremental chain of one VM, kept in the file "VmName.chain" in BaseFolder: the folders of the
''' chain's sets and the change id recorded for each disk (by disk hash). A chain holds one full set
''' and then up to KeepCount incremental sets.
''' </summary>
Public Class BackupState
    Public KeepCount As Integer
    Public BaseFolder As String
    Public Destination As String
    Public StartTime As Date
    Public ToDelete As List(Of String)
    Public IsFull As Boolean
    Public Disks As ThinDiskInfo()
    Public VmName As String

    ''' <summary>
    ''' Adds this run's set (Destination) to the chain and returns True when it starts a new chain: when
    ''' there is none yet, or when the chain already holds KeepCount incremental sets. The sets of the
    ''' chain it replaces go to ToDelete. Otherwise each disk's oldChangeId gets the change id recorded
    ''' by the previous run. Each disk's current changeId is recorded for the next run.
    ''' </summary>
    Public Function Evaluate() As Boolean
        Dim stateFile As String = IO.Path.Combine(BaseFolder, VmName & ".chain")
        Dim sets As New List(Of String)
        Dim changeIds As New Dictionary(Of String, String)
        If IO.File.Exists(stateFile) Then
            For Each line As String In IO.File.ReadAllLines(stateFile)
                Dim parts As String() = line.Split("|"c)
                If parts(0) = "set" Then
                    sets.Add(parts(1))
                Else
                    changeIds(parts(1)) = parts(2)
                End If
            Next
        End If

        IsFull = sets.Count = 0 OrElse sets.Count > KeepCount
        If IsFull Then
            ToDelete.AddRange(sets)
            sets.Clear()
            changeIds.Clear()
        End If
        sets.Add(Destination)

        If Disks IsNot Nothing Then
            For Each disk As ThinDiskInfo In Disks
                If changeIds.ContainsKey(disk.hash) Then disk.oldChangeId = changeIds(disk.hash)
                changeIds(disk.hash) = disk.changeId
            Next
        End If

        IO.Directory.CreateDirectory(BaseFolder)
        IO.File.WriteAllLines(stateFile, sets.Select(Function(s) "set|" & s).Concat(changeIds.Select(Function(c) "disk|" & c.Key & "|" & c.Value)))
        Return IsFull
    End Function
End Class
