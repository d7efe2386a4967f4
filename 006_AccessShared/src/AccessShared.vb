' Wraps one Jet database file behind the IDbInterFace contract. It chooses the file from a mode
' and two folder/name pairs, runs SQL through a single OleDb connection, and rebuilds table
' columns and indexes through ADOX. Most data and schema methods open the connection only if it is
' closed, and close it again only if they opened it, so a caller can hold Open across many calls
' and reuse one connection. Schema sync loads the live columns and indexes of one table at a time
' into two in-memory tables and compares them with structure and index tables read from an XML
' file or built from another database. Bulk loading goes either row by row through DAO or through
' a temporary text file imported with one INSERT ... SELECT, and compaction makes a backup before
' it replaces the file.
Imports System.Data.OleDb
Imports System.IO
Imports MicrocodeShared
Imports System.Text
Imports IAccSqliteInterFace
Imports System.Threading

Public Class AccessShared


    Implements IDbInterFace
#Region "变量申明"
    ''' <summary>
    ''' Progress callback. When it is not Nothing, the bulk, sync and batch methods invoke it with a
    ''' status text after each row or statement.
    ''' </summary>
    Public _setVposShowXx As d_ShowPosXx
    ''' <summary>
    ''' After FillTableColumnsList runs, this holds the columns of only the table it was last given,
    ''' because every fill clears the old rows first.
    ''' </summary>
    Private _TableColumnsList As DataTable = Nothing '在内存中记忆表结构并放在DataTable中,提高同步数据库的速度
    Private _TableIndexsList As DataTable = Nothing '在内存中记忆表结构并放在DataTable中,提高同步数据库的速度
    ''' <summary>
    ''' Folder of the current database. SetMode and the Path property both write it, and
    ''' DatabaseFullPath joins it with DbName.
    ''' </summary>
    Private _Path As String = ""
    ''' <summary>
    ''' Passed to Thread.Sleep as milliseconds between rows in CheckAndRunMore, so a batch of 1000
    ''' rows waits about 5 seconds in total.
    ''' </summary>
    Private _nSeelp As Int32 = 5 '线程挂起千分之几
    Public oTime As New List(Of String)
#End Region
    Public Property setVposShowXx As d_ShowPosXx Implements IDbInterFace.setVposShowXx
        Get
            Return _setVposShowXx
        End Get
        Set(value As d_ShowPosXx)
            _setVposShowXx = value
        End Set
    End Property
    ''' <summary>
    ''' Path of the XML file that holds the Structure and Indexs tables. SyncMdbXs and
    ''' SyncMdbXsShared test its backing field _Stru_Index_File and return early when the file is
    ''' missing.
    ''' </summary>
    Public Property Stru_Index_File As String Implements IDbInterFace.Stru_Index_File
    ''' <summary>
    ''' The data pair and the Xs pair of folder and file name are set by MakeOtherPath. SetMode
    ''' copies one of the pairs into _Path and DbName.
    ''' </summary>
    Private _DataPath As String
    Private _DataName As String
    Private _XsPath As String
    Private _XsName As String
    ''' <summary>
    ''' Backing store of _mode. Value 0 selects the data pair.
    ''' </summary>
    Private o_Mode As E_SetMode = 0
    Private ssLogFile As String = ""
    Public Property _mode As E_SetMode Implements IDbInterFace._mode
        Get
            Return o_Mode
        End Get
        Set(value As E_SetMode)
            o_Mode = value
        End Set
    End Property
    ''' <summary>
    ''' Chooses which file later calls use by copying one folder/name pair into _Path and into
    ''' _DbName, the backing field of DbName. MakeOtherPath has to run first, or the pair copied is
    ''' empty. An already open connection keeps its old file, because ConnectionString is read only
    ''' when Open builds a new connection.
    ''' </summary>
    Public Sub SetMode(ByVal oMode As E_SetMode) Implements IDbInterFace.SetMode
        _mode = oMode
        '数据库文件名1或0：Data.Mdb；2：XsShared.Mdb，整理与实际库同
        Select Case oMode
            ' Mode 0 and any unlisted value use the data pair as it was stored.
            Case 0
                _Path = _DataPath
                _DbName = _DataName
            Case 1
                _Path = _XsPath
                _DbName = Replace(_XsName, "-", "")
            Case 2
                ' Mode 2 names a fixed shared file in the Xs folder. When isLite is set it falls
                ' back to the data pair instead.
                If isLite Then
                    _Path = _DataPath
                    _DbName = _DataName
                Else
                    _Path = _XsPath
                    _DbName = "XsShared.Mdb"
                End If
            Case Else
                _Path = _DataPath
                _DbName = _DataName
        End Select
    End Sub

    ''' <summary>
    ''' Stores both folder/name pairs and creates either folder when it is non-empty and missing. An
    ''' empty folder argument is stored as it is. Hyphens are removed from both names, so
    ''' 'Data-1.mdb' is stored as 'Data1.mdb'. It does not change _Path or DbName; SetMode does
    ''' that.
    ''' </summary>
    Public Sub MakeOtherPath(ByVal sDataPath As String, ByVal sDataName As String, ByVal sXsPath As String, ByVal sXsName As String) Implements IDbInterFace.MakeOtherPath
        If sDataPath <> "" AndAlso My.Computer.FileSystem.DirectoryExists(sDataPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sDataPath)
        End If
        If sXsPath <> "" AndAlso My.Computer.FileSystem.DirectoryExists(sXsPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sXsPath)
        End If
        _DataPath = sDataPath
        _DataName = Replace(sDataName, "-", "")
        _XsPath = sXsPath
        _XsName = Replace(sXsName, "-", "")

    End Sub
#Region "操作是否打开数据库属性"
    ''' <summary>
    ''' Returns False both when no connection object exists and when one exists in any state other
    ''' than Open.
    ''' </summary>
    Public ReadOnly Property isOpened As Boolean Implements IDbInterFace.isOpened
        Get
            If _connection Is Nothing Then
                Return False
            End If
            If _connection.State = ConnectionState.Open Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same test for the ADODB connection used by the ADOX schema methods. OpenAdox clears that
    ''' object when it fails to open, so a failed open reads as False here.
    ''' </summary>
    Public ReadOnly Property isOpenedAdox As Boolean Implements IDbInterFace.isOpenedAdox
        Get
            If _AdoConnection Is Nothing Then
                Return False
            End If
            If _AdoConnection.State = ADODB.ObjectStateEnum.adStateOpen Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
#End Region
#Region "检查数据库是否存在及是否能用"
    ''' <summary>
    ''' Returns True when the file exists and at least one table holds a row, after compacting it
    ''' through Compact_Big. Returns False when the file is missing or every table is empty, and in
    ''' Mode_Share it also deletes such an empty file. Any exception while counting is treated as a
    ''' file that has data: the method compacts and returns True.
    ''' </summary>
    Public Function CheckDbHaveDataAndFix() As Boolean Implements IDbInterFace.CheckDbHaveDataAndFix
        If My.Computer.FileSystem.FileExists(DatabaseFullPath) = False Then

            Return False '不存在
        End If
        Dim tRight As DataTable = Nothing
        Dim sTabName As String = ""
        Dim sSql As String = "select count(*) from "
        Dim sNum As String = ""
        Dim dOpenBySmart As Boolean = False
        Try
            ' The connection is opened here so that GetTableNames and each RunOneOne below share
            ' it instead of opening once per table.
            dOpenBySmart = OpenSmart()
            tRight = GetTableNames()

            For Each dRow As DataRow In tRight.Rows
                ' Position 2 of the OLE DB Tables schema rowset is TABLE_NAME.
                sTabName = dRow(2)
                ' Mode 'N' makes RunOneOne return a numeric string, with '0' for a null result, so
                ' Val gives the row count. The first table with a count above zero ends the loop.
                sNum = RunOneOne(sSql & sTabName, "N")
                If Val(sNum) > 0 Then
                    ' The connection is closed before Compact_Big so the file is not held open
                    ' while it is copied and moved.
                    CloseSmart(dOpenBySmart)
                    Compact_Big()
                    Return True
                End If
            Next

            CloseSmart(dOpenBySmart)
            If My.Computer.FileSystem.FileExists(DatabaseFullPath) Then
                ' Only a file in shared mode is deleted when empty. Other modes keep the empty
                ' file on disk.
                If _mode = E_SetMode.Mode_Share Then
                    My.Computer.FileSystem.DeleteFile(DatabaseFullPath)
                End If
            End If
            Return False

        Catch ex As Exception
            CloseSmart(dOpenBySmart)
            Compact_Big()
            Return True
        Finally
            CloseSmart(dOpenBySmart)
        End Try

    End Function

#End Region

    Public Property _LogFile As String Implements IDbInterFace._LogFile
        Get
            Return ssLogFile
        End Get
        Set(value As String)
            ssLogFile = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without a type, so it returns Object holding the column cache DataTable.
    ''' TableIndexsList below does the same for the index cache.
    ''' </summary>
    Public ReadOnly Property TableColumnsList()
        Get
            Return _TableColumnsList
        End Get
    End Property

    Public ReadOnly Property TableIndexsList()
        Get
            Return _TableIndexsList
        End Get
    End Property

    Public Property Path As String Implements IDbInterFace.Path
        Get
            Return _Path
        End Get
        Set(value As String)
            _Path = value
        End Set
    End Property

    ''' <summary>
    ''' Auto-property. SetMode writes its backing field _DbName directly, and Compact_Big and
    ''' CopyFileToOther read that field for backup and temporary names.
    ''' </summary>
    Public Property DbName As String Implements IDbInterFace.DbName

    ''' <summary>
    ''' Joins the current folder and name with a backslash. For example Path 'Db' and DbName
    ''' 'Data.mdb' give 'Db\Data.mdb'.
    ''' </summary>
    Public ReadOnly Property DatabaseFullPath As String Implements IDbInterFace.DatabaseFullPath
        Get
            Return Path & "\" & DbName
        End Get
    End Property

    ''' <summary>
    ''' Built from the current Path and DbName each time it is read. The OleDb connection, the ADODB
    ''' connection and CreateDB's ADOX catalog all use this string.
    ''' </summary>
    Public ReadOnly Property ConnectionString()
        Get
            Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DatabaseFullPath
        End Get
    End Property
    ''' <summary>
    ''' Lets a caller read or inject the connection. Open reuses an injected object instead of
    ''' building one from ConnectionString.
    ''' </summary>
    Public Property Connection() As OleDbConnection
        Get
            Return _connection
        End Get
        Set(value As OleDbConnection)
            _connection = value
        End Set
    End Property
    Public Property AdoConnection() As ADODB.Connection
        Get
            Return _AdoConnection
        End Get
        Set(value As ADODB.Connection)
            _AdoConnection = value
        End Set
    End Property

