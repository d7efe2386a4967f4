Imports MicrocodeShared
Imports MicrocodeShared.MicrocodeStrIoClass
Imports WcfProxy
Imports DbFactory
Imports ZipDbClass.DSClass

Partial Public Class AccWcfData
    Implements WcfProxy.IService1Callback, IDisposable

#Region "客户端Service用函数"

    ''' <summary>
    ''' Writes the table to &lt;sPath&gt;\&lt;sTname&gt;.txt, overwriting any old file. The file has
    ''' a header line of column names, then one comma-separated line per row, with text columns in
    ''' double quotes and other columns via CNT. Returns False without writing for a null or empty
    ''' table, and False after logging any write error.
    ''' </summary>
    Private Function DataTable2CSV(ByVal dTab As DataTable, ByVal sPath As String, ByVal sTname As String, ByVal oEncoding As System.Text.Encoding) As Boolean
        If dTab Is Nothing Then Return False
        If dTab.Rows.Count <= 0 Then Return False
        Dim sp As String = ","
        Dim sw As System.IO.StreamWriter = Nothing
        Dim boolR() As Boolean
        ReDim boolR(dTab.Columns.Count)
        Dim iCount As Integer = dTab.Rows.Count
        Dim slf As String

        slf = sPath & "\" & sTname & ".txt"
        Try

            Dim s As String = ""
            Dim sAll As New System.Text.StringBuilder
            '取得表的字段名:
            Dim nCol As Integer = 0
            For Each dc As DataColumn In dTab.Columns
                ' The quote decision for each column is made once, during the header pass, and
                ' reused for every row.
                boolR(nCol) = getColType(dc.DataType)
                sAll.Append(s).Append(dc.ColumnName)
                s = sp
                nCol = nCol + 1
            Next
            sw = New System.IO.StreamWriter(slf, False, oEncoding)
            sw.WriteLine(sAll.ToString)
            Dim sValue As String = ""
            Dim nn As Integer = 0
            For Each dr As DataRow In dTab.Rows
                s = ""
                sAll = New System.Text.StringBuilder
                nCol = 0
                nn = nn + 1
                setVposShowXx("全部整理:" & nn.ToString & "/" & iCount.ToString)
                For Each dc As DataColumn In dTab.Columns
                    If boolR(nCol) Then
                        sValue = """" & getStringValue(dr(dc.ColumnName)) & """"
                        sAll.Append(s).Append(sValue)
                    Else
                        sValue = GetS.CNT(dr(dc.ColumnName))
                        sAll.Append(s).Append(sValue)
                    End If
                    s = sp
                    nCol = nCol + 1
                Next
                sw.WriteLine(sAll.ToString)
            Next
            Return True
        Catch ex As Exception
            WriteFile(_LogFile, "【DataTable2CSV】" & vbCrLf & ex.Message, "APP")
            Return False
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Applies incremental server data. Each "D_" table is handled only if the local table (the
    ''' name without "D_") exists. If ParaSetup.Ini [TableSyncWhere] has an entry for it, its rows
    ''' are staged into "F*"+name and one existence check with an update/insert pair is queued per
    ''' row. All queued statements then run in a single CheckAndRunMore call, and touched tables are
    ''' marked changed only after that.
    ''' </summary>
    Private Sub SyncDataTable(ByVal dset As DataSet)
        Dim sTabname As String = ""
        Dim dCheckTab As DataTable = Acc.CreateCheckAndRunTable
        Dim sWhere As String = ""
        Dim sWhere2 As String = ""
        Dim sWhere3 As String = ""
        Dim sHaveSyncList As String = ""
        Dim sSyncList As String = ""
        Dim lTableName As New List(Of String)
        For Each ta As DataTable In dset.Tables
            If CheckIsDataTable(ta.TableName) Then
                sTabname = ReplaceExp(ta.TableName, "D_", "")
                If Acc.CheckTableExist(sTabname) Then
                    ' SC0 and ZSP0 also get their tmc labels synced.
                    If UCase(sTabname) = "SC0" Or UCase(sTabname) = "ZSP0" Then
                        '同步tmc标签:
                        syncTmc(ta)
                    End If

                    ' The entry format is "x=keyColumns;y=whereTemplate". For example
                    ' "k=Code;w=Code='@Code'" gives key list "Code" and template "Code='@Code'";
                    ' only the text after each "=" is used.
                    sWhere = GetS.RIni(_Path & "ParaSetup.Ini", "TableSyncWhere", sTabname, "")
                    If sWhere.Trim <> "" Then
                        WriteFile(_LogFile, "处理" & sTabname & "的数据:" & Date.Now.ToString, "APP")
                        ' Passing "" for sP throws away the name part.
                        GetPv(sWhere.Split(";"c)(0), "", sWhere2, "=")
                        GetPv(sWhere.Split(";"c)(1), "", sWhere3, "=")

                        If ta.Rows.Count > 0 Then
                            '插入临时表
                            Acc.SyncTable(ta, "F*" & sTabname)
                        End If
                        '生成语句
                        MakeCheckAndRun(dCheckTab, ta, sTabname, sWhere2, " Where " & sWhere3)

                        WriteFile(_LogFile, sTabname & "的数据处理完毕:" & Date.Now.ToString, "APP")
                    End If

                    ' A table with rows counts as changed even without a TableSyncWhere entry; the
                    ' status summary adds name(rowcount) for each such table.
                    If ta.Rows.Count > 0 Then
                        lTableName.Add(sTabname)
                        sSyncList = getTableName(sTabname)
                        sHaveSyncList = sHaveSyncList & sSyncList & "(" & ta.Rows.Count.ToString & ")"
                    End If
                End If
            End If

        Next

        '执行sql语句.
        Try
            WriteFile(_LogFile, "开始执行处理后的数据:" & Date.Now.ToString, "APP")

            ' isError reflects the result of this batch only.
            If Not Acc.CheckAndRunMore(dCheckTab) Then
                isError = True
            Else
                isError = False
            End If

            If sHaveSyncList <> "" Then
                setVposShowXx(sHaveSyncList)
            End If
            '有真正更新的表,才更新表中信息:

            For Each s As String In lTableName
                TableChanged(s)
            Next
            WriteFile(_LogFile, "处理后的数据执行完毕:" & Date.Now.ToString, "APP")
        Catch ex As Exception
            WriteFile(_LogFile, "【CheckAndRunMove】SyncData" & vbCrLf & ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If

            isError = True
        End Try
    End Sub

    ''' <summary>
    ''' Adds one dCheckTab entry per row: a query that finds the row by the filled-in where clause,
    ''' the UPDATE in SqlHaveRun and the INSERT in SqlNoHaveRun. SQLite uses LIMIT 0,1 and Access
    ''' uses TOP 1.
    ''' </summary>
    Private Sub MakeCheckAndRun(ByVal dCheckTab As DataTable, ByVal dDataTable As DataTable, ByVal sTableName As String, ByVal sUseList As String, ByVal sWhere As String)
        Dim sWhereAll As String = ""
        Dim sqlCheck As String = ""
        Dim SqlHaveRun As String = ""
        Dim SqlNoHaveRun As String = ""
        Dim nRecord As Integer = 0
        For Each dr As DataRow In dDataTable.Rows
            '每行一个语句
            nRecord = nRecord + 1
            sWhereAll = GetFindWhere(dr, sUseList, sWhere)
            Make_Insert_Update(sTableName, dr, SqlNoHaveRun, SqlHaveRun, sWhereAll)
            If Acc.meType = DbFactory.DbFactory.DbType.DbSqlite Then
                sqlCheck = "select * from " & sTableName & " " & sWhereAll & " limit 0,1"
            Else
                sqlCheck = "select top 1 'Y' from " & sTableName & " " & sWhereAll
            End If
            Dim drc As DataRow = dCheckTab.NewRow
            drc("sqlcheck") = sqlCheck
            drc("SqlHaveRun") = SqlHaveRun
            drc("SqlNoHaveRun") = SqlNoHaveRun
            dCheckTab.Rows.Add(drc)

            setVposShowXx("生成同步数据:" & nRecord.ToString & "/" & dDataTable.Rows.Count.ToString)
            ' Pauses 5 ms per row, so 1000 rows add at least 5 seconds.
            Threading.Thread.Sleep(5)
        Next
        dCheckTab.AcceptChanges()
    End Sub

    Private Function GetFindWhere(ByVal dRow As DataRow, ByVal sUseList As String, ByVal tableSyncWhere As String) As String
        Dim s As String = sUseList
        Dim ss() As String = s.Split(","c)
        Dim s1 As String = tableSyncWhere
        For Each s2 As String In ss
            s1 = ReplaceExp(s1, "@" & s2, MakeSqlString(dRow.Item(s2).ToString))
        Next
        Return s1
    End Function

    ''' <summary>
    ''' Case-insensitive, so "d_sc0" counts; names shorter than two characters never match.
    ''' </summary>
    Private Function CheckIsDataTable(ByVal sTableName As String) As Boolean
        If UCase(Mid(sTableName, 1, 2)) = "D_" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the distinct values of sFieldName as a deferred LINQ query, which is evaluated only
    ''' when enumerated.
    ''' </summary>
    Private Function GetGroupfromDatatable(ByVal dTab As DataTable, ByVal sFieldName As String)
        Dim GroupVar = From row In dTab Group By TName = row.Field(Of String)(sFieldName) Into NewGroup = Group Select TName

        Return GroupVar
    End Function

    ''' <summary>
    ''' Prunes DelV2 and SpxxChg before applying the deletions. Each step resets isError first, so
    ''' after this call isError reflects only the last step.
    ''' </summary>
    Private Sub SyncDelv2(ByVal dSet As DataSet)
        '删除在server端已被删除的状态
        DelMeDelv2Table(dSet)
        DelMeSpxxChgTable(dSet)
        DelMeOtherTable(dSet)

    End Sub

    ''' <summary>
    ''' Applies server-side deletions. Each D_DELV2 row names a table and a condition whose "#"
    ''' marks become single quotes: TableName SC0 with DelWhere Code=#A1# gives Delete from SC0
    ''' Where Code='A1'. After the batch runs, each distinct table is marked changed.
    ''' </summary>
    Private Sub DelMeOtherTable(ByVal dSet As DataSet)
        Try
            isError = False
            ' A DataTableCollection lookup falls back to a case-insensitive match, so this finds
            ' the same table as "D_DelV2".
            Dim dDel As DataTable = dSet.Tables("D_DELV2")
            If dDel Is Nothing Then Return
            Dim dRun As DataTable = Acc.CreateRunSqlTable
            Dim sDel As String = ""

            For Each drw As DataRow In dDel.Rows
                sDel = "Delete from " + drw("TableName") + " Where " + Replace(drw("DelWhere"), "#", "'")
                Dim dr As DataRow = dRun.NewRow
                dr("RunSql") = sDel
                dRun.Rows.Add(dr)
            Next
            dRun.AcceptChanges()
            Acc.RunSqlMore(dRun)

            '更新ControlSql中的数据
            For Each g In GetGroupfromDatatable(dDel, "TableName")
                WriteFile(_LogFile, "数据表有删除的改变:->" + g, "APP")
                TableChanged(g)
            Next

        Catch ex As Exception
            WriteFile(_LogFile, "【DelMeOtherTable】" & vbCrLf & ex.Message, "APP")
            isError = True
        End Try
    End Sub

    ''' <summary>
    ''' Records sTableName=NEW under [TableChanged] in DataChanged.Ini; blank names are ignored.
    ''' </summary>
    Private Sub TableChanged(ByVal sTableName As String)
        If sTableName.Trim = "" Then Return
        Dim sFileName = _Path & "DataChanged.Ini"
        GetS.WIni(sFileName, "TableChanged", sTableName, "NEW")
        WriteFile(_LogFile, "记录表更新信息:" & _Path & "DataChanged.Ini:" & sTableName, "APP")
    End Sub
    ''' <summary>
    ''' Sets the ALL key in the same section to YES or NO.
    ''' </summary>
    Private Sub TableALLChanged(ByVal disAll As Boolean)
        Dim sFileName = _Path & "DataChanged.Ini"
        If disAll Then
            GetS.WIni(sFileName, "TableChanged", "ALL", "YES")
        Else
            GetS.WIni(sFileName, "TableChanged", "ALL", "NO")
        End If

    End Sub
    ''' <summary>
    ''' Keeps the local DelV2 table short by deleting rows whose ny is before a cutoff. The cutoff
    ''' is the reference day plus DelDays (default -5), where the reference day is NowTask.lastNy,
    ''' or today when that is blank. ny is compared as yyyy-MM-dd text, which sorts in date order.
    ''' </summary>
    Private Sub DelMeDelv2Table(ByVal dSet As DataSet)
        Try
            isError = False
            Dim dDel As DataTable = dSet.Tables("D_DelV2")
            ' Nothing is done unless the local table exists and the server sent D_DelV2.
            If Not Acc.CheckTableExist("Delv2") Then Return
            If dDel Is Nothing Then Return
            Dim iDays As Short
            iDays = Val(GetS.RIni(_Path & "ParaSetup.Ini", "DelSync", "DelDays", "-5"))
            '删除前5天之前的全部记录.
            Dim sNowTime As String = ""
            If NowTask.lastNy.Trim = "" Then
                sNowTime = Format(Date.Now, "yyyy-MM-dd")
            Else
                sNowTime = NowTask.lastNy
            End If
            ' lastNy must parse as a date; otherwise the exception is logged and isError is set.
            Dim d1 As Date = Date.Parse(sNowTime)
            Dim sDate As String = Format(d1.AddDays(iDays), "yyyy-MM-dd")
            Dim sSql As String = "delete from DelV2 where ny<'" & sDate & "'"
            Acc.RunSqlIud(sSql)
        Catch ex As Exception
            WriteFile(_LogFile, "【DelMeDelv2Table】" & vbCrLf & ex.Message, "APP")
            isError = True
        End Try
    End Sub
    ''' <summary>
    ''' Does the same pruning for SpxxChg, using the DelChgs key.
    ''' </summary>
    Private Sub DelMeSpxxChgTable(ByVal dSet As DataSet)
        Try
            isError = False
            Dim dDel As DataTable = dSet.Tables("D_SpxxChg")
            If Not Acc.CheckTableExist("SpxxChg") Then Return
            If dDel Is Nothing Then Return
            Dim iDays As Short
            iDays = Val(GetS.RIni(_Path & "ParaSetup.Ini", "DelSync", "DelChgs", "-5"))
            '删除前5天之前的全部记录.
            Dim sNowTime As String = ""
            If NowTask.lastNy.Trim = "" Then
                sNowTime = Format(Date.Now, "yyyy-MM-dd")
            Else
                sNowTime = NowTask.lastNy
            End If
            Dim d1 As Date = Date.Parse(sNowTime)
            Dim sDate As String = Format(d1.AddDays(iDays), "yyyy-MM-dd")
            Dim sSql As String = "delete from SpxxChg where ny<'" & sDate & "'"
            Acc.RunSqlIud(sSql)
        Catch ex As Exception
            WriteFile(_LogFile, "【DelMeSpxxChgTable】" & vbCrLf & ex.Message, "APP")
            isError = True
        End Try
    End Sub

    ''' <summary>
    ''' NEWDATASET and UPDATE, in any case, copy period, time and mode from NowTask. Any other value
    ''' must be "period_time_mode" with "+" standing for "-" and ":". For example "a+b+c_h+m+s_X"
    ''' gives ServerNy "a-b-c", ServerTime "h:m:s" and ServerMode "X"; fewer than three parts
    ''' throws.
    ''' </summary>
    Private Sub GetServerPara(ByVal sPara As String)
        If UCase(sPara) = "NEWDATASET" Then
            ServerNy = NowTask.lastNy
            ServerTime = NowTask.LastTime
            ServerMode = NowTask.Mode
        ElseIf UCase(sPara) = "UPDATE" Then
            ServerNy = NowTask.lastNy
            ServerTime = NowTask.LastTime
            ServerMode = NowTask.Mode
        Else
            Dim ss As String() = sPara.Split("_"c)
            ServerNy = Replace(ss(0), "+", "-")
            ServerTime = Replace(ss(1), "+", ":")
            ServerMode = ss(2)
        End If
    End Sub

    ''' <summary>
    ''' Applies structure first, then indexes. For each distinct Table_name in T_Structure,
    ''' Acc.SyncTable gets the whole structure table plus that name, and Acc.SyncIndex does the same
    ''' for T_Indexs.
    ''' </summary>
    Private Sub SyncStruc_index(ByVal dSet As DataSet)
        Dim dTab As DataTable = Nothing
        dTab = dSet.Tables("T_Structure")
        If Not dTab Is Nothing Then
            Dim dTabName As DataTable = GetStruc_index_TableNameList(dTab, "Table_name")
            For Each dr As DataRow In dTabName.Rows
                Acc.SyncTable(dTab, dr("Table_Name").ToString)
            Next
            dTabName.Dispose()
        End If
        dTab = dSet.Tables("T_Indexs")
        If Not dTab Is Nothing Then
            Dim dTabName As DataTable = GetStruc_index_TableNameList(dTab, "Table_name")
            For Each dr As DataRow In dTabName.Rows
                Acc.SyncIndex(dTab, dr("Table_Name").ToString)
            Next
            dTabName.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Collects distinct names in first-seen order by running a Select on the growing result. The
    ''' output column is always Table_Name, whatever sField is.
    ''' </summary>
    Private Function GetStruc_index_TableNameList(ByVal dTab As DataTable, ByVal sField As String) As DataTable
        Dim dTabName As New DataTable
        dTabName.Columns.Add("Table_Name", GetType(String))
        Dim row As DataRow

        Dim ss As String = ""
        For Each dr As DataRow In dTab.Rows
            ss = dr(sField)
            If dTabName.Select("Table_Name='" & ss & "'").Length <= 0 Then
                row = dTabName.NewRow
                row.Item("Table_Name") = ss
                dTabName.Rows.Add(row)
            End If
        Next
        Return dTabName
    End Function

    ''' <summary>
    ''' Writes P_StruSetup and P_ParaSetup to StruSetup.Ini and ParaSetup.Ini in _Path.
    ''' ParaSetup.Ini is the file SyncDataTable and the pruning steps read.
    ''' </summary>
    Private Sub SyncPara(ByVal dSet As DataSet)
        Dim dTab As DataTable = Nothing
        dTab = dSet.Tables("P_StruSetup")
        If Not dTab Is Nothing Then
            WriteIniFromDatatable(dTab, _Path & ReplaceExp(dTab.TableName, "P_", "") & ".Ini")
        End If
        dTab = dSet.Tables("P_ParaSetup")
        If Not dTab Is Nothing Then
            WriteIniFromDatatable(dTab, _Path & ReplaceExp(dTab.TableName, "P_", "") & ".Ini")
        End If
    End Sub

    ''' <summary>
    ''' The install root comes from [path] SeaPos in an ini under the Windows folder. Config rows go
    ''' to bin\Server_Pod\Config.ini, and the update time is stamped in OK.ini. The folders are
    ''' created even when no table was sent.
    ''' </summary>
    Private Sub Sync_Server_Pod_Config(ByVal dSet As DataSet)
        Dim dTab As DataTable = Nothing
        dTab = dSet.Tables("Server_Pod_Config")
        Dim sPodPath As String = System.Environment.GetEnvironmentVariable("windir") & "\Microcode"
        If Not My.Computer.FileSystem.DirectoryExists(sPodPath) Then
            My.Computer.FileSystem.CreateDirectory(sPodPath)
        End If
        Dim sPos As String = ""
        sPos = GetS.RIni(sPodPath & "\Microcode.Ini", "path", "SeaPos", "D:\TalvebexPos")
        Dim sPodPath2 As String = sPos & "\bin\Server_Pod"
        If Not My.Computer.FileSystem.DirectoryExists(sPodPath2) Then
            My.Computer.FileSystem.CreateDirectory(sPodPath2)
        End If

        If Not dTab Is Nothing Then
            WriteIniFromDatatable(dTab, sPodPath2 & "\Config.ini")
            GetS.WIni(sPodPath2 & "\OK.ini", "info", "update_Config_Info", "更新config:" & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss"))
        End If
    End Sub
    ''' <summary>
    ''' Installs a packaged module from the first Server_POD row's file_byte. It replaces
    ''' Server_Pod.rar, takes its MD5, clears and re-extracts SYS_POD, writes the config, then
    ''' stamps OK.ini. OK.ini with Can_update=Y is written last, so a failure at any earlier step
    ''' leaves it untouched and is only logged.
    ''' </summary>
    Private Sub Sync_Server_Pod(ByVal dSet As DataSet)
        Dim dTab As DataTable = Nothing
        dTab = dSet.Tables("Server_POD")
        If dTab Is Nothing Then Return
        If dTab.Rows.Count <= 0 Then Return
        Dim aByte As Byte() = dTab.Rows(0)("file_byte")

        Dim sPodPath As String = System.Environment.GetEnvironmentVariable("windir") & "\Microcode"
        If Not My.Computer.FileSystem.DirectoryExists(sPodPath) Then
            My.Computer.FileSystem.CreateDirectory(sPodPath)
        End If
        Dim sPodFile As String = ""
        Dim sPodOk As String = ""
        Dim sPos As String = ""
        sPos = GetS.RIni(sPodPath & "\Microcode.Ini", "path", "SeaPos", "D:\TalvebexPos")
        sPodFile = sPos & "\bin\Server_Pod\Server_Pod.rar"
        sPodOk = sPos & "\bin\Server_Pod\Ok.ini"
        Dim sMd5 As String = ""
        Try

            If Not My.Computer.FileSystem.DirectoryExists(sPos & "\bin\Server_Pod") Then
                My.Computer.FileSystem.CreateDirectory(sPos & "\bin\Server_Pod")
            End If
            If My.Computer.FileSystem.FileExists(sPodFile) Then
                My.Computer.FileSystem.DeleteFile(sPodFile)
            End If
            ByteToFile(aByte, sPodFile)
            sMd5 = getMd5FromFile(sPodFile)
            If My.Computer.FileSystem.DirectoryExists(sPos & "\bin\Server_Pod\SYS_POD") Then
                My.Computer.FileSystem.DeleteDirectory(sPos & "\bin\Server_Pod\SYS_POD", FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            My.Computer.FileSystem.CreateDirectory(sPos & "\bin\Server_Pod\SYS_POD")
            UnRarFile(sPodFile, sPos & "\bin\Server_Pod\SYS_POD")
            Sync_Server_Pod_Config(dSet)

            GetS.WIni(sPodOk, "Info", "date", Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss"))
            GetS.WIni(sPodOk, "info", "md5", sMd5)
            GetS.WIni(sPodOk, "info", "Can_update", "Y")
            GetS.WIni(sPodOk, "info", "update_SYSPOD_Info", "更新SYS_POD:" & Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss"))

        Catch ex As Exception
            WriteFile(_LogFile, "【Sync_Server_Pod】" & vbCrLf & ex.Message, "APP")
        End Try

    End Sub
    ''' <summary>
    ''' Each row supplies the section from id, plus the key and value.
    ''' </summary>
    Private Sub WriteIniFromDatatable(ByVal dTab As DataTable, ByVal sFile As String)
        For Each dr As DataRow In dTab.Rows
            GetS.WIni(sFile, dr("id"), dr("key"), dr("value"))
        Next
    End Sub
#End Region

End Class
