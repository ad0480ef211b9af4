''' <summary>
''' Runs one backup with the settings of the command line and prints its status or error.
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        ' Fewer than the five fixed arguments prints the usage and returns 2. A run that starts
        ' and then fails returns 1, and a finished one returns 0.
        If args.Length < 5 Then
            Console.WriteLine("Usage: App.exe <vCenter address> <user> <password> <VM name> <backup folder> [keep=N] [dirs=folder;folder] [Field=value ...]")
            Return 2
        End If
        ' Primary is the same object as Current, so file copies read from the vCenter named on the
        ' command line.
        Config.Current = New Config(args(0), args(1), args(2))
        Config.Primary = Config.Current
        ' Each argument after the fifth splits at its first '=' only, so "dirs=a=b" gives the key
        ' "dirs" and the value "a=b". The keys are compared without case, and a key given twice
        ' makes ToDictionary throw.
        Dim options As Dictionary(Of String, String) = args.Skip(5).Select(Function(a) a.Split(New Char() {"="c}, 2)).ToDictionary(Function(kv) kv(0), Function(kv) kv(1), StringComparer.OrdinalIgnoreCase)
        Dim keep As Integer = If(options.ContainsKey("keep"), CInt(options("keep")), 1)
        Dim dirs As List(Of String) = If(options.ContainsKey("dirs"), options("dirs").Split(";"c).ToList(), New List(Of String))
        Dim job As New BackupJob(args(3), args(4), dirs, keep) With {.Host = args(0), .UserName = args(1), .Password = args(2)}
        For Each kv As KeyValuePair(Of String, String) In options.Where(Function(o) o.Key <> "keep" AndAlso o.Key <> "dirs")
            Dim field As Reflection.FieldInfo = GetType(BackupJob).GetField(kv.Key, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
            ' Options other than keep and dirs set a public instance field of BackupJob of that
            ' name, ignoring case. Convert.ChangeType turns the text into the field's type, so
            ' "ChangeTracking=True" sets a Boolean.
            field.SetValue(job, Convert.ChangeType(kv.Value, field.FieldType))
        Next
        Try
            ' The session opens before RunBackup because the job's vCenter calls go through
            ' Config.Current's service.
            Config.Current.Vim.OpenSession()
            job.RunBackup()
            Console.WriteLine("Status: " & job.GetStatus())
            Return 0
        Catch ex As Exception
            Console.WriteLine("Backup failed: " & ex.GetType().Name & ": " & ex.Message)
            Return 1
        Finally
            ' This runs after success and failure alike, so StopRequested is True on every exit
            ' from Main.
            SignalFileWatcher.StopRequested = True
        End Try
    End Function
End Module
