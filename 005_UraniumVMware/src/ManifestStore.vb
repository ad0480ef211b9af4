''' <summary>
''' Keeps a two-table DataSet that is saved to and read from XML. Tables(0) is a header with one
''' meaningful row of four text columns: two values, a flag written as Boolean text, and the ticks
''' when the row was added. Tables(1) is a list of entries: name, folder, value and path hash. A
''' writer uses the named constructor, AddRecord, AddEntry and then SaveXml. A reader uses the
''' parameterless constructor and LoadXml before the getters, BuildFileList or FindFirstPath. Every
''' method finds its table by index, so the header table must come before the list table.
''' </summary>
Public NotInheritable Class ManifestStore
    Private m_dsXml As DataSet

    ''' <summary>
    ''' The header table, named tableName plus a suffix, is added before the list table named
    ''' tableName. That order makes the header Tables(0) and the list Tables(1) for the index-based
    ''' methods.
    ''' </summary>
    Public Sub New(tableName As String)
        m_dsXml = New DataSet
        m_dsXml.DataSetName = Resources2.GetString(1028059545)
        m_dsXml.Tables.Add(tableName & Resources2.GetString(1028059573))
        m_dsXml.Tables(tableName & Resources2.GetString(1028059573)).Columns.Add(Resources2.GetString(1028059577))
        m_dsXml.Tables(tableName & Resources2.GetString(1028059573)).Columns.Add(Resources2.GetString(1028059596))
        m_dsXml.Tables(tableName & Resources2.GetString(1028059573)).Columns.Add(Resources2.GetString(1028059611))
        m_dsXml.Tables(tableName & Resources2.GetString(1028059573)).Columns.Add(Resources2.GetString(1028059626))
        m_dsXml.Tables.Add(tableName)
        m_dsXml.Tables(tableName).Columns.Add(Resources2.GetString(1028059647))
        m_dsXml.Tables(tableName).Columns.Add(Resources2.GetString(1028059148))
        m_dsXml.Tables(tableName).Columns.Add(Resources2.GetString(1028059164))
        m_dsXml.Tables(tableName).Columns.Add(Resources2.GetString(1028059183))
    End Sub

    ''' <summary>
    ''' Starts with no tables, so every other method needs LoadXml first.
    ''' </summary>
    Public Sub New()
        m_dsXml = New DataSet
    End Sub

    Public Sub LoadXml(xmlPath As String)
        m_dsXml.ReadXml(xmlPath)
    End Sub

    Public Function IsFlagged() As Boolean
        ' A header with only two columns has no flag column and counts as not flagged.
        If m_dsXml.Tables(0).Columns.Count = 2 Then
            Return False
        End If
        ' Only row 0 is checked, so an empty header table throws here instead of returning False.
        If m_dsXml.Tables(0).Rows(0)(Resources2.GetString(1028059611)) = Resources2.GetString(1028059184) Then
            Return True
        End If
        Return False
    End Function

    Public Function GetListTableName() As String
        ' The name is tableName when built by the named constructor, or whatever ReadXml found
        ' second in the file.
        Return m_dsXml.Tables(1).TableName
    End Function

    Public Function GetPrimaryValue() As String
        Return CStr(m_dsXml.Tables(0).Rows(0)(Resources2.GetString(1028059577)))
    End Function

    Public Function GetSecondaryValue() As String
        Return CStr(m_dsXml.Tables(0).Rows(0)(Resources2.GetString(1028059596)))
    End Function

    ''' <summary>
    ''' Each list row whose name does not end with either of two excluded suffixes becomes a
    ''' FileEntry. The path is basePath, a separator and the name, or the bare name when basePath is
    ''' empty.
    ''' </summary>
    Public Function BuildFileList(basePath As String) As FileCatalog
        Dim catalog As New FileCatalog
        Dim row As DataRow
        For Each row In m_dsXml.Tables(1).Rows
            Try
                ' A row with this suffix and a non-null fourth column sets BaseFolder. If several rows
                ' match, the last one wins.
                If row(Resources2.GetString(1028059647)).ToString().EndsWith(Resources2.GetString(1028059205)) And Not TypeOf row(Resources2.GetString(1028059183)) Is DBNull Then
                    catalog.BaseFolder = row(Resources2.GetString(1028059183)).ToString()
                End If
                If Not row(Resources2.GetString(1028059647)).ToString().ToLowerInvariant().EndsWith(Resources2.GetString(1028059214)) And Not row(Resources2.GetString(1028059647)).ToString().ToLowerInvariant().EndsWith(Resources2.GetString(1028062375)) Then
                    If row(Resources2.GetString(1028059647)).ToString().EndsWith(".vmdk") Then
                        catalog.Files.Add(New FileEntry(IIf(basePath = String.Empty, String.Empty, basePath & Resources2.GetString(1028057776)) & row(Resources2.GetString(1028059647)), String.Empty))
                    Else
                        catalog.Files.Add(New FileEntry(IIf(basePath = String.Empty, String.Empty, basePath & Resources2.GetString(1028057776)) & row(Resources2.GetString(1028059647)), String.Empty))
                    End If
                End If
            Catch ex As Exception
                If Not row(Resources2.GetString(1028059647)).ToString().ToLowerInvariant().EndsWith(Resources2.GetString(1028059214)) And Not row(Resources2.GetString(1028059647)).ToString().ToLowerInvariant().EndsWith(Resources2.GetString(1028062375)) Then
                    catalog.Files.Add(New FileEntry(IIf(basePath = String.Empty, String.Empty, basePath & "\") & row(Resources2.GetString(1028059647)), String.Empty))
                End If
            End Try
        Next
        Return catalog
    End Function

    Public Function FindFirstPath() As String
        ' Rows are scanned in table order and the first name with the suffix is returned; the
        ' result is an empty string when none matches.
        For Each row As DataRow In m_dsXml.Tables(1).Rows
            If row(Resources2.GetString(1028059647)).ToString().EndsWith(Resources2.GetString(1028060685)) Then
                Return row(Resources2.GetString(1028059647)).ToString()
            End If
        Next
        Return String.Empty
    End Function

    Public Function GetSavedTicks() As Long
        Try
            ' This is the DateTime.Now.Ticks value written by AddRecord. A missing table, row or
            ' column, a DBNull, or text that is not a number all return 0.
            Return Convert.ToInt64(m_dsXml.Tables(0).Rows(0)(Resources2.GetString(1028059626)))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Values go in the header's column order, with the flag stored as "True" or "False". Later
    ''' calls add rows, but the getters read only row 0.
    ''' </summary>
    Public Sub AddRecord(firstValue As String, secondValue As String, flag As Boolean)
        m_dsXml.Tables(0).Rows.Add(New String() {firstValue, secondValue, flag.ToString(), DateTime.Now.Ticks.ToString()})
    End Sub

    Public Sub AddEntry(fullPath As String, value As String)
        CommonLogic.Components.Logger.message(Resources2.GetString(1028059228) & fullPath & Resources2.GetString(1028059258) & value, CommonLogic.Const.ServiceEvent.Info, String.Empty)
        ' The folder runs from after the first separator to the last one; it is empty when the
        ' path lacks them.
        Dim folder As String = fullPath.Substring(fullPath.IndexOf(Resources2.GetString(1028059294)) + 1, Math.Max(0, fullPath.LastIndexOf(Resources2.GetString(1028060305)) - fullPath.IndexOf(Resources2.GetString(1028059294)) - 1))
        Dim entryName, pathHash As String
        ' With a backslash, "C:\vms\a.vmdk" gives the name "a.vmdk" and a hash of "C:\vms".
        If fullPath.Contains("\") Then
            entryName = fullPath.Substring(fullPath.LastIndexOf("\") + 1)
            pathHash = CommonLogic.Components.HashHelper.EncryptMD5standardPelnorix(fullPath.Substring(0, fullPath.LastIndexOf("\")), False)
        Else
            ' Otherwise the name starts two characters after the last separator, and the hash
            ' covers everything up to and including that separator.
            entryName = fullPath.Substring(fullPath.LastIndexOf(Resources2.GetString(1028060305)) + 2)
            pathHash = CommonLogic.Components.HashHelper.EncryptMD5standardPelnorix(fullPath.Substring(0, fullPath.LastIndexOf(Resources2.GetString(1028060305)) + 1), False)
        End If
        ' The order matches the list table's columns. The fourth value, the path hash, is what
        ' BuildFileList copies into BaseFolder for a row that matches its suffix.
        m_dsXml.Tables(1).Rows.Add(New String() {entryName, folder, value, pathHash})
    End Sub

    Public Sub SaveXml(xmlPath As String)
        ' The overload with only a path writes data without a schema, so a column left null in
        ' every row is not written. After LoadXml such a column is simply absent, which the Try
        ' blocks in the reading methods absorb.
        m_dsXml.WriteXml(xmlPath)
    End Sub
End Class
