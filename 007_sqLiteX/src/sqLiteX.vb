' Wraps one SQLite database file for the rest of the program. It picks that file from a main data
' folder or an Xs folder, opens a single connection on demand, and runs queries, scalar lookups
' and batches of statements. Public wrappers pair OpenSmart with CloseSmart, so a call closes only
' a connection it opened itself, while a connection the caller opened stays open across nested
' calls. Inner overloads take the connection explicitly and wrap their work in a transaction. The
' Sync methods read a table and index layout from an XML file, create missing tables, add missing
' columns and rebuild indexes that differ. MakeOtherPath must run before SetMode or any Sync
' method, and failures go to a dated log file; some methods rethrow them while others return
' Nothing or False.
Imports System.Data.SQLite
Imports System.IO
Imports System.Text

Public Class sqLiteX
    Implements IAccSqliteInterFace.IDbInterFace


    Private _nSeelp As Integer = 5
    Private _DataPath As String
    Private _DataName As String
    Private _XsPath As String
    Private _XsName As String
    Private _TableColumnsList As DataTable = Nothing
    ''' <summary>
    ''' Snapshot of one table's current indexes, rebuilt by FillTableIndexsList and read by
    ''' CheckIndexAndModify; it holds only the table last filled, so the two must run for the same
    ''' table and in that order.
    ''' </summary>
    Private _TableIndexsList As DataTable = Nothing
    Private ssLogFile As String = ""
    ''' <summary>
    ''' Last mode passed to SetMode; it is only recorded here, while the choice of file itself is
    ''' made by writing _path and _DbName.
    ''' </summary>
    Private o_Mode As IAccSqliteInterFace.E_SetMode = IAccSqliteInterFace.E_SetMode.Normal

    ''' <summary>
    ''' Optional progress callback; RunSqlMore and CheckAndRunMore invoke it with a status text for
    ''' each statement or check row, and skip it when it is Nothing.
    ''' </summary>
    Public Property setVposShowXx() As IAccSqliteInterFace.d_ShowPosXx Implements IAccSqliteInterFace.IDbInterFace.setVposShowXx
    ''' <summary>
    ''' Path of the XML file whose Structure and Indexs tables drive the Sync methods; when that
    ''' file is missing they return without doing anything.
    ''' </summary>
    Private _Stru_Index_File As String

    Public Property _mode() As IAccSqliteInterFace.E_SetMode Implements IAccSqliteInterFace.IDbInterFace._mode
        Get
            Return o_Mode
        End Get
        Set(ByVal value As IAccSqliteInterFace.E_SetMode)
            o_Mode = value
        End Set
    End Property
    ''' <summary>
    ''' Points Path and DbName at one of the folders stored by MakeOtherPath, which must have run
    ''' first or the values copied here are Nothing. An open connection is not replaced, because
    ''' Open only builds a new one when _connection is Nothing, so call Close before switching modes
    ''' if the next calls must reach the other file.
    ''' </summary>
    Public Sub SetMode(ByVal oMode As IAccSqliteInterFace.E_SetMode) Implements IAccSqliteInterFace.IDbInterFace.SetMode
        _mode = oMode

        Select Case oMode
            Case IAccSqliteInterFace.E_SetMode.Normal
                _path = _DataPath
                _DbName = _DataName
            Case IAccSqliteInterFace.E_SetMode.Xs
                _path = _XsPath
                ' Hyphens are removed again here, e.g. an Xs name of "a-b.db" becomes "ab.db",
                ' which matches what MakeOtherPath stored.
                _DbName = Replace(_XsName, "-", "")
            Case IAccSqliteInterFace.E_SetMode.SharedXs
                ' In Lite mode the shared data lives in the main data file, so this mode falls
                ' back to the Normal target; otherwise a fixed file name in the Xs folder is used.
                If Me.isLite = True Then
                    _path = _DataPath
                    _DbName = _DataName
                Else
                    _path = _XsPath
                    _DbName = "XsShared.Mdb"
                End If


            ' Any other mode behaves like Normal.
            Case Else
                _path = _DataPath
                _DbName = _DataName
        End Select
    End Sub
    Public Property _LogFile() As String Implements IAccSqliteInterFace.IDbInterFace._LogFile
        Get
            Return ssLogFile
        End Get
        Set(ByVal value As String)
            ssLogFile = value
        End Set
    End Property
    ''' <summary>
    ''' Counts the rows that sqlite_master lists with type 'table'; a file with no tables, such as
    ''' one just made by CreateDB, yields False.
    ''' </summary>
    Public Function CheckDbhaveTable() As Boolean Implements IAccSqliteInterFace.IDbInterFace.CheckDbhaveTable
        Dim dTab As DataTable = GetDataTable("select * from sqlite_master where type='table' order by name")
        Dim nCnt As Integer = dTab.Rows.Count
        dTab.Dispose()
        If nCnt > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks only that a file exists at DatabaseFullPath; it neither opens the file nor looks at
    ''' its contents.
    ''' </summary>
    Public Function CheckDbisExists() As Boolean Implements IAccSqliteInterFace.IDbInterFace.CheckDbisExists
        If File.Exists(Me.DatabaseFullPath) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' RunSqlMore reads the statement from column 0 of each row, so each row added to this table
    ''' must hold one complete SQL statement.
    ''' </summary>
    Public Function CreateRunSqlTable() As DataTable Implements IAccSqliteInterFace.IDbInterFace.CreateRunSqlTable
        Dim dRunSqlTable As New DataTable
        dRunSqlTable.Columns.Add("RunSql", GetType(System.String))
        Return dRunSqlTable
    End Function

    ''' <summary>
    ''' Builds the empty batch table that CheckAndRunMore consumes; each row pairs a check query
    ''' with the statement to run when the check finds rows and the one to run when it finds none.
    ''' </summary>
    Public Function CreateCheckAndRunTable() As DataTable Implements IAccSqliteInterFace.IDbInterFace.CreateCheckAndRunTable
        Dim dCheckAndRunTable As New DataTable
        dCheckAndRunTable.TableName = "CheckAndRunMore"
        dCheckAndRunTable.Columns.Add("SqlCheck", GetType(System.String))
        dCheckAndRunTable.Columns.Add("SqlHaveRun", GetType(System.String))
        dCheckAndRunTable.Columns.Add("SqlNoHaveRun", GetType(System.String))
        Return dCheckAndRunTable
    End Function

    ''' <summary>
    ''' The insert text goes to SqlNoHaveRun and the update text to SqlHaveRun, so the insert runs
    ''' when the check finds nothing and the update runs when it finds a row. Column names are
    ''' written in a different casing from CreateCheckAndRunTable; lookup by name falls back to a
    ''' case-insensitive match, so they resolve to the same columns.
    ''' </summary>
    Public Sub addCheckAndRunTable(ByVal dTab As DataTable, ByVal sCheckString As String, ByVal sInsertString As String, ByVal sUpdateString As String) Implements IAccSqliteInterFace.IDbInterFace.addCheckAndRunTable
        Try
            Dim dtr As DataRow = dTab.NewRow
            dtr("sqlcheck") = sCheckString
            dtr("sqlHaveRun") = sUpdateString
            dtr("sqlNoHaveRun") = sInsertString
            dTab.Rows.Add(dtr)
            ' Each added row is accepted at once. Failures, such as a table lacking these columns,
            ' are only logged, and the caller gets no exception.
            dTab.AcceptChanges()
        Catch ex As Exception
            WriteFile("Add CheckAndRun" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates both folders when missing and stores the folder and file names for SetMode and the
    ''' Sync methods; it does not change Path or DbName itself. Hyphens are stripped from both
    ''' names, so "shop-01.db" is stored as "shop01.db".
    ''' </summary>
    Public Sub MakeOtherPath(ByVal sDataPath As String, ByVal sDataName As String, ByVal sXsPath As String, ByVal sXsName As String) Implements IAccSqliteInterFace.IDbInterFace.MakeOtherPath
        Select Case My.Computer.FileSystem.DirectoryExists(sDataPath)
            Case False
                My.Computer.FileSystem.CreateDirectory(sDataPath)
        End Select
        Select Case My.Computer.FileSystem.DirectoryExists(sXsPath)
            Case False
                My.Computer.FileSystem.CreateDirectory(sXsPath)
        End Select

        _DataPath = sDataPath
        _DataName = Replace(sDataName, "-", "")
        _XsPath = sXsPath
        _XsName = Replace(sXsName, "-", "")
    End Sub

    Private Sub CreateTableColumnslist()
        If _TableColumnsList IsNot Nothing Then
            _TableColumnsList.Dispose()
            _TableColumnsList = Nothing
        End If
        _TableColumnsList = New DataTable
        _TableColumnsList.Columns.Add(New DataColumn("Table_Name", GetType(System.String)))
        _TableColumnsList.Columns.Add(New DataColumn("Field_Name", GetType(System.String)))
        _TableColumnsList.Columns.Add(New DataColumn("Field_Type", GetType(System.String)))
        _TableColumnsList.Columns.Add(New DataColumn("Numws", GetType(System.String)))
        _TableColumnsList.Columns.Add(New DataColumn("length", GetType(System.String)))
    End Sub
    ''' <summary>
    ''' Builds the column layout that GetTablesIndex fills and CheckIndexAndModify reads; any
    ''' previous table is disposed first.
    ''' </summary>
    Private Sub CreateTableIndexsList()
        If _TableIndexsList IsNot Nothing Then
            _TableIndexsList.Dispose()
            _TableIndexsList = Nothing
        End If
        _TableIndexsList = New DataTable
        _TableIndexsList.Columns.Add(New DataColumn("Table_Name", GetType(System.String)))
        _TableIndexsList.Columns.Add(New DataColumn("Index_Name", GetType(System.String)))
        _TableIndexsList.Columns.Add(New DataColumn("Fields", GetType(System.String)))
        _TableIndexsList.Columns.Add(New DataColumn("IsPK", GetType(System.String)))
        _TableIndexsList.Columns.Add(New DataColumn("IsOnly", GetType(System.String)))
        _TableIndexsList.Columns.Add(New DataColumn("index", GetType(System.String)))
    End Sub

    Public Property Stru_Index_File() As String Implements IAccSqliteInterFace.IDbInterFace.Stru_Index_File
        Get
            Return _Stru_Index_File
        End Get
        Set(ByVal value As String)
            _Stru_Index_File = value
        End Set
    End Property

    Private _path As String = ""
    Private _DbName As String
    Public Property Path() As String Implements IAccSqliteInterFace.IDbInterFace.Path
        Get
            Return _path
        End Get
        Set(ByVal Value As String)
            _path = Value
        End Set
    End Property

    Public Property DbName() As String Implements IAccSqliteInterFace.IDbInterFace.DbName
        Get
            Return _DbName
        End Get
        Set(ByVal Value As String)
            _DbName = Value
        End Set
    End Property

    ''' <summary>
    ''' Joins the current folder and file name with a backslash, e.g. Path "C:\Data" and DbName
    ''' "a.db" give "C:\Data\a.db"; nothing checks that either part is set.
    ''' </summary>
    Public ReadOnly Property DatabaseFullPath() As String Implements IAccSqliteInterFace.IDbInterFace.DatabaseFullPath
        Get
            Return _path & "\" & _DbName
        End Get
    End Property
    ''' <summary>
    ''' The one connection shared by every call on this instance; Open creates it lazily and Close
    ''' sets it back to Nothing.
    ''' </summary>
    Private _connection As SQLiteConnection = Nothing
    Public ReadOnly Property ConnectionString() As String
        Get
            ' Built from DatabaseFullPath on every read, so a connection created after SetMode or
            ' a change to Path points at the new file.
            Return "Data Source=" & Me.DatabaseFullPath & "; Version=3"

        End Get
    End Property
    Public Property Connection() As SQLiteConnection
        Get
            Return _connection
        End Get
        Set(ByVal Value As SQLiteConnection)
            ' A connection assigned here is used as it is by Open and the query wrappers, and
            ' Close disposes it just like one made by Open.
            _connection = Value
        End Set
    End Property
    ''' <summary>
    ''' Does the same as Open: it creates the connection once, opens it unless it is already open,
    ''' and on failure closes, logs and rethrows wrapped in ApplicationException.
    ''' </summary>
    Public Sub OpenAdox() Implements IAccSqliteInterFace.IDbInterFace.OpenAdox
        If _connection Is Nothing Then
            _connection = New SQLiteConnection(Me.ConnectionString)
        End If
        Try
            If _connection.State <> ConnectionState.Open Then _connection.Open()
        Catch ex As Exception
            ' Close disposes the failed connection and sets the field to Nothing, so the next Open
            ' builds a fresh connection from the current ConnectionString.
            Me.Close()
            WriteFile("打开数据库失败!!->" & Me.ConnectionString & vbCrLf & ex.Message)
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' True only when a connection object exists and its State is Open; OpenSmart relies on this to
    ''' decide whether a call owns the connection.
    ''' </summary>
    Public ReadOnly Property isOpened() As Boolean Implements IAccSqliteInterFace.IDbInterFace.isOpened
        Get
            If _connection Is Nothing Then
                Return False
            End If
            If _connection.State = ConnectionState.Open Then
                Return True
            End If
            Return False
        End Get
    End Property

    ' 第三步：开放在外或DLL内使用的类属性和方法时，必须加 Public 声明
    Public ReadOnly Property isOpenedAdox() As Boolean Implements IAccSqliteInterFace.IDbInterFace.isOpenedAdox
        Get
            If _connection Is Nothing Then
                Return False
            End If
            If _connection.State = ConnectionState.Open Then
                Return True
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Creates the connection from ConnectionString only when none exists, then opens it unless it
    ''' is already open, so a second call to Open does nothing.
    ''' </summary>
    Public Sub Open() Implements IAccSqliteInterFace.IDbInterFace.Open
        If _connection Is Nothing Then
            _connection = New SQLiteConnection(Me.ConnectionString)
        End If
        Try
            If _connection.State <> ConnectionState.Open Then _connection.Open()
        Catch ex As Exception
            Me.Close()
            WriteFile("打开数据库失败!!->" & Me.ConnectionString & vbCrLf & ex.Message)
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Closes and disposes the connection and clears the field. With no connection it returns at
    ''' once, which is why the wrappers can call CloseSmart twice on a failure path.
    ''' </summary>
    Public Sub Close() Implements IAccSqliteInterFace.IDbInterFace.Close
        Try
            If _connection Is Nothing Then
                Return
            End If

            If _connection.State <> ConnectionState.Closed Then _connection.Close()
            _connection.Dispose()
            _connection = Nothing
        Catch ex As Exception
            WriteFile(ex.Message)
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Performs the same steps as Close.
    ''' </summary>
    Public Sub CloseAdox() Implements IAccSqliteInterFace.IDbInterFace.CloseAdox
        Try
            If _connection Is Nothing Then
                Return
            End If

            If _connection.State <> ConnectionState.Closed Then _connection.Close()
            _connection.Dispose()
            _connection = Nothing
        Catch ex As Exception
            WriteFile(ex.Message)
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a new table named sSetTableName from the query on the given connection, which must
    ''' already be open; errors are logged and rethrown as ApplicationException.
    ''' </summary>
    Public Function getDataTable(ByVal sSql As String, ByVal dCon As SQLiteConnection, Optional ByVal sSetTableName As String = "Table") As DataTable
        Dim dSqliteAdapter As New System.Data.SQLite.SQLiteDataAdapter
        Dim dTable As New DataTable(sSetTableName)
        Try
            dSqliteAdapter = New System.Data.SQLite.SQLiteDataAdapter(sSql, dCon)
            dSqliteAdapter.Fill(dTable)
            Return dTable
        Catch ex As Exception
            WriteFile(ex.Message)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            dSqliteAdapter.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Opens the connection if needed, fills a table and returns a copy, then disposes the filled
    ''' table and closes only a connection this call opened. Unlike the other wrappers it swallows
    ''' errors: they are logged and Nothing is returned, so callers must check for Nothing.
    ''' </summary>
    Public Function GetDataTable(ByVal sSql As String, Optional ByVal sSetTableName As String = "Table") As DataTable Implements IAccSqliteInterFace.IDbInterFace.GetDataTable
        Dim dReturnTable As DataTable = Nothing
        Dim lClose As Boolean = False
        Try
            lClose = OpenSmart()
            dReturnTable = getDataTable(sSql, Me.Connection, sSetTableName)
            ' Return evaluates the copy before Finally disposes the original, so the caller gets a
            ' table that outlives it.
            Return dReturnTable.Copy
        Catch ex As Exception
            WriteFile("【从SqliteX发出!!】" & ex.Message)
            Return Nothing
        Finally
            If dReturnTable IsNot Nothing Then dReturnTable.Dispose()
            CloseSmart(lClose)
        End Try
    End Function

    ''' <summary>
    ''' The names are joined into one comma list for getDataSet, e.g. {"Head","Lines"} becomes
    ''' "Head,Lines". A Nothing array counts as empty and leaves the default table names in place.
    ''' </summary>
    Public Function GetDataSet(ByVal sSql As String, ByVal sTableNames() As String) As DataSet Implements IAccSqliteInterFace.IDbInterFace.GetDataSet
        Dim sChkNames As String = ""
        Dim lClose As Boolean = False
        Try
            For Each ss As String In If(sTableNames, New String() {})
                sChkNames = sChkNames & ss & ","
            Next
            ' Drops the trailing comma that the loop leaves behind.
            If sChkNames.Length > 0 Then sChkNames = Mid(sChkNames, 1, sChkNames.Length - 1)
            lClose = OpenSmart()
            Dim dSet As DataSet = getDataSet(sSql, Me.Connection, sChkNames)
            Return dSet
        Catch ex As Exception
            WriteFile(ex.Message)
            ' CloseSmart also runs in Finally; that second call finds the connection already set
            ' to Nothing and returns.
            CloseSmart(lClose)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(lClose)
        End Try
    End Function

    ''' <summary>
    ''' Fill creates one table per result set, named Table, Table1 and so on. The comma-separated
    ''' names then replace those names by position, so the first name goes to the first result set.
    ''' A name list longer than the result sets fails on the missing table index, and the error is
    ''' rethrown.
    ''' </summary>
    Public Function getDataSet(ByVal sSql As String, ByVal dCon As SQLiteConnection, Optional ByVal sTableNames As String = "") As DataSet
        Dim dSqliteAdapter As New System.Data.SQLite.SQLiteDataAdapter
        Dim dSet As New DataSet

        Try
            dSqliteAdapter = New System.Data.SQLite.SQLiteDataAdapter(sSql, dCon)
            dSqliteAdapter.Fill(dSet)
            If sTableNames <> "" Then
                Dim i As Integer = 0
                For Each ss As String In sTableNames.Split(",")
                    '修改表名
                    dSet.Tables(i).TableName = ss
                    i += 1
                Next
            End If
            Return dSet
        Catch ex As Exception
            WriteFile(ex.Message)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            dSqliteAdapter.Dispose()
        End Try
    End Function
    '检查并建立db

    Public Function CreateDB() As Boolean Implements IAccSqliteInterFace.IDbInterFace.CreateDB
        ' Returns True at once when the file already exists, so existing data is never
        ' overwritten. Otherwise CreateFile makes an empty database file at DatabaseFullPath,
        ' whose folder must already exist.
        If File.Exists(Me.DatabaseFullPath) Then
            Return True
        End If
        Try
            System.Data.SQLite.SQLiteConnection.CreateFile(Me.DatabaseFullPath)
            Return True
        Catch ex As Exception
            WriteFile(ex.Message)
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Runs one statement through the inner overload with a transaction, opening and closing the
    ''' connection only if this call had to open it; failures are logged together with the SQL text
    ''' and rethrown.
    ''' </summary>
    Public Function RunSqlIud(ByVal sSql As String) As Boolean Implements IAccSqliteInterFace.IDbInterFace.RunSqlIud
        Dim lRet As Boolean = False
        Dim bCanClose As Boolean = False
        Try
            bCanClose = OpenSmart()
            lRet = RunSqlIud(sSql, Connection, True)
            Return lRet
        Catch ex As Exception
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【RunSqlIud】" & vbCrLf & ex.Message & vbCrLf & sSql)
            CloseSmart(bCanClose)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(bCanClose)
        End Try
    End Function
    ''' <summary>
    ''' Executes sSql once on an open connection. With dUseTransaction the statement is committed on
    ''' success and rolled back on any error before the exception is rethrown. Returns True whenever
    ''' no exception occurs, whatever the number of affected rows.
    ''' </summary>
    Public Function RunSqlIud(ByVal sSql As String, ByVal dCon As SQLiteConnection, Optional ByVal dUseTransaction As Boolean = False) As Boolean
        Dim sqliteCmd As SQLiteCommand = Nothing
        Dim sqliteTran As SQLiteTransaction = Nothing
        Try
            sqliteCmd = New SQLiteCommand(sSql, dCon)
            ' The transaction begins after the command is built but before it runs, so the
            ' statement executes inside it.
            If dUseTransaction Then sqliteTran = dCon.BeginTransaction
            sqliteCmd.CommandType = CommandType.Text
            sqliteCmd.ExecuteNonQuery()
            If sqliteTran IsNot Nothing Then sqliteTran.Commit()
            Return True
        Catch ex As Exception
            If sqliteTran IsNot Nothing Then sqliteTran.Rollback()
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【RunSqlIud】" & vbCrLf & ex.Message & vbCrLf & sSql)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If sqliteTran IsNot Nothing Then sqliteTran.Dispose()
            If sqliteCmd IsNot Nothing Then sqliteCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Scalar lookup wrapper: opens the connection if needed and returns the first column of the
    ''' first row as text, shaped by sMode as in the inner overload.
    ''' </summary>
    Public Function RunOneOne(ByVal sSql As String, Optional ByVal sMode As String = "V") As String Implements IAccSqliteInterFace.IDbInterFace.RunOneOne
        Dim sReturn As String = ""
        Dim bCanClose As Boolean = False
        Try
            bCanClose = OpenSmart()
            sReturn = RunOneOne(sSql, Connection, sMode)
            Return sReturn
        Catch ex As Exception
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【RunSqlIud】" & vbCrLf & ex.Message & vbCrLf & sSql)
            CloseSmart(bCanClose)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(bCanClose)
        End Try
    End Function
    ''' <summary>
    ''' Returns the value from ExecuteScalar as a string. Mode "V" turns a missing row or a NULL
    ''' into "". Mode "N" turns them into 0 and formats the number with Str, whose leading sign
    ''' space is then trimmed, so 42 gives "42" and no row gives "0".
    ''' </summary>
    Public Function RunOneOne(ByVal sSql As String, ByVal dCon As SQLiteConnection, Optional ByVal sMode As String = "V") As String
        Dim sqliteCmd As SQLiteCommand = Nothing
        Try
            sqliteCmd = New SQLiteCommand(sSql, dCon)
            sqliteCmd.CommandType = CommandType.Text
            ' A timeout of 0 lets the command run without a time limit.
            sqliteCmd.CommandTimeout = 0
            Dim vReturn As Object = sqliteCmd.ExecuteScalar()
            If sMode = "V" Then
                If IsDBNull(vReturn) Then
                    vReturn = ""
                End If
                If IsNothing(vReturn) Then
                    vReturn = ""
                End If
            End If
            If sMode = "N" Then
                If IsDBNull(vReturn) Then
                    vReturn = 0
                End If
                If IsNothing(vReturn) Then
                    vReturn = 0
                End If
                vReturn = Trim(Str(vReturn))
            End If
            RunOneOne = vReturn

            ' A Nothing result is mapped to "", so callers comparing the text, such as
            ' CheckTableExist, never receive Nothing.
            If IsNothing(RunOneOne) Then
                RunOneOne = ""
            End If
            sqliteCmd.Dispose()
            sqliteCmd = Nothing
            Return RunOneOne

        Catch ex As Exception
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【RunSqlIud】" & vbCrLf & ex.Message & vbCrLf & sSql)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If sqliteCmd IsNot Nothing Then sqliteCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Looks up the name in sqlite_master ignoring case, with single quotes doubled inside the
    ''' literal. The query yields 'Y' when the table exists and no row otherwise, and RunOneOne
    ''' turns no row into "".
    ''' </summary>
    Public Function CheckTableExist(ByVal sTableName As String) As Boolean Implements IAccSqliteInterFace.IDbInterFace.CheckTableExist
        Dim sRet As String = ""
        Dim sSql As String = "select 'Y' from sqlite_master where type='table' and upper(name)=upper('" & Replace(sTableName, "'", "''") & "') order by name"
        sRet = RunOneOne(sSql)
        If sRet = "Y" Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Same lookup for an index, matched on both the owning table and the index name, ignoring
    ''' case.
    ''' </summary>
    Public Function CheckIndexExist(ByVal sTableName As String, ByVal sIndexName As String) As Boolean
        Dim sRet As String = ""
        Dim sSql As String = "select 'Y' from sqlite_master where type='index' and upper(tbl_name)=upper('" & Replace(sTableName, "'", "''") & "') and upper(name)=upper('" & Replace(sIndexName, "'", "''") & "') order by name"
        sRet = RunOneOne(sSql)
        If sRet = "Y" Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Returns all table names in name order as one comma list, e.g. "A,B"; an empty database gives
    ''' "".
    ''' </summary>
    Public Function getTables() As String Implements IAccSqliteInterFace.IDbInterFace.getTables
        Dim myTable As DataTable = GetDataTable("select * from sqlite_master where type='table' order by name")
        Dim sTables As String = ""
        Dim drow As DataRow
        For Each drow In myTable.Rows
            sTables += (drow("name") + ",")
        Next
        If sTables.Length > 0 Then
            sTables = Mid(sTables, 1, sTables.Length - 1)
        End If
        Return sTables
    End Function
    '批量执行dRunTable中的insert、update、delete语句
    Public Function RunSqlMore(ByVal dRunTable As DataTable) As Boolean Implements IAccSqliteInterFace.IDbInterFace.RunSqlMore
        ' Runs every statement of the batch in one transaction through the inner overload, opening
        ' the connection if needed; failures are logged and rethrown.
        Dim lRet As Boolean = False
        Dim bCanClose As Boolean = False
        Try
            bCanClose = OpenSmart()
            lRet = RunSqlMore(dRunTable, Connection, True)
            Close()
            Return lRet
        Catch ex As Exception
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【RunSqlMore】Shared" & vbCrLf & ex.Message)
            CloseSmart(bCanClose)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(bCanClose)
        End Try
    End Function

    ''' <summary>
    ''' Executes column 0 of each row, in table order, on one reused command. With dUseTransaction,
    ''' a failing statement rolls back every earlier statement of the batch, and the log records the
    ''' failing SQL because sSql still holds it.
    ''' </summary>
    Public Function RunSqlMore(ByVal dRunTable As DataTable, ByVal dCon As SQLiteConnection, Optional ByVal dUseTransaction As Boolean = True) As Boolean
        Dim sqliteCmd As SQLiteCommand = Nothing
        ' Starts at 1 so the callback reports the statement about to run, e.g. (3/10) just before
        ' the third of ten statements.
        Dim ixRow As Integer = 1
        Dim kkCount As Integer = dRunTable.Rows.Count
        Dim sSql As String = ""
        Dim sqliteTran As SQLiteTransaction = Nothing
        Try
            sqliteCmd = New SQLiteCommand
            sqliteCmd.CommandType = CommandType.Text
            sqliteCmd.Connection = dCon
            If dUseTransaction Then sqliteTran = dCon.BeginTransaction
            For Each drow As DataRow In dRunTable.Rows
                If Me.setVposShowXx IsNot Nothing Then Me.setVposShowXx.Invoke("正在写入数据:" & dRunTable.TableName & "(" & ixRow.ToString & "/" & kkCount.ToString & ")")
                sSql = drow.Item(0)
                sqliteCmd.CommandText = sSql
                sqliteCmd.ExecuteNonQuery()
                ixRow = ixRow + 1
            Next
            If sqliteTran IsNot Nothing Then sqliteTran.Commit()
            Return True
        Catch ex As Exception
            If sqliteTran IsNot Nothing Then sqliteTran.Rollback()
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【RunSqlMove】Shared" & vbCrLf & ex.Message & vbCrLf & sSql)

            Throw New ApplicationException(ex.Message, ex)
        Finally
            If sqliteCmd IsNot Nothing Then sqliteCmd.Dispose()
            If sqliteTran IsNot Nothing Then sqliteTran.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Deletes all rows of the named table but keeps its structure. The name is inserted as it is,
    ''' so it must be a valid identifier. RunOneOne is used only to execute the statement, and its
    ''' result is ignored.
    ''' </summary>
    Public Sub truncataTable(ByVal sTabname As String)
        Dim sdel As String = "delete from @TABLENAME@"
        sdel = Replace(sdel, "@TABLENAME@", sTabname)
        Me.RunOneOne(sdel, "V")
    End Sub
    ''' <summary>
    ''' Opens the connection if needed and runs the check and the chosen branch in one transaction
    ''' through CheckAndRun. The result is True when the check found a row and False when it did
    ''' not.
    ''' </summary>
    Public Function checkAndRun(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String) As Boolean Implements IAccSqliteInterFace.IDbInterFace.checkAndRun
        Dim lRet As Boolean = False
        Dim bCanClose As Boolean = False
        Try
            bCanClose = OpenSmart()
            lRet = CheckAndRun(sSqlCheck, sSqlHaveRun, sSqlNoHaveRun, Connection, True)
            Return lRet
        Catch ex As Exception
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【CheckAndRun】" & vbCrLf & ex.Message & vbCrLf & sSqlHaveRun & vbCrLf & sSqlNoHaveRun)
            CloseSmart(bCanClose)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(bCanClose)
        End Try
    End Function
    ''' <summary>
    ''' Runs sSqlCheck and decides by whether it returned any row. When it did, sSqlHaveRun runs and
    ''' the result is True; otherwise sSqlNoHaveRun runs and the result is False. An empty branch
    ''' text is skipped without changing the result. With a transaction, the check and the branch
    ''' commit together, and a failure rolls back and rethrows.
    ''' </summary>
    Public Function CheckAndRun(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String, ByVal dCon As SQLiteConnection, Optional ByVal dUseTransaction As Boolean = True) As Boolean
        Dim lRet As Boolean = False
        Dim sqliteCmd As SQLiteCommand = Nothing
        Dim lHave As Boolean
        Dim sqliteRead As SQLiteDataReader = Nothing
        Dim sqliteTran As SQLiteTransaction = Nothing
        Try
            sqliteCmd = New SQLiteCommand
            sqliteCmd.CommandText = sSqlCheck
            sqliteCmd.Connection = dCon
            '开启事务
            If dUseTransaction Then sqliteTran = dCon.BeginTransaction

            ' SingleRow is enough because only the presence of a row matters, not its values.
            sqliteRead = sqliteCmd.ExecuteReader(CommandBehavior.SingleRow)
            If sqliteRead.HasRows Then
                lHave = True
            Else
                lHave = False
            End If
            ' The reader is closed before the same command object is given new text and executed
            ' again.
            sqliteRead.Close()
            sqliteRead = Nothing

            If lHave Then
                If sSqlHaveRun <> "" Then
                    sqliteCmd.CommandType = CommandType.Text
                    sqliteCmd.CommandTimeout = 0
                    sqliteCmd.CommandText = sSqlHaveRun
                    sqliteCmd.ExecuteNonQuery()
                End If
                lRet = True
            Else
                If sSqlNoHaveRun <> "" Then
                    sqliteCmd.CommandType = CommandType.Text
                    sqliteCmd.CommandTimeout = 0
                    sqliteCmd.CommandText = sSqlNoHaveRun
                    sqliteCmd.ExecuteNonQuery()
                End If
                lRet = False
            End If

            If sqliteTran IsNot Nothing Then sqliteTran.Commit()
            Return lRet
        Catch ex As Exception
            '回滚事务
            If sqliteTran IsNot Nothing Then sqliteTran.Rollback()
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【CheckAndRun】" & vbCrLf & ex.Message & vbCrLf & sSqlHaveRun & vbCrLf & sSqlNoHaveRun)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If sqliteCmd IsNot Nothing Then sqliteCmd.Dispose()
            If sqliteTran IsNot Nothing Then sqliteTran.Dispose()
        End Try
    End Function
    Private Function OpenAdoxSmart() As Boolean
        Dim lTf As Boolean = False
        If Me.isOpened = False Then
            Me.Open()
            lTf = True
        End If
        Return lTf
    End Function
    Private Sub CloseAdoxSmart(ByVal dCanClose As Boolean)
        If dCanClose Then Me.Close()
    End Sub
    ''' <summary>
    ''' Opens the connection only when it is not open, and returns True in that case to tell the
    ''' caller it owns the connection and must close it. A nested call on an already open connection
    ''' gets False, so its CloseSmart leaves the outer caller's connection open.
    ''' </summary>
    Private Function OpenSmart() As Boolean
        Dim lTf As Boolean = False
        If Me.isOpened = False Then
            Me.Open()
            lTf = True
        End If
        Return lTf
    End Function
    Private Sub CloseSmart(ByVal dCanClose As Boolean)
        ' Closes only when the matching OpenSmart call returned True.
        If dCanClose Then Me.Close()
    End Sub
    '批量执行dRunTable中的insert、update、delete语句
    Public Function CheckAndRunMore(ByVal dCheckRunTable As DataTable) As Boolean Implements IAccSqliteInterFace.IDbInterFace.CheckAndRunMore
        ' Runs the whole batch in one transaction through the inner overload, which reports
        ' failure by returning False rather than by throwing.
        Dim lRet As Boolean = False
        Dim bCanClose As Boolean = False
        Try
            bCanClose = OpenSmart()
            lRet = CheckAndRunMore(dCheckRunTable, Connection, True)
            Return lRet
        Catch ex As Exception
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【CheckAndRunMove】Shared" & vbCrLf & ex.Message)
            CloseSmart(bCanClose)
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseSmart(bCanClose)
        End Try
    End Function

    ''' <summary>
    ''' For each row, runs the check query and then the SqlHaveRun or SqlNoHaveRun text, exactly as
    ''' CheckAndRun does for a single triple, all on one command and one transaction. A failure on
    ''' any row rolls back all rows, logs that row's three texts and returns False. A DBNull in any
    ''' of the three columns fails the string assignment and so fails the whole batch.
    ''' </summary>
    Public Function CheckAndRunMore(ByVal dCheckRunTable As DataTable, ByVal dCon As SQLiteConnection, Optional ByVal dUseTransaction As Boolean = True) As Boolean
        Dim sqliteCmd As SQLiteCommand = Nothing
        Dim lHave As Boolean
        Dim sSql As String = ""
        Dim sqliteRead As SQLiteDataReader = Nothing
        Dim sCheckSql As String = ""
        Dim sHaveRunSql As String = ""
        Dim sNoHaveRunSql As String = ""
        Dim kcount As Integer = 0

        Dim sqliteTran As SQLiteTransaction = Nothing
        Try
            sqliteCmd = New SQLiteCommand
            sqliteCmd.Connection = dCon
            If dUseTransaction Then sqliteTran = dCon.BeginTransaction
            For Each dr As DataRow In dCheckRunTable.Rows
                kcount = kcount + 1
                sCheckSql = dr.Item("sqlcheck")
                sHaveRunSql = dr.Item("SqlHaveRun")
                sNoHaveRunSql = dr.Item("SqlNoHaveRun")

                sqliteCmd.CommandText = sCheckSql
                sqliteRead = sqliteCmd.ExecuteReader(CommandBehavior.SingleRow)
                If sqliteRead.HasRows Then
                    lHave = True
                Else
                    lHave = False
                End If
                ' The reader must be closed before the command is reused for the branch statement
                ' or the next check.
                sqliteRead.Close()

                If lHave Then
                    If sHaveRunSql <> "" Then
                        sqliteCmd.CommandType = CommandType.Text
                        sqliteCmd.CommandTimeout = 0
                        sqliteCmd.CommandText = sHaveRunSql
                        sqliteCmd.ExecuteNonQuery()
                    End If

                Else

                    If sNoHaveRunSql <> "" Then
                        sqliteCmd.CommandType = CommandType.Text
                        sqliteCmd.CommandTimeout = 0
                        sqliteCmd.CommandText = sNoHaveRunSql
                        sqliteCmd.ExecuteNonQuery()
                    End If
                End If
                ' Progress counts completed rows, e.g. 2/5 after the second of five.
                If Me.setVposShowXx IsNot Nothing Then Me.setVposShowXx.Invoke("正在同步:" & kcount.ToString & "/" & dCheckRunTable.Rows.Count.ToString)
            Next
            If sqliteTran IsNot Nothing Then sqliteTran.Commit()
            CheckAndRunMore = True
        Catch ex As Exception
            If sqliteTran IsNot Nothing Then sqliteTran.Rollback()
            WriteFile("◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆")
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            WriteFile("【CheckAndRunMove】Shared" & vbCrLf & ex.Message & vbCrLf & "check:" & sCheckSql & vbCrLf & "HaveRun:" & sHaveRunSql & vbCrLf & "NoRun:" & sNoHaveRunSql)
            WriteFile("◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆")
            CheckAndRunMore = False
        Finally
            ' Closes a reader left open by an exception thrown between ExecuteReader and Close.
            If sqliteRead IsNot Nothing Then
                sqliteRead.Close()
                sqliteRead = Nothing
            End If
            If sqliteCmd IsNot Nothing Then sqliteCmd.Dispose()
            If sqliteTran IsNot Nothing Then sqliteTran.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Replaces only the stored Xs folder; Path and DbName follow it on the next SetMode or Sync
    ''' call.
    ''' </summary>
    Public Sub xsPath(ByVal sPath As String)
        _XsPath = sPath

    End Sub
    ''' <summary>
    ''' Brings the main data file's schema in line with the XML structure. It points Path and DbName
    ''' at the main file, reads the Structure and Indexs tables, and for each distinct table name
    ''' syncs the columns and then the indexes. Path and DbName are left pointing at that file
    ''' afterwards, and errors are shown in a message box instead of being thrown.
    ''' </summary>
    Public Sub SyncMdbXsShared_Lite() Implements IAccSqliteInterFace.IDbInterFace.SyncMdbXsShared_Lite
        If Not My.Computer.FileSystem.FileExists(_Stru_Index_File) Then
            Exit Sub
        End If
        Dim oSet As New DataSet
        Me.Path = _DataPath
        Me.DbName = _DataName
        oSet.ReadXml(Stru_Index_File)
        Dim oTable As DataTable = oSet.Tables("Structure")
        Dim oTableIndex As DataTable = oSet.Tables("Indexs")

        Dim sAllTable As String = ""
        Dim lClose As Boolean = False
        Try
            lClose = OpenSmart()
            ' Table names come from consecutive rows, so the structure rows must be grouped by
            ' table for each name to appear only once.
            sAllTable = GetNameGroup(oTable, "Table_name")

            Me.CreateDB()
            For Each sTable As String In sAllTable.Split(",")
                SyncTable(oTable, sTable)
                SyncIndex(oTableIndex, sTable)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CloseSmart(lClose)
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence as SyncMdbXsShared_Lite, but aimed at the shared file in the Xs folder; Path
    ''' and DbName stay set to it afterwards.
    ''' </summary>
    Public Sub SyncMdbXsShared() Implements IAccSqliteInterFace.IDbInterFace.SyncMdbXsShared
        If Not My.Computer.FileSystem.FileExists(_Stru_Index_File) Then
            Exit Sub
        End If
        Path = _XsPath
        DbName = "XsShared.mdb"
        Dim oSet As New DataSet
        oSet.ReadXml(Stru_Index_File)
        Dim oTable As DataTable = oSet.Tables("Structure")
        Dim oTableIndex As DataTable = oSet.Tables("Indexs")

        Dim sAllTable As String = ""
        Dim lClose As Boolean = False
        Try
            lClose = OpenSmart()
            sAllTable = GetNameGroup(oTable, "Table_name")

            Me.CreateDB()
            For Each sTable As String In sAllTable.Split(",")
                SyncTable(oTable, sTable)
                SyncIndex(oTableIndex, sTable)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CloseSmart(lClose)
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence, aimed at the Xs file named in MakeOtherPath.
    ''' </summary>
    Public Sub SyncMdbXs() Implements IAccSqliteInterFace.IDbInterFace.SyncMdbXs
        If Not My.Computer.FileSystem.FileExists(_Stru_Index_File) Then
            Exit Sub
        End If
        Path = _XsPath
        DbName = Replace(_XsName, "-", "")
        Dim oSet As New DataSet
        oSet.ReadXml(Stru_Index_File)
        Dim oTable As DataTable = oSet.Tables("Structure")
        Dim oTableIndex As DataTable = oSet.Tables("Indexs")

        Dim sAllTable As String = ""
        Dim lClose As Boolean = False
        Try
            lClose = OpenSmart()
            sAllTable = GetNameGroup(oTable, "Table_name")

            Me.CreateDB()
            For Each sTable As String In sAllTable.Split(",")
                SyncTable(oTable, sTable)
                SyncIndex(oTableIndex, sTable)
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            CloseSmart(lClose)
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing when the table does not exist or the structure has no index rows for it.
    ''' Otherwise it loads the table's current indexes once, then for each structure row keeps,
    ''' rebuilds or creates the index according to CheckIndexAndModify. Structure rows need the
    ''' columns index_name, fields, primary and unique; an error is logged and ends the loop.
    ''' </summary>
    Public Sub SyncIndex(ByVal dIndexTable As DataTable, ByVal sTableName As String) Implements IAccSqliteInterFace.IDbInterFace.SyncIndex
        If Not CheckTableExist(sTableName) Then Exit Sub
        ' The name is placed in a DataTable filter, where text comparison follows the table's
        ' CaseSensitive setting, which is false by default.
        Dim aRows() As DataRow = dIndexTable.Select("table_name='" & sTableName & "'")
        If aRows.Length <= 0 Then Exit Sub
        Dim sIndex_Name As String = ""
        Dim sFields As String = ""
        Dim sPrimary As String = ""
        Dim sunique As String = ""
        Dim sIfCheck As String = ""

        Dim lClose As Boolean = False
        Try
            lClose = OpenSmart()
            ' Must run before the loop, because CheckIndexAndModify compares against this
            ' snapshot, and the snapshot is not refreshed after the drops and creates below.
            FillTableIndexsList(sTableName)
            For Each drow As DataRow In aRows
                sIndex_Name = drow("index_name")
                sFields = drow("fields")
                sPrimary = drow("primary")
                sunique = drow("unique")

                If CheckIndexExist(sTableName, sIndex_Name) Then
                    sIfCheck = CheckIndexAndModify(sTableName, sIndex_Name, sFields, sPrimary, sunique)
                    ' A mismatched index is dropped and then recreated from the structure row, unless
                    ' the row has no fields (a drop only). "NOHAVE" also leads to a create.
                    If sIfCheck = "DELETE" Then
                        RunSqlIud("drop index " & sIndex_Name)
                    End If
                    If sIfCheck <> "OK" And sFields <> "" Then
                        Me.addIndex(sTableName, sIndex_Name, sFields, sPrimary, sunique)
                    End If
                ElseIf sFields <> "" Then
                    Me.addIndex(sTableName, sIndex_Name, sFields, sPrimary, sunique)
                End If
            Next

        Catch ex As Exception
            WriteFile(ex.Message)
        Finally
            CloseSmart(lClose)
        End Try
    End Sub
    ''' <summary>
    ''' Builds CREATE INDEX, or CREATE UNIQUE INDEX when sIfUnique is "Y". For example,
    ''' ("Item","IxCode","Code,Name","N","Y") gives "CREATE UNIQUE INDEX IxCode On Item
    ''' (Code,Name)". sIfPrimary does not affect the statement.
    ''' </summary>
    Private Sub addIndex(ByRef sTableName As String, ByVal sIndexName As String, ByVal sFields As String, ByVal sIfPrimary As String, ByVal sIfUnique As String)
        Dim sIndexAdd As String = "create index "

        If sIfUnique = "Y" Then
            sIndexAdd = "CREATE UNIQUE INDEX " & sIndexName & " On " & sTableName & " (" & sFields & ")"
        Else
            sIndexAdd = "CREATE INDEX " & sIndexName & " On " & sTableName & " (" & sFields & ")"
        End If
        RunSqlIud(sIndexAdd)
    End Sub
    ''' <summary>
    ''' Returns "NOHAVE" when the snapshot lacks the index, "DELETE" when the structure row has no
    ''' fields or any snapshot row differs in primary flag, uniqueness or field list, and "OK"
    ''' otherwise. Fields are compared upper-cased against the comma list built by getIndexFields,
    ''' which has no spaces, so "code,name" matches an index on Code and Name but "Code, Name" does
    ''' not.
    ''' </summary>
    Private Function CheckIndexAndModify(ByVal sTableName As String, ByVal sIndexName As String, ByVal sFields As String, ByVal sIfPrimary As String, ByVal sIfUnique As String) As String
        Dim aXrows As DataRow() = Nothing
        ' Matches by index name across the snapshot, which holds only the table last passed to
        ' FillTableIndexsList.
        aXrows = _TableIndexsList.Select("index_name='" & sIndexName & "'")
        If aXrows.Length <= 0 Then
            'If its Nohave,add this index
            Return "NOHAVE"
        Else
            If sFields.Length <= 0 Then
                Return "DELETE"
            End If
            Dim spTrue As String = ""
            Dim spFalse As String = ""
            Dim ikg As Short = 0
            ' The flags become "TRUE" or "FALSE" so they can be compared with the text
            ' GetTablesIndex stored.
            spTrue = IIf(sIfPrimary = "Y", "TRUE", "FALSE")
            spFalse = IIf(sIfUnique = "Y", "TRUE", "FALSE")

            For Each mRow As DataRow In aXrows
                If UCase(mRow("isPk")) <> spTrue Then
                    Return "DELETE"
                End If
                If UCase(mRow("isOnly")) <> spFalse Then
                    Return "DELETE"
                End If
                If UCase(mRow("fields")) <> UCase(sFields).Trim Then
                    Return "DELETE"
                End If
                ikg = ikg + 1
            Next
            Return "OK"
        End If

    End Function
    ''' <summary>
    ''' Reuses the snapshot table when it exists and clears its rows, so the snapshot only ever
    ''' describes one table.
    ''' </summary>
    Public Sub FillTableIndexsList(ByVal sTableName As String)
        If _TableIndexsList Is Nothing Then
            CreateTableIndexsList()
        Else
            _TableIndexsList.Rows.Clear()
        End If
        GetTablesIndex(sTableName)
    End Sub
    Public Sub GetTablesIndex(ByVal sTableName As String)
        Dim myTable As DataTable = Me.getIndexInfos(sTableName)
        Dim sFields As String = ""
        Dim ixrow As DataRow = Nothing
        For Each drow As DataRow In myTable.Rows
            sFields = Me.getIndexFields(sTableName, drow("name"))
            ixrow = _TableIndexsList.NewRow
            ixrow("Table_Name") = sTableName
            ixrow("Index_Name") = drow("name")
            ixrow("Fields") = sFields
            ixrow("IsPk") = "FALSE"
            ixrow("IsOnly") = IIf(drow("Unique") = "1", "TRUE", "FALSE")
            ixrow("index") = "0"
            _TableIndexsList.Rows.Add(ixrow)
        Next
        _TableIndexsList.AcceptChanges()
        ixrow = Nothing

        myTable.Dispose()
    End Sub
    Public Function getIndexFields(ByVal sTableName As String, ByVal sIndex As String) As String
        Dim myTable As DataTable = GetDataTable("PRAGMA INDEX_info('" & Replace(sIndex, "'", "''") & "')")
        Dim sFields As String = ""
        For Each drow As DataRow In myTable.Rows
            sFields += (drow("name") + ",")
        Next
        If sFields.Length > 0 Then
            sFields = Mid(sFields, 1, sFields.Length - 1)
        End If
        Return sFields
    End Function
    ''' <summary>
    ''' Creates the table from its structure rows when it is missing, or adds missing columns when
    ''' it exists. A name starting with "F*" has every "F*" removed, e.g. "F*Stock" becomes "Stock",
    ''' and its field list is built from the columns of the DataTable passed in, not from its rows.
    ''' </summary>
    Public Sub SyncTable(ByVal sStructureTable As DataTable, ByVal sTableName As String) Implements IAccSqliteInterFace.IDbInterFace.SyncTable
        Dim sNewTableName As String = ""
        Dim sF As String = Mid(sTableName, 1, 2)
        sNewTableName = Replace(sTableName, "F*", "")

        Dim NewTable As DataTable = Nothing
        If sF = "F*" Then
            NewTable = make_Stur_By_Datatable(sStructureTable, sNewTableName)
        End If
        If sF <> "F*" Then
            If CheckTableExist(sNewTableName) Then
                CheckTableAndModify(sStructureTable, sNewTableName)
            Else
                CreateTableFromDataTable(sStructureTable, sNewTableName)
            End If
        Else
            If CheckTableExist(sNewTableName) Then
                CheckTableAndModify(NewTable, sNewTableName)
            Else
                CreateTableFromDataTable(NewTable, sNewTableName)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Describes the columns of dNewTable as structure rows for sTable_Name. Each column becomes a
    ''' field: String columns are typed Varchar and every other type NUMERIC, which getFieldType
    ''' later maps to Text and Numeric.
    ''' </summary>
    Private Function make_Stur_By_Datatable(ByVal dNewTable As DataTable, ByVal sTable_Name As String) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("table_name", GetType(System.String))
        dt.Columns.Add("field_Name", GetType(System.String))
        dt.Columns.Add("field_type", GetType(System.String))
        Dim srow As DataRow
        For Each dColumn As DataColumn In dNewTable.Columns
            srow = dt.NewRow
            srow("table_name") = sTable_Name
            srow("field_Name") = dColumn.ColumnName
            Dim strr As String = UCase(dColumn.DataType.ToString)
            If strr = UCase("System.String") Then
                srow("field_type") = "Varchar"
            Else
                srow("field_type") = "NUMERIC"
            End If
            dt.Rows.Add(srow)
        Next
        dt.AcceptChanges()
        Return dt
    End Function
    Public Function getFields(ByVal sTableName As String) As DataTable
        Dim dTable As DataTable = GetDataTable("PRAGMA table_info('" & Replace(sTableName, "'", "''") & "')")
        Return dTable
    End Function
    Public Function getIndexInfos(ByVal sTableName As String) As DataTable
        Dim dTable As DataTable = GetDataTable("PRAGMA index_List('" & Replace(sTableName, "'", "''") & "')")
        Return dTable
    End Function
    ''' <summary>
    ''' Only adds columns: for each structure field missing from the table it queues an ALTER
    ''' statement. Existing columns are never changed or dropped, so a type change in the structure
    ''' has no effect on an existing table.
    ''' </summary>
    Private Sub CheckTableAndModify(ByVal sStructureTable As DataTable, ByVal sTableName As String)
        Dim dTable As DataTable = getFields(sTableName)
        Dim aRows() As DataRow = Nothing
        Dim aNewRows() As DataRow = Nothing
        aNewRows = sStructureTable.Select("table_name='" & sTableName & "'")
        Dim sResult As String = ""
        For Each drow As DataRow In aNewRows
            ' Column presence is tested with a DataTable filter, which compares case-insensitively
            ' by default, just as SQLite treats column names.
            aRows = dTable.Select("name='" + drow("field_name") + "'")
            If aRows.Length <= 0 Then
                sResult += (addNewColumns(sTableName, drow) + ";")
            End If
        Next
        ' All ALTER statements are sent as one ";"-joined text, which relies on System.Data.SQLite
        ' executing every statement in a command text. With no column missing there is nothing to send
        ' (System.Data.SQLite 2.0.4 throws on an empty command text).
        If sResult <> "" Then RunSqlIud(sResult)
    End Sub
    ''' <summary>
    ''' Builds one CREATE TABLE in which every field is bracketed, typed, given a default and given
    ''' NOCASE collation. For example, a Varchar field Name yields "[Name] Text default ''  COLLATE
    ''' NOCASE". The last comma is cut before the list is wrapped in the statement.
    ''' </summary>
    Private Sub CreateTableFromDataTable(ByVal sStructureTable As DataTable, ByVal sTableName As String)
        Dim aNewRows() As DataRow = Nothing
        aNewRows = sStructureTable.Select("table_name='" & sTableName & "'")
        Dim sResult As String = ""
        For Each drow As DataRow In aNewRows
            sResult += ("[" & drow("field_Name") & "] " & getFieldType(drow("field_type")) & getDefaultValue(drow) & " COLLATE NOCASE ,")
        Next
        If sResult.Length > 0 Then
            sResult = Mid(sResult, 1, sResult.Length - 1)
        End If
        sResult = "create table " & sTableName & "(" & sResult & ")"
        RunSqlIud(sResult)
    End Sub
    ''' <summary>
    ''' Numeric fields default to 0 and all others to the empty string. The type is mapped by
    ''' getFieldType first, so "INT" arrives here as Numeric.
    ''' </summary>
    Private Function getDefaultValue(ByVal dRow As DataRow) As String
        Dim sFtype As String = getFieldType(dRow("field_type"))
        Dim sDefault As String = ""
        Select Case UCase(sFtype)
            Case "TEXT"
                sDefault = " default '' "
            Case "NUMERIC", "INT"
                sDefault = " default 0 "
            Case Else
                sDefault = " default '' "
        End Select
        Return sDefault
    End Function
    ''' <summary>
    ''' Maps structure types to SQLite type names, ignoring case: VARCHAR, NVARCHAR and CHAR become
    ''' Text, and NUMERIC and INT become Numeric. Any other name, e.g. "DATE", falls back to Text.
    ''' </summary>
    Private Function getFieldType(ByVal sType As String) As String
        Dim sFtype As String = "Text"
        Select Case UCase(sType)
            Case "VARCHAR", "NVARCHAR", "CHAR"
                sFtype = "Text"
            Case "NUMERIC", "INT"
                sFtype = "Numeric"
        End Select
        Return sFtype
    End Function

    ''' <summary>
    ''' Returns an ALTER TABLE ADD statement without running it, e.g. "alter table Item add [Price]
    ''' Numeric COLLATE NOCASE ". No default is given, so rows already in the table hold NULL in the
    ''' new column.
    ''' </summary>
    Public Function addNewColumns(ByVal sTableName As String, ByVal dRow As DataRow) As String
        Dim sSql As String = "alter table " & sTableName & " add [" & dRow("field_name") & "] "
        Dim sFtype As String = getFieldType(dRow.Item("field_type"))
        sSql += sFtype & " COLLATE NOCASE "
        Return sSql
    End Function
    ''' <summary>
    ''' Collapses runs of equal names, ignoring case, into one comma list. Only adjacent duplicates
    ''' are removed, so rows A, a, B, A give "A,B,A". No rows gives "", which splits into a single
    ''' empty name in the Sync loops.
    ''' </summary>
    Public Function GetNameGroup(ByVal dTab As DataTable, ByVal sField As String) As String Implements IAccSqliteInterFace.IDbInterFace.GetNameGroup
        Dim sTableName As String = ""
        Dim sTableNameP As String = ""
        Dim sTable As String = ""

        For Each drow As DataRow In dTab.Rows
            sTable = drow(sField)
            If UCase(sTable) <> UCase(sTableNameP) Then
                sTableName = sTableName & sTable & ","
            End If
            sTableNameP = sTable
        Next
        If sTableName.Length > 0 Then
            sTableName = Mid(sTableName, 1, sTableName.Length - 1)
        End If
        Return sTableName
    End Function
    ''' <summary>
    ''' Inserts every row of dTab into sTableName in one transaction, building one INSERT per row
    ''' with the values written as literals. String columns are quoted after getStringValue removes
    ''' quotes and line breaks; other columns go through CNT, so a non-numeric value becomes 0. Any
    ''' failure rolls back all rows.
    ''' </summary>
    Public Function BulkFromDatatable(ByVal dTab As DataTable, ByVal sTableName As String, ByVal configPath As String) As Boolean Implements IAccSqliteInterFace.IDbInterFace.BulkFromDatatable
        Dim sIp As String = ""
        Dim sInsert As String = ""
        Dim sqliteCmd As SQLiteCommand
        Dim b As New StringBuilder
        Dim lClose As Boolean = False
        Dim nLen As Long = 0
        Dim nRow As Long = 0
        Dim sVal As String = ""
        ' Sized to hold one flag per column; Make_Insert fills the flags in column order.
        Dim bIsString() As Boolean = New Boolean(dTab.Columns.Count) {}
        Dim sFF As String = ","
        Dim mm As Integer = dTab.Rows.Count
        Dim sql As String = Make_Insert(sTableName, dTab, bIsString)
        Dim sqliteTran As SQLiteTransaction = Nothing
        sqliteCmd = New SQLiteCommand
        Try
            lClose = OpenSmart()
            sqliteTran = Connection.BeginTransaction
            sqliteCmd.Connection = Connection
            sqliteCmd.CommandType = CommandType.Text
            For Each drow As DataRow In dTab.Rows
                sIp = ""
                nRow = nRow + 1
                nLen = 0
                ' A fresh builder for each row; sIp starts empty so the first value has no leading
                ' comma.
                b = New StringBuilder()
                For Each dcolumn As DataColumn In dTab.Columns
                    If bIsString(nLen) Then
                        sVal = "'" & getStringValue(drow(dcolumn.ColumnName).ToString) & "'"
                        b.Append(sIp).Append(sVal)
                    Else
                        sVal = CNT(drow(dcolumn.ColumnName))
                        b.Append(sIp).Append(sVal)
                    End If
                    sIp = sFF
                    nLen = nLen + 1
                Next
                ' For example, columns Name (String) and Qty (Int32) with the values O'Neil and 3
                ' give "Insert into T([Name],[Qty]) values ('ONeil',3)".
                sInsert = sql + " values (" & b.ToString & ")"
                sqliteCmd.CommandText = sInsert
                sqliteCmd.ExecuteNonQuery()
            Next
            sqliteTran.Commit()
        Catch ex As Exception
            WriteFile("BUlkFromDatatable:" + ex.Message)
            If Not ex.InnerException Is Nothing Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            End If
            ' The error is logged and the transaction rolled back without rethrowing; the call then returns False.
            If sqliteTran IsNot Nothing Then sqliteTran.Rollback()
            Return False
        Finally
            CloseSmart(lClose)
            If sqliteCmd IsNot Nothing Then
                sqliteCmd.Dispose()
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns the column part of the INSERT, e.g. "Insert into T([A],[B])", and records in ColType
    ''' whether each column holds strings.
    ''' </summary>
    Public Function Make_Insert(ByVal sTabName As String, ByVal dTab As DataTable, ByRef ColType() As Boolean) As String
        Dim sT As String = ""
        Dim sFields As String = ""
        Dim ColCount As Short = dTab.Columns.Count - 1
        Dim k As Short
        Dim sField As String
        For k = 0 To ColCount
            ColType(k) = getColType(dTab.Columns(k).DataType)
            sField = "[" & dTab.Columns(k).ColumnName & "]"
            sFields = sFields & sField & ","
        Next
        If sFields.Length <> 0 Then
            sFields = Mid(sFields, 1, sFields.Length - 1)
        End If

        Return "Insert into " & sTabName & "(" & sFields & ")"
    End Function
    Public Function Compact_Big() As Boolean Implements IAccSqliteInterFace.IDbInterFace.Compact_Big
        Return True
    End Function
    Public Function Compact_MDB() As Boolean Implements IAccSqliteInterFace.IDbInterFace.Compact_MDB
        Return True
    End Function
    Public Function CheckDbHaveDataAndFix() As Boolean Implements IAccSqliteInterFace.IDbInterFace.CheckDbHaveDataAndFix
        Return True
    End Function
    ''' <summary>
    ''' Returns the value unchanged when IsNumeric accepts it and 0 otherwise. DBNull and Nothing
    ''' fail IsNumeric, so they also give 0; for example, "12.5" stays "12.5" and "abc" becomes 0.
    ''' </summary>
    Public Shared Function CNT(ByVal sCheck) As Object
        If Not IsNumeric(sCheck) Then Return 0
        If IsDBNull(sCheck) Or IsNothing(sCheck) Then Return 0
        Return sCheck
    End Function
    ''' <summary>
    ''' Prepares text to sit between single quotes in BulkFromDatatable by deleting double quotes,
    ''' single quotes, NUL, line feeds and carriage returns. A blank result becomes "-", so "  "
    ''' gives "-", while "it's" gives "its".
    ''' </summary>
    Private Function getStringValue(ByVal obj As Object) As String
        Dim sResult As String = obj.ToString
        sResult = IIf(IsDBNull(sResult), "-", sResult)
        If sResult.Contains(Chr(34)) Then
            sResult = Replace(sResult, Chr(34), "")
        End If
        If sResult.Contains(Chr(39)) Then
            sResult = ReplaceExp(sResult, "'", "")
        End If
        If sResult.Contains(Chr(0)) Then
            sResult = ReplaceExp(sResult, Chr(0), "")
        End If

        If sResult.Contains(Chr(10)) Then
            sResult = ReplaceExp(sResult, Chr(10), "")
        End If
        If sResult.Contains(Chr(13)) Then
            sResult = ReplaceExp(sResult, Chr(13), "")
        End If
        If sResult.Trim = "" Then
            sResult = "-"
        End If
        Return sResult
    End Function
    ''' <summary>
    ''' The call resolves to the shared Regex.Replace overload, so the instance built with an empty
    ''' pattern plays no part. patrn is read as a regular expression with case ignored, so
    ''' characters such as "." or "(" in it would need escaping.
    ''' </summary>
    Public Function ReplaceExp(ByVal srcstr, ByVal patrn, ByVal replStr) As String
        Dim reg As New Text.RegularExpressions.Regex("", Text.RegularExpressions.RegexOptions.IgnoreCase)
        ReplaceExp = reg.Replace(srcstr, patrn, replStr, Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function
    ''' <summary>
    ''' True only for System.String columns; BulkFromDatatable treats every other type as numeric.
    ''' </summary>
    Private Function getColType(ByVal otype As System.Type) As Boolean
        Dim sTName As String = UCase(otype.ToString)
        Select Case sTName
            Case UCase("SYSTEM.STRING")
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Appends the text as one line to ApplicationBase\Log\yyyyMMdd\yyyyMMdd.Log, creating the
    ''' day's folder first; any mode other than "APP" overwrites the file instead. Errors while
    ''' logging are swallowed, so logging never throws into the code that is reporting a failure.
    ''' </summary>
    Public Sub WriteFile(ByVal sString As String, Optional ByVal sMode As String = "APP")
        Dim sFileName As String = ""
        Dim sTw As StreamWriter = Nothing
        Dim ex As Exception
        Try
            sFileName = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd") & "\" & Format(Date.Now, "yyyyMMdd") & ".Log"
            If Not Directory.Exists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd")) Then
                Directory.CreateDirectory(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd"))
            End If

            If sMode = "APP" Then
                sTw = New StreamWriter(sFileName, True, System.Text.Encoding.Default)
            Else
                sTw = New StreamWriter(sFileName, False, System.Text.Encoding.Default)
            End If

            sTw.WriteLine(sString)
        Catch ex

        Finally
            If sTw IsNot Nothing Then
                sTw.Close()
                sTw.Dispose()
                sTw = Nothing
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Read by SetMode: in SharedXs mode it selects the main data file instead of the shared Xs
    ''' file.
    ''' </summary>
    Private _isLite As Boolean = False
    Public Property isLite() As Boolean Implements IAccSqliteInterFace.IDbInterFace.isLite
        Get
            Return _isLite
        End Get
        Set(ByVal value As Boolean)
            _isLite = value
        End Set
    End Property
    Private _password As String = ""
    Public Property dbPassWord() As String Implements IAccSqliteInterFace.IDbInterFace.dbPassWord
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property
    Private _dbUser As String = ""
    Public Property dbUser() As String Implements IAccSqliteInterFace.IDbInterFace.dbUser
        Get
            Return _dbUser
        End Get
        Set(ByVal value As String)
            _dbUser = value
        End Set
    End Property

End Class