#Region "采用同一个连接进行数据操作时,先检查是否连接已打开,操作完成后再关闭连接"
    ''' <summary>
    ''' Returns True only if this call opened the ADODB connection. The matching CloseAdoxSmart then
    ''' closes it only in that case and leaves a connection the caller opened still open.
    ''' </summary>
    Private Function OpenAdoxSmart() As Boolean
        If Me.isOpenedAdox = False Then
            Me.OpenAdox()
            Return True
        End If
        Return False
    End Function
    Private Sub CloseAdoxSmart(ByVal dCanClose As Boolean)
        If dCanClose = True Then
            Me.CloseAdox()
        End If
    End Sub

    ''' <summary>
    ''' Same ownership rule for the OleDb connection. True means this call opened it, and the caller
    ''' passes the flag to CloseSmart in Finally. Open throws when it fails, so no flag comes back
    ''' in that case.
    ''' </summary>
    Private Function OpenSmart() As Boolean
        If Me.isOpened = False Then
            Me.Open()
            Return True
        End If
        Return False
    End Function

    Private Sub CloseSmart(ByVal dCanClose As Boolean)
        If dCanClose = True Then
            Me.Close()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Builds the two empty schema cache tables so that the Fill methods and MakeIndexName work on
    ''' a fresh instance.
    ''' </summary>
    Public Sub New()

        CreateTableColumnslist()
        CreateTableIndexsList()

    End Sub
#Region "OleDb对象"

    Private _connection As OleDbConnection = Nothing
    Public Sub Open() Implements IDbInterFace.Open
        ' A connection object is built only when none exists. Close disposes and clears it, so the
        ' next Open picks up a changed Path or DbName.
        If _connection Is Nothing Then _connection = New OleDbConnection(ConnectionString)
        Try
            If _connection.State <> ConnectionState.Open Then
                _connection.Open()
            End If
        Catch ex As Exception
            ' On failure the half-built connection is disposed and cleared before the error is
            ' logged and rethrown as ApplicationException, so a later Open starts from a new
            ' object.
            Me.Close()
            WriteFile("打开数据库失败!!->" + ConnectionString + vbCrLf + ex.Message, "APP")
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns at once when no connection exists. Otherwise it closes, disposes and clears the
    ''' connection, so the next Open builds a new one.
    ''' </summary>
    Public Sub Close() Implements IDbInterFace.Close
        Try

            If _connection Is Nothing Then
                Exit Sub
            End If
            If _connection.State <> ConnectionState.Closed Then
                _connection.Close()
            End If
            _connection.Dispose()
            _connection = Nothing
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)

        End Try

    End Sub
#End Region

#Region "ADOX方式打开数据库"
    Private _AdoConnection As ADODB.Connection = Nothing
    ''' <summary>
    ''' Reuses an existing ADODB connection object and opens it. A failure is logged and the object
    ''' cleared, but no exception reaches the caller, so callers see the failure only as
    ''' isOpenedAdox being False.
    ''' </summary>
    Public Sub OpenAdox() Implements IDbInterFace.OpenAdox
        If _AdoConnection Is Nothing Then
            _AdoConnection = New ADODB.Connection
        End If
        Try
            _AdoConnection.Open(ConnectionString)
        Catch ex As Exception
            Me.CloseAdox()
            WriteFile("以Adox方式打开数据库失败!!->" & ex.Message, "APP")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the reference after closing. Errors are logged, not thrown.
    ''' </summary>
    Public Sub CloseAdox() Implements IDbInterFace.CloseAdox
        Try
            If _AdoConnection Is Nothing Then
                Exit Sub
            End If
            If _AdoConnection.State <> ADODB.ObjectStateEnum.adStateClosed Then
                _AdoConnection.Close()
            End If
            _AdoConnection = Nothing
        Catch ex As Exception
            WriteFile(ex.Message, "APP")
        End Try
    End Sub
#End Region

#Region "检查数据库是否存在及有表存在"
    Public Function CheckDbisExists() As Boolean Implements IDbInterFace.CheckDbisExists
        Return File.Exists(Me.DatabaseFullPath)
    End Function
    ''' <summary>
    ''' Counts only rows of type TABLE from GetTableNames, so system tables and views do not make
    ''' this True.
    ''' </summary>
    Public Function CheckDbhaveTable() As Boolean Implements IDbInterFace.CheckDbhaveTable
        Dim dTab As DataTable = Me.GetTableNames
        Dim iNum As Integer = dTab.Rows.Count
        dTab.Dispose()
        If iNum > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region
    ''' <summary>
    ''' Returns True without touching a file that already exists. Otherwise it creates the folder if
    ''' needed and a new empty Jet file through ADOX. Only COM errors map to False; other exceptions
    ''' propagate to the caller.
    ''' </summary>
    Public Function CreateDB() As Boolean Implements IDbInterFace.CreateDB
        If File.Exists(Me.DatabaseFullPath) Then Return True
        Dim catalog As New ADOX.Catalog
        Try
            If Not Directory.Exists(_Path) Then
                Directory.CreateDirectory(_Path)
            End If
            catalog.Create(ConnectionString)
            Return True
        Catch e As System.Runtime.InteropServices.COMException
            Return False
        Finally
            catalog = Nothing
        End Try
    End Function

#Region "复制表结构"
    ''' <summary>
    ''' Maps a type name from a structure table to an ADOX type. INT and NUMERIC become adNumeric,
    ''' and every other name, including the DATETIME that GetAccessDataType produces, becomes a
    ''' Unicode text column.
    ''' </summary>
    Private Function GetAdoxDataType(ByVal sType As String) As ADOX.DataTypeEnum
        Select Case UCase(sType)
            Case ("VARCHAR"), ("CHAR"), ("NVARCHAR")
                Return ADOX.DataTypeEnum.adVarWChar
            Case ("NUMERIC"), ("INT")
                Return ADOX.DataTypeEnum.adNumeric
            Case Else
                Return ADOX.DataTypeEnum.adVarWChar
        End Select
    End Function
    ''' <summary>
    ''' The DATA_TYPE code of the OLE DB Columns rowset as a type name that GetAdoxDataType reads back:
    ''' whole numbers INT, other numbers NUMERIC, dates DATETIME, anything else NVARCHAR.
    ''' </summary>
    Private Function GetAccessDataType(ByVal nDataType As Integer) As String
        ' For example, a DATA_TYPE of 131 is in the second list and returns 'NUMERIC', which
        ' GetAdoxDataType turns into adNumeric when the column is recreated.
        Select Case nDataType
            Case 2, 3, 16, 17, 18, 19, 20, 21
                Return "INT"
            Case 4, 5, 6, 14, 131, 139
                Return "NUMERIC"
            Case 7, 133, 134, 135
                Return "DATETIME"
            Case Else
                Return "NVARCHAR"
        End Select
    End Function

    ''' <summary>
    ''' Makes one table match the rows for it in a structure table. An existing table gets columns
    ''' added and dropped; a missing table is created with all its columns. The structure table
    ''' needs table_name, field_name and field_type columns, as built by CreateStruTableLikeSql,
    ''' MakeStruTableLikeSql or FillTableColumnsList.
    ''' </summary>
    Public Sub SyncTable(ByVal sStructureTable As DataTable, ByVal sTableName As String) Implements IDbInterFace.SyncTable
        Dim sTableset As String = ""
        Dim sType As String = Mid(sTableName, 1, 2)
        ' Every literal 'F*' is removed from the name. The result is the name used both for the
        ' existence check and for creating or changing the table.
        sTableset = Replace(sTableName, "F*", "")
        If CheckTableExist(sTableset) = True Then
            CheckTableAndModify(sStructureTable, sTableset)
        Else
            CreateTableFromDataTable(sStructureTable, sTableset)
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the column cache for the live table. Then, through ADOX, it appends columns
    ''' present only in the structure table and deletes columns present only in the live table.
    ''' Names are compared with DataTable.Select, which is case-insensitive by default, so a change
    ''' in letter case alone is not a difference. Errors are logged and the remaining changes
    ''' skipped.
    ''' </summary>
    Private Sub CheckTableAndModify(ByVal sStructureTable As DataTable, ByVal sTableName As String)
        FillTableColumnsList(sTableName)
        Dim objADOXCat As New ADOX.Catalog
        Dim dFindColumns() As DataRow = Nothing
        Dim dFindTableColumn() As DataRow = Nothing
        Dim TB As ADOX.Table = Nothing
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenAdoxSmart()
            objADOXCat.ActiveConnection = Me._AdoConnection
            TB = Me.GetAccessTable(objADOXCat.Tables, sTableName)
            dFindTableColumn = sStructureTable.Select("table_name='" & sTableName & "'")
            For Each dRow As DataRow In dFindTableColumn
                dFindColumns = _TableColumnsList.Select("table_name='" & sTableName & "'" & " and field_name='" & dRow("field_name") & "'")
                If dFindColumns.Length <= 0 Then '新增
                    AddNewColumns(TB, dRow)
                End If
            Next
            ' After FillTableColumnsList the cache holds only this table's columns, so every row
            ' here belongs to sTableName.
            For Each dRow As DataRow In _TableColumnsList.Rows
                dFindColumns = sStructureTable.Select("table_name='" & sTableName & "' and field_name='" & dRow("field_name") & "'")
                If dFindColumns.Length <= 0 Then '减少
                    ' The deletion acts on the ADOX table, not on the cache rows being iterated,
                    ' so the loop still visits every cached column.
                    TB.Columns.Delete(dRow("field_name"))
                End If
            Next

        Catch ex As Exception
            WriteFile(ex.Message, "APP")
        Finally
            Me.CloseAdoxSmart(dOpenBySmart)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a nullable column from a structure row and appends it to the ADOX table. Numeric
    ''' columns get precision 14 and scale 4, which leaves ten digits before the point:
    ''' 1234567890.1234 fits exactly.
    ''' </summary>
    Private Sub AddNewColumns(ByVal dAddTab As ADOX.Table, ByVal dRow As DataRow)
        Dim dAdoxType As ADOX.DataTypeEnum = Nothing
        Dim dColumn As ADOX.Column = Nothing
        dAdoxType = GetAdoxDataType(dRow("field_type"))
        dColumn = New ADOX.Column
        With dColumn
            .Type = dAdoxType
            .Name = dRow("field_name")
            .Attributes = ADOX.ColumnAttributesEnum.adColNullable
            If dAdoxType = ADOX.DataTypeEnum.adNumeric Then
                .Precision = 14
                .NumericScale = 4
            End If
        End With
        dAddTab.Columns.Append(dColumn, ADOX.DataTypeEnum.adVarWChar, 0)
    End Sub

    ''' <summary>
    ''' Returns without doing anything when the structure table has no rows for this name. Columns
    ''' are appended to a detached ADOX table first, and the table is appended to the catalog last,
    ''' so it is created in one step with all its columns.
    ''' </summary>
    Private Sub CreateTableFromDataTable(ByVal sStructureTable As DataTable, ByVal sTableName As String)
        Dim dRows() As DataRow = sStructureTable.Select("table_name='" & sTableName & "'")
        If dRows.Length <= 0 Then Exit Sub
        Dim objADOXCat As New ADOX.Catalog
        Dim TB As New ADOX.Table
        Dim dAdoxType As ADOX.DataTypeEnum = Nothing
        Dim dColumn As ADOX.Column = Nothing
        TB.Name = sTableName
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenAdoxSmart()
            '创建表结构
            For Each dRow As DataRow In dRows
                AddNewColumns(TB, dRow)
            Next
            ' The catalog is bound to the open ADODB connection just before Tables.Append, which
            ' creates the table in that database.
            objADOXCat.ActiveConnection = Me._AdoConnection
            objADOXCat.Tables.Append(TB)
        Catch ex As Exception
            WriteFile(ex.Message, "APP")
        Finally
            Me.CloseAdoxSmart(dOpenBySmart)
            If objADOXCat Is Nothing = False Then objADOXCat = Nothing
            If TB Is Nothing = False Then TB = Nothing
        End Try
    End Sub

