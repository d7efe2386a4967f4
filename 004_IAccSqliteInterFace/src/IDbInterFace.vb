' Declares the shared contract for database backends: a mode enum, a delegate for passing a text
' message, and an interface covering connection settings, opening and closing, syncing tables, SQL
' runs and compaction. Callers can hold any backend through IDbInterFace and tell kinds apart with
' the isLite flag.
Imports System.Data

''' <summary>
''' Some names share a value, so DATA equals Normal, and XSShared, SharedXs and Mode_Share are all
''' 2; compare modes by value, since ToString on 2 yields only one of those names.
''' </summary>
Public Enum E_SetMode As Integer
    DATA = 0
    XS = 1
    XSShared = 2
    ' Other names the backends use for the same modes.
    Normal = 0
    SharedXs = 2
    Mode_Share = 2
End Enum
Public Delegate Sub d_ShowPosXx(sString As String)

''' <summary>
''' Visual Basic requires every implementing class to supply each member, so adding a member here
''' breaks each backend until it implements it.
''' </summary>
Public Interface IDbInterFace
    Property isLite As Boolean '是否为Lite数据库,不是就是Access的
    Property dbUser As String '数据库用户
    Property dbPassWord As String '数据库密码
    Property Path As String '数据库所在路径
    Property DbName As String '数据库名字
    Property _LogFile As String
    Property _mode As E_SetMode '数据库模式 DATA 数据 XS 程序  XSShared 程序共享
    ''' <summary>
    ''' The stored delegate takes one string, matching d_ShowPosXx.
    ''' </summary>
    Property setVposShowXx As d_ShowPosXx
    ReadOnly Property DatabaseFullPath As String '数据库全名

    ReadOnly Property isOpened As Boolean '数据库是否打开

    ReadOnly Property isOpenedAdox As Boolean

    Property Stru_Index_File As String

    Sub SetMode(oMode As E_SetMode)
    Sub SyncTable(sStructureTable As DataTable, ByVal sTableName As String)


    Sub SyncIndex(dIndexTable As DataTable, ByVal sTableName As String)

    Sub Open()

    Sub OpenAdox()

    Sub Close()

    Sub CloseAdox()

    Sub SyncMdbXs()

    Sub SyncMdbXsShared()

    Sub MakeOtherPath(sDataPath As String, _
                      sDataName As String, _
                      sXsPath As String, _
                      sXsName As String)

    Sub addCheckAndRunTable(dTab As DataTable, _
                             sCheckString As String, _
                             sInsertString As String, _
                             sUpdateString As String)

    Sub SyncMdbXsShared_Lite()

    Function checkAndRun(sSqlCheck As String, _
                      sSqlHaveRun As String, _
                      sSqlNoHaveRun As String) As Boolean

    Function CreateDB() As Boolean


    Function CheckTableExist(ByVal sTableName As String) As Boolean


    Function RunSqlIud(sSql As String) As Boolean

    '创建Checkandrun的表格
    Function CreateCheckAndRunTable() As DataTable

    'CheckAndRunMore
    Function CheckAndRunMore(dCheckRunTable As DataTable) As Boolean

    '创建RunSql的表格
    Function CreateRunSqlTable() As DataTable
    Function RunSqlMore(dRunTable As DataTable) As Boolean

    '运行单条的语句，管理好一些东西
    '返回   sFanhui = "V"   ''返回该语句的返回值  Sval
    Function RunOneOne(sSql As String, _
                       Optional sMode As String = "V") As String

    Function CheckDbisExists() As Boolean

    ''获得一个列里面所有的取值组
    Function GetNameGroup(ByVal dTab As DataTable, ByVal sField As String) As String
    Function CheckDbhaveTable() As Boolean

    Function GetDataSet(sSql As String, sTableNames() As String) As DataSet
    ''' <summary>
    ''' The default "Table" is likewise fixed at each call site.
    ''' </summary>
    Function GetDataTable(sSql As String, _
                          Optional sSetTableName As String = "Table") As DataTable

    Function getTables() As String
    Function BulkFromDatatable(ByVal dTab As System.Data.DataTable, _
                           ByVal sTableName As String, _
                           ByVal configPath As String) As Boolean


    ''压缩mdb文件
    Function Compact_Big() As Boolean

    Function Compact_MDB() As Boolean


    Function CheckDbHaveDataAndFix() As Boolean

End Interface
