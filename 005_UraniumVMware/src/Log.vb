''' <summary>
''' The program's log: one line per message on standard output.
''' </summary>
Public NotInheritable Class Log
    Public Shared Sub Write(ByVal text As String)
        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") & " " & text)
    End Sub

    Public Shared Sub Progress(ByVal file As String, ByVal done As Long, ByVal total As Long)
        Write(file & " " & done.ToString() & "/" & total.ToString())
    End Sub
End Class

''' <summary>
''' The program's strings are looked up by number. They are not decoded here: GetString returns the
''' id's digits.
''' </summary>
Public NotInheritable Class Resources2
    Public Shared Function GetString(ByVal id As Integer) As String
        Return id.ToString()
    End Function
End Class

Public NotInheritable Class AppState
    ''' <summary>
    ''' True once a cancel has been requested through the signal file.
    ''' </summary>
    Public Shared Cancelled As Boolean = False
End Class

Public Class BackupException
    Inherits Exception

    Public ReadOnly Code As Integer

    ''' <summary>
    ''' report writes the code and message to the log.
    ''' </summary>
    Public Sub New(ByVal code As Integer, ByVal message As String, ByVal report As Boolean)
        MyBase.New(message)
        Me.Code = code
        If report Then Log.Write("Backup error " & code.ToString() & ": " & message)
    End Sub
End Class

Public Class TransferError
    Inherits Exception

    Public ReadOnly Code As Integer

    Public Sub New(ByVal code As Integer, ByVal message As String)
        MyBase.New(message)
        Me.Code = code
    End Sub
End Class

Public Class CancelledException
    Inherits Exception
End Class

Public Class RetryException
    Inherits Exception
End Class
