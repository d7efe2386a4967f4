' Fetches a packed update from the WCF service in numbered chunks, unpacks it with WinRAR and
' loads it into the local Access database. DownloadRarDset clears the work folders, streams the
' archive through DownLoadFileData (which creates the empty target via CreateDownLoadFile),
' extracts it with UnZipFile and reads the Xml with its schema. SyncData then applies that
' DataSet, either rebuilding a fresh database (mode "ALL") or applying deletions and incremental
' changes. Progress and failure are reported through the shared isError flag, NowTask modes and
' log/status text, and NowTask is cleared when a sync ends.
Imports System.ServiceModel
Imports DbFactory
Imports MicrocodeShared

Partial Public Class AccWcfData
    Implements IDisposable
    Implements WcfProxy.IService1Callback

#Region "   数据字段    "

    '---------------赋值对象------------------------
    '-------------服务指令事务控制对象--------------
    '----------------远程调用指令----------------------------

#End Region

    ''' <summary>
    ''' Returns the DataSet packed in sRarFile, or Nothing when extraction fails, the expected Xml
    ''' is absent, or any step throws (the error is logged).
    ''' </summary>
    Private Function DownloadRarDset(ByVal sRarFile As String) As DataSet
        Dim dSet As DataSet
        Dim sTest As String
        Dim ex As Exception

        dSet = Nothing
        Try
            sTest = "N"
            '先删除下载目录下的文件
            Call DelTempFile(sDownLoadPath)
            Call DelTempFile(sDataPath)
            '下载压缩的Xml文件
            Call Me.DownLoadFileData("Gx", Bz & "\" & No1 & SKJ, sDownLoadPath, sRarFile,
                                   sRarFile, 400 * 512, "后台下载更新数据")

            ' The download result is not checked here; a failed download leaves no archive, so
            ' UnZipFile returns "N" and the method returns Nothing.
            sTest = Me.UnZipFile(sDownLoadPath & "\" & sRarFile, sDataPath)
            If sTest = "N" Then
                Call WriteFile(_LogFile, "解压缩文件出错!!", "APP")
                Return Nothing
            Else
                ' The Xml is expected to carry the archive's name with ".Rar" replaced by ".Xml";
                ' if it is missing dSet stays Nothing.
                If System.IO.File.Exists(sDataPath & "\" & ReplaceExp(sRarFile, ".Rar", "") & ".Xml") Then
                    dSet = New DataSet
                    ' ReadSchema uses the schema written inside the Xml, so column types come from
                    ' the server's file rather than being inferred.
                    dSet.ReadXml(sDataPath & "\" & ReplaceExp(sRarFile, ".Rar", "") & ".Xml",
                                 XmlReadMode.ReadSchema)
                End If
            End If

            Return dSet
        Catch ex
            Call WriteFile(_LogFile, "【DownloadRarDset】" & vbNewLine & ex.Message, "APP")
            If (Not ex.InnerException Is Nothing) Then
                Call WriteFile(_LogFile, "【Inner】" & vbNewLine & ex.InnerException.Message, "APP")

            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''  解压缩文件 
    ''' </summary>
    ''' <param name="sZipFile"></param>
    ''' <param name="sPath"></param>
    ''' <remarks></remarks>
    Public Function UnZipFile(ByVal sZipFile As String, ByVal sPath As String) As String
        ' Returns "Y" once WinRAR has run to completion and "N" when WinRAR or the archive is
        ' missing or the launch throws; callers test these strings, not a Boolean.
        Dim myProInfo As New System.Diagnostics.ProcessStartInfo()
        Dim myPro As System.Diagnostics.Process = Nothing

        Try
            Dim rarPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\WinRar\WinRAR.exe"
            If rarPath = "" Then Return "N"

            If Not System.IO.File.Exists(rarPath) Then Return "N"

            If Not System.IO.File.Exists(sZipFile) Then Return "N"

            ' WinRAR is launched with "x" (extract with folder paths), "-r" and "-y" (answer yes
            ' to prompts, so existing files are overwritten without waiting for input); both paths
            ' are quoted to allow spaces.
            myProInfo.FileName = rarPath

            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '解压缩命令,使用覆盖模式，已存在的文件直接覆盖,执行后不出现命令行
            myProInfo.Arguments = " x " & """" & sZipFile & """ """ & sPath & """" & " -r -y"
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            myProInfo.CreateNoWindow = False
            myProInfo.WindowStyle = ProcessWindowStyle.Hidden
            myPro = Process.Start(myProInfo)
            ' Blocks until extraction ends so the caller can read the output; the exit code is not
            ' inspected, so "Y" only means the process finished.
            myPro.WaitForExit()
            If Not myProInfo Is Nothing Then
                myProInfo = Nothing
            End If
            If Not myPro Is Nothing Then
                myPro.Close()
                myPro.Dispose()
                myPro = Nothing
            End If
            Return "Y"
        Catch ex As Exception
            Call WriteFile(_LogFile, "【UnzipFile】" & vbNewLine & ex.Message, "APP")
            If (Not ex.InnerException Is Nothing) Then
                Call WriteFile(_LogFile, "【Inner】" & vbNewLine & ex.InnerException.Message, "APP")

            End If
            Return "N"
        Finally
            If Not myProInfo Is Nothing Then
                myProInfo = Nothing
            End If
            If Not myPro Is Nothing Then
                myPro.Close()
                myPro.Dispose()
                myPro = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Prepares sPath\sFile as a new empty file and returns the server-reported length of the
    ''' remote file, or -1 if the length query or the file creation throws.
    ''' </summary>
    Private Function CreateDownLoadFile(ByVal sPathBz As String, ByVal sBz As String,
            ByVal sPath As String, ByVal sFile As String) As Long
        Dim FileFS As System.IO.FileStream = Nothing
        Dim flength As Long = -1
        Dim ex As Exception
        Try
            If System.IO.Directory.Exists(sPath) = False Then
                System.IO.Directory.CreateDirectory(sPath)
            End If
            If System.IO.File.Exists(sPath & "\" & sFile) Then
                ' Any existing copy is deleted because the file is later reopened in Append mode,
                ' and CreateNew below throws if the file exists.
                Kill(sPath & "\" & sFile)
            End If

            ' Done before the local file is created, so a server failure leaves no empty file
            ' behind.
            flength = Me.myCodsClient.FileLength(sPathBz, sBz, sFile)
        Catch ex
            Call WriteFile(_LogFile, "【myCodsMe.FileLength】" & vbNewLine & ex.Message, "APP")
            If (Not ex.InnerException Is Nothing) Then
                Call WriteFile(_LogFile, "【Inner】" & vbNewLine & ex.InnerException.Message, "APP")
            End If
            Return -1
        End Try
        Try
            ' CreateNew followed by Close leaves a zero-length file for DownLoadFileData to append
            ' to; on failure the partial file is removed.
            FileFS = New System.IO.FileStream(sPath & "\" & sFile, IO.FileMode.CreateNew)
            FileFS.Close()
        Catch ex
            Call WriteFile(_LogFile, "【CreateDownLoadFile】" & vbNewLine & ex.Message, "APP")
            If (Not ex.InnerException Is Nothing) Then
                Call WriteFile(_LogFile, "【Inner】" & vbNewLine & ex.InnerException.Message, "APP")

            End If
            If FileFS IsNot Nothing Then
                FileFS.Close()
                FileFS = Nothing
            End If
            If System.IO.File.Exists(sPath & "\" & sFile) Then
                Kill(sPath & "\" & sFile)
            End If
            Return -1
        Finally
            If FileFS IsNot Nothing Then
                FileFS.Close()
                FileFS = Nothing
            End If

        End Try

        ' Callers only compare this value with -1; any other length lets the download proceed.
        Return flength
    End Function

    ''' <summary>
    ''' Appends the remote file to sPath\sSaveFileName chunk by chunk and returns True on
    ''' completion, False when setup fails, the server returns no chunk, or any write or call
    ''' throws.
    ''' </summary>
    Private Function DownLoadFileData(ByVal sPathBz As String, ByVal sBz As String,
            ByVal sPath As String, ByVal sFile As String, ByVal sSaveFileName As String,
            ByVal buffer As Long, ByVal sXx As String) As Boolean

        Dim bytes() As Byte
        Dim FileFS As System.IO.FileStream = Nothing
        Dim iLen As Long
        Dim iStart As Long
        Dim ex As Exception

        iLen = Me.CreateDownLoadFile(sPathBz, sBz, sPath, sSaveFileName)

        If iLen = -1L Then Return False

        FileFS = Nothing
        bytes = Nothing
        ' Chunk numbers start at 1 and are passed to the server as the index of the block to
        ' return.
        iStart = 1L

        Try
            FileFS = New IO.FileStream(sPath & "\" & sSaveFileName, IO.FileMode.Append)
            Do
                ' The remote name requested here is sSaveFileName, not sFile; sFile only appears
                ' in the log message.
                bytes = Me.myCodsClient.DownloadFileBybyte(sPathBz, sBz, sSaveFileName, buffer, iStart)

                If bytes Is Nothing Then
                    Call WriteFile(_LogFile, "【DownLoadFile】" & vbNewLine & "服务器上没有需要下载的文件!->" & sFile, "APP")
                    Return False
                End If
                FileFS.Write(bytes, 0, bytes.Length)
                ' The loop continues only while a chunk has at least buffer + 1 bytes; with buffer
                ' 204800 (400 * 512), a 204801-byte chunk requests chunk iStart + 1, while any
                ' shorter chunk ends the download.
                iStart = iStart + 1
                ' nSleep milliseconds pause between chunk requests.
                System.Threading.Thread.Sleep(CInt(Me.nSleep))

            Loop While bytes.Length >= (buffer + 1)

            Return True
        Catch ex
            Call WriteFile(_LogFile, "【DownLoadFile】" & vbNewLine & ex.Message, "APP")
            If (Not ex.InnerException Is Nothing) Then
                Call WriteFile(_LogFile, "【Inner】" & vbNewLine & ex.InnerException.Message, "APP")

            End If
            ' On an exception the partial file is closed and deleted so a truncated archive is
            ' never left for extraction; if Nothing is returned by the server the file remains.
            If Not FileFS Is Nothing Then
                FileFS.Close() : FileFS.Dispose()
                FileFS = Nothing
                If System.IO.File.Exists(sPath & "\" & sSaveFileName) Then
                    Kill(sPath & "\" & sSaveFileName)
                End If
            End If
            Return False
        Finally
            If Not FileFS Is Nothing Then
                FileFS.Close()
                FileFS = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Same chunked download as DownLoadFileData, except the server is asked for sFile while the
    ''' data is saved locally as sSaveFileName.
    ''' </summary>
    Private Function DownLoadFile(ByVal sPathBz As String, ByVal sBz As String,
            ByVal sPath As String, ByVal sFile As String, ByVal sSaveFileName As String,
            ByVal buffer As Long, ByVal sXx As String) As Boolean

        Dim bytes() As Byte
        Dim FileFS As System.IO.FileStream = Nothing
        Dim iLen As Long
        Dim iStart As Long
        Dim ex As Exception

        iLen = Me.CreateDownLoadFile(sPathBz, sBz, sPath, sSaveFileName)

        If iLen = -1L Then Return False

        FileFS = Nothing
        bytes = Nothing
        iStart = 1L

        Try
            FileFS = New IO.FileStream(sPath & "\" & sSaveFileName, IO.FileMode.Append)
            Do
                ' Chunks are requested by sFile here, so the local and remote names may differ.
                bytes = Me.myCodsClient.DownloadFileBybyte(sPathBz, sBz, sFile, buffer, iStart)

                If bytes Is Nothing Then
                    Call WriteFile(_LogFile, "【DownLoadFile】" & vbNewLine & "服务器上没有需要下载的文件!->" & sFile, "APP")
                    Return False
                End If
                FileFS.Write(bytes, 0, bytes.Length)
                iStart = iStart + 1
                System.Threading.Thread.Sleep(CInt(Me.nSleep))

            Loop While bytes.Length >= (buffer + 1)

            Return True
        Catch ex
            Call WriteFile(_LogFile, "【DownLoadFile】" & vbNewLine & ex.Message, "APP")
            If (Not ex.InnerException Is Nothing) Then
                Call WriteFile(_LogFile, "【Inner】" & vbNewLine & ex.InnerException.Message, "APP")

            End If
            If Not FileFS Is Nothing Then
                FileFS.Close() : FileFS.Dispose()
                FileFS = Nothing
                If System.IO.File.Exists(sPath & "\" & sSaveFileName) Then
                    Kill(sPath & "\" & sSaveFileName)
                End If
            End If
            Return False
        Finally
            If Not FileFS Is Nothing Then
                FileFS.Close()
                FileFS = Nothing
            End If

        End Try

    End Function

    '****************************************************************
    '处理更新数据的主函数
    '****************************************************************
    Private Sub SyncData(ByVal dSet As DataSet)

        ' A missing DataSet means there is nothing to apply; the task is marked "OK" and released,
        ' so NowTask must be set before this call.
        If dSet Is Nothing Then
            Call NowTask.SetMode("OK") : NowTask = Nothing
            Exit Sub
        End If

        '获取本次需要处理的处理方式及处理的时间点
        Call Me.GetServerPara(dSet.DataSetName)
        ' GetServerPara runs first because ServerMode, which picks every branch below, is read
        ' right after it.
        Call NowTask.SetMode("GET")

        '初如化删除数据表的函数
        If UCase(ServerMode) = "ALL" Then
            Call NowTask.SetMode("ALL")
            ' In "ALL" mode the backup database file is deleted and recreated, and Acc is pointed
            ' at it, so the full load writes into an empty database.
            If IO.File.Exists(Acc.Path & "/" & sBackDbName) Then
                Kill(Acc.Path & "/" & sBackDbName)
            End If
            Acc.DbName = sBackDbName
            Acc.CreateDB()
        End If
        '转换商品资料表
        Call Me.SyncPara(dSet)
        ' Parameters and structure/index changes are applied before any row data so the tables
        ' exist when rows are written.
        Call Me.SyncStruc_index(dSet)
        If (UCase(ServerMode) <> "ALL") Then
            '处理更新时删除更新表里面实际数据库中不存在但是服务器标记为删除的档案
            Call Me.SyncDelv2(dSet)
        End If
        '执行更新
        If UCase(ServerMode) = "ALL" Then
            Call SyncDataTableAll(dSet)
        Else
            Call SyncDataTable(dSet)
        End If

        Call Sync_Server_Pod(dSet)

        '-----------------------------------------
        If isError = True Then
            ' Any error during the steps above marks the next run as "Part" and still sets the
            ' mode to "OK"; success instead goes through WriteOk, which records the server time.
            Call NowTask.WriteNextMode("Part")
            Call WriteFile(_LogFile, "【◆◆◆◆◆】本次数据更新【没有成功】!!等待下次更新!!", "APP")
            Call setVposShowXx("◆◆【数据更新失败】◆◆")
            Call NowTask.SetMode("OK")
        Else
            Call Me.WriteOk()
            '更新成功则将标记更改为OK，再跟新成更新过了的类型
        End If
        '----------------------------------------------
        NowTask = Nothing
    End Sub

    '*****************************************************************
    '写成功标记的函数
    '*****************************************************************
    Private Sub WriteOk()

        ' A full rebuild is recorded as "ALLOK" and an incremental one as "OK"; in both cases
        ' ServerNy and ServerTime are stored as the last applied point.
        If UCase(ServerMode) = "ALL" Then
            Call NowTask.SetMode("ALLOK")
        Else
            Call NowTask.SetMode("OK")
        End If
        Call NowTask.WriteLastNy_time(ServerNy, ServerTime)
        Call WriteFile(_LogFile, "成功完成本次的数据接收工作!!", "APP")

    End Sub

    ''' <summary>
    ''' Maps a table code to the label shown in the status line, ignoring case; for example "sc0"
    ''' gives "商品更新", and an unknown code such as "XYZ" is returned unchanged.
    ''' </summary>
    Private Function getTableName(ByVal sName As String) As String
        Dim sZtName As String = UCase(sName)
        Select Case sZtName
            Case "ZSP" : Return "分类"
            Case "TMZ" : Return "条码组"
            Case "CST0" : Return "促销0"
            Case "CST1" : Return "促销1"
            Case "CSTA0" : Return "全局促销0"
            Case "CSTA1" : Return "全局促销1"
            Case "DELV2" : Return "共删除"
            Case "SPGROUP" : Return "商品组"
            Case "SPGROUPMX" : Return "商品组明细"
            Case "SC0" : Return "商品更新"
            Case Else : Return sName
        End Select

    End Function

    ''' <summary>
    ''' Writes the rows of dSpTab that match the configured filter to a new Tmz text file, one line
    ''' per row, in the "table:value" form set in ParaSetup.Ini section [tmc].
    ''' </summary>
    Private Sub syncTmc(ByVal dSpTab As DataTable)

#Region "条码自动生成的同步"

        '条码自动生成
        '-----------------------------------------
        '[tmc]
        'md=柜台号码
        'Skj=收款机列表：比如1,2,3 //以半角逗号隔开
        'updateWhere_1=tmc2='Y'  //选择同步修改的数据
        'updateSelect_1=tmc1:bh,tmz1:bh
        'updateConfig_1=tmz1:bh=@
        '----------------------------------------
        '将更新表中符合条件的条码数据写到临时文件中

        Dim dRows As DataRow()
        Dim sInifile As String
        Dim sUpdateWhere As String
        Dim sUpdateColList As String
        Dim sUpdateConfig As String
        Dim sSkjList As String

        ' Nothing is written unless this counter number No1 is listed under "md" and this terminal
        ' SKJ under "Skj".
        If dSpTab.Rows.Count <= 0 Then Return

        sInifile = _Path & "ParaSetup.Ini"
        sSkjList = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "md", "")
        If CheckInList(sSkjList, No1) = False Then Return
        sSkjList = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "Skj", "")
        If CheckInList(sSkjList, SKJ) = False Then Return

        ' An "IPconfig" entry (counter-specific first, then the general one) must be non-blank; it
        ' is only checked for presence here.
        sSkjList = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "IPconfig" & No1, "")
        If (sSkjList.Trim()) = "" Then
            sSkjList = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "IPconfig", "")
            If (sSkjList.Trim()) = "" Then
                Return
            End If
        End If

        ' Each setting is looked up per counter first ("_" & No1) and falls back to the shared
        ' key; a blank filter or column list ends the method.
        sUpdateWhere = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "updateWhere_" & No1, "")
        '本商品不涉及同步，则放弃
        If sUpdateWhere.Trim = "" Then
            sUpdateWhere = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "updateWhereGm", "")
        End If
        If sUpdateWhere.Trim = "" Then Return
        ' The filter string is a DataTable.Select expression, such as tmc2='Y'; no matching rows
        ' means no file is created.
        dRows = dSpTab.Select(sUpdateWhere)
        If dRows.Length <= 0 Then Return

        sUpdateColList = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "updateSelect_" & No1, "")
        sUpdateConfig = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "updateConfig_" & No1, "")

        If sUpdateColList.Trim = "" Then
            sUpdateColList = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "updateSelectGM", "")
        End If
        If sUpdateConfig.Trim = "" Then
            sUpdateConfig = MicrocodeStrIoClass.GetS.RIni(sInifile, "tmc", "updateConfigGM", "")
        End If
        '本商品不涉及同步，则放弃
        If sUpdateColList.Trim = "" Then Return

        'tmc1:bh,tmc2:bh,tmc3:bh,tmc4:bh,tmc5:bh,tmc6:bh,tmc7:bh,tmc9:bh
        Dim sList() As String = sUpdateColList.Split(",")
        Dim strCol As String = ""
        Dim strTable As String = ""
        Dim strAllValues As String = ""
        Dim sRow As DataRow

        ' GetTmcFile picks an unused name, so each call produces a separate file rather than
        ' overwriting an earlier one.
        Dim sTmczFile As String = Me.GetTmcFile(sDataFile & "\Tmc\")

        Dim wfs As IO.StreamWriter = Nothing
        ' The writer is created outside the Try, so a failure to open the file propagates to the
        ' caller instead of being logged here.
        wfs = New IO.StreamWriter(sTmczFile, False, System.Text.Encoding.Default)
        Try
            '一行一行的生成Tmz文件的内容
            For Each sRow In dRows
                strAllValues = ""
                For Each str As String In sList
                    ' Each entry must be "table:column"; an entry without a colon throws, and the
                    ' exception is logged with the file left partly written.
                    strTable = str.Split(":")(0)
                    strCol = str.Split(":")(1)
                    ' The column name is replaced by the row's value only if the column exists;
                    ' otherwise the name itself is written. For example, "tmc1:bh,tmz1:bh" with bh
                    ' = "123" gives "tmc1:123,tmz1:123".
                    If dSpTab.Columns.Contains(strCol) Then
                        strCol = sRow(strCol).ToString()
                    End If
                    strAllValues = strAllValues & strTable & ":" & strCol & ","
                Next
                If strAllValues.Trim().Length > 0 Then
                    ' Drops the trailing comma added after the last entry.
                    strAllValues = Mid(strAllValues, 1, strAllValues.Length - 1)
                End If
                wfs.WriteLine(strAllValues)
            Next

        Catch ex As Exception
            Call WriteFile(_LogFile, "【syncTmc】syncTmc" & vbNewLine & ex.Message, "APP")
            If (Not ex.InnerException Is Nothing) Then
                Call WriteFile(_LogFile, "【Inner】" & vbNewLine & ex.InnerException.Message, "APP")

            End If
        Finally
            If (wfs Is Nothing) = False Then
                wfs.Close() : wfs.Dispose()
            End If
        End Try

#End Region


    End Sub

    ''' <summary>
    ''' Returns the first name Tmz1.txt to Tmz10000.txt not yet present in sPath, creating the
    ''' folder if needed; if all exist it returns Tmz.txt, which may already exist and is then
    ''' overwritten by the caller.
    ''' </summary>
    Private Function GetTmcFile(ByVal sPath As String) As String
        ' 获取一个目前没有的文件

        If My.Computer.FileSystem.DirectoryExists(sPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sPath)
        End If
        Dim nNo As Integer = 10000
        Dim sFile As String = ""
        For I As Integer = 1 To nNo
            sFile = sPath & "Tmz" & I.ToString() & ".txt"
            If My.Computer.FileSystem.FileExists(sFile) = False Then
                Return sFile
            End If
        Next
        Return sPath & "Tmz.txt"

    End Function

    Private Function getParaTableNames() As List(Of String)
        Dim sIniFile As String
        Dim NoCount As Integer
        Dim I As Integer
        Dim p2 As String = ""
        Dim p1 As String = ""
        Dim str As String = ""
        Dim strAr() As String
        Dim list As List(Of String)

        sIniFile = _Path & "ParaSetup.Ini"
        NoCount = 100 '最多配置100个ACC表需要更新
        str = ""
        p1 = ""
        p2 = ""
        list = New List(Of String)
        str = "SC_DB"
        ' The LANEND mode reads section SC_DB; every other mode reads SC_ACC.
        If UCase(WcfMode) = "LANEND" Then
            str = "SC_DB"
        Else : str = "SC_ACC"
        End If
        ' Reads keys Stable0 to Stable99 in order and stops at the first blank one, so a gap hides
        ' every later entry.
        For I = 0 To NoCount - 1
            p1 = "Stable" & I.ToString()
            p1 = MicrocodeStrIoClass.GetS.RIni(sIniFile, str, p1, "")
            If p1.Trim() = "" Then
                Exit For
            End If
            If p1.Trim() <> "" Then
                '"SC0;D_SC0.Xml;dd:zxd=cc",";"分割

                strAr = p1.Split(";")
                Call Me.GetPv(strAr(1), "", p2, "=")
                list.Add(p2)
            End If
        Next
        Return list

    End Function

    '将有更新的表写到ACC文件中
    Private Sub SyncDataTableAll(ByVal dSet As DataSet)
        Dim p1 As String = ""
        Dim p2 As String = ""
        Dim x1 As String = ""
        Dim strFin As String
        Dim str As String

        str = "全部:"
        strFin = ""
        '-----2018-7-19----------跟新某些表的数据-------------------------------
        Dim listTableNames As List(Of String)
        ' The configured names are read before any table is loaded, and isError is reset so an
        ' earlier run's error does not stop this one.
        listTableNames = getParaTableNames()
        isError = False
        For Each dTab As DataTable In dSet.Tables
            If Me.CheckIsDataTable(dTab.TableName) Then
                ' Server tables are named with a "D_" prefix, so "D_SC0" loads into Access table
                ' "SC0"; tables not present in the Access database are skipped.
                p1 = ReplaceExp(dTab.TableName, "D_", "")
                If Acc.CheckTableExist(p1) = True Then

                    ' The goods tables SC0 and ZSP0 also produce a barcode export file before
                    ' loading.
                    If UCase(p1) = "SC0" Or UCase(p1) = "ZSP0" Then
                        '还需要将数据写入条码表中，另生成一个条码表
                        Call syncTmc(dTab)
                    End If


                    '2018-9-12----已经对文本和数字类型做了区分
                    Acc.BulkFromDatatable(dTab, p1, _Path)
                    ' The status text grows per non-empty table, for example "全部:商品更新(120)分类(8)".
                    If dTab.Rows.Count > 0 Then
                        strFin = getTableName(p1)
                        str = str & strFin & "(" & dTab.Rows.Count.ToString & ")"
                    End If

                    ' The first table that sets isError stops the loop; later tables are not
                    ' loaded and the status gets an error marker.
                    If isError Then
                        str = str & "!!!!有错误!!!!!"
                        GoTo gotofin
                    End If
                End If
            End If
        Next
gotofin:
        '--------------开始更新某些表的内容到数据表中---------------
        Try
            If str <> "" Then
                Call setVposShowXx(str)
            End If
            ' TableChanged runs for the configured tables only when every load succeeded.
            If isError = True Then Exit Sub
            For Each str In listTableNames
                TableChanged(str)
            Next
            Call WriteFile(_LogFile, "处理后的数据全部执行完毕:" & DateTime.Now.ToString(), "APP")
        Catch ex As Exception
            Call WriteFile(_LogFile, "【CheckAndRunMove】SyncData" & vbNewLine & ex.Message, "APP")
            If (Not ex.InnerException Is Nothing) Then
                Call WriteFile(_LogFile, "【Inner】" & vbNewLine & ex.InnerException.Message, "APP")

            End If
            ' Setting isError here makes SyncData record the run as failed.
            isError = True
        End Try

    End Sub

    ''' <summary>
    ''' Exports dTab to D:\Imports\&lt;sTableName&gt;.txt and appends it to the Access table of the
    ''' same name through the text driver, setting isError on any failure.
    ''' </summary>
    Private Sub MakeCSVAndRun(ByVal dTab As DataTable, ByVal sTableName As String)
        Dim bRet As Boolean = False
        Dim sPath As String = "D:\Imports"
        Dim strUni As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_Path & "\ParaSetup.ini", "unicode", "unicode", "N")
        Dim sImport As String = ""

        If My.Computer.FileSystem.DirectoryExists(sPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sPath)
        End If
        ' The encoding follows the "unicode" key in ParaSetup.ini: "Y" writes Unicode, anything
        ' else the system default code page, and the import query below must use the same choice.
        bRet = DataTable2CSV(dTab, sPath, sTableName, If(UCase(strUni) = "Y", System.Text.Encoding.Unicode, System.Text.Encoding.Default))
        '*****************************************************************************************************
        If bRet = False Then
            '出错了，进行处理，可以直接返回False或者继续执行，如果文件已经生成，则再删除对应的文件即可
            '最安全的方式就是进行删除
            Me.isError = True
            ' A failed export sets isError and removes any partial file so it cannot be imported
            ' later.
            If My.Computer.FileSystem.FileExists(sPath & "\" & sTableName & ".txt") Then
                My.Computer.FileSystem.DeleteFile(sPath & "\" & sTableName & ".txt")
            End If

        Else
            If UCase(strUni) = "Y" Then
                ' HDR=YES makes the first line of the file the column names, so the CSV header
                ' must match the Access columns; the Unicode variant adds CharacterSet=Unicode to
                ' match the export.
                sImport = "insert into " & sTableName _
                & " select * from [TEXT;HDR=YES;Database=" & sPath _
                & ";CharacterSet=Unicode].[" & sTableName & ".txt]"
            Else
                sImport = "insert into " & sTableName _
                & " select * from [TEXT;HDR=YES;Database=" & sPath _
                & ";].[" & sTableName & ".txt]"
            End If

            bRet = Acc.RunSqlIud(sImport)

            ' The text file is deleted whether or not the insert succeeded.
            If My.Computer.FileSystem.FileExists(sPath & "\" & sTableName & ".txt") Then
                My.Computer.FileSystem.DeleteFile(sPath & "\" & sTableName & ".txt")
            End If
            If bRet = False Then
                Me.isError = True
            End If
        End If
    End Sub

    '***************************************************
    '判断字符类型的函数
    '***************************************************
    Private Function getColType(ByVal otype As Type) As Boolean
        ' Returns True only for System.String, comparing the full type name without regard to
        ' case.
        Dim str As String = UCase(otype.ToString())

        If str = UCase("System.String") Then
            '判断字符型是非常重要的
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds a display string from obj by removing double quotes, single quotes, NUL, line feeds,
    ''' carriage returns and tabs; for example "A'b" followed by CR LF becomes "Ab". obj must not be
    ''' Nothing.
    ''' </summary>
    Private Function getStringValue(ByVal obj As Object) As String
        Dim str As String = obj.ToString()

        str = IIf(IsDBNull(str), "-", str)
        '这个仅用于显示，不能再打包的时候使用
        If str.Contains("""") Then
            str = Replace(str, """", "")
        End If
        If str.Contains("'") Then
            str = ReplaceExp(str, "'", "")
        End If
        If str.Contains("'"c) Then
            str = ReplaceExp(str, "'"c, "")
        End If
        If str.Contains(ControlChars.NullChar) Then
            str = ReplaceExp(str, ControlChars.NullChar, "")
        End If
        If str.Contains(ControlChars.Lf) Then
            str = ReplaceExp(str, ControlChars.Lf, "")
        End If
        If str.Contains(ControlChars.Cr) Then
            str = ReplaceExp(str, ControlChars.Cr, "")
        End If
        If str.Contains(ControlChars.Tab) Then
            str = ReplaceExp(str, ControlChars.Tab, "")
        End If
        ' A value that is empty or only spaces after cleaning is shown as "-".
        If str.Trim() = "" Then
            str = "-"
        End If
        Return str
    End Function

End Class
