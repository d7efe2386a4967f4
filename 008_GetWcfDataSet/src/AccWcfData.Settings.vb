Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports MicrocodeShared

Partial Public Class AccWcfData
    Implements WcfProxy.IService1Callback, IDisposable

    ''' <summary>
    ''' Fetches sUrl with sData appended as the query string by HTTP GET and returns the whole
    ''' response body as text. On any failure (timeout, name lookup, error status, read error) it
    ''' logs and returns a fixed fallback list instead of throwing. Both results share one shape:
    ''' entries separated by "!", each a display label, ";", a service address and a trailing ";".
    ''' </summary>
    Public Function GetUrlData(ByVal sUrl As String, ByVal sData As String) As String
        Dim Stream As Stream = Nothing
        Dim Reader As StreamReader = Nothing
        ' sData is appended verbatim, so callers must pass it already URL-encoded and without a
        ' leading "?".
        Dim request As HttpWebRequest = WebRequest.Create(sUrl & "?" & sData)
        Dim response As HttpWebResponse = Nothing
        Dim s As String
        ' The timeout is in milliseconds, so 30000 gives the response 30 seconds.
        request.Timeout = 30000
        Try
            response = request.GetResponse()
            Stream = response.GetResponseStream()
            Reader = New StreamReader(Stream)
            s = Reader.ReadToEnd()
            Return s
        Catch ex As Exception
            WriteFile(_LogFile, "◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆", "APP")
            WriteFile(_LogFile, "-> Get Data From www.datahub.example 失败 Error 使用默认设置给出IP地址!! <-", "APP")
            WriteFile(_LogFile, "◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆", "APP")

            ' The fallback server list keeps the same label;address;! layout as the downloaded
            ' text, so parsing code handles the error path the same way as a real download.
            Return "【中国万网（推荐）】;http://cloud-host.example/RemoteAccess.asmx;!【香港云解析(VPS)】;http://www.mirror-net.example/remoteaccess.asmx;!【中国万网(等待备案)】;http://www.mirror-com.example/remoteaccess.asmx;!【西部数码(主站)】;http://www.datahub.example/remoteaccess.asmx;"
        Finally
            ' Reader and response are closed on both success and failure; closing the reader also
            ' closes the response stream under it.
            If Not request Is Nothing Then
                request = Nothing
            End If
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
            If Not response Is Nothing Then
                response.Close()
            End If
        End Try
    End Function
    Public Property P_lag = "120000"

    ''' <summary>
    ''' This object is created by the SendMode constructor; WithEvents lets Handles clauses bind to
    ''' its events.
    ''' </summary>
    Private WithEvents Acc As DbFactory.DbFactory

    ''' <summary>
    ''' Reports the connection as online without any check and logs that on each call, so callers
    ''' relying on it never take an offline branch.
    ''' </summary>
    Private Function CheckOnLine() As Boolean
        WriteFile(_LogFile, "这里返回True永远认为在线!!", "APP")
        Return True
    End Function
    Private Function CheckInterNetOnLine() As Boolean
        Dim ModeOnline As Int32 = 1

        Dim ReturnOnline As Integer = InternetCheckConnection(CheckInterNetAddress, ModeOnline, 0)
        ' 0  不能连接   ,1  能连上 
        If ReturnOnline Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Pings ServerIp once. A host that does not answer gives False, and exceptions such as an
    ''' unresolvable or empty address are also turned into False.
    ''' </summary>
    Private Function CheckLanOnline() As Boolean
        Try
            Dim s = My.Computer.Network.Ping(ServerIp)
            Return s
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Makes sure a current task exists, in this order: keep an existing NowTask; otherwise promote
    ''' a queued NextTask, cloned and then cleared so it cannot be promoted twice; otherwise build a
    ''' fresh task in Data mode.
    ''' </summary>
    Private Sub CreateAutoTask()
        '任务流Nowtask 为空  可以从 Next里面取任务   如果Next为空就构建任务即可
        If NowTask Is Nothing = False Then '如果Nowtask已经存在   就没事儿
        Else
            If NextTask Is Nothing = False And NowTask Is Nothing = True Then
                NowTask = NextTask.clone()
                NextTask = Nothing
            ElseIf NextTask Is Nothing = True And NowTask Is Nothing = True Then
                CreateNowTask()
                NowTask.CreateTask(TaskClass.TaskMode.Data)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Decides whether a full rebuild is needed. Each of three triggers sets up a
    ''' StruAndParaAndData task and reports it on the status line: the database file was missing and
    ''' has just been created, the database has no tables, or a meGetALL.Ini flag file is present in
    ''' the setup folder.
    ''' </summary>
    Private Sub CheckAccDb()
        Acc.DbName = sDbName
        Dim AccCreateDb = False
        ' A freshly created file has no tables either, so the table check below also fires and the
        ' full-update steps run a second time.
        If Acc.CheckDbisExists() = False Then
            AccCreateDb = Acc.CreateDB()
            If AccCreateDb Then
                WriteFile(_LogFile, "【CheckAccDb】:发现商品数据库不存在!全部更新", "APP")
                CreateNowTask()
                NowTask.CreateTask(TaskClass.TaskMode.StruAndParaAndData)
                NowTask.MakeLastNy("")
                NowTask.MakeLastTime("")
                setVposShowXx("发现商品数据库不存在!全部更新")

            End If
        End If

        If Acc.CheckDbhaveTable() = False Then
            WriteFile(_LogFile, "【CheckAccDb】:发现商品数据库没有表信息!全部更新", "APP")
            CreateNowTask()
            NowTask.CreateTask(TaskClass.TaskMode.StruAndParaAndData)
            NowTask.MakeLastNy("")
            NowTask.MakeLastTime("")
            setVposShowXx("发现商品数据库没有表信息!全部更新")
        Else
            '发现强制GETALL的文件
            If My.Computer.FileSystem.FileExists(_Path + "\meGetALL.Ini") Then
                WriteFile(_LogFile, "【CheckAccDb】:发现强制更新!!", "APP")
                CreateNowTask()
                NowTask.CreateTask(TaskClass.TaskMode.StruAndParaAndData)
                NowTask.MakeLastNy("")
                NowTask.MakeLastTime("")
                setVposShowXx("得到指令!强制更新!!")
                My.Computer.FileSystem.DeleteFile(_Path + "\meGetALL.Ini")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Creates NowTask only when none exists and otherwise keeps the existing task. A caller that
    ''' then calls CreateTask therefore reconfigures the current task rather than getting a new one.
    ''' </summary>
    Private Sub CreateNowTask()
        If NowTask Is Nothing Then
            NowTask = New TaskClass(_WcfSetupFile)
        Else
            Return
        End If
    End Sub
    ''' <summary>
    ''' Creates the queued task lazily in the same way; both tasks are built from the same
    ''' _WcfSetupFile.
    ''' </summary>
    Private Sub CreateNextTask()
        If NextTask Is Nothing Then
            NextTask = New TaskClass(_WcfSetupFile)
        End If
    End Sub
    ''' <summary>
    ''' These path defaults all hang off the application base folder. Many of the properties below
    ''' are overwritten by MakePara, so their initial values only hold until the constructor runs.
    ''' </summary>
    Public Property _UpdatePath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Update\SeaPos"
    Public Property _Path As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Setup\"
    Public Property sXsFile = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "XsData\"
    Public Property sXsDbName As String = "XsShared.Mdb"

    Public Property sDataFile = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Data\"
    Public Property sDbName As String = "AccData.Mdb"
    Public Property sBackDbName As String = "AccDataAll.Mdb"
    Public Property ServerMode = "" '定义服务器模式  是连接MOM呢  还是连接本地ZIP呢

    Public Property ServerNy = ""
    Public Property ServerTime = ""
    Public Property dIpTable As Data.DataTable = Nothing
    Public Property NowTask As TaskClass = Nothing
    Public Property nSleep = 5
    ''' <summary>
    ''' Holds a task that waits until NowTask is free; CreateAutoTask moves it over.
    ''' </summary>
    Public Property NextTask As TaskClass = Nothing '零时寄存处
    Public Property _WcfSetupFile As String = ""
    Public Property _LogFile As String = ""
    Public Property isError As Boolean = False
    Public Property Wcfid As String = ""
    ''' <summary>
    ''' Both constructors run MakePara, whose ini default for Dbtype is "Sqlite", so when the key is
    ''' missing the effective value is Sqlite, not this initializer.
    ''' </summary>
    Public Property dbType As String = "Access"
    Public Property WcfName As String = ""
    Public Property En As String = ""
    Public Property Bz As String = ""
    Public Property No1 As String = ""
    Public Property SKJ As String = ""


    Public Property RemoteServer As String = ""

    Public Property WcfPort As String = ""
    Public Property ServerIp As String = ""

    Public Property EndIp As String = "LAN"
    Public Property WcfInstance As String = ""
    Public Property WcfMode As String = ""
    Public Property P_MarketId As String = ""

    Public Property GateWay = "End"
    Public Property sLogPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log"

    Public CheckInterNetAddress As String = ""
    Public Property _GetServerFromInternet As String = "Y"
    Public Property sDownLoadPath As String = "C:\Zip\Download"
    Public Property sDataPath As String = "d:\Zip\Data"

    ''' <summary>
    ''' These timeouts are reloaded from the [timeout] section. Where the ini default differs from
    ''' the initial value (VipOperationTimeout 30, CodsOperationTimeout 120), the ini default is
    ''' what takes effect.
    ''' </summary>
    Public Property VipReceiveTimeout As Int32 = 20
    Public Property VipSendTimeout As Int32 = 20
    Public Property VipOpenTimeout As Int32 = 10
    Public Property VipCloseTimeout As Int32 = 10
    Public Property VipOperationTimeout As Int32 = 15
    Public Property CodsReceiveTimeout As Int32 = 600
    Public Property CodsSendTimeout As Int32 = 600
    Public Property CodsOpenTimeout As Int32 = 20
    Public Property CodsCloseTimeout As Int32 = 20
    Public Property CodsOperationTimeout As Int32 = 600

    Public Property myCodsClient As WcfProxy.Service1Client = Nothing '连接服务器的客户端


    Public Property MeCallBack As New CallBack


    ''' <summary>
    ''' Loads settings only; this overload does not create Acc, only the SendMode overload does.
    ''' </summary>
    Public Sub New(ByVal sWcfSetupFile As String)

        _WcfSetupFile = sWcfSetupFile
        MakePara()
    End Sub

    ''' <summary>
    ''' Acc is built after MakePara because it needs dbType, _LogFile and the folder paths that
    ''' MakePara sets.
    ''' </summary>
    Public Sub New(ByVal sWcfSetupFile As String, ByVal oSendMode As SendMode)
        _WcfSetupFile = sWcfSetupFile
        MakePara()
        ' Any dbType other than "Access", in any case, selects SQLite.
        If UCase(dbType) = "ACCESS" Then
            Acc = New DbFactory.DbFactory(DbFactory.DbFactory.DbType.Access)
        Else
            Acc = New DbFactory.DbFactory(DbFactory.DbFactory.DbType.Sqlite)
        End If
        Acc._LogFile = _LogFile
        ' Progress messages from the database layer are routed to this class's setVposShowXx.
        Acc.setVposShowXx = New IAccSqliteInterFace.d_ShowPosXx(AddressOf setVposShowXx)
        Acc._mode = oSendMode
        ' Data mode works on Data\AccData.Mdb; every other mode works on XsData\XsShared.Mdb.
        If oSendMode = SendMode.Data Then
            Acc.Path = sDataFile
            Acc.DbName = sDbName
        Else
            Acc.Path = sXsFile
            Acc.DbName = sXsDbName
        End If


    End Sub

    ''' <summary>
    ''' Reads every setting from _WcfSetupFile: mostly section [wcf], EndIp from [host], timeouts
    ''' from [timeout] and the log path from [File]. It then creates the download/data folder and
    ''' the daily log folder. Each RIni call supplies the value used when the key is missing.
    ''' </summary>
    Private Sub MakePara()
        Wcfid = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "Wcfid", "默认ID")
        dbType = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "Dbtype", "Sqlite")
        WcfName = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "WcfName", "默认名称")
        En = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "en", "EVLETEC")
        Bz = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "Bz", "SC")
        No1 = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "No1", "默认")
        SKJ = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "SKJ", "0001")
        RemoteServer = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "RemoteServer", "")
        WcfPort = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "WcfPort", "8525")
        ServerIp = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "ServerIp", "192.168.0.1")
        WcfInstance = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "WcfInstance", "WcfCodsV2")
        WcfMode = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "WcfMode", "Local")
        P_MarketId = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "P_MarketId", "")
        EndIp = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "host", "EndIp", "")
        CheckInterNetAddress = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "InterNetAddress", "www.baidu.com")
        _GetServerFromInternet = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "GetServerFromInternet", "N")
        GateWay = UCase(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "wcf", "Gateway", "End"))
        ' setDefault replaces zero, negative or non-numeric timeout entries with the built-in
        ' number.
        VipReceiveTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "VipReceiveTimeout", "20"), 20)
        VipSendTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "VipSendTimeout", "20"), 20)
        VipOpenTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "VipOpenTimeout", "10"), 10)
        VipCloseTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "VipCloseTimeout", "10"), 10)
        VipOperationTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "VipOperationTimeout", "30"), 30)
        CodsReceiveTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "CodsReceiveTimeout", "600"), 600)
        CodsSendTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "CodsSendTimeout", "600"), 600)
        CodsOpenTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "CodsOpenTimeout", "20"), 20)
        CodsCloseTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "CodsCloseTimeout", "20"), 20)
        CodsOperationTimeout = setDefault(MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "timeout", "CodsOperationTimeout", "120"), 120)

        sLogPath = MicrocodeStrIoClass.GetS.RIni(_WcfSetupFile, "File", "sLogPath", "@Path/Log")
        ' Expands the default "@Path/Log" to "<application base>Log".
        sLogPath = ReplPath(sLogPath)
        ' The download and data paths are the same folder, Gx\<Bz>\<No1><SKJ> under the
        ' application base; with all defaults that is Gx\SC\默认0001.
        sDownLoadPath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Gx\" + Bz + "\" + No1 + SKJ
        If Not My.Computer.FileSystem.DirectoryExists(sDownLoadPath) Then
            My.Computer.FileSystem.CreateDirectory(sDownLoadPath)
        End If
        sDataPath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Gx\" + Bz + "\" + No1 + SKJ
        If Not My.Computer.FileSystem.DirectoryExists(sDataPath) Then
            My.Computer.FileSystem.CreateDirectory(sDataPath)
        End If

        If Not My.Computer.FileSystem.DirectoryExists(sLogPath + "\" + Format(Date.Now, "yyyyMMdd")) Then
            My.Computer.FileSystem.CreateDirectory(sLogPath + "\" + Format(Date.Now, "yyyyMMdd"))
        End If
        ' The log file name is fixed when the object is built, as
        ' <sLogPath>\<yyyyMMdd>\<yyyyMMdd>.Log, so a long-running instance keeps writing to the
        ' file for the day it started.
        _LogFile = sLogPath + "\" + Format(Date.Now, "yyyyMMdd") + "\" + Format(Date.Now, "yyyyMMdd") + ".Log"

    End Sub
    ''' <summary>
    ''' Val reads the leading number and ignores the rest. "45s" gives 45, while "abc" gives 0 and
    ''' "-3" gives -3, and both of those fall back to ndefault.
    ''' </summary>
    Private Function setDefault(ByVal sValue As String, ByVal ndefault As Int32) As Int32
        If Val(sValue) <= 0 Then
            Return ndefault
        Else
            Return Val(sValue)
        End If
    End Function
    Private Function ReplPath(ByVal sFile As String, Optional ByVal dReplSystemPatha As Boolean = True) As String
        Dim s As String = sFile
        If dReplSystemPatha = True Then
            s = ReplaceExp(s, "@path/", System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
        End If

        s = ReplaceExp(s, "@Wcfid", Wcfid)
        s = ReplaceExp(s, "@Wcfmode", WcfMode)
        s = ReplaceExp(s, "@Bz", Bz)
        s = ReplaceExp(s, "@No1", No1)

        Return s
    End Function
    ''' <summary>
    ''' Builds only the head of an INSERT, such as "Insert into T([Id],[Name])", and as a side
    ''' effect fills ColType per column. ColType must already hold at least dTab.Columns.Count
    ''' entries; True means MakeRunAllInsert writes that column quoted.
    ''' </summary>
    Public Function Make_Insert(ByVal sTabName As String, ByVal dTab As DataTable, ByRef ColType As Boolean()) As String
        Dim i As Int16
        Dim sTmpCol As String
        Dim sCol As String = ""
        Dim sVal As String = ""
        For i = 0 To dTab.Columns.Count - 1
            ColType(i) = getColType(dTab.Columns(i).DataType) '数字类型的字段无需引号    字符串类型的需要

            sTmpCol = "[" + dTab.Columns(i).ColumnName + "]"
            sCol = sCol & sTmpCol & ","
        Next
        ' Drops the trailing comma; a table with no columns gives "()".
        If sCol.Length <> 0 Then
            sCol = Mid(sCol, 1, sCol.Length - 1)
        End If
        Return "Insert into " & sTabName & "(" & sCol & ")"
    End Function
    ''' <summary>
    ''' Appends every row of dtOutData to table TableNm in the Access file at DBPath through DAO,
    ''' matching columns by name. Errors are logged and swallowed, so rows added before a failure
    ''' stay in the table.
    ''' </summary>
    Public Sub BulkExportToAccess(ByVal dtOutData As DataTable, ByVal DBPath As String, ByVal TableNm As String)
        Dim objDbEngine As DAO.DBEngine
        Dim rs As DAO.Recordset = Nothing
        Dim objDB As DAO.Database = Nothing
        Dim Fld As DAO.Field()
        objDbEngine = New DAO.DBEngineClass()
        Dim TransCount As Integer = 0
        Dim TotalCount As Integer = dtOutData.Rows.Count
        Dim bFalg = False
        Try
            objDB = objDbEngine.OpenDatabase(DBPath)
            rs = objDB.OpenRecordset(TableNm)
            ReDim Fld(dtOutData.Columns.Count - 1)

            For I = 0 To dtOutData.Rows.Count - 1
                rs.AddNew()
                For J = 0 To dtOutData.Columns.Count - 1
                    ' Field objects are looked up once, on the first row, and reused for all later
                    ' rows; every DataTable column must exist in the target table.
                    If bFalg = False Then
                        Fld(J) = rs.Fields(dtOutData.Columns(J).ColumnName)
                    End If
                    If getColType(dtOutData.Columns(J).DataType) = True Then
                        Fld(J).Value = getStringValue(dtOutData.Rows(I)(J))
                    Else
                        Fld(J).Value = MicrocodeStrIoClass.GetS.CNT(dtOutData.Rows(I)(J))
                    End If
                Next
                ' Update(1) commits the newly added row with the regular update type.
                rs.Update(1)
                bFalg = True

                TransCount = TransCount + 1
                setVposShowXx("全部整理:" & TableNm & "(" & TransCount.ToString & "/" & TotalCount.ToString & ")")
            Next
            Return
        Catch ex As Exception
            WriteFile(_LogFile, "【MakeRunAllInsert】SynRunSqlMoRe cData" + vbCrLf + ex.Message, "APP")
            If ex.InnerException Is Nothing = False Then
                WriteFile(_LogFile, "【Inner】" + vbCrLf + ex.InnerException.Message, "APP")
            End If
            Return
        Finally
            If rs IsNot Nothing Then
                rs.Close()
            End If
            If objDB IsNot Nothing Then
                objDB.Close()
            End If
            ' The COM engine is released even after a failure.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objDbEngine)
            objDbEngine = Nothing
        End Try
        '建立完毕
    End Sub
    ''' <summary>
    ''' Builds one complete INSERT per row and runs them as one batch through Acc.RunSqlMore,
    ''' returning "" on success or the exception message. Example: numeric Id and text Name with row
    ''' 5 and A"b gives Insert into T([Id],[Name]) values (&lt;CNT of 5&gt;,"A""b").
    ''' </summary>
    Public Function MakeRunAllInsert(ByVal sTableName As String, ByVal dTab As DataTable) As String
        Dim dtRun As DataTable = Nothing
        Dim sbInsert As System.Text.StringBuilder
        Dim dRowsCT As Boolean() '表示字段是否需要引号括起来的  
        Dim bFalg = False
        Dim sRunSql As String = ""
        sbInsert = New System.Text.StringBuilder
        dtRun = Acc.CreateRunSqlTable()
        Dim nColNo As Int64 = 0
        Dim nTransCount As Int64 = 0
        Dim sPre As String
        Dim sExpin As String = ""
        Dim itotal As Int32
        ' A VB array bound is the upper index, so this array has Columns.Count+1 slots, enough for
        ' Make_Insert to fill.
        dRowsCT = New Boolean(dTab.Columns.Count) {}
        Dim sDeng As String = ","
        itotal = dTab.Rows.Count
        Dim sIns As String = Make_Insert(sTableName, dTab, dRowsCT)

        For Each dr As DataRow In dTab.Rows
            sPre = ""
            nColNo = 0
            nTransCount = nTransCount + 1
            sbInsert = New System.Text.StringBuilder
            setVposShowXx("全部整理:" & sTableName & "(" & nTransCount.ToString & "/" & itotal.ToString & ")") '调用设置状态的函数

            For Each dc As DataColumn In dTab.Columns
                ' nColNo walks the columns in the same order Make_Insert used to fill dRowsCT.
                If dRowsCT(nColNo) = True Then
                    sExpin = QuoteSqlText(getStringValue(dr(dc.ColumnName)))
                    sbInsert.Append(sPre).Append(sExpin)
                Else
                    sExpin = CStr(MicrocodeStrIoClass.GetS.CNT(dr(dc.ColumnName)))
                    sbInsert.Append(sPre).Append(sExpin)
                End If
                sPre = sDeng
                nColNo = nColNo + 1
            Next
            sRunSql = sIns & " values (" & sbInsert.ToString & ")"
            Dim drRun As DataRow = dtRun.NewRow()
            drRun("Runsql") = sRunSql
            dtRun.Rows.Add(drRun)
        Next
        dtRun.AcceptChanges()
        Try
            Acc.RunSqlMore(dtRun)
        Catch ex As Exception
            WriteFile(_LogFile, "【MakeRunAllInsert】SynRunSqlMoRe cData" + vbCrLf + ex.Message, "APP")
            If ex.InnerException Is Nothing = False Then
                WriteFile(_LogFile, "【Inner】" + vbCrLf + ex.InnerException.Message, "APP")
            End If
            Return ex.Message
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Produces both an INSERT and an UPDATE for one row. Only String columns are quoted, with
    ''' single quotes and with any single quote inside removed; every other type goes through CNT.
    ''' sWhere is appended verbatim, so it must carry its own "Where". Example: Code A'1 on table T
    ''' gives Insert into T([Code]) Values ('A1') and update T Set [Code]='A1' plus sWhere.
    ''' </summary>
    Public Sub Make_Insert_Update(ByVal sTabName As String, ByVal dRow As DataRow, ByRef sInsert As String, ByRef sUpdate As String, ByVal sWhere As String)

        Dim i As Int16
        Dim sTmpCol, sTmpValue As String
        Dim sCol, sValue As String
        sCol = ""
        sValue = ""
        Dim VarTyp As String
        Dim sUtypeValue As String = ""
        For i = 0 To dRow.Table.Columns.Count - 1
            VarTyp = "N" '默认到数字类型
            Select Case dRow.Table.Columns(i).DataType.ToString
                Case Is = "System.Decimal"
                    VarTyp = "N"
                Case Is = "System.String"
                    VarTyp = "V"
                Case Is = "System.Double"
                    VarTyp = "N"
                Case Else
                    VarTyp = "N"
            End Select

            sTmpCol = "[" + dRow.Table.Columns(i).ColumnName + "]"
            sCol = sCol & sTmpCol & ","

            If VarTyp = "V" Then '字符类型需要变更引号
                sTmpValue = "'" & MakeSqlString(MicrocodeStrIoClass.GetS.CVT(dRow(i))) & "'"
            Else
                sTmpValue = MicrocodeStrIoClass.GetS.CNT(dRow(i))
            End If

            sValue = sValue & sTmpValue & ","
            sUtypeValue = sUtypeValue & sTmpCol & "=" & sTmpValue & ","
        Next
        If sValue.Length <> 0 Then
            sValue = Mid(sValue, 1, sValue.Length - 1)
        End If

        If sCol.Length <> 0 Then
            sCol = Mid(sCol, 1, sCol.Length - 1)
        End If

        If sUtypeValue.Length <> 0 Then
            sUtypeValue = Mid(sUtypeValue, 1, sUtypeValue.Length - 1)
        End If

        sInsert = "Insert into " & sTabName & "(" & sCol & ") Values (" & sValue & ")"
        sUpdate = "update " & sTabName & " Set " & sUtypeValue & " " & sWhere

    End Sub
    ''' <summary>
    ''' Wraps the value in double quotes and doubles any inner ones; Nothing becomes an empty quoted
    ''' pair.
    ''' </summary>
    Private Function QuoteSqlText(ByVal sValue As String) As String
        Return """" & If(sValue, "").Replace("""", """""") & """"
    End Function
    ''' <summary>
    ''' Removes every single quote rather than escaping it, so O'Neil is stored as ONeil.
    ''' </summary>
    Private Function MakeSqlString(ByVal sString As String) As String
        '去掉单引号
        Dim sReturnS As String = sString
        sReturnS = ReplaceExp(sReturnS, "'", "")
        Return sReturnS
    End Function
    ''' <summary>
    ''' Splits at the first separator. Mid is 1-based, so for "dd=65" ipos is 2, sP is the first two
    ''' characters "dd", and sV starts at position 4 and gives "65". Without a separator both come
    ''' back empty.
    ''' </summary>
    Private Sub GetPv(ByVal sString As String, ByRef sP As String, ByRef sV As String, Optional sSplit As String = "=")
        '拆分 Pv("dd=65")  P="dd"
        Dim ipos As Int16 = 0
        ipos = sString.IndexOf(sSplit)
        If ipos <= -1 Then
            sV = ""
            sP = ""
        Else

            sP = Mid(sString, 1, ipos).Trim
            sV = Mid(sString, ipos + 2, sString.Length - ipos).Trim
            If sV Is Nothing Then
                sV = ""
            End If

        End If
    End Sub

    ''' <summary>
    ''' patrn is a regular expression, not literal text; every match anywhere in the string is
    ''' replaced, ignoring case.
    ''' </summary>
    Private Function ReplaceExp(ByVal srcstr As Object, ByVal patrn As Object, ByVal replStr As Object) As String
        '1、2、3个参数均为字符串，分别为原字符串，搜索模式字符串，替换字符串。 
        Dim Reg As New Regex("", RegexOptions.IgnoreCase)
        Return Reg.Replace(srcstr, patrn, replStr, RegexOptions.IgnoreCase)
    End Function

End Class
