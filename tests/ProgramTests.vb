Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Xunit
Imports MicrocodeShared.MicrocodeStrIoClass

''' <summary>
''' One instance of 001 as mono-service runs it, in an AppDomain whose application base is its run
''' folder without a trailing "/". The timers' Elapsed handlers are called by the test, one tick at a
''' time; after each tick the timers are stopped again.
''' </summary>
Public Class ProgramInstance
    Inherits MarshalByRefObject
    Private Const F As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private oSvc As MWCFhostService.MWCFhostService

    ''' <summary>OnStart, then the first tick of tmrHostWcf, which hosts WcfCods and starts the job timers.</summary>
    Public Function Start() As Boolean
        oSvc = New MWCFhostService.MWCFhostService
        CallPrivate("OnStart", New Object() {New String() {}})
        Tick("tmrHostWcf_Elapsed")
        Return CType(GetField("myCods"), ServiceHost).State = CommunicationState.Opened
    End Function

    ''' <summary>The timers stopped and the host closed (Close, not Abort: Mono's Abort returns before the listener
    ''' loop ends, which then sets a wait handle already closed, an ObjectDisposedException that ends the process).</summary>
    Public Sub [Stop]()
        CallPrivate("OnStop")
        CType(GetField("myCods"), ServiceHost).Close()
    End Sub

    Public Sub Tick(ByVal sHandler As String)
        CallPrivate(sHandler, Nothing, Nothing)
        CallPrivate("OnStop")
    End Sub

    Public Function CallPrivate(ByVal sName As String, ParamArray aArgs() As Object) As Object
        Return GetType(MWCFhostService.MWCFhostService).GetMethods(F).First(Function(m) m.Name = sName AndAlso m.GetParameters.Length = aArgs.Length).Invoke(oSvc, aArgs)
    End Function

    Public Function GetField(ByVal sName As String) As Object
        Return GetType(MWCFhostService.MWCFhostService).GetField(sName, F).GetValue(oSvc)
    End Function
End Class

