Imports System.Net
Imports System.ServiceProcess
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Configuration.Install
Imports System.Runtime.InteropServices
Imports WcfCodsV2
Imports WcfProxy
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Timers
Imports System.Threading
''' <summary>
''' Windows service that hosts the WcfCods WCF service on HTTP, TCP and named-pipe addresses and
''' then runs timer-driven jobs around it. The host timer fires first and starts the other timers
''' only after the host opens. In LOCAL mode the data and sales timers pull updates and push sales
''' files. Outside END mode the check timer cleans backups, promotes full data sets and runs update
''' packages, and the version timer checks for new versions. The heart timer syncs the clock with
''' the server. All jobs share the settings loaded from Setup.Ini and log through WriteFile.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class MWCFhostService
    Inherits System.ServiceProcess.ServiceBase
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Gets an interval in CreateTimer but no Elapsed handler, and no shown code starts it.
    ''' </summary>
    Protected tmrLogin As System.Timers.Timer
    Protected tmrHostWcf As System.Timers.Timer
    Protected tmrheart As System.Timers.Timer
    Protected tmrCheck As System.Timers.Timer
    Protected tmrData As Timers.Timer
    Protected tmrXs As System.Timers.Timer
    ''' <summary>
    ''' Owned by this service: CreateCGDS disposes the previous instance before building a new one.
    ''' </summary>
    Private oGet As GetWcfDataSet.GetWcfDataset = Nothing
    Private oWcfSend As GetWcfDataSet.AccWcfData = Nothing
    ''' <summary>
    ''' Upper-cased from the Gateway key. When it equals "END", sales are sent only if a non-empty
    ''' sDogId is present.
    ''' </summary>
    Private GateWay As String = "END"
    Private EndUseIp As String = "127.0.0.1"
    Private EndIp As String = ""
    Private sDogId As String = ""
    Protected tmrVerCheck As Timers.Timer
    Private WanIpindex As String = "1"
    Private WanMode As String = "WEB"
    ''' <summary>
    ''' Milliseconds WriteFile sleeps after each log line, so every log call costs at least this
    ''' much time.
    ''' </summary>
    Private nSleep As Int16 = 5
    ''' <summary>
    ''' Milliseconds by which server time must differ from local time before the heart timer resets
    ''' the clock. CanSetSystemDateTime raises it to 1000 if it is lower.
    ''' </summary>
    Private P_Timelag As Integer = 120000
    Private MeCallBack As New CallBack
    Private DbType As String = "Access"
    Private Wcfid As String = "WCF_01"
    Private WcfName As String = "WCF_0001店"
    Private Bz As String = "SC"
    Private No1 As String = "0002"
    Private SKJ As String = ""
    Private En As String = "EVLETEC"
    Private RemoteServer As String = "net.tcp://192.168.1.188:8525/WcfCods"
    Private WcfPort As String = "8525"
    Private httpPort As String = "8523"
    Private HostWcfPort As String = "12701"
    Private HosthttpPort As String = "12702"
    Private autoCheckUpdate As String = "True"
    Private httpCallBackPort As String = "8524"
    Private ServerIp As String = "192.168.1.188"
    Private WcfInstance As String = "WcfCods"
    Dim myCods As ServiceHost = Nothing
    ''' <summary>
    ''' Selects what runs. END disables the check, version and heart timers and the ServerSay relay
    ''' in WriteFile. Only LOCAL runs the data and sales timers. LANEND stretches the heart interval
    ''' to 120000 ms.
    ''' </summary>
    Private WcfMode As String = "LANEND"
    Private P_MarketId As String = ""
    Private CheckInterNetAddress As String = "Http://www.baidu.com"
    ''' <summary>
    ''' Setup folder under the application base, ending in a backslash. Some callers append "\" and
    ''' others append the file name directly.
    ''' </summary>
    Private _Path As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Setup\"
    Private _UpdatePath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Update\SeaPos"
    Private sDownLoadPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "DownLoad"
    Private sMessagePath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Message"
    Private sLogPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log"
    Private sDataPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Data"
    Private sDataBackPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "DataBack"
    Private sGDSDataPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "GDSChange"
    Private sChgDataPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Change"
    Private sChgBackDataPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "ChangeBack"
    Private sXsSharedPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "XsShared"
    Private sXsBackPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "XsBack"
    Private sEndXsSharedPath As String = "@Path/XsShared"
    Private sEndXsBackPath As String = "@Path/XsBack"
    Private sLogFile As String = "d:\Zip\Log.txt"
    Private sMessageFile As String = "D:\Zip\Message"
    Private sMessageSetup As String = "D:\Zip\Message.Ini"
    Private XsNum As Integer = 10
    Private XsDelNum As Integer = 10
    Private context As InstanceContext
    Dim myCodsClient As Service1Client
    Dim meInfo As New ClientInfoBase
    ''' <summary>
    ''' Seconds added to a last-sync date and time by GetNewLast. The default -300 moves the
    ''' timestamp five minutes earlier, and 0 leaves it unchanged.
    ''' </summary>
    Private SyncTimeSpan As Int32 = -300
    ''' <summary>
    ''' This and the following interval fields are in milliseconds. They are overwritten from
    ''' Setup.Ini in LoadSetup and applied to the timers in CreateTimer.
    ''' </summary>
    Private HeartTime As Integer = 30000
    Private LoginTime As Integer = 30000
    Private HostTime As Integer = 1000
    Private CheckTime As Integer = 5000
    Private VerCheckTime As Integer = 30000
    Private XsTime As Integer = 20000
    Private ClientShutDownTime As Integer = 50000
    Private DataTime As Integer = 60000
    ''' <summary>
    ''' Seconds. LoadSetup resets any value of 3600 or less to 172800.
    ''' </summary>
    Private AllTime As Long = 172800

    ''' <summary>
    ''' Setup.Ini in the application base. LoadSetup reads it, and every AccWcfData created here
    ''' receives it.
    ''' </summary>
    Private sFile As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\Setup.Ini"

    ''' <summary>
    ''' ANSI wininet import taking a URL, flags and a reserved value. It returns non-zero on
    ''' success.
    ''' </summary>
    Private Declare Ansi Function InternetCheckConnection Lib "wininet.dll" Alias "InternetCheckConnectionA" (ByVal lpszUrl As String, ByVal dwFlags As Integer, ByVal dwReserved As Integer) As Integer

    ''' <summary>
    ''' Releases the designer container, then always runs the base Dispose, even if the container
    ''' throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the service control manager. ServiceBase.Run blocks until the service stops
    ''' and runs OnStart and OnStop on its own threads.
    ''' </summary>
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New MWCFhostService}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "Service1"
    End Sub

    ''' <summary>
    ''' Creates the timers but wires no handlers and sets no intervals. That happens in CreateTimer
    ''' after the settings are loaded.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        CanPauseAndContinue = True
        tmrLogin = New System.Timers.Timer()
        tmrheart = New System.Timers.Timer()
        tmrHostWcf = New System.Timers.Timer()
        tmrCheck = New System.Timers.Timer()
        tmrVerCheck = New System.Timers.Timer()
        tmrData = New System.Timers.Timer()
        tmrXs = New System.Timers.Timer()
    End Sub

    ''' <summary>
    ''' Creates every working folder that is missing, then points sLogFile and the message files at
    ''' today's dated subfolders. The check timer calls it again on each tick, so logging moves to a
    ''' new folder after midnight. Example: on a day formatted 20240102 the log becomes
    ''' Log\20240102\20240102.Log.
    ''' </summary>
    Private Sub MakeLogFile()


        If My.Computer.FileSystem.DirectoryExists(sDataPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sDataPath)
        End If
        If My.Computer.FileSystem.DirectoryExists(sDataBackPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sDataBackPath)
        End If


        If My.Computer.FileSystem.DirectoryExists(sDownLoadPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sDownLoadPath)
        End If

        If My.Computer.FileSystem.DirectoryExists(sGDSDataPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sGDSDataPath)
        End If

        If My.Computer.FileSystem.DirectoryExists(sChgDataPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sChgDataPath)
        End If
        If My.Computer.FileSystem.DirectoryExists(sXsSharedPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sXsSharedPath)
        End If

        If My.Computer.FileSystem.DirectoryExists(sXsBackPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sXsBackPath)
        End If

        ' sEndXsSharedPath still holds whatever ReplPath left without expanding "@path/", so this
        ' folder may be relative to the process's current directory.
        If My.Computer.FileSystem.DirectoryExists(sEndXsSharedPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sEndXsSharedPath)
        End If

        If My.Computer.FileSystem.DirectoryExists(sEndXsBackPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sEndXsBackPath)
        End If
        Dim sTemp As String = sChgBackDataPath
        If My.Computer.FileSystem.DirectoryExists(sTemp) = False Then
            My.Computer.FileSystem.CreateDirectory(sTemp)
        End If
        ' The date is formatted separately for each use, so a call that spans midnight can build
        ' the folder and the file name from different days.
        If My.Computer.FileSystem.DirectoryExists(sLogPath & "\" & (Format(Date.Now, "yyyyMMdd"))) = False Then
            My.Computer.FileSystem.CreateDirectory(sLogPath & "\" & (Format(Date.Now, "yyyyMMdd")))
        End If

        sLogFile = sLogPath & "\" & (Format(Date.Now, "yyyyMMdd")) & "\" & (Format(Date.Now, "yyyyMMdd")) & ".Log"
        sTemp = sMessagePath & "\" & (Format(Date.Now, "yyyyMMdd"))
        If IO.Directory.Exists(sTemp) = False Then
            IO.Directory.CreateDirectory(sTemp)
        End If

        sMessageFile = sTemp & "\Message.txt"
        sMessageSetup = sTemp & "\Setup.Ini"

    End Sub

    ''' <summary>
    ''' Loads all settings from the wcf, host and File sections of Setup.Ini. Wcfid, Bz, No1 and
    ''' WcfMode must be read before the path keys, because ReplPath substitutes them into each path.
    ''' Numeric values go through Val, so text that is not a number becomes 0. A timer interval of 0
    ''' then makes CreateTimer throw.
    ''' </summary>
    Private Sub LoadSetup()
        Wcfid = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "Wcfid", "默认ID")
        WcfName = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "WcfName", "默认名称")
        En = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "en", "EVLETEC")
        Bz = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "Bz", "SC")
        No1 = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "No1", "默认")
        SKJ = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "SKJ", "0001")
        RemoteServer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "RemoteServer", "")
        WcfPort = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "WcfPort", "8525")

        httpPort = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "httpPort", "8523")

        HostWcfPort = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "HostWcfPort", "")
        ' An empty HostWcfPort falls back to WcfPort, and the next lines do the same for the HTTP
        ' port.
        If HostWcfPort.Trim = "" Then HostWcfPort = WcfPort
        HosthttpPort = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "HosthttpPort", "")
        If HosthttpPort.Trim = "" Then HosthttpPort = httpPort
        autoCheckUpdate = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "autoCheckUpdate", "True")
        ServerIp = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "ServerIp", "192.168.0.1")
        WcfInstance = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "WcfInstance", "WcfCods")
        WcfMode = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "WcfMode", "END")
        P_MarketId = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "P_MarketId", "")
        CheckInterNetAddress = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "InterNetAddress", "www.baidu.com")
        HeartTime = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "HeartTime", "3000")))
        LoginTime = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "LoginTime", "5000")))

        HostTime = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "HostTime", "1000")))
        CheckTime = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "CheckTime", "3000")))
        GateWay = UCase(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "Gateway", "End"))
        Try

            ' MakeLogFile has not run yet, so a failure here is written to the initial sLogFile
            ' value rather than today's log.
            sDogId = GetWcfDataSet.Dog.getDogId
        Catch ex As Exception
            WriteFile(sLogFile, "【DOG】!!" & ex.Message)
            sDogId = ""
        End Try

        ' The value is written before it is read back, so VerCheckTime is always 30000 regardless
        ' of what the file held.
        MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sFile, "wcf", "VerCheckTime", "30000")
        VerCheckTime = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "VerCheckTime", "30000")))
        ClientShutDownTime = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "ClientShutDownTime", "10000")))
        httpPort = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "httpPort", "8523")
        httpCallBackPort = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "httpCallBackPort", "8524")

        DataTime = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "datatime", "10000")))

        AllTime = Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "AllTime", "172800"))
        '-----1个小时------
        If AllTime <= 3600 Then AllTime = 172800
        SyncTimeSpan = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "SyncTimeSpan", "-300")))
        XsTime = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "XsTime", "10000")))
        XsNum = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "XsNum", "3")))
        XsDelNum = CInt(Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "XsDelNum", "3")))
        EndIp = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "host", "EndIp", "Wan")
        WanIpindex = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "host", "WanIpindex", "1")
        WanMode = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "host", "WanMode", "WEB")
        sDownLoadPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "sDownLoadPath", "@path/DownLoad")
        sDownLoadPath = ReplPath(sDownLoadPath)
        sMessagePath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "sMessagePath", "@Path/Message")
        sMessagePath = ReplPath(sMessagePath)
        sDataPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "sDataPath", "@Path/Data")
        sDataPath = ReplPath(sDataPath)
        sDataBackPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "sDataBackPath", "@Path/DataBack")
        sDataBackPath = ReplPath(sDataBackPath)
        sGDSDataPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "sGDSDataPath", "@Path/GDSChange")
        sGDSDataPath = ReplPath(sGDSDataPath)
        sChgDataPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "sChgDataPath", "@Path/Change")
        sChgDataPath = ReplPath(sChgDataPath)
        sChgBackDataPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "sChgBackDataPath", "@Path/ChangeBack")
        sChgBackDataPath = ReplPath(sChgBackDataPath)
        sLogPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "sLogPath", "@Path/Log")
        sLogPath = ReplPath(sLogPath)
        sXsSharedPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "XsSharedPath", "@Path/XsShared")
        sXsSharedPath = ReplPath(sXsSharedPath)
        sXsBackPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "XsBackPath", "@Path/XsBackPath")
        sXsBackPath = ReplPath(sXsBackPath)
        sEndXsSharedPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "EndXsSharedPath", "@Path/XsShared")
        ' False keeps "@path/" literal while still substituting @Wcfid, @Wcfmode, @Bz and @No1.
        sEndXsSharedPath = ReplPath(sEndXsSharedPath, False)
        sEndXsBackPath = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "File", "EndXsBackPath", "@Path/XsBackPath")
        sEndXsBackPath = ReplPath(sEndXsBackPath, False)


    End Sub
    Private Function ReplPath(ByVal sFile As String, Optional ByVal dReplSystemPatha As Boolean = True) As String
        Dim sTemp1 As String = sFile
        If dReplSystemPatha = True Then sTemp1 = ReplaceExp(sTemp1, "@path/", System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
        sTemp1 = ReplaceExp(sTemp1, "@Wcfid", Wcfid)
        sTemp1 = ReplaceExp(sTemp1, "@Wcfmode", WcfMode)
        sTemp1 = ReplaceExp(sTemp1, "@Bz", Bz)
        sTemp1 = ReplaceExp(sTemp1, "@No1", No1)
        Return sTemp1
    End Function
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try


            Kill_Dog_Reg()


            Dim sWinDir As String = System.Environment.GetEnvironmentVariable("windir") & "\Microcode"
            If My.Computer.FileSystem.DirectoryExists(sWinDir) = False Then My.Computer.FileSystem.CreateDirectory(sWinDir)
            Dim sFile1 As String = sWinDir & "\Microcode.Ini"
            MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sFile1, "Path", "CODS", System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
            If My.Computer.FileSystem.DirectoryExists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "XsData") = False Then My.Computer.FileSystem.CreateDirectory(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "XsData")
            LoadSetup()
            MakeLogFile()
            WriteFile(sLogFile, "【OnStart】开始启动Wcf宿主进程...", "APP")
            InitTsIni()
            CreateTimer()
            tmrHostWcf.Start()
        Catch ex As Exception
            WriteFile(sLogFile, ex.Message)
        End Try
        

    End Sub

  
    ''' <summary>
    ''' Outside END mode, starts the clock-guard loop on a background thread, so the thread does not
    ''' keep the process alive after the service stops.
    ''' </summary>
    Private Sub createPriveSysDateTime()
        If UCase(WcfMode) = "END" Then
        Else
            TimeMonitorThread = New Thread(AddressOf TimeMonitorThreadLoop)
            TimeMonitorThread.Name = "TimeMonitorThread"
            TimeMonitorThread.IsBackground = True
            TimeMonitorThread.Start()

        End If
    End Sub
    ''' <summary>
    ''' Ensures the Setup folder exists and sets Ts.Ini [Last] Mode to OK unless it already reads
    ''' OK, ignoring case. This clears ALL or ALLOK left over from an earlier run.
    ''' </summary>
    Private Sub InitTsIni()


        Dim sTemp As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_Path & "\Ts.Ini", "Last", "Mode", "")
        If My.Computer.FileSystem.DirectoryExists(_Path) = False Then
            My.Computer.FileSystem.CreateDirectory(_Path)
        End If
        If Not UCase(sTemp) = "OK" Then MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(_Path & "\Ts.Ini", "Last", "Mode", "OK")
    End Sub
    ''' <summary>
    ''' Removing each handler before adding it keeps a repeat call from subscribing a second time,
    ''' because VB treats delegates to the same method on the same instance as equal. The timers use
    ''' the default AutoReset, so every handler stops its own timer on entry to avoid overlapping
    ''' runs on the thread pool.
    ''' </summary>
    Private Sub CreateTimer()

        RemoveHandler tmrHostWcf.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrHostWcf_Elapsed)
        AddHandler tmrHostWcf.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrHostWcf_Elapsed)

        RemoveHandler tmrheart.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrheart_Elapsed)
        AddHandler tmrheart.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrheart_Elapsed)
        RemoveHandler tmrData.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrData_Elapsed)
        AddHandler tmrData.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrData_Elapsed)
        RemoveHandler tmrXs.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrXs_Elapsed)
        AddHandler tmrXs.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrXs_Elapsed)
        RemoveHandler tmrCheck.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrCheck_Elapsed)
        AddHandler tmrCheck.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrCheck_Elapsed)
        RemoveHandler tmrVerCheck.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrVerCheck_Elapsed)
        AddHandler tmrVerCheck.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf tmrVerCheck_Elapsed)

        tmrLogin.Interval = LoginTime
        tmrCheck.Interval = CheckTime
        tmrheart.Interval = HeartTime
        ' Mode overrides win over the configured HeartTime: LOCAL syncs every 10 s and LANEND
        ' every 120 s.
        If UCase(WcfMode) = "LOCAL" Then tmrheart.Interval = 10000
        If UCase(WcfMode) = "LANEND" Then tmrheart.Interval = 120000
        tmrData.Interval = DataTime
        tmrXs.Interval = XsTime
        tmrHostWcf.Interval = HostTime
        tmrVerCheck.Interval = VerCheckTime

    End Sub
    ''' <summary>
    ''' Stops every timer, then calls Abort repeatedly until the clock-guard thread has ended. A
    ''' tick already running may still finish after OnStop returns.
    ''' </summary>
    Protected Overrides Sub OnStop()
        tmrheart.Stop()
        tmrCheck.Stop()
        tmrLogin.Stop()
        tmrData.Stop()
        tmrXs.Stop()
        tmrHostWcf.Stop()
        tmrVerCheck.Stop()
        If Not TimeMonitorThread Is Nothing Then
            While TimeMonitorThread.IsAlive
                TimeMonitorThread.Abort()
            End While
        End If
    End Sub
    Private Function HostMeWcf() As Boolean
        Dim bResult As Boolean = False
        If Not myCods Is Nothing Then
            Try
                ' Tear-down errors are logged and the field is cleared anyway, so a broken old
                ' host never blocks creating a new one.
                myCods.Close()
                myCods.ChannelDispatchers.Clear()
                myCods.Abort()
                myCods = Nothing
            Catch ex As Exception
                WriteFile(sLogFile, "【HostMeWcf】" & vbCrLf & ex.Message)
                If ex.InnerException Is Nothing = False Then
                    WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
                End If
                myCods = Nothing
            End Try
        End If
        Try
            EndUseIp = "Localhost"
            Dim HtmlUri As New Uri("http://" & EndUseIp & ":" & HosthttpPort & "/" & WcfInstance)
            Dim TcpUri As New Uri("net.tcp://" & EndUseIp & ":" & HostWcfPort & "/" & WcfInstance)
            Dim PipeUri As New Uri("net.pipe://localhost/" & WcfInstance)
            WriteFile(sLogFile, "【HostMeWcf】开始HostWcf ", "APP")
            WriteFile(sLogFile, "HtmlUri(本地Ip宿主使用):" & HtmlUri.ToString, "APP")
            WriteFile(sLogFile, "TcpUri(本地Ip宿主使用):" & TcpUri.ToString, "APP")
            WriteFile(sLogFile, "PipeUri(本地Ip宿主使用):" & PipeUri.ToString, "APP")
            Dim behavior As New ServiceMetadataBehavior()
            myCods = New ServiceHost(GetType(WcfCodsV2.MyWcf.WcfCods), _
            HtmlUri, TcpUri, PipeUri)

            Dim BIWeb As New WSDualHttpBinding()
            ' Send and receive allow 30 min 10 s, open and close allow 1 min 10 s. The TCP and
            ' pipe bindings below use the same values.
            BIWeb.SendTimeout = New TimeSpan(0, 30, 10)
            BIWeb.ReceiveTimeout = New TimeSpan(0, 30, 10)
            BIWeb.OpenTimeout = New TimeSpan(0, 1, 10)
            BIWeb.CloseTimeout = New TimeSpan(0, 1, 10)
            BIWeb.Security.Mode = WSDualHttpSecurityMode.None
            ' Mono hosts net.tcp only: it has no WSDualHttpBinding (ReaderQuotas is Nothing, Open throws NotImplementedException),
            ' and its named pipe serves no duplex client and keeps its accept threads after the host is closed
            Dim dMono As Boolean = Not Type.GetType("Mono.Runtime") Is Nothing
            If Not dMono Then
            BIWeb.ReaderQuotas.MaxArrayLength = Int32.MaxValue
            BIWeb.ReaderQuotas.MaxStringContentLength = Int32.MaxValue
            BIWeb.ReaderQuotas.MaxNameTableCharCount = Int32.MaxValue
            BIWeb.ReaderQuotas.MaxDepth = 64
            BIWeb.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue
            BIWeb.TransactionFlow = True
            End If

            Dim TcpBinding As New NetTcpBinding()
            TcpBinding.TransactionFlow = True
            TcpBinding.TransactionProtocol = System.ServiceModel.TransactionProtocol.WSAtomicTransactionOctober2004
            TcpBinding.Security.Mode = SecurityMode.None
            TcpBinding.SendTimeout = New TimeSpan(0, 30, 10)
            TcpBinding.ReceiveTimeout = New TimeSpan(0, 30, 10)
            TcpBinding.OpenTimeout = New TimeSpan(0, 1, 10)
            TcpBinding.CloseTimeout = New TimeSpan(0, 1, 10)

            TcpBinding.ReaderQuotas.MaxArrayLength = Int32.MaxValue
            TcpBinding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue
            TcpBinding.ReaderQuotas.MaxNameTableCharCount = Int32.MaxValue
            TcpBinding.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue
            ' MaxDepth is set to Int32.MaxValue here but overwritten with 64 further down, so the
            ' effective depth is 64.
            TcpBinding.ReaderQuotas.MaxDepth = Int32.MaxValue
            TcpBinding.MaxReceivedMessageSize = 2147483647
            TcpBinding.MaxBufferPoolSize = Int32.MaxValue
            TcpBinding.MaxBufferSize = Int32.MaxValue
            TcpBinding.MaxConnections = Int32.MaxValue
            TcpBinding.ListenBacklog = Int32.MaxValue
            TcpBinding.ReaderQuotas.MaxDepth = 64

            Dim NextBinding As New NetNamedPipeBinding()
            NextBinding.SendTimeout = New TimeSpan(0, 30, 10)
            NextBinding.ReceiveTimeout = New TimeSpan(0, 30, 10)
            NextBinding.OpenTimeout = New TimeSpan(0, 1, 10)
            NextBinding.MaxReceivedMessageSize = Int32.MaxValue
            NextBinding.Security.Mode = NetNamedPipeSecurityMode.None
            NextBinding.ReaderQuotas.MaxArrayLength = Int32.MaxValue
            NextBinding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue
            NextBinding.ReaderQuotas.MaxNameTableCharCount = Int32.MaxValue
            NextBinding.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue
            NextBinding.ReaderQuotas.MaxDepth = 64
            NextBinding.TransactionFlow = True
            NextBinding.TransactionProtocol = System.ServiceModel.TransactionProtocol.WSAtomicTransactionOctober2004
            myCods.Description.Behaviors.Add(CType(behavior, System.ServiceModel.Description.IServiceBehavior))

            ' ServiceHost adds a ServiceDebugBehavior by default. The loop finds it and turns on
            ' exception details in faults, so clients see server exception text.
            For Each behavior2 As System.ServiceModel.Description.IServiceBehavior In myCods.Description.Behaviors
                If behavior2.[GetType]() Is GetType(ServiceDebugBehavior) Then
                    DirectCast(behavior2, ServiceDebugBehavior).IncludeExceptionDetailInFaults = True
                End If
            Next
            If Not dMono Then myCods.AddServiceEndpoint(GetType(WcfClientClass.IService1), BIWeb, "")
            myCods.AddServiceEndpoint(GetType(WcfClientClass.IService1), TcpBinding, "")
            If Not dMono Then myCods.AddServiceEndpoint(GetType(WcfClientClass.IService1), NextBinding, "")
            myCods.Open()
            System.Transactions.Transaction.Current = Nothing ' Mono's net.tcp listener leaves its own TransactionScope on this thread
            WriteFile(sLogFile, "【HostMeWcf】HostWcf成功 ", "APP")
            bResult = True
        Catch ex As Exception
            WriteFile(sLogFile, "【HostMeWcf】" & vbCrLf & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
            bResult = False
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Shifts a last-sync date and time by SyncTimeSpan seconds and returns them through the ByRef
    ''' arguments. It does nothing when the shift is 0 or either part is blank. Example: with -300,
    ''' 00:02:00 becomes 23:57:00 of the previous day. Text that DateTime.Parse cannot read throws
    ''' to the caller.
    ''' </summary>
    Private Sub GetNewLast(ByRef sLastDate As String, ByRef sLastTime As String)
        If SyncTimeSpan = 0 Then
            Exit Sub
        End If
        If sLastDate.Trim = "" Or sLastTime.Trim = "" Then
            Exit Sub
        End If
        Dim dt As DateTime = DateTime.Parse(sLastDate & " " & sLastTime)
        Dim ttt As DateTime = dt.AddSeconds(SyncTimeSpan)
        sLastDate = Format(ttt, "yyyy-MM-dd")
        sLastTime = Format(ttt, "HH:mm:ss")
    End Sub
    ''' <summary>
    ''' Builds the data getter from the current settings, with the last timestamp already shifted by
    ''' GetNewLast. Its data path is the GDSChange folder rather than sDataPath. The instance is
    ''' also stored in oGet, and dError starts out False.
    ''' </summary>
    Private Function CreateCGDS(ByVal sGetMode As String, ByVal sLastDate As String, ByVal sLastTime As String) As GetWcfDataSet.GetWcfDataset
        If Not oGet Is Nothing Then
            oGet.Dispose()
            oGet = Nothing
        End If
        Dim LastDate As String = sLastDate
        Dim LastTime As String = sLastTime
        GetNewLast(LastDate, LastTime)


        oGet = New GetWcfDataSet.GetWcfDataset
        oGet.WcfId = Wcfid
        oGet.WcfName = WcfName
        oGet.Bz = Bz
        oGet.No1 = No1
        oGet.LastDate = LastDate
        oGet.LastTime = LastTime
        oGet.Mode = sGetMode
        oGet.RemoteServer = RemoteServer
        oGet.WcfMode = WcfMode
        oGet.sDownLoadPath = sDownLoadPath
        oGet.sDataPath = sGDSDataPath
        oGet.sDataBackPath = sDataBackPath
        oGet.sLogFile = sLogFile
        oGet.dError = False
        Return oGet

    End Function
    ''' <summary>
    ''' Splits a name on underscores. "MODE" returns the third part, and any other mode returns the
    ''' first two parts rejoined. Example: "A_B_C" gives "C" or "A_B". For "MODE" a name with fewer
    ''' than three parts throws IndexOutOfRangeException. sOldMode is not read.
    ''' </summary>
    Private Function GetDsetNameMode(ByVal sMode As String, ByVal sOldMode As String, ByVal sName As String) As String
        Dim sTempName As String = sName
        Dim sTemp As String() = sTempName.Split("_")
        If sMode = "MODE" Then
            Return sTemp(2)
        Else
            Return sTemp(0) & "_" & sTemp(1)
        End If
    End Function
    ''' <summary>
    ''' Only asks the server side for the sales count, without sending anything. Any error is
    ''' logged, and the client is always closed and disposed in Finally.
    ''' </summary>
    Private Sub MeCanGetXsCount()
        Dim bOk As Boolean = False
        Dim oAcc As New GetWcfDataSet.AccWcfData(sFile, GetWcfDataSet.AccWcfData.SendMode.ToServer)
        Try

            oAcc.GetAccXsCount()
        Catch ex As Exception
            WriteFile(sLogFile, "MeCanGetXsCount!!" & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
        Finally
            If Not oAcc Is Nothing Then
                oAcc.CloseClient()
                oAcc.Dispose()
                oAcc = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends the pending sales files. The dog id is looked up again if it is still empty. With the
    ''' END gateway a missing id stops the send and posts a notice through setVposShowXx. Exit Sub
    ''' still runs Finally, so the client is closed on every path. Server messages are relayed
    ''' through WcfCods.ServerSay, which is removed before it is added so it is attached only once.
    ''' </summary>
    Private Sub MeCanSendData()
        Dim bOk As Boolean = False
        Dim oAcc As New GetWcfDataSet.AccWcfData(sFile, GetWcfDataSet.AccWcfData.SendMode.ToServer)
        Try
            oAcc.GetAccXsCount()
            If sDogId.Trim = "" Then
                Try
                    sDogId = GetWcfDataSet.Dog.getDogId
                Catch ex As Exception
                    WriteFile(sLogFile, "【DOG】!!" & ex.Message)
                    sDogId = ""
                End Try
            End If
            If UCase(GateWay) = "END" Then
                If sDogId.Trim = "" Then
                    setVposShowXx("无法发现【安全设备】无法传送" & Now.ToString)
                    WriteFile(sLogFile, "无法发现【安全设备】无法传送" & Now.ToString, "APP")
                    Exit Sub
                End If
            End If
            RemoveHandler oAcc.ServerSay, AddressOf WcfCodsV2.MyWcf.WcfCods.ServerSay
            AddHandler oAcc.ServerSay, AddressOf WcfCodsV2.MyWcf.WcfCods.ServerSay

            WriteFile(sLogFile, "开始同步【销售】数据!!...", "APP")
            oAcc.StartSendXs(sDogId)


        Catch ex As Exception
            WriteFile(sLogFile, "同步【销售】!!" & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

        Finally
            If Not oAcc Is Nothing Then
                oAcc.CloseClient()
                oAcc.Dispose()
                oAcc = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Pulls update data from the server. Ts.Ini [Last] state reads "running" for the duration and
    ''' is set back to "OK" in Finally, even on failure, so a reader of that file can tell when an
    ''' update is in progress. Unlike sending, a missing dog id only posts a notice and pauses 500
    ''' ms before the update goes ahead.
    ''' </summary>
    Private Sub MeCanGetData()
        Dim bOk As Boolean = False
        Dim oAcc As New GetWcfDataSet.AccWcfData(sFile, GetWcfDataSet.AccWcfData.SendMode.FromServer)
        RemoveHandler oAcc.ServerSay, AddressOf WcfCodsV2.MyWcf.WcfCods.ServerSay
        AddHandler oAcc.ServerSay, AddressOf WcfCodsV2.MyWcf.WcfCods.ServerSay
        Try
            MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(_Path & "\Ts.Ini", "Last", "state", "running")
            WriteFile(sLogFile, "开始同步【更新】数据.!!", "APP")

            If UCase(GateWay) = "END" Then
                If sDogId.Trim = "" Then
                    setVposShowXx("虽然没有发现【安全设备】,但是依然允许更新数据....(但不允许上传销售数据和使用会员系统)" & Now.ToString)
                    Thread.Sleep(500)
                End If
            End If


            oAcc.StartGetDataByLanend()

            WriteFile(sLogFile, "【更新】数据结束.!!", "APP")

        Catch ex As Exception
            WriteFile(sLogFile, "接收更新的数据!!" & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

        Finally
            MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(_Path & "\Ts.Ini", "Last", "state", "OK")
            If Not oAcc Is Nothing Then
                oAcc.CloseClient()

                oAcc.Dispose()
                oAcc = Nothing
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Runs the version check through a FromServer client and logs any failure. Finally closes the
    ''' client.
    ''' </summary>
    Private Sub CheckVer()
        Dim bOk As Boolean = False
        Dim oAcc As New GetWcfDataSet.AccWcfData(sFile, GetWcfDataSet.AccWcfData.SendMode.FromServer)
        RemoveHandler oAcc.ServerSay, AddressOf WcfCodsV2.MyWcf.WcfCods.ServerSay
        AddHandler oAcc.ServerSay, AddressOf WcfCodsV2.MyWcf.WcfCods.ServerSay
        Try


            WriteFile(sLogFile, "开始版本检测!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!", "APP")
            oAcc.StartCheckVer()

            WriteFile(sLogFile, "【更新】数据结束.!!", "APP")

        Catch ex As Exception
            WriteFile(sLogFile, "检查程序更新!!" & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

        Finally

            oAcc.CloseClient()
            oAcc = Nothing
        End Try
    End Sub
    Private Function SendXsByLocal() As Boolean


    End Function

    ''' <summary>
    ''' Builds a relative folder from parts of an underscore-separated name. "BACK" joins parts 1 to
    ''' 4, and other modes join parts 1 and 3. Example: "N_S1_D2_K3_T4" gives "S1\D2\K3\T4\" or
    ''' "S1\K3\". dGetFull puts sDataPath in front, and without it the folder created is relative to
    ''' the current directory. A name with too few parts is logged and yields "".
    ''' </summary>
    Private Function GetPathFromName(ByVal sDataPath As String, ByVal sName As String, Optional ByVal sMode As String = "SHARED", Optional ByVal dGetFull As Boolean = False, Optional ByVal dCreateDir As Boolean = True) As String
        If sName = "" Then Return ""
        Dim sTemp As String = sName
        Dim sParts As String() = sTemp.Split("_")
        Dim sReturnDir As String
        Try


            If sMode = "BACK" Then
                sReturnDir = sParts(1) & "\" & sParts(2) & "\" & sParts(3) & "\" & sParts(4) & "\"
            Else
                sReturnDir = sParts(1) & "\" & sParts(3) & "\"

            End If
            If dGetFull = True Then
                sReturnDir = sDataPath & "\" & sReturnDir
            End If
            If dCreateDir = True Then My.Computer.FileSystem.CreateDirectory(sReturnDir)
            Return sReturnDir
        Catch ex As Exception
            WriteFile(sLogFile, "文件名：" & sName & "错误！！" & vbCrLf & ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Walks exactly two folder levels below sPath and, in each leaf folder, takes at most RetNum
    ''' files named N_*. The counter restarts for every leaf folder, so the total can exceed RetNum.
    ''' Example: RetNum=3 with two leaf folders of five files each returns six entries. RetNum is a
    ''' Byte, so only 0 returns an empty list at once.
    ''' </summary>
    Private Function GetCanSendFiles(ByVal RetNum As Byte, ByVal sPath As String) As List(Of XsBytes)

        '得到可，传输的文件集
        '因为他的PATH是一日一目录,所以排序时静止
        '根结可传输的数量才组织XsBytes
        ' 如果他的数量大于可传输
        Dim XsBytesList As New List(Of XsBytes)
        Dim XsBytes As XsBytes = Nothing
        If RetNum <= 0 Then Return XsBytesList
        Dim XsCount As Int16 = 1
        Try

            Dim XsPath As New IO.DirectoryInfo(sPath)
            For Each XsDir As IO.DirectoryInfo In XsPath.GetDirectories
                For Each OneDir As IO.DirectoryInfo In XsDir.GetDirectories
                    XsCount = 1
                    For Each XsFile As IO.FileInfo In OneDir.GetFiles("N_*.*")
                        If XsCount <= RetNum Then
                            XsCount = XsCount + 1
                            XsBytes = New XsBytes
                            XsBytes._FileName = XsFile.Name
                            XsBytes._FullFileName = XsFile.FullName
                            XsBytesList.Add(XsBytes)
                        Else
                            Exit For
                        End If
                    Next
                Next
            Next
        Catch ex As Exception
            WriteFile(sLogFile, "得到可以传输的文件集错误")
            WriteFile(sLogFile, ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
            Return XsBytesList
        End Try
        Return XsBytesList
    End Function

    Private Sub RunCommand(ByVal sId As String, ByVal sCommand As String, ByVal sMode As String)
        If UCase(sCommand) = "MSGBOX" Then
        End If
    End Sub

    ''' <summary>
    ''' Returns a fixed string for "LABEL" and Nothing for any other request. sId and sMode are not
    ''' read.
    ''' </summary>
    Private Function MonitorGetValue(ByVal sId As String, ByVal sGet As String, ByVal sMode As String) As Object
        If sGet = "LABEL" Then
            Return "返回值!必须可以序列化"
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads the whole file into memory and returns it gzip-compressed. A missing file throws from
    ''' ReadAllBytes before the Try, so the caller sees that exception.
    ''' </summary>
    Public Function GZipFile(ByVal sFileName) As Byte()
        Dim FileName As String = System.IO.Path.GetFileName(sFileName)
        Dim GZipBytes As Byte() = System.IO.File.ReadAllBytes(sFileName)
        Dim ReturnBytes As Byte() = Nothing
        Try
            ReturnBytes = ConvertToByteArray(GZipBytes)
            Return ReturnBytes
        Catch ex As Exception


            MsgBox(ex.Message)
            Return Nothing
        Finally
            If Not GZipBytes Is Nothing Then GZipBytes = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The GZipStream is created with leaveOpen True, so disposing it writes the gzip trailer
    ''' without closing the MemoryStream that is read back afterwards.
    ''' </summary>
    Private Function ConvertToByteArray(ByVal source() As Byte) As Byte()
        Dim result() As Byte
        Dim zippedStream As MemoryStream = New MemoryStream
        Dim compressedzippedStream As GZipStream = _
             New GZipStream(zippedStream, CompressionMode.Compress, True)
        compressedzippedStream.Write(source, 0, source.Length)
        compressedzippedStream.Dispose() ' include a flush operation 
        ' position was set to the end of stream after Write() 

        zippedStream.Position = 0 ' reset position pointer 
        ReDim result(CInt(zippedStream.Length) - 1)
        zippedStream.Read(result, 0, result.Length)
        zippedStream.Dispose() ' close the memory stream 

        Return result
    End Function

    ''' <summary>
    ''' Reads a comma list of process names from DataChanged.Ini [Kill] Apps, kills every matching
    ''' process, then writes "NO" so the list runs only once. A failure for one name is logged and
    ''' the others are still tried. An empty Apps value yields one empty name, which matches no
    ''' process.
    ''' </summary>
    Private Sub CheckKill()
        Dim sChgFile As String = _Path & "\DataChanged.Ini"

        Dim sApp As String = ""
        sApp = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sChgFile, "Kill", "Apps", "")
        If UCase(sApp) = "NO" Then Exit Sub
        Dim sStr() As String = sApp.Split(",")
        For Each si As String In sStr
            Try
                KillApp(si)
            Catch ex As Exception
                WriteFile(sLogFile, "停止程序错误!!" & ex.Message)
            End Try
        Next
        MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sChgFile, "Kill", "Apps", "NO")
    End Sub
    ''' <summary>
    ''' Matches names case-insensitively, without the ".exe" extension, and kills every process with
    ''' that name.
    ''' </summary>
    Private Sub KillApp(ByVal sname As String)
        Dim aProcesses As Process() = System.Diagnostics.Process.GetProcesses()
        For Each pie As Process In aProcesses
            If UCase(pie.ProcessName) = UCase(sname) Then
                pie.Kill()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes DogReg.exe from the application folder if it exists, ignoring any error. OnStart and
    ''' every sales tick call it.
    ''' </summary>
    Public Sub Kill_Dog_Reg()
        Dim sFileName As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "DogReg.exe"
        Try

            If My.Computer.FileSystem.FileExists(sFileName) = True Then
                My.Computer.FileSystem.DeleteFile(sFileName)
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Sales job, LOCAL mode only. In any other mode the timer stops for good. canSend in
    ''' DataChanged.Ini (blank, T, TRUE or 1) allows work. Sending happens unless a NoXs.Ini or
    ''' NoXs.txt flag file exists, in which case only the count is fetched. The Tmc job then runs in
    ''' either case. The timer restarts in Finally, so each interval is counted from the end of the
    ''' previous run.
    ''' </summary>
    Private Sub tmrXs_Elapsed(ByVal send As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Kill_Dog_Reg()
        If Not UCase(WcfMode) = "LOCAL" Then
            tmrXs.Stop()
            Exit Sub
        End If
        Try
            tmrXs.Stop()

            CheckKill()

            ' _Path already ends with a backslash, so this names the same DataChanged.Ini that
            ' other methods reach through "\DataChanged.Ini".
            Dim sTemp As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_Path & "DataChanged.Ini", "Send", "canSend", "True")
            If UCase(sTemp) = "" Or UCase(sTemp) = "T" Or UCase(sTemp) = "TRUE" Or UCase(sTemp) = "1" Then
                If System.IO.File.Exists(_Path & "NoXs.Ini") = False And System.IO.File.Exists(_Path & "NoXs.txt") = False Then
                    MeCanSendData()
                Else
                    MeCanGetXsCount()
                End If
            End If
            checkTmcDataAndSend()


        Catch ex As Exception
            WriteFile(sLogFile, "[销售]定时器错误!!", "APP")
            WriteFile(sLogFile, ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
        Finally
            tmrXs.Start()
        End Try

    End Sub
    ''' <summary>
    ''' Forwards files in Data\Tmc when the folder has any. The md list in ParaSetup.Ini [tmc] must
    ''' include No1 and the Skj list must include SKJ, both checked by CheckInList. The IP
    ''' configuration comes from "IPconfig" plus No1, falling back to plain "IPconfig", and the job
    ''' stops when both are blank. The update configuration falls back to updateConfigGM and may
    ''' stay empty.
    ''' </summary>
    Private Sub checkTmcDataAndSend()

        Dim _path As String = sDataPath & "\Tmc"
        If Not My.Computer.FileSystem.DirectoryExists(_path) Then Return
        '对某个目录的文件搜索,GetFiles 返回符合搜索条件的字符串数组
        If IO.Directory.GetFiles(_path).Length <= 0 Then Return
        Dim sFileSetup As String = Me._Path & "\ParaSetup.Ini"

        Dim _md As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFileSetup, "tmc", "md", "")

        Dim sIpConfig As String = ""
        If CheckInList(_md, No1) = False Then
            Return
        End If
        _md = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFileSetup, "tmc", "Skj", "")
        If CheckInList(_md, SKJ) = False Then
            Return
        End If

        sIpConfig = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFileSetup, "tmc", "IPconfig" & No1, "")
        If sIpConfig.Trim = "" Then
            sIpConfig = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFileSetup, "tmc", "IPconfig", "")
            If sIpConfig.Trim = "" Then Exit Sub
        End If

        Dim sUpdateConfig As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFileSetup, "tmc", "updateConfig_" & No1, "")
        If sUpdateConfig.Trim = "" Then
            sUpdateConfig = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFileSetup, "tmc", "updateConfigGM", "")

        End If
        Dim oSendTmc As New TALVIREN.PluStruClass

        oSendTmc.sTmcPath = _path
        oSendTmc.sIpConfig = sIpConfig
        oSendTmc.supdateConfig = sUpdateConfig
        oSendTmc.sendToTmc(False, True)
        oSendTmc.Dispose()
    End Sub
    ''' <summary>
    ''' "ALL" matches anything, and a blank list or a Nothing value matches nothing. Entries are
    ''' separated by commas. An entry containing "-" is an inclusive range compared as text,
    ''' ignoring case, and any other entry must match exactly. Example: "0001-0010,0020" accepts
    ''' "0005" and "0020" but not "5", because the text "5" sorts after "0010".
    ''' </summary>
    Private Function CheckInList(ByVal sList As String, ByVal sIn As String) As Boolean
        If UCase(sList) = "ALL" Then
            Return True
        End If
        If sList.Trim = "" Then
            Return False
        End If
        If sIn Is Nothing Then
            Return False
        End If
        Dim sAr As String() = sList.Split(",")

        Dim sPart() As String = Nothing
        Dim sLeft As String = ""
        Dim sRight As String = ""
        For Each s As String In sAr
            sPart = s.Split("-")
            If sPart.Length > 1 Then
                sLeft = UCase(sPart(0))
                sRight = UCase(sPart(1))
                ' A range entry that does not contain the value moves on to the next entry without
                ' the exact-match test below.
                If UCase(sIn) >= sLeft And UCase(sIn) <= sRight Then
                    Return True
                Else
                    Continue For
                End If
            End If
            If UCase(sIn) = UCase(s) Then
                Return True
            Else
                Continue For
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Update job, LOCAL mode only. In any other mode the timer stops for good. A NoGx.Ini or
    ''' NoGx.txt flag file skips the update. The timer restarts in Finally, so the interval runs
    ''' from the end of each update.
    ''' </summary>
    Private Sub tmrData_Elapsed(ByVal send As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If Not UCase(WcfMode) = "LOCAL" Then
            WriteFile(sLogFile, "tmrdata stop!")
            tmrData.Stop()
            Exit Sub
        End If
        Try
            tmrData.Stop()
            WriteFile(sLogFile, "tmrData Stop --------------")
            If System.IO.File.Exists(_Path & "NoGx.Ini") = False And System.IO.File.Exists(_Path & "NoGx.txt") = False Then
                MeCanGetData()
            Else
                WriteFile(sLogFile, "停止更新!(NoGx.Ini,NoGx.txt)")
            End If
        Catch ex As Exception
            WriteFile(sLogFile, "LAND更新出错!")
            WriteFile(sLogFile, "LAND更新出错!!" & vbCrLf & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
        Finally
            tmrData.Start()
            WriteFile(sLogFile, "tmrData Start --------------")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False while Ts.Ini [Last] Mode is ALL or ALLOK, ignoring case, and True otherwise.
    ''' </summary>
    Private Function CheckAccCanUse() As Boolean
        Dim sTemp As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_Path & "\Ts.Ini", "Last", "Mode", "")
        If UCase(sTemp) = "ALL" Or UCase(sTemp) = "ALLOK" Then
            Return False
        Else
            Return True
        End If
    End Function
    
    ''' <summary>
    ''' Promotes a full data set. This happens only when Ts.Ini Mode is ALLOK and
    ''' Data\AccDataAll.Mdb exists. If the new database reports no tables it is deleted. Otherwise
    ''' it overwrites AccData.Mdb, is deleted, and Mode goes back to OK, so the copy happens once.
    ''' The database type comes from Dbtype ("Access" selects OleDB).
    ''' </summary>
    Private Sub CopyAllMode()
        Dim sTemp As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_Path & "\Ts.Ini", "Last", "Mode", "")

        If Not UCase(sTemp) = "ALLOK" Then
            Exit Sub
        End If
        If Not System.IO.File.Exists(sDataPath & "\AccDataAll.Mdb") Then
            Exit Sub
        End If
        Dim AllDb As DbFactory.DbFactory = Nothing


        Try

            DbType = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "wcf", "Dbtype", "Access")
            If UCase(DbType) = "ACCESS" Then
                AllDb = New DbFactory.DbFactory(DbFactory.DbFactory.DbType.OleDB)
            Else
                AllDb = New DbFactory.DbFactory(DbFactory.DbFactory.DbType.MicroSoft)
            End If
            AllDb.Path = sDataPath
            AllDb.DbName = "AccDataAll.Mdb"
            If AllDb.CheckDbhaveTable() = False Then
                Kill(sDataPath & "\AccDataAll.Mdb")
                Exit Sub
            End If

            My.Computer.FileSystem.CopyFile(sDataPath & "\AccDataAll.Mdb", sDataPath & "\AccData.Mdb", True)
            Kill(sDataPath & "\AccDataAll.Mdb")
            MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(_Path & "\Ts.Ini", "Last", "Mode", "OK")
            WriteFile(sLogFile, "【全部更新Copy】数据成功!!", "APP")

        Catch ex As Exception
            WriteFile(sLogFile, "拷贝全部更新出错!!" & ex.Message, "APP")
        Finally
            If Not AllDb Is Nothing Then
                AllDb.Close()
                AllDb.CloseAdox()
                AllDb = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Housekeeping job for every mode except END: prune old backups and logs, promote a full data
    ''' set, run any pending update package, then roll the log folder. The timer is restarted
    ''' whatever happens.
    ''' </summary>
    Protected Sub tmrCheck_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If UCase(WcfMode) = "END" Then
            WriteFile(sLogFile, "tmrCheck stop!")
            tmrCheck.Stop()
            Exit Sub
        End If
        Try

            tmrCheck.Stop()

            ClearBackFiles()
            CopyAllMode()
            checkAutoUpdate()
            MakeLogFile()
            tmrCheck.Start()
        Catch ex As Exception
            tmrCheck.Start()
            WriteFile(sLogFile, "CheckTimer!")
            WriteFile(sLogFile, "CheckTimer!!" & vbCrLf & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
        Finally
            tmrCheck.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Runs an update package at most once, using Update\SeaPos\AutoRun\Setup.Ini [Run] RunOk as
    ''' the done flag. Temp is emptied, AutoRun.Rar is extracted into it, and Ok.Ini is written as
    ''' the marker RunBat needs. Run.Ini's RunMode decides what happens next: anything but NOW_CODS
    ''' marks the package done without running it. A failed extraction or batch run leaves RunOk
    ''' unset, so the next check tick retries.
    ''' </summary>
    Private Sub checkAutoUpdate()

        If UCase(WcfMode) = "END" Then
            Exit Sub
        End If

        Dim bCanRun As Boolean = True
        If Not My.Computer.FileSystem.FileExists(_UpdatePath & "\AutoRun\AutoRun.Rar") Then
            Exit Sub
        End If
        Dim sOldVbs As String = ""
        Dim sFolder As String = _UpdatePath & "\AutoRun\Temp"
        Dim sRunBat As String = ""
        If Not My.Computer.FileSystem.FileExists(_UpdatePath & "\AutoRun\Setup.Ini") Then
            Exit Sub
        End If
        sOldVbs = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\AutoRun\Setup.Ini", "Run", "RunOk", "N")
        If UCase(sOldVbs) = "Y" Then
            Exit Sub
        End If

        Try

            ' Deleting a file named Temp, creating the folder, deleting it with its contents and
            ' creating it again leaves an empty Temp folder. Errors are only logged.
            If My.Computer.FileSystem.FileExists(sFolder) = True Then My.Computer.FileSystem.DeleteFile(sFolder)
            If My.Computer.FileSystem.DirectoryExists(sFolder) = False Then My.Computer.FileSystem.CreateDirectory(sFolder)
            If My.Computer.FileSystem.DirectoryExists(sFolder) = True Then My.Computer.FileSystem.DeleteDirectory(sFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            If My.Computer.FileSystem.DirectoryExists(sFolder) = False Then My.Computer.FileSystem.CreateDirectory(sFolder)

        Catch ex As Exception
            WriteFile(sLogFile, "【checkAutoUpdate】" & vbCrLf & ex.Message)
        End Try

        ' Temp has just been emptied, so Run.Ini is normally absent and the archive is extracted
        ' again on each attempt.
        If My.Computer.FileSystem.FileExists(sFolder & "\Run.Ini") = False Then
            If UnZipFile(_UpdatePath & "\AutoRun\AutoRun.Rar", sFolder) = "N" Then Exit Sub
            MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sFolder & "\Ok.Ini", "OK", "OK", "OK")
        End If
        sRunBat = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFolder & "\Run.Ini", "RunMode", "RunMode", "")
        If Not UCase(sRunBat) = "NOW_CODS" Then
            MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(_UpdatePath & "\AutoRun\Setup.Ini", "Run", "RunOk", "Y")
            Exit Sub
        End If


        ' LOCAL runs AutoRun.bat and LANEND runs AutoRunLanEnd.bat. A missing batch file is
        ' skipped and still counts as success.
        If UCase(WcfMode) = "LOCAL" Then
            If My.Computer.FileSystem.FileExists(sFolder & "\AutoRun.bat") = True Then
                If RunBat(sFolder & "\AutoRun.bat", sFolder & "\Ok.Ini") = False Then bCanRun = False
            End If
        End If
        If UCase(WcfMode) = "LANEND" Then
            If My.Computer.FileSystem.FileExists(sFolder & "\AutoRunLanEnd.bat") = True Then
                If RunBat(sFolder & "\AutoRunLanEnd.bat", sFolder & "\Ok.Ini") = False Then bCanRun = False
            End If
        End If
        My.Computer.FileSystem.DeleteDirectory(sFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
        If bCanRun Then
            MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(_UpdatePath & "\AutoRun\Setup.Ini", "Run", "RunOk", "Y")
            MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(_UpdatePath & "\AutoRun\Setup.Ini", "HT", "UPdateOk", "OK")
        End If
    End Sub
    Protected Overrides Sub OnCustomCommand(ByVal command As Integer)
        MyBase.OnCustomCommand(command)
    End Sub
    Private Function RunBat(ByVal sOldBat As String, ByVal sOkFile As String) As Boolean
        If My.Computer.FileSystem.FileExists(sOldBat) = False Then
            Return False
        End If
        If My.Computer.FileSystem.FileExists(sOkFile) = False Then
            Return False
        End If
        Dim sFolder As String = My.Computer.FileSystem.GetParentPath(sOldBat)
        Dim sPostFix As String = System.IO.Path.GetExtension(sOldBat)
        Dim sNewFile As String = System.IO.Path.GetFileNameWithoutExtension(sOldBat) & ".Temp" & sPostFix
        Dim objWriter As System.IO.StreamWriter = Nothing
        Dim objReader As System.IO.StreamReader = Nothing

        Dim sTemp As String = ""
        Dim sv1, sv2, sv3 As String
        sv1 = ""

        sv2 = ""
        sv3 = ""
        Dim sWinDir As String = System.Environment.GetEnvironmentVariable("windir") & "\Microcode"
        If My.Computer.FileSystem.DirectoryExists(sWinDir) = False Then My.Computer.FileSystem.CreateDirectory(sWinDir)
        Dim sFile As String = sWinDir & "\Microcode.Ini"
        sv1 = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "Path", "CODS", "")
        sv2 = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "Path", "SeaPos", "")
        sv3 = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "Path", "LanEnd", "")

        If My.Computer.FileSystem.FileExists(sFolder & "\" & sNewFile) = True Then
            Kill(sFolder & "\" & sNewFile)
        End If
        Try

            ' Writes with the system's default ANSI encoding, so cmd reads the batch in its usual
            ' code page. Any stale copy was deleted above, because append mode would otherwise add
            ' to it.
            objWriter = New System.IO.StreamWriter(sFolder & "\" & sNewFile, True, System.Text.Encoding.Default)
            objReader = New System.IO.StreamReader(sOldBat)
            Do Until objReader.EndOfStream
                sTemp = objReader.ReadLine()
                sTemp = ReplaceExp(sTemp, "@CodsPath", sv1)
                sTemp = ReplaceExp(sTemp, "@SeaPosPath", sv2)
                sTemp = ReplaceExp(sTemp, "@LanEndPath", sv3)
                objWriter.WriteLine(sTemp)
            Loop

            objWriter.Dispose()
            objReader.Dispose()
            objWriter = Nothing
            objReader = Nothing

            If My.Computer.FileSystem.FileExists(sFolder & "\" & sNewFile) = True Then
                ProcessBatchFile(sFolder & "\" & sNewFile)
            End If
            Return True
        Catch ex As Exception
            WriteFile(sLogFile, "【RunBat】" & vbCrLf & ex.Message)
        Finally
            If Not objWriter Is Nothing Then
                objWriter.Close()
                objWriter.Dispose()
                objWriter = Nothing
            End If
            If Not objReader Is Nothing Then
                objReader.Close()
                objReader.Dispose()
                objReader = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Runs the batch hidden, without the shell, from its own folder, and waits at most 10 seconds.
    ''' It returns 1 and kills the process if the batch is still running, otherwise 0. Example: a
    ''' batch still running after 10 s gets nExit=1 and is killed, while one that exited with code 3
    ''' returns 0.
    ''' </summary>
    Public Function ProcessBatchFile(ByVal sBatFile As String) As Integer
        Dim proc As New Process()
        Dim info As New ProcessStartInfo()
        ' Not redirecting output so we don't have to process it.
        info.UseShellExecute = False
        ' No window is needed.
        info.CreateNoWindow = True
        proc.StartInfo = info

        proc.StartInfo.FileName = sBatFile
        proc.StartInfo.WorkingDirectory = My.Computer.FileSystem.GetParentPath(sBatFile)
        proc.Start()

        ' Wait at most 10 seconds for the batch file to finish.
        proc.WaitForExit(10000)

        Dim nExit As Integer = If(proc.HasExited, proc.ExitCode, 1)
        If ((nExit > 0) _
           And (proc.HasExited = False)) Then
            ProcessBatchFile = 1
            proc.Kill()
        Else
            ProcessBatchFile = 0
        End If
    End Function
    ''' <summary>
    ''' Extracts an archive with the WinRAR.exe bundled under the application base. " x
    ''' &lt;archive&gt; &lt;folder&gt; -r -y" extracts with full paths, recurses and answers yes to
    ''' every prompt. It waits with no time limit and returns "Y" only for exit code 0, and "N" for
    ''' a missing tool or archive, a non-zero code or an exception.
    ''' </summary>
    Private Function UnZipFile(ByVal sZipFile As String, ByVal sPath As String) As String
        Dim objStartInfo As New ProcessStartInfo()
        Dim obj As Process = Nothing
        Try

            Dim sWinRar As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\WinRar\WinRAR.exe"
            If sWinRar = "" Then Return "N"
            If System.IO.File.Exists(sWinRar) = False Then
                Return "N"
            End If

            If System.IO.File.Exists(sZipFile) = False Then
                Return "N"
            End If
            '-x:解压,-y,所有提示回答YES
            objStartInfo.FileName = sWinRar
            objStartInfo.Arguments = " x """ & sZipFile & """ " & """" & sPath & """ -r -y"
            objStartInfo.CreateNoWindow = False
            objStartInfo.WindowStyle = ProcessWindowStyle.Hidden
            obj = Process.Start(objStartInfo)
            obj.WaitForExit()
            Dim nExitCode As Integer = obj.ExitCode

            If Not objStartInfo Is Nothing Then objStartInfo = Nothing
            If Not obj Is Nothing Then
                obj.Close()
                obj.Dispose()
                obj = Nothing
            End If


            If nExitCode <> 0 Then Return "N"
            Return "Y"
        Catch ex As Exception


            WriteFile(sLogFile, "【UnzipFile】" & vbCrLf & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
            Return "N"
        Finally
            If Not objStartInfo Is Nothing Then objStartInfo = Nothing
            If Not obj Is Nothing Then
                obj.Close()
                obj.Dispose()
                obj = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Version-check job, skipped in END mode. autoCheckUpdate is a string compared with a Boolean,
    ''' so VB converts it. "False" skips the check, and text that is not a Boolean throws, is logged
    ''' and also ends the tick. After a check the timer restarts in Finally.
    ''' </summary>
    Protected Sub tmrVerCheck_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        tmrVerCheck.Stop()
        Try
            If autoCheckUpdate = False Then WriteFile(sLogFile, "autoCheckUpdate=False") : Exit Sub
        Catch ex As Exception
            WriteFile(sLogFile, ex.Message)
            Exit Sub
        End Try
        If UCase(WcfMode) = "END" Then
            WriteFile(sLogFile, "tmrVerCheck stop!")
            tmrVerCheck.Stop()
            Exit Sub
        End If
        Try

            tmrVerCheck.Stop()


            CheckVerUpdate()

        Catch ex As Exception
            WriteFile(sLogFile, "CheckVer!!" & vbCrLf & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
        Finally
            tmrVerCheck.Start()
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as CheckVer, but it returns at once in END mode and logs under its own messages.
    ''' </summary>
    Private Sub CheckVerUpdate()
        If UCase(WcfMode) = "END" Then
            Exit Sub
        End If
        Dim oAcc As New GetWcfDataSet.AccWcfData(sFile, GetWcfDataSet.AccWcfData.SendMode.FromServer)
        RemoveHandler oAcc.ServerSay, AddressOf WcfCodsV2.MyWcf.WcfCods.ServerSay
        AddHandler oAcc.ServerSay, AddressOf WcfCodsV2.MyWcf.WcfCods.ServerSay
        Try

            WriteFile(sLogFile, "版本检测!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!", "APP")
            oAcc.StartCheckVer()

            WriteFile(sLogFile, "【版本检测】数据结束.!!", "APP")
        Catch ex As Exception
            WriteFile(sLogFile, "版本检测!!" & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
        Finally

            oAcc.CloseClient()
            oAcc = Nothing
        End Try
    End Sub
    Protected Sub tmrBlockIp_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Dim connStr As String = "server=localhost;database=master;Trusted_Connection = SSPI"

        Dim sConn As SqlConnection = Nothing
        Dim sTemp1 As String = ""
        Dim sql As String = ""
        Try

            sConn = New SqlConnection(connStr)
            sConn.Open()
            sTemp1 = getLocalIp()
            If sTemp1.Trim = "" Then sTemp1 = "127.0.0.1"

            sql &= " ALTER ENDPOINT [TSQL Default TCP] "
            sql &= " STATE = STOPPED "
            RunSql(sql, sConn)
            sql = "drop ENDPOINT [TSQL User TCP]"
            RunSql(sql, sConn)
            sql = " CREATE ENDPOINT [TSQL User TCP] "
            sql &= " STATE = STARTED "
            sql &= " AS TCP( "
            sql &= " LISTENER_PORT = 1433, "
            sql &= " LISTENER_IP = ({0})"
            sql &= ") FOR TSQL()"
            sql = String.Format(sql, sTemp1)
            RunSql(sql, sConn)
            sql = " GRANT CONNECT ON ENDPOINT::[TSQL User TCP] TO [public]"
            RunSql(sql, sConn)
        Catch ex As Exception
        Finally
            If Not sConn Is Nothing Then
                sConn.Close()
                sConn.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first DNS host address that checkIp4 accepts, in the order DNS lists them, or ""
    ''' if none passes. IPv6 addresses contain colons and never match.
    ''' </summary>
    Public Function getLocalIp() As String

        For Each ii As System.Net.IPAddress In System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName).AddressList
            If checkIp4(ii.ToString) Then Return ii.ToString
        Next
        Return ""
    End Function
    Public Function checkIp4(ByVal sIp As String) As Boolean
        Dim RegStr As String = "^([1-9]|\d{2}|1[0-9]{1,2}|2[0-5]{2})\.(\d{1,2}|1[0-9]{1,2}|[1-2][0-5]{2})\.(\d{1,2}|1[0-9]{1,2}|[1-2][0-5]{2})\.(\d{1,2}|1[0-9]{1,2}|[1-2][0-5]{2})$"
        If Regex.IsMatch(sIp, RegStr) = True Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns True on success and False on any SQL or connection error, without logging, so a
    ''' caller can move on to its next statement.
    ''' </summary>
    Private Function RunSql(ByVal sSql As String, ByVal dCon As SqlConnection) As Boolean

        Dim dComm As SqlCommand = Nothing
        Try

            dComm = New SqlCommand(sSql, dCon)
            dComm.CommandType = CommandType.Text
            dComm.ExecuteNonQuery()
            dComm.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Hosting step. All timers stop while HostMeWcf runs. On success the data, sales, check,
    ''' version and heart timers start. On failure only this timer restarts, so hosting is retried
    ''' every HostTime milliseconds until it succeeds.
    ''' </summary>
    Protected Sub tmrHostWcf_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        tmrCheck.Stop()
        tmrData.Stop()
        tmrXs.Stop()
        tmrHostWcf.Stop()
        tmrVerCheck.Stop()
        tmrheart.Stop()
        Dim bOk As Boolean = False

        bOk = HostMeWcf()
        If bOk Then
            WriteFile(sLogFile, "Wcf宿主进程成功开启,开始启动【客户端状态检测】定时器")
            WriteFile(sLogFile, "开启Data", "APP")
            tmrData.Start()
            tmrXs.Start()
            tmrCheck.Start()
            tmrVerCheck.Start()
            tmrheart.Start()
        Else
            WriteFile(sLogFile, "【宿主】失败！重新启动【宿主】定时器希望下次能启动【登陆】定时器.")
            tmrHostWcf.Start()
        End If

    End Sub

#Region "Time"
    ''' <summary>
    ''' Asks the server for its time as one comma-separated string. Callers expect the date in
    ''' element 0 and the time in element 1. It returns Nothing when the server sends nothing or the
    ''' call fails, and the client is always closed.
    ''' </summary>
    Private Function getServerDateTime() As String()
        Dim bOk As Boolean = False
        Dim sTime As String = Nothing
        Dim oAcc As New GetWcfDataSet.AccWcfData(sFile)
        Try

            sTime = oAcc.getServerDateTime

            If sTime Is Nothing Then Return Nothing
            Return sTime.Split(",")


        Catch ex As Exception
            WriteFile(sLogFile, "getServerDateTime!!" & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
            Return Nothing
        Finally
            oAcc.CloseClient()
            oAcc = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Guards the local clock. Each pass sleeps one second and compares the measured gap, rounded
    ''' to whole seconds, with 1. A difference above one second puts the clock back to the start
    ''' time plus one second. Example: if the clock jumps 10 s forward during a sleep, the measured
    ''' gap is 11, the difference is 10, and the jump is undone. isStop parks the loop so that a
    ''' deliberate change by the heart timer is not reverted.
    ''' </summary>
    Private Sub TimeMonitorThreadLoop()
        Dim SyncSec As Integer = 1
        Dim TimeSpan As Integer = 1
        While True
            While isStop
                Thread.Sleep(100)
            End While
            Dim t1 As DateTime = DateTime.Now
            Thread.Sleep(SyncSec * 1000)
            Dim t2 As DateTime = DateTime.Now
            Dim TS As TimeSpan = t2.Subtract(t1)
            Dim Span As Integer = Math.Abs(CInt(TS.TotalSeconds) - SyncSec)
            'If time error > 1 second
            If Span > TimeSpan Then
                setSystemDateTime(t1.AddSeconds(SyncSec))
            End If
        End While
    End Sub
    Private TimeMonitorThread As Thread
    ''' <summary>
    ''' Assigning VB's Today and TimeOfDay sets the system date and then the time, which needs the
    ''' privilege to change the system time.
    ''' </summary>
    Private Sub setSystemDateTime(ByVal oDate As Date)


        Today = oDate
        TimeOfDay = oDate
    End Sub
    Private isStop As Boolean = False
    ''' <summary>
    ''' Returns True when oDate and the local clock differ, in either direction, by more than
    ''' P_Timelag milliseconds (raised to at least 1000). Example: server 10:05:00 against local
    ''' 10:02:30 is 150000 ms, more than the default 120000, so the clock is reset.
    ''' </summary>
    Private Function CanSetSystemDateTime(ByVal oDate As Date) As Boolean
        If Val(P_Timelag) < 1000 Then
            P_Timelag = CInt("1000")

        End If
        Dim tStart As Date = oDate
        Dim tEnd As Date = DateTime.Now
        Dim TS As TimeSpan = Nothing
        Dim total As Long = 0
        TS = tStart - tEnd
        total = TS.TotalMilliseconds
        total = IIf(total < 0, 0 - total, total)
        If total > Val(P_Timelag) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Joins the date and time text with a space and parses them with the current culture's rules.
    ''' Text that cannot be parsed throws to the caller.
    ''' </summary>
    Private Function CanSetSystemDateTime(ByVal systemDate As String, ByVal SystemTime As String) As Boolean
        Dim oDate As Date = DateTime.Parse(systemDate & " " & SystemTime)
        Return CanSetSystemDateTime(oDate)
    End Function
#End Region
    ''' <summary>
    ''' Clock-sync job outside END mode. It fetches the server time and, when the gap is too large,
    ''' parks the guard loop for 2 s, sets the date and then the time, and releases the loop after
    ''' another 2 s. The 2 s wait lets the guard finish its current one-second pass before the
    ''' change. Exit Sub inside Try still runs Finally, so the timer always restarts.
    ''' </summary>
    Protected Sub tmrheart_Elapsed(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        If UCase(WcfMode) = "END" Then
            tmrheart.Stop()
            Exit Sub
        End If
        Try
            tmrheart.Stop()

            WriteFile(sLogFile, "tmrHeart Stop --------------")
            WriteFile(sLogFile, "开始同步时间..", "APP")

            Dim systemDateTime() As String = Nothing
            systemDateTime = getServerDateTime()
            If systemDateTime Is Nothing Then
                Exit Sub

            End If

            If CanSetSystemDateTime(systemDateTime(0), systemDateTime(1)) Then


                isStop = True
                Thread.Sleep(2000)

                Today = DateTime.Parse(systemDateTime(0))
                TimeOfDay = DateTime.Parse(systemDateTime(1))
                isStop = False
                Thread.Sleep(2000)

            End If
        Catch ex As Exception
            WriteFile(sLogFile, "同步时间出错!!" & vbCrLf & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

        Finally
            tmrheart.Start()
            WriteFile(sLogFile, "tmrHeart Start --------------")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when no client exists. Otherwise it returns True only if the ImAlive call does
    ''' not throw, and failures are logged.
    ''' </summary>
    Private Function SendHeart() As Boolean
        If myCodsClient Is Nothing Then Return False
        Dim bOk As Boolean = False
        Dim oldT As DateTime = Nothing
        Dim newT As DateTime = Nothing
        Dim oldSpan As TimeSpan = Nothing
        Dim sCanSend As String = ""
        Try
            myCodsClient.ImAlive(meInfo._UserId)
            bOk = True
        Catch ex As Exception

            bOk = False
            WriteFile(sLogFile, "SendHeart:")
            WriteFile(sLogFile, "SendHeart:" & vbCrLf & ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
        End Try
        Return bOk
    End Function
    ''' <summary>
    ''' Stores a notice in DataChanged.Ini [Message] Show. Each call overwrites the previous notice.
    ''' </summary>
    Private Sub setVposShowXx(ByVal sString As String)
        Dim sChgFile As String = _Path & "\DataChanged.Ini"
        MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sChgFile, "Message", "Show", sString)

    End Sub
    ''' <summary>
    ''' Deletes the files directly inside the Change folder. Subfolders are left alone.
    ''' </summary>
    Private Sub ClearChgDate()
        Dim sFiles As List(Of String) = Nothing
        If IO.Directory.Exists(sChgDataPath) = True Then
            For Each si As String In My.Computer.FileSystem.GetFiles(sChgDataPath)
                My.Computer.FileSystem.DeleteFile(si)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Looks only at the first file the folder listing returns. A name whose first part is "N"
    ''' gives Nothing, which is the default Date. Otherwise parts 5 and 6 are turned back into a
    ''' date and a time by replacing "+" with "-" and ":" (a part 6 of "10+20+30" becomes 10:20:30).
    ''' A name with fewer than seven parts throws.
    ''' </summary>
    Private Function GetLastChgDate() As Date
        If IO.Directory.Exists(sChgDataPath) = False Then Return Nothing
        If IO.Directory.GetFiles(sChgDataPath).Length <= 0 Then Return Nothing
        Dim sData As String = ""
        Dim sTime As String = ""
        Dim sSqlFileS As String() = Nothing
        Dim sSqlFile As String = ""
        Dim sDt As String = ""
        Dim sDt1 As String = ""
        For Each si As String In My.Computer.FileSystem.GetFiles(sChgDataPath)
            sSqlFile = IO.Path.GetFileNameWithoutExtension(si)
            sSqlFileS = sSqlFile.Split("_")
            If sSqlFileS(0) = "N" Then
                Return Nothing
            End If
            sData = Replace(sSqlFileS(5), "+", "-")
            sTime = Replace(sSqlFileS(6), "+", ":")
            Exit For
        Next
        Return DateTime.Parse(sData & " " & sTime)
    End Function
    ''' <summary>
    ''' Prunes d:\AccBackUp, d:\AccBackUpBig and the log folder, keeping the newest N subfolders of
    ''' each by creation time. N comes from ParaSetup.Ini [ACC_Backup] (accbackupDays,
    ''' accbackupBigDays, LogFileDays, default 5 each). Example: eight folders with N=5 means
    ''' indexes 0 to 2, the three oldest, are deleted. With N or fewer folders nothing is removed.
    ''' Each failed delete is logged and the rest continue.
    ''' </summary>
    Public Sub ClearBackFiles()
        Dim qqq As Integer = Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_Path & "\ParaSetup.Ini", "ACC_Backup", "accbackupDays", "5"))
        Dim qqqbig As Integer = Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_Path & "\ParaSetup.Ini", "ACC_Backup", "accbackupBigDays", "5"))

        ' Read but not used by the pruning below.
        Dim iii As Integer = Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_Path & "\ParaSetup.ini", "ACC_Backup", "XsdataDays", "30"))

        Dim jjj As Integer = Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_Path & "\ParaSetup.Ini", "ACC_Backup", "LogFileDays", "5"))
        Dim sdir As String = ""

        If My.Computer.FileSystem.DirectoryExists("d:\AccBackUp") Then
            Dim di As New IO.DirectoryInfo("d:\AccBackUp")

            Dim diar1 As IO.DirectoryInfo() = di.GetDirectories()


            Array.Sort(diar1, New DirComparer())


            For j As Integer = 0 To diar1.Length - qqq - 1

                sdir = diar1(j).FullName

                Try
                    My.Computer.FileSystem.DeleteDirectory(sdir, FileIO.DeleteDirectoryOption.DeleteAllContents)

                Catch ex As Exception
                    WriteFile(sLogFile, ex.Message)

                End Try

            Next

        End If
        If My.Computer.FileSystem.DirectoryExists("d:\AccBackUpBig") Then
            Dim di As New IO.DirectoryInfo("d:\AccBackUpBig")

            Dim diar1 As IO.DirectoryInfo() = di.GetDirectories()


            Array.Sort(diar1, New DirComparer())


            For j As Integer = 0 To diar1.Length - qqqbig - 1

                sdir = diar1(j).FullName

                Try
                    My.Computer.FileSystem.DeleteDirectory(sdir, FileIO.DeleteDirectoryOption.DeleteAllContents)

                Catch ex As Exception
                    WriteFile(sLogFile, ex.Message)

                End Try

            Next

        End If
        If My.Computer.FileSystem.DirectoryExists(sLogPath) Then
            Dim di As New IO.DirectoryInfo(sLogPath)

            Dim diar1 As IO.DirectoryInfo() = di.GetDirectories()


            Array.Sort(diar1, New DirComparer())


            For j As Integer = 0 To diar1.Length - jjj - 1

                sdir = diar1(j).FullName

                Try
                    My.Computer.FileSystem.DeleteDirectory(sdir, FileIO.DeleteDirectoryOption.DeleteAllContents)

                Catch ex As Exception
                    WriteFile(sLogFile, ex.Message)

                End Try

            Next

        End If

    End Sub
    ''' <summary>
    ''' Orders FileInfo objects by name with the current culture's string comparison.
    ''' </summary>
    Private Class FileComparerByName
        Implements IComparer


        Private Function Compare(ByVal Obj1 As Object, ByVal Obj2 As Object) As Integer _
            Implements System.Collections.IComparer.Compare

            Dim objFile1 As IO.FileInfo = TryCast(Obj1, IO.FileInfo)
            Dim objFile2 As IO.FileInfo = TryCast(Obj2, IO.FileInfo)

            Return objFile1.Name.CompareTo(objFile2.Name)

        End Function

    End Class

    ''' <summary>
    ''' Orders FileInfo objects by creation time, oldest first.
    ''' </summary>
    Private Class FileComparer
        Implements IComparer


        Private Function Compare(ByVal Obj1 As Object, ByVal Obj2 As Object) As Integer _
            Implements System.Collections.IComparer.Compare

            Dim objFile1 As IO.FileInfo = TryCast(Obj1, IO.FileInfo)
            Dim objFile2 As IO.FileInfo = TryCast(Obj2, IO.FileInfo)

            Return objFile1.CreationTime.CompareTo(objFile2.CreationTime)

        End Function
    End Class

    ''' <summary>
    ''' Orders DirectoryInfo objects by creation time, oldest first, which is the order
    ''' ClearBackFiles relies on when it deletes from the front.
    ''' </summary>
    Private Class DirComparer
        Implements IComparer


        Private Function Compare(ByVal Obj1 As Object, ByVal Obj2 As Object) As Integer _
            Implements System.Collections.IComparer.Compare

            Dim objFile1 As IO.DirectoryInfo = TryCast(Obj1, IO.DirectoryInfo)
            Dim objFile2 As IO.DirectoryInfo = TryCast(Obj2, IO.DirectoryInfo)

            Return objFile1.CreationTime.CompareTo(objFile2.CreationTime)

        End Function
    End Class
    
    ''' <summary>
    ''' The call binds to the shared Regex.Replace overload, so the empty-pattern instance plays no
    ''' part. patrn is matched as a regular expression, ignoring case, and a "$" in replStr is read
    ''' as a substitution.
    ''' </summary>
    Private Function ReplaceExp(ByVal srcstr, ByVal patrn, ByVal replStr) As String
        Dim myRegExp = New Regex("", RegexOptions.IgnoreCase)
        Return myRegExp.Replace(srcstr, patrn, replStr, RegexOptions.IgnoreCase)
    End Function
    ''' <summary>
    ''' Appends one time-stamped line for "APP", otherwise overwrites the file. Outside END mode the
    ''' same text is also relayed through WcfCods.ServerSay. Every error is swallowed, so logging
    ''' never interrupts the caller, and each call ends with an nSleep pause.
    ''' </summary>
    Private Sub WriteFile(ByVal sFile As String, ByVal sString As String, Optional ByVal sMode As String = "APP")
        Dim oWrite As IO.StreamWriter = Nothing
        Try

            If sMode = "APP" Then
                oWrite = New IO.StreamWriter(sFile, True, System.Text.Encoding.Default)
            Else
                oWrite = New IO.StreamWriter(sFile, False, System.Text.Encoding.Default)
            End If
            oWrite.WriteLine(Date.Now.ToString & ":" & sString)
            If Not UCase(WcfMode) = "END" Then
                WcfCodsV2.MyWcf.WcfCods.ServerSay(sString)
            End If
            Threading.Thread.Sleep(nSleep)
        Catch ex As Exception

        Finally
            If Not oWrite Is Nothing Then
                oWrite.Close()
                oWrite.Dispose()
                oWrite = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Forwards a message through the client when one exists, then records it in today's
    ''' Message.txt. Without a client it returns before recording anything, and a send failure is
    ''' logged but the message is still recorded.
    ''' </summary>
    Public Sub HostMessage(ByVal sId As String, ByVal sMessage As String, ByVal sMode As String)
        If myCodsClient Is Nothing Then Exit Sub
        Try
            myCodsClient.WcfToWcf(meInfo._UserId, sMessage)
        Catch ex As Exception
            WriteFile(sLogFile, "向服务器端传递远程消息出错")
            WriteFile(sLogFile, ex.Message)
            If ex.InnerException Is Nothing = False Then
                WriteFile(sLogFile, "Inner" & vbCrLf & ex.InnerException.Message)
            End If
        End Try
        WriteFile(sMessageFile, "从远程服务端传来消息:" & vbCrLf & "UserI的:【" & sId & "(" & sMode & ")】:" & sMessage)
    End Sub
End Class
