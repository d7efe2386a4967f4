Imports System.Threading
Imports System.Data.Common
Imports System.Text
Imports System.Data.SqlClient
Imports System.IO
Imports IAccSqliteInterFace
<Serializable()> _
Partial Public Class DbHelper
    Implements IDisposable
    Implements IDbInterFace
    Private o_Mode As IAccSqliteInterFace.E_SetMode 
    Public _setVposShowXx as d_ShowPosXx
    Private ssLogFile As String = "" 
    Private _isLite As Boolean = False 
    Private _Stru_Index_File As String
    Private _path As String = ""
    Private _DbName As String = ""
#Region "从数据库得到 数据结构和索引 目前使用的是sqlserver2005 ,如果需要升级,需要修改本节函数 "
    ''' <summary>
    ''' Opens one connection for both lookups and returns a DataSet named STRU_AND_INDEX whose first
    ''' table is T_Indexs (from sp_helpindex) and whose second is T_Structure (from the fielddesc
    ''' table), so callers can rely on Tables(0) and Tables(1). Any failure is rethrown as an
    ''' ApplicationException with the original as InnerException. The Finally block closes the
    ''' connection even after the Return has run.
    ''' </summary>
    Public Function GetTableStrusAndIndexs(ByVal sTableNames As String) As DataSet
        Dim mCon As New Mydb(Me.DatabaseFullPath)
        Dim myStruInd As New DataSet
        Try
            myStruInd.DataSetName = "STRU_AND_INDEX"
            mCon.OpenDBConnection()
            ' Index rows are added first, so the order of these two calls decides which position
            ' each table takes in the DataSet; swapping them swaps Tables(0) and Tables(1) for
            ' every caller.
            myStruInd.Tables.Add(Me.GetTablesIndexsK(sTableNames, mCon.Connection))
            myStruInd.Tables.Add(Me.GetTableStructuresK(sTableNames, mCon.Connection))
            Return myStruInd
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCon Is Nothing Then
                mCon.CloseDBConnection()
                mCon = Nothing
            End If
        End Try


    End Function
    ''' <summary>
    ''' Builds the empty index schema that GetTablesIndexsK and GetTablesIndexs fill. Every column
    ''' is text. After GetOneTableIndexs runs, clustered, unique and primary each hold "Y" or "N",
    ''' and fields keeps the key list exactly as sp_helpindex reports it.
    ''' </summary>
    Private Function CreateIndexTable() As DataTable
        Dim mIndex As New DataTable
        mIndex.Columns.Add("table_name", GetType(String))
        mIndex.Columns.Add("index_name", GetType(String))
        mIndex.Columns.Add("clustered", GetType(String))
        mIndex.Columns.Add("unique", GetType(String))
        mIndex.Columns.Add("primary", GetType(String))
        mIndex.Columns.Add("fields", GetType(String))

        ' T_Indexs is the name callers see for this table inside the STRU_AND_INDEX DataSet.
        mIndex.TableName = "T_Indexs"
        Return mIndex
    End Function
    ''' <summary>
    ''' Builds the empty field-list schema. Filling it through an adapter appends rows, and with the
    ''' adapter's default schema handling it also adds any extra selected column, such as varlength
    ''' in GetTableStructuresK.
    ''' </summary>
    Private Function CreateStructureTable() As DataTable
        Dim mTabField As New DataTable
        mTabField.Columns.Add("table_name", GetType(String))
        mTabField.Columns.Add("field_name", GetType(String))
        mTabField.Columns.Add("field_Type", GetType(String))
        mTabField.TableName = "T_Structure"
        Return mTabField
    End Function
    ''' <summary>
    ''' Runs sp_helpindex once per comma-separated name over a connection the caller has already
    ''' opened and still owns, and appends every index to one T_Indexs table. Names are not trimmed,
    ''' so "A, B" queries "A" and " B".
    ''' </summary>
    Private Function GetTablesIndexsK(ByVal sTableNames As String, ByVal mCon As SqlClient.SqlConnection) As DataTable
        Dim sArr_TabN() As String = sTableNames.Split(",")
        Dim sOneTableName As String
        Dim mReturnIndex As DataTable = CreateIndexTable()
        Try

            ' Each call appends to the same table, so "orders,items" yields the indexes of orders
            ' followed by those of items. If the second call fails, the partly filled table is
            ' lost because the exception is rethrown.
            For Each sOneTableName In sArr_TabN
                GetOneTableIndexs(sOneTableName, mReturnIndex, mCon)
            Next
            Return mReturnIndex
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Gives the same result as GetTablesIndexsK but opens its own connection from DatabaseFullPath
    ''' and closes it in Finally, so callers pass only the comma-separated table names.
    ''' </summary>
    Public Function GetTablesIndexs(ByVal sTableNames As String) As DataTable
        Dim sArr_TabN() As String = sTableNames.Split(",")
        Dim sOneTableName As String
        Dim mReturnIndex As DataTable = CreateIndexTable()
        Dim mCon As New Mydb(Me.DatabaseFullPath)
        Try
            mCon.OpenDBConnection()
            For Each sOneTableName In sArr_TabN
                GetOneTableIndexs(sOneTableName, mReturnIndex, mCon.Connection)
            Next
            Return mReturnIndex
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCon Is Nothing Then
                mCon.CloseDBConnection()
                mCon = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Reads the sp_helpindex output for one table and turns each index into one row. Column 0 is
    ''' the index name, column 1 the description and column 2 the key list. The three flags start at
    ''' "N" and are raised from the uppercased description text.
    ''' </summary>
    Private Sub GetOneTableIndexs(ByVal sTabName As String, ByRef dFillTable As DataTable, ByVal dCon As SqlConnection)
        Dim mCommand As SqlCommand = Nothing
        Dim mDread As SqlDataReader = Nothing
        Dim mNewRow As DataRow = Nothing

        Dim sName, sDesc, sKeys As String

        Try

            'primaries,unique,clustered

            mCommand = New SqlCommand("sp_helpindex", dCon)
            ' The procedure is called by name with @objname as an NVarChar parameter, so the table
            ' name is passed as a value and is not spliced into SQL text.
            mCommand.CommandType = CommandType.StoredProcedure
            ' A timeout of 0 lets the call wait without limit instead of using the 30-second
            ' default.
            mCommand.CommandTimeout = 0
            mCommand.Parameters.Add(New SqlParameter("@objname", SqlDbType.NVarChar))
            mCommand.Parameters("@objname").Value = sTabName
            mDread = mCommand.ExecuteReader
            While mDread.Read
                sName = mDread.Item(0).ToString
                ' Uppercasing lets the tests below work on descriptions in any letter case.
                sDesc = UCase(mDread.Item(1).ToString)
                sKeys = mDread.Item(2).ToString
                mNewRow = dFillTable.NewRow
                ' Lookups by column name fall back to a case-insensitive match, so "Table_name"
                ' and "CLUSTERED" reach the lower-case columns defined in CreateIndexTable.
                mNewRow.Item("Table_name") = sTabName
                mNewRow.Item("index_name") = sName
                mNewRow.Item("fields") = sKeys
                mNewRow.Item("clustered") = "N"
                mNewRow.Item("unique") = "N"
                mNewRow.Item("primary") = "N"
                ' StartsWith rather than Contains keeps "nonclustered, unique located on PRIMARY"
                ' at clustered = "N", while "clustered, unique, primary key located on PRIMARY"
                ' sets all three flags to "Y".
                If sDesc.StartsWith("CLUSTERED") Then
                    mNewRow.Item("CLUSTERED") = "Y"
                End If
                If sDesc.Contains("UNIQUE") Then
                    mNewRow.Item("UNIQUE") = "Y"
                End If
                ' The test needs "PRIMARY KEY", so the filegroup text "located on PRIMARY" alone
                ' does not mark an index as primary.
                If sDesc.Contains("PRIMARY KEY") Then
                    mNewRow.Item("PRIMARY") = "Y"
                End If

                dFillTable.Rows.Add(mNewRow)
            End While
            ' AcceptChanges leaves all rows Unchanged, so a later adapter Update over this table
            ' sends nothing back to the server.
            dFillTable.AcceptChanges()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            If Not mDread Is Nothing Then
                mDread.Close()
                mDread = Nothing
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Fills T_Structure for each comma-separated name by selecting from the fielddesc table over
    ''' the caller's open connection. Unlike GetTableStructures, it also selects length as
    ''' varlength, which becomes a fourth column of the returned table.
    ''' </summary>
    Private Function GetTableStructuresK(ByVal sTableNames As String, ByVal mCon As SqlClient.SqlConnection) As DataTable

        Dim sArr_TabN() As String = sTableNames.Split(",")
        Dim mReturnStru As DataTable = CreateStructureTable()
        Dim mWork As DataTable = Nothing
        Dim sOneTabName As String
        Dim sArr_TabNames() As String = sTableNames.Split(",")
        Try

            For Each sOneTabName In sArr_TabNames
                ' The name is embedded as a string literal with single quotes doubled, so a name
                ' like O'Neil becomes 'O''Neil' and stays one literal. GetDataTable then appends
                ' the matching rows to mReturnStru.
                GetDataTable("select table_name,field_name,type as field_type, length AS varlength from fielddesc where table_name='" & Replace(sOneTabName, "'", "''") & "'", mReturnStru, mCon)
                 
            Next
            Return mReturnStru

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Public counterpart of GetTableStructuresK. It opens and closes its own connection and
    ''' returns only table_name, field_name and field_type, which match CreateStructureTable
    ''' exactly.
    ''' </summary>
    Public Function GetTableStructures(ByVal sTableNames As String) As DataTable

        Dim sArr_TabN() As String = sTableNames.Split(",")
        Dim mReturnStru As DataTable = CreateStructureTable()
        Dim mWork As DataTable = Nothing
        Dim sOneTabName As String
        Dim sArr_TabNames() As String = sTableNames.Split(",")
        Dim mCon As New Mydb(Me.DatabaseFullPath)
        Try
            mCon.OpenDBConnection()
            For Each sOneTabName In sArr_TabNames
                ' Rows for all names land in one table in list order. A name with no entries in
                ' fielddesc contributes no rows and raises no error.
                GetDataTable("select table_name,field_name,type as field_type from fielddesc where table_name='" & Replace(sOneTabName, "'", "''") & "'", mReturnStru, mCon.Connection)

            Next
            Return mReturnStru
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCon Is Nothing Then
                mCon.CloseDBConnection()
                mCon = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Appends query results to the table passed in, using the caller's connection. Statements
    ''' rejected by isSqlOK throw. Statements that ValidQuery flags as INSERT, UPDATE or DELETE are
    ''' skipped without an error and leave dTab as it was.
    ''' </summary>
    Private Sub GetDataTable(ByVal sSql As String, ByRef dTab As DataTable, ByVal dcon As SqlClient.SqlConnection)
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mAdp As SqlClient.SqlDataAdapter = Nothing
        Try
            mAdp = New SqlClient.SqlDataAdapter(sSql, dcon)
            If ValidQuery(sSql) Then
                ' Fill appends to the rows dTab already has instead of replacing them; the
                ' table-list loops above rely on this to merge several tables' results.
                mAdp.Fill(dTab)
            End If
            mAdp.Dispose()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mAdp Is Nothing Then
                mAdp.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies every row of dTab into FilldTab with ImportRow, which keeps each row's values and row
    ''' state; columns are matched by name against FilldTab's schema. Nothing happens when either
    ''' table is Nothing.
    ''' </summary>
    Public Sub FillDataTable(ByRef FilldTab As DataTable, ByVal dTab As DataTable, Optional ByVal dAcceptChanges As Boolean = True)
        If (FilldTab Is Nothing) Or (dTab Is Nothing) Then
            Exit Sub
        End If
        Dim dHaveRecord As Boolean = False
        For Each dRow As DataRow In dTab.Rows
            FilldTab.ImportRow(dRow)
            dHaveRecord = True
        Next
        ' AcceptChanges runs only when at least one row was imported and the caller did not pass
        ' False. An empty source leaves FilldTab's pending changes alone, and passing False keeps
        ' the imported rows in their copied state for a later Update.
        If dHaveRecord Then
            If dAcceptChanges Then
                FilldTab.AcceptChanges()
            End If
        End If


    End Sub
#End Region
    ''' <summary>
    ''' Builds the one-column command list that RunSqlMore and RunSqlMoreCommit consume. Those
    ''' methods read column 0 of each row, so any table whose first column holds the SQL text also
    ''' works.
    ''' </summary>
    Public Function CreateRunSqlTable() As DataTable Implements IDbInterFace.CreateRunSqlTable
        Dim mTableRunSql As New DataTable
        mTableRunSql.Columns.Add("RunSql", GetType(String))
        Return mTableRunSql
    End Function
    ''' <summary>
    ''' Builds the three-column table that addCheckAndRunTable fills and CheckAndRunMore walks. A
    ''' caller may add a "mark" column to receive each row's check result.
    ''' </summary>
    Public Function CreateCheckAndRunTable() As DataTable Implements IDbInterFace.CreateCheckAndRunTable
        Dim mCheckRunTable As New DataTable
        mCheckRunTable.TableName = "CheckAndRunMore"
        mCheckRunTable.Columns.Add("SqlCheck", GetType(String))
        mCheckRunTable.Columns.Add("SqlHaveRun", GetType(String))
        mCheckRunTable.Columns.Add("SqlNoHaveRun", GetType(String))
        Return mCheckRunTable

    End Function

    ''' <summary>
    ''' Adds one check/action row. The update text goes to SqlHaveRun, which runs when the check
    ''' finds a row, and the insert text goes to SqlNoHaveRun, which runs when it finds none.
    ''' Passing "" for either skips that branch at run time.
    ''' </summary>
    Public Sub addCheckAndRunTable(ByVal dTab As DataTable, ByVal sCheckString As String, ByVal sInsertString As String, ByVal sUpdateString As String) Implements IDbInterFace.addCheckAndRunTable
        Try
            Dim dRow As DataRow = dTab.NewRow
            dRow("sqlcheck") = sCheckString
            dRow("sqlHaveRun") = sUpdateString
            dRow("sqlNoHaveRun") = sInsertString
            dTab.Rows.Add(dRow)
            ' Accepting after each add keeps every row Unchanged, so the table carries no pending
            ' changes of its own.
            dTab.AcceptChanges()
        Catch ex As Exception
            ' Errors are written to the log with WriteFile instead of being thrown, so a table
            ' without these columns simply gets no row and the caller is not told.
            WriteFile("Add CheckAndRun" & ex.Message, "APP")
        End Try
    End Sub

    ''' <summary>
    ''' Runs each row's check query, then its update or insert statement, on one connection with one
    ''' reused command. There is no transaction, so statements from earlier rows stay applied if a
    ''' later row fails. The call either returns True or throws an ApplicationException that wraps
    ''' the cause.
    ''' </summary>
    Public Function CheckAndRunMore(ByVal dCheckRunTable As DataTable) As Boolean Implements IDbInterFace.CheckAndRunMore

        Dim mCmd As SqlCommand = Nothing
        Dim bHaveValue As Boolean
        Dim mDb As Mydb
        Dim mReader As SqlDataReader = Nothing
        Dim Sql_Check, Sql_True, Sql_false As String
        Sql_Check = ""
        Sql_True = ""
        Sql_false = ""
        Dim iCount As Integer = 0
        Dim bUseMark As Boolean = False
        mDb = New Mydb(Me.DatabaseFullPath)
        Try
            mDb.OpenDBConnection()
            mCmd = New SqlCommand
            mCmd.Connection = mDb.Connection
            ' This is asked once before the loop and decides whether each row's mark column is
            ' written after its check.
            bUseMark = dbTools.checkColNameHave("mark", dCheckRunTable)
            For Each dRow As DataRow In dCheckRunTable.Rows
                iCount += 1
                ' The cells are assigned to String variables, so each must hold text. A DBNull
                ' cell fails the conversion and the call throws; "" is the way to leave a branch
                ' out.
                Sql_Check = dRow.Item("sqlcheck")
                Sql_True = dRow.Item("SqlHaveRun")
                Sql_false = dRow.Item("SqlNoHaveRun")
                ' All three texts of a row pass isSqlOK before that row runs anything. Rows
                ' already processed have executed, though, so a rejection midway leaves the
                ' earlier rows' changes in place.
                If isSqlOK(Sql_Check) = False Then
                    Throw New ApplicationException("有非法的指令语句请求执行!!")
                End If
                If isSqlOK(Sql_True) = False Then
                    Throw New ApplicationException("有非法的指令语句请求执行!!")
                End If
                If isSqlOK(Sql_false) = False Then
                    Throw New ApplicationException("有非法的指令语句请求执行!!")
                End If
                mCmd.CommandText = Sql_Check
                ' SingleRow asks for at most one row, and only HasRows matters. A check like
                ' "select 1 from t where id=5" therefore picks the update branch whenever any row
                ' matches.
                mReader = mCmd.ExecuteReader(CommandBehavior.SingleRow)
                If mReader.HasRows Then
                    bHaveValue = True
                Else
                    bHaveValue = False
                End If
                ' The reader must be closed before the same connection runs the action statement,
                ' because a connection allows only one open reader unless MARS is enabled.
                mReader.Close()
                If bHaveValue Then
                    If Sql_True <> "" Then
                        mCmd.CommandType = CommandType.Text
                        ' The timeout is set only here, on the shared command. The first check
                        ' runs with the default 30 seconds, and every check after the first
                        ' executed action inherits the 0 (no limit) set here.
                        mCmd.CommandTimeout = 0
                        mCmd.CommandText = Sql_True
                        mCmd.ExecuteNonQuery()
                    End If
                Else
                    If Sql_false <> "" Then
                        mCmd.CommandType = CommandType.Text
                        mCmd.CommandTimeout = 0
                        mCmd.CommandText = Sql_false
                        mCmd.ExecuteNonQuery()
                    End If
                End If
                If bUseMark Then
                    ' bHaveValue.ToString writes "True" or "False", and the write leaves the row
                    ' Modified in the caller's table.
                    dRow("mark") = bHaveValue.ToString
                End If
                ' The loop pauses 10 ms after every 300 rows, so 1,000 rows pause three times:
                ' after rows 300, 600 and 900.
                If iCount >= 300 Then
                    Thread.Sleep(10)
                    iCount = 0
                End If
            Next
            Return True
        Catch ex As Exception
            If Not ex.InnerException Is Nothing Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message, ex)
            End If
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If
            If Not mReader Is Nothing Then
                mReader.Close()
                mReader = Nothing
            End If
            If Not mCmd Is Nothing Then
                mCmd.Dispose()
            End If
        End Try
    End Function

#Region "V3.2 sqlserver批量数据写入测试"
    ''' <summary>
    ''' Bulk-loads all rows of dBulkTable into the named table over the caller's connection and
    ''' transaction; the transaction may be Nothing. KeepIdentity keeps the identity values from the
    ''' source rows instead of letting the server assign them. Without column mappings, columns are
    ''' matched by position.
    ''' </summary>
    Public Function BulkCopy(ByVal dBulkTable As DataTable, ByVal sdatabaseTableName As String, ByVal dCon As SqlClient.SqlConnection, ByVal oTran As SqlClient.SqlTransaction) As String
        ' The destination name goes through the same keyword filter as SQL text.
        If isSqlOK(sdatabaseTableName) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mCopy As SqlBulkCopy = Nothing
        Try
            mCopy = New SqlBulkCopy(dCon, SqlBulkCopyOptions.KeepIdentity, oTran)
            mCopy.DestinationTableName = sdatabaseTableName
            mCopy.WriteToServer(dBulkTable)
            ' The function is typed String, so True is returned as "True".
            Return True
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

            If Not mCopy Is Nothing Then
                mCopy.Close()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Performs the same load without a caller connection. SqlBulkCopy opens its own connection
    ''' from the connection string of a Mydb built with no arguments, not from DatabaseFullPath. It
    ''' uses default options, so the destination assigns identity values.
    ''' </summary>
    Public Function BulkCopy(ByVal dBulkTable As DataTable, ByVal sdatabaseTableName As String) As String
        If isSqlOK(sdatabaseTableName) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mCopy As SqlBulkCopy = Nothing
        Dim mC As New Mydb
        Try
            mCopy = New SqlBulkCopy(mC.ConnectionString)
            mCopy.DestinationTableName = sdatabaseTableName
            mCopy.WriteToServer(dBulkTable)
            Return True
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            mC.Dispose()
            If Not mCopy Is Nothing Then
                mCopy.Close()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Copies the result of a SELECT into a table. The rows are read through GetDataTable on its
    ''' own connection, then written through the two-argument BulkCopy. If the select text contains
    ''' INSERT, UPDATE or DELETE, GetDataTable skips the read and hands on an empty table.
    ''' </summary>
    Public Function BulkCopy(ByVal sSelectSql As String, ByVal sdatabaseTableName As String) As String
        If isSqlOK(sSelectSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If

        If isSqlOK(sdatabaseTableName) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim dwork As DataTable = Nothing
        dwork = GetDataTable(sSelectSql)
        Return BulkCopy(dwork, sdatabaseTableName)

    End Function
#End Region

    ''' <summary>
    ''' Runs column 0 of every row inside one server transaction opened with T-SQL text on the same
    ''' connection. Either all statements are committed, or on the first failure a rollback undoes
    ''' those already run. A Nothing or empty table returns False without opening a connection.
    ''' </summary>
    Public Function RunSqlMoreCommit(ByVal dRunTable As DataTable) As Boolean
        If dRunTable Is Nothing Then Return False
        If dRunTable.Rows.Count <= 0 Then Return False
        Dim mCommand As SqlClient.SqlCommand = Nothing
        Dim mCon As Mydb
        Dim sSql As String = ""
        mCon = New Mydb(Me.DatabaseFullPath)
        Try
            mCon.OpenDBConnection()
            mCommand = New SqlClient.SqlCommand
            mCommand.CommandType = CommandType.Text
            mCommand.Connection = mCon.Connection
            ' Plain BEGIN/COMMIT text works here because every statement runs on this one
            ' connection through the same command, and that command carries no SqlTransaction
            ' object.
            mCommand.CommandText = "begin transaction"
            mCommand.ExecuteNonQuery()
            For Each dRow As DataRow In dRunTable.Rows
                sSql = dRow.Item(0)
                ' A filtered statement throws inside the transaction, so the Catch rolls back the
                ' rows executed before it.
                If Not isSqlOK(sSql) Then
                    Throw New ApplicationException("有非法的指令语句请求执行!!")
                End If
                mCommand.CommandText = sSql
                mCommand.ExecuteNonQuery()
            Next
            mCommand.CommandText = "commit transaction"
            mCommand.ExecuteNonQuery()
            Return True

        Catch ex As Exception
            ' The rollback runs before the exception is rethrown, so the caller sees the original
            ' error wrapped and the database is back to its state before the call.
            mCommand.CommandText = "rollback transaction"
            mCommand.ExecuteNonQuery()
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
            End If
            If Not mCon Is Nothing Then
                mCon.CloseDBConnection()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs column 0 of each row in table order on one connection with no transaction. Each
    ''' statement commits on its own, so a failure at row 3 leaves rows 1 and 2 applied. Returns
    ''' True or throws.
    ''' </summary>
    Public Function RunSqlMore(ByVal dRunTable As DataTable) As Boolean Implements IDbInterFace.RunSqlMore
        Dim mCommand As SqlCommand = Nothing
        Dim sSql As String = ""
        Dim mCon As New Mydb(Me.DatabaseFullPath)
        Try
            mCon.OpenDBConnection()

            mCommand = New SqlClient.SqlCommand
            mCommand.CommandType = CommandType.Text
            mCommand.Connection = mCon.Connection
            For Each dRow As DataRow In dRunTable.Rows
                sSql = dRow.Item(0)
                If Not isSqlOK(sSql) Then
                    Throw New ApplicationException("有非法的指令语句请求执行!!")
                End If
                mCommand.CommandText = sSql
                mCommand.ExecuteNonQuery()
            Next
            Return True
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
            End If
            If Not mCon Is Nothing Then
                mCon.CloseDBConnection()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Single-row form of CheckAndRunMore on its own connection. All three texts are filtered
    ''' before connecting, and the check decides the branch. The return value reports the check
    ''' result (True when a row was found), not whether an action statement ran.
    ''' </summary>
    Public Function checkAndRun(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, _
                                ByVal sSqlNoHaveRun As String) As Boolean Implements IDbInterFace.checkAndRun
        If isSqlOK(sSqlCheck) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        If isSqlOK(sSqlHaveRun) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        If isSqlOK(sSqlNoHaveRun) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If

        Dim mCmd As SqlCommand = Nothing
        Dim bHaveValue As Boolean
        Dim mDb As Mydb
        Dim sValue As String = ""
        Dim mReader As SqlDataReader = Nothing
        mDb = New Mydb(Me.DatabaseFullPath)
        Try
            mDb.OpenDBConnection()
            mCmd = New SqlCommand
            mCmd.CommandText = sSqlCheck
            mCmd.Connection = mDb.Connection
            mReader = mCmd.ExecuteReader(CommandBehavior.SingleRow)
            If mReader.HasRows Then
                bHaveValue = True
            Else
                bHaveValue = False
            End If
            mReader.Close()
            mReader = Nothing
            If bHaveValue Then
                If sSqlHaveRun <> "" Then
                    mCmd.CommandType = CommandType.Text
                    mCmd.CommandTimeout = 0
                    mCmd.CommandText = sSqlHaveRun
                    mCmd.ExecuteNonQuery()
                End If
                Return True
            Else

                If sSqlNoHaveRun <> "" Then
                    mCmd.CommandType = CommandType.Text
                    mCmd.CommandTimeout = 0
                    mCmd.CommandText = sSqlNoHaveRun
                    mCmd.ExecuteNonQuery()
                End If
                Return False
            End If

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If

        End Try

    End Function
    ''' <summary>
    ''' Uses the same branching on the caller's open connection but reports the outcome as text:
    ''' "HAVERUN", "NOHAVERUN", or the exception message itself for any error inside Try. Callers
    ''' must compare against the two tokens, because a failure there does not throw. A filter
    ''' rejection still throws, because it happens before Try.
    ''' </summary>
    Public Function CheckAndRunV2(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, _
                             ByVal sSqlNoHaveRun As String, _
                             ByVal dCon As SqlClient.SqlConnection) As String
        If isSqlOK(sSqlCheck) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        If isSqlOK(sSqlHaveRun) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        If isSqlOK(sSqlNoHaveRun) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If

        Dim mCmd As SqlCommand = Nothing
        Dim bHaveValue As Boolean
        Dim sValue As String = ""
        Dim mReader As SqlDataReader = Nothing
        Try

            mCmd = New SqlCommand
            mCmd.CommandText = sSqlCheck
            ' No transaction is attached to the command, so dCon must not have a pending
            ' SqlTransaction when this method is called.
            mCmd.Connection = dCon
            mReader = mCmd.ExecuteReader(CommandBehavior.SingleRow)
            If mReader.HasRows Then
                bHaveValue = True
            Else
                bHaveValue = False
            End If
            mReader.Close()
            mReader = Nothing
            If bHaveValue Then
                If sSqlHaveRun <> "" Then
                    mCmd.CommandType = CommandType.Text
                    mCmd.CommandTimeout = 0
                    mCmd.CommandText = sSqlHaveRun
                    mCmd.ExecuteNonQuery()
                End If
                Return "HAVERUN"
            Else

                If sSqlNoHaveRun <> "" Then
                    mCmd.CommandType = CommandType.Text
                    mCmd.CommandTimeout = 0
                    mCmd.CommandText = sSqlNoHaveRun
                    mCmd.ExecuteNonQuery()
                End If
                Return "NOHAVERUN"
            End If

        Catch ex As Exception
            Return ex.Message
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Caller-connection variant that returns True when the check found a row and False otherwise.
    ''' Errors are rethrown wrapped in ApplicationException. The connection stays open and remains
    ''' owned by the caller.
    ''' </summary>
    Public Function CheckAndRun(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, _
                           ByVal sSqlNoHaveRun As String, _
                           ByVal dCon As SqlClient.SqlConnection) As Boolean
        If isSqlOK(sSqlCheck) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        If isSqlOK(sSqlHaveRun) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        If isSqlOK(sSqlNoHaveRun) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If

        Dim mCmd As SqlCommand = Nothing
        Dim bHaveValue As Boolean
        Dim sValue As String = ""
        Dim mReader As SqlDataReader = Nothing
        Try

            mCmd = New SqlCommand
            mCmd.CommandText = sSqlCheck
            mCmd.Connection = dCon
            mReader = mCmd.ExecuteReader(CommandBehavior.SingleRow)
            If mReader.HasRows Then
                bHaveValue = True
            Else
                bHaveValue = False
            End If
            mReader.Close()
            mReader = Nothing
            If bHaveValue Then
                If sSqlHaveRun <> "" Then
                    mCmd.CommandType = CommandType.Text
                    mCmd.CommandTimeout = 0
                    mCmd.CommandText = sSqlHaveRun
                    mCmd.ExecuteNonQuery()
                End If
                Return True
            Else

                If sSqlNoHaveRun <> "" Then
                    mCmd.CommandType = CommandType.Text
                    mCmd.CommandTimeout = 0
                    mCmd.CommandText = sSqlNoHaveRun
                    mCmd.ExecuteNonQuery()
                End If
                Return False
            End If

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Runs a script file batch by batch, after filling placeholders from the webuser row of
    ''' sUserId and from sParaList. A missing file returns silently. Lines are trimmed, blank lines
    ''' are dropped, and a line equal to sRunBz in any case ends a batch; text after the last
    ''' separator runs as a final batch.
    ''' </summary>
    Public Sub RunSqlFileReport(ByVal sSqlFile As String, ByVal sParaList As String, ByVal sUserId As String, Optional ByVal sRunBz As String = "GO", Optional ByVal nTimeOut As Short = 0)
        If Not File.Exists(sSqlFile) Then Exit Sub
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mWork As DataTable
        Dim mCommand As New SqlCommand
        Try
            mDb.OpenDBConnection()
            mCommand.Connection = mDb.Connection
            ' This timeout applies to every batch, and the default 0 means no limit.
            mCommand.CommandTimeout = nTimeOut
            ' The user id is embedded as a literal with quotes doubled. The resulting row, if any,
            ' supplies the <@COLUMN> values in ReplReportPara.
            mWork = GetDataTable("select * from webuser where userid='" & Replace(sUserId, "'", "''") & "'", mDb.Connection)
            Dim strReader As StreamReader = Nothing
            Try
                '读取文件 
                strReader = New StreamReader(sSqlFile, System.Text.Encoding.Default)
                ' The file is read with Encoding.Default, the system's ANSI code page, so
                ' non-ASCII text in the script must be saved in that encoding to arrive intact.
                Dim sOneLine As String
                Dim sAll As String = ""
                Do

                    sOneLine = strReader.ReadLine
                    If Not sOneLine Is Nothing Then
                        sOneLine = sOneLine.Trim
                        ' The whole trimmed line is compared, so "go" ends a batch but "GO --
                        ' next" is added to the batch as text. For the lines "select 1", "GO", ""
                        ' and "update t set a=1", one batch "select 1" runs at the GO and "update
                        ' t set a=1" runs after the loop, each ending in CRLF.
                        If UCase(sOneLine) = UCase(sRunBz) Then
                            If sAll <> "" Then
                                Try
                                    ReplReportPara(sAll, mWork, sParaList)
                                    If isSqlOK(sAll) = False Then
                                        Throw New ApplicationException("有非法的指令语句请求执行!!")
                                    End If
                                    mCommand.CommandText = sAll
                                    mCommand.ExecuteNonQuery()
                                Catch ex As Exception
                                    Throw New ApplicationException(ex.Message, ex)
                                End Try
                            End If
                            ' Resetting after every separator means consecutive GO lines only find
                            ' an empty batch and run nothing.
                            sAll = ""
                        Else
                            If sOneLine <> "" Then
                                sAll &= sOneLine & vbCrLf
                            End If
                        End If
                    End If
                Loop While sOneLine IsNot Nothing
                ' The last batch needs no trailing separator; its placeholders are filled and it
                ' runs once the file ends.
                If sAll <> "" Then
                    ReplReportPara(sAll, mWork, sParaList)
                    mCommand.CommandText = sAll
                    mCommand.ExecuteNonQuery()
                End If
            Catch ex As Exception
                Throw New ApplicationException(ex.Message, ex)
            Finally

                If Not strReader Is Nothing Then
                    strReader.Close()
                End If
            End Try
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            If Not mDb Is Nothing Then
                mDb.Dispose()
            End If

        End Try
    End Sub

    Private Sub ReplReportPara(ByRef sString As String, ByVal dTab As DataTable, ByVal sParaList As String)
        Dim i, j As Short
        Dim sArray() As String
        Dim sValue, sField, sWork As String
        i = 0

        ' The filter throws before any substitution, so a rejected script stops with sString
        ' unchanged.
        If isSqlOK(sString) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        ' With no table or no row, the method returns before the sParaList step as well, so every
        ' placeholder stays in place.
        If dTab Is Nothing Then
            Exit Sub
        End If
        If dTab.Rows.Count <= 0 Then
            Exit Sub
        End If
        sValue = ""
        sField = ""
        For i = 0 To dTab.Columns.Count - 1
            If IsDBNull(dTab.Rows(0).Item(i)) Or IsNothing(dTab.Rows(0).Item(i)) Then
                sValue = ""
            Else
                sValue = dTab.Rows(0).Item(i)
            End If
            sField = UCase(dTab.Columns(i).ColumnName)
            ' Row values are inserted as they are, without quote doubling, unlike the sParaList
            ' values below. A column named userid fills "<@USERID>".
            sString = Replace(sString, "<@" & sField & ">", sValue)
        Next
        sWork = ""
        sArray = sParaList.Split(",")
        For Each sWork In sArray
            If sWork <> "" Then
                GetPv(sWork, sField, sValue)
                ' Doubling single quotes keeps a value such as O'Neil inside a SQL literal as
                ' O''Neil.
                sString = Replace(sString, sField, Replace(sValue, "'", "''"))
            End If

        Next


    End Sub
    ''' <summary>
    ''' Same batch runner as RunSqlFileReport, without placeholder filling. The file is split at
    ''' lines equal to sRunBz, and each non-empty batch runs on one connection in file order with no
    ''' transaction, so batches before a failing one stay applied.
    ''' </summary>
    Public Sub RunSqlFile(ByVal sSqlFile As String, Optional ByVal sRunBz As String = "GO", Optional ByVal nTimeOut As Short = 0)
        If Not File.Exists(sSqlFile) Then Exit Sub
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mCommand As New SqlCommand
        Try
            mDb.OpenDBConnection()
            mCommand.Connection = mDb.Connection
            mCommand.CommandTimeout = nTimeOut
            Dim strReader As StreamReader = Nothing
            Try
                '读取文件 
                strReader = New StreamReader(sSqlFile, System.Text.Encoding.Default)
                Dim sOneLine As String
                Dim sAll As String = ""
                Do

                    sOneLine = strReader.ReadLine
                    If Not sOneLine Is Nothing Then
                        sOneLine = sOneLine.Trim
                        If UCase(sOneLine) = UCase(sRunBz) Then
                            If sAll <> "" Then
                                Try
                                    If isSqlOK(sAll) = False Then
                                        Throw New ApplicationException("有非法的指令语句请求执行!!")
                                    End If
                                    mCommand.CommandText = sAll
                                    mCommand.ExecuteNonQuery()
                                Catch ex As Exception
                                    Throw New ApplicationException(ex.Message, ex)
                                End Try
                            End If
                            sAll = ""
                        Else
                            If sOneLine <> "" Then
                                sAll &= sOneLine & vbCrLf
                            End If
                        End If
                    End If
                Loop While sOneLine IsNot Nothing
                ' Text after the last separator runs once the file ends.
                If sAll <> "" Then
                    mCommand.CommandText = sAll
                    mCommand.ExecuteNonQuery()
                End If
            Catch ex As Exception
                Throw New ApplicationException(ex.Message, ex)
            Finally

                If Not strReader Is Nothing Then
                    strReader.Close()
                End If
            End Try
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            If Not mDb Is Nothing Then
                mDb.Dispose()
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Runs an in-memory script the same way RunSqlFile runs a file. Lines are trimmed, blank lines
    ''' dropped, a line equal to sRunBz ends a batch, and the text after the last separator runs at
    ''' the end.
    ''' </summary>
    Public Sub RunSqlScript(ByVal sSql As String, Optional ByVal sRunBz As String = "GO", Optional ByVal nTimeOut As Short = 0)
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mCommand As New SqlCommand
        Dim sAll As String = ""
        Try
            Dim sOneLine As String

            mDb.OpenDBConnection()
            mCommand.Connection = mDb.Connection
            mCommand.CommandTimeout = nTimeOut
            ' Trimming each piece removes any carriage-return or line-feed characters left over
            ' from the split, so "GO" is still recognized on its own line.
            For Each sOneLine In sSql.Split(vbCrLf)
                
                Try
                    If Not sOneLine Is Nothing Then
                        sOneLine = sOneLine.Trim
                        If UCase(sOneLine) = UCase(sRunBz) Then
                            If sAll <> "" Then
                                Try
                                    If isSqlOK(sAll) = False Then
                                        Throw New ApplicationException("有非法的指令语句请求执行!!")
                                    End If
                                    mCommand.CommandText = sAll
                                    mCommand.ExecuteNonQuery()
                                Catch ex As Exception
                                    Throw New ApplicationException(ex.Message, ex)
                                End Try
                            End If
                            sAll = ""
                        Else
                            If sOneLine <> "" Then
                                sAll &= sOneLine & vbCrLf
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Throw New ApplicationException(ex.Message, ex)
                Finally

                End Try
            Next
            If sAll <> "" Then
                mCommand.CommandText = sAll
                mCommand.ExecuteNonQuery()
            End If
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            If Not mDb Is Nothing Then
                mDb.Dispose()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Runs each ;-separated statement with ExecuteScalar on one connection and joins the
    ''' first-column values with commas. In mode "V", NULL or no row becomes "". In mode "N" it
    ''' becomes "0", and numbers are formatted by Str and trimmed. If "select count(*) from a;select
    ''' max(x) from b" gives 5 and NULL, "V" returns "5," and "N" returns "5,0".
    ''' </summary>
    Public Function RunOneOneS(ByVal sSql As String, Optional ByVal sMode As String = "V") As String
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mCommand As SqlCommand = Nothing
        Dim mDb As Mydb = Nothing
        Dim sValue As Object = ""
        Dim sReturn As String = ""
        mDb = New Mydb(Me.DatabaseFullPath)
        Dim nCol As Short
        Dim sSqlA(), sOneS As String
        Try
            mDb.OpenDBConnection()
            mCommand = New SqlCommand("", mDb.Connection)
            mCommand.CommandType = CommandType.Text
            mCommand.CommandTimeout = 0
            nCol = -1
            ' The split is on raw text, so a semicolon inside a string literal also splits the
            ' statement. Empty pieces, such as the one after a trailing ";", are skipped and add
            ' no entry.
            For Each sOneS In sSql.Split(";")
                Try
                    nCol += 1
                    If Not sOneS Is Nothing And sOneS <> "" Then
                        mCommand.CommandText = sOneS
                        sValue = mCommand.ExecuteScalar()
                        If sMode = "V" Then
                            If IsDBNull(sValue) Then sValue = ""
                            If IsNothing(sValue) Then sValue = ""
                        End If
                        If sMode = "N" Then
                            If IsDBNull(sValue) Then sValue = "0"
                            If IsNothing(sValue) Then sValue = "0"
                            ' Str leaves a leading space for non-negative numbers, which Trim
                            ' removes, so 12 becomes "12". Str always uses a period as the decimal
                            ' separator.
                            sValue = Trim(Str(sValue))
                        End If
                        sReturn = sReturn & sValue & ","
                    End If
                Catch ex As Exception
                    Throw New ApplicationException(ex.Message, ex)
                Finally

                End Try
            Next
            ' Dropping the last character removes the comma appended after the final value.
            If sReturn.Length > 0 Then sReturn = Mid(sReturn, 1, sReturn.Length - 1)
            Return sReturn
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same as the other RunOneOneS, but uses the caller's open connection and leaves it open.
    ''' </summary>
    Public Function RunOneOneS(ByVal sSql As String, ByVal mCon As SqlClient.SqlConnection, Optional ByVal sMode As String = "V") As String
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mCommand As SqlCommand = Nothing
        Dim sValue As Object = ""
        Dim sReturn As String = ""
        Dim nCol As Short
        Dim sSqlA(), sOneS As String
        Try
            mCommand = New SqlCommand("", mCon)
            mCommand.CommandType = CommandType.Text
            mCommand.CommandTimeout = 0
            nCol = -1
            For Each sOneS In sSql.Split(";")
                Try
                    nCol += 1
                    If Not sOneS Is Nothing And sOneS <> "" Then
                        mCommand.CommandText = sOneS
                        sValue = mCommand.ExecuteScalar()
                        If sMode = "V" Then
                            If IsDBNull(sValue) Then sValue = ""
                            If IsNothing(sValue) Then sValue = ""
                        End If
                        If sMode = "N" Then
                            If IsDBNull(sValue) Then sValue = "0"
                            If IsNothing(sValue) Then sValue = "0"
                            sValue = Trim(Str(sValue))
                        End If
                        sReturn = sReturn & sValue & ","
                    End If
                Catch ex As Exception
                    Throw New ApplicationException(ex.Message, ex)
                Finally

                End Try
            Next
            If sReturn.Length > 0 Then sReturn = Mid(sReturn, 1, sReturn.Length - 1)
            Return sReturn
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Reads one scalar on the caller's connection with a 5-second timeout, without splitting on
    ''' ";". NULL or no row becomes "" in mode "V" and "0" in mode "N"; other modes pass the value
    ''' through as text.
    ''' </summary>
    Public Function RunOneOne(ByVal sSql As String, ByVal mCon As SqlClient.SqlConnection, Optional ByVal sMode As String = "V") As String
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mCommand As SqlCommand = Nothing
        Dim sValue As String
        Dim mnValue As Object
        Try
            mCommand = New SqlCommand(sSql, mCon)
            mCommand.CommandType = CommandType.Text
            mCommand.CommandTimeout = 5
            mnValue = mCommand.ExecuteScalar()
            If sMode = "V" Then
                If IsDBNull(mnValue) Then
                    mnValue = ""
                End If
                If IsNothing(mnValue) Then
                    mnValue = ""
                End If
            End If
            If sMode = "N" Then
                If IsDBNull(mnValue) Then
                    mnValue = 0
                End If
                If IsNothing(mnValue) Then
                    mnValue = 0
                End If
                ' Str drops the leading zero of a fraction, so a result of 0.5 comes back as ".5"
                ' after Trim.
                mnValue = Trim(Str(mnValue))
            End If

            sValue = mnValue
            If IsNothing(sValue) Then
                sValue = ""
            End If
            mCommand.Dispose()
            mCommand = Nothing
            Return sValue
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Rejects text that contains, in any letter case, "TRUN ", "DROP ", "KILL " or "TRUNCATE "
    ''' including the trailing space. The match is on raw text, so "select 'drop here'" is rejected
    ''' as well.
    ''' </summary>
    Private Shared Function isSqlOK(ByVal QueryString As String) As Boolean
        If UCase(QueryString).Contains("TRUN ") Then Return False
        If UCase(QueryString).Contains("DROP ") Then Return False
        If UCase(QueryString).Contains("KILL ") Then Return False
        If UCase(QueryString).Contains("TRUNCATE ") Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Interface form of RunOneOne. It opens its own connection, sets no timeout limit, and applies
    ''' the same "V"/"N" conversions as the caller-connection overload.
    ''' </summary>
    Public Function RunOneOne(ByVal sSql As String, Optional ByVal sMode As String = "V") As String Implements IDbInterFace.RunOneOne
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mCommand As SqlCommand = Nothing
        Dim mDb As Mydb
        Dim sValue As String
        Dim mnValue As Object
        mDb = New Mydb(Me.DatabaseFullPath)
        Try
            mDb.OpenDBConnection()
            mCommand = New SqlCommand(sSql, mDb.Connection)
            mCommand.CommandType = CommandType.Text
            mCommand.CommandTimeout = 0
            mnValue = mCommand.ExecuteScalar()
            If sMode = "V" Then
                If IsDBNull(mnValue) Then
                    mnValue = ""
                End If
                If IsNothing(mnValue) Then
                    mnValue = ""
                End If
            End If
            If sMode = "N" Then
                If IsDBNull(mnValue) Then
                    mnValue = 0
                End If
                If IsNothing(mnValue) Then
                    mnValue = 0
                End If
                mnValue = Trim(Str(mnValue))
            End If

            sValue = mnValue
            If IsNothing(sValue) Then
                sValue = ""
            End If
            mCommand.Dispose()
            mCommand = Nothing
            Return sValue
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.Dispose()
            End If
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs the list inside one SqlTransaction on the caller's open connection. The first failure
    ''' or filter rejection rolls back every statement already run and rethrows. The connection must
    ''' not already have a pending transaction, since BeginTransaction is called here. An empty list
    ''' commits an empty transaction.
    ''' </summary>
    Public Sub RunSqlList(ByVal sSqlList As List(Of String), ByVal dCon As SqlClient.SqlConnection)
        Dim mCmd As SqlCommand = Nothing
        Dim mTran As SqlTransaction = Nothing
        Dim sSql As String
        Try
            mCmd = New SqlCommand
            mCmd.Connection = dCon
            mTran = dCon.BeginTransaction
            mCmd.Transaction = mTran
            For Each sSql In sSqlList
                If isSqlOK(sSql) = False Then
                    Throw New ApplicationException("有非法的指令语句请求执行!!")
                End If
                mCmd.CommandText = sSql
                mCmd.CommandType = CommandType.Text
                mCmd.ExecuteNonQuery()
            Next
            mTran.Commit()
        Catch ex As Exception
            If Not mTran Is Nothing Then
                mTran.Rollback()
            End If
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mCmd Is Nothing Then
                mCmd.Dispose()
            End If
            If Not mTran Is Nothing Then
                mTran.Dispose()
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Opens a connection from DatabaseFullPath, passes it to the transactional overload, and
    ''' closes it in Finally.
    ''' </summary>
    Public Sub RunSqlList(ByVal sSqlList As List(Of String))
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mCmd As SqlCommand = Nothing
        Try
            '转到内部，如果ddbb如果不用事务传入是不行的。
            mDb.OpenDBConnection()
            RunSqlList(sSqlList, mDb.Connection)
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If

            If Not mCmd Is Nothing Then
                mCmd.Dispose()
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Runs one filtered statement on its own connection with the default command timeout of 30
    ''' seconds. Returns True or throws.
    ''' </summary>
    Public Function RunSqlIud(ByVal sSql As String) As Boolean Implements IDbInterFace.RunSqlIud

        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mCmd As SqlCommand = Nothing
        Try
            mDb.OpenDBConnection()
            mCmd = New SqlCommand(sSql, mDb.Connection)
            mCmd.CommandType = CommandType.Text
            mCmd.ExecuteNonQuery()
            Return True

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If

            If Not mCmd Is Nothing Then
                mCmd.Dispose()
            End If

        End Try

    End Function
    ''' <summary>
    ''' Runs on the caller's open connection without a transaction, so dCon must not have a pending
    ''' SqlTransaction; the overload below takes one.
    ''' </summary>
    Public Sub RunSqlIud(ByVal sSql As String, ByVal dCon As SqlClient.SqlConnection)

        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mCmd As SqlCommand = Nothing
        Try

            mCmd = New SqlCommand(sSql, dCon)
            mCmd.CommandType = CommandType.Text
            mCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
           
            If Not mCmd Is Nothing Then
                mCmd.Dispose()
            End If
        End Try


    End Sub
    ''' <summary>
    ''' The transaction must belong to dCon, and the statement then commits or rolls back with it.
    ''' </summary>
    Public Sub RunSqlIud(ByVal sSql As String, ByVal dCon As SqlClient.SqlConnection, ByVal oTran As SqlClient.SqlTransaction)
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If


        Dim mCmd As SqlCommand = Nothing
        Try

            mCmd = New SqlCommand(sSql, dCon)
            mCmd.CommandType = CommandType.Text
            mCmd.Transaction = oTran
            mCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

            If Not mCmd Is Nothing Then
                mCmd.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Answers whether any row matches by running "Select Top 1 'Y' from &lt;table&gt;
    ''' &lt;where&gt;". ("orders", "id=5") runs "... from orders Where id=5", ("orders", "where
    ''' id=5") is used as given, and ("orders", "") checks for any row at all.
    ''' </summary>
    Public Function IsExists(ByVal sTableName As String, ByVal sWhere As String) As Boolean

        If isSqlOK(sTableName) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        If isSqlOK(sWhere) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If

        Dim mDb As Mydb
        Dim mReader As SqlDataReader = Nothing
        Dim mCommand As SqlCommand = Nothing
        Dim sWhereW, sSql As String
        mDb = New Mydb(Me.DatabaseFullPath)
        Try
            ' The WHERE test is a case-insensitive substring match, so a condition whose text
            ' already contains that word anywhere is appended without adding the keyword.
            If (Not UCase(sWhere).Contains("WHERE")) And (sWhere <> "") Then
                sWhereW = " Where " & sWhere
            Else
                sWhereW = " " & sWhere
            End If
            sSql = "Select Top 1 'Y' from " & sTableName & sWhereW
            mDb.OpenDBConnection()
            mCommand = New SqlCommand(sSql, mDb.Connection)
            mReader = mCommand.ExecuteReader(CommandBehavior.SingleRow)

            If Not mReader.HasRows Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            If Not mReader Is Nothing Then
                mReader.Close()
                mReader = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs the IsExists check for several tables at once. sTableName and sWhere are ;-separated
    ''' lists paired by position, and the result holds one Boolean per table in the same order.
    ''' sWhere must split into at least as many parts as sTableName.
    ''' </summary>
    Public Function IsExistsMore(ByVal sTableName As String, ByVal sWhere As String) As ArrayList
        If isSqlOK(sTableName) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        If isSqlOK(sWhere) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim sOneTable As String
        Dim nCol As Short
        Dim mDb As Mydb
        Dim mReturn As New ArrayList
        Dim mReader As SqlDataReader = Nothing
        Dim mCommand As SqlCommand = Nothing
        Dim sWhereW, sSql As String
        mDb = New Mydb(Me.DatabaseFullPath)
        Try
            nCol = 0
            For Each sOneTable In sTableName.Split(";")
                ' nCol indexes the where-part that belongs to the current table, so "a;b" with
                ' "x=1;y=2" checks a with x=1 and b with y=2.
                If (Not UCase(sWhere.Split(";")(nCol)).Contains("WHERE")) And (sWhere <> "") Then
                    sWhereW = " Where " & sWhere.Split(";")(nCol)
                Else
                    sWhereW = " " & sWhere.Split(";")(nCol)
                End If
                nCol += 1
                sSql = "Select Top 1 'Y' from " & sOneTable & sWhereW
                mDb.OpenDBConnection()
                mCommand = New SqlCommand(sSql, mDb.Connection)
                mReader = mCommand.ExecuteReader(CommandBehavior.SingleRow)

                If mReader.HasRows = False Then
                    mReturn.Add(False)
                Else
                    mReturn.Add(True)
                End If
                ' Closing the reader on each pass frees the connection for the next table's query.
                mReader.Close()
            Next
            Return mReturn
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If
            If Not mReader Is Nothing Then
                mReader.Close()
                mReader = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Saves dTab's pending inserts, updates and deletes back to the database. The command builder
    ''' derives those statements from sSelect, which must name a single table and return its key
    ''' columns. On failure, RejectChanges reverts dTab's pending changes.
    ''' </summary>
    Public Sub UpdateDatatable(ByVal dTab As DataTable, ByVal sSelect As String)
        If isSqlOK(sSelect) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mAdp As SqlClient.SqlDataAdapter
        Dim mCmdB As SqlCommandBuilder
        Try
            mDb.OpenDBConnection()
            mAdp = New SqlClient.SqlDataAdapter(sSelect, mDb.Connection)
            ' Creating the builder is what gives the adapter its insert, update and delete
            ' commands; the variable itself is not read again.
            mCmdB = New SqlClient.SqlCommandBuilder(mAdp)
            mAdp.Update(dTab)

        Catch ex As Exception
            ' Rows the adapter saved before the error were already accepted by Update, so only
            ' changes still pending are reverted.
            dTab.RejectChanges()
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Runs each ;-separated query into a new DataTable and returns, for each non-empty query in
    ''' order, its first row or Nothing. "select * from a;;select * from b" returns two entries.
    ''' </summary>
    Public Function GetDataRowS(ByVal sSql As String) As ArrayList
        Dim i As Short
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mAdp As SqlClient.SqlDataAdapter = Nothing
        Dim mTab As DataTable
        Dim drWorkRow As DataRow
        Dim mReturnRows As New ArrayList
        mAdp = Nothing
        mTab = New DataTable
        drWorkRow = Nothing
        Dim sDyssql() As String
        Dim sOneS As String
        Try
            
            mDb.OpenDBConnection()
            mAdp = New SqlClient.SqlDataAdapter("", mDb.Connection)
          
            sDyssql = sSql.Split(";")
            For Each sOneS In sDyssql
                If Not sOneS Is Nothing And sOneS <> "" Then
                    mAdp.SelectCommand.CommandText = sOneS
                    If Not mTab Is Nothing Then
                        ' A fresh table for each query keeps every returned row attached to the
                        ' columns of its own query.
                        mTab = New DataTable
                    End If
                    mAdp.Fill(mTab)
                    If mTab.Rows.Count <= 0 Then
                        mReturnRows.Add(Nothing)

                    Else
                        mReturnRows.Add(mTab.Rows(0))

                    End If

                End If
            Next


            Return mReturnRows

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If

            If Not mTab Is Nothing Then
                mTab.Dispose()
            End If

            If Not mAdp Is Nothing Then
                mAdp.Dispose()
            End If
            
        End Try
    End Function


    '建议使用：用于返回一行,防止列信息丢失 
    '又有记录读出 要注意
    Public Function GetDataRow(ByVal sSql As String) As DataRow
        ' Returns the first row of the query's result, or Nothing when there is none. The row
        ' keeps its table's columns, so callers can read fields by name.
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mAdp As SqlClient.SqlDataAdapter = Nothing
        Dim mTab As New DataTable
        Dim drWorkRow As DataRow = Nothing
        Try
            mDb.OpenDBConnection()
            mAdp = New SqlClient.SqlDataAdapter(sSql, mDb.Connection)
            mAdp.Fill(mTab)
            If mTab.Rows.Count <= 0 Then
                Return Nothing
            Else
                drWorkRow = mTab.Rows(0)
                mAdp.Dispose()
                Return drWorkRow
            End If
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If

            If Not mTab Is Nothing Then
                mTab.Dispose()
            End If

            If Not mAdp Is Nothing Then
                mAdp.Dispose()
            End If

        End Try

    End Function
    ''' <summary>
    ''' Caller-connection variant of GetDataRow; the connection stays open.
    ''' </summary>
    Public Function GetDataRow(ByVal sSql As String, ByVal dCon As SqlClient.SqlConnection) As DataRow
        Dim mAdp As SqlClient.SqlDataAdapter = Nothing
        Dim mTab As DataTable = New DataTable
        Dim drWorkRow As DataRow = Nothing
        Try

            mAdp = New SqlClient.SqlDataAdapter(sSql, dCon)
            mAdp.Fill(mTab)
            If mTab.Rows.Count <= 0 Then
                Return Nothing
            Else
                drWorkRow = mTab.Rows(0)
                mAdp.Dispose()
                Return drWorkRow
            End If
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mTab Is Nothing Then
                mTab.Dispose()
            End If

            If Not mAdp Is Nothing Then
                mAdp.Dispose()
            End If

        End Try

    End Function
    ''' <summary>
    ''' Interface form that opens its own connection and returns the query's rows in a table named
    ''' sSetTableName. For text that ValidQuery flags, nothing is read, and the method returns an
    ''' empty table with no columns and the default name.
    ''' </summary>
    Public Function GetDataTable(ByVal sSql As String, Optional ByVal sSetTableName As String = "Table") As DataTable Implements IDbInterFace.GetDataTable
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If

        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mAdp As SqlClient.SqlDataAdapter = Nothing
        Dim mTab As New DataTable
        Try
            mDb.OpenDBConnection()
            mAdp = New SqlClient.SqlDataAdapter(sSql, mDb.Connection)
            If ValidQuery(sSql) Then
                mTab.TableName = sSetTableName
                mAdp.Fill(mTab)
            End If
            mAdp.Dispose()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If

            If Not mAdp Is Nothing Then
                mAdp.Dispose()
            End If

        End Try

        Return mTab

    End Function
    '   得到一个表
    Public Function GetDataTable(ByVal sSql As String, ByVal dCon As SqlClient.SqlConnection) As DataTable
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mAdp As SqlClient.SqlDataAdapter = Nothing
        Dim mTab As New DataTable
        Try

            mAdp = New SqlClient.SqlDataAdapter(sSql, dCon)
            ' The caller's connection stays open, and the table is named "Table" only when rows
            ' were read.
            If ValidQuery(sSql) Then
                mAdp.Fill(mTab)
                mTab.TableName = "Table"
            End If
            mAdp.Dispose()
            Return mTab
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mAdp Is Nothing Then
                mAdp.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Joins the values of column sField into a comma list, skipping a value when it equals the
    ''' previous row's value ignoring case. Rows "A", "a", "B", "A" give "A,B,A", so the input must
    ''' be sorted on sField for each value to appear once. An empty table returns "".
    ''' </summary>
    Public Function GetNameGroup(ByVal dTab As DataTable, ByVal sField As String) As String Implements IDbInterFace.GetNameGroup
        Dim mRow As DataRow
        Dim mLastName, mThisName, sRet As String
        sRet = ""
        mLastName = ""
        mThisName = ""
        For Each mRow In dTab.Rows
            ' Each cell is assigned to a String, so a DBNull in sField fails the conversion.
            mThisName = mRow.Item(sField)
            If UCase(mThisName) <> UCase(mLastName) Then
                sRet &= mThisName & ","
            End If
            mLastName = mThisName
        Next
        If sRet.Length > 0 Then
            sRet = Mid(sRet, 1, sRet.Length - 1)
        End If
        Return sRet
    End Function
    ''' <summary>
    ''' Always returns "" for the interface.
    ''' </summary>
    Public Function getTables() As String Implements IDbInterFace.getTables
        Return ""

    End Function
    '   得到一个数据集，在多标本报表使用
    Public Function GetDataSet(ByVal sSql As String, ByVal sTableNames() As String) As DataSet Implements IDbInterFace.GetDataSet
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Dim mAdp As SqlClient.SqlDataAdapter = Nothing
        Dim mDs As New DataSet
        Dim i As Short
        Try
            mDs.DataSetName = "DataSet"
            mDb.OpenDBConnection()
            mAdp = New SqlClient.SqlDataAdapter(sSql, mDb.Connection)
            mAdp.Fill(mDs)
            ' sTableNames must hold at least as many names as there are result sets; extra names
            ' are ignored.
            If Not sTableNames Is Nothing Then
                For i = 0 To mDs.Tables.Count - 1
                    mDs.Tables(i).TableName = sTableNames(i)
                Next
            End If
            Return mDs
        Catch ex As Exception
            WriteFile("GetDataSet(DB):" & vbCrLf & ex.Message, "APP")
            Return Nothing
        Finally
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
            End If
            If Not mAdp Is Nothing Then
                mAdp.Dispose()
            End If

        End Try
    End Function
    ''' <summary>
    ''' Same as the other GetDataSet but on the caller's open connection, and errors are rethrown
    ''' wrapped instead of being logged.
    ''' </summary>
    Public Function GetDataSet(ByVal sSql As String, ByVal sTableNames() As String, ByVal dCon As SqlClient.SqlConnection) As DataSet
        If isSqlOK(sSql) = False Then
            Throw New ApplicationException("有非法的指令语句请求执行!!")
        End If
        Dim mAdp As SqlClient.SqlDataAdapter = Nothing
        Dim mDs As New DataSet
        Dim i As Short
        Try
            mDs.DataSetName = "DataSet"
            mAdp = New SqlClient.SqlDataAdapter(sSql, dCon)
            mAdp.Fill(mDs)
            If Not sTableNames Is Nothing Then
                For i = 0 To mDs.Tables.Count - 1
                    mDs.Tables(i).TableName = sTableNames(i)
                Next

            End If
            Return mDs
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

            If Not mAdp Is Nothing Then
                mAdp.Dispose()
            End If

        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the text contains none of "INSERT ", "UPDATE " or "DELETE " in any
    ''' case. The GetDataTable overloads use it to skip reading rather than to throw. "select * from
    ''' t where note like '%update %'" returns False.
    ''' </summary>
    Private Shared Function ValidQuery(ByVal QueryString As String) As Boolean

        ' 检测一些基本的数据库修改关键词
        If (InStr(UCase(QueryString), "INSERT ") = 0 And _
            InStr(UCase(QueryString), "UPDATE ") = 0 And _
            InStr(UCase(QueryString), "DELETE ") = 0) Then
            Return True
        End If
        Return False

    End Function
#Region "析构，重置 , 释放资源"
    ''' <summary>
    ''' Set on the first Dispose call, so repeated calls find it already True.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Marks the instance disposed. The disposing branch does no work; the methods here keep no
    ''' connection in a field between calls.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#End Region

    ''' <summary>
    ''' Writes one line to Log\&lt;yyyyMMdd&gt;\&lt;yyyyMMdd&gt;.Log under the application base
    ''' folder, creating the day's folder first. Mode "APP" appends, and any other mode overwrites
    ''' the file. Every exception is swallowed, so logging never makes a caller fail.
    ''' </summary>
    Public Sub WriteFile(ByVal sString As String, Optional ByVal sMode As String = "APP")
        Dim sFilename As String = ""
        Dim strWriter As StreamWriter = Nothing
        Try
            sFilename = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & _
                 Format(Date.Now, "yyyyMMdd") & "\" & Format(Date.Now, "yyyyMMdd") & ".Log"
            If Not Directory.Exists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & _
                 Format(Date.Now, "yyyyMMdd")) Then
                Directory.CreateDirectory(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & _
                 Format(Date.Now, "yyyyMMdd"))
            End If
            If sMode = "APP" Then
                strWriter = New StreamWriter(sFilename, True, System.Text.Encoding.Default)
            Else
                strWriter = New StreamWriter(sFilename, False, System.Text.Encoding.Default)

            End If
            strWriter.WriteLine(sString)


        Catch ex As Exception

        Finally
            If Not strWriter Is Nothing Then
                strWriter.Close()
                strWriter.Dispose()
                strWriter = Nothing
            End If
        End Try
    End Sub


    ' Visual Basic 添加了可由 Dispose(ByVal disposing As Boolean) 重写的 Dispose 函数
    ' 以正确释放非托管资源。
Public Overloads sub Dispose() Implements IDisposable.Dispose
        ' 请勿更改此代码。将清理代码放入以上 Dispose(ByVal disposing As Boolean) 中。
        Dispose(True)
        ' Dispose(True) has already run, so the runtime is told not to finalize this instance.
        GC.SuppressFinalize(Me)
End Sub
end class
