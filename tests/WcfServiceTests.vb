Imports System.IO
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports Xunit
Imports ZipDbClass

''' <summary>
''' 002's service WcfCods hosted as 001 hosts it (net.tcp, the binding of HostMeWcf), in an AppDomain
''' of its own whose application base is a run folder under /tmp: the service reads Setup.Ini,
''' setup\Dog.Ini, Setup\ParaSetup.Ini and Update\... from there.
''' </summary>
Public Class WcfCodsHost
    Inherits MarshalByRefObject
    Private oHost As ServiceHost

    Public Sub Open(ByVal sUri As String)
        oHost = New ServiceHost(GetType(WcfCodsV2.MyWcf.WcfCods), New Uri(sUri))
        oHost.AddServiceEndpoint(GetType(WcfClientClass.IService1), WcfServiceFixture.TcpBinding(), "")
        For Each oDebug As Description.ServiceDebugBehavior In oHost.Description.Behaviors.OfType(Of Description.ServiceDebugBehavior)()
            oDebug.IncludeExceptionDetailInFaults = True
        Next
        oHost.Open()
    End Sub

    ''' <summary>Close, not Abort: Mono's Abort returns before the listener loop ends, which then sets a wait handle
    ''' already closed (an ObjectDisposedException that ends the process).</summary>
    Public Sub Close()
        oHost.Close()
    End Sub
End Class

''' <summary>The run folder, its database on the SQL Server stand-in (127.0.0.1:14330) and the host.</summary>
Public Class WcfServiceFixture
    Implements IDisposable
    Public ReadOnly RunDir As String
    Public ReadOnly ConnStr As String
    Public ReadOnly Uri As String
    Private ReadOnly oDomain As AppDomain
    Private ReadOnly oHost As WcfCodsHost
    ''' <summary>The POS client the tests call through, opened once: Mono's net.tcp listener loses a connection it accepts
    ''' while it closes another (AcceptTcpClient reads the remote address of the closing channel's disposed socket and
    ''' throws); that POS then waits for ever, or gets "Connection reset by peer" when the lost socket is finalized.</summary>
    Public Pos As WcfProxy.Service1Client

    <Runtime.InteropServices.DllImport("libc")>
    Private Shared Function symlink(ByVal sTarget As String, ByVal sLink As String) As Integer
    End Function

    ''' <summary>001's HostMeWcf net.tcp binding.</summary>
    Public Shared Function TcpBinding() As NetTcpBinding
        Dim b As New NetTcpBinding()
        b.TransactionFlow = True
        b.TransactionProtocol = TransactionProtocol.WSAtomicTransactionOctober2004
        b.Security.Mode = SecurityMode.None
        b.SendTimeout = New TimeSpan(0, 30, 10)
        b.ReceiveTimeout = New TimeSpan(0, 30, 10)
        b.OpenTimeout = New TimeSpan(0, 1, 10)
        b.CloseTimeout = New TimeSpan(0, 1, 10)
        b.ReaderQuotas.MaxArrayLength = Int32.MaxValue
        b.ReaderQuotas.MaxStringContentLength = Int32.MaxValue
        b.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue
        b.ReaderQuotas.MaxDepth = 64
        b.MaxReceivedMessageSize = Int32.MaxValue
        b.MaxBufferSize = Int32.MaxValue
        Return b
    End Function

    Public Sub New()
        RunDir = Path.Combine(Path.GetTempPath(), "wcf002_" & Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(RunDir)
        Dim nPort As Integer = ProgramFixture.FreePort()
        Uri = "net.tcp://127.0.0.1:" & nPort & "/WcfCods"
        ConnStr = "server=127.0.0.1,14330;database=wcf002_" & DateTime.Now.Ticks & ";uid=sa;pwd=sa"
        ' Upstream of the LANEND relay is this same service, answering as head office (Gateway=END).
        WriteRunFile("Setup.Ini", "[Mydb]" & vbLf & "ConnectionString=" & ConnStr & vbLf &
                     "[wcf]" & vbLf & "ServerIp=127.0.0.1" & vbLf & "WcfPort=" & nPort & vbLf & "WcfInstance=WcfCods" & vbLf & "Gateway=END" & vbLf)
        ' the code spells the folder both setup\ (Dog.Ini) and Setup\ (ParaSetup.Ini ...): one folder, two names
        Directory.CreateDirectory(RunDir & "Setup")
        symlink("Setup", RunDir & "setup")
        For Each sFile As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(sFile, RunDir & Path.GetFileName(sFile))
        Next
        ' the service's schema (002 Database\Schema.sql), batch by batch as the stand-in's --load sends it
        Dim sDir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sDir, "002_WcfCodsV2/src/Database/Schema.sql"))
            sDir = Path.GetDirectoryName(sDir.TrimEnd("/"c))
        Loop
        Dim sBatch As String = ""
        For Each sLine As String In File.ReadAllLines(Path.Combine(sDir, "002_WcfCodsV2/src/Database/Schema.sql"))
            If sLine.Trim.ToUpper = "GO" Then
                If sBatch.Trim <> "" Then Sql(sBatch)
                sBatch = ""
            Else
                sBatch &= sLine & vbLf
            End If
        Next
        If sBatch.Trim <> "" Then Sql(sBatch)
        oDomain = AppDomain.CreateDomain("WcfCods", Nothing, New AppDomainSetup With {.ApplicationBase = RunDir})
        oHost = CType(oDomain.CreateInstanceAndUnwrap(GetType(WcfCodsHost).Assembly.FullName, GetType(WcfCodsHost).FullName), WcfCodsHost)
        oHost.Open(Uri)
    End Sub

    Public Function Client() As WcfProxy.Service1Client
        Return New WcfProxy.Service1Client(New InstanceContext(New WcfProxy.CallBack), TcpBinding(), New EndpointAddress(Uri))
    End Function

    Public Sub Sql(ByVal sSql As String)
        Using oCon As New SqlConnection(ConnStr), oCmd As New SqlCommand(sSql, oCon)
            oCon.Open()
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(ByVal sSql As String) As Object
        Using oCon As New SqlConnection(ConnStr), oCmd As New SqlCommand(sSql, oCon)
            oCon.Open()
            Return oCmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A file of the run folder, by its path relative to the application base.</summary>
    Public Sub WriteRunFile(ByVal sRelative As String, ByVal sText As String)
        Dim sFile As String = RunDir & sRelative.Replace("\", "/")
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllText(sFile, sText)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' the domain stays loaded until the process ends: Mono can go on running the host's listener loop in an
        ' unloaded domain and crash (SIGSEGV in ListenerLoopManager.Loop)
        Try
            If Pos IsNot Nothing Then Pos.Abort()
            oHost.Close()
        Catch ex As Exception
        End Try
        Try
            Directory.Delete(RunDir, True)
        Catch ex As Exception
        End Try
    End Sub

End Class

Public Class WcfServiceTests
    Implements IClassFixture(Of WcfServiceFixture)
    Private ReadOnly F As WcfServiceFixture

    Public Sub New(ByVal oFixture As WcfServiceFixture)
        F = oFixture
    End Sub

    Private Function Call_(Of T)(ByVal oCall As Func(Of WcfProxy.Service1Client, T)) As T
        If F.Pos Is Nothing Then
            F.Pos = F.Client()
            Opened(F.Pos)
        End If
        Return oCall(F.Pos)
    End Function

    ''' <summary>Opens a POS client as on Windows: Mono's channel factory leaves a transaction of its own on the thread
    ''' that opened it (008's CreateClient drops it too), which the calls would carry and this thread's connections join.</summary>
    Private Shared Sub Opened(ByVal oClient As WcfProxy.Service1Client)
        oClient.Open()
        System.Transactions.Transaction.Current = Nothing
    End Sub

    Private Shared Function AsText(ByVal b As Byte()) As String
        Return System.Text.Encoding.Default.GetString(b)
    End Function

    Private Const Card As String = "INSERT INTO card (id, mid, mc, dh, kl, zf, yxrq1, yxrq2, ywid, bzje, syje, bzcs, sycs, jfds, jfje, tje, tjf) VALUES "

    ' J11: a POS looks up a VIP card by its id (either letter case of the seek mode).
    <Fact>
    Public Sub J11_VipCardLookup()
        F.Sql(Card & "('V11A', '0001', 'A', '1', 'p', '', '2000-01-01', '2099-12-31', 'G11', 0, 0, 0, 0, 0, 0, 0, 0)")
        F.Sql(Card & "('V11', '0001', 'Zhang', '13900000011', 'p', '', '2000-01-01', '2099-12-31', 'G11', 0, 20, 0, 0, 0, 0, 0, 0)")
        F.Sql("INSERT INTO yw_group (id, ywtype, ny1, ny2, time1, time2) VALUES ('G11', 'Z', '2000-01-01', '2099-12-31', '00:00:00', '23:59:59')")
        F.Sql("INSERT INTO yw_lists (pid, tag, indexrow, type, salemode, valuemain, ywitemid, qyid, qyvalue, ny1, ny2, time1, time2) VALUES ('G11', 'L', 1, '折扣.9', 'SEEK', '', 'I1', '', '', '2000-01-01', '2099-12-31', '00:00:00', '23:59:59')")
        For Each sSeekMode As String In {"VIP", "vip"}
            Dim oSet As DataSet = DSClass.UnZipDataSet(Call_(Function(c) c.GetZVip("SEEK", "0001", "01", "0007", sSeekMode, "V11", "")))
            Assert.Equal("V11", oSet.Tables("Card").Rows(0)("id"))
            Assert.Equal(1, oSet.Tables("yw_Lists").Rows.Count)
        Next
    End Sub

    ' J12: a recharge with the store's recharge password; the balance read back is the new one.
    <Fact>
    Public Sub J12_VipRecharge()
        F.Sql(Card & "('V12', '0001', 'Li', '2', 'p', '', '2000-01-01', '2099-12-31', 'G12', 50, 50, 0, 0, 0, 0, 0, 0)")
        F.Sql("INSERT INTO gmpara (id, para1, para2, para3, para4, para5) VALUES ('FILLVIP', 'pw12', '1000', '10', 'ALL', 'ALL')")
        Dim sRet As String = Call_(Function(c) c.VipFill("JE", "0001", "01", "0007", "V12", "pw12", 100D, "", ""))
        Assert.StartsWith("OK:50,100,150,", sRet)
        Assert.Equal(1L, CLng(F.Scalar("SELECT count(*) FROM bccard WHERE id = 'V12' AND bcje = 100")))
    End Sub

    ' J13: a points exchange is written to vipjfdh.
    <Fact>
    Public Sub J13_PointsExchange()
        F.Sql(Card & "('V13', '0001', 'Wang', '3', 'p', '', '2000-01-01', '2099-12-31', 'G13', 0, 0, 0, 0, 100, 0, 0, 0)")
        Dim oSub As New DataTable("V13")
        For Each sCol As String In {"spno", "ctype", "longmc", "parentid"}
            oSub.Columns.Add(sCol, GetType(String))
        Next
        For Each sCol As String In {"lsj", "dssl", "needjf", "alluse", "usesl", "usejf"}
            oSub.Columns.Add(sCol, GetType(Decimal))
        Next
        oSub.Rows.Add("S13", "JF", "gift", "P13", 10D, 1D, 50D, 0D, 1D, 50D)
        Dim sRet As String = Call_(Function(c) c.VipSubJfDh("", "0001", "01", "0007", "2024-01-01", "ONLY13", New Byte() {}, DSClass.ZipDataTable(oSub)))
        Assert.Equal("OK", sRet)
        Assert.Equal(50D, CDec(F.Scalar("SELECT usejf FROM vipjfdh WHERE vipid = 'V13' AND onlyid = 'ONLY13'")))
        ' too few points left: refused, and the database is free for the next write
        oSub.Rows(0)("usejf") = 80D
        Assert.StartsWith("剩余积分不足", Call_(Function(c) c.VipSubJfDh("", "0001", "01", "0007", "2024-01-01", "ONLY13B", New Byte() {}, DSClass.ZipDataTable(oSub))))
        F.Sql("UPDATE card SET mc = 'Li' WHERE id = 'V13'")
    End Sub

    ' J14: a times-card consumption takes the count off the card and answers the card's counts before and after.
    <Fact>
    Public Sub J14_TimesConsumption()
        F.Sql(Card & "('V14', '0001', 'Zhao', '4', 'p', '', '2000-01-01', '2099-12-31', 'G14', 0, 0, 5, 5, 0, 0, 0, 0)")
        Dim oSub As New DataTable("SUB")
        For Each sCol As String In {"mode", "tag", "pid", "vipid", "viptype", "ywlistid", "mark"}
            oSub.Columns.Add(sCol, GetType(String))
        Next
        oSub.Columns.Add("je", GetType(Decimal))
        oSub.Columns.Add("je1", GetType(Decimal))
        oSub.Rows.Add("C", "Z", "G14", "V14", "计次.1", "L14", "", 1D, 0D)
        Dim oRet As DataTable = DSClass.UnZipDataTable(Call_(Function(c) c.VipJzSub("", "0001", "01", "0007", "2024-01-01", "L0001", "ONLY14", New Byte() {}, DSClass.ZipDataTable(oSub))))
        Assert.Equal("OK", oRet.TableName)
        Assert.Equal(5D, CDec(oRet.Select("id = 'V14' AND mode = 'C' AND QH = 'Q'")(0)("je")))
        Assert.Equal(4D, CDec(oRet.Select("id = 'V14' AND mode = 'C' AND QH = 'H'")(0)("je")))
        Assert.Equal(4D, CDec(F.Scalar("SELECT sycs FROM card WHERE id = 'V14'")))
    End Sub

    ' J15: the password change stays behind the dongle check: with no registered dongle it is refused and the card keeps its password.
    <Fact>
    Public Sub J15_VipPasswordChange()
        F.Sql(Card & "('V15', '0001', 'Sun', '5', 'old', '', '2000-01-01', '2099-12-31', 'G15', 0, 0, 0, 0, 0, 0, 0, 0)")
        Assert.Equal("安全设备没有注册!!", Call_(Function(c) c.changeVipPassword("0001", "01", "0007", "V15", "new", "", "DOG99", New String() {})))
        Assert.Equal("old", F.Scalar("SELECT kl FROM card WHERE id = 'V15'"))
    End Sub

    ' J16: a gift card is activated once at the provider and logged; a second activation is refused.
    <Fact>
    Public Sub J16_GiftCardActivation()
        F.Sql("INSERT INTO sc0 (no1, spno, longmc, bz, lsj) VALUES ('0001', 'KG16', 'card 100', '6901234567890', 100)")
        Dim sInfo As String = "0001,01,0007,69012345678901234567890123456789,T16,2024-01-01,12:00:00,POS1,INFO"
        Dim sFirst As String = AsText(Call_(Function(c) c.GetSeekZVip("KARGO", sInfo, "01", "0007", "", "", "")))
        Assert.StartsWith("OK:", sFirst)
        Assert.Contains("1234567890123456789", sFirst)
        Assert.Equal(1L, CLng(F.Scalar("SELECT count(*) FROM kargo_log WHERE md = '0001' AND amount = 100")))
        Assert.DoesNotContain("OK:", AsText(Call_(Function(c) c.GetSeekZVip("KARGO", sInfo, "01", "0007", "", "", ""))))
    End Sub

    ' J17: a POS downloads the data its store's ParaSetup.Ini selects.
    <Fact>
    Public Sub J17_PosDataDownload()
        F.Sql("INSERT INTO zsp0 (no1, spno, longmc, bz, lsj) VALUES ('0017', 'P17', 'tea', '690017', 3)")
        F.WriteRunFile("Setup\0017_ParaSetup.Ini", "[Ver]" & vbLf & "Ver=1" & vbLf & "[SC_DB]" & vbLf &
                       "Stable0=S=select spno,longmc,lsj from zsp0 where no1='@No1';T=zsp0" & vbLf & "Tables=zsp0" & vbLf)
        F.WriteRunFile("Setup\0017_StruSetup.Ini", "[Ver]" & vbLf & "Ver=1" & vbLf)
        Dim oSet As DataSet = DSClass.UnZipDataSet(Call_(Function(c) c.GetDataAccessVer("", "1,POS", "SC", "0017", "01", "PART", "2024-01-01", "00:00:00", "1", "1", "")))
        Assert.Equal("P17", oSet.Tables("D_zsp0").Rows(0)("spno"))
        ' a full download, with the structure of the tables the Tables line lists: the data keeps its select's name
        F.WriteRunFile("Setup\0017_ParaSetup.Ini", "[Ver]" & vbLf & "Ver=1" & vbLf & "[SC_DB]" & vbLf &
                       "Stable0=S=select spno,longmc,lsj from zsp0 where no1='@No1';T=zsp0" & vbLf & "Tables=sc0" & vbLf)
        oSet = DSClass.UnZipDataSet(Call_(Function(c) c.GetDataAccessVer("", "1,POS", "SC", "0017", "01", "ALL", "2024-01-01", "00:00:00", "1", "1", "")))
        Assert.Equal("P17", oSet.Tables("D_zsp0").Rows(0)("spno"))
    End Sub

    ' J18: a POS uploads a sale; it is stored and the POS gets back the delete that clears it locally.
    <Fact>
    Public Sub J18_PosSalesUpload()
        F.WriteRunFile("Setup\ParaSetup.Ini", "[XsSyncWhere]" & vbLf & "Xs=U=sc,ny,onlyid;W=sc='@sc' and ny='@ny' and onlyid='@onlyid'" & vbLf)
        Dim oSale As New DataSet("XS")
        Dim oXs As DataTable = oSale.Tables.Add("Xs")
        For Each sCol As String In {"sc", "ny", "onlyid", "spno"}
            oXs.Columns.Add(sCol, GetType(String))
        Next
        oXs.Columns.Add("sl", GetType(Decimal))
        oXs.Rows.Add("0018", "2024-01-01", "ONLY18", "P18", 2D)
        Dim oRet As DataSet = DSClass.UnZipDataSet(Call_(Function(c) c.AcceptXs(DSClass.ZipDataSet(oSale), "1,POS", "SC", "0018", "01", "")))
        Assert.Equal("delete from Xs  Where sc='0018' and ny='2024-01-01' and onlyid='ONLY18'", oRet.Tables("ReturnTab").Rows(0)("RunSql"))
        Assert.Equal(2D, CDec(F.Scalar("SELECT sl FROM Xs WHERE onlyid = 'ONLY18'")))
        ' an item code with a quote is stored as it is
        oXs.Rows(0)("onlyid") = "ONLY18B" : oXs.Rows(0)("spno") = "O'18"
        Call_(Function(c) c.AcceptXs(DSClass.ZipDataSet(oSale), "1,POS", "SC", "0018", "01", ""))
        Assert.Equal("O'18", F.Scalar("SELECT spno FROM Xs WHERE onlyid = 'ONLY18B'"))
    End Sub

    ' J19: a POS checks for a new version and downloads the package in chunks.
    <Fact>
    Public Sub J19_FileDownloadAndUpdate()
        Dim bRar(249) As Byte
        Call New Random(19).NextBytes(bRar)
        F.WriteRunFile("Update\SeaPos\SeaPos\Setup.Ini", "[SC]" & vbLf & "SC=ALL" & vbLf & "[Ver]" & vbLf & "Ver=2.0" & vbLf)
        File.WriteAllBytes(F.RunDir & "Update/SeaPos/SeaPos/SeaPos.Rar", bRar)
        Assert.Contains("SEAPOS:2.0:ALL;", AsText(Call_(Function(c) c.CheckVer("0019", "POS", ""))))
        Assert.Equal(250L, Call_(Function(c) c.FileLength("Update\SeaPos", "SeaPos", "SeaPos.Rar")))
        Dim oGot As New List(Of Byte)
        For lSeek As Long = 1 To 3
            oGot.AddRange(Call_(Function(c) c.DownloadFileBybyte("Update\SeaPos", "SeaPos", "SeaPos.Rar", 99, lSeek)))
        Next
        Assert.Equal(bRar, oGot.ToArray)
    End Sub

    ' J20: two POS clients join; one's message reaches the other through its callback;
    ' the registry lists both, and one after the other is made to leave.
    <Fact>
    Public Sub J20_ClientRegistryAndMessages()
        Dim oCbA As New MessageCallBack, oCbB As New MessageCallBack
        Dim oA As New RegistryClient(oCbA, F), oB As New RegistryClient(oCbB, F)
        Try
            oA.Ops.Join(New WcfProxy.Join(New WcfProxy.ClientInfoBase With {._UserId = "POS20A", ._UserName = "a"}))
            oB.Ops.Join(New WcfProxy.Join(New WcfProxy.ClientInfoBase With {._UserId = "POS20B", ._UserName = "b"}))
            Dim sUsers As Func(Of String) = Function() String.Join(",", oA.Ops.GetAllUser(New WcfProxy.GetAllUserRequest).GetAllUserResult.Select(Function(o) o._UserId).Where(Function(s) s.StartsWith("POS20")).OrderBy(Function(s) s))
            For i As Integer = 1 To 50
                If sUsers() = "POS20A,POS20B" Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal("POS20A,POS20B", sUsers())
            oA.Ops.SendMessage(New WcfProxy.SendMessageRequest("POS20B", "hello B"))
            Assert.True(oCbB.Arrived.Wait(10000))
            Assert.Equal("hello B", oCbB.Message)
            oA.Ops.FishLeave(New WcfProxy.FishLeaveRequest("POS20B"))
            Assert.Equal("POS20A", sUsers())
        Finally
            oA.Abort()
            oB.Abort()
        End Try
    End Sub

    ''' <summary>Service1Client with the contract's channel open to the registry operations.</summary>
    Private Class RegistryClient
        Inherits WcfProxy.Service1Client
        Public Sub New(ByVal oCallBack As Object, ByVal oFix As WcfServiceFixture)
            MyBase.New(New InstanceContext(oCallBack), WcfServiceFixture.TcpBinding(), New EndpointAddress(oFix.Uri))
            Opened(Me)
        End Sub
        Public ReadOnly Property Ops As WcfProxy.IService1
            Get
                Return Channel
            End Get
        End Property
    End Class

    Private Class MessageCallBack
        Implements WcfProxy.IService1Callback
        Public ReadOnly Arrived As New Threading.ManualResetEventSlim
        Public Message As String

        Public Sub ReceiveMessage(ByVal request As WcfProxy.ReceiveMessage) Implements WcfProxy.IService1Callback.ReceiveMessage
            Message = request.sMessage
            Arrived.Set()
        End Sub
        Public Sub CodsGetMessage(ByVal request As WcfProxy.CodsGetMessage) Implements WcfProxy.IService1Callback.CodsGetMessage
        End Sub
        Public Sub ClientItemAdded(ByVal request As WcfProxy.ClientItemAdded) Implements WcfProxy.IService1Callback.ClientItemAdded
        End Sub
        Public Function GetCardId(ByVal request As WcfProxy.GetCardIdSolicit) As WcfProxy.GetCardIdResponse Implements WcfProxy.IService1Callback.GetCardId
            Return New WcfProxy.GetCardIdResponse("")
        End Function
    End Class

    ' J21: SQL from a POS runs on the store's database (a NULL value among several reads as ""), or upstream.
    <Fact>
    Public Sub J21_SqlPassThrough()
        Call_(Function(c)
                  c.RunSql("", "insert into gmpara (id, para1) values ('T21', 'x')")
                  Return 0
              End Function)
        Assert.True(Call_(Function(c) c.CheckAndRun("", "select 'Y' from gmpara where id='T21'", "update gmpara set para1='y' where id='T21'", "")))
        Assert.Equal(",1", Call_(Function(c) c.RunOneOneS("", "select max(para2) from gmpara where id='T21';select count(*) from gmpara where id='T21'", "V")))
        Assert.Equal("y", Call_(Function(c) c.RunOneOne("", "select para1 from gmpara where id='T21'", "V")))
        Assert.Equal("y", DSClass.UnZipDataTable(Call_(Function(c) c.GetDataTableByBytes("", "select para1 from gmpara where id='T21'"))).Rows(0)("para1"))
        ' a statement that fails reaches the POS as a fault, here and relayed upstream
        For Each sGateWay As String In {"", "LANEND"}
            Dim oPos As WcfProxy.Service1Client = F.Client()
            Opened(oPos)
            Assert.ThrowsAny(Of Exception)(Sub() oPos.RunSql(sGateWay, "insert into gmpara (id, nosuchfield) values ('T21', 'x')"))
            oPos.Abort()
        Next
        ' relayed upstream (LANEND) over the long connection one call opens and a later call uses
        Assert.Equal("Y", Call_(Function(c) c.CreateLongWcfConnection("LANEND")))
        Assert.Equal("y", Call_(Function(c) c.RunOneOne("LANEND", "select para1 from gmpara where id='T21'", "V")))
        Call_(Function(c)
                  c.KillLongWcfConnection("LANEND")
                  Return 0
              End Function)
    End Sub

    ' J22: a stock-take scan finds the item and records the counted quantity.
    <Fact>
    Public Sub J22_StockTakeLookup()
        F.Sql("INSERT INTO allowpdinst (no1, ny1, ny2, time1, time2) VALUES ('0022', '2000-01-01', '2099-12-31', '00:00:00', '23:59:59')")
        F.Sql("INSERT INTO zsp0 (no1, spno, longmc, bz, lsj) VALUES ('ALL_', 'P22', 'rice', '690022', 8)")
        Dim oRet As DataTable = DSClass.UnZipDataTable(Call_(Function(c) c.GetPdInstSpxx("", 2, "N", "690022", "2024-01", "A", "0022", "01", "0007", 3D)))
        Assert.Equal("OK", oRet.TableName)
        Assert.Equal("P22", oRet.Select("name = 'spno'")(0)("value"))
        Assert.Equal(3D, CDec(F.Scalar("SELECT pdsl FROM pdinst WHERE spno = 'P22' AND no1 = '0022'")))
        ' a failed pending-quantity check (its table gone) records no count; a failed count insert answers no "OK"
        F.Sql("DROP TABLE spwshsl")
        Assert.Equal("", AsText(Call_(Function(c) c.GetPdInstSpxx("", 2, "N", "690022", "2024-01", "A", "0022", "01", "0007", 3D))))
        Assert.Equal(1, CInt(F.Scalar("SELECT count(*) FROM pdinst WHERE spno = 'P22'")))
        F.Sql("CREATE TABLE spwshsl (bz varchar(10), no1 varchar(50), spno varchar(50), sl decimal(18,2))")
        F.Sql("DROP TABLE pdinst")
        Assert.Equal("", AsText(Call_(Function(c) c.GetPdInstSpxx("", 2, "N", "690022", "2024-01", "A", "0022", "01", "0007", 3D))))
    End Sub

    ' J23: the server's date and time.
    <Fact>
    Public Sub J23_ServerTime()
        Assert.Matches("^\d{4}-\d{2}-\d{2},\d{2}:\d{2}:\d{2}$", Call_(Function(c) c.getServerDateTime("", "0001", "01", "", "")))
    End Sub

    ' Upstream outage: with head office down a store's call fails; the same thread (calls into the store's AppDomain
    ' run on it) then opens a local database and, once head office is up (this service), a new connection.
    <Fact>
    Public Sub UpstreamOutageLeavesTheThreadWorking()
        Dim nDown As Integer = ProgramFixture.FreePort()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "outage_" & Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(sDir & "Data")
        File.WriteAllText(sDir & "Setup.Ini", "[wcf]" & vbLf & "WcfMode=LOCAL" & vbLf & "Dbtype=Sqlite" & vbLf & "ServerIp=127.0.0.1" & vbLf & "WcfInstance=WcfCods" & vbLf & "WcfPort=" & nDown & vbLf)
        Dim oDomain As AppDomain = AppDomain.CreateDomain("Outage", Nothing, New AppDomainSetup With {.ApplicationBase = sDir})
        Try
            Dim oRun As StoreRun = CType(oDomain.CreateInstanceFromAndUnwrap(GetType(StoreRun).Assembly.Location, GetType(StoreRun).FullName), StoreRun)
            Assert.Null(oRun.ServerTime(sDir & "Setup.Ini"))
            Assert.True(oRun.LocalDb())
            MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sDir & "Setup.Ini", "wcf", "WcfPort", New Uri(F.Uri).Port)
            Assert.NotNull(oRun.ServerTime(sDir & "Setup.Ini"))
        Finally
            AppDomain.Unload(oDomain)
        End Try
        Directory.Delete(sDir, True)
    End Sub

    ' J29: a store with [wcf] GetServerFromInternet=Y finds head office (this service) through the market-server
    ' stand-in that build.sh starts on 127.0.0.1:18080 (data file MARKET_DATA), as 001's tmrheart asks the time.
    <Fact>
    Public Sub J29_MarketServerDiscovery()
        Using oCon As New System.Data.SQLite.SQLiteConnection("Data Source=" & Environment.GetEnvironmentVariable("MARKET_DATA")),
              oCmd As New System.Data.SQLite.SQLiteCommand("insert into market1 (marketid, Servermc, Ip, port, Chgdate) values (@m, @s, @i, @p, @c)", oCon)
            oCon.Open()
            oCmd.Parameters.AddWithValue("@m", "M1")
            oCmd.Parameters.AddWithValue("@s", "HeadOffice")
            oCmd.Parameters.AddWithValue("@i", DSClass.CdkeyV2("127.0.0.1", "K29"))
            oCmd.Parameters.AddWithValue("@p", New Uri(F.Uri).Port.ToString)
            oCmd.Parameters.AddWithValue("@c", "2024-05-01 10:00:00")
            oCmd.ExecuteNonQuery()
        End Using
        For Each sMarket As String In New String() {"M1", "M9"}
            Dim sDir As String = F.RunDir & "store" & sMarket & "/"
            Directory.CreateDirectory(sDir & "Setup")
            File.WriteAllText(sDir & "Setup.Ini", "[wcf]" & vbLf & "WcfMode=LOCAL" & vbLf & "No1=0001" & vbLf & "ServerIp=127.0.0.1" & vbLf &
                              "WcfPort=" & New Uri(F.Uri).Port & vbLf & "WcfInstance=WcfCods" & vbLf & "en=K29" & vbLf &
                              "GetServerFromInternet=Y" & vbLf & "P_MarketId=" & sMarket & vbLf)
            File.WriteAllText(sDir & "Setup/ParaSetup.ini", "[My]" & vbLf & "GetWeb=http://127.0.0.1:18080/getipserver.aspx" & vbLf)
            Dim oDomain As AppDomain = AppDomain.CreateDomain("J29", Nothing, New AppDomainSetup With {.ApplicationBase = sDir})
            Dim sTime As String
            Try
                Dim oRun As StoreRun = CType(oDomain.CreateInstanceFromAndUnwrap(GetType(StoreRun).Assembly.Location, GetType(StoreRun).FullName), StoreRun)
                sTime = oRun.ServerTime(sDir & "Setup.Ini")
            Finally
                AppDomain.Unload(oDomain)
            End Try
            Dim sRemote As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sDir & "Setup.Ini", "wcf", "RemoteServer", "")
            If sMarket = "M1" Then
                Assert.NotNull(sTime)
                Assert.Equal(F.Uri, sRemote)
            Else
                Assert.Null(sTime)
                Assert.Equal("", sRemote)
            End If
        Next
    End Sub
End Class

''' <summary>A store's AccWcfData as 001 makes it for tmrheart (getServerDateTime), and its local database, in the store's AppDomain.</summary>
Public Class StoreRun
    Inherits MarshalByRefObject

    Public Function ServerTime(ByVal sSetupFile As String) As String
        Dim oAcc As New GetWcfDataSet.AccWcfData(sSetupFile)
        Try
            Return oAcc.getServerDateTime
        Finally
            oAcc.CloseClient()
        End Try
    End Function

    ''' <summary>Opens the store's local database (Data\AccData.Mdb) and writes to it.</summary>
    Public Function LocalDb() As Boolean
        Dim oDb As New DbFactory.DbFactory(DbFactory.DbFactory.DbType.Sqlite)
        oDb.Path = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Data\"
        oDb.DbName = "AccData.Mdb"
        oDb.CreateDB()
        LocalDb = oDb.RunSqlIud("create table t (a int)")
        oDb.Close()
    End Function
End Class
