Imports System.IO

Public NotInheritable Class FileTransfer

    ''' <summary>
    ''' Copies files to a folder on a target datastore, retrying each file when the copy fails.
    ''' </summary>
    ''' <param name="narrSources">The full paths of the files to copy.</param>
    ''' <param name="strTargetDatastore">The target datastore.</param>
    ''' <param name="strTargetDirectory">The target directory.</param>
    ''' <param name="blnOverwrite">If true, files of the same name are over-written.</param>
    ''' <param name="blnSynchronous">Selects the log level, the error code and the completion message.</param>
    Public Shared Sub TransferFiles(ByVal narrSources() As String, _
                                  ByVal strTargetDatastore As String, _
                                  ByVal strTargetDirectory As String, _
                                  ByVal blnOverwrite As Boolean, _
                                  ByVal blnSynchronous As Boolean)

        Dim strSource As String = String.Empty
        Dim strSourceFile As String = String.Empty
        Dim strSources As String = String.Empty

        ' The separator is added only between entries. With an empty array the log shows a count
        ' of 0, and the completion message is still written.
        For Each str As String In narrSources
            If strSources <> String.Empty Then strSources &= Resources2.GetString(1028060546)
            strSources &= str
        Next

        Log.Write(IIf(blnSynchronous, Resources2.GetString(1028060293), Resources2.GetString(1028060303)) & Resources2.GetString(1028057726) & narrSources.Length & Resources2.GetString(1028057726) & strSources)

        Try
            For Each objSource As String In narrSources

                strSource = PathHelper.Build(objSource, strTargetDirectory, Config.Primary)
                If objSource.Contains(Resources2.GetString(1028056056)) Then
                    ' The file name is the part after the last separator; the other branch skips
                    ' two characters from the start of the last match instead.
                    strSourceFile = objSource.Substring(objSource.LastIndexOf(Resources2.GetString(1028056056)) + 1)
                Else
                    strSourceFile = objSource.Substring(objSource.LastIndexOf(Resources2.GetString(1028060305)) + 2)
                End If

                ' A new session is created for each file.
                Dim objCopy As New FtpSession

                ' Overwrite copies get a single attempt; any exception goes straight to the outer
                ' handler without a retry.
                If blnOverwrite Then
                    objCopy.CopyOverwrite(strSource, strTargetDatastore & Resources2.GetString(1028057776) & strSourceFile & Resources2.GetString(1028060313))
                Else
                    Dim blnCopied As Boolean = False
                    Dim intAttempt As Integer = 0
                    Dim strTarget As String = String.Empty

                    strTarget = strTargetDatastore & Resources2.GetString(1028057776) & strSourceFile
                    Do
                        Try
                            blnCopied = objCopy.TryCopy(strSource, strTarget, Nothing)
                            If Not blnCopied Then Throw New IOException()
                        Catch ae As CancelledException
                            Throw
                        Catch ae As Exception
                            Log.Write(ae.Message)
                            Threading.Thread.Sleep(5000)
                            intAttempt += 1
                            ' A False result counts as a failed attempt. The check follows the
                            ' sleep, so a file gets 21 failed attempts and about 105 seconds of
                            ' waiting (21 × 5 s) before the error reaches the outer handler.
                            If intAttempt > 20 Then Throw
                        End Try
                    Loop Until blnCopied

                End If

            Next objSource
        Catch ua As CancelledException
            ' Keeps cancellation distinct from transfer failures, which the next handler wraps
            ' into a coded error.
            Throw

        Catch ex As Exception

            ' The code is 7 for synchronous runs and 6 for asynchronous ones; CInt is needed
            ' because IIf returns Object.
            Dim intErrorCode As Integer = CInt(IIf(blnSynchronous, 7, 6))
            ' strSource still holds the file being copied when the failure happened, so the
            ' message names that file.
            Throw New BackupException(intErrorCode, Resources2.GetString(1028060322) & strSource & Resources2.GetString(1028060336) & ex.Message & Resources2.GetString(1028060346), True)

        End Try

        Log.Write(IIf(blnSynchronous, Resources2.GetString(1028060354), Resources2.GetString(1028060372)))

    End Sub

    ''' <summary>
    ''' Copies files in bulk to a folder on a target datastore and datacenter. 
    ''' The original files remain intact. 
    ''' </summary>
    ''' <param name="catalog">The files to copy.</param>
    ''' <param name="strTargetDatastore">The name of the target datastore.</param>
    ''' <param name="strTargetDestination">The destination root folder on the target datastore.</param>
    ''' <param name="strTargetDatacenterName">The name of the target datacenter.</param>
    ''' <param name="blnAsSync">If it is set to true, the call is synchronous, else an asynchronous copy is started.</param>
    Public Shared Sub TransferBatch(ByVal catalog As FileCatalog, ByVal strTargetDatastore As String, ByVal strTargetDestination As String, _
                                   ByVal strTargetDatacenterName As String, ByVal blnAsSync As Boolean)

        Dim strDatastore As String
        Dim strDestination As String
        Dim strDatacenter As String
        Dim strFileName As String
        Dim strTarget As String

        For Each entry As FileEntry In catalog.Files
            strDatastore = PathHelper.Build(strTargetDatastore)
            strDestination = PathHelper.Build(strTargetDestination)
            strDestination = strDestination.Replace(Resources2.GetString(1028060382), Resources2.GetString(1028056056))
            strDatacenter = PathHelper.Build(strTargetDatacenterName)
            strDatacenter = strDatacenter.Replace(Resources2.GetString(1028060382), Resources2.GetString(1028056056))
            strFileName = PathHelper.Build(Path.GetFileName(entry.FullPath))

            ' A subfolder prefix is added only when the catalog has a base folder and the entry's
            ' folder is set and differs from it; otherwise the file goes directly into the
            ' destination root.
            If catalog.BaseFolder <> String.Empty AndAlso (Not entry.Folder = String.Empty And Not entry.Folder = catalog.BaseFolder) Then
                strFileName = entry.Folder & Resources2.GetString(1028056056) & strFileName
            End If

            strTarget = Config.Primary.Connection.Address.Replace(Resources2.GetString(1028060384), Resources2.GetString(1028060394)) & Resources2.GetString(1028056056) & strDestination & Resources2.GetString(1028056056) & strFileName & Resources2.GetString(1028060409) & strDatacenter & Resources2.GetString(1028059918) & strDatastore

            Try
                Dim objCopy As New FtpSession

                If blnAsSync Then
                    ' Only the synchronous call appends a suffix to the source path; the
                    ' asynchronous call passes the path unchanged.
                    objCopy.CopySync(entry.FullPath & Resources2.GetString(1028060313), strTarget)
                Else
                    objCopy.CopyAsync(entry.FullPath, strTarget)
                End If

            Catch ex As CancelledException
                Throw
            Catch ex As Exception
                ' The first failure stops the batch with code 12; files already sent are left at
                ' the target.
                Throw New TransferError(12, ex.Message)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Transfers files to a target datastore, retrying each file when the transfer fails.
    ''' </summary>
    ''' <param name="narrSources">The full paths of the files to transfer.</param>
    ''' <param name="strSourceDirectory">The source directory.</param>
    ''' <param name="blnSynchronous">Selects the error code and the log messages.</param>
    ''' <param name="strTargetDatastore">The target datastore.</param>
    ''' <param name="strTargetDatacenterName">The target datacenter.</param>
    ''' <param name="strTargetDirectory">The target directory.</param>
    Public Shared Sub TransferFilesWithRetry(ByVal narrSources() As String, ByVal strSourceDirectory As String, ByVal blnSynchronous As Boolean, _
                                  ByVal strTargetDatastore As String, ByVal strTargetDatacenterName As String, ByVal strTargetDirectory As String)

        Dim strSource As String = String.Empty
        Dim intAttempt As Integer
        Dim strTarget As String = String.Empty
        Dim strSources As String = String.Empty
        Dim blnCopied As Boolean

        For Each str As String In narrSources
            If strSources <> String.Empty Then strSources &= Resources2.GetString(1028060546)
            strSources &= str
        Next

        Log.Write(IIf(blnSynchronous, Resources2.GetString(1028059935), Resources2.GetString(1028059937)) & Resources2.GetString(1028057726) & narrSources.Length & Resources2.GetString(1028057726) & strSources)

        Try
            For Each objSource As String In narrSources

                strSource = PathHelper.Build(objSource, strSourceDirectory, Config.Primary)
                If objSource.Contains(Resources2.GetString(1028056056)) Then
                    objSource.Substring(objSource.LastIndexOf(Resources2.GetString(1028056056)) + 1)
                Else
                    objSource.Substring(objSource.LastIndexOf(Resources2.GetString(1028060305)) + 2)
                End If
                ' The source path is built from the primary configuration, and the target path
                ' from the secondary one.
                strTarget = PathHelper.Build(objSource, strTargetDirectory, strTargetDatastore, strTargetDatacenterName, Config.Secondary)

                Dim objCopy As New FtpSession
                blnCopied = False
                ' The attempt counter and flag are reset for each file, so every file gets its own
                ' full retry budget.
                intAttempt = 0
                Do
                    Try
                        blnCopied = objCopy.TryTransfer(strSource, strTarget)
                        If Not blnCopied Then Throw New IOException()
                    Catch ae As CancelledException
                        Throw
                    Catch ae As Exception
                        Log.Write(ae.Message)
                        Threading.Thread.Sleep(5000)
                        intAttempt += 1
                        ' Same limit as the copy path, a False result included: 21 failed
                        ' attempts, each followed by a 5-second wait, before the exception
                        ' reaches the outer handler.
                        If intAttempt > 20 Then Throw
                    End Try
                Loop Until blnCopied

            Next objSource
        Catch ua As CancelledException
            Throw

        Catch ex As Exception

            Dim intErrorCode As Integer = CInt(IIf(blnSynchronous, 7, 6))
            Throw New BackupException(intErrorCode, Resources2.GetString(1028060322) & strSource & Resources2.GetString(1028060336) & ex.Message & Resources2.GetString(1028060346), True)

        End Try

        Log.Write(IIf(blnSynchronous, Resources2.GetString(1028059947), Resources2.GetString(1028059965)))

    End Sub

End Class
