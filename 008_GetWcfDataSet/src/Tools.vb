' Prepares sales data and task settings held in INI files. CheckRj trims the Xs table of a DataSet
' in place to one store and one day, and returns a note on what it removed. TaskClass must have
' CreateTask called first: it loads store identity, the last uploaded date, and the parameter and
' structure versions, then picks a fetch mode. WriteLastNy_time records a finished sales upload.
' Ts.ini is the shared state: CreateTask reads its NextMode key and resets it, and its Last
' section carries dates from one run to the next.
Imports MicrocodeShared.MicrocodeStrIoClass
Imports ZipDbClass.DSClass
Imports MicrocodeShared.SysConfigClass
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Data.SqlClient
Public Module Tools

    ''' <summary>
    ''' 检查销售数据(Xs表):删除非本店数据、最小日期之外的数据、
    ''' 以及同时存在销售时的日结标志,返回说明信息
    ''' </summary>
    ''' 
    Public Function CheckRj(ByVal dset As DataSet, ByVal sNo1 As String) As String
        ' Rows are deleted and committed in the caller's own table, so the DataSet holds the
        ' trimmed data afterwards. Each later note replaces sRet instead of adding to it, so only
        ' the last note that applies is returned.
        If dset Is Nothing = True Then
            Return ""
        End If
        Dim tb0 As DataTable = Nothing
        Dim rows() As DataRow
        Dim bb As Boolean
        Dim strTmp As String
        Dim strTmp0 As String
        Dim sRet As String = ""
        '判断数据源
        If dset.Tables.Contains("Xs") = False Then
            Return ""
        End If
        tb0 = dset.Tables("Xs")
        ' Commits pending edits first so rows already marked Deleted are dropped; the Field calls
        ' below would throw on a deleted row.
        tb0.AcceptChanges()
        If tb0.Rows.Count <= 0 Then
            Return sRet
        End If
        '删除不是本店的数据
        rows = tb0.Select("Sc<>'" + Replace(sNo1, "'", "''") + "'")
        bb = False
        strTmp = ""
        For Each r0 As DataRow In rows
            bb = True
            ' Only the store number of the last deleted row ends up in the note.
            strTmp = r0("sc").ToString
            r0.Delete()
        Next
        If bb = True Then
            sRet = "(禁传)不是本店的销售数据->" + strTmp + "店"
        End If
        ' Physically removes the deleted rows before the LINQ grouping reads Ny and Sc.
        tb0.AcceptChanges()

        '按日期和店号分组
        Dim dtGroup = From t In tb0.Rows.Cast(Of DataRow)()
              Group t By Ny = t.Field(Of String)("Ny"), Sc = t.Field(Of String)("Sc") Into Group
              Select Ny, Sc

        ' The query is deferred, so it is evaluated here and again by the loop below.
        If dtGroup.Count <= 0 Then
            Return sRet
        End If

        ' Sentinel above any normal Ny text; Ny is compared as a string, so with values "02" and
        ' "01" the loop keeps "01".
        strTmp = "9999-99-99"
        '判断最小日期
        For Each drNy In dtGroup
            If drNy.Ny < strTmp Then
                strTmp = drNy.Ny
            End If
        Next

        ' A null Ny compares as empty text, becomes the minimum and ends here; this return also
        ' drops any store note gathered above.
        If strTmp = "9999-99-99" Or strTmp = "" Then
            Return ""
        End If
        ''删除除最小日期之外的数据
        rows = tb0.Select("Ny<>'" + Replace(strTmp, "'", "''") + "'")
        bb = False
        For Each r0 As DataRow In rows
            r0.Delete()
            bb = True
        Next
        If bb = True Then
            sRet = " 多天日期[只传最小日期【" + strTmp + "】的销售]"
        End If
        tb0.AcceptChanges()

        '删除有日结标志话又有销售
        rows = tb0.Select("Spno='JZBZ'")
        strTmp0 = ""
        If rows.Length > 0 Then
            Dim rows1() As DataRow
            rows1 = tb0.Select("spno<>'JZBZ'")
            bb = False
            If rows1.Length > 0 Then
                bb = False
                For Each r0 As DataRow In rows
                    ' After the date filter every remaining row shares one Ny, so the note names
                    ' that day.
                    strTmp0 = r0("ny").ToString
                    r0.Delete()
                    bb = True
                Next
            End If
            If bb = True Then
                sRet = " 有日结标志和销售数据[禁传" + strTmp0 + "日结标志]"
            End If
        End If
        tb0.AcceptChanges()
        Return sRet
    End Function
End Module


''' <summary>
''' Every property except the file paths is Nothing until CreateTask has run.
''' </summary>
<Serializable()> _
Public Class TaskClass
    ''' <summary>
    ''' 服务端任务
    ''' </summary>
    ''' <remarks></remarks>
    Private TsSetupFIle As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Setup\Ts.Ini"
    ''' <summary>
    ''' All three INI paths sit in the Setup folder under the application base directory, Ts.ini
    ''' included.
    ''' </summary>
    Private StruSetupFIle As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Setup\StruSetup.Ini" '结构版本
    Private ParaSetupFIle As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Setup\ParaSetup.Ini" '参数版本
    Private _WcfSetupFile As String = ""

    ''' <summary>
    ''' Each read creates %windir%\Microcode if absent, then reads SeaPos from Microcode.Ini
    ''' (fallback D:\SeacapePos), e.g. giving D:\SeacapePos\bin\Server_POD\config.Ini.
    ''' </summary>
    Public ReadOnly Property POD_ConfigFile() As String
        Get
            Dim sConfigFile As String = ""
            Dim sSeaPath As String = ""
            Dim sPath As String = Environment.GetEnvironmentVariable("windir") + "\Microcode"

            If My.Computer.FileSystem.DirectoryExists(sPath) = False Then
                My.Computer.FileSystem.CreateDirectory(sPath)
            End If
            sSeaPath = GetS.RIni(sPath + "\Microcode.Ini", "path", "SeaPos", "D:\SeacapePos")
            sConfigFile = sSeaPath + "\bin\Server_POD\config.Ini"

            Return sConfigFile
        End Get
    End Property
    '初始化--------
    Private _WcfInfo As String
    Private _Bz As String
    Private _Sc As String
    Private _Skj As String
    Private _Mode As String
    Public ReadOnly Property WcfInfo() As String '主要传给记录日志
        Get
            Return _WcfInfo
        End Get
    End Property
    Public ReadOnly Property Bz() As String
        Get
            Return _Bz
        End Get
    End Property
    Public ReadOnly Property Sc() As String
        Get
            Return _Sc
        End Get
    End Property
    Public ReadOnly Property Skj() As String
        Get
            Return _Skj
        End Get
    End Property
    Public ReadOnly Property Mode() As String
        Get
            Return _Mode
        End Get
    End Property

    '一开始就获取,一定要放在这,因为是存ALL型的数据  得到上一次的数据配置时间
    Private _LastNy As String
    Private _LastTime As String
    Public ReadOnly Property lastNy() As String
        Get
            Return _LastNy
        End Get
    End Property

    ''' <summary>
    ''' Changes the date in memory only; Ts.ini is written by WriteLastNy_time.
    ''' </summary>
    Public Sub MakeLastNy(ByVal sNy As String)
        _LastNy = sNy
    End Sub
    '一开始就获取,一定要放在这,因为是存ALL型的数据  得到上一次的数据配置时间
    Public Sub MakeLastTime(ByVal sTime As String)
        _LastTime = sTime
    End Sub
    Public ReadOnly Property LastTime() As String
        Get
            Return _LastTime
        End Get
    End Property
    '----------
    Private _ParaVer As String
    Public ReadOnly Property ParaVer() As String
        Get
            Return _ParaVer
        End Get
    End Property
    Private _StruVer As String
    Public ReadOnly Property StruVer() As String
        Get
            Return _StruVer
        End Get
    End Property
    ''' <summary>
    ''' The loaders run first so that the mode switch and the NextMode check below can overwrite
    ''' ParaVer, StruVer and the last date. StruNoData, StruAndData and ParaNoData fall to Case Else
    ''' and act like Data.
    ''' </summary>
    Public Sub CreateTask(ByVal Mode As TaskMode)
        GetInitData()
        GetLastDateTime()
        GetParaVer()
        GetStruVer()
        Select Case Mode
            Case TaskMode.Data
                _Mode = "AUTO"
            Case TaskMode.ParaAndData
                _Mode = "AUTO"
            Case TaskMode.StruAndParaAndData
                _Mode = "ALL"
                _StruVer = "GETANDDATA"
                _ParaVer = "GETANDDATA"
            Case TaskMode.StruAndParaNoData
                _Mode = "AUTO"
                _StruVer = "GETNODATA"
                _ParaVer = "GETNODATA"
            Case Else
                _Mode = "AUTO"
        End Select

        '判断下次任务要取的数据 '一开始是从数据配置段取,取完修改数据配置段信息
        '然后修改数据任务种类 查这张表,就把下一个任务取数据的类型从新改为轮询AUTO
        Dim sNextMode As String = ""

        sNextMode = GetS.RIni(TsSetupFIle, "Last", "NextMode", "")
        ' A NextMode of ALL in any letter case overrides the requested mode and clears the last
        ' date and time. Because CreateTask then always writes Part, the ALL request applies to a
        ' single call unless it is written again.
        If UCase(sNextMode) = "ALL" Then
            _Mode = "ALL"
            _StruVer = "GETANDDATA"
            _ParaVer = "GETANDDATA"
            _LastNy = ""
            _LastTime = ""
        End If

        '无论随便是什么任务,默认都是下一个部分成功的时候取销售,
        'ALL的话,这个是优先级更高的,取包的时候就是先取包
        'AUTO和其他几个一样,有包就所什么数据,没有的话就取销售,但是如果没有取到销售,下次还得取销售
        'AUTO是隐藏的definite是项目定制的是在急难情况修改的AUTO
        WriteNextMode("Part")
    End Sub
    Public Sub WriteNextMode(ByVal sMode As String)
        GetS.WIni(TsSetupFIle, "Last", "NextMode", sMode)
    End Sub


    ''' <summary>
    ''' Only stores the path; nothing is read until CreateTask.
    ''' </summary>
    Public Sub New(ByVal sWcfSetupFile As String)
        '变量初始化
        _WcfSetupFile = sWcfSetupFile
    End Sub
    '获取数据最新数据配置时间----------------
    Private Sub GetLastDateTime()
        _LastNy = GetS.RIni(TsSetupFIle, "Last", "LastDate", "")
        _LastTime = GetS.RIni(TsSetupFIle, "Last", "LastTime", "")
    End Sub
    Private Sub GetParaVer()
        _ParaVer = GetS.RIni(ParaSetupFIle, "Ver", "Ver", "")
        Dim sTmp As String = ""

        sTmp = Get_Config_Md5_Ver()
        ' ParaVer becomes three parts joined by |: the ParaSetup version, the package hash and the
        ' POD config version. For example, versions 3 and 2 with hash text abc give "3|abc|2".
        _ParaVer += "|" + sTmp


        sTmp = GetS.RIni(POD_ConfigFile, "Ver", "Ver", "")
        _ParaVer += "|" + sTmp
    End Sub
    Public Function Get_Config_Md5_Ver() As String
        '获取POD程序包文件的MD5信息

        Dim retMd5 As String
        Dim sPackFile As String
        Dim sSeaPath As String = ""
        Dim sPath As String = Environment.GetEnvironmentVariable("windir") + "\Microcode"

        If My.Computer.FileSystem.DirectoryExists(sPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sPath)
        End If
        sPackFile = ""
        sSeaPath = GetS.RIni(sPath + "\Microcode.Ini", "path", "SeaPos", "D:\SeacapePos")

        sPackFile = sSeaPath + "\bin\Server_POD\Server_Pod.rar"
        ' The package path is built the same way as in POD_ConfigFile, and the value is whatever
        ' getMd5FromFile returns for Server_Pod.rar.
        retMd5 = getMd5FromFile(sPackFile)


        Return retMd5

    End Function


    Private Sub GetStruVer()
        _StruVer = GetS.RIni(StruSetupFIle, "Ver", "Ver", "")
    End Sub

    Private Sub GetInitData()
        ' Bz, store number and Skj are read from the Wcf section with SC, 9999 and 0001 passed as
        ' fallbacks.
        _Bz = GetS.RIni(_WcfSetupFile, "Wcf", "Bz", "SC")
        _Sc = GetS.RIni(_WcfSetupFile, "Wcf", "no1", "9999")
        _Skj = GetS.RIni(_WcfSetupFile, "Wcf", "Skj", "0001")

        Dim sWcfId As String = GetS.RIni(_WcfSetupFile, "Wcf", "WcfId", "")
        Dim sWcfName As String = GetS.RIni(_WcfSetupFile, "Wcf", "WcfName", "")
        ' Joined as id,name, e.g. "7,Shop"; with both keys missing this is ",".
        _WcfInfo = sWcfId + "," + sWcfName
    End Sub

    Public Function clone() As TaskClass
        '复制一个对象(所有字段均为字符串)
        Dim MyObject As TaskClass = CType(Me.MemberwiseClone(), TaskClass)
        Return MyObject
    End Function
    ''' <summary>
    ''' Writes the Mode key of the Last section, which CreateTask does not read; it reads NextMode.
    ''' </summary>
    Public Sub SetMode(ByVal sMode As String)
        GetS.WIni(TsSetupFIle, "Last", "Mode", sMode)
    End Sub
    ''客户端调用
    ''说明是从传销售回来时,就写日期

    Public Sub WriteLastNy_time(ByVal sNy As String, ByVal sTime As String)
        ' Stores the values that GetLastDateTime loads on the next CreateTask.
        GetS.WIni(TsSetupFIle, "Last", "LastDate", sNy)
        GetS.WIni(TsSetupFIle, "Last", "LastTime", sTime)

        Dim sModifyTime As String

        Dim sPath As String = GetS.RIni(ParaSetupFIle, "AllMode", "DbLastPath", "D:\LastChange")
        If My.Computer.FileSystem.DirectoryExists(sPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sPath)
        End If
        ' One file per store and Bz, e.g. Sc 9999 and Bz SC give D:\LastChange\9999SC.Ini; both
        ' values are set only by CreateTask.
        sPath = sPath + "\" + Me._Sc + Me._Bz + ".Ini"

        Dim sTmpPath As String = My.Computer.FileSystem.GetParentPath(sPath)
        ' Creates the parent folder in case Sc or Bz contains a path separator.
        If My.Computer.FileSystem.DirectoryExists(sTmpPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sTmpPath)
        End If


        ' The stamp runs from year to second in 14 digits, so stamps sort as text in time order.
        sModifyTime = Format(DateTime.Now, "yyyyMMddHHmmss")
        ' If writing to the configured folder throws, DbLastPath is reset to D:\LastChange and the
        ' stamp goes to the same file name there; the directory creation above sits outside this
        ' Try.
        Try
            GetS.WIni(sPath, "ALL", "LastDateTime", sModifyTime)
        Catch ex As Exception
            GetS.WIni(ParaSetupFIle, "AllMode", "DbLastPath", "D:\LastChange")
            If My.Computer.FileSystem.DirectoryExists("D:\LastChange") = False Then
                My.Computer.FileSystem.CreateDirectory("D:\LastChange")
            End If
            GetS.WIni("D:\LastChange\" + Me._Sc + Me._Bz + ".Ini", "ALL", "LastDateTime", sModifyTime)
        End Try

    End Sub

    ''' <summary>
    ''' Values run from 0 to 6 in declaration order; CreateTask maps them to a mode string and
    ''' version overrides.
    ''' </summary>
    Public Enum TaskMode
        Data = 0
        StruNoData
        StruAndData
        ParaNoData
        ParaAndData
        StruAndParaNoData
        StruAndParaAndData
    End Enum
End Class