#End Region
#Region "获取表和索引集合"
    ''' <summary>
    ''' Case-insensitive linear search of the catalog's tables. Returns Nothing when no table
    ''' matches.
    ''' </summary>
    Private Function GetAccessTable(ByVal dTables As ADOX.Tables, ByVal sTableName As String) As ADOX.Table
        For Each dtable As ADOX.Table In dTables
            If UCase(dtable.Name) = UCase(sTableName) Then Return dtable
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Same case-insensitive search over one table's indexes.
    ''' </summary>
    Private Function GetAccessIndex(ByVal dTable As ADOX.Table, ByVal sIndexName As String) As ADOX.Index
        For Each dIndex As ADOX.Index In dTable.Indexes
            If UCase(dIndex.Name) = UCase(sIndexName) Then Return dIndex
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Deletes the first index whose name matches without regard to case, passing the caller's
    ''' spelling to Delete.
    ''' </summary>
    Private Sub DeleteIndex(ByVal dTable As ADOX.Table, ByVal sIndexName As String)
        For Each dIndex As ADOX.Index In dTable.Indexes
            If UCase(dIndex.Name) = UCase(sIndexName) Then
                dTable.Indexes.Delete(sIndexName)
                Exit Sub
            End If
        Next
    End Sub
#End Region

#Region "创建表和MDb"
    ''' <summary>
    ''' Returns the distinct index names in the index cache, in the order first seen. The cache has
    ''' one row per index column, so an index on three columns appears three times there and once
    ''' here.
    ''' </summary>
    Public Function MakeIndexName() As DataTable
        Dim dAfter As New DataTable
        dAfter.Columns.Add("index_name", GetType(String))
        Dim dFind() As DataRow = Nothing
        For Each dRow As DataRow In _TableIndexsList.Rows
            dFind = dAfter.Select("index_name='" & dRow("index_name") & "'")
            If dFind.Length <= 0 Then '二次不复制
                Dim dNewRow As DataRow = dAfter.NewRow()
                dNewRow("index_name") = dRow("index_name")
                dAfter.Rows.Add(dNewRow)
            End If
        Next
        dAfter.AcceptChanges()
        Return dAfter
    End Function

    ''' <summary>
    ''' Empty index table with the columns SyncIndex reads. Fields holds a comma-separated column
    ''' list and the flag columns hold 'Y' or 'N'.
    ''' </summary>
    Public Function CreateIndexTableLikeSql() As DataTable
        Dim dTab As New DataTable
        dTab.TableName = "T_Indexs"
        dTab.Columns.Add("Table_name", GetType(String))
        dTab.Columns.Add("Index_name", GetType(String))
        dTab.Columns.Add("clustered", GetType(String))
        dTab.Columns.Add("unique", GetType(String))
        dTab.Columns.Add("primary", GetType(String))
        dTab.Columns.Add("fields", GetType(String))
        Return dTab
    End Function

    ''' <summary>
    ''' Empty structure table with the three columns that SyncTable and CheckTableAndModify read.
    ''' </summary>
    Public Function CreateStruTableLikeSql() As DataTable
        Dim dData As New DataTable
        dData.Columns.Add("table_name", GetType(String))
        dData.Columns.Add("field_name", GetType(String))
        dData.Columns.Add("field_Type", GetType(String))
        dData.TableName = "T_Structure"
        Return dData
    End Function

    ''' <summary>
    ''' Turns the per-column rows of the index cache for one table into one row per index, appended
    ''' to dTab. unique and primary become 'Y' when the cached flag reads TRUE, and the field names
    ''' are joined with commas in cache order. For example, an index IX on columns A and B yields
    ''' Fields 'A,B'. clustered is always written as 'N'.
    ''' </summary>
    Public Sub MakeIndexLikeSql(ByVal sTableName As String, ByRef dTab As DataTable)
        FillTableIndexsList(sTableName)
        Dim tName As DataTable = MakeIndexName()
        Dim dFind() As DataRow = Nothing
        Dim sIsPrimary As String = "N"
        Dim sIsOnly As String = "N"
        Dim sFiles As String = ""
        Dim IsHave As Boolean = False
        For Each dRow As DataRow In tName.Rows
            dFind = _TableIndexsList.Select("table_name='" & sTableName & "'" & " and index_name='" & dRow("index_name") & "'")
            sIsPrimary = "N" : sIsOnly = "N"
            sFiles = ""
            IsHave = False
            For Each ordRow As DataRow In dFind
                ' The flags are reassigned on every row of the index, so the values from the last
                ' row read are the ones written.
                sIsPrimary = IIf(UCase(ordRow("ispk")) = "TRUE", "Y", "N")
                sIsOnly = IIf(UCase(ordRow("isonly")) = "TRUE", "Y", "N")
                sFiles = sFiles + ordRow("field_name") & ","
                IsHave = True
            Next

            If IsHave = True Then
                Dim nrows As DataRow = dTab.NewRow
                nrows("Table_name") = sTableName
                nrows("Index_name") = dRow("index_name")
                nrows("clustered") = "N"
                nrows("unique") = sIsOnly
                nrows("primary") = sIsPrimary
                ' Drops the trailing comma. IsHave is True here, so at least one field name was
                ' added and the string is not empty.
                If sFiles.Length <> 0 Then sFiles = Mid(sFiles, 1, sFiles.Length - 1)
                nrows("Fields") = sFiles
                dTab.Rows.Add(nrows)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Creates a second database at the given folder and name if it is missing, then copies each
    ''' user table's columns and indexes into it through that instance's SyncTable and SyncIndex.
    ''' This instance's column cache and a fresh index table are rebuilt per table and passed on, so
    ''' the target sees one table's rows at a time. No data rows are copied.
    ''' </summary>
    Public Sub Copy_StruIndex_to(ByVal sPath As String, ByVal sDbName As String)
        Dim sOther As New AccessShared
        sOther.Path = sPath
        sOther.DbName = sDbName
        sOther.CreateDB()
        Dim dTabName As DataTable = GetTableNames()
        Dim dIndexTable As DataTable = CreateIndexTableLikeSql()
        Dim sTname As String = ""
        For Each dTrow As DataRow In dTabName.Rows
            sTname = dTrow("table_name")
            FillTableColumnsList(sTname)
            sOther.SyncTable(_TableColumnsList, sTname)
            ' The index table is cleared for each table because MakeIndexLikeSql only appends
            ' rows.
            dIndexTable.Rows.Clear()
            MakeIndexLikeSql(sTname, dIndexTable)
            sOther.SyncIndex(dIndexTable, sTname)
        Next
        sOther = Nothing
    End Sub

#End Region

#Region "复制索引"
    ''' <summary>
    ''' Makes the live indexes of one existing table match its rows in dIndexTable. Matching indexes
    ''' are kept, differing ones are dropped and re-added, missing ones are added, and live indexes
    ''' whose names are absent from dIndexTable are deleted. A table missing from the database, or
    ''' with no rows in dIndexTable, is left untouched, so an empty index list never removes
    ''' existing indexes.
    ''' </summary>
    Public Sub SyncIndex(ByVal dIndexTable As DataTable, ByVal sTableName As String) Implements IDbInterFace.SyncIndex
        If CheckTableExist(sTableName) = False Then Exit Sub
        Dim dFindIndexes() As DataRow = dIndexTable.Select("table_name='" & sTableName & "'")
        If dFindIndexes.Length <= 0 Then Exit Sub '此表无索引则不复制
        Dim objADOXCat As New ADOX.Catalog
        Dim TB As ADOX.Table = Nothing
        Dim dAdoxType As ADOX.DataTypeEnum = Nothing
        Dim sIndexName As String = ""
        Dim sFields As String = ""
        Dim sPrimary As String = ""
        Dim sOnlyFiled As String = ""
        Dim sDoWhate As String = ""
        Dim tIndexName As DataTable = Nothing
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenAdoxSmart()
            objADOXCat.ActiveConnection = Me._AdoConnection
            TB = Me.GetAccessTable(objADOXCat.Tables, sTableName)
            ' The index cache is filled before the loop, so CheckIndexAndModify compares against
            ' the live definitions and tIndexName lists the names that existed before any change.
            FillTableIndexsList(sTableName)
            tIndexName = MakeIndexName()
            If TB Is Nothing Then Exit Sub
            For Each dFoundRow As DataRow In dFindIndexes
                sIndexName = dFoundRow("index_name")
                sFields = dFoundRow("fields")
                sPrimary = dFoundRow("primary")
                sOnlyFiled = dFoundRow("unique")
                ' CheckIndexHave runs its own schema query on the OleDb connection, separate from
                ' the ADOX catalog used for the changes.
                If CheckIndexHave(sTableName, sIndexName) = True Then
                    sDoWhate = CheckIndexAndModify(sTableName, sIndexName, sFields, sPrimary, sOnlyFiled)
                    ' 'DELETE' drops the old definition first. Both 'DELETE' and 'NOHAVE' then
                    ' reach AddIndex, while 'OK' leaves the index as it is.
                    If sDoWhate = "DELETE" Then
                        TB.Indexes.Delete(sIndexName)
                    End If
                    If sDoWhate <> "OK" Then
                        AddIndex(TB, sIndexName, sFields, sPrimary, sOnlyFiled)
                    End If
                Else
                    AddIndex(TB, sIndexName, sFields, sPrimary, sOnlyFiled)
                End If

            Next

            ' tIndexName was captured before the loop. An index just re-added under a wanted name
            ' is kept, because IfCanDeleteIndex finds that name in dFindIndexes.
            For Each dRowR As DataRow In tIndexName.Rows
                If IfCanDeleteIndex(dRowR("index_name"), dFindIndexes) = True Then
                    TB.Indexes.Delete(dRowR("index_name"))
                End If
            Next
        Catch ex As Exception
            ' Closes early on error. The call in Finally repeats it with the same flag and then
            ' finds no connection to close.
            CloseAdoxSmart(dOpenBySmart)
            WriteFile(ex.Message, "APP")
        Finally
            Me.CloseAdoxSmart(dOpenBySmart)
            If objADOXCat Is Nothing = False Then objADOXCat = Nothing
            If TB Is Nothing = False Then TB = Nothing
            If tIndexName Is Nothing = False Then tIndexName.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the name is absent from the wanted rows, compared case-insensitively.
    ''' </summary>
    Private Function IfCanDeleteIndex(ByVal sIndex_name As String, ByVal dRows() As DataRow) As Boolean
        For Each dRow As DataRow In dRows
            If UCase(dRow("index_name")) = UCase(sIndex_name) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Compares one live index, read from the index cache, with a wanted definition. It returns
    ''' 'NOHAVE' when the cache has no rows for the name, 'DELETE' when the column count, the
    ''' primary flag, the unique flag or any column in order differs, and 'OK' otherwise. For
    ''' example, wanted 'A,B' against cached rows A then B with matching flags gives 'OK', while
    ''' cached rows B then A give 'DELETE'.
    ''' </summary>
    Private Function CheckIndexAndModify(ByVal sTableName As String, ByVal sIndexName As String, ByVal sFields As String, ByVal sIfPrimary As String, ByVal sIfUnique As String) As String
        Dim dFindIndexColumn() As DataRow = Nothing
        ' The filter is on index name only; the cache was filled for this one table, so that is
        ' enough to find its rows.
        dFindIndexColumn = _TableIndexsList.Select("index_name='" & sIndexName & "'")
        If dFindIndexColumn.Length <= 0 Then Return "NOHAVE"
        Dim sZds() As String = sFields.Split(",")
        ' Split on ',' gives one entry per wanted column, so 'A,B' against three cached rows
        ' returns 'DELETE' before any flag is checked.
        If sZds.Length <> dFindIndexColumn.Length Then Return "DELETE" '字段数量不符
        ' The cached flags are the text of the schema rowset's booleans, such as 'True', and are
        ' compared upper-cased against TRUE or FALSE.
        Dim sPrimary As String = IIf(sIfPrimary = "Y", "TRUE", "FALSE")
        Dim sIsunique As String = IIf(sIfUnique = "Y", "TRUE", "FALSE")
        Dim iNum As Short = 0
        For Each dRow As DataRow In dFindIndexColumn
            If UCase(dRow("isPk")) <> sPrimary Then '主键属性不符
                Return "DELETE"
            End If
            If UCase(dRow("isOnly")) <> sIsunique Then '唯一属性不符
                Return "DELETE"
            End If
            If UCase(dRow("field_name")) <> UCase(sZds(iNum)).Trim Then '字段不符
                Return "DELETE"
            End If
            iNum = iNum + 1
        Next
        Return "OK"
    End Function
    ''' <summary>
    ''' Builds an ADOX index from the comma-separated fields and appends it to the table. Each name
    ''' is trimmed, so 'A, B' adds A and B. A failure such as a missing column throws into
    ''' SyncIndex's Catch.
    ''' </summary>
    Private Sub AddIndex(ByRef dTable As ADOX.Table, ByVal sIndexName As String, ByVal sFields As String, ByVal sIfPrimary As String, ByVal sIfUnique As String)
        Dim dIndex As New ADOX.Index
        dIndex.Name = sIndexName
        dIndex.PrimaryKey = IIf(UCase(sIfPrimary) = "Y", True, False)
        dIndex.Unique = IIf(UCase(sIfUnique) = "Y", True, False)
        Dim sZds() As String = sFields.Split(",")
        For Each sZdm As String In sZds
            dIndex.Columns.Append(sZdm.Trim, ADOX.DataTypeEnum.adVarWChar, 0)
        Next
        dTable.Indexes.Append(dIndex)
        dIndex = Nothing
    End Sub
    ''' <summary>
    ''' Runs one fixed CREATE INDEX statement on the current connection. Errors are logged and not
    ''' rethrown.
    ''' </summary>
    Public Sub CreateIndex()
        Dim oleComm As New OleDbCommand
        Dim sSql As String = "create index Tt on zsp0 (id)"
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            oleComm = New OleDbCommand(sSql, _connection)
            oleComm.ExecuteNonQuery()
            oleComm.Dispose()
        Catch ex As Exception
            WriteFile("CreateIndex" & vbCrLf & ex.Message, "APP")
        Finally
            Me.CloseSmart(dOpenBySmart)
        End Try
    End Sub
    ''' <summary>
    ''' Queries the Indexes schema rowset with the index name as the third restriction and the table
    ''' name as the fifth. Any row returned means the index exists. An error leaves tRight Nothing,
    ''' and the method returns False.
    ''' </summary>
    Public Function CheckIndexHave(ByVal sTableName As String, ByVal sIndexName As String) As Boolean
        Dim tRight As DataTable = Nothing
        Dim restriction(3) As String
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            tRight = _connection.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, New Object() {Nothing, Nothing, sIndexName, Nothing, sTableName})
        Catch ex As Exception
            WriteFile("CheckIndexHave" & vbCrLf & ex.Message, "APP")
        Finally
            Me.CloseSmart(dOpenBySmart)
        End Try
        If tRight Is Nothing Then Return False
        If tRight.Rows.Count <= 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Same query without the index-name restriction: one row per column of every index on the
    ''' table. Returns Nothing when the query fails.
    ''' </summary>
    Public Function GetTablesIndex(ByVal sTableName As String) As DataTable
        Dim dTables As DataTable = Nothing
        Dim restriction(3) As String
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            dTables = _connection.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, New Object() {Nothing, Nothing, Nothing, Nothing, sTableName})
        Catch ex As Exception
            WriteFile("GetTablesIndex" & vbCrLf & ex.Message, "APP")
        Finally
            Me.CloseSmart(dOpenBySmart)
        End Try
        Return dTables
    End Function
