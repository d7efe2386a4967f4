Imports AccessShared
Imports  System.Data
Imports IAccSqliteInterFace
Imports  sqlitex


''' <summary>
''' This is a pass-through facade: every member forwards to the backend held in DBF. Behaviour,
''' errors and results on empty or bad input therefore depend on which backend meType selected.
''' </summary>
Public Class DbFactory
    '定义数据接口
    Public DBF As IDbInterFace
    ''' <summary>
    ''' 定义什么数据库
    ''' </summary>
    Public Enum DbType
        ''' <summary>
        ''' Access
        ''' 用access 实例化
        ''' </summary>
        Access = 0
        ''' <summary>
        ''' Sqlite
        ''' 用  用sqlite 实例化
        ''' </summary>
        Sqlite = 1
        ''' <summary>
        ''' Sqlserver
        ''' 用sqlserver 实例化
        ''' </summary>
        Sqlserver = 2
        ' Other names callers use: OleDB is Access; MicroSoft, MySqlType and DbSqlite are Sqlite
        ' (the LIMIT syntax branches of 008, and 001's pick beside OleDB).
        OleDB = 0
        MicroSoft = 1
        MySqlType = 1
        DbSqlite = 1
    End Enum
    ''' <summary>
    ''' This default is only the field's starting value and does not create DBF by itself. DBF is
    ''' built by the property setter, which the constructor always calls.
    ''' </summary>
    Private _meType As DbType = DbType.Access ''数据库类库类型
    ''' <summary>
    ''' ''数据库类库类型
    ''' </summary>
    Public Property meType() As DbType
        Get
            Return _meType
        End Get
        Set(ByVal value As DbType)
            _meType = value
            ' Each assignment builds a new backend object, even when the value is unchanged.
            ' Anything set through the old instance (DbName, Path, _LogFile, _mode,
            ' Stru_Index_File) is not carried over, so set meType before those properties. The old
            ' instance is dropped without Close being called here, so close it first if it is
            ' open.
            Select Case value
                Case DbType.Access
                    Me.DBF = New AccessShared.AccessShared
                Case DbType.Sqlite
                    Me.DBF = New sqlitex.sqLiteX
                Case DbType.Sqlserver
                    Me.DBF = New DbHelperSqlServer.DbHelper
                ' Values outside the enum, such as CType(7, DbType), fall back to the Access
                ' backend rather than failing.
                Case Else
                    Me.DBF = New AccessShared.AccessShared
            End Select

        End Set
    End Property
    ''' <summary>
    ''' 数据库名字.demo
    ''' </summary>
    Public Property DbName As String
        Get
            ' Reads and writes go to whichever backend DBF holds now, so a value set here is lost
            ' if meType is assigned again afterwards.
            Return Me.DBF.DbName
        End Get
        Set(value As String)
            Me.DBF.DbName = value
        End Set
    End Property
    ''' <summary>
    ''' 数据库文件完整路径.demo.mdb  c:\abc\demo.mdb
    ''' </summary>
    Public ReadOnly Property DatabaseFullPath As String
        Get
            Return Me.DBF.DatabaseFullPath
        End Get
    End Property
    ''' <summary>
    ''' 数据库是否已经打开?
    ''' </summary>
    Public ReadOnly Property isOpened As Boolean
        Get
            Return Me.DBF.isOpened
        End Get
    End Property
    ''' <summary>
    ''' 结构对象是否已经打开?
    ''' </summary>
    Public ReadOnly Property isOpenedAdox As Boolean
        Get
            Return Me.DBF.isOpenedAdox
        End Get
    End Property
    ''' <summary>
    ''' 数据库所在目录
    ''' </summary>
    Public Property Path As String
        Get
            Return Me.DBF.Path
        End Get
        Set(value As String)
            Me.DBF.Path = value
        End Set
    End Property
    ''' <summary>
    ''' * 日志文件名
    ''' </summary>
    Public Property _LogFile As String
        Get
            Return Me.DBF._LogFile
        End Get
        Set(value As String)
            Me.DBF._LogFile = value
        End Set
    End Property
    ''' <summary>
    ''' 数据库类型是否是mdb
    ''' </summary>
    Public Property _isLite As Boolean
        Get
            Return Me.DBF.isLite
        End Get
        Set(value As Boolean)
            Me.DBF.isLite = value
        End Set
    End Property
    ''' <summary>
    ''' 直接运行语句的执行模式
    ''' com,初始化时使用.
    ''' va,运行用户自己的语句时才需要使用만
    ''' </summary>
    Public Property _mode As IAccSqliteInterFace.E_SetMode
        Get
            Return Me.DBF._mode
        End Get
        Set(value As IAccSqliteInterFace.E_SetMode)
            ' This is the same backend state that SetMode changes. The last of the two calls wins.
            Me.DBF._mode = value
        End Set
    End Property
    ''' <summary>
    ''' \n是否输出到显示窗口
    ''' </summary>
    Public Property setVposShowXx As d_ShowPosXx
        Get
            Return Me.DBF.setVposShowXx
        End Get
        Set(value As d_ShowPosXx)
            Me.DBF.setVposShowXx = value
        End Set
    End Property
    ''' <summary>
    ''' 数据库基本结构定义.ini文件
    ''' </summary>
    Public Property Stru_Index_File As String
        Get
            Return Me.DBF.Stru_Index_File
        End Get
        Set(value As String)
            Me.DBF.Stru_Index_File = value
        End Set
    End Property
    ''' <summary>
    ''' 覆盖,改变数据库结构时使用.会重新建立一个数据库文件   谁先进谁成功,后面的受影响,显示访问占用状态
    ''' 覆盖,改变数据库结构时使用.会重新建立一个数据库文件 谁先进谁成功,后面的受影响,显示访问占用状态
    ''' </summary>
    Public Function CreateDB() As Boolean
        Return DBF.CreateDB()
    End Function
    ''' <summary>
    ''' 检测表是否存在
    ''' </summary>
    Public Function CheckTableExist(ByVal sTableName As String) As Boolean
        Return DBF.CheckTableExist(sTableName)
    End Function
    ''' <summary>
    ''' * 运行插入,更新,删除语句 成功) True, 失败) False
    ''' </summary>
    Public Function RunSqlIud(ByVal sSql As String) As Boolean
        Return DBF.RunSqlIud(sSql)
    End Function
    Public Function CreateCheckAndRunTable() As DataTable
        ' This returns the table layout that CheckAndRunMore expects. Build rows with
        ' addCheckAndRunTable rather than by hand.
        Return DBF.CreateCheckAndRunTable()
    End Function
    ''' <summary>
    ''' * 运行表格中多条语句
    ''' </summary>
    Public Function CheckAndRunMore(ByVal dCheckRunTable As DataTable) As Boolean
        Return DBF.CheckAndRunMore(dCheckRunTable)
    End Function
    Public Function CreateRunSqlTable() As DataTable
        ' This returns the table layout that RunSqlMore expects.
        Return DBF.CreateRunSqlTable()
    End Function
    Public Function RunSqlMore(ByVal dRunTable As DataTable) As Boolean
        Return DBF.RunSqlMore(dRunTable)
    End Function
    ''' <summary>
    ''' * 同步数据库表的字段结构
    ''' </summary>
    Public Sub SyncTable(ByVal sStructureTable As DataTable, ByVal sTableName As String)
        DBF.SyncTable(sStructureTable, sTableName)
    End Sub
    ''' <summary>
    ''' * 同步数据库表的索引结构
    ''' </summary>
    Public Sub SyncIndex(ByVal dIndexTable As DataTable, ByVal sTableName As String)
        DBF.SyncIndex(dIndexTable, sTableName)
    End Sub
    ''' <summary>
    ''' * 运行单条语句
    ''' </summary>
    Public Function RunOneOne(ByVal sSql As String, Optional ByVal sMode As String = "V") As String
        ' When the caller omits sMode it is passed as "V". Its meaning is decided by the backend's
        ' RunOneOne.
        Return DBF.RunOneOne(sSql, sMode)
    End Function
    ''' <summary>
    ''' * 检测数据库文件是否存在
    ''' </summary>
    Public Function CheckDbisExists() As Boolean
        Return DBF.CheckDbisExists()
    End Function
    ''' <summary>
    ''' * 检测数据库内是否有表
    ''' </summary>
    Public Function CheckDbhaveTable() As Boolean
        Return DBF.CheckDbhaveTable()
    End Function
    ''' <summary>
    ''' * 获取比较复杂的数据集
    ''' </summary>
    Public Function getDataSet(ByVal sSql As String, ByVal sTableNames As String()) As DataSet
        Return DBF.GetDataSet(sSql, sTableNames)
    End Function
    ''' <summary>
    ''' * 对表中的某个字段进行分组，组成一个以,号分隔的字符串
    ''' </summary>
    ''' <param name="dTab">datatable名</param>
    ''' <param name="sField">字段名</param>
    ''' <returns>分组好的字符串</returns>
    Public Function GetNameGroup(ByVal dTab As DataTable, ByVal sField As String) As String
        Return DBF.GetNameGroup(dTab, sField)
    End Function
    ''' <summary>
    ''' * 获取数据库中的所有表名(不包括系统表名)
    ''' </summary>
    ''' <returns>所有表名</returns>
    Public Function getTables() As String
        Return DBF.getTables()
    End Function
    ''' <summary>
    ''' * 将DataTable中数据批量导入数据库
    ''' </summary>
    ''' <param name="dTab">待导数据源dataTable</param>
    ''' <param name="sTableName">目标表名</param>
    ''' <returns>导入数据库是否成功</returns>
    Public Function BulkFromDatatable(ByVal dTab As DataTable, ByVal sTableName As String, ByVal configPath As String) As Boolean
        Return DBF.BulkFromDatatable(dTab, sTableName, configPath)
    End Function


    ''' <summary>
    ''' **************普通函数开始*************）
    ''' </summary>
    ''设置执行模式
    Public Sub SetMode(ByVal oMode As IAccSqliteInterFace.E_SetMode)
        DBF.SetMode(oMode)
    End Sub
    ''' <summary>
    ''' * 获取DataTable
    ''' </summary>
    Public Function GetDataTable(ByVal sSql As String, Optional ByVal sSetTableName As String = "Table") As DataTable
        ' When no name is given, the returned DataTable is named "Table".
        Return DBF.GetDataTable(sSql, sSetTableName)
    End Function
    ''' <summary>
    ''' 打开数据库
    ''' </summary>
    Public Sub Open()
        DBF.Open()
    End Sub
    ''' <summary>
    ''' 打开数据库对象
    ''' </summary>
    Public Sub OpenAdox()
        DBF.OpenAdox()
    End Sub
    ''' <summary>
    ''' 关闭数据库
    ''' </summary>
    Public Sub Close()
        DBF.Close()
    End Sub
    ''' <summary>
    ''' 关闭数据库对象
    ''' </summary>
    Public Sub CloseAdox()
        DBF.CloseAdox()
    End Sub
    ''' <summary>
    ''' 压缩MDB文件
    ''' </summary>
    Public Function Compact_Big() As Boolean
        ' This calls Compact_Big on the backend, while Compact_MDB below calls a separate backend
        ' method, although both summaries say the same thing.
        Return DBF.Compact_Big
    End Function
    ''' <summary>
    ''' 压缩MDB文件
    ''' </summary>
    Public Function Compact_MDB() As Boolean
        Return DBF.Compact_MDB
    End Function
    ''' <summary>
    ''' 用已经解密好的数据库和结构文件修改成需要的路径分别2级
    ''' 用已经解密好的数据库和结构文件修改成需要的路径分别
    ''' </summary>
    Public Sub MakeOtherPath(ByVal sDataPath As String, ByVal sDataName As String, ByVal sXsPath As String, ByVal sXsName As String)
        DBF.MakeOtherPath(sDataPath, sDataName, sXsPath, sXsName)
    End Sub
    ''' <summary>
    ''' 共享同步数据库md5xs到3-2库
    ''' </summary>
    Public Sub SyncMdbXs()
        DBF.SyncMdbXs()
    End Sub
    Public Function CheckDbHaveDataAndFix() As Boolean
        Return DBF.CheckDbHaveDataAndFix()
    End Function
    ''' <summary>
    ''' 共享同步数据库md5xs到3-2库
    ''' </summary>
    Public Sub SyncMdbXsShared()
        DBF.SyncMdbXsShared()
    End Sub
    '****************普通函数结束*************
    ''' <summary>
    ''' 构造函数
    ''' </summary>
    Public Sub New(ByVal oType As DbType)
        ' The constructor goes through the meType property, not _meType, so DBF is created before
        ' any other member is used. Every member of this class dereferences DBF, so DBF must never
        ' be left as Nothing.
        Me.meType = oType
    End Sub
    ''' <summary>
    ''' * 执行Check语句，如果查询出有行，则执行第二条语句，否则执行第三条语句
    ''' </summary>
    Public Function CheckAndRun(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String) As Boolean
        Return DBF.checkAndRun(sSqlCheck, sSqlHaveRun, sSqlNoHaveRun)
    End Function
    ''' <summary>
    ''' * 将定义的三条语句加入到要执行语句的集合中
    ''' </summary>
    Public Sub addCheckAndRunTable(ByVal dTab As DataTable, ByVal sCheckString As String, ByVal sInsertString As String, ByVal sUpdateString As String)
        DBF.addCheckAndRunTable(dTab, sCheckString, sInsertString, sUpdateString)
    End Sub
    '测试新的同步方法
    ''' <summary>
    ''' 共享同步数据库md5xs到3-2库
    ''' </summary>
    Public Sub SyncMdbXsShared_Lite()
        DBF.SyncMdbXsShared_Lite()
    End Sub
End Class
