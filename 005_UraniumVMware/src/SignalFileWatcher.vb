Imports System.IO

Public NotInheritable Class SignalFileWatcher
    Public Shared StopRequested As Boolean = False
    Public Shared Sub WaitForSignalFile()
        ' Stop is seen only between two-second sleeps, so stopping may lag two seconds.
        Do Until StopRequested = True
            If File.Exists(AppDomain.CurrentDomain.BaseDirectory & Resources2.GetString(1028058043)) Then
                AppState.Cancelled = True
                ' Removing the file keeps a later wait from firing on this signal.
                File.Delete(AppDomain.CurrentDomain.BaseDirectory & Resources2.GetString(1028058043))
                Exit Sub
            Else
                Threading.Thread.Sleep(2000)
            End If
        Loop
    End Sub
End Class