#End Region
    ''' <summary>
    ''' Columns schema rowset restricted by table name in the third position, giving one row per
    ''' column. Returns Nothing on error.
    ''' </summary>
    Public Function GetTableColumns(ByVal tablename As String) As DataTable
        Dim dTables As DataTable = Nothing
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            dTables = _connection.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, tablename})
            Return dTables
        Catch ex As Exception
            WriteFile("GetTableColumns" & vbCrLf & ex.Message, "APP")
            Return Nothing
        Finally
            Me.CloseSmart(dOpenBySmart)
        End Try

    End Function
#Region "检查表是否存在"

    ''' <summary>
    ''' Returns True only when the Tables rowset has a row for this name with type TABLE, so views
    ''' and system tables do not count. Errors give False.
    ''' </summary>
    Public Function CheckTableExist(ByVal sTableName As String) As Boolean Implements IDbInterFace.CheckTableExist
        Dim dTables As DataTable = Nothing
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            dTables = _connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, sTableName, "TABLE"})
            If dTables Is Nothing = True Then
                Return False
            End If
            If dTables.Rows.Count <= 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            WriteFile("CheckTableExist" & vbCrLf & ex.Message, "APP")
            Return False
        Finally
            Me.CloseSmart(dOpenBySmart)
        End Try
    End Function
    ''' <summary>
    ''' Returns all user tables, one row each. Returns Nothing when the query fails.
    ''' </summary>
    Public Function GetTableNames() As DataTable
        Dim dTables As DataTable = Nothing
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            dTables = _connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        Catch ex As Exception
            WriteFile("GetTableColumns" & vbCrLf & ex.Message, "APP")
        Finally
            Me.CloseSmart(dOpenBySmart)
        End Try
        Return dTables
    End Function
    ''' <summary>
    ''' Table names joined with commas, for example 'A,B', through GetNameGroup.
    ''' </summary>
    Public Function getTables() As String Implements IDbInterFace.getTables
        Dim sTables As String = ""
        sTables = Me.GetNameGroup(GetTableNames, "Table_name")
        Return sTables
    End Function
#End Region

#Region "同步数据库表结构"

    ''' <summary>
    ''' Replaces the column cache with an empty table. Numws receives the numeric scale, and length
    ''' receives the character length or the numeric precision.
    ''' </summary>
    Private Sub CreateTableColumnslist()
        If _TableColumnsList Is Nothing = False Then _TableColumnsList.Dispose() : _TableColumnsList = Nothing
        _TableColumnsList = New DataTable
        _TableColumnsList.Columns.Add(New DataColumn("Table_Name", GetType(String)))
        _TableColumnsList.Columns.Add(New DataColumn("Field_Name", GetType(String)))
        _TableColumnsList.Columns.Add(New DataColumn("Field_Type", GetType(String)))
        _TableColumnsList.Columns.Add(New DataColumn("Numws", GetType(String)))
        _TableColumnsList.Columns.Add(New DataColumn("length", GetType(String)))
    End Sub
    ''' <summary>
    ''' Index cache with one row per column of each index. IsPK and IsOnly come from the schema
    ''' rowset's primary and unique flags, and index comes from the column's ordinal position.
    ''' </summary>
    Private Sub CreateTableIndexsList()
        If _TableIndexsList Is Nothing = False Then _TableIndexsList.Dispose() : _TableIndexsList = Nothing
        _TableIndexsList = New DataTable
        _TableIndexsList.Columns.Add(New DataColumn("Table_Name", GetType(String)))
        _TableIndexsList.Columns.Add(New DataColumn("Index_Name", GetType(String)))
        _TableIndexsList.Columns.Add(New DataColumn("Field_Name", GetType(String)))
        _TableIndexsList.Columns.Add(New DataColumn("IsPK", GetType(String)))
        _TableIndexsList.Columns.Add(New DataColumn("IsOnly", GetType(String)))
        _TableIndexsList.Columns.Add(New DataColumn("index", GetType(String)))
    End Sub
    ''' <summary>
    ''' Reloads the column cache with only sTableName's columns after clearing earlier rows, so the
    ''' cache describes the last table filled.
    ''' </summary>
    Public Sub FillTableColumnsList(ByVal sTableName As String)
        If _TableColumnsList Is Nothing Then
            CreateTableColumnslist()
        Else
            _TableColumnsList.Rows.Clear()
        End If
        Dim dFound() As DataRow = Nothing
        Dim dTab As DataTable = Me.GetTableColumns(sTableName)
        Dim dNewRow As DataRow = Nothing
        Dim sNumprecision As String = ""
        For Each dRow As DataRow In dTab.Rows
            dNewRow = _TableColumnsList.NewRow
            dNewRow("Table_Name") = dRow("Table_Name")
            dNewRow("Field_Name") = dRow("Column_Name")
            dNewRow("Field_Type") = GetAccessDataType(dRow("Data_Type"))
            ''''不管是否存在都填充入长度
            sNumprecision = IIf(IsDBNull(dRow("Character_MaxiMum_length")), dRow("Numeric_Precision"), dRow("Character_MaxiMum_length")).ToString
            dNewRow("length") = sNumprecision
            ' Scale defaults to 0 when the provider gives none, as it does for text columns.
            dNewRow("Numws") = IIf(IsDBNull(dRow("Numeric_scale")), 0, dRow("Numeric_scale"))
            _TableColumnsList.Rows.Add(dNewRow)
        Next
        dNewRow = Nothing
        dTab.Dispose()
    End Sub

#Region "生成MIndex表及索引数据表"
    '生成MIndex表及索引数据表
    Public Sub MakeStruTableLikeSql(ByVal sTableName As String, ByRef dTab As DataTable)
        ' Appends one structure row per live column to dTab without clearing it, so calling it
        ' once per table builds a structure table for the whole database.
        Dim dTableColumn As DataTable = Me.GetTableColumns(sTableName)
        Dim dNewRow As DataRow = Nothing
        Dim sNumprecision As String = ""
        For Each dRow As DataRow In dTableColumn.Rows
            dNewRow = dTab.NewRow
            dNewRow("Table_Name") = dRow("Table_Name")
            dNewRow("Field_Name") = dRow("Column_Name")
            dNewRow("Field_Type") = GetAccessDataType(dRow("Data_Type"))
            dTab.Rows.Add(dNewRow)
        Next
        dNewRow = Nothing
        dTableColumn.Dispose()
    End Sub
    ''' <summary>
    ''' 同步索引行
    ''' </summary>
    ''' <param name="sTableName"></param>
    ''' <remarks></remarks>

    Public Sub FillTableIndexsList(ByVal sTableName As String)
        ' Reloads the index cache for one table, one row per index column, in the order the schema
        ' rowset returns. CheckIndexAndModify compares column order against this order.
        If _TableIndexsList Is Nothing Then
            CreateTableIndexsList()
        Else
            _TableIndexsList.Rows.Clear()
        End If
        Dim dFound() As DataRow = Nothing
        Dim dTab As DataTable = Me.GetTablesIndex(sTableName)
        Dim dNewRow As DataRow = Nothing
        Dim sNumprecision As String = ""
        For Each dRow As DataRow In dTab.Rows
            dNewRow = _TableIndexsList.NewRow
            dNewRow("Table_Name") = dRow("Table_Name")
            dNewRow("Field_Name") = dRow("Column_Name")
            dNewRow("Index_Name") = dRow("Index_Name")
            ' Boolean flags are stored as strings, so True is kept as 'True' and compared
            ' upper-cased elsewhere.
            dNewRow("IsPk") = dRow("Primary_key")
            dNewRow("IsOnly") = dRow("Unique")
            dNewRow("index") = dRow("Ordinal_Position")
            _TableIndexsList.Rows.Add(dNewRow)
        Next
        dNewRow = Nothing
        dTab.Dispose()
    End Sub
