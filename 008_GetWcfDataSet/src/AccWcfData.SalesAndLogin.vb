Imports System.Data.SqlClient
Imports System.Text
Imports WcfProxy
Imports System.ServiceModel
Imports System.IO
Imports DbFactory
Imports MicrocodeShared
Imports MicrocodeShared.MicrocodeStrIoClass
Imports System.Net

Imports IAccSqliteInterFace

Partial Public Class AccWcfData
    Implements IService1Callback, IDisposable

    ''' <summary>
    ''' Returns True when sList is blank or equals ALL in any case, so an empty filter admits every
    ''' value. Otherwise sList is a comma-separated list whose items are single codes or "start-end"
    ''' ranges, all matched case-insensitively through UCase. Ranges compare as strings, so with
    ''' "A10-A20" the value "a15" passes but "A9" fails, because "A9" sorts after "A20". A null sIn
    ''' is rejected only once the list is known to be non-blank.
    ''' </summary>
    Private Function CheckInList(ByVal sList As String, ByVal sIn As String) As Boolean
        Dim MyRange() As String = Nothing
        Dim s1 As String = ""
        Dim e1 As String = ""

        If sList.Trim = "" Then Return True
        If UCase(sList) = "ALL" Then Return True
        If sList.Trim = "" Then Return False
        If sIn Is Nothing Then Return False

        Dim fList() As String = sList.Split(",")

        For Each MyS As String In fList
            ' An item with more than one dash uses only its first two parts, so "A-B-C" is treated
            ' as the range A to B.
            MyRange = MyS.Split("-")
            If MyRange.Length > 1 Then
                s1 = UCase(MyRange(0))
                e1 = UCase(MyRange(1))

                ' Both bounds are inclusive, so the endpoints themselves match.
                If UCase(sIn) >= s1 And UCase(sIn) <= e1 Then
                    Return True
                End If
            Else
                If UCase(sIn) = UCase(MyS) Then
                    Return True
                End If
            End If
        Next
        Return False

    End Function
    ''' <summary>
    ''' Expects dSet to hold a table named Xs and returns its row count.
    ''' </summary>
    Private Function getXsCount(ByVal dSet As DataSet) As Integer

        Return dSet.Tables("Xs").Rows.Count

    End Function
    ''' <summary>
    ''' Records the pending sales count in DataChanged.Ini under [Count] Xs. [Send] canSend becomes
    ''' "True" only for a positive count, so zero or a negative value is stored as nothing to send.
    ''' </summary>
    Private Sub setXsCount(ByVal nCount As Integer)

        Dim sFileName As String = _Path + "DataChanged.Ini"
        GetS.WIni(sFileName, "Count", "Xs", nCount.ToString)
        If nCount > 0 Then
            GetS.WIni(sFileName, "Send", "canSend", "True")
        Else
            GetS.WIni(sFileName, "Send", "canSend", "False")
        End If
    End Sub
    ''' <summary>
    ''' Stores message text under [Message] Show in the same DataChanged.Ini file that setXsCount
    ''' writes.
    ''' </summary>
    Private Sub setVposShowXx(ByVal sString As String)
        Dim sFileName As String = _Path + "DataChanged.Ini"
        GetS.WIni(sFileName, "Message", "Show", sString)

    End Sub
    ''' <summary>
    ''' StartSendXs writes "Y" here when the server refuses an upload and writes an empty string
    ''' once a reply is accepted, which is what HaveErrorShowXx reads.
    ''' </summary>
    Private Sub setErrorShowXx(ByVal sString As String)
        Dim sFileName As String = _Path + "DataChanged.Ini"
        GetS.WIni(sFileName, "Message", "Error", sString)

    End Sub
    Private Function HaveErrorShowXx() As Boolean
        Dim sFileName As String = _Path + "DataChanged.Ini"
        Dim s As String = GetS.RIni(sFileName, "Message", "Error", "")
        ' Whitespace-only text counts as no error.
        If s.Trim <> "" Then Return True
        Return False
    End Function


    ''' <summary>
    ''' Counts xs rows whose spno is not CHG_SKY through Acc.RunOneOne and stores the count. Val
    ''' turns a non-numeric result into 0, which also clears canSend. StartSendXs calls this from
    ''' its Finally block, so the stored count reflects whatever rows remain after a send attempt.
    ''' </summary>
    Public Sub GetAccXsCount()
        Dim n As Integer = CType(Val(Acc.RunOneOne("select count(*) from xs where (spno<>'" & "CHG_SKY" & "' )", "N")), Integer)
        setXsCount(n)

    End Sub
    Private Sub checkHaveData(ByVal dSet As DataSet)
        '检查dSet中是否有空的表，如果有就去掉
        If dSet Is Nothing Then Exit Sub
        Dim nCount As Integer = dSet.Tables.Count - 1

        ' Walks the tables backwards so RemoveAt does not shift indexes still to be visited; a
        ' forward loop would skip the table that follows each removal.
        For n As Integer = nCount To 0 Step -1
            If dSet.Tables(n).Rows.Count <= 0 Then
                dSet.Tables.RemoveAt(n)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uploads pending sales. It builds one batched query that reads a capped number of rows from
    ''' each table Acc.getTables names, drops the empty tables, and compresses the rest. It then
    ''' sends the result through AcceptXs and runs the statements the server returns in ReturnTab
    ''' against the local database. Once execution reaches the Try block, the Finally block disposes
    ''' both DataSets and recounts the xs rows.
    ''' </summary>
    Public Sub StartSendXs(ByVal sDogId As String)
        Dim yyyy As Byte()
        Dim d As Byte()
        ' Stops before any query is built when the local database is missing.
        If Acc.CheckDbisExists = False Then
            WriteFile(_LogFile, "【上传销售数据】数据库不存在" & vbNewLine & Acc.Path & "\" & Acc.DbName, "APP")
            Return
        End If
        Dim sTables As String = Acc.getTables
        Dim Sql As String = ""
        Dim nHeight As String = ""
        Dim strOder As String = " order by ny,ctime "
        Dim nSelectTop As Int16
        ' Each table gets its own SELECT, capped by GetSelectTop. Only XS is ordered by ny,ctime,
        ' so the other tables return an unordered subset. MySQL uses LIMIT 0,n and the other
        ' engines use TOP n. With tables "xs,pay" and default caps, Sql becomes "select Top 100 *
        ' from xs  order by ny,ctime ;select Top 100 * from pay;".
        For Each sTableX As String In sTables.Split(",")
            nSelectTop = GetSelectTop(sTableX)
            nHeight = nSelectTop.ToString
            strOder = ""
            If UCase(sTableX) = "XS" Then strOder = "  order by ny,ctime "
            If Acc.meType = DbFactory.DbFactory.DbType.MySqlType Then
                Sql = Sql & "select  * from " & sTableX & strOder & " Limit 0," & nHeight & ";"
            Else
                Sql = Sql & "select Top " & nHeight & " * from " & sTableX & strOder & ";"
            End If

        Next
        If Sql.Length > 0 Then
            ' Strips the trailing semicolon so the batch ends on a statement.
            Sql = Mid(Sql, 1, Sql.Length - 1)
        End If

        Dim bHaveData As Boolean = False
        Dim ds As DataSet = Nothing
        Dim dToAccWrite As DataSet = Nothing

        ' The split table list supplies one name per SELECT, in the same order as the statements
        ' in Sql.
        dToAccWrite = Acc.getDataSet(Sql, sTables.Split(","))
        checkHaveData(dToAccWrite)
        bHaveData = False
        yyyy = Nothing
        ds = Nothing
        ' Zero tables here means every table was empty. This returns before setXsCount(0) is
        ' reached, so the stored count is left unchanged.
        If dToAccWrite.Tables.Count <= 0 Then
            WriteFile(_LogFile, "销售数据集合TableCount<=0", "APP")
            Return
        End If

        For Each dTable As DataTable In dToAccWrite.Tables
            If dTable.Rows.Count > 0 Then
                bHaveData = True
                Exit For
            End If
        Next

        If bHaveData = False Then
            setXsCount(0)
            WriteFile(_LogFile, "销售数据集合没有可同步的数据!", "APP")
            Return
        Else
            d = ZipDataSet(dToAccWrite)
        End If

        Try
            If d Is Nothing Then
                WriteFile(_LogFile, "销售集合Nothing!", "APP")
                WriteFile(_LogFile, Sql, "APP")
                Return
            End If

            WriteFile(_LogFile, "登陆服务器!!!", "APP")
            ' StartLogin sets myCodsClient only on a successful connection. A Nothing client means
            ' no server was reached, and this Return still runs the Finally block.
            StartLogin("")
            If myCodsClient Is Nothing Then Return

            WriteFile(_LogFile, "发送销售数据帧...", "APP") '发送销售帧
            ' The identity argument joins Wcfid, WcfName and sDogId with commas. Bz, No1, SKJ and
            ' GateWay are passed alongside it.
            yyyy = myCodsClient.AcceptXs(d, Wcfid & "," & WcfName & "," & sDogId, Bz, No1, SKJ, GateWay)
            CloseClient()
            If yyyy Is Nothing Then
                WriteFile(_LogFile, "登陆失败!!!", "APP")
                Return
            Else
                WriteFile(_LogFile, "发送销售数据帧(成功!!)...", "APP")
            End If
            ' A reply of 100 bytes or fewer is first read as text in the system default encoding,
            ' and its first character selects a status. T, D, X, Z and C each show a message, set
            ' the error flag and return before any local update. J only shows a day-end reminder
            ' and falls through, so the reply is still unpacked as a compressed DataSet.
            If yyyy.Length <= 100 Then

                Dim MyS As String = System.Text.Encoding.Default.GetString(yyyy)
                ' An empty reply gives an empty first character, which matches no status code and
                ' falls through to unpacking.
                Dim backChar As String = Mid(MyS, 1, 1)
                If backChar = "T" Then
                    setVposShowXx("服务器阻止上传销售!!" & DateTime.Now.ToString)
                    setErrorShowXx("Y")
                    WriteFile(_LogFile, "服务器阻止上传销售" & DateTime.Now.ToString, "APP")
                    Return
                End If

                If backChar = "D" Then
                    setVposShowXx("服务器【安全注册】失败,不能上传销售数据!!" & DateTime.Now.ToString)

                    setErrorShowXx("Y")
                    WriteFile(_LogFile, "服务器【安全注册】失败!!不能上传销售数据" & DateTime.Now.ToString, "APP")
                    Return

                End If

                If backChar = "X" Then
                    setVposShowXx("服务器已经停止【安全设备】的使用请联系公司!!" & DateTime.Now.ToString)

                    setErrorShowXx("Y")
                    WriteFile(_LogFile, "服务器已经停止【安全设备】的使用请联系公司!!" & DateTime.Now.ToString, "APP")
                    Return
                End If

                If backChar = "Z" Then
                    setVposShowXx("不能发现【安全设备】!!" & DateTime.Now.ToString)

                    setErrorShowXx("Y")
                    WriteFile(_LogFile, "不能发现【安全设备】!!" & DateTime.Now.ToString, "APP")
                    Return
                End If

                If backChar = "C" Then
                    setVposShowXx("不能发现【安全设备】!!" & DateTime.Now.ToString)

                    setErrorShowXx("Y")
                    WriteFile(_LogFile, "不能发现【安全设备】!!" & DateTime.Now.ToString, "APP")
                    Return
                End If

                If backChar = "J" Then
                    setVposShowXx("请进行昨天的日结工作." & DateTime.Now.ToString)
                    setErrorShowXx("Y")
                    WriteFile(_LogFile, "请进行昨天的日结工作." & DateTime.Now.ToString, "APP")
                End If
            End If


            ' Reached for long replies and for short replies not refused above; the error flag is
            ' cleared before unpacking.
            setErrorShowXx("")
            WriteFile(_LogFile, "反序列化反馈数据帧...", "APP")
            ds = GetZipSDataSet(yyyy)
            WriteFile(_LogFile, "同步本地集销售数据...", "APP")
            ' A reply without a ReturnTab table fails here and is handled by the Catch block. An
            ' empty ReturnTab is only logged, and nothing is changed locally.
            If ds.Tables("ReturnTab").Rows.Count > 0 Then
                Acc.RunSqlMore(ds.Tables("ReturnTab"))
            Else
                WriteFile(_LogFile, "【StartSendXs】传递销售,服务器返回空白集,表示服务器没有完成写入工作(全部数据没有写入)!", "APP")
            End If
            '更新数据集合变动记事
            Dim sFileName1 As String = _Path + "DataChanged.Ini"

            ' [TableChanged] SendXs is set to OK only when execution gets here without an
            ' exception.
            GetS.WIni(sFileName1, "TableChanged", "SendXs", "OK")
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【StartSendXs】" + vbNewLine + ex.Message, "APP")
            If ex.InnerException Is Nothing = False Then WriteFile(_LogFile, "【Inner】StartSendXs" + vbNewLine + ex.InnerException.Message, "APP")

        Finally
            CloseClient()
            If ds Is Nothing = False Then ds.Dispose()
            If dToAccWrite Is Nothing = False Then
                dToAccWrite.Dispose()
            End If
            ' Recounts from the database rather than from the sent DataSet, so rows the server's
            ' statements removed are no longer counted.
            GetAccXsCount()

        End Try
    End Sub

    ''' <summary>
    ''' Forwards an already compressed sales DataSet to AcceptXs with caller-supplied identity
    ''' fields. Returns the raw reply, or Nothing when login fails or the call throws.
    ''' </summary>
    Public Function SendXsFromDream2(ByVal dZipSet() As Byte, ByVal sWcfInfo As String, ByVal sBz As String, ByVal sSc As String, ByVal sSkj As String, ByVal sGateway As String) As Byte()
        Dim dBack As Byte()

        WriteFile(_LogFile, "开始传递销售数据...", "APP")
        StartLogin("")

        If myCodsClient Is Nothing Then Return Nothing

        Try
            dBack = myCodsClient.AcceptXs(dZipSet, sWcfInfo, sBz, sSc, sSkj, GateWay)

            CloseClient()
            Return dBack
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【SendXsFromDream2】" + vbNewLine + ex.Message, "APP")
            If ex.InnerException Is Nothing = False Then WriteFile(_LogFile, "【Inner】" + vbNewLine + ex.InnerException.Message, "APP")
            WriteFile(_LogFile, "Dream2!!Error", "APP")

            Return Nothing
        Finally
            CloseClient()
        End Try


    End Function
    ''' <summary>
    ''' Reads the per-table row cap from [XsSelectTop] in ParaSetup.Ini, defaulting to 100. Val
    ''' turns non-numeric text into 0, which produces TOP 0 or LIMIT 0,0 and reads no rows from that
    ''' table.
    ''' </summary>
    Private Function GetSelectTop(ByVal sTableName As String) As Int16
        Dim nHeight As String = ""
        nHeight = GetS.RIni(_Path + "ParaSetup.Ini", "XsSelectTop", sTableName, "100")
        Return Val(nHeight)

    End Function
    Private Function StartLogin(Optional ByVal sMode As String = "") As Boolean

        If CheckOnLine() = False Then
            WriteFile(_LogFile, "", "APP")
            WriteFile(_LogFile, "【网络监测不在线!!】", "APP")
            WriteFile(_LogFile, "WcfMode=" + WcfMode, "APP")
            WriteFile(_LogFile, "Lan=监测本地局域网Ip为:" + ServerIp, "APP")
            WriteFile(_LogFile, "如果是监测局域网,可以适当更改局域网服务端Ip地址,现在是:" + ServerIp, "APP")
            WriteFile(_LogFile, "LanEnd=监测InterNet,监测地址为:" + CheckInterNetAddress, "APP")
            WriteFile(_LogFile, "如果是监测Internet在线可以适当更改InterNetAddress属性,现在是:" + CheckInterNetAddress, "APP")
            WriteFile(_LogFile, "", "APP")
            Return False
        End If
        Dim bSuccess As Boolean = False
        If _GetServerFromInternet = "Y" Then
            bSuccess = GetMarkServer("")
        Else
            Dim sLocalIp As String = ""

            sLocalIp = "net.tcp://" & ServerIp & ":" & WcfPort & "/" & WcfInstance

            bSuccess = LoginServer(sLocalIp, "本地保留", sMode)
        End If

        Return bSuccess

    End Function


    ''' <summary>
    ''' Wraps CreateClient with logging and a status message whose wording depends on whether
    ''' WcfMode is LOCAL. The result comes from myCodsClient rather than bb; the two agree because
    ''' CreateClient leaves the client Nothing whenever it returns False.
    ''' </summary>
    Private Function LoginServer(ByVal sRemoteServer As String, ByVal sName As String, ByVal sMode As String) As Boolean

        Try

            Dim bb As Boolean = CreateClient(sRemoteServer, sMode)
            If bb = True Then
                WriteFile(_LogFile, "【LoginServer】登陆成功,保存可以使用的EndPoint->" + sRemoteServer, "APP")
                WriteFile(_LogFile, "【LoginServer】登陆成功使用的EndPoint=" + sRemoteServer, "APP")

            Else
                WriteFile(_LogFile, "登陆不成功!!->" + sRemoteServer, "APP")
                WriteFile(_LogFile, "登陆不成功!!EndPoint=" + sRemoteServer, "APP")
                If UCase(WcfMode) = "LOCAL" Then
                    setVposShowXx("收款机不能连接后台电脑(" & sRemoteServer & ")")
                Else
                    setVposShowXx("登陆服务器失败(" & sRemoteServer & ")")
                End If
            End If

            If myCodsClient Is Nothing = False Then

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            CloseClient()
            setVposShowXx("LoginServer 异常")
            WriteFile(_LogFile, "【LoginServer】" + vbNewLine + ex.Message, "APP")
            If ex.InnerException Is Nothing = False Then WriteFile(_LogFile, "【Inner】" + vbNewLine + ex.InnerException.Message, "APP")
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Begins by closing any previous client, then builds an unsecured NetTcpBinding with its
    ''' message and reader quotas raised to Int32.MaxValue and transaction flow enabled. VIP mode
    ''' takes its timeouts, in seconds, from the Vip* properties. Any other mode uses 40-minute
    ''' send, receive and operation timeouts and 30-minute open and close timeouts.
    ''' </summary>
    Private Function CreateClient(ByVal sRemoteServer As String, ByVal sMode As String) As Boolean
        CloseClient()

        context = New InstanceContext(MeCallBack)

        Dim bind As New NetTcpBinding
        Try
            bind.Security.Mode = SecurityMode.None
            bind.ReaderQuotas.MaxArrayLength = 2147483647
            bind.MaxReceivedMessageSize = 2147483647
            bind.ReaderQuotas.MaxStringContentLength = 2147483647
            bind.ReaderQuotas.MaxBytesPerRead = 2147483647
            bind.ReaderQuotas.MaxDepth = 32

            bind.TransactionFlow = True
            bind.TransactionProtocol = TransactionProtocol.WSAtomicTransactionOctober2004

            Select Case UCase(sMode)
                Case "VIP"
                    bind.ReceiveTimeout = New TimeSpan(0, 0, Me.VipReceiveTimeout)
                    bind.SendTimeout = New TimeSpan(0, 0, Me.VipSendTimeout)
                    bind.OpenTimeout = New TimeSpan(0, 0, Me.VipOpenTimeout)
                    bind.CloseTimeout = New TimeSpan(0, 0, Me.VipCloseTimeout)

                Case Else
                    bind.ReceiveTimeout = New TimeSpan(0, 40, 0)
                    bind.SendTimeout = New TimeSpan(0, 40, 0)
                    bind.OpenTimeout = New TimeSpan(0, 30, 0)
                    bind.CloseTimeout = New TimeSpan(0, 30, 0)

            End Select

            myCodsClient = New Service1Client(context, bind, New EndpointAddress(sRemoteServer))

            Select Case UCase(sMode)
                Case "VIP"
                    myCodsClient.InnerChannel.OperationTimeout = New TimeSpan(0, 0, Me.VipOperationTimeout)

                Case Else
                    myCodsClient.InnerChannel.OperationTimeout = New TimeSpan(0, 40, 0)
            End Select

            ' The client counts as connected only after the test() round trip succeeds, following
            ' a pause of nSleep milliseconds. Any failure, including a timeout, goes to the Catch
            ' block, so RemoteServer and the saved endpoint change only on success.
            Threading.Thread.Sleep(nSleep)
            myCodsClient.test()
            System.Transactions.Transaction.Current = Nothing ' Mono's, see CloseClient: no later call on this thread joins it
            RemoteServer = sRemoteServer
            SaveOkLogin()

            Return True
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "创建服务登陆失败!" + vbNewLine + ex.Message, "APP")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when no client exists, so callers invoke it freely, even several times in one
    ''' path. Teardown exceptions are swallowed and the field is cleared either way.
    ''' </summary>
    Public Sub CloseClient()
        If Not myCodsClient Is Nothing Then
            Try
                ' Mono's net.tcp channel factory leaves its own TransactionScope on the thread that opened it and
                ' completes it on Close, after which every Transaction.Current there throws: drop it first. A client
                ' is closed once: after a failed connect Abort throws, and closing it again reopens its factory.
                System.Transactions.Transaction.Current = Nothing
                myCodsClient.Abort() ' a graceful Close() of a duplex net.tcp client waits out its CloseTimeout on Mono
                myCodsClient.ChannelFactory.Close()
                myCodsClient.Abort()
            Catch ex As Exception

            End Try
            myCodsClient = Nothing
        End If
    End Sub
    ''' <summary>
    ''' When discovery is enabled, writes the working endpoint to [wcf] RemoteServer in
    ''' _WcfSetupFile; otherwise it writes an empty value there.
    ''' </summary>
    Private Sub SaveOkLogin()
        If UCase(_GetServerFromInternet = "Y") Then
            GetS.WIni(_WcfSetupFile, "wcf", "RemoteServer", RemoteServer)

        Else
            GetS.WIni(_WcfSetupFile, "wcf", "RemoteServer", "")
        End If
    End Sub
    ''' <summary>
    ''' Tries the endpoint held in RemoteServer first, if there is one. Next it posts the market,
    ''' instance, gateway, port and user fields to a directory URL read from [My] GetWeb, falling
    ''' back to a built-in default when the setting is blank. The reply lists "!"-separated
    ''' "name;url" entries. For each entry, an RA web-service client at that url queries market1 for
    ''' P_MarketId, and each returned Ip is decoded and tried as a net.tcp endpoint. The first login
    ''' that succeeds sets ServerIp and returns True; if none succeeds, the result is False.
    ''' </summary>
    Private Function GetMarkServer(Optional ByVal sMode As String = "") As Boolean

        Dim bAccess As Boolean = False


        CloseClient()


        If CheckOnLine() = False Then
            WriteFile(_LogFile, "【网络监测不在线!!】", "APP")
            WriteFile(_LogFile, "WcfMode=" + WcfMode, "APP")
            WriteFile(_LogFile, "Lan=监测本地局域网Ip为:" + ServerIp, "APP")
            WriteFile(_LogFile, "如果是监测局域网,可以适当更改局域网服务端Ip地址,现在是:" + CheckInterNetAddress, "APP")
            WriteFile(_LogFile, "LanEnd=监测InterNet,监测地址为:" + CheckInterNetAddress, "APP")
            WriteFile(_LogFile, "如果是监测Internet在线可以适当更改InterNetAddress属性,现在是:" + CheckInterNetAddress, "APP")
            Return False
        End If

        If RemoteServer.Trim <> "" Then
            WriteFile(_LogFile, "开始尝试使用上次正常登陆的EndPoint连接登陆:" & RemoteServer, "APP")
            bAccess = LoginServer(RemoteServer, "本地保留", sMode)
            If bAccess = True Then Return True
            WriteFile(_LogFile, "上次正常登陆的连接不能登录,开始重新查询服务端Ip地址...", "APP")
        End If

        Dim ras As New RA

        Dim sIp As String = ""

        ' Single quotes in P_MarketId are doubled so the id stays inside the SQL literal.
        Dim sAccessArr() As String = New String() {"select * from market1 where marketid='" & Replace(P_MarketId, "'", "''") & "'"}
        Dim sLocalIp As String = ""

        Dim sName As String = ""

        Dim sGetServerUrl As String = ""
        Dim sData As String = ""

        sLocalIp = "net.tcp://@IP:" & WcfPort & "/" & WcfInstance

        sName = ""
        sIp = ""
        Dim sWcfPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "/Setup/ParaSetup.ini"
        sGetServerUrl = ""

        Dim allList As String = ""

        sGetServerUrl = GetS.RIni(sWcfPath, "My", "GetWeb", "http://ipserver.example/getipserver.aspx")

        If sGetServerUrl.Trim = "" Then
            sGetServerUrl = "http://ipserver.example/getipserver.aspx"
        End If

        WriteFile(_LogFile, "使用->" + sGetServerUrl + " 得到解析服务器列表 ", "APP")

        sData = ""
        sData = "Command=Get_Servers_CE&"
        sData = sData + "marketid=" + P_MarketId + "&"
        sData = sData + "mode=cods&"
        sData = sData + "md=" + No1 + "&"
        sData = sData + "Instance=" + WcfInstance + "&"
        sData = sData + "GateWay=" + GateWay + "&"
        sData = sData + "port=" + WcfPort + "&"
        sData = sData + "user=" + No1 + ""

        allList = GetUrlData(sGetServerUrl, sData)
        Dim index As Integer = 0
        ' Entries with fewer than two ";"-separated parts are skipped, so "NameA;UrlA!junk" yields
        ' one usable entry named NameA.
        For Each MyList As String In allList.Split("!")
            If MyList.Split(";"c).Length < 2 Then Continue For
            sName = MyList.Split(";"c)(0)
            sIp = MyList.Split(";"c)(1)
            ras.RAcess.Url = sIp

            Try
                ' Only the first result table is used. Each of its rows supplies an encoded Ip,
                ' plus the Servermc, Chgdate and port values used in the success log.
                dIpTable = ras.RAcess.GetAccessDset(sAccessArr, New String() {"T1"}).Tables(0)

                For Each drr As DataRow In dIpTable.Rows
                    sIp = drr("Ip")
                    '解码
                    sIp = MicrocodeStrIoClass.En.ReCdkeyV2(sIp, Me.En)
                    ' The decoded address is paired with the configured WcfPort, not with the
                    ' row's port column.
                    sLocalIp = "net.tcp://" & sIp & ":" & WcfPort & "/" & WcfInstance
                    bAccess = LoginServer(sLocalIp, sName, sMode)
                    If bAccess = True Then
                        ServerIp = sIp
                        WriteFile(_LogFile, "登陆成功!使用了->" + sName + _
                                  "解析!和" + drr("Servermc") + "Ip更新时间为:" + drr("Chgdate") + _
                                  "网络端口为:" + drr("port"), "APP")
                        Return True
                    End If


                    ' Waits nSleep milliseconds before trying the next address.
                    Threading.Thread.Sleep(nSleep)
                Next

                ' After the rows are tried, a missing or empty table is logged as the market
                ' having no registration at this directory entry, and the loop moves to the next
                ' entry.
                If dIpTable Is Nothing Then
                    WriteFile(_LogFile, "", "APP")
                    WriteFile(_LogFile, "企业无注册信息:->【" + P_MarketId + "解析服务器:" + sName + "】请致电400-000-0000联系", "APP")

                Else
                    If dIpTable.Rows.Count <= 0 Then
                        WriteFile(_LogFile, "", "APP")
                        WriteFile(_LogFile, "企业无注册信息:->【" + P_MarketId + "解析服务器:" + sName + "】请致电400-000-0000联系", "APP")
                    End If
                End If


            Catch ex As Exception

                WriteFile(_LogFile, "使用:" + sName + "查找解析地址出错!!索引号为:", "APP")
                ' A failed lookup clears dIpTable and continues with the next directory entry
                ' instead of ending the search.
                dIpTable = Nothing
                WriteFile(_LogFile, sName, "APP")
                WriteFile(_LogFile, "【GetMarkServer】" + vbNewLine + ex.Message, "APP")
                If ex.InnerException Is Nothing = False Then WriteFile(_LogFile, "【Inner】" + vbNewLine + ex.InnerException.Message, "APP")
            End Try
        Next
        Return False
    End Function
End Class