''' <summary>
''' A head-office instance (WcfMode=END) and a store instance (WcfMode=LOCAL) laid out under /tmp as the
''' README start lays them out, with the setup files of 001_MWCFhostService/src/Setup; head office's
''' database is a fresh one on the SQL Server stand-in (127.0.0.1:14330) holding 002's schema.
''' </summary>
Public Class ProgramFixture
    Implements IDisposable
    Public ReadOnly Run As String = Path.Combine(Path.GetTempPath(), "prog001_" & Guid.NewGuid.ToString("N").Substring(0, 8))
    Public ReadOnly HoDb As String = "server=127.0.0.1,14330;database=prog001ho_" & DateTime.Now.Ticks & ";uid=sa;pwd=sa"
    Public ReadOnly StorePort As Integer = FreePort()
    Public Ho, Store As ProgramInstance

    Public Sub New()
        Dim sRepo As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sRepo, "Program.sln"))
            sRepo = Path.GetDirectoryName(sRepo.TrimEnd("/"c))
        Loop
        Dim sBatch As String = ""
        For Each sLine As String In File.ReadAllLines(Path.Combine(sRepo, "002_WcfCodsV2/src/Database/Schema.sql")).Concat({"GO"})
            If sLine.Trim.ToUpper = "GO" Then
                If sBatch.Trim <> "" Then Sql(HoDb, sBatch)
                sBatch = ""
            Else
                sBatch &= sLine & vbLf
            End If
        Next
        Environment.SetEnvironmentVariable("windir", Run & "/Windows")
        Environment.SetEnvironmentVariable("SMSCALE_LOG", Run & "/scale.log")
        Dim nHoPort As Integer = FreePort()
        Ho = Lay("ho", Path.Combine(sRepo, "001_MWCFhostService/src/Setup/HeadOffice"), HoDb, nHoPort, nHoPort)
        Store = Lay("store", Path.Combine(sRepo, "001_MWCFhostService/src/Setup/Store"), HoDb.Replace("prog001ho_", "prog001st_"), StorePort, nHoPort)
        Assert.True(Ho.Start())
        Assert.True(Store.Start())
    End Sub

    ''' <summary>Run folder of instance sName: the build output, Setup.Ini in it and each setup subfolder X as the sibling sName &amp; X.</summary>
    Private Function Lay(ByVal sName As String, ByVal sSetup As String, ByVal sDb As String, ByVal nPort As Integer, ByVal nHoPort As Integer) As ProgramInstance
        Dim sDir As String = Run & "/" & sName
        Directory.CreateDirectory(sDir & "/WinRar")
        For Each sFile As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(sFile, sDir & "/" & Path.GetFileName(sFile))
        Next
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WinRar", "WinRAR.exe"), sDir & "/WinRar/WinRAR.exe")
        File.Copy(sSetup & "/Setup.Ini", sDir & "/Setup.Ini")
        ' the code spells the setup folder Setup\ and setup\ (Dog.Ini): one folder, two names, as on Windows
        Directory.CreateDirectory(sDir & "Setup")
        symlink(sName & "Setup", sDir & "setup")
        For Each sSub As String In Directory.GetDirectories(sSetup)
            Directory.CreateDirectory(sDir & Path.GetFileName(sSub))
            For Each sFile As String In Directory.GetFiles(sSub)
                File.Copy(sFile, sDir & Path.GetFileName(sSub) & "/" & Path.GetFileName(sFile))
            Next
        Next
        ' own ports and database; the job timers wait for the test (tmrheart and tmrVerCheck have fixed intervals)
        For Each kv In {"HostWcfPort=" & nPort, "HosthttpPort=" & FreePort(), "WcfPort=" & nHoPort, "HostTime=3600000", "datatime=3600000", "XsTime=3600000", "CheckTime=3600000"}
            GetS.WIni(sDir & "/Setup.Ini", "wcf", kv.Split("="c)(0), kv.Split("="c)(1))
        Next
        GetS.WIni(sDir & "/Setup.Ini", "Mydb", "ConnectionString", sDb)
        Dim oDomain As AppDomain = AppDomain.CreateDomain(sName, Nothing, New AppDomainSetup With {.ApplicationBase = sDir})
        Return CType(oDomain.CreateInstanceAndUnwrap(GetType(ProgramInstance).Assembly.FullName, GetType(ProgramInstance).FullName), ProgramInstance)
    End Function

    <Runtime.InteropServices.DllImport("libc")>
    Private Shared Function symlink(ByVal sTarget As String, ByVal sLink As String) As Integer
    End Function

    Friend Shared Function FreePort() As Integer
        Dim oPort As New TcpListener(IPAddress.Loopback, 0)
        oPort.Start()
        FreePort = CType(oPort.LocalEndpoint, IPEndPoint).Port
        oPort.Stop()
    End Function

    Public Shared Sub Sql(ByVal sCon As String, ByVal sSql As String)
        Using oCon As New SqlConnection(sCon), oCmd As New SqlCommand(sSql, oCon)
            oCon.Open()
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function Scalar(ByVal sCon As String, ByVal sSql As String) As Object
        Using oCon As New SqlConnection(sCon), oCmd As New SqlCommand(sSql, oCon)
            oCon.Open()
            Return oCmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Runs sSql on an SQLite file of the store (the local databases are SQLite files, Dbtype=Sqlite).</summary>
    Public Shared Function Lite(ByVal sFile As String, ByVal sSql As String) As Object
        Using oCon As New SQLiteConnection("Data Source=" & sFile), oCmd As New SQLiteCommand(sSql, oCon)
            oCon.Open()
            Return oCmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>The store's log of today (Log\yyyyMMdd\yyyyMMdd.Log), from character nFrom on.</summary>
    Public Function StoreLog(Optional ByVal nFrom As Integer = 0) As String
        Dim sFile As String = Run & "/storeLog/" & Format(Date.Now, "yyyyMMdd") & "/" & Format(Date.Now, "yyyyMMdd") & ".Log"
        Return If(File.Exists(sFile), File.ReadAllText(sFile).Substring(nFrom), "")
    End Function

    ''' <summary>A package as WinRAR.exe packs it (the stand-in in the run folder): Run.Ini and AutoRun.bat.</summary>
    Public Sub MakePackage(ByVal sRar As String)
        Dim sSrc As String = Run & "/pkg"
        Directory.CreateDirectory(sSrc)
        File.WriteAllText(sSrc & "/Run.Ini", "[RunMode]" & vbCrLf & "RunMode=NOW_CODS" & vbCrLf)
        File.WriteAllText(sSrc & "/AutoRun.bat", "copy @CodsPath\Setup.Ini @CodsPath\Setup.Bak" & vbCrLf)
        Directory.CreateDirectory(Path.GetDirectoryName(sRar))
        Using p As Process = Process.Start(Run & "/store/WinRar/WinRAR.exe", "a -ep1 """ & sRar & """ """ & sSrc & "/*.*""")
            p.WaitForExit()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' the domains stay loaded until the process ends: Mono can go on running a host's listener loop in an
        ' unloaded domain and crash (SIGSEGV in ListenerLoopManager.Loop)
        Store.Stop()
        Ho.Stop()
        Try
            Directory.Delete(Run, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>The program's timer jobs J01-J10, each through the Elapsed handler that runs it.</summary>
Public Class ProgramTests
    Implements IClassFixture(Of ProgramFixture)
    Private ReadOnly F As ProgramFixture

    Public Sub New(ByVal oFixture As ProgramFixture)
        F = oFixture
    End Sub

    ' J01: both instances are up (the fixture's OnStart and tmrHostWcf tick); a POS client reaches the store over net.tcp.
    <Fact>
    Public Sub J01_HostsWcfCodsForPosClients()
        Dim oBinding As New NetTcpBinding(SecurityMode.None)
        Dim oClient As New WcfProxy.Service1Client(New InstanceContext(New WcfProxy.CallBack), oBinding, New EndpointAddress("net.tcp://127.0.0.1:" & F.StorePort & "/WcfCods"))
        Try
            Assert.False(String.IsNullOrEmpty(oClient.test()))
        Finally
            oClient.Abort()
        End Try
    End Sub

    ' J02: an item changed at head office reaches the store's database on the next tmrData tick.
    <Fact>
    Public Sub J02_DownloadsHeadOfficeData()
        ProgramFixture.Sql(F.HoDb, "insert into sc0 (no1, spno, mc, longmc, lsj, onlyid, chgdate, chgtime) values ('0001', 'J02', 'Pear', 'Pear', 7.5, 'J02', '" & Format(Date.Now, "yyyy-MM-dd") & "', '" & Format(Date.Now, "HH:mm:ss") & "')")
        F.Store.Tick("tmrData_Elapsed")
        ' a store without a database gets a full rebuild (AccDataAll.Mdb, swapped in by J04), otherwise the changes
        Dim sDb As String = F.Run & "/storeData/" & If(File.Exists(F.Run & "/storeData/AccDataAll.Mdb"), "AccDataAll.Mdb", "AccData.Mdb")
        Assert.Equal(7.5, CDbl(ProgramFixture.Lite(sDb, "select lsj from sc0 where spno = 'J02'")))
        ' a quote in a key value: the row still reaches the store, which keeps text without quotes
        If sDb.EndsWith("AccDataAll.Mdb") Then GetS.WIni(F.Run & "/storeSetup/Ts.Ini", "Last", "Mode", "ALLOK") : F.Store.Tick("tmrCheck_Elapsed")
        ProgramFixture.Sql(F.HoDb, "insert into sc0 (no1, spno, mc, longmc, lsj, onlyid, chgdate, chgtime) values ('0001', 'J02''Q', 'Pear', 'Pear', 3, 'J02''Q', '" & Format(Date.Now, "yyyy-MM-dd") & "', '" & Format(Date.Now, "HH:mm:ss") & "')")
        Threading.Thread.Sleep(1000) ' Mono's net.tcp listener loses a connection that comes while it closes the last one
        F.Store.Tick("tmrData_Elapsed")
        Assert.Equal(1, CInt(ProgramFixture.Lite(F.Run & "/storeData/AccData.Mdb", "select count(*) from sc0 where spno = 'J02Q'")))
    End Sub

    ' J03: the sales upload stays behind the dongle check: with no dongle the store does not send and the rows stay.
    <Fact>
    Public Sub J03_UploadsSales()
        Dim sXs As String = F.Run & "/storeXsData/XsShared.Mdb"
        ProgramFixture.Lite(sXs, "create table xs (sc varchar(50), ny varchar(10), jqh varchar(50), sky varchar(50), lsh varchar(50), ctime varchar(8), spno varchar(50), xssl decimal(18,2), xsje decimal(18,2), onlyid varchar(50))")
        ProgramFixture.Lite(sXs, "insert into xs values ('0001', '2026-01-02', '0001', '01', '7', '10:00:00', 'J03', 2, 15, 'J03-1')")
        GetS.WIni(F.Run & "/storeSetup/DataChanged.Ini", "Send", "canSend", "True")
        F.Store.Tick("tmrXs_Elapsed")
        Assert.Contains("安全设备", GetS.RIni(F.Run & "/storeSetup/DataChanged.Ini", "Message", "Show", ""))
        Assert.Equal(0, CInt(ProgramFixture.Scalar(F.HoDb, "select count(*) from xs where onlyid = 'J03-1'")))
        Assert.Equal(1L, CLng(ProgramFixture.Lite(sXs, "select count(*) from xs")))
    End Sub

    ' J04: a full-rebuild database (Ts.Ini Mode=ALLOK) replaces the store's database on the tmrCheck tick.
    <Fact>
    Public Sub J04_SwapsInFullRebuild()
        ProgramFixture.Lite(F.Run & "/storeData/AccDataAll.Mdb", "create table j04 (id varchar(10))")
        GetS.WIni(F.Run & "/storeSetup/Ts.Ini", "Last", "Mode", "ALLOK")
        F.Store.Tick("tmrCheck_Elapsed")
        Assert.False(File.Exists(F.Run & "/storeData/AccDataAll.Mdb"))
        Assert.Equal(0L, CLng(ProgramFixture.Lite(F.Run & "/storeData/AccData.Mdb", "select count(*) from j04")))
        Assert.Equal("OK", GetS.RIni(F.Run & "/storeSetup/Ts.Ini", "Last", "Mode", ""))
    End Sub

    ' J05: a newer AutoRun package at head office is fetched by the tmrVerCheck tick and reported back.
    <Fact>
    Public Sub J05_FetchesProgramUpdate()
        Dim sHo As String = F.Run & "/hoUpdate/SeaPos/AutoRun/"
        F.MakePackage(sHo & "AutoRun.Rar")
        File.WriteAllText(sHo & "Setup.Ini", "[SC]" & vbCrLf & "SC=ALL" & vbCrLf & "[Ver]" & vbCrLf & "Ver=2099010101" & vbCrLf)
        F.Store.Tick("tmrVerCheck_Elapsed")
        Dim sStore As String = F.Run & "/storeUpdate/SeaPos/AutoRun/"
        Assert.Equal(File.ReadAllBytes(sHo & "AutoRun.Rar"), File.ReadAllBytes(sStore & "AutoRun.Rar"))
        Assert.Equal("2099010101", GetS.RIni(sStore & "Setup.Ini", "ver", "ver", ""))
        Assert.Contains("2099010101", GetS.RIni(sHo & "update.Ini", "Update", "0001_0001", ""))
        ' versions are numbers: 10 is newer than 9
        GetS.WIni(sStore & "Setup.Ini", "ver", "ver", "9")
        File.WriteAllText(sHo & "Setup.Ini", "[SC]" & vbCrLf & "SC=ALL" & vbCrLf & "[Ver]" & vbCrLf & "Ver=10" & vbCrLf)
        Threading.Thread.Sleep(1000) ' as in J02
        F.Store.Tick("tmrVerCheck_Elapsed")
        Assert.Equal("10", GetS.RIni(sStore & "Setup.Ini", "ver", "ver", ""))
    End Sub

    ' J06: the tmrCheck tick unpacks the AutoRun package and starts its batch with the paths filled in; a
    ' .bat cannot run here, so the job ends there (logged) and is tried again on the next tick (RunOk=N).
    <Fact>
    Public Sub J06_UnpacksAutoRunPackage()
        Dim sStore As String = F.Run & "/storeUpdate/SeaPos/AutoRun/"
        F.MakePackage(sStore & "AutoRun.Rar")
        GetS.WIni(sStore & "Setup.Ini", "Run", "RunOk", "N")
        Dim nLog As Integer = F.StoreLog().Length
        F.Store.Tick("tmrCheck_Elapsed")
        Assert.Contains("AutoRun/Temp\AutoRun.Temp.bat", F.StoreLog(nLog))
        Assert.Equal("N", GetS.RIni(sStore & "Setup.Ini", "Run", "RunOk", ""))
        ' a package that cannot be unpacked is not marked as run
        File.WriteAllText(sStore & "AutoRun.Rar", "not an archive")
        F.Store.Tick("tmrCheck_Elapsed")
        Assert.Equal("N", GetS.RIni(sStore & "Setup.Ini", "Run", "RunOk", ""))
    End Sub

    ' J07: the tmrCheck tick keeps the newest 5 log folders (ParaSetup.Ini [ACC_Backup] LogFileDays) and today's log.
    <Fact>
    Public Sub J07_Housekeeping()
        For i As Integer = 1 To 7
            Dim sOld As String = F.Run & "/storeLog/2020010" & i
            Directory.CreateDirectory(sOld)
            Directory.SetCreationTime(sOld, New Date(2020, 1, i))
            Directory.SetLastWriteTime(sOld, New Date(2020, 1, i))
        Next
        F.Store.Tick("tmrCheck_Elapsed")
        Assert.Equal(5, Directory.GetDirectories(F.Run & "/storeLog").Length)
        Assert.False(Directory.Exists(F.Run & "/storeLog/20200103"))
        Assert.True(Directory.Exists(F.Run & "/storeLog/" & Format(Date.Now, "yyyyMMdd")))
    End Sub

    ' J08: the tmrheart tick asks head office for its time; the clocks agree, so nothing is set (Mono cannot set it).
    <Fact>
    Public Sub J08_ClockSync()
        Dim aTime() As String = CType(F.Store.CallPrivate("getServerDateTime"), String())
        Assert.InRange(DateTime.Parse(aTime(0) & " " & aTime(1)), Date.Now.AddMinutes(-1), Date.Now.AddMinutes(1))
        Assert.False(CBool(F.Store.CallPrivate("CanSetSystemDateTime", aTime(0), aTime(1))))
        Dim nLog As Integer = F.StoreLog().Length
        F.Store.Tick("tmrheart_Elapsed")
        Assert.DoesNotContain("同步时间出错", F.StoreLog(nLog))
    End Sub

    ' J09: a Tmc file goes to every scale of [tmc] IPconfig, and is deleted after the last one.
    <Fact>
    Public Sub J09_PushesPluFilesToScales()
        GetS.WIni(F.Run & "/storeSetup/ParaSetup.Ini", "tmc", "md", "ALL")
        GetS.WIni(F.Run & "/storeSetup/ParaSetup.Ini", "tmc", "Skj", "ALL")
        GetS.WIni(F.Run & "/storeSetup/ParaSetup.Ini", "tmc", "IPconfig", "127.0.0.1:5001,127.0.0.1:5002")
        Directory.CreateDirectory(F.Run & "/storeData/Tmc")
        File.WriteAllText(F.Run & "/storeData/Tmc/Tmz9.txt", "PLUNo:123,ItemCode:000123,TxtValue:Apple,UPrice:12.5,TwsFontSize:16" & vbCrLf)
        F.Store.Tick("tmrXs_Elapsed")
        Dim sScale As String = File.ReadAllText(F.Run & "/scale.log")
        Assert.Contains("ConnectScale 127.0.0.1:5002", sScale)
        Assert.Equal(2, sScale.Split(New String() {"SendLPlu"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("PLUNo=123 UPrice=1250 ItemCode=000123", sScale)
        Assert.False(File.Exists(F.Run & "/storeData/Tmc/Tmz9.txt"))
        ' one file to one scale: the connection it opened is closed
        File.WriteAllText(F.Run & "/Tmz10.txt", "PLUNo:7,ItemCode:000007,TxtValue:Fig,UPrice:1,TwsFontSize:16" & vbCrLf)
        Using oTmc As New TALVIREN.PluStruClass
            oTmc.sendToTmcOneFile(F.Run & "/Tmz10.txt", "127.0.0.1", "5003", Nothing, False)
        End Using
        sScale = File.ReadAllText(F.Run & "/scale.log")
        Dim sHandle As String = Text.RegularExpressions.Regex.Match(sScale, "ConnectScale 127.0.0.1:5003 -> (\d+)").Groups(1).Value
        Assert.EndsWith("CloseConnect " & sHandle & vbLf, sScale)
    End Sub

    ' J10: a program named in DataChanged.Ini [Kill] Apps is killed on the tmrXs tick, and the request cleared.
    <Fact>
    Public Sub J10_KillsNamedPrograms()
        ' a program of its own name: a copy of sleep (from PATH) called j10victim
        File.Copy(Environment.GetEnvironmentVariable("PATH").Split(":"c).Select(Function(d) Path.Combine(d, "sleep")).First(AddressOf File.Exists), F.Run & "/j10victim")
        Using p As Process = Process.Start(F.Run & "/j10victim", "300")
            GetS.WIni(F.Run & "/storeSetup/DataChanged.Ini", "Kill", "Apps", "j10victim")
            F.Store.Tick("tmrXs_Elapsed")
            Assert.True(p.WaitForExit(5000))
        End Using
        Assert.Equal("NO", GetS.RIni(F.Run & "/storeSetup/DataChanged.Ini", "Kill", "Apps", ""))
    End Sub
End Class