#End Region

#End Region
#Region "获取dataTable"
    ''' <summary>
    ''' 批量导入access数据库
    ''' </summary>
    ''' <param name="dtOutData"></param>
    ''' <param name="dTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BulkExportToAccess(ByVal dtOutData As DataTable, ByVal dTableName As String, ByVal configPath As String) As Boolean
        ' Appends every row of dtOutData to the named table through a DAO recordset on the same
        ' file, matching columns by name. String columns go through getStringValue and other
        ' columns through GetS.CNT. On any error the method logs and returns False; rows already
        ' saved by Update are not undone here.
        Dim dbEngine As New DAO.DBEngine
        Dim dResult As Boolean = False
        Dim nNum As Integer = 0
        Dim nTotal As Integer = dtOutData.Rows.Count
        Dim opDatabase As DAO.Database = Nothing
        Dim rset As DAO.Recordset = Nothing
        Try
            opDatabase = dbEngine.OpenDatabase(DatabaseFullPath)
            rset = opDatabase.OpenRecordset(dTableName)
            ' fle holds the recordset's Field objects. dResult turns True after the first row, so
            ' later rows reuse them instead of looking each field up by name.
            Dim fle(dtOutData.Columns.Count - 1) As DAO.Field
            For iCount = 0 To dtOutData.Rows.Count - 1
                rset.AddNew()
                For jCount As Integer = 0 To dtOutData.Columns.Count - 1
                    If dResult = False Then
                        fle(jCount) = rset.Fields(dtOutData.Columns(jCount).ColumnName)
                    End If
                    If Me.getColType(dtOutData.Columns(jCount).DataType) = True Then
                        fle(jCount).Value = getStringValue(dtOutData.Rows(iCount)(jCount))
                    Else
                        fle(jCount).Value = MicrocodeStrIoClass.GetS.CNT(dtOutData.Rows(iCount)(jCount))
                    End If

                Next
                ' Saves the new row, with 1 as the regular update type and no forced write.
                rset.Update(1, False)
                dResult = True
                ' nNum counts the saved rows. The message after the first row reads 1/N.
                nNum += 1
                If setVposShowXx Is Nothing = False Then
                    setVposShowXx.Invoke("全部整理:" & dTableName & "(" + nNum.ToString + "/" + nTotal.ToString + ")")
                End If
            Next
            rset.Close() : rset = Nothing
            opDatabase.Close() : opDatabase = Nothing
            Return True
        Catch ex As Exception
            WriteFile("【MakeRunAllInsert】SynRunSqlMoRe cData" & vbCrLf & ex.Message, "APP")
            If ex.InnerException Is Nothing = False Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Return False
        Finally
            If rset Is Nothing = False Then rset.Close()
            If opDatabase Is Nothing = False Then opDatabase.Close()
            ' The engine COM object is released explicitly so the file is not still held after the
            ' method returns.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(dbEngine)
            dbEngine = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes the table to a temporary comma-separated file in a fixed folder, imports it with one
    ''' INSERT ... SELECT through the Jet text driver, and then deletes the file. A table that is
    ''' Nothing or has no rows returns False without importing.
    ''' </summary>
    Public Function BulkFromDatatable(ByVal dTab As DataTable,
                                      ByVal sTableName As String, ByVal configPath As String) As Boolean Implements IDbInterFace.BulkFromDatatable
        Dim dResult As Boolean = False
        ' Fixed import folder, created below if it is missing.
        Dim sPath As String = "D:\Imports"
        ' With unicode=Y in ParaSetup.ini (default "N") the file is written as UTF-16 and the import
        ' reads it with CharacterSet=Unicode; otherwise both use the ANSI code page.
        Dim sUnicodePrj As String = MicrocodeStrIoClass.GetS.RIni(configPath + "\ParaSetup.ini", "unicode", "unicode", "N")
        Dim sText As String = ""
        If My.Computer.FileSystem.DirectoryExists(sPath) = False Then
            My.Computer.FileSystem.CreateDirectory(sPath)
        End If
        ' When DataTable2CSV writes nothing, any partial file is removed and False is returned.
        dResult = DataTable2CSV(dTab, sPath, sTableName, If(UCase(sUnicodePrj) = "Y", System.Text.Encoding.Unicode, System.Text.Encoding.Default))
        If dResult = False Then
            If My.Computer.FileSystem.FileExists(sPath _
                                                 & "\" & sTableName & ".txt") Then
                My.Computer.FileSystem.DeleteFile(sPath _
                                                  & "\" & sTableName & ".txt")
            End If
            Return False
        End If

        ' HDR=YES makes the text driver take the first line as column names, which matches the
        ' header line DataTable2CSV writes.
        If UCase(sUnicodePrj) = "Y" Then
            sText = "insert into " & sTableName & " select * from [TEXT;HDR=YES;Database=" _
                                & sPath & ";CharacterSet=Unicode].[" & sTableName & ".txt]"
        Else
            sText = "insert into " & sTableName & " select * from [TEXT;HDR=YES;Database=" _
                                & sPath & ";].[" & sTableName & ".txt]"
        End If
        ' RunSqlIud rethrows SQL errors as ApplicationException, so the exception reaches the
        ' caller instead of a False result.
        dResult = RunSqlIud(sText)

        If My.Computer.FileSystem.FileExists(sPath _
                    & "\" & sTableName & ".txt") Then
            My.Computer.FileSystem.DeleteFile(sPath _
                  & "\" & sTableName & ".txt")
        End If
        If dResult = False Then Return False
        Return True

    End Function
    ''' <summary>
    ''' Writes a header line of column names and then one comma-separated line per row. String
    ''' columns are quoted and passed through getStringValue, which removes embedded double quotes
    ''' and line breaks so a value cannot split a field or a line; other columns go through GetS.CNT
    ''' unquoted. For example, a string value a"b is written as "ab".
    ''' </summary>
    Private Function DataTable2CSV(ByVal dTab As DataTable, ByVal sPath As String, ByVal sTname As String, ByVal oEncoding As System.Text.Encoding) As Boolean
        If dTab Is Nothing Then Return False
        If dTab.Rows.Count <= 0 Then Return False
        Dim nIfchar As Boolean()
        Dim separator As String = ","
        Dim writer As StreamWriter = Nothing
        ReDim nIfchar(dTab.Columns.Count)
        Dim rowsCount As Integer = dTab.Rows.Count
        Dim sFile As String = sPath & "\" & sTname & ".txt"
        Try
            Dim preFix As String = String.Empty
            Dim builder As New System.Text.StringBuilder()
            Dim i As Integer = 0
            For Each column As DataColumn In dTab.Columns
                ' Each column's string test is done once here and reused for every row.
                nIfchar(i) = getColType(column.DataType)
                builder.Append(preFix).Append(column.ColumnName)
                preFix = separator
                i += 1
            Next
            ' False for append means an existing file with the same name is overwritten.
            writer = New StreamWriter(sFile, False, oEncoding)
            writer.WriteLine(builder.ToString())
            Dim data As String = String.Empty
            Dim iRows As Integer = 0
            For Each row As DataRow In dTab.Rows
                preFix = String.Empty
                builder = New System.Text.StringBuilder()
                i = 0
                iRows += 1
                ' The progress text counts rows written against the total.
                If setVposShowXx Is Nothing = False Then
                    setVposShowXx.Invoke("全部整理:" & iRows.ToString & "/" & rowsCount.ToString)
                End If
                For Each column As DataColumn In dTab.Columns
                    If nIfchar(i) = True Then
                        data = Chr(34) & getStringValue(row(column.ColumnName)) & Chr(34)
                        builder.Append(preFix).Append(data)
                    Else
                        data = MicrocodeStrIoClass.GetS.CNT(row(column.ColumnName))
                        builder.Append(preFix).Append(data)
                    End If

                    preFix = separator
                    i += 1
                Next
                writer.WriteLine(builder.ToString())

            Next
            Return True
        Catch ex As Exception
            WriteFile("【DataTable2CSV】" & vbCrLf & ex.Message, "APP")
            Return False
        Finally
            If writer Is Nothing = False Then
                writer.Close()
                writer.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns True only for System.String columns. Every other type, including Char and DateTime,
    ''' is written unquoted.
    ''' </summary>
    Private Function getColType(ByVal otype As Type) As Boolean
        Dim item As String = UCase(otype.ToString)
        Dim sStrPram() As String = {UCase("SYSTEM.STRING")}
        For Each sPramItem As String In sStrPram
            If item = UCase(sPramItem) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Removes double quotes with Replace and passes single quotes, NUL, LF, CR and tab to
    ''' ReplaceExp with an empty replacement. A result that is empty or only spaces becomes '-'. A
    ''' DBNull value has empty text, so it is written as '-'.
    ''' </summary>
    Private Function getStringValue(ByVal obj As Object) As String
        Dim sDatavalue As String = obj.ToString
        sDatavalue = IIf(IsDBNull(sDatavalue), "-", sDatavalue)
        If sDatavalue.Contains(Chr(34)) Then
            sDatavalue = Replace(sDatavalue, Chr(34), "")
        End If
        If sDatavalue.Contains("'") Then
            sDatavalue = ReplaceExp(sDatavalue, "'", "")
        End If
        If sDatavalue.Contains(Chr(39)) Then
            sDatavalue = ReplaceExp(sDatavalue, Chr(39), "")
        End If
        If sDatavalue.Contains(Chr(0)) Then
            sDatavalue = ReplaceExp(sDatavalue, Chr(0), "")
        End If
        If sDatavalue.Contains(Chr(10)) Then
            sDatavalue = ReplaceExp(sDatavalue, Chr(10), "")
        End If
        If sDatavalue.Contains(Chr(13)) Then
            sDatavalue = ReplaceExp(sDatavalue, Chr(13), "")
        End If
        If sDatavalue.Contains(Chr(9)) Then
            sDatavalue = ReplaceExp(sDatavalue, Chr(9), "")
        End If
        If sDatavalue.Trim = "" Then
            sDatavalue = "-"
        End If
        Return sDatavalue
    End Function

    ''' <summary>
    ''' Column names match those CheckAndRunMore and addCheckAndRunTable use. DataRow lookups by
    ''' name fall back to a case-insensitive match, so 'sqlcheck' finds SqlCheck.
    ''' </summary>
    Public Function CreateCheckAndRunTable() As DataTable Implements IDbInterFace.CreateCheckAndRunTable
        Dim dResult As New DataTable
        dResult.TableName = "CheckAndRunMore"
        dResult.Columns.Add("SqlCheck", GetType(String))
        dResult.Columns.Add("SqlHaveRun", GetType(String))
        dResult.Columns.Add("SqlNoHaveRun", GetType(String))
        Return dResult
    End Function

    ''' <summary>
    ''' Runs each row as a conditional pair inside one transaction. The check query decides whether
    ''' SqlHaveRun runs (a row came back) or SqlNoHaveRun runs (no row), and an empty statement is
    ''' skipped. For example, a check 'select id from t where id=1' with an update and an insert
    ''' gives an upsert. Any failure rolls back all rows and rethrows; success commits.
    ''' </summary>
    Public Function CheckAndRunMore(ByVal dCheckRunTable As DataTable) As Boolean Implements IDbInterFace.CheckAndRunMore
        Dim oleComm As OleDbCommand = Nothing
        Dim dOpenBySmart As Boolean = False
        Dim dResult As Boolean
        Dim oReader As OleDbDataReader = Nothing
        Dim sCmdText As String = ""
        Dim sHaveRun As String = ""
        Dim sNoRun As String = ""
        Dim nNum As Integer = 0
        Try

            dOpenBySmart = OpenSmart()
            oleComm = New OleDbCommand
            oleComm.Connection = Me._connection
            ' The transaction is begun as SQL text on this command, and commit and rollback below
            ' are sent the same way on it.
            oleComm.CommandText = "BEGIN TRANSACTION"
            oleComm.ExecuteNonQuery()
            For Each dRow As DataRow In dCheckRunTable.Rows
                nNum += 1
                sCmdText = dRow("sqlcheck")
                sHaveRun = dRow("SqlHaveRun")
                sNoRun = dRow("SqlNoHaveRun")
                oleComm.CommandText = sCmdText
                ' SingleRow limits the reader to the first row, which is all HasRows needs. The
                ' reader is closed before the next command because an OleDb connection allows only
                ' one open reader.
                oReader = oleComm.ExecuteReader(CommandBehavior.SingleRow)
                If oReader.HasRows = True Then
                    dResult = True
                Else
                    dResult = False
                End If
                oReader.Close()

                If dResult = True Then
                    If sHaveRun <> "" Then
                        oleComm.CommandType = CommandType.Text
                        oleComm.CommandTimeout = 0
                        oleComm.CommandText = sHaveRun
                        oleComm.ExecuteNonQuery()
                    End If
                Else

                    If sNoRun <> "" Then
                        oleComm.CommandType = CommandType.Text
                        oleComm.CommandTimeout = 0
                        oleComm.CommandText = sNoRun
                        oleComm.ExecuteNonQuery()
                    End If

                End If
                If setVposShowXx Is Nothing = False Then
                    setVposShowXx.Invoke("正在同步:" + nNum.ToString + "/" + dCheckRunTable.Rows.Count.ToString)
                End If
                Thread.Sleep(_nSeelp)
            Next


            oleComm.CommandText = "commit"
            oleComm.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            ' Everything since BEGIN TRANSACTION is rolled back before the error is logged with
            ' the three statements of the failing row and rethrown.
            If oleComm Is Nothing = False Then
                oleComm.CommandText = "ROLLBACK"
                oleComm.ExecuteNonQuery()
            End If
            If ex.InnerException Is Nothing = False Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile("【CheckAndRunMove】Shared" & vbCrLf & ex.Message & vbCrLf & "check:" & sCmdText & vbCrLf & "HaveRun:" & sHaveRun & vbCrLf & "NoRun:" & sNoRun, "APP")
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(dOpenBySmart)
            If oReader Is Nothing = False Then
                oReader.Close()
                oReader = Nothing
            End If
            If oleComm Is Nothing = False Then
                oleComm.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Joins a column's values with commas, skipping a value equal, ignoring case, to the one just
    ''' before it, so only adjacent repeats collapse: rows A, a, B, A give 'A,B,A'. The comparison
    ''' starts from an empty string, so an empty first value is skipped. Empty input gives an empty
    ''' string.
    ''' </summary>
    Public Function GetNameGroup(ByVal dTab As DataTable, ByVal sField As String) As String Implements IDbInterFace.GetNameGroup
        Dim sResult As String = ""
        Dim sOld As String = ""
        Dim sNew As String = ""
        For Each dRow As DataRow In dTab.Rows
            sNew = dRow(sField)
            If UCase(sNew) <> UCase(sOld) Then
                sResult = sResult + sNew & ","
            End If
            sOld = sNew
        Next
        If sResult.Length > 0 Then sResult = Mid(sResult, 1, sResult.Length - 1)
        Return sResult
    End Function

#End Region
#Region "执行更新"
    ''' <summary>
    ''' 创建执行Sql语句表表 变量dRunAllTab 的生成
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Public Function CreateRunSqlTable() As DataTable Implements IDbInterFace.CreateRunSqlTable
        ' Single RunSql column. RunSqlMore executes its rows in order.
        Dim dData As New DataTable
        dData.Columns.Add("RunSql", GetType(String))
        Return dData
    End Function
    ''' <summary>
    ''' sInsertString goes to SqlNoHaveRun and sUpdateString to SqlHaveRun, so the insert runs when
    ''' the check finds no row. AcceptChanges after each add marks the row unchanged. Errors, such
    ''' as a table without these columns, are only logged.
    ''' </summary>
    Public Sub addCheckAndRunTable(ByVal dTab As DataTable, ByVal sCheckString As String, ByVal sInsertString As String, ByVal sUpdateString As String) Implements IDbInterFace.addCheckAndRunTable
        Try
            Dim dNewRow As DataRow = dTab.NewRow
            dNewRow("sqlcheck") = sCheckString
            dNewRow("sqlHaveRun") = sUpdateString
            dNewRow("sqlNoHaveRun") = sInsertString
            dTab.Rows.Add(dNewRow)
            dTab.AcceptChanges()
        Catch ex As Exception
            WriteFile("Add CheckAndRun" & ex.Message, "APP")
        End Try
    End Sub
    ''' <summary>
    ''' Executes every RunSql statement in order on one command, with no transaction, so statements
    ''' before a failing one stay applied. The failing statement is logged and the error rethrown.
    ''' The progress text shows the number of the statement about to run, starting at 1.
    ''' </summary>
    Public Function RunSqlMore(ByVal dRunTable As DataTable) As Boolean Implements IDbInterFace.RunSqlMore
        Dim oleComm As OleDbCommand = Nothing
        Dim dOpenBySmart As Boolean = False
        Dim sCmdText As String = ""
        Dim nNum As Long = 1
        Dim nTotal As Long = 0
        Try
            dOpenBySmart = OpenSmart()
            oleComm = New OleDbCommand
            oleComm.CommandType = CommandType.Text
            oleComm.Connection = Me._connection
            nTotal = dRunTable.Rows.Count
            For Each dRow As DataRow In dRunTable.Rows
                If setVposShowXx Is Nothing = False Then
                    setVposShowXx.Invoke("正在写入数据:" & dRunTable.TableName & "(" + nNum.ToString + "/" + nTotal.ToString + ")")
                End If
                sCmdText = dRow("RunSql")
                oleComm.CommandText = sCmdText
                oleComm.ExecuteNonQuery()
                nNum += 1
            Next
            ' Closes the connection whether or not this call opened it. The CloseSmart in Finally
            ' then finds no connection.
            Me.Close()
            If setVposShowXx Is Nothing = False Then
                setVposShowXx.Invoke("成功完成:" & dRunTable.TableName & "(" + nTotal.ToString + "/" + nTotal.ToString + ")")
            End If

            Return True
        Catch ex As Exception
            If ex.InnerException Is Nothing = False Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile("【RunSqlMove】Shared" & vbCrLf & ex.Message & vbCrLf & sCmdText, "APP")
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(dOpenBySmart)
            If oleComm Is Nothing = False Then
                oleComm.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs one statement and returns True. Failures are logged with the SQL and rethrown, so False
    ''' is never returned.
    ''' </summary>
    Public Function RunSqlIud(ByVal sSql As String) As Boolean Implements IDbInterFace.RunSqlIud
        Dim oleComm As OleDbCommand = Nothing
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            oleComm = New OleDbCommand(sSql, Connection)
            oleComm.CommandType = CommandType.Text
            oleComm.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            If ex.InnerException Is Nothing = False Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile("【RunSqlIud】" & vbCrLf & ex.Message & vbCrLf & sSql, "APP")
            CloseSmart(dOpenBySmart)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(dOpenBySmart)
            If oleComm Is Nothing = False Then
                oleComm.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the first column of the first row as text. Mode 'V' turns null or no row into an
    ''' empty string. Mode 'N' turns them into 0 and formats the number with Str, so a count of 12
    ''' gives '12' and no row gives '0'. Any other mode converts the raw value directly.
    ''' </summary>
    Public Function RunOneOne(ByVal sSql As String, Optional ByVal sMode As String = "V") As String Implements IDbInterFace.RunOneOne
        Dim oleComm As OleDbCommand = Nothing
        Dim dOpenBySmart As Boolean = False
        Dim sResult As String
        Dim oResult As Object
        Try
            dOpenBySmart = OpenSmart()
            oleComm = New OleDbCommand(sSql, Connection)
            oleComm.CommandType = CommandType.Text
            oleComm.CommandTimeout = 0
            oResult = oleComm.ExecuteScalar()
            If sMode = "V" Then
                If IsDBNull(oResult) Then oResult = ""
                If IsNothing(oResult) Then oResult = ""
            End If
            If sMode = "N" Then
                If IsDBNull(oResult) Then oResult = 0
                If IsNothing(oResult) Then oResult = 0
                ' Str puts a leading space before non-negative numbers, which Trim removes.
                oResult = Trim(Str(oResult))
            End If
            sResult = oResult
            If IsNothing(sResult) Then sResult = ""
            oleComm.Dispose() : oleComm = Nothing
            Return sResult
        Catch ex As Exception
            If ex.InnerException Is Nothing = False Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile("【RunSqlIud】" & vbCrLf & ex.Message & vbCrLf & sSql, "APP")
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(dOpenBySmart)
            If oleComm Is Nothing = False Then
                oleComm.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Single-pair form of CheckAndRunMore without a transaction. It returns True when the check
    ''' query returned a row, after running sSqlHaveRun if given, and False when it returned none,
    ''' after running sSqlNoHaveRun. The result reports the check, not whether a statement ran.
    ''' </summary>
    Public Function checkAndRun(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String) As Boolean Implements IDbInterFace.checkAndRun
        Dim oleComm As OleDbCommand = Nothing
        Dim nIfhaveIndex As Boolean
        Dim oReader As OleDbDataReader = Nothing
        Dim sCmdText As String = ""
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            oleComm = New OleDbCommand
            oleComm.CommandText = sSqlCheck
            oleComm.Connection = Me._connection
            oReader = oleComm.ExecuteReader(CommandBehavior.SingleRow)
            If oReader.HasRows = True Then
                nIfhaveIndex = True
            Else
                nIfhaveIndex = False
            End If
            oReader.Close()
            oReader = Nothing
            If nIfhaveIndex = True Then
                If sSqlHaveRun <> "" Then
                    oleComm.CommandType = CommandType.Text
                    oleComm.CommandTimeout = 0
                    oleComm.CommandText = sSqlHaveRun
                    oleComm.ExecuteNonQuery()
                End If
                Return True
            Else
                If sSqlNoHaveRun <> "" Then
                    oleComm.CommandType = CommandType.Text
                    oleComm.CommandTimeout = 0
                    oleComm.CommandText = sSqlNoHaveRun
                    oleComm.ExecuteNonQuery()
                End If
                Return False
            End If
        Catch ex As Exception
            If ex.InnerException Is Nothing = False Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile("【CheckAndRun】" & vbCrLf & ex.Message & vbCrLf & sSqlHaveRun & vbCrLf & sSqlNoHaveRun, "APP")
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If oleComm Is Nothing = False Then
                oleComm.Dispose()
            End If
            CloseSmart(dOpenBySmart)
        End Try
    End Function

#End Region
#Region "获取dataTable"
    ''' <summary>
    ''' Loads at most one row into a new DataTable and returns that row, or Nothing when the query
    ''' returns no row. The table is disposed in Finally, but the returned row still holds its
    ''' values.
    ''' </summary>
    Public Function getOneDataRow(ByVal sSql As String) As DataRow
        Dim sCmd As OleDbCommand
        Dim sReader As OleDbDataReader = Nothing
        sCmd = Nothing
        Dim dOpenBySmart As Boolean = False
        Dim dTab As DataTable = Nothing
        Try
            dOpenBySmart = OpenSmart()
            sCmd = New OleDbCommand(sSql, _connection)
            sReader = sCmd.ExecuteReader(CommandBehavior.SingleRow)
            If sReader.HasRows = True Then
                dTab = New DataTable
                dTab.Load(sReader)
                Return dTab.Rows(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            Me.CloseSmart(dOpenBySmart)
            If sCmd Is Nothing = False Then
                sCmd.Dispose()
                sCmd = Nothing
            End If
            If sReader Is Nothing = False Then
                sReader.Close()
                sReader = Nothing
            End If
            If dTab Is Nothing = False Then dTab.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' 用于一个执行Select语句并得到数据的执行函数
    ''' </summary>
    ''' <param name="sSql"></param>
    ''' <param name="sSetTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDataTable(ByVal sSql As String, Optional ByVal sSetTableName As String = "Table") As DataTable Implements IDbInterFace.GetDataTable
        ' Fills a table from a query and then adds column types and keys with FillSchema. A query
        ' whose upper-cased text contains 'INSERT ', 'UPDATE ' or 'DELETE ' is not run, and an
        ' empty table named 'Table1' is returned. Errors are shown in a message box and rethrown.
        Dim dAdapter As OleDbDataAdapter = Nothing
        Dim dTab As New DataTable
        Dim dataCount As Integer = 0
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            dAdapter = New OleDbDataAdapter(sSql, _connection)
            If ValidQuery(sSql) = True Then
                dAdapter.Fill(dTab)
                dAdapter.FillSchema(dTab, SchemaType.Mapped)
                dTab.TableName = sSetTableName
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            Me.CloseSmart(dOpenBySmart)
            If dAdapter Is Nothing = False Then
                dAdapter.Dispose()
                dAdapter = Nothing
            End If
        End Try
        Return dTab
    End Function
    ''' <summary>
    ''' Same as GetDataTable but without OpenSmart. Fill opens and closes a closed connection by
    ''' itself, while a missing connection object ends in the message box and an empty table; errors
    ''' are not rethrown.
    ''' </summary>
    Public Function GetDataTableNoOpen(ByVal sSql As String, Optional ByVal sSetTableName As String = "Table") As DataTable
        Dim dAdapter As OleDbDataAdapter = Nothing
        Dim dTab As New DataTable
        Dim dataCount As Integer = 0
        Try
            dAdapter = New OleDbDataAdapter(sSql, _connection)
            If ValidQuery(sSql) = True Then
                dAdapter.Fill(dTab)
                dAdapter.FillSchema(dTab, SchemaType.Mapped)
                dTab.TableName = sSetTableName
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If dAdapter Is Nothing = False Then
                dAdapter.Dispose()
                dAdapter = Nothing
            End If
        End Try
        Return dTab
    End Function

    ''' <summary>
    ''' Returns the reader's schema table for the query: one row per result column with its name,
    ''' size and type, without reading data rows. Errors propagate, since there is no Catch.
    ''' </summary>
    Public Function GetTableFieldSize(ByVal sSelect As String) As DataTable
        Dim cmd As OleDbCommand = Nothing

        Dim reader As OleDbDataReader = Nothing
        Dim dOpenBySmart As Boolean = False
        Try
            dOpenBySmart = OpenSmart()
            cmd = New OleDbCommand(sSelect, Connection)
            reader = cmd.ExecuteReader()
            Dim dTab As DataTable = reader.GetSchemaTable()
            Return dTab
        Finally
            CloseSmart(dOpenBySmart)
            If Not Nothing Is cmd Then
                cmd.Dispose()
            End If
            If Not Nothing Is reader Then
                reader.Close()
            End If
        End Try
    End Function
#End Region
#Region "根据xml进行数据库更新"
    ''' <summary>
    ''' 同步数据库
    ''' </summary>
    ''' <param name="sPath"></param>
    ''' <param name="sDbName"></param>
    ''' <remarks></remarks>
    Public Sub SyncMdbByNy(ByVal sPath As String, ByVal Stru_Index_File As String, ByVal sDbName As String)
        ' Points this instance at the given folder and name, with hyphens removed, and loads the
        ' Structure and Indexs tables from the XML file. It then creates the database if it is
        ' missing and syncs each table's columns, then its indexes, so an index on a new column
        ' finds that column. A missing XML file ends the call with no change.
        If My.Computer.FileSystem.FileExists(Stru_Index_File) = False Then
            Exit Sub
        End If
        Me.Path = sPath
        Me.DbName = Replace(sDbName, "-", "")
        Dim dImportDataSet As DataSet = New DataSet
        dImportDataSet.ReadXml(Stru_Index_File)
        Dim dStructureTable As DataTable = dImportDataSet.Tables("Structure")
        Dim dIndexsTable As DataTable = dImportDataSet.Tables("Indexs")
        Dim sTabNameGroup As String = ""
        ' GetNameGroup collapses only adjacent repeats, so when a table's rows are split into two
        ' runs in the XML it is synced twice, with the same end result.
        sTabNameGroup = GetNameGroup(dStructureTable, "Table_name")
        Me.CreateDB()
        For Each sTableName As String In sTabNameGroup.Split(",")
            Me.SyncTable(dStructureTable, sTableName)
            Me.SyncIndex(dIndexsTable, sTableName)
        Next
    End Sub
    ''' <summary>
    ''' 同步数据库
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SyncMdbXs() Implements IDbInterFace.SyncMdbXs
        ' Same steps as SyncMdbByNy, using the Xs pair from MakeOtherPath and the XML path from
        ' Stru_Index_File. Path and DbName stay pointed at that file afterwards.
        If My.Computer.FileSystem.FileExists(_Stru_Index_File) = False Then
            Exit Sub
        End If
        Me.Path = _XsPath
        Me.DbName = Replace(Me._XsName, "-", "")
        Dim dImportDataSet As DataSet = New DataSet
        dImportDataSet.ReadXml(Stru_Index_File)
        Dim dStructureTable As DataTable = dImportDataSet.Tables("Structure")
        Dim dIndexsTable As DataTable = dImportDataSet.Tables("Indexs")
        Dim sTabNameGroup As String = ""
        sTabNameGroup = GetNameGroup(dStructureTable, "Table_name")
        Me.CreateDB()
        For Each sTableName As String In sTabNameGroup.Split(",")
            Me.SyncTable(dStructureTable, sTableName)
            Me.SyncIndex(dIndexsTable, sTableName)
        Next
    End Sub
    ''' <summary>
    ''' 同步整理库
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SyncMdbXsShared() Implements IDbInterFace.SyncMdbXsShared
        ' Same steps for the fixed shared file in the Xs folder, the file SetMode(2) selects when
        ' isLite is False.
        If My.Computer.FileSystem.FileExists(_Stru_Index_File) = False Then
            Exit Sub
        End If
        Me.Path = _XsPath
        Me.DbName = "XsShared.mdb"
        Dim dImportDataSet As DataSet = New DataSet
        dImportDataSet.ReadXml(Stru_Index_File)
        Dim dStructureTable As DataTable = dImportDataSet.Tables("Structure")
        Dim dIndexsTable As DataTable = dImportDataSet.Tables("Indexs")
        Dim sTabNameGroup As String = ""
        sTabNameGroup = GetNameGroup(dStructureTable, "Table_name")
        Me.CreateDB()
        For Each sTableName As String In sTabNameGroup.Split(",")
            Me.SyncTable(dStructureTable, sTableName)
            Me.SyncIndex(dIndexsTable, sTableName)
        Next
    End Sub
#End Region
    ''' <summary>
    ''' Runs each ';'-separated query into its own table of one DataSet, named Table0, Table1 and so
    ''' on, unless names are given, in which case the n-th query takes the n-th name. It uses
    ''' _connection as it stands, without OpenSmart. Errors are rethrown.
    ''' </summary>
    Public Function GetDataSetNoOpen(ByVal sSql As String, _
                             Optional ByVal sTableNames() As String = Nothing) As DataSet

        Dim dAdapter As OleDbDataAdapter = Nothing
        Dim dSet As New DataSet
        Dim dataCount As Short = 0
        Dim sTableNm As String = ""
        Try
            dSet.DataSetName = "DataSet"
            dAdapter = New OleDbDataAdapter()
            dAdapter.SelectCommand = New OleDbCommand()
            dAdapter.SelectCommand.Connection = Me._connection
            For Each sSqlItem As String In sSql.Split(";")
                If sTableNames Is Nothing Then
                    sTableNm = "Table" & dataCount.ToString
                Else
                    ' With fewer names than queries, the index runs past the array and throws.
                    sTableNm = sTableNames(dataCount)
                End If
                dAdapter.SelectCommand.CommandText = sSqlItem
                dAdapter.Fill(dSet, sTableNm)
                dataCount = dataCount + 1
            Next

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If dAdapter Is Nothing = False Then
                dAdapter.Dispose()
                dAdapter = Nothing
            End If
        End Try
        Return dSet
    End Function
    ''' <summary>
    ''' Same as GetDataSetNoOpen, but opens the connection around the queries when it was closed and
    ''' closes it afterwards.
    ''' </summary>
    Public Function GetDataSet(ByVal sSql As String, _
                                        ByVal sTableNames() As String) As DataSet Implements IDbInterFace.GetDataSet
        Dim dAdapter As OleDbDataAdapter = Nothing
        Dim dSet As New DataSet
        Dim dataCount As Short = 0
        Dim sTableNm As String = ""
        Dim dOpenBySmart As Boolean = False
        Try
            dSet.DataSetName = "DataSet"
            dOpenBySmart = OpenSmart()
            dAdapter = New OleDbDataAdapter()
            dAdapter.SelectCommand = New OleDbCommand()
            dAdapter.SelectCommand.Connection = Me._connection
            For Each sSqlItem As String In sSql.Split(";")
                If sTableNames Is Nothing Then
                    sTableNm = "Table" & dataCount.ToString
                Else
                    sTableNm = sTableNames(dataCount)
                End If
                dAdapter.SelectCommand.CommandText = sSqlItem
                dAdapter.Fill(dSet, sTableNm)
                dataCount = dataCount + 1
            Next
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(dOpenBySmart)
            If dAdapter Is Nothing = False Then
                dAdapter.Dispose()
                dAdapter = Nothing
            End If
        End Try
        Return dSet
    End Function
    ''' <summary>
    ''' Returns True when none of 'INSERT ', 'UPDATE ' or 'DELETE ', each with its trailing space,
    ''' appears anywhere in the upper-cased text. A query containing 'deleted ' still passes, while
    ''' one with 'update ' inside a string literal is refused.
    ''' </summary>
    Private Function ValidQuery(ByVal QueryString As String) As Boolean
        If InStr(UCase(QueryString), "INSERT ") = 0 And InStr(UCase(QueryString), "UPDATE ") = 0 And InStr(UCase(QueryString), "DELETE ") = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub BulkIntoAccess()

    End Sub

#Region "数据库维护"
#Region "检查表和字段是否存在"
    ''' <summary>
    ''' Opens its own connection from cnnStr, independent of this instance's file, and checks the
    ''' Tables schema for the name. The connection is closed in Finally even when the lookup throws.
    ''' </summary>
    Public Function DoesTableExist(ByVal tblName As String, ByVal cnnStr As String) As Boolean
        Dim cnn As New OleDbConnection(cnnStr)
        cnn.Open()
        Try
        Dim schemaTable As DataTable = cnn.GetSchema("Tables", _
            New String() {Nothing, Nothing, tblName, Nothing})
        If schemaTable.Rows.Count() = 0 Then
            DoesTableExist = False
        Else
            DoesTableExist = True
        End If
        schemaTable.Dispose()
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the first row of the table on its own connection and checks whether the result has a
    ''' column of that name. IndexOf falls back to a case-insensitive match. A missing table throws
    ''' instead of returning False.
    ''' </summary>
    Public Function DoesFieldExist(ByVal tblName As String, _
      ByVal fldName As String, ByVal cnnStr As String) As Boolean
        Dim cnn As New OleDbConnection(cnnStr)
        cnn.Open()
        Try
        Dim schemaTable As New DataTable()
        Dim sqlStr As String = "Select TOP 1 * from " & tblName

        Dim adp As New OleDbDataAdapter(sqlStr, cnn)
        adp.Fill(schemaTable)
        'Retrieves the column index of the field (-1 if does not exist).
        Dim fldIdx As Integer = schemaTable.Columns.IndexOf(fldName)
        If fldIdx = -1 Then
            DoesFieldExist = False
        Else
            DoesFieldExist = True
        End If
        schemaTable.Dispose()
        Finally
            cnn.Close()
            cnn.Dispose()
        End Try
    End Function
#End Region

#Region "整理数据库"
    ''' <summary>
    ''' Backs up the file, compacts it through JRO into a new .mdb file named after a temporary
    ''' file, then deletes the original and moves the compacted copy into its place. The same engine
    ''' type is requested for source and target. Errors are shown in message boxes and return False.
    ''' </summary>
    Public Function Compact_MDBv2() As Boolean
        CopyFileToOther()
        Dim sPath As String = DatabaseFullPath
        Dim oJet As New JRO.JetEngineClass
        Try
            Const EngineType As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Jet OLEDB:Engine Type=5"
            ' GetTempFileName creates an empty .tmp file. It is deleted and only its name kept,
            ' because CompactDatabase needs a target that does not exist yet.
            Dim sTmpName As String = My.Computer.FileSystem.GetTempFileName
            My.Computer.FileSystem.DeleteFile(sTmpName)
            Dim sTempFile As String = sTmpName.Replace(".tmp", ".mdb")
            Dim args() As Object = New Object() {String.Format(EngineType, sPath), String.Format(EngineType, sTempFile)}

            oJet.CompactDatabase(args(0), args(1))
            My.Computer.FileSystem.DeleteFile(sPath)
            My.Computer.FileSystem.MoveFile(sTempFile, sPath)


            Return True

        Catch ex As Exception

            MsgBox(ex.Message)
            If ex.InnerException IsNot Nothing AndAlso ex.InnerException.Message.Trim <> "" Then
                MsgBox(ex.InnerException.Message)
            End If
            Return False

        Finally
            oJet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compacts by writing a batch file that calls a compaction executable from the application
    ''' folder with -src and -dest switches, then runs the batch hidden and waits. If the executable
    ''' is absent or no new file appears, the original stays in place and True is still returned.
    ''' Returns False when the database file is missing or an error occurs.
    ''' </summary>
    Public Function Compact_Big() As Boolean Implements IDbInterFace.Compact_Big
        If My.Computer.FileSystem.FileExists(DatabaseFullPath) = False Then Return False
        CopyFileToOther()
        Try
            Dim sPath As String = DatabaseFullPath
            ' A GUID in the name keeps the target unique next to the source, for example
            ' 'Data.mdb_<guid>.Mdb'.
            Dim sNewFile As String = My.Computer.FileSystem.GetParentPath(sPath) & "\" & _DbName & "_" & Guid.NewGuid.ToString & ".Mdb"
            Dim sJetcompexe As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\" & "JETCOMP.exe"
            Dim sCommands As String = String.Format("""-src:{0}"" ""-dest:{1}""", sPath, sNewFile)
            Dim sBatFile As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\" & "FixAcc.Bat"
            If My.Computer.FileSystem.FileExists(sNewFile) Then My.Computer.FileSystem.DeleteFile(sNewFile)
            '最后的尝试
            If My.Computer.FileSystem.FileExists(sJetcompexe) Then
                RunBat(sBatFile, """" & sJetcompexe & """ " & sCommands)
                If My.Computer.FileSystem.FileExists(sBatFile) Then
                    RunBatFile(sBatFile)
                End If
            End If

            If My.Computer.FileSystem.FileExists(sNewFile) Then
                ' The original is moved, not copied, to the backup path so the new file can take
                ' its exact name.
                My.Computer.FileSystem.MoveFile(sPath, getBakFile(_DbName))
                My.Computer.FileSystem.MoveFile(sNewFile, sPath)
            End If
            Return True
        Catch ex As Exception

            MsgBox(ex.Message)
            If ex.InnerException IsNot Nothing AndAlso ex.InnerException.Message.Trim <> "" Then
                MsgBox(ex.InnerException.Message)
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds a path in a per-day backup folder, creating the folder if needed, with the time as
    ''' HHmmss appended to the name, so 'Data.mdb' at 10:30:15 gives 'Data.mdb103015'. Two calls in
    ''' the same second produce the same path.
    ''' </summary>
    Private Function getBakFile(ByVal sName As String) As String
        Dim sMPath As String = "d:\AccBackUpBig\" & Format(Date.Now, "yyyy-MM-dd") & "\"
        Dim sName1 As String = sName & Format(Date.Now, "HHmmss")
        If My.Computer.FileSystem.DirectoryExists(sMPath) = False Then My.Computer.FileSystem.CreateDirectory(sMPath)
        Return sMPath & sName1
    End Function
    ''' <summary>
    ''' Starts the file with a hidden window and blocks until the process exits. Start failures are
    ''' logged, not thrown, and Compact_Big then finds no new file.
    ''' </summary>
    Private Sub RunBatFile(ByVal sFile As String)
        '我们需要创建一个ProcessStartInfo对象来设置启动信息:
        Dim objSI As New ProcessStartInfo
        Dim objProcess As Process = Nothing
        Try
            objSI.FileName = sFile
            objSI.CreateNoWindow = False
            objSI.WindowStyle = ProcessWindowStyle.Hidden
            objProcess = Process.Start(objSI)
            '你可以一直等到进程完成:
            objProcess.WaitForExit()
            If objSI Is Nothing = False Then objSI = Nothing
            If objProcess Is Nothing = False Then
                objProcess.Close()
                objProcess.Dispose()
                objProcess = Nothing
            End If
        Catch ex As Exception
            WriteFile("RunBatFile" + vbCrLf & ex.Message, "APP")
            If ex.InnerException Is Nothing = False Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        Finally
            If objSI Is Nothing = False Then objSI = Nothing
            If objProcess Is Nothing = False Then
                objProcess.Close()
                objProcess.Dispose()
                objProcess = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Replaces any old batch file with one holding the single command line, in the system ANSI
    ''' code page. The old file is deleted first because the writer opens in append mode.
    ''' </summary>
    Private Function RunBat(ByVal sOldBat As String, ByVal sRunCommandLine As String) As Boolean
        If My.Computer.FileSystem.FileExists(sOldBat) Then My.Computer.FileSystem.DeleteFile(sOldBat)
        Dim writer As StreamWriter = Nothing
        Try
            writer = New StreamWriter(sOldBat, True, System.Text.Encoding.Default)
            writer.WriteLine(sRunCommandLine)
            writer.Close()
            writer.Dispose() : writer = Nothing
            Return True
        Catch ex As Exception
            Return False
        Finally
            If writer Is Nothing = False Then
                writer.Close() : writer.Dispose() : writer = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Late-bound form of the JRO compaction: the engine is created from its ProgID at run time and
    ''' CompactDatabase is invoked by reflection. Only the target connection string names an engine
    ''' type.
    ''' </summary>
    Public Function Compact_MDB() As Boolean Implements IDbInterFace.Compact_MDB
        CopyFileToOther()
        Dim sPath As String = DatabaseFullPath
        Try
            '先形成连接字符串
            Const strProv As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}"
            Const strJetOledbProv As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Jet OLEDB:Engine Type=5"
            Dim sTmpName As String = My.Computer.FileSystem.GetTempFileName
            My.Computer.FileSystem.DeleteFile(sTmpName)
            Dim sTempFile As String = sTmpName.Replace(".tmp", ".mdb")

            '再定义两个字符串变量用于存放连接字符串
            Dim strSrcConn As String = String.Format(strProv, sPath)
            Dim strDestConn As String = String.Format(strJetOledbProv, sTempFile)
            '最后实例化一个JRO.JetEngine对象
            Dim cat As Object
            Dim args() As Object = New Object() {strSrcConn, strDestConn}
            cat = Activator.CreateInstance(Type.GetTypeFromProgID("JRO.JetEngine"))
            cat.GetType().InvokeMember("CompactDatabase", _
            Reflection.BindingFlags.InvokeMethod, Nothing, cat, args)
            ' The original is deleted only after CompactDatabase has returned, so a failed
            ' compaction leaves the original and its backup copy in place.
            If My.Computer.FileSystem.FileExists(sPath) Then My.Computer.FileSystem.DeleteFile(sPath)
            If My.Computer.FileSystem.FileExists(sTempFile) Then
                My.Computer.FileSystem.MoveFile(sTempFile, sPath)
            End If
            System.Runtime.InteropServices.Marshal.ReleaseComObject(cat)
            cat = Nothing
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            If ex.InnerException IsNot Nothing AndAlso ex.InnerException.Message.Trim <> "" Then
                MsgBox(ex.InnerException.Message)
            End If
            Return False
        End Try
    End Function
    '在整理前先将DataBase文件复制到其它位置
    Public Function CopyFileToOther() As Boolean
        ' Copies the current file into a per-day backup folder, named like getBakFile's output,
        ' for example 'Data.mdb103015'. CopyFile without overwrite throws when that name already
        ' exists, so a second call in the same second fails.
        Dim sPath As String = "d:\AccBackUp\" & Format(Date.Now, "yyyy-MM-dd") & "\"
        Dim sName As String = _DbName & Format(Date.Now, "HHmmss")
        If My.Computer.FileSystem.DirectoryExists(sPath) = False Then My.Computer.FileSystem.CreateDirectory(sPath)
        sName = sPath & sName
        My.Computer.FileSystem.CopyFile(DatabaseFullPath, sName)
    End Function
#End Region
#End Region
    Public Sub SyncMdbXsShared_Lite() Implements IDbInterFace.SyncMdbXsShared_Lite

    End Sub

    ''' <summary>
    ''' Read by SetMode in mode 2 to choose the data pair instead of the shared file.
    ''' </summary>
    Public Property isLite As Boolean = False Implements IDbInterFace.isLite

    Public Property dbPassWord As String = "" Implements IDbInterFace.dbPassWord


    Public Property dbUser As String = "" Implements IDbInterFace.dbUser

End Class
