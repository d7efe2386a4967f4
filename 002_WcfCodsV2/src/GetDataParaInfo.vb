Imports MicrocodeShared.MicrocodeStrIoClass
Imports System.Data.SqlClient
Imports GetWcfDataSet
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.IO.Compression
Public Class GetDataParaInfo
    ''' <summary>
    ''' Base folder for the INI files this class reads and writes. It ends in a backslash, so file
    ''' names are appended directly, as in Setup\ParaSetup.Ini.
    ''' </summary>
    Private _Path As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Setup\"
    ''' <summary>
    ''' AccData.Mdb in this Data folder is the Access database that AccGetDataSet and
    ''' GetTableStru_Index_FromAccess open.
    ''' </summary>
    Private _DataPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Data\"
    Private _DataName As String = "AccData.Mdb"
    ''' <summary>
    ''' Folder for the per-store INI files in which CheckTimePart records which ScAllTimePart slots
    ''' have already forced a full sync today.
    ''' </summary>
    Private _PartTimePath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "PartTime\"

    ''' <summary>
    ''' Holds the SELECT statements that InitData builds from the StableN entries, joined by ';'.
    ''' ReplPara fills their placeholders before GetClientData runs them.
    ''' </summary>
    Private AllSelects As String = ""
    ''' <summary>
    ''' Holds the result table names, joined by ',', one per statement in AllSelects and in the same
    ''' order, so the Nth query result takes the Nth name. GetStruAndIndex replaces it for a moment
    ''' and then restores it.
    ''' </summary>
    Private AllTableNames As String = ""
    '是否连接数据库 数据库没有更新的话作SELECT操作的
    Private _CanGetData As Boolean = True
    Private _DOGiD As String = ""
    Private _Local_POD_md5 As String = ""
    ''' <summary>
    ''' The client's current POD config version. Check_POD_Config_IsNew compares the server's [Ver]
    ''' Ver from Server_Pod\config.ini against it.
    ''' </summary>
    Public Property local_POD_Config_Ver As String = ""
    ''' <summary>
    ''' The MD5 the client reports for its POD archive. Check_POD_IsNew compares it with the server
    ''' archive's MD5, ignoring case, and Make_Server_POD_Table writes it into ok.ini.
    ''' </summary>
    Public Property Local_POD_md5 As String
        Get
            Return _Local_POD_md5
        End Get
        Set(ByVal value As String)
            _Local_POD_md5 = value
        End Set
    End Property
    Private _GateWay As String = ""
    Public Property DogId() As String
        Get
            Return _DOGiD
        End Get
        Set(ByVal value As String)
            _DOGiD = value
        End Set
    End Property
    Public Property GateWay() As String
        Get
            Return _GateWay
        End Get
        Set(ByVal value As String)
            _GateWay = value
        End Set
    End Property
    ''' <summary>
    ''' LANEND, the default, selects the SC_DB INI section, DbHelper for structure reports, and the
    ''' wall clock in CheckAllTime. Any other value selects SC_ACC, the Access file, and Ts.Ini
    ''' times. LOCAL additionally gates CheckAccCanUse.
    ''' </summary>
    Private _WcfMode As String = "LANEND"
    Public Property WcfMode() As String
        Get
            Return _WcfMode
        End Get
        Set(ByVal value As String)
            _WcfMode = value
        End Set
    End Property

    ''' <summary>
    ''' Time of the current GetClientData run. ReplPara bases its day windows on it, and both the
    ''' reply's DataSetName and its N_ marker string are formatted from it.
    ''' </summary>
    Private _SelectDate As Date
    Public ReadOnly Property SelectDate() As Date
        Get
            Return _SelectDate
        End Get
    End Property

    ''' <summary>
    ''' 数据库是否改变
    ''' </summary>
    Public ReadOnly Property CanGetData() As Boolean
        Get
            Return _CanGetData
        End Get
    End Property

    '强制更新(参数,结构需要更新)
    Private _ForceGetData As Boolean = False
    Public ReadOnly Property ForceGetData() As Boolean
        Get
            Return _ForceGetData
        End Get
    End Property
    Private _WcfId As String = ""
    Private _WcfName As String = ""
    ''' <summary>
    ''' Store type code. GetIniBz maps it to the S, P or C suffix of the change-marker file names.
    ''' </summary>
    Private _Bz As String = "SC"
    Private _Sc As String = ""
    Private _Skj As String = ""
    Private _Mode As String
    ''' <summary>
    ''' The client's last sync date and time, as sent. The setters also keep copies without
    ''' separators for the string comparison in CheckDatabaseLastChangedTime.
    ''' </summary>
    Private _LastNy, _LastTime As String
    Private _LastNyNoFormat As String = ""
    Private _lastTimeNoFormat As String = ""
    Private _ParaVer As String
    Private _StructureVer As String
    ''' <summary>
    ''' Path of the per-store file PartTime\{Sc}_PartSetup.Ini. Reading the property creates the
    ''' PartTime folder when needed. Sc must be set first, or the name collapses to _PartSetup.Ini.
    ''' </summary>
    Public ReadOnly Property PartTimeSetup() As String
        Get
            If IO.Directory.Exists(_PartTimePath) = False Then
                Directory.CreateDirectory(_PartTimePath)
            End If
            Return _PartTimePath + Sc + "_PartSetup.Ini"
        End Get
    End Property
    ''' <summary>
    ''' Parameter INI lookup. A store-specific {Sc}_ParaSetup.Ini is used when it exists, otherwise
    ''' the shared ParaSetup.Ini; for example, Sc 1001 looks for Setup\1001_ParaSetup.Ini first.
    ''' Each read checks the disk again and may create the Setup folder.
    ''' </summary>
    Public ReadOnly Property SetupFile() As String
        Get
            If Not Directory.Exists(_Path) Then
                Directory.CreateDirectory(_Path)
            End If
            If File.Exists(_Path + Sc + "_ParaSetup.Ini") Then
                Return _Path + Sc + "_ParaSetup.Ini"
            Else
                Return _Path + "ParaSetup.Ini"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Picks the POD archive for the current store from Setup\Server_Pod\config.ini. Returns ""
    ''' when the folder, the config or the archive is missing, or when the store is excluded. Each
    ''' read writes log lines.
    ''' </summary>
    Public ReadOnly Property server_Pod_RarFile() As String

        Get
            If My.Computer.FileSystem.DirectoryExists(_Path + "server_pod") = False Then
                Return ""
            End If
            Dim storeConfig As String = _Path + "Server_Pod\config.ini"
            If My.Computer.FileSystem.FileExists(storeConfig) = False Then
                Return ""
            End If
            Dim sDir As String = ""
            Dim sRarFileName As String = ""

            ' [no_updatre] MDZ holds a store list in CheckScInList syntax: ALL, single codes, or
            ' ranges such as 1001-1005. A match means this store receives no archive.
            sDir = GetS.RIni(storeConfig, "no_updatre", "MDZ", "")
            If CheckScInList(sDir, Sc) Then
                Acctools.WriteFile("门店【" + Sc + "】在No_Update中->" + sDir, "APP")
                Return ""
            End If

            ' [private], keyed by store code, names a subfolder under 私有. A blank value falls back
            ' to the archive in the 通用 folder.
            sDir = GetS.RIni(storeConfig, "private", Sc, "")
            sRarFileName = _Path + "Server_Pod\私有\" + sDir + "\Server_POD.rar"
            If Not sDir.Trim = "" Then
                sRarFileName = _Path + "Server_Pod\私有\" + sDir + "\Server_POD.rar"
                Acctools.WriteFile("私有:【" + sDir + "】" + sRarFileName, "APP")
            Else
                sRarFileName = _Path + "Server_Pod\通用\Server_POD.rar"
                Acctools.WriteFile("通用:" + sRarFileName, "APP")
            End If
            ' The chosen archive must exist on disk. Otherwise the empty string tells callers that
            ' there is nothing to send.
            If My.Computer.FileSystem.FileExists(sRarFileName) = False Then
                Return ""
            Else
                Return sRarFileName
            End If
        End Get
    End Property
    ''' <summary>
    ''' Uses the same store-specific-first rule as SetupFile, for the structure INI. That file holds
    ''' the structure [Ver], the [Stru] State, the update method and ChangeMode.
    ''' </summary>
    Public ReadOnly Property StruSetupFile() As String
        Get
            If Not Directory.Exists(_Path) Then
                Directory.CreateDirectory(_Path)
            End If
            If File.Exists(_Path + Sc + "_StruSetup.Ini") Then
                Return _Path + Sc + "_StruSetup.Ini"
            Else
                Return _Path + "StruSetup.Ini"
            End If
        End Get
    End Property
    Public Property Wcfid As String
        Get
            Return _WcfId
        End Get
        Set(ByVal value As String)
            _WcfId = value
        End Set
    End Property

    Public Property WcfName As String
        Get
            Return _WcfName
        End Get
        Set(ByVal value As String)
            _WcfName = value
        End Set
    End Property

    Public Property Bz As String
        Get
            Return _Bz
        End Get
        Set(ByVal value As String)
            _Bz = value
        End Set
    End Property

    Public Property Sc As String
        Get
            Return _Sc
        End Get
        Set(ByVal value As String)
            _Sc = value
        End Set
    End Property

    Public Property Skj As String
        Get
            Return _Skj
        End Get
        Set(ByVal value As String)
            _Skj = value
        End Set
    End Property

    Public Property Mode As String
        Get
            Return _Mode
        End Get
        Set(ByVal value As String)
            _Mode = value
        End Set
    End Property

    Public Property LastNy As String
        Get
            Return _LastNy
        End Get
        Set(ByVal value As String)
            _LastNy = value
            ' Keeps a copy without dashes; for example, a yyyy-MM-dd value becomes yyyyMMdd. It is
            ' paired with _lastTimeNoFormat to build a sortable stamp.
            _LastNyNoFormat = Acctools.ReplaceExp(value, "-", "")
        End Set
    End Property

    Public Property LastTime As String
        Get
            Return _LastTime
        End Get
        Set(ByVal value As String)
            _LastTime = value
            ' Keeps a copy without colons; for example, 08:30:00 becomes 083000.
            _lastTimeNoFormat = Acctools.ReplaceExp(value, ":", "")
        End Set
    End Property

    Public Property ParaVer As String
        Get
            Return _ParaVer
        End Get
        Set(ByVal value As String)
            _ParaVer = value
        End Set
    End Property

    Public Property StructureVer As String
        Get
            Return _StructureVer
        End Get
        Set(ByVal value As String)
            _StructureVer = value
        End Set
    End Property
    ''' <summary>
    ''' Raised by CheckStruIsNew, SetStruIsNew or ChangeMode. MakeStru_ParaTable then sends the
    ''' structure INI as table P_StruSetup.
    ''' </summary>
    Private _StruIsNewVer As Boolean = False
    Public ReadOnly Property StruIsNewVer() As Boolean
        Get
            Return _StruIsNewVer
        End Get
    End Property
    ''' <summary>
    ''' Raised by CheckParaIsNew or ChangeMode. MakeStru_ParaTable then sends the parameter INI as
    ''' table P_ParaSetup.
    ''' </summary>
    Private _ParaIsNewVer As Boolean = False
    Public ReadOnly Property ParaIsNewVer() As Boolean
        Get
            Return _ParaIsNewVer
        End Get
    End Property
    ''' <summary>
    ''' Set by Check_POD_Config_IsNew or Check_POD_IsNew when an archive should be sent.
    ''' Make_Server_POD_Table does nothing while it is False.
    ''' </summary>
    Private _Server_POD_isNewVer As Boolean = False

    ''' <summary>
    ''' Set together with _Server_POD_isNewVer when the config version is newer and an archive
    ''' exists. Make_Server_POD_Config_Table then sends config.ini.
    ''' </summary>
    Private _Server_POD_Config_isNewVer As Boolean = False
    Public ReadOnly Property Server_POD_isNewVer() As Boolean
        Get
            Return _Server_POD_isNewVer
        End Get
    End Property
    Public ReadOnly Property Server_POD_Config_isNewVer() As Boolean
        Get
            Return _Server_POD_Config_isNewVer
        End Get
    End Property
    ''' <summary>
    ''' Full path of the archive to send, filled in by the POD checks. It stays "" when no archive
    ''' qualifies.
    ''' </summary>
    Public Property Server_Pod_Download_Rar As String = ""

    ''' <summary>
    ''' Parses "id,name" or "id,name,dogid". A string without a comma makes s(1) throw
    ''' IndexOutOfRangeException, and any parts after the third are ignored.
    ''' </summary>
    Public Sub MakeWcfInfo(ByVal sWcfInfo As String)
        Dim s() As String = sWcfInfo.Split(",")
        _WcfId = s(0)
        _WcfName = s(1)
        If s.Length > 2 Then
            _DOGiD = s(2)
        End If

    End Sub
    ''' <summary>
    ''' Tests whether a store code falls in a list. ALL (any case) matches everything and "" matches
    ''' nothing. Otherwise the comma-separated items are single codes or low-high ranges, compared
    ''' numerically with Val. For example, with list "1001-1005,1010", sIn 1003 matches the range,
    ''' 1010 matches the single item, and 1006 gives False. Non-numeric text counts as 0 under Val.
    ''' </summary>
    Public Function CheckScInList(ByVal sList As String, ByVal sIn As String) As Boolean
        If UCase(sList) = "ALL" Then
            Return True
        ElseIf UCase(sList) = "" Then
            Return False
        End If
        Dim ss() As String = sList.Split(",")
        Dim s1() As String = Nothing
        Dim s2, s3 As Integer
        s2 = 0
        s3 = 0
        For Each s In ss
            s1 = s.Split("-")
            If s1.Length > 1 Then
                s2 = Val(s1(0))
                s3 = Val(s1(1))
                If Val(sIn) >= s2 And Val(sIn) <= s3 Then
                    Return True
                End If
            Else
                If Val(sIn) = Val(s) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Only LOCAL mode is gated. It needs [Last] Mode=OK (any case) in Setup\Ts.Ini; every other
    ''' mode returns True.
    ''' </summary>
    Public Function CheckAccCanUse() As Boolean
        If Not UCase(_WcfMode) = "LOCAL" Then
            Return True
        End If
        Dim sMode As String = GetS.RIni(_Path + "\Ts.Ini", "Last", "Mode", "")
        If Not UCase(sMode) = "OK" Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' True only when [Stru] State in the structure INI is exactly 升级中. A missing key reads as 正常
    ''' and gives False.
    ''' </summary>
    Public Function StruIsUpdating() As Boolean


        Dim s As String = ""
        s = GetS.RIni(StruSetupFile, "Stru", "State", "正常")
        If s = "升级中" Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' True only when [Stru] State is exactly 升级结构. A missing key reads as 正常 and gives False.
    ''' </summary>
    Public Function checkCanUpdateStru() As Boolean
        Dim s As String = ""
        s = GetS.RIni(StruSetupFile, "Stru", "State", "正常")
        If s = "升级结构" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the [Stru] 更新方式 list. It defaults to 结构,索引 both when the key is missing and when it
    ''' is blank.
    ''' </summary>
    Public Function getStruUpdateMode() As String
        Dim s As String = ""
        s = GetS.RIni(StruSetupFile, "Stru", "更新方式", "结构,索引")
        If s.Trim = "" Then
            s = "结构,索引"

        End If
        Return s
    End Function
    ''' <summary>
    ''' Forces the structure INI to be sent by the next MakeStru_ParaTable. A later GetisNewVer
    ''' resets the flag.
    ''' </summary>
    Public Sub SetStruIsNew()
        _StruIsNewVer = True
    End Sub
    ''' <summary>
    ''' Overrides the data decision. A call made after GetisNewVer changes what GetClientData does;
    ''' a call made before it is undone by GetisNewVer's reset.
    ''' </summary>
    Public Sub SetGetDataIsTRUE()
        _CanGetData = True
    End Sub
    Public Sub SetGetDataIsFalse()
        _CanGetData = False
    End Sub
    ''' <summary>
    ''' Decides from the client's structure version how much to send. The branches are checked in
    ''' order and the first match wins. GETNODATA sends the structure but blocks the data query.
    ''' GETANDDATA sends structure and data. An empty version, and then Mode ALL, force a full sync
    ''' with structure. Otherwise the server's [Ver] Ver decides.
    ''' </summary>
    Private Sub CheckStruIsNew()
        Dim s As String = ""
        If UCase(_StructureVer.Trim) = "GETNODATA" Then
            _CanGetData = False
            _StruIsNewVer = True
        ElseIf UCase(_StructureVer.Trim) = "GETANDDATA" Then
            _CanGetData = True
            _StruIsNewVer = True
        ElseIf _StructureVer.Trim = "" Then
            _CanGetData = True
            _Mode = "ALL"
            _ForceGetData = True
            _StruIsNewVer = True
        ElseIf _Mode = "ALL" Then
            _CanGetData = True
            _ForceGetData = True
            _StruIsNewVer = True
        Else
            ' A server without a structure version forces a full sync but does not mark the
            ' structure as new.
            s = GetS.RIni(StruSetupFile, "Ver", "Ver", "")
            If s.Trim = "" Then
                _CanGetData = True
                _Mode = "ALL"
                _ForceGetData = True
            ElseIf AccWcfData.IsVerGreater(s, _StructureVer) Then
                '结构数据更新
                '强制 加所有
                Dim sChgMode As String
                ' When the server version is greater, ChangeMode picks the reaction. 全部, the
                ' default, resends everything. Any other value sends only the structure (data
                ' blocked) with Mode PART, still forced so that ChangeMode cannot override it.
                sChgMode = GetS.RIni(StruSetupFile, "Stru", "ChangeMode", "全部")
                Select Case sChgMode
                    Case "全部"
                        '结构数据更新时候(不是方式) 
                        '服务端尽量设置更新全部
                        _CanGetData = True
                        _Mode = "ALL"
                        _ForceGetData = True
                    Case Else
                        _CanGetData = False
                        _ForceGetData = True
                        _Mode = "PART"
                End Select
                _StruIsNewVer = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Parameter counterpart of CheckStruIsNew. GetisNewVer runs it second, so its GETNODATA and
    ''' GETANDDATA markers overwrite the _CanGetData value from the structure check. For example,
    ''' structure GETNODATA with parameters GETANDDATA ends with data allowed. An empty version only
    ''' marks the parameters as new and never changes Mode.
    ''' </summary>
    Private Sub CheckParaIsNew()

        Dim s As String = ""
        If UCase(_ParaVer.Trim) = "GETNODATA" Then
            _CanGetData = False
            _ParaIsNewVer = True
        ElseIf UCase(_ParaVer.Trim) = "GETANDDATA" Then
            _CanGetData = True
            _ParaIsNewVer = True
        ElseIf _ParaVer.Trim = "" Then
            _ParaIsNewVer = True
        Else
            ' Unlike the structure check, a blank server version is passed straight to
            ' IsVerGreater here.
            s = GetS.RIni(SetupFile, "Ver", "Ver", "")
            If AccWcfData.IsVerGreater(s, _ParaVer) Then
                '参数更新
                _ParaIsNewVer = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Both POD flags are cleared first, so an early exit (no server_pod folder, or a blank [Ver]
    ''' Ver) means nothing is sent. When the server version is greater than local_POD_Config_Ver and
    ''' server_Pod_RarFile finds an archive, both the archive and config.ini are marked for sending.
    ''' A newer version without an archive sends neither.
    ''' </summary>
    Private Sub Check_POD_Config_IsNew()
        _Server_POD_Config_isNewVer = False
        _Server_POD_isNewVer = False

        If My.Computer.FileSystem.DirectoryExists(_Path + "server_pod") = False Then
            Exit Sub
        End If

        Dim storeConfig As String = _Path + "Server_Pod\config.ini"
        Dim svar As String = ""
        svar = GetS.RIni(storeConfig, "Ver", "Ver", "")
        Acctools.WriteFile("Server_Ver_File:" + storeConfig, "APP")
        If svar.Trim = "" Then Exit Sub
        Acctools.WriteFile("localVer:" + local_POD_Config_Ver, "APP")
        Acctools.WriteFile("Server_Ver:" + svar, "APP")
        If AccWcfData.IsVerGreater(svar, local_POD_Config_Ver) Then
            Server_Pod_Download_Rar = server_Pod_RarFile

            If Server_Pod_Download_Rar.Trim = "" Then
                Acctools.WriteFile("Server_Pod_Download_Rara='' so Server_Pod_IsNewVer=False and Server_POD_Config_isNewVer=False", "APP")
            Else
                _Server_POD_isNewVer = True
                _Server_POD_Config_isNewVer = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks the archive by content instead of by version. If the store's archive MD5 differs from
    ''' Local_POD_md5 (ignoring case), the archive is marked new and its path is stored. A missing
    ''' archive clears the flag; a matching MD5 leaves the flag as it was.
    ''' </summary>
    Private Sub Check_POD_IsNew()
        Dim sFile As String = server_Pod_RarFile
        If sFile.Trim = "" Then
            _Server_POD_isNewVer = False
            Exit Sub
        End If

        Dim sMd5 As String = ZipDbClass.DSClass.getMd5FromFile(sFile)
        If Not UCase(sMd5) = UCase(Local_POD_md5) Then
            _Server_POD_isNewVer = True
            Server_Pod_Download_Rar = sFile
        End If
    End Sub
    ''' <summary>
    ''' Resets the per-request decisions to their defaults (data allowed, nothing forced, nothing
    ''' new). It then reruns the checks in a fixed order: structure, parameters, POD config. The
    ''' order matters because later checks can overwrite _CanGetData. The config flag is reset
    ''' inside Check_POD_Config_IsNew instead.
    ''' </summary>
    Public Sub GetisNewVer()
        _ForceGetData = False
        _CanGetData = True
        _StruIsNewVer = False
        _ParaIsNewVer = False
        _Server_POD_isNewVer = False
        CheckStruIsNew()
        CheckParaIsNew()
        Check_POD_Config_IsNew()
    End Sub

    ''' <summary>
    ''' Adds the archive as a one-row table Server_POD with a single byte-array column file_byte,
    ''' and renames the DataSet to UPDATE. It then records the delivery in ok.ini beside the
    ''' archive: the time, the archive's MD5, and, under [MDZ] for this store, the time plus the MD5
    ''' the client had reported. It exits early unless the flag is set and the file exists. After
    ''' ChangeMode switches to ALL, the flag can be True with an empty path, and that case also
    ''' exits here.
    ''' </summary>
    Public Sub Make_Server_POD_Table(ByVal dSet As DataSet, ByVal sSc As String)
        Acctools.WriteFile("开始检测 POD :" + _Server_POD_isNewVer.ToString, "APP")
        If Not _Server_POD_isNewVer Then
            Exit Sub
        End If
        Acctools.WriteFile("[Make_Server_POD_Table] ->" + Server_Pod_Download_Rar, "APP")
        If My.Computer.FileSystem.FileExists(Server_Pod_Download_Rar) = False Then
            Exit Sub
        End If
        Dim dTab As DataTable = Nothing
        Dim b() As Byte = ZipDbClass.DSClass.FileToByte(Server_Pod_Download_Rar)

        dTab = New DataTable
        dTab.Columns.Add("file_byte", GetType(Byte()))
        dTab.Rows.Add(b)

        dTab.TableName = "Server_POD"
        ' A copy is added so that disposing dTab below leaves the DataSet's table in place.
        dSet.Tables.Add(dTab.Copy)
        dTab.Dispose()
        dSet.DataSetName = "UPDATE"
        Dim sMd5 As String = ZipDbClass.DSClass.getMd5FromFile(Server_Pod_Download_Rar)
        Dim sOkIniFile As String = My.Computer.FileSystem.GetParentPath(Server_Pod_Download_Rar) + "\ok.ini"

        GetS.WIni(sOkIniFile, "Info", "date", Format(Date.Now, "yyyy-MM-dd HH:mm:ss"))
        GetS.WIni(sOkIniFile, "Info", "new_Md5", sMd5)
        GetS.WIni(sOkIniFile, "MDZ", Sc, Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "->Md5:" & Local_POD_md5)
        Acctools.WriteFile("[Make_Server_POD_Table] Over", "APP")

    End Sub
    ''' <summary>
    ''' Sends Setup\Server_Pod\config.ini as table Server_Pod_Config, with the id/key/value layout
    ''' from IniFileToTable, when the config flag is set. An INI that fails to convert is logged and
    ''' skipped, and the DataSet is left untouched.
    ''' </summary>
    Public Sub Make_Server_POD_Config_Table(ByVal dSet As DataSet, ByVal sSc As String)

        Dim dTab As DataTable = Nothing
        If Not _Server_POD_Config_isNewVer Then
            Exit Sub
        End If
        Acctools.WriteFile("[_Server_Pod_Config] _Server_POD_Config_isNewVer", "APP")
        dTab = IniFileToTable(_Path + "Server_Pod\config.ini")
        If dTab Is Nothing Then
            Acctools.WriteFile("_Server_POD_Config_isNewVer is True but inifileToTable function return nothing!", "APP")
            Exit Sub
        End If
        dTab.TableName = "Server_Pod_Config"
        dSet.Tables.Add(dTab.Copy)
        dTab.Dispose()
        dSet.DataSetName = "UPDATE"
    End Sub
    ''' <summary>
    ''' 生成结构索引表和参数表
    ''' </summary>
    Public Sub MakeStru_ParaTable(ByVal dSet As DataSet, ByVal sSc As String)
        ' The structure table is handled first. If it fails to convert, the method returns, and
        ' the parameter table is not added either, even when _ParaIsNewVer is set. Each table that
        ' is added renames the DataSet to UPDATE.
        Dim dTab As DataTable = Nothing
        If _StruIsNewVer Then
            Acctools.WriteFile("[MakeStru_paraTable] _StruIsNewVer", "APP")
            dTab = IniFileToTable(StruSetupFile)
            If dTab Is Nothing Then
                Acctools.WriteFile("_StruIsNewVer 但是inifileToTable 返回空值", "APP")
                Exit Sub
            End If
            dTab.TableName = "P_StruSetup"
            dSet.Tables.Add(dTab.Copy)
            dTab.Dispose()
            dSet.DataSetName = "UPDATE"
        End If

        If _ParaIsNewVer Then
            Acctools.WriteFile("[MakeStru_paraTable] _ParaIsNewVer", "APP")
            dTab = IniFileToTable(SetupFile)
            If dTab Is Nothing Then
                Acctools.WriteFile("_ParaIsNewVer 但是inifileToTable 返回空值", "APP")
                Exit Sub
            End If
            dTab.TableName = "P_ParaSetup"
            dSet.Tables.Add(dTab.Copy)
            dTab.Dispose()
            dSet.DataSetName = "UPDATE"
        End If
    End Sub

    ''' <summary>
    ''' 把ini内容写到datatable
    ''' </summary>
    Private Function IniFileToTable(ByVal sFile As String) As DataTable
        ' Flattens every key of every section into rows of id (section name), key and value; for
        ' example, [Ver] Ver=x becomes one row with id Ver, key Ver and value x. dIni.Load runs
        ' outside the Try, so a load exception reaches the caller. Only errors while copying rows
        ' are logged and turned into Nothing.
        Dim dIni As New IniGale.IniGale
        Dim dTab As New DataTable
        Dim dCol As DataColumn = Nothing
        Dim dRow As DataRow = Nothing
        dCol = New DataColumn("id", GetType(String))
        dTab.Columns.Add(dCol)
        dCol = New DataColumn("key", GetType(String))
        dTab.Columns.Add(dCol)
        dCol = New DataColumn("value", GetType(String))
        dTab.Columns.Add(dCol)

        dTab.TableName = "ParaTable"
        dIni.Load(sFile, False)
        Try
            For Each s As IniGale.IniGale.IniSection In dIni.Sections
                For Each k As IniGale.IniGale.IniSection.IniKey In s.Keys

                    dRow = dTab.NewRow
                    dRow("id") = s.Name
                    dRow("key") = k.Name
                    dRow("value") = k.Value
                    dTab.Rows.Add(dRow)
                Next
            Next
            ' Leaves every row in the Unchanged state before the table is copied into the outgoing
            ' DataSet.
            dTab.AcceptChanges()
            Return dTab
        Catch ex As Exception
            Acctools.WriteFile("[GetParaTable]:IniFileToTable" + vbCrLf + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("[GetParaTable.Inner]:" + vbCrLf + ex.InnerException.Message, "APP")
            End If
            Return Nothing
        Finally

        End Try


    End Function
    ''' <summary>
    ''' Escalates AUTO mode to a full sync by time, but only while data may be fetched and nothing
    ''' is forced. A due ScAllTimePart slot (CheckTimePart) takes precedence; otherwise CheckAllTime
    ''' looks at the age of the last sync. Once Mode is ALL, every send flag is raised, including
    ''' the POD flags, so the later Make calls try to send structure, parameters and POD data as
    ''' well.
    ''' </summary>
    Public Sub ChangeMode()
        If Not _CanGetData Then
            Exit Sub
        End If
        If _ForceGetData Then
            Exit Sub
        End If
        If Not _Mode = "AUTO" Then
            Exit Sub
        End If
        If CheckTimePart() = False Then
            CheckAllTime()
        End If

        If _Mode = "ALL" Then
            _CanGetData = True
            _StruIsNewVer = True
            _ParaIsNewVer = True
            _Server_POD_isNewVer = True
            _Server_POD_Config_isNewVer = True
        End If
    End Sub
    ''' <summary>
    ''' Switches to ALL when LastNy or LastTime is blank, or when the last sync is older than
    ''' [AllMode] AllTime seconds in SetupFile. Values of 3600 or less are replaced by 172800 (48
    ''' hours). For example, AllTime=3000 becomes 172800; AllTime=7200 is kept, and a last sync
    ''' three hours old then triggers ALL.
    ''' </summary>
    Private Sub CheckAllTime()
        If UCase(_Mode) = "ALL" Then
            Exit Sub
        End If

        If _LastNy.Trim = "" Or _LastTime = "" Then
            Acctools.WriteFile("服务器改变模式:_lastny or _lasttime is nothing ", "APP")
            _Mode = "ALL"
            Exit Sub
        End If
        Dim stotalSecond As Long = 172800
        Dim st As TimeSpan
        Dim dDate As New Date
        Dim dNowTime As Date = Date.Now
        stotalSecond = Val(GetS.RIni(SetupFile, "AllMode", "AllTime", "172800"))
        stotalSecond = IIf(stotalSecond <= 3600, 172800, stotalSecond)
        ' Date.Parse uses the current culture, so LastNy and LastTime must be in a layout it
        ' accepts. A value it cannot parse throws out of ChangeMode.
        dDate = Date.Parse(_LastNy + " " + _LastTime)

        ' Outside LANEND, "now" comes from [Last] LastDate and LastTime in Setup\Ts.Ini, each
        ' falling back to the current clock when blank. The age is then measured against the last
        ' recorded time, not the wall clock.
        If UCase(_WcfMode) = "LANEND" Then
            dNowTime = Date.Now
        Else
            Dim s, s1 As String
            s = GetS.RIni(_Path + "\Ts.Ini", "Last", "LastDate", "")
            s1 = GetS.RIni(_Path + "\Ts.Ini", "Last", "LastTime", "")

            s = IIf(s.Trim = "", Format(Date.Now, "yyyy-MM-dd"), s)
            s1 = IIf(s1.Trim = "", Format(Date.Now, "HH:mm:ss"), s1)


            dNowTime = Date.Parse(s + " " + s1)
        End If


        st = dNowTime - dDate
        ' Only a strictly greater age switches the mode; an age of exactly AllTime seconds does
        ' not.
        If st.TotalSeconds > stotalSecond Then

            _Mode = "ALL"
            Acctools.WriteFile("服务器改变模式:st=dnowtime-dDate", "APP")
            Acctools.WriteFile("服务器改变模式:dnowtime=" + dNowTime.ToString + "ddate=" + dDate.ToString, "APP")
            Acctools.WriteFile("服务器改变模式:st.totalseconds=" + st.ToString, "APP")

        End If

    End Sub
    ''' <summary>
    ''' [AllMode] ScAllTimePart lists times of day, such as 08:00,14:00. Each time already passed
    ''' today forces ALL at most once per day. The comparison is done as text against HH:mm:ss, so
    ''' 09:30:00 &gt; 08:00. The PartTimeSetup file, section Sc, key Wcfid followed by the time
    ''' without colons (e.g. Wcfid + 0800), records the date the slot fired. Returns True if any
    ''' slot fired; a blank setting returns the default False.
    ''' </summary>
    Private Function CheckTimePart() As Boolean
        Dim sValue As String = ""
        sValue = GetS.RIni(SetupFile, "AllMode", "ScAllTimePart", "")
        If sValue.Trim = "" Then
            Exit Function
        End If
        Dim ss() As String = sValue.Split(",")
        If ss.Length <= 0 Then
            Return False
        End If
        Dim snowNY As String = Format(Date.Now, "yyyy-MM-dd")
        Dim snowTIME As String = Format(Date.Now, "HH:mm:ss")
        Dim s2 As String
        s2 = ""
        CheckTimePart = False
        For Each s In ss
            If Not s.Trim = "" Then
                If snowTIME > s Then
                    s2 = GetS.RIni(PartTimeSetup, Sc, Wcfid + Acctools.ReplaceExp(s, ":", ""), "")
                    If Not UCase(s2) = UCase(snowNY) Then
                        Acctools.WriteFile("服务器改变模式 ScAllTimePart:ucase(svalue)<>ucase(snowNY)", "APP")
                        CheckTimePart = True
                        _Mode = "ALL"

                        ' Writing today's date marks the slot as used, so later requests on the
                        ' same day skip it.
                        GetS.WIni(PartTimeSetup, Sc, Wcfid + Acctools.ReplaceExp(s, ":", ""), snowNY)
                    End If
                End If
            End If

        Next

    End Function
    ''' <summary>
    ''' Overwrites AllTableNames with the Tables list from [SC_DB] or [SC_ACC], falling back to a
    ''' built-in default list. GetStruAndIndex uses this list to decide which tables' structure to
    ''' report.
    ''' </summary>
    Private Sub GetAllTables()
        Dim s As String = "SC_DB"
        If UCase(_WcfMode) = "LANEND" Then
            s = "SC_DB"
        Else
            s = "SC_ACC"
        End If
        AllTableNames = GetS.RIni(SetupFile, s, "Tables", "sc0,zsp,tmz,cst0,cst1,csta0,csta1,delv2,spgroup,spgroupmx,spgroupmx2,ExplainGroup,ExPlainmx,sky,spxxchg,csttime,zcs,card")

    End Sub
    ''' <summary>
    ''' Builds AllSelects and AllTableNames from up to 100 entries, Stable0 to Stable99, in the
    ''' mode's section of SetupFile. It stops at the first missing entry, so the numbering must be
    ''' contiguous. Each entry is split on ';'. Acctools.GetPv with '=' takes the SQL from the first
    ''' part and the table name from the second, so the SQL itself cannot contain ';'. The method
    ''' appends to the existing field contents and ends with GetisNewVer, so the version properties
    ''' must be set before the call.
    ''' </summary>
    Public Sub InitData()
        Dim sDatabase As String = "SC_DB"
        If UCase(_WcfMode) = "LANEND" Then
            sDatabase = "SC_DB"
        Else
            sDatabase = "SC_ACC"
        End If
        Dim MaxSelect As Integer = 100
        Dim s, s1, sTableName As String
        s = ""
        s1 = ""
        sTableName = ""
        For i As Integer = 0 To MaxSelect - 1

            s = "Stable" + Format(i)
            s = GetS.RIni(SetupFile, sDatabase, s, "")
            If s.Trim = "" Then Exit For
            If Not s.Trim = "" Then
                Dim ss() As String = s.Split(";")

                Acctools.GetPv(ss(0), "", s1, "=")
                Acctools.GetPv(ss(1), "", sTableName, "=")
                ' A blank table name gets a random GUID, which keeps the name list aligned with
                ' the statement list.
                If sTableName.Trim = "" Then
                    sTableName = Guid.NewGuid.ToString
                End If
                AllSelects += s1 + ";"
                AllTableNames += sTableName + ","
            End If
        Next
        ' Removes the trailing ';' and ',' left by the loop.
        If AllSelects.Length > 0 Then
            AllSelects = AllSelects.Substring(0, AllSelects.Length - 1)
        End If
        If AllTableNames.Length > 0 Then
            AllTableNames = AllTableNames.Substring(0, AllTableNames.Length - 1)
        End If

        GetisNewVer()
    End Sub

    ''' <summary>
    ''' 得到zip的数据集  如果没有数据需要传递零字节
    ''' </summary>
    ''' <param name="dSet">客户端传递过来的数据集</param>
    ''' <param name="dTypes">返回的zip数据集  零字节需要传递</param>
    Public Sub GetClientData(ByRef dSet As DataSet, ByRef dTypes() As Byte)
        ' Produces the zipped reply in dTypes, with three outcomes. When data is blocked, only the
        ' tables the Make methods already added are zipped, and dTypes is left as it was if there
        ' are none. When no change marker is newer than the client's last sync, the reply is
        ' either an N_ time marker or the zipped prepared tables. Otherwise the queries run and
        ' the non-empty results are added.
        If _CanGetData = False Then '数据库没有更新
            If dSet.Tables.Count > 0 Then
                dSet.DataSetName = "UPDATE"
                dTypes = GetZipSDataSet(dSet)
            End If

            Exit Sub
        End If
        ' _SelectDate must be set before ReplPara, which builds its day windows from it.
        _SelectDate = Date.Now
        If CheckDatabaseLastChangedTime() = False Then
            If dSet.Tables.Count <= 0 Then
                ' The marker is plain text bytes in the system default encoding, not a gzip
                ' stream, and it carries the query time.
                dTypes = System.Text.Encoding.Default.GetBytes(Format(_SelectDate, "N_yyyy+MM+dd_HH+mm+ss"))
                Acctools.WriteFile("无数据,被拦截连接数据库:" + Format(_SelectDate, "N_yyyy+MM+dd_HH+mm+ss"), "APP")
            Else
                dTypes = GetZipSDataSet(dSet)
            End If
            Exit Sub
        End If
        Dim sSql As String = ReplPara(AllSelects)
        Dim dSetOk As DataSet = Nothing
        Try
            Acctools.WriteFile("[数据集字串]:" & Replace(sSql, ";", vbCrLf), "APP")
            ' Result tables are named from AllTableNames in order. A Nothing result, already
            ' logged by GetDataSet, returns with dTypes unchanged.
            dSetOk = GetDataSet(sSql, AllTableNames.Split(","))
            If dSetOk Is Nothing Then
                Exit Sub
            End If
            ' Empty results are dropped and the rest are renamed D_ plus the name (e.g. zsp
            ' becomes D_zsp). This keeps them apart from the P_ and Server_ tables added earlier.
            For Each dTab As DataTable In dSetOk.Tables
                If dTab.Rows.Count > 0 Then
                    dTab.TableName = "D_" + dTab.TableName
                    dSet.Tables.Add(dTab.Copy)
                End If
            Next
            If dSet.Tables.Count <= 0 Then
                dTypes = System.Text.Encoding.Default.GetBytes(Format(_SelectDate, "N_yyyy+MM+dd_HH+mm+ss"))
                Acctools.WriteFile("无更新数据(已连接数据库):" + Format(_SelectDate, "N_yyyy+MM+dd_HH+mm+ss"), "APP")
                Exit Sub
            End If
            ' The name carries the query time and ends in _ plus Mode, such as _AUTO or _ALL. It
            ' differs from the UPDATE name used when only setup tables are sent.
            dSet.DataSetName = Format(_SelectDate, "yyyy+MM+dd_HH+mm+ss_" & Mode)

            dTypes = GetZipSDataSet(dSet)
            Acctools.WriteFile("[数据为]" & dTypes.Length.ToString & "字节", "APP")
        Catch ex As Exception
            Acctools.WriteFile("[GetClientData]:" & vbCrLf & ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("[GetClientData.Inner]:" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        Finally
            If dSetOk IsNot Nothing Then
                dSetOk.Dispose()
            End If
            ' dSet is the caller's object and is disposed here on every path that enters the Try,
            ' so the caller must not use it after this call.
            If dSet IsNot Nothing Then
                dSet.Dispose()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Pings the host named by [config] PosSpeedIp in PosSpeed.ini and returns the ping result.
    ''' </summary>
    Private Function checkPosSpeedIp() As Boolean
        Dim s As String = GetS.RIni(_Path + "\PosSpeed.ini", "config", "PosSpeedIp", "192.168.0.160")
        Return MicrocodeShared.MicrocodeStrIoClass.Lan.Ping(s)
    End Function
    ''' <summary>
    ''' T, TRUE, Y, 1 or an empty value (any case) enables the check. A missing key reads as True,
    ''' so only an explicit other value such as N disables it.
    ''' </summary>
    Private Function isCanCheckPosSpeed() As Boolean
        Dim s As String = GetS.RIni(_Path + "\PosSpeed.ini", "config", "isCheckPosSpeed", "True")
        If UCase(s) = "T" OrElse UCase(s) = "TRUE" OrElse UCase(s) = "Y" OrElse UCase(s) = "1" OrElse UCase(s) = "" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True if a connection built from [config] PosSpeedDbString opens. Failures are logged
    ''' and give False. The connection is closed and disposed in Finally either way.
    ''' </summary>
    Private Function checkPosSpeedConnection() As Boolean
        Dim sCnStr As String = GetS.RIni(_Path + "\PosSpeed.ini", "config", "PosSpeedDbString", "=Data Source=(local);User ID=sa;Password=")
        Dim dFormMyDb As New Mydb(sCnStr)
        Dim dFromSqlHelp1 As String = "N"
        Dim dRun As New DbHelper
        Try
            dFormMyDb.OpenDBConnection()
            Return True
        Catch ex As Exception
            Acctools.WriteFile("[checkPosSpeedConnection]:" & vbCrLf & ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("[checkPosSpeedConnection.Inner]:" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Return False
        Finally
            dFormMyDb.CloseDBConnection()
            dFormMyDb.Dispose()
            dRun = Nothing
        End Try
    End Function
    Private Sub changePosSpeedSendState(ByVal sState As String)
        Dim dFormMyDb As New Mydb
        Dim dFromSqlHelp1 As String = "N"
        Dim dRun As New DbHelper
        Try
            dFormMyDb.OpenDBConnection()
            dRun.RunSqlIud("update gmpara set ...", dFormMyDb.Connection)
        Catch ex As Exception
            Acctools.WriteFile("[checkPosSpeedConnection]:" & vbCrLf & ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("[checkPosSpeedConnection.Inner]:" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        Finally
            dFormMyDb.CloseDBConnection()
            dFormMyDb.Dispose()
            dRun = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads gmPara.para1 for id xsToPosSpeed on the given open connection. Any error is logged and
    ''' yields 远程, the same value used as the initial default.
    ''' </summary>
    Private Function getPosSpeedSendState(ByVal dCon As SqlConnection) As String
        Dim dFromSqlHelp1 As String = "远程"
        Dim dRun As New DbHelper
        Try
            dFromSqlHelp1 = dRun.RunOneOne("select para1 from gmPara where  id='xsToPosSpeed'", dCon, "V")
            getPosSpeedSendState = dFromSqlHelp1
        Catch ex As Exception
            Acctools.WriteFile("[checkPosSpeedSendState]:" & vbCrLf & ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("[checkPosSpeedSendState.Inner]:" & vbCrLf & ex.InnerException.Message, "APP")
            End If

            getPosSpeedSendState = "远程"
        Finally
            dRun = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes sState into para1 for xsToPosSpeed only when it differs from the current value
    ''' (ignoring case), so an unchanged state costs one read and no update. Single quotes are
    ''' doubled before embedding. Errors are logged and not rethrown.
    ''' </summary>
    Private Sub changePosSpeedSendState(ByVal sState As String, ByVal dCon As SqlConnection)
        Dim dFromSqlHelp1 As String = "远程"
        Dim dRun As New DbHelper
        Try
            dFromSqlHelp1 = dRun.RunOneOne("select para1 from gmPara where id='xsToPosSpeed'", dCon, "V")
            If UCase(dFromSqlHelp1) = UCase(sState) Then
                Exit Sub
            End If
            dRun.RunSqlIud("update gmpara set para1='" + Replace(sState, "'", "''") + "' where id='xsToPosSpeed'", dCon)
        Catch ex As Exception
            Acctools.WriteFile("[changePosSpeedSendState]:" & vbCrLf & ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("[changePosSpeedSendState.Inner]:" & vbCrLf & ex.InnerException.Message, "APP")
            End If

        Finally
            dRun = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Imports uploaded sales rows. The zipped DataSet is unpacked. For each table, [XsSyncWhere]
    ''' in Setup\ParaSetup.Ini gives two ';'-separated parts: a key column list and a WHERE
    ''' template. MakeCheckAndRun turns these into one check/insert pair per row. All pairs then run
    ''' on one connection, and the delete statements of the rows that succeeded come back zipped in
    ''' table ReturnTab, column RunSql.
    ''' </summary>
    Public Function AcceptXs(ByVal dZipSet() As Byte, ByVal sSc As String, ByVal sSkj As String) As Byte()
        Dim dTab As DataTable
        Dim dSet As DataSet = UnZipSDataSet(dZipSet)
        Dim n1, n2, n3 As Integer
        Dim sSqlCheck, sSqlNohaveRun, sHaveRun, sCheckResult, sSqlCheckWhere As String
        Dim sTableSyncWhere As String = ""
        Dim sTable As String = ""
        dTab = CreateCheckAndRunTable()
        Dim sSqlTable As String = "", sSqlWhere As String = ""
        Dim sUnicode As String = ""
        Dim sDtpy As String = ""
        Dim sRjXsName As String = "Xs"
        ' [unicode] unicode=Y makes Make_Insert_Update write string values as N'...' literals; the
        ' default is N.
        sUnicode = GetS.RIni(_Path + "\ParaSetup.ini", "unicode", "unicode", "N")
        Try
            For Each dt As DataTable In dSet.Tables
                sTable = dt.TableName
                sTableSyncWhere = GetS.RIni(_Path + "ParaSetup.Ini", "XsSyncWhere", sTable, "")
                ' A single table without a sync rule rejects the whole upload with Nothing, before
                ' anything is written.
                If sTableSyncWhere.Trim = "" Then
                    Acctools.WriteFile("error:销售:" & sTable & " 缺少同步数据资料: ParaSetup.Ini XsSyncWhere", "APP")
                    Return Nothing
                End If
                ' The rule must contain a ';'. After '=' the first part gives the key columns for
                ' GetFindWhere and the second the WHERE template with @column placeholders.
                Dim s As String = sTableSyncWhere.Split(";")(0)
                Acctools.GetPv(s, "", sSqlTable, "=")

                Dim s2 As String = sTableSyncWhere.Split(";")(1)
                Acctools.GetPv(s2, "", sSqlWhere, "=")
                MakeCheckAndRun(dTab, dt, sTable, sSqlTable, " Where " + sSqlWhere, sUnicode, sRjXsName)
            Next
        Catch ex As Exception
            ' Any failure while building, including a Nothing DataSet from a failed unzip, is
            ' logged here. Processing continues with the rows built so far, possibly none, which
            ' gives an empty ReturnTab.
            Acctools.WriteFile("写入销售:" + ex.Message, "APP")
        End Try

        Dim dResSql As DbHelper
        dResSql = New DbHelper
        Dim dOkMyDb As New Mydb
        Dim dGetData As New DataSet
        Dim dTabResult As New DataTable
        sSqlCheck = ""
        sSqlNohaveRun = ""
        sHaveRun = ""
        sCheckResult = ""
        n1 = 0
        n2 = 0
        n3 = 0
        dGetData.DataSetName = "ReturnDset"
        dTabResult.TableName = "ReturnTab"
        dTabResult.Columns.Add("RunSql", GetType(String))
        dGetData.Tables.Add(dTabResult)
        Dim sSendStateLast As String = "远程"
        Try
            dOkMyDb.OpenDBConnection()
            Dim dRow As DataRow = Nothing
            For Each dRowMody As DataRow In dTab.Rows
                n1 += 1
                sSqlCheck = dRowMody("sqlcheck")
                sSqlNohaveRun = dRowMody("sqlNohaveRun")
                sSqlCheckWhere = dRowMody("SqlCheckWhere")
                ' The second argument is an empty string, so the SqlHaveRun text built for each
                ' row is not passed to CheckAndRunV2.
                sCheckResult = dResSql.CheckAndRunV2(sSqlCheck, "", sSqlNohaveRun, dOkMyDb.Connection)
                ' HAVERUN and NOHAVERUN both count as success. Any other result is a failure,
                ' logged with both statements and left out of the reply.
                If sCheckResult = "HAVERUN" Or sCheckResult = "NOHAVERUN" Then

                    dRow = dGetData.Tables("ReturnTab").NewRow
                    dRow("RunSql") = sSqlCheckWhere
                    dGetData.Tables("ReturnTab").Rows.Add(dRow)
                    dGetData.AcceptChanges()
                    n2 += 1
                Else
                    n3 += 1
                    Acctools.WriteFile("checkandrunV2 error :" + sCheckResult, "APP")
                    Acctools.WriteFile("check:" & sSqlCheck, "APP")
                    Acctools.WriteFile("insert:" & sSqlNohaveRun, "APP")

                End If

            Next
            Acctools.WriteFile("上传销售:" + sSc + " " + sSkj + "【 共:" + n1.ToString + "】【成功:" + n2.ToString + "】【失败:" + n3.ToString + "】 " + DateTime.Now.ToString, "APP")
            ' The reply is built even when some rows failed; the counts go only to the log.
            Return GetZipSDataSet(dGetData)
        Catch ex As Exception
            Acctools.WriteFile("Error AcceptXs：" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("Error 【Inner】AcceptXs:" + vbCrLf + ex.InnerException.Message, "APP")
            End If
            Return GetZipSDataSet(dGetData)
        Finally
            If dOkMyDb IsNot Nothing Then
                dOkMyDb.CloseDBConnection()
                dOkMyDb.Dispose()
            End If
            If dResSql IsNot Nothing Then
                dResSql = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Checks an uploaded Xs batch against the store's day-end history. Returns "" when there is no
    ''' Xs table or when the batch contains a JZBZ row. Otherwise it reads the latest xsEnd.Ny for
    ''' the store. No row gives STOP; a sale day on or before that day gives XSRJAFTER; a latest day
    ''' other than the day before the sale day gives STOP; only the exact previous day gives "".
    ''' Exceptions give ERROR.
    ''' </summary>
    Private Function CheckRjXsData(ByVal dset As DataSet, ByVal sNo1 As String, ByVal sNy As String) As String
        If dset Is Nothing Then
            Return ""
        End If
        Dim dTab As DataTable = Nothing
        If Not dset.Tables.Contains("Xs") Then
            Return ""
        End If
        dTab = dset.Tables("Xs")

        Dim dSkjendRows() As DataRow = dTab.Select("spno='JZBZ'")
        If dSkjendRows.Length > 0 Then
            Return ""
        End If

        Dim dRunservice As New DbHelper
        Dim dMydb As New Mydb
        Dim sSql, sNowXsend As String
        sSql = ""
        sNowXsend = ""
        Dim sSameDay, sSelectLastNy As String
        sSameDay = ""
        sSelectLastNy = ""
        Dim sLastDate As String = ""
        Dim dRq As Date = Nothing
        Try
            dRq = Date.Parse(sNy)
            sLastDate = Format(dRq.AddDays(-1), "yyyy-MM-dd")
            dMydb.OpenDBConnection()
            sSql = "select Top 1 Ny from xsEnd where sc='" + Replace(sNo1, "'", "''") + "' order by ny desc "
            sSameDay = dRunservice.RunOneOne(sSql, "V")

            If sSameDay.Trim = "" Then
                Return "STOP"
            End If

            ' Compared as strings, which orders correctly only when both values share the
            ' yyyy-MM-dd layout used for sLastDate.
            If sNy <= sSameDay Then
                Return "XSRJAFTER"
            End If
            If Not sLastDate = sSameDay Then
                Return "STOP"
            End If
            Return ""
        Catch ex As Exception
            Acctools.WriteFile("传递数据...!!CheckRjXsData" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")
            End If
            Return "ERROR"
        Finally
            If dMydb IsNot Nothing Then
                dMydb.CloseDBConnection()
            End If
            If dRunservice IsNot Nothing Then
                dRunservice = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Turns each uploaded row into one CheckAndRunMore row. sqlcheck probes for an existing row
    ''' with the filled WHERE; SqlNoHaveRun and SqlHaveRun are the insert and update from
    ''' Make_Insert_Update; SqlCheckWhere is a delete with the same WHERE, which AcceptXs returns on
    ''' success. Rows are edited in place first: a skyworktime sc longer than 4 characters keeps
    ''' characters 2 to 5 (S1001 becomes 1001), and an xsState ms is cut to 100 characters.
    ''' </summary>
    Private Sub MakeCheckAndRun(ByVal dCheckTab As DataTable, ByVal dDataTable As DataTable, ByVal sTableName As String, _
                                ByVal sUseList As String, ByVal sWhere As String, ByVal sUnicode As String, ByVal sRjXsName As String)
        Dim sSearchWhere As String = ""
        Dim sInsert As String
        Dim sUpdate As String = ""
        sInsert = ""
        Dim sRunTable As String = ""
        Dim dRow2 As DataRow = Nothing
        For Each drow1 As DataRow In dDataTable.Rows
            sRunTable = sTableName
            If UCase(sTableName) = UCase("skyworktime") Then
                If drow1("sc").ToString.Trim.Length > 4 Then
                    drow1("sc") = Mid(drow1("sc").ToString, 2, 4)
                End If
            End If
            If UCase(sTableName) = UCase("xsState") Then
                If drow1("ms").ToString.Length > 100 Then
                    drow1("ms") = Mid(drow1("ms").ToString, 1, 100)
                End If
            End If
            ' Xs rows are inserted into sRjXsName, while the probe and the delete still name the
            ' original table.
            If UCase(sTableName) = "XS" Then
                sRunTable = sRjXsName
            End If

            sSearchWhere = GetFindWhere(drow1, sUseList, sWhere)
            Make_Insert_Update(sRunTable, drow1, sInsert, sUpdate, sSearchWhere, sUnicode)

            dRow2 = dCheckTab.NewRow
            dRow2("sqlcheck") = "select top 1 'Y' from " + sTableName + " " + sSearchWhere
            dRow2("SqlHaveRun") = sUpdate
            dRow2("SqlNoHaveRun") = sInsert
            dRow2("SqlCheckWhere") = "delete from " + sTableName + " " + sSearchWhere
            ' Special Xs lines replace the probe and the insert with statements for other tables,
            ' but keep the Xs delete in SqlCheckWhere. Make_Bccard_Insert_Update can set dRow2 to
            ' Nothing through ByRef, and the line is then dropped below.
            If UCase(sTableName) = UCase("xs") Then
                If UCase(drow1("Spno").ToString) = UCase("JZBZ") Then
                    Make_Jz_Insert_Update(dRow2, drow1)
                End If
                If UCase(drow1("Spno").ToString) = UCase("CHG_SKY") Then
                    Make_ChgSky_Insert_Update(dRow2, drow1)
                End If
                If UCase(drow1("spno").ToString) = UCase("BCCARD") Then
                    Make_Bccard_Insert_Update(dRow2, drow1)
                End If

            End If
            If Not dRow2 Is Nothing Then

                dCheckTab.Rows.Add(dRow2)
            End If

        Next
        dCheckTab.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Turns a BCCARD sale line into a Bccard insert, unless spgg is VIP充值, in which case dNewRow
    ''' becomes Nothing. syje takes dssl, bcje takes xsje and bchje their sum; for example, dssl 50
    ''' and xsje 100 give 50, 100 and 150. The probe matches ny, id (taken from cd) and onlyid, and
    ''' SqlHaveRun is left blank.
    ''' </summary>
    Private Sub Make_Bccard_Insert_Update(ByRef dNewRow As DataRow, ByVal dXsRow As DataRow)
        If dXsRow("spgg").ToString = "VIP充值" Then
            dNewRow = Nothing
            Exit Sub
        End If
        Dim sInsert As String
        sInsert = ""
        Dim sSameDay, sNowtime As String
        Dim sBcje As Decimal = 0
        sSameDay = Format(Date.Now, "yyyy-MM-dd")
        sNowtime = Format(Date.Now, "HH:mm:ss")
        sBcje = 0
        sInsert = "Insert into Bccard ("
        sInsert += "No1,ny,sx,id,mc,xz,syje,bcje,bchje,ctime,blr,czy,cs,ifdel,ifdelyy,onlyid,chgdate,chgtime,chgmode,mid,serverdate,servertime,bindingmode,bindingstring) "
        sInsert += " values ("
        sInsert += "'{No1}','{ny}',{sx},'{id}','{mc}','{xz}',{syje},{bcje},{bchje},'{ctime}','{blr}','{czy}',{cs},"
        sInsert += "'{ifdel}','{ifdelyy}','{onlyid}','{chgdate}','{chgtime}','{chgmode}','{mid}','{serverdate}',"
        sInsert += "'{servertime}','{bindingmode}','{bindingstring}'"
        sInsert += ")"
        ' Placeholders are filled one at a time, with quotes doubled. sx, cs and ifdel take fixed
        ' values, and serverdate and servertime come from this server's clock.
        sInsert = Acctools.ReplaceExp(sInsert, "{no1}", Replace(dXsRow("sc").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{ny}", Replace(dXsRow("ny").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{sx}", "77")
        sInsert = Acctools.ReplaceExp(sInsert, "{id}", Replace(dXsRow("cd").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{mc}", Replace(dXsRow("mc").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{xz}", Replace(dXsRow("dw").ToString, "'", "''"))
        sBcje = Val(dXsRow("dssl").ToString)

        sInsert = Acctools.ReplaceExp(sInsert, "{syje}", sBcje.ToString)
        sBcje = Val(dXsRow("xsje").ToString)
        sInsert = Acctools.ReplaceExp(sInsert, "{bcje}", sBcje.ToString)
        sBcje = Val(dXsRow("xsje").ToString) + Val(dXsRow("dssl").ToString)
        sInsert = Acctools.ReplaceExp(sInsert, "{bchje}", sBcje.ToString)
        sInsert = Acctools.ReplaceExp(sInsert, "{ctime}", Replace(dXsRow("ctime").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{blr}", Replace(dXsRow("jqh").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{czy}", Replace(dXsRow("sky").ToString, "'", "''"))

        sInsert = Acctools.ReplaceExp(sInsert, "{cs}", "79")
        sInsert = Acctools.ReplaceExp(sInsert, "{ifdel}", "N")
        sInsert = Acctools.ReplaceExp(sInsert, "{serverdate}", sSameDay)
        sInsert = Acctools.ReplaceExp(sInsert, "{servertime}", sNowtime)
        sInsert = Acctools.ReplaceExp(sInsert, "{ifdelyy}", "门店IC卡充值")

        sInsert = Acctools.ReplaceExp(sInsert, "{onlyid}", Replace(dXsRow("onlyid").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{chgdate}", Replace(dXsRow("chgdate").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{chgtime}", Replace(dXsRow("chgtime").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{chgmode}", Replace(dXsRow("chgmode").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{mid}", Replace(dXsRow("longmc").ToString, "'", "''"))
        sInsert = Acctools.ReplaceExp(sInsert, "{bindingmode}", "XS")
        ' bindingstring links the card row back to its sale as ny;onlyid.
        sInsert = Acctools.ReplaceExp(sInsert, "{bindingstring}", Replace(dXsRow("ny").ToString, "'", "''") + ";" + Replace(dXsRow("onlyid").ToString, "'", "''"))

        dNewRow("sqlcheck") = "select top 1 'Y' from bccard where ny='" + Replace(dXsRow("ny").ToString, "'", "''") + "' and id='" + Replace(dXsRow("cd").ToString, "'", "''") + "' and onlyid='" + Replace(dXsRow("onlyid").ToString, "'", "''") + "'"
        dNewRow("SqlHaveRun") = ""
        dNewRow("SqlNoHaveRun") = sInsert

    End Sub
    ''' <summary>
    ''' Builds a skyworktime insert for a CHG_SKY line, with chgmode K, note taken from longmc, and
    ''' the server date and time. The probe matches ny and onlyid, and the update text is blank.
    ''' </summary>
    Private Sub Make_ChgSky_Insert_Update(ByRef dNewRow As DataRow, ByVal dXsRow As DataRow)
        Dim sInsert As String
        sInsert = ""
        Dim sSameDay, sNowtime As String
        sSameDay = Format(Date.Now, "yyyy-MM-dd")
        sNowtime = Format(Date.Now, "HH:mm:ss")
        sInsert = "insert into skyworktime(ny,ctime,sc,jqh,sky,skymc,chgdate,chgtime,chgmode,onlyid,note,serverdate,servertime) values "
        sInsert += " ('{0}','{1}','{2}','{3}','{4}','{5}','{6}','{7}','{8}','{9}','{10}','{11}','{12}')"
        sInsert = String.Format(sInsert, {Replace(dXsRow("ny").ToString, "'", "''"), Replace(dXsRow("ctime").ToString, "'", "''"), Replace(dXsRow("sc").ToString, "'", "''"), Replace(dXsRow("jqh").ToString, "'", "''"), Replace(dXsRow("sky").ToString, "'", "''"), _
                                     Replace(dXsRow("mc").ToString, "'", "''"), Replace(dXsRow("chgdate").ToString, "'", "''"), Replace(dXsRow("chgtime").ToString, "'", "''"), "K", Replace(dXsRow("onlyid").ToString, "'", "''"), _
                                     Replace(dXsRow("longmc").ToString, "'", "''"), sSameDay, sNowtime})
        dNewRow("sqlcheck") = "select top 1 'Y' from skyworktime where ny='" + Replace(dXsRow("ny").ToString, "'", "''") + "' and onlyid='" + Replace(dXsRow("onlyid").ToString, "'", "''") + "'"
        dNewRow("SqlHaveRun") = ""
        dNewRow("SqlNoHaveRun") = sInsert


    End Sub
    ''' <summary>
    ''' Builds an xsSkjEnd insert for a JZBZ line: ask is S, askid is the store code, and both
    ''' xsonlyid and onlyid take the sale's onlyid. The probe matches xsny and xsonlyid, and the
    ''' update text is blank.
    ''' </summary>
    Private Sub Make_Jz_Insert_Update(ByRef dNewRow As DataRow, ByVal dXsRow As DataRow)
        'xsny,xsonlyid,ctime,ask,askid,jqh,sky,chgdate,chgtime,onlyid
        Dim sInsert As String = ""
        sInsert = "insert into xsSkjEnd (xsny,xsonlyid,ctime,ask,askid,jqh,sky,chgdate,chgtime,onlyid) values "
        sInsert += " ('{0}','{1}','{2}','{3}','{4}','{5}','{6}','{7}','{8}','{9}')"
        sInsert = String.Format(sInsert, {Replace(dXsRow("ny").ToString, "'", "''"), Replace(dXsRow("onlyid").ToString, "'", "''"), Replace(dXsRow("ctime").ToString, "'", "''"), "S", Replace(dXsRow("sc").ToString, "'", "''"), _
                                     Replace(dXsRow("jqh").ToString, "'", "''"), Replace(dXsRow("sky").ToString, "'", "''"), Replace(dXsRow("chgdate").ToString, "'", "''"), Replace(dXsRow("chgtime").ToString, "'", "''"), _
                                     Replace(dXsRow("onlyid").ToString, "'", "''")})
        dNewRow("sqlcheck") = "select top 1 'Y' from XsSkjEnd where xsny='" + Replace(dXsRow("ny").ToString, "'", "''") + "' and xsonlyid='" + Replace(dXsRow("onlyid").ToString, "'", "''") + "'"
        dNewRow("SqlHaveRun") = ""
        dNewRow("SqlNoHaveRun") = sInsert

    End Sub
    ''' <summary>
    ''' Builds an INSERT and an UPDATE over every column, choosing the quoting by column type.
    ''' String columns go through GetS.CVT, get their quotes doubled, and become quoted literals
    ''' (N'...' when sUnicode is Y). Every other type goes through GetS.CNT unquoted. For example,
    ''' sc String 1001 and sl Decimal 2 give Insert into T([sc],[sl]) Values ('1001',2) and update T
    ''' Set [sc]='1001',[sl]=2 followed by sWhere.
    ''' </summary>
    Private Sub Make_Insert_Update(ByVal sTabName As String, ByVal dRow As DataRow, _
                                   ByRef sInsert As String, ByRef sUpdate As String, ByVal sWhere As String, ByVal sUnicode As String)
        Dim sValue, sColumn, sColumnList As String
        sValue = ""
        sColumn = ""
        sColumnList = ""
        Dim sValueList As String = ""
        Dim sDtpy As String = ""
        Dim sUpdateColumnValue As String = ""

        Dim p As Short = 0
        Dim sTemp As String
        For p = 0 To dRow.Table.Columns.Count - 1
            sDtpy = "N"

            Select Case dRow.Table.Columns(p).DataType.ToString
                Case "System.Decimal"
                    sDtpy = "N"
                Case "System.String"
                    sDtpy = "V"
                Case "System.Double"
                    sDtpy = "N"
                Case Else
                    sDtpy = "N"
            End Select
            sColumn = "[" + dRow.Table.Columns(p).ColumnName + "]"
            sColumnList += sColumn + ","

            If sDtpy = "V" Then
                sValue = Replace(GetS.CVT(dRow(p)), "'", "''")


                ' A string value that is exactly one of the CHGDATE or CHGTIME tokens is replaced
                ' by this server's current date (yyyy-MM-dd) or time (HH:mm:ss).
                If sValue = "CHGDATE" Or sValue = "@CHGDATE@" Or sValue = "@CHGDATE" Then
                    sValue = Format(Date.Now, "yyyy-MM-dd")
                End If
                If sValue = "CHGTIME" Or sValue = "@CHGTIME@" Or sValue = "@CHGTIME" Then
                    sValue = Format(Date.Now, "HH:mm:ss")
                End If
                If UCase(sUnicode) = "Y" Then
                    sTemp = "N'" + sValue + "'"
                Else
                    sTemp = "'" + sValue + "'"
                End If

            Else
                sTemp = GetS.CNT(dRow(p))
                '电话费充值不等于10000000是-1
                If UCase(sTabName) = "XSFK" Then
                    ' In XSFK, an FKJE or ZQJE above 10000000 is written as -1 and logged; for
                    ' example, 20000000 becomes -1, while exactly 10000000 is kept.
                    If UCase(dRow.Table.Columns(p).ColumnName) = "FKJE" Or UCase(dRow.Table.Columns(p).ColumnName) = "ZQJE" Then
                        If Val(sTemp) > 10000000 Then
                            Acctools.WriteFile("更改:" & dRow.Table.Columns(p).ColumnName & "   " & sTemp & "-> -1", "APP")
                            sTemp = -1
                        End If
                    End If
                End If
            End If
            sValueList += sTemp + ","
            sUpdateColumnValue += sColumn & "=" & sTemp & ","
        Next

        ' Removes the trailing comma from each list; a table without columns leaves all three
        ' lists empty.
        If Not sValueList.Length = 0 Then
            sValueList = Mid(sValueList, 1, sValueList.Length - 1)
        End If
        If Not sColumnList.Length = 0 Then
            sColumnList = Mid(sColumnList, 1, sColumnList.Length - 1)
        End If
        If Not sUpdateColumnValue.Length = 0 Then
            sUpdateColumnValue = Mid(sUpdateColumnValue, 1, sUpdateColumnValue.Length - 1)
        End If
        sInsert = "Insert into " + sTabName + "(" + sColumnList + ") Values (" + sValueList + ")"
        sUpdate = "update " + sTabName + " Set " + sUpdateColumnValue + " " + sWhere

    End Sub
    Private Function GetFindWhere(ByVal dRow As DataRow, ByVal sUseList As String, ByVal tableSyncWhere As String) As String
        Dim ss() As String = sUseList.Split(",")
        Dim s As String = tableSyncWhere
        For Each sList As String In ss
            s = Acctools.ReplaceExp(s, "@" + sList, Replace(dRow(sList).ToString, "'", "''"))

        Next
        Return s

    End Function
    ''' <summary>
    ''' Schema shared by MakeCheckAndRun and AcceptXs. AcceptXs reads the columns back by name in
    ''' different letter case, which DataRow lookups accept.
    ''' </summary>
    Private Function CreateCheckAndRunTable() As DataTable
        Dim dtab As New DataTable
        dtab.TableName = "CheckAndRunMore"
        dtab.Columns.Add("SqlCheck", GetType(String))
        dtab.Columns.Add("SqlHaveRun", GetType(String))
        dtab.Columns.Add("SqlNoHaveRun", GetType(String))
        dtab.Columns.Add("SqlCheckWhere", GetType(String))
        Return dtab
    End Function
    ''' <summary>
    ''' Forwards an upload through AccWcfData in WcfSvc mode, using Setup.Ini under the application
    ''' folder. Errors are logged and give Nothing. The wrappers below repeat the same create, call,
    ''' log and dispose pattern, differing only in send mode and in what they return on error.
    ''' </summary>
    Public Function AcceptXsFromDream2(ByVal dZipSet() As Byte, ByVal sWcfInfo As String, ByVal sBz As String, _
                                      ByVal sSc As String, ByVal sSkj As String, ByVal sGateway As String) As Byte()
        Acctools.WriteFile("开始深入层次得到传递【销售】数据!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = "" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini"
        Dim dcods As AccWcfData
        Try
            dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.WcfSvc)

            Return dcods.SendXsFromDream2(dZipSet, sWcfInfo, sBz, sSc, sSkj, sGateway)
        Catch ex As Exception
            Acctools.WriteFile("传递数据...!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return Nothing
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' HttpWeb pass-through for several tables. sGetMode is not forwarded, and failures give
    ''' Nothing.
    ''' </summary>
    Public Function getZipDataSet(ByVal sGetMode As String, ByVal sSql As String, ByVal sTableName() As String) As Byte()
        Acctools.WriteFile("开始深入层次GetZipDataSet!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)
        Try

            Return dcods.GetZipDataSet(sSql, sTableName)
        Catch ex As Exception
            Acctools.WriteFile("开始GetZipDataSet!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return Nothing
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' HttpWeb pass-through for a single table. sGetMode is not forwarded, and failures give
    ''' Nothing.
    ''' </summary>
    Public Function getZipDataTable(ByVal sGetMode As String, ByVal sSql As String) As Byte()
        Acctools.WriteFile("开始深入层次GetZipDataTable!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)
        Try

            Return dcods.GetZipDataTable(sSql)
        Catch ex As Exception
            Acctools.WriteFile("开始GetZipDataTable!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return Nothing
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' Unlike the getters, a failure is logged and rethrown unchanged, so the caller sees the
    ''' original exception.
    ''' </summary>
    Public Sub RunSql(ByVal sGetMode As String, ByVal sSql As String)
        Acctools.WriteFile("开始深入层次RunSql!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)
        Try

            dcods.RunSql(sSql)
            Return
        Catch ex As Exception
            Acctools.WriteFile("开始Runsql!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Throw
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Sub

    ''' <summary>
    ''' Fetches update data through AccWcfData in HttpWeb mode, passing every argument on. Failures
    ''' give Nothing.
    ''' </summary>
    Public Function LanEndGetDataFromDream2(ByVal sGetMode As String, ByVal sWcfInfo As String, ByVal sBz As String, _
                                      ByVal sSc As String, ByVal sSkj As String, ByVal sMode As String, _
                                      ByVal sLastNy As String, ByVal sLastTime As String, ByVal sParaVer As String, ByVal sStructureVer As String, ByVal sGateway As String) As Byte()
        Acctools.WriteFile("开始深入层次得到数据!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)

        Try
            Return dcods.GetDataFromWcfDream2(sGetMode, sWcfInfo, sBz, sSc, sSkj, sMode, sLastNy, sLastTime, sParaVer, sStructureVer, sGateway)

        Catch ex As Exception
            Acctools.WriteFile("接收更新的数据!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return Nothing
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function

    ''' <summary>
    ''' Returns the remote result text, or, on error, the exception message in its place. Callers
    ''' therefore cannot tell the two apart by type.
    ''' </summary>
    Public Function VipSubJfDh(ByVal sGateWay As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                                        ByVal sNy As String, ByVal sOnlyid As String, ByVal oPara() As Byte, ByVal oSub() As Byte) As String
        Acctools.WriteFile("开始深入层次进行Vip积分兑换!!...", "APP")
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)
        Try
            Return dcods.VipSubJfDh(sNo1, sSkj, sSky, sNy, sOnlyid, oPara, oSub)
        Catch ex As Exception
            Acctools.WriteFile(" 提交兑换数据发生错误!!VipFIll Dream!!" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return ex.Message
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' On error, returns the bytes of EV in the default encoding instead of throwing or returning
    ''' Nothing.
    ''' </summary>
    Public Function VipJfDh(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                    ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, ByVal sInfo As String, ByVal sGateWay As String) As Byte()
        Acctools.WriteFile("开始深入层次进行Vip积分兑换!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)
        Try
            Return dcods.VipJfDh(sMode, sNo1, sSkj, sSky, sId, sPassword, nJe, sInfo)
        Catch ex As Exception
            Acctools.WriteFile(" 得到兑换数据发生错误!!VipFIll Dream!!" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return System.Text.Encoding.Default.GetBytes("EV")
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' An empty string is passed in the gateway position. Errors are logged and rethrown as an
    ''' ApplicationException whose InnerException is the original.
    ''' </summary>
    Public Function changeVipPassword(ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                    ByVal sCardId As String, ByVal sNewPassword As String, _
                    ByVal sGateway As String, ByVal sDogId As String, ByVal sInfo() As String) As String
        Acctools.WriteFile("开始深入层次进行Vip密码更新!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)
        Try
            Return dcods.changeVipPassword(sNo1, sSkj, sSky, sCardId, sNewPassword, "", sDogId, sInfo)
        Catch ex As Exception
            Acctools.WriteFile(" 充值发生错误!!VipFIll Dream!!" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Throw New ApplicationException(ex.Message, ex)

        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function

    ''' <summary>
    ''' Makes the same VipFill call as VipFill, without sNy. Errors are rethrown wrapped in an
    ''' ApplicationException.
    ''' </summary>
    Public Function VipFillV2(ByVal sMode As String, ByVal sNy As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                        ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, ByVal sInfo As String, ByVal sGateWay As String) As String
        Acctools.WriteFile("开始深入层次进行Vip充值!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)
        Try
            Return dcods.VipFill(sMode, sNo1, sSkj, sSky, sId, sPassword, nJe, sInfo)
        Catch ex As Exception
            Acctools.WriteFile(" 充值发生错误!!VipFIll Dream!!" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Throw New ApplicationException(ex.Message, ex)

        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' HttpWeb pass-through to VipFill. Errors are rethrown as an ApplicationException that carries
    ''' the original exception.
    ''' </summary>
    Public Function VipFill(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                        ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, ByVal sInfo As String, ByVal sGateWay As String) As String

        Acctools.WriteFile("开始深入层次进行Vip充值!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)
        Try
            Return dcods.VipFill(sMode, sNo1, sSkj, sSky, sId, sPassword, nJe, sInfo)
        Catch ex As Exception
            Acctools.WriteFile(" 充值发生错误!!VipFIll Dream!!" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Throw New ApplicationException(ex.Message, ex)

        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function

    ''' <summary>
    ''' HttpWeb pass-through to VipJzSub. Errors are rethrown as an ApplicationException that
    ''' carries the original exception.
    ''' </summary>
    Public Function VipJzSub(ByVal sGateWay As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                                        ByVal sNy As String, ByVal sLsh As String, ByVal sonlyid As String, ByVal oPara() As Byte, ByVal oSub() As Byte) As Byte()

        Acctools.WriteFile("开始深入层次进行VipJzSub!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As AccWcfData
        dcods = New AccWcfData(sServerpasswordPrivateKeyFilename, AccWcfData.SendMode.HttpWeb)
        Try
            Return dcods.VipJzSub(sNo1, sSkj, sSky, sNy, sLsh, sonlyid, oPara, oSub)
        Catch ex As Exception
            Acctools.WriteFile("接收更新的数据!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' Uses the AccWcfData constructor without a send mode. Failures are logged and give Nothing.
    ''' </summary>
    Public Function GetZVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                                          ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
        Acctools.WriteFile("开始深入层次得到ZVip!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As New AccWcfData(sServerpasswordPrivateKeyFilename)

        Try
            Return dcods.GetZVip(sScanMode, sNo1, sSkj, sSky, sSeekMode, sSeekId)
        Catch ex As Exception
            Acctools.WriteFile("接收更新的数据!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return Nothing
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' Same shape as GetZVip, calling GetSeekZVip. Failures are logged and give Nothing.
    ''' </summary>
    Public Function GetSeekZVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                                          ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
        Acctools.WriteFile("开始深入层次得到ZVip!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As New AccWcfData(sServerpasswordPrivateKeyFilename)

        Try
            Return dcods.GetSeekZVip(sScanMode, sNo1, sSkj, sSky, sSeekMode, sSeekId)
        Catch ex As Exception
            Acctools.WriteFile("接收更新的数据!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return Nothing
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' Same shape as GetZVip, calling GetSeekQVip. Failures are logged and give Nothing.
    ''' </summary>
    Public Function GetSeekQVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                                        ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
        Acctools.WriteFile("开始深入层次得到QVip!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As New AccWcfData(sServerpasswordPrivateKeyFilename)

        Try
            Return dcods.GetSeekQVip(sScanMode, sNo1, sSkj, sSky, sSeekMode, sSeekId)
        Catch ex As Exception
            Acctools.WriteFile("接收更新的数据!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return Nothing
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' Same shape as GetZVip, calling GetQVip. Failures are logged and give Nothing.
    ''' </summary>
    Public Function GetQVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, _
                                        ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
        Acctools.WriteFile("开始深入层次得到QVip!!...", "APP")
        Dim isWcfError As Boolean = False
        Dim sServerpasswordPrivateKeyFilename As String = ("" & System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "\Setup.Ini")
        Dim dcods As New AccWcfData(sServerpasswordPrivateKeyFilename)

        Try
            Return dcods.GetQVip(sScanMode, sNo1, sSkj, sSky, sSeekMode, sSeekId)
        Catch ex As Exception
            Acctools.WriteFile("接收更新的数据!!FromDream2" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")

            End If
            Return Nothing
        Finally
            If dcods IsNot Nothing Then
                dcods.Dispose()
                dcods = Nothing
            End If


        End Try
    End Function
    ''' <summary>
    ''' Decides whether the queries are worth running. Full syncs and a blank last sync time always
    ''' return True. Otherwise it reads two marker files under [AllMode] DbLastPath: ALL plus the
    ''' GetIniBz suffix, and Sc plus that suffix. For example, Sc 1001 with Bz SC gives ALLS.ini and
    ''' 1001S.Ini. A missing marker returns True; otherwise the result is True only if a marker is
    ''' at or after the client's stamp.
    ''' </summary>
    Private Function CheckDatabaseLastChangedTime() As Boolean

        If _Mode = "ALL" Then
            Return True
        End If
        If _LastNy.Trim = "" Or _LastTime.Trim = "" Then
            Return True
        End If
        If UCase(_Sc) = "ALL_" Then '测试用
            Return True
        End If
        Dim sPath As String
        sPath = GetS.RIni(SetupFile, "AllMode", "DbLastPath", "D:\LastChange")
        Dim sBz As String = GetIniBz()
        Dim sFile1, sFile2 As String
        Dim s3, s4 As String
        sFile1 = sPath + "\" + "ALL" + sBz + ".ini"
        sFile2 = sPath + "\" & _Sc + sBz + ".Ini"
        s3 = GetS.RIni(sFile1, "ALL", "LastDateTime", "")

        s4 = GetS.RIni(sFile2, _Sc, "LastDateTime", "")

        If s3.Trim = "" Or s4.Trim = "" Then
            '无标志  第一次
            Return True
        End If

        ' The stamp is LastNy without dashes followed by LastTime without colons. The comparison
        ' is textual, so a marker must use the same digit layout, ending, for example, in 083000
        ' for 08:30:00.
        If s3 >= _LastNyNoFormat + _lastTimeNoFormat Then
            Return True
        End If
        If s4 >= _LastNyNoFormat + _lastTimeNoFormat Then
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Maps the store type to a marker-file suffix: SC and MD give S, PSD and PS give P, GHS and CS
    ''' give C, and anything else gives S.
    ''' </summary>
    Private Function GetIniBz() As String
        Select Case UCase(_Bz)
            Case "SC", "MD"
                Return "S"
            Case "PSD", "PS"
                Return "P"
            Case "GHS", "CS"
                Return "C"
            Case Else
                Return "S"
        End Select
    End Function
    ''' <summary>
    ''' Reverses GetZipSDataSet. It gunzips the bytes in chunks of 4097 (ReDim s3(4096) gives 4097
    ''' elements) and deserializes with BinaryFormatter, using UnZipTableBinder as the binder. Any
    ''' failure, including a Nothing argument, is logged and returns Nothing.
    ''' </summary>
    Public Function UnZipSDataSet(ByVal Gzd() As Byte) As DataSet

        Dim dataSet1 As DataSet = Nothing
        Try


            Dim stm1 As New MemoryStream
            Dim gzs As GZipStream
            stm1.Write(Gzd, 0, Gzd.Length)
            stm1.Position = 0
            gzs = New GZipStream(stm1, CompressionMode.Decompress, True)
            Dim s1 As MemoryStream
            Dim s2 As Object
            Dim s3 As Byte()
            Dim sout As New MemoryStream
            ReDim s3(4096)
            Dim crapper As Integer = -1

            crapper = gzs.Read(s3, 0, s3.Length)

            Do While crapper > 0
                sout.Write(s3, 0, crapper)
                crapper = gzs.Read(s3, 0, s3.Length)
            Loop
            gzs.Close()
            Dim bOut() As Byte = sout.ToArray
            sout.Close()
            stm1.Close()
            s1 = New MemoryStream(bOut)
            Dim fmter As New BinaryFormatter
            fmter.Binder = New MyWcf.WcfCods.UnZipTableBinder()
            s2 = fmter.Deserialize(s1)
            dataSet1 = CType(s2, DataSet)
            Return dataSet1
        Catch ex As Exception
            Acctools.WriteFile("[UnZipSDataSet]Error:" & ex.Message, "APP")

            Return Nothing
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Serializes the DataSet with BinaryFormatter in binary remoting format and gzips the result.
    ''' It changes dSet.RemotingFormat as a side effect. ToArray is read after the stream is closed,
    ''' which MemoryStream allows. A failure is logged and returns Nothing.
    ''' </summary>
    Public Function GetZipSDataSet(ByVal dSet As DataSet) As Byte()

        Dim ss As New MemoryStream
        Dim zByte As Byte() = Nothing
        Try
            Dim bf As New BinaryFormatter

            dSet.RemotingFormat = SerializationFormat.Binary
            bf.Serialize(ss, dSet)

            Dim bOut() As Byte = ss.ToArray

            Dim bOrlen As Integer = bOut.Length
            Dim sGzip As New MemoryStream
            Dim gzs As New GZipStream(sGzip, CompressionMode.Compress, True)
            gzs.Write(bOut, 0, bOrlen)
            gzs.Close()
            ss.Close()
            sGzip.Close()

            zByte = sGzip.ToArray

        Catch ex As Exception
            Acctools.WriteFile("[压缩数据...]Error:" & ex.Message, "APP")
        Finally

        End Try
        Return zByte

    End Function


    ''' <summary>
    ''' Runs the statements against the Access file through AccessShared, naming the results from
    ''' sTableNames. Errors are logged and give Nothing.
    ''' </summary>
    Private Function AccGetDataSet(ByVal sSql As String, ByVal sTableNames() As String) As DataSet

        Dim Mydb As New AccessShared.AccessShared
        Try

            Mydb.Path = _DataPath
            Mydb.DbName = _DataName
            Return Mydb.GetDataSet(sSql, sTableNames)
        Catch ex As Exception
            Acctools.WriteFile("AccGetDataSet:" & ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("AccGetDataSet:" & ex.InnerException.Message, "APP")
            End If
            Return Nothing
        Finally
            Mydb = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Reports structure and indexes for the configured Tables list, not for the query result
    ''' names. AllTableNames is saved, replaced by GetAllTables and restored, so the names built by
    ''' InitData survive. LANEND reads through DbHelper with sStru_Or_Index; other modes read the
    ''' Access file and ignore that argument.
    ''' </summary>
    Public Function GetStruAndIndex(ByVal sStru_Or_Index As String) As DataSet
        Dim sSelectTableNames As String = AllTableNames
        GetAllTables()
        Dim sStruTableNames As String = AllTableNames
        AllTableNames = sSelectTableNames
        If UCase(WcfMode) = "LANEND" Then
            Return New DbHelper().GetTableStrusAndIndexs(sStruTableNames, sStru_Or_Index)
        Else
            Return GetTableStru_Index_FromAccess(sStruTableNames)
        End If
    End Function
    ''' <summary>
    ''' Collects index and structure rows for each named table. A kind with no rows is left out, so
    ''' the set can hold zero, one or two tables.
    ''' </summary>
    Private Function GetTableStru_Index_FromAccess(ByVal sTableNames As String) As DataSet
        Dim dSet As New DataSet
        Dim sAcc As New AccessShared.AccessShared
        sAcc.Path = _DataPath
        sAcc.DbName = _DataName
        dSet.DataSetName = "STRU_AND_INDEX"
        Dim dIndex As DataTable = sAcc.CreateIndexTableLikeSql
        Dim dStru As DataTable = sAcc.CreateStruTableLikeSql
        For Each s As String In sTableNames.Split(",")
            sAcc.MakeIndexLikeSql(s, dIndex)
            sAcc.MakeStruTableLikeSql(s, dStru)
        Next
        If dIndex.Rows.Count > 0 Then
            dSet.Tables.Add(dIndex)
        End If
        If dStru.Rows.Count > 0 Then
            dSet.Tables.Add(dStru)
        End If
        sAcc = Nothing
        Return dSet
    End Function
    Private Function ReplPara(ByVal sString As String) As String
        Dim sSearch As String = sString
        Dim sChg As String = ""
        Dim sDbLast As String = LastNy
        Dim sNowPart As String = ""
        Dim sDelPart As String = ""
        Dim sChgPart As String = ""
        Dim nDelDay As Short = -2
        Dim nChgDay As Short = -2
        nDelDay = Val(GetS.RIni(SetupFile, "DelSync", "Days", "-2"))
        nChgDay = Val(GetS.RIni(SetupFile, "DelSync", "Chgs", "-2"))
        sSearch = Acctools.ReplaceExp(sSearch, "@No1", Sc)
        sSearch = Acctools.ReplaceExp(sSearch, "@Bz", Bz)

        If UCase(Mode) = "ALL" Or Mode.Trim = "" Then '无是全部 是第一次或不连 END
            sDbLast = ""
        End If
        If sDbLast.Trim = "" Then
            sSearch = Acctools.ReplaceExp(sSearch, "<@Part>", "1=1")
            ' For example, Days=-2 with a query on day D gives Ny>='D-2', and Chgs=-2 gives Ny
            ' from D-2 through D.
            sNowPart = Format(_SelectDate.AddDays(nDelDay), "yyyy-MM-dd")
            sDelPart = "Ny>='" & sNowPart & "'"
            sChgPart = Format(_SelectDate.AddDays(nChgDay), "yyyy-MM-dd")
            sChgPart = "Ny>='" & sChgPart & "' And Ny<='" + Format(_SelectDate, "yyyy-MM-dd") + "'"
            sSearch = Acctools.ReplaceExp(sSearch, "<@DelPart>", sDelPart)
            sSearch = Acctools.ReplaceExp(sSearch, "<@Chgpart>", sChgPart)
        Else
            ' The incremental filters compare concatenated text columns with LastNy+LastTime as
            ' sent, separators kept. <@Part> filters by change time; the other two filter by
            ' record time.
            sChg = " ChgDate+ChgTime>='" + Replace(LastNy + LastTime, "'", "''") + "'"
            sDelPart = "Ny+cTime>='" & Replace(LastNy + LastTime, "'", "''") & "'"
            sChgPart = "Ny+cTime>='" & Replace(LastNy + LastTime, "'", "''") & "'"
            sSearch = Acctools.ReplaceExp(sSearch, "<@Part>", sChg)
            sSearch = Acctools.ReplaceExp(sSearch, "<@DelPart>", sDelPart)
            sSearch = Acctools.ReplaceExp(sSearch, "<@ChgPart>", sChgPart)
        End If
        Return sSearch
    End Function
    ''' <summary>
    ''' Runs the statements through DbHelper and names the results from sTableNames. Errors are
    ''' logged and give Nothing, which GetClientData treats as no reply.
    ''' </summary>
    Private Function GetDataSet(ByVal sSql As String, ByVal sTableNames() As String) As DataSet

        Dim Mydb As New DbHelper
        Try

            Return Mydb.GetDataSet(sSql, sTableNames)
        Catch ex As Exception
            Acctools.WriteFile("GetDataSet:" & ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("GetDataSet:" & ex.InnerException.Message, "APP")
            End If
            Return Nothing
        Finally
            Mydb = Nothing
        End Try

    End Function

End Class
