Imports System.Data
Imports TableInfo
Imports System.Data.SqlClient

''' <summary>
''' Each public member either creates its own Mydb, calls OpenDBConnection, works on Mydb.Connection
''' and releases it in Finally, or takes a caller's SqlConnection and leaves that connection's
''' lifetime to the caller. Most members rethrow failures as ApplicationException with the original
''' exception as InnerException. GetDataTable, GetDataSet and CheckAndRunV2 instead report errors
''' through their return value.
''' </summary>
<Serializable()> _
Public Class DbHelper
    ''' <summary>
    ''' 获取表结构和索引
    ''' </summary>
    ''' <param name="sTableNames">如果有多个表用逗号分隔</param>
    Public Function GetTableStrusAndIndexs(ByVal sTableNames As String, ByVal sStru_Or_Index As String) As DataSet
        ' The mode string is tested by substring, so one call can ask for both parts. For example
        ' "结构和索引" adds T_Indexs first and then T_Structure. A string containing neither word
        ' returns an empty DataSet named STRU_AND_INDEX. Both private helpers share the one
        ' connection opened here.
        Dim ds As DataSet
        Dim Mydb As Mydb = New Mydb
        ds = New DataSet
        Try
            ds.DataSetName = "STRU_AND_INDEX"
            Mydb.OpenDBConnection()
            If UCase(sStru_Or_Index).Contains("索引") Then
                ds.Tables.Add(GetTablesIndexsK(sTableNames, Mydb.Connection))
            End If
            If UCase(sStru_Or_Index).Contains("结构") Then
                ds.Tables.Add(GetTableStructuresK(sTableNames, Mydb.Connection))
            End If
            Return ds
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then
                Mydb.CloseDBConnection()
                Mydb = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' The flag columns hold "Y" or "N" strings, not booleans. GetOneTableIndexs writes some of
    ''' them as "Table_name", "CLUSTERED", "UNIQUE" and "PRIMARY". That works because DataTable
    ''' column lookup falls back to a case-insensitive match when there is no exact one, so renamed
    ''' columns must stay unique regardless of case.
    ''' </summary>
    Private Function CreateIndexTable() As DataTable
        Dim dTab As DataTable
        dTab = New DataTable
        dTab.Columns.Add("table_name", GetType(String))
        dTab.Columns.Add("index_name", GetType(String))
        dTab.Columns.Add("clustered", GetType(String))
        dTab.Columns.Add("unique", GetType(String))
        dTab.Columns.Add("primary", GetType(String))
        dTab.Columns.Add("fields", GetType(String))
        dTab.TableName = "T_Indexs"
        Return dTab
    End Function

    ''' <summary>
    ''' The column names match the aliases in GetTableStructuresK's query, which lets
    ''' SqlDataAdapter.Fill map the fielddesc result by name into these typed columns.
    ''' GetTableStructures selects only the first three, so textlen, numlen and numdot stay DBNull
    ''' there.
    ''' </summary>
    Private Function CreateStructureTable() As DataTable
        Dim dTab As DataTable
        dTab = New DataTable
        dTab.Columns.Add("table_name", GetType(String))
        dTab.Columns.Add("field_name", GetType(String))
        dTab.Columns.Add("field_Type", GetType(String))
        dTab.Columns.Add("textlen", GetType(Int16))
        dTab.Columns.Add("numlen", GetType(Int16))
        dTab.Columns.Add("numdot", GetType(Int16))
        dTab.TableName = "T_Structure"
        Return dTab
    End Function
    ''' <summary>
    ''' Uses the caller's open connection and leaves it open. All tables' rows accumulate in one
    ''' T_Indexs table in the order the names are given: "A,B" yields A's indexes, then B's.
    ''' </summary>
    Private Function GetTablesIndexsK(ByVal sTableNames As String, ByVal mCon As SqlClient.SqlConnection) As DataTable
        Dim arr() As String, sTabName As String
        Dim dTab As DataTable
        ' Names are not trimmed. "A, B" passes " B" with its leading space to sp_helpindex, and
        ' the empty piece from "A,,B" is sent as an empty name.
        arr = sTableNames.Split(",")
        dTab = CreateIndexTable()
        Try
            For Each sTabName In arr
                GetOneTableIndexs(sTabName, dTab, mCon)
            Next
            Return dTab
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Same loop as GetTablesIndexsK but owns its connection. The first table that fails stops the
    ''' loop, and the partly filled table is lost with the exception.
    ''' </summary>
    Public Function GetTablesIndexs(ByVal sTableNames As String) As DataTable
        Dim arr() As String, sTabName As String
        Dim dTab As DataTable
        arr = sTableNames.Split(",")
        dTab = CreateIndexTable()
        Dim Mydb As Mydb = New Mydb
        Try
            Mydb.OpenDBConnection()
            For Each sTabName In arr
                GetOneTableIndexs(sTabName, dTab, Mydb.Connection)
            Next
            Return dTab
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then
                Mydb.CloseDBConnection()
                Mydb = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' sp_helpindex returns one row per index with name, description and key list, read here by
    ''' ordinals 0, 1 and 2. The description is uppercased and turned into Y/N flags. "clustered,
    ''' unique, primary key located on PRIMARY" sets all three flags to Y, while "nonclustered
    ''' located on PRIMARY" sets none.
    ''' </summary>
    Private Sub GetOneTableIndexs(ByVal sTabName As String, ByRef dFillTable As DataTable, ByVal dCon As SqlClient.SqlConnection)
        Dim dCommand As SqlClient.SqlCommand = Nothing
        Dim sIndexName As String, sStatus As String, sFeilds As String
        Dim dReader As SqlClient.SqlDataReader = Nothing : Dim addNewRow As DataRow = Nothing
        Try
            dCommand = New SqlClient.SqlCommand("sp_helpindex", dCon)
            dCommand.CommandType = CommandType.StoredProcedure
            ' A CommandTimeout of 0 makes the command wait without limit.
            dCommand.CommandTimeout = 0
            dCommand.Parameters.Add(New SqlClient.SqlParameter("@objname", SqlDbType.NVarChar))
            dCommand.Parameters("@objname").Value = sTabName
            dReader = dCommand.ExecuteReader()
            Do While dReader.Read()
                sIndexName = dReader(0).ToString
                sStatus = UCase(dReader(1).ToString)
                sFeilds = dReader(2).ToString
                addNewRow = dFillTable.NewRow
                addNewRow.Item("Table_name") = sTabName
                ' Prefixing the table name keeps index names distinct across tables: table Orders
                ' with index PK_Orders gives "Orders_PK_Orders".
                addNewRow.Item("index_name") = sTabName & "_" & sIndexName
                addNewRow.Item("fields") = sFeilds
                addNewRow.Item("clustered") = "N"
                addNewRow.Item("unique") = "N"
                addNewRow.Item("primary") = "N"
                ' StartsWith rather than Contains keeps "NONCLUSTERED" from matching, since that
                ' word contains "CLUSTERED".
                If sStatus.StartsWith("CLUSTERED") Then addNewRow.Item("CLUSTERED") = "Y"
                If sStatus.Contains("UNIQUE") Then addNewRow.Item("UNIQUE") = "Y"
                ' Testing for "PRIMARY KEY" instead of "PRIMARY" avoids matching filegroup text
                ' such as "located on PRIMARY" in the description.
                If sStatus.Contains("PRIMARY KEY") Then addNewRow.Item("PRIMARY") = "Y"
                dFillTable.Rows.Add(addNewRow)
            Loop
            ' AcceptChanges marks every row in the shared table as Unchanged, including rows added
            ' by earlier calls for other tables. As a result an adapter does not treat them as
            ' pending inserts.
            dFillTable.AcceptChanges()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not dCommand Is Nothing Then
                dCommand.Dispose()
                dCommand = Nothing
            End If
            If Not dReader Is Nothing Then
                dReader.Close()
                dReader = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Each name becomes one query against fielddesc, appended into the same T_Structure table
    ''' through the private GetDataTable overload. Doubling single quotes turns a name like O'Neil
    ''' into 'O''Neil' inside the literal.
    ''' </summary>
    Private Function GetTableStructuresK(ByVal sTableNames As String, ByVal mCon As SqlClient.SqlConnection) As DataTable
        Dim arr() As String, sTabName As String
        Dim dTab As DataTable, arrDY() As String
        arr = sTableNames.Split(",")
        dTab = CreateStructureTable()
        Dim dFillTab As DataTable = Nothing
        Try
            arrDY = sTableNames.Split(",")
            For Each sTabName In arrDY
                ' GetDataTable runs ValidQuery on the built text. A table name containing "insert
                ' ", "update " or "delete " therefore skips its query silently and adds no rows
                ' for that name.
                GetDataTable("select table_name,field_name,type as field_type, length AS textlen ,numlength as numlen ,numws as numdot from fielddesc where table_name='" & Replace(sTabName, "'", "''") & "'", dTab, mCon)
            Next
            Return dTab
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Owns its connection and fills only the name and type columns; the length columns of
    ''' T_Structure stay empty.
    ''' </summary>
    Public Function GetTableStructures(ByVal sTableNames As String) As DataTable
        Dim arr() As String, sTabName As String
        Dim dTab As DataTable, arrDY() As String
        arr = sTableNames.Split(",")
        dTab = CreateStructureTable()
        Dim dFillTab As DataTable = Nothing
        Dim Mydb As Mydb = New Mydb
        Try
            Mydb.OpenDBConnection()
            arrDY = sTableNames.Split(",")
            For Each sTabName In arrDY
                GetDataTable("select table_name,field_name,type as field_type from fielddesc where table_name='" & Replace(sTabName, "'", "''") & "'", dTab, Mydb.Connection)
            Next
            Return dTab
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then
                Mydb.CloseDBConnection()
                Mydb = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' dTab must already exist. Fill appends to it, which is how GetTableStructuresK collects rows
    ''' for several tables. Text rejected by ValidQuery adds nothing and raises no error. This
    ''' three-argument Sub is distinct from the public two-argument GetDataTable Function, which
    ''' returns a new table.
    ''' </summary>
    Private Sub GetDataTable(ByVal sSql As String, ByRef dTab As DataTable, ByVal dcon As SqlClient.SqlConnection)
        Dim dda As SqlClient.SqlDataAdapter = Nothing

        Try
            dda = New SqlClient.SqlDataAdapter(sSql, dcon)
            If ValidQuery(sSql) Then
                dda.Fill(dTab)
            End If
            dda.Dispose()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not dda Is Nothing Then dda.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' ImportRow copies values and RowState, matching columns by name, so source columns that
    ''' FilldTab lacks are dropped. With dAcceptChanges True and at least one row copied, every row
    ''' in FilldTab, old and new, becomes Unchanged. A null argument or an empty source leaves
    ''' FilldTab untouched.
    ''' </summary>
    Public Sub FillDataTable(ByRef FilldTab As DataTable, ByVal dTab As DataTable, Optional ByVal dAcceptChanges As Boolean = True)
        If FilldTab Is Nothing Or dTab Is Nothing Then
            Exit Sub
        End If
        Dim bl As Boolean = False
        For Each addNewRow As DataRow In dTab.Rows
            FilldTab.ImportRow(addNewRow)
            bl = True
        Next
        If bl Then
            If dAcceptChanges Then FilldTab.AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' 多条语句校验后多条更新
    ''' </summary>
    ''' <param name="dCheckRunTable">表内3列，第1列存放校验的SbCheck,第2列存放更新语句SqlHaveRun,第3列存放更新语句SqlNoHaveRun</param>
    Public Function CheckAndRunMore(ByVal dCheckRunTable As DataTable) As Boolean
        ' Rows run in order on one connection and one reused command. Each row's check query
        ' decides whether SqlHaveRun or SqlNoHaveRun runs, and an empty string skips that branch.
        ' The first error stops the loop and is rethrown, but statements from earlier rows have
        ' already run. True is returned only after every row has completed.
        Dim dd As Boolean = False : Dim sSelect As String = ""
        Dim Mydb As Mydb = New Mydb
        Dim dCom As SqlCommand = Nothing, drs As SqlDataReader = Nothing
        Dim sSqlHaveRun As String = "", sSqlNoHaveRun As String = "", sSbCheck As String = ""
        Dim dExec As Integer = 0
        Try
            Mydb.OpenDBConnection()
            dCom = New SqlCommand : drs = Nothing
            dCom.Connection = Mydb.Connection
            For Each drRow As DataRow In dCheckRunTable.Rows
                dExec = dExec + 1
                ' Columns are read by name (sqlcheck, SqlHaveRun, SqlNoHaveRun), not by position,
                ' and assigned to String, so a DBNull in any of them throws. Pass "" to skip a
                ' branch.
                sSbCheck = drRow("sqlcheck") : sSqlHaveRun = drRow("SqlHaveRun") : sSqlNoHaveRun = drRow("SqlNoHaveRun")
                dCom.CommandText = sSbCheck
                ' The reader has to be closed before ExecuteNonQuery on the same connection, which
                ' is why HasRows is copied into dd first. A check returning one row with any
                ' value, even 0 or NULL, counts as existing.
                drs = dCom.ExecuteReader(CommandBehavior.SingleRow)
                If drs.HasRows Then dd = True Else dd = False
                drs.Close()
                If dd = True Then
                    If Not sSqlHaveRun = "" Then
                        ' Timeout 0 is set only before an update. Because the command is reused,
                        ' it also applies to every later check, while the first check runs with
                        ' the default timeout.
                        dCom.CommandType = CommandType.Text : dCom.CommandTimeout = 0
                        dCom.CommandText = sSqlHaveRun : dCom.ExecuteNonQuery()
                    End If
                Else
                    If Not sSqlNoHaveRun = "" Then
                        dCom.CommandType = CommandType.Text : dCom.CommandTimeout = 0
                        dCom.CommandText = sSqlNoHaveRun : dCom.ExecuteNonQuery()
                    End If
                End If

                ' dExec counts processed rows. After every 300th row the thread pauses 20 ms, so
                ' 1000 rows give three pauses.
                If dExec >= 300 Then
                    System.Threading.Thread.Sleep(20)
                    dExec = 0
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
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
            If Not drs Is Nothing Then drs.Close() : drs = Nothing
            If Not dCom Is Nothing Then dCom.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs the first column of each row as a text command, in row order, on one connection with
    ''' the default command timeout. The first failure stops the loop, and earlier statements stay
    ''' applied. A DBNull in column 0 fails its conversion to String.
    ''' </summary>
    Public Function RunSqlMore(ByVal dRunTable As DataTable) As Boolean
        Dim sSelect As String = "", dCom As SqlCommand = Nothing
        Dim Mydb As Mydb = New Mydb
        Try
            Mydb.OpenDBConnection()
            dCom = New SqlCommand
            dCom.CommandType = CommandType.Text
            dCom.Connection = Mydb.Connection
            For Each drRow As DataRow In dRunTable.Rows
                sSelect = drRow(0)
                dCom.CommandText = sSelect : dCom.ExecuteNonQuery()
            Next
            Return True
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not dCom Is Nothing Then dCom.Dispose()
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
        End Try
    End Function
    ''' <summary>
    ''' The Boolean reports the check outcome, not whether an update ran. It is True when the check
    ''' returned a row and False otherwise, even if the matching statement was empty and skipped.
    ''' </summary>
    Public Function CheckAndRun(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String) As Boolean
        Dim dd As Boolean = False : Dim sSelect As String = ""
        Dim Mydb As Mydb = New Mydb
        Dim dCom As SqlCommand = Nothing, drs As SqlDataReader = Nothing
        Try
            Mydb.OpenDBConnection()
            dCom = New SqlCommand : drs = Nothing
            dCom.CommandText = sSqlCheck
            dCom.Connection = Mydb.Connection
            drs = dCom.ExecuteReader(CommandBehavior.SingleRow)
            If drs.HasRows Then dd = True Else dd = False
            drs.Close() : drs = Nothing
            If dd = True Then
                If Not sSqlHaveRun = "" Then
                    dCom.CommandType = CommandType.Text : dCom.CommandTimeout = 0
                    dCom.CommandText = sSqlHaveRun : dCom.ExecuteNonQuery()
                End If
                Return True
            Else
                If Not sSqlNoHaveRun = "" Then
                    dCom.CommandType = CommandType.Text : dCom.CommandTimeout = 0
                    dCom.CommandText = sSqlNoHaveRun : dCom.ExecuteNonQuery()
                End If
                Return False
            End If
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
        End Try

    End Function
    ''' <summary>
    ''' 检查+执行  扩展方法2 添加UpdateDb连接参数版
    ''' </summary>
    Public Function CheckAndRunV2(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String, ByVal dCon As SqlConnection) As String
        ' Works on the caller's open connection and returns instead of throwing. The result is
        ' "HAVERUN" or "NOHAVERUN" for the two branches, or else the exception's message, so
        ' callers must compare against exactly those two tokens to detect failure.
        Dim dd As Boolean = False : Dim sSelect As String = ""
        Dim dCom As SqlCommand = Nothing, drs As SqlDataReader = Nothing
        Try
            dCom = New SqlCommand : drs = Nothing
            dCom.CommandText = sSqlCheck
            dCom.Connection = dCon
            drs = dCom.ExecuteReader(CommandBehavior.SingleRow)
            If drs.HasRows Then dd = True Else dd = False
            drs.Close() : drs = Nothing
            If dd = True Then
                If Not sSqlHaveRun = "" Then
                    dCom.CommandType = CommandType.Text : dCom.CommandTimeout = 0
                    dCom.CommandText = sSqlHaveRun : dCom.ExecuteNonQuery()
                End If
                Return "HAVERUN"
            Else
                If Not sSqlNoHaveRun = "" Then
                    dCom.CommandType = CommandType.Text : dCom.CommandTimeout = 0
                    dCom.CommandText = sSqlNoHaveRun : dCom.ExecuteNonQuery()
                End If
                Return "NOHAVERUN"
            End If
        Catch ex As Exception
            Return ex.Message
        Finally

        End Try

    End Function
    ''' <summary>
    ''' 检查+执行的扩展方法，添加UpdateDb连接参数版
    ''' </summary>
    Public Function CheckAndRun(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String, ByVal dCon As SqlConnection) As Boolean
        ' Same flow as CheckAndRun but on the caller's connection, which stays open. Unlike
        ' CheckAndRunV2, it throws on failure.
        Dim dd As Boolean = False : Dim sSelect As String = ""
        Dim dCom As SqlCommand = Nothing, drs As SqlDataReader = Nothing
        Try
            dCom = New SqlCommand : drs = Nothing
            dCom.CommandText = sSqlCheck
            dCom.Connection = dCon
            drs = dCom.ExecuteReader(CommandBehavior.SingleRow)
            If drs.HasRows Then dd = True Else dd = False
            drs.Close() : drs = Nothing
            If dd = True Then
                If Not sSqlHaveRun = "" Then
                    dCom.CommandType = CommandType.Text : dCom.CommandTimeout = 0
                    dCom.CommandText = sSqlHaveRun : dCom.ExecuteNonQuery()
                End If
                Return True
            Else
                If Not sSqlNoHaveRun = "" Then
                    dCom.CommandType = CommandType.Text : dCom.CommandTimeout = 0
                    dCom.CommandText = sSqlNoHaveRun : dCom.ExecuteNonQuery()
                End If
                Return False
            End If
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' 根据文件更新/插入/创建等报表语句
    ''' </summary>
    ''' <param name="sSqlFile">文件名(全路径)</param>
    ''' <param name="sParaList">语句中的动态参数，用逗号分隔,例:sParalist="日期=2013-12-12,期间=3,主要版=3主要版测试"</param>
    ''' <param name="sUserId">客户端的用户ID</param>
    ''' <param name="sRunBz">默认为GO,可指定为分号，效果一样</param>
    Public Sub RunSqlFileReport(ByVal sSqlFile As String, ByVal sParaList As String, ByVal sUserId As String, Optional ByVal sRunBz As String = "GO", Optional ByVal nTimeOut As Int16 = 0)
        ' A missing file returns silently. The file is read in the system default code page and
        ' split into batches at lines that, trimmed and compared case-insensitively, equal sRunBz;
        ' blank lines are dropped. Each batch has its placeholders substituted before running, and
        ' trailing text after the last separator still runs. nTimeOut is Int16, so at most 32767
        ' seconds, and 0 waits without limit.
        Dim dCommand As SqlCommand
        If Not System.IO.File.Exists(sSqlFile) Then Exit Sub
        Dim Mydb As Mydb = New Mydb : dCommand = New SqlCommand
        Dim dtWebUser As DataTable = Nothing
        Try
            Mydb.OpenDBConnection()
            dCommand.Connection = Mydb.Connection
            dCommand.CommandTimeout = nTimeOut
            ' The public GetDataTable returns Nothing when its query fails. In that case, or when
            ' the user has no webuser row, ReplReportPara returns at once, so neither column nor
            ' sParaList placeholders are replaced.
            dtWebUser = GetDataTable("select * from webuser where userid='" & Replace(sUserId, "'", "''") & "'", Mydb.Connection)
            Dim sr As System.IO.StreamReader = Nothing
            Try
                sr = New System.IO.StreamReader(sSqlFile, System.Text.Encoding.Default)
                Dim sAllString As String = "" : Dim sOneLine As String
                Do
                    sOneLine = sr.ReadLine()
                    If Not sOneLine Is Nothing Then
                        sOneLine = sOneLine.Trim()
                        ' Only a line that is exactly the separator ends a batch. With sRunBz ";"
                        ' a line holding just ";" splits, but "select 1;" stays inside the batch.
                        ' "go" matches "GO", while "GO 2" does not. Consecutive separators are
                        ' harmless because an empty batch is not sent.
                        If UCase(sOneLine) = UCase(sRunBz) Then   '遇到GO也执行
                            If sAllString <> "" Then
                                Try
                                    ReplReportPara(sAllString, dtWebUser, sParaList)
                                    dCommand.CommandText = sAllString
                                    dCommand.ExecuteNonQuery()
                                Catch ex As Exception
                                    Throw New ApplicationException(ex.Message, ex)
                                End Try

                            End If
                            sAllString = ""
                        Else
                            '遇到语句累加，只有累加不为空的
                            If sOneLine <> "" Then sAllString = sAllString & sOneLine & vbCrLf
                        End If
                    End If
                Loop While sOneLine IsNot Nothing
                ' Runs whatever followed the last separator, so a file without any separator line
                ' runs as one batch.
                If Not sAllString = "" Then
                    ReplReportPara(sAllString, dtWebUser, sParaList)
                    dCommand.CommandText = sAllString
                    dCommand.ExecuteNonQuery()
                End If
                Exit Sub
            Catch ex As Exception
                Throw New ApplicationException(ex.Message, ex)
            Finally
                If Not sr Is Nothing Then sr.Close()
            End Try

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not dCommand Is Nothing Then
                dCommand.Dispose()
                dCommand = Nothing
            End If
            If Not Mydb Is Nothing Then Mydb.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' 根据webuser的一行数据和 用户期望输入的参数内容  替换报表语句 <@日期>  <@主要版> 成实际的内容
    ''' </summary>
    ''' <param name="sString">这个要被替换的语句</param>
    ''' <param name="dTab">有字段名的【一行】表格</param>
    ''' <param name="sParaList">期望用户输入的实际替换语句所需的动态参数，用逗号分隔</param>
    Private Sub ReplReportPara(ByRef sString As String, ByVal dTab As DataTable, ByVal sParaList As String)
        ' sString is changed in place, and only row 0 of dTab is used. Each column name is
        ' uppercased and Replace compares case-sensitively by default, so placeholders must be
        ' upper case. A column userid with value u01 replaces "<@USERID>" but not "<@userid>".
        ' Columns are applied before sParaList, so a column placeholder wins over a parameter of
        ' the same name.
        If dTab Is Nothing Then Exit Sub
        If dTab.Rows.Count <= 0 Then Exit Sub
        Dim i As Int16 = 0 : Dim sTemp As String = ""
        Dim sP As String = "", sV As String = "", arr() As String, END_I As Int16
        For i = 0 To dTab.Columns.Count - 1  '先替换表里面的
            If IsDBNull(dTab.Rows(0)(i)) Or IsNothing(dTab.Rows(0)(i)) Then
                sV = ""
            Else
                sV = dTab.Rows(0)(i)
            End If
            sP = UCase(dTab.Columns(i).ColumnName)
            sString = Replace(sString, "<@" & sP & ">", sV)
        Next
        sV = "" : sP = ""
        ' Entries are split on every comma, so a value cannot itself contain a comma, and names
        ' are matched exactly as given. Only sParaList values get single quotes doubled:
        ' "a=1,b=x'y" replaces "<@a>" with 1 and "<@b>" with x''y. Webuser column values are
        ' inserted as they are.
        For Each sTemp In sParaList.Split(",")
            If sTemp <> "" Then
                GetPv(sTemp, sP, sV)
                sString = Replace(sString, "<@" & sP & ">", Replace(sV, "'", "''"))
            End If
        Next

    End Sub
    Private Sub GetPv(ByVal sString As String, ByRef sP As String, ByRef sV As String)
        ' Splits at the first "=" using 1-based Mid. For "k=12", IndexOf gives 1, sP = Mid(s,1,1)
        ' = "k", and sV = Mid(s,3,3) = "12". A value may contain "=": "k=a=b" gives "a=b". An
        ' entry with no "=" makes Mid fail on length -1 and throws.
        Dim i As Int16 = 0
        Try
            i = sString.IndexOf("=")
            sP = Mid(sString, 1, i)
            sV = Mid(sString, i + 2, sString.Length - i)
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' 根据文件更新/插入/创建等语句
    ''' </summary>
    ''' <param name="sSqlFile">文件名(全路径)</param>
    ''' <param name="sRunBz">默认为GO,可指定为分号，效果一样</param>
    Public Sub RunSqlFile(ByVal sSqlFile As String, Optional ByVal sRunBz As String = "GO", Optional ByVal nTimeOut As Int16 = 0)
        ' Same batching as RunSqlFileReport but without the webuser lookup or any placeholder
        ' substitution. A missing file also returns silently.
        Dim dCommand As SqlCommand
        If Not System.IO.File.Exists(sSqlFile) Then Exit Sub
        Dim Mydb As Mydb = New Mydb : dCommand = New SqlCommand
        Try
            Mydb.OpenDBConnection()
            dCommand.Connection = Mydb.Connection
            dCommand.CommandTimeout = nTimeOut
            Dim sr As System.IO.StreamReader = Nothing
            Try
                sr = New System.IO.StreamReader(sSqlFile, System.Text.Encoding.Default)
                Dim sAllString As String = "" : Dim sOneLine As String
                Do
                    sOneLine = sr.ReadLine()
                    If Not sOneLine Is Nothing Then
                        sOneLine = sOneLine.Trim()
                        If UCase(sOneLine) = UCase(sRunBz) Then   '遇到GO也执行
                            If sAllString <> "" Then
                                Try
                                    dCommand.CommandText = sAllString
                                    dCommand.ExecuteNonQuery()
                                Catch ex As Exception
                                    Throw New ApplicationException(ex.Message, ex)
                                End Try

                            End If
                            sAllString = ""
                        Else
                            '遇到语句累加，只有累加不为空的
                            If sOneLine <> "" Then sAllString = sAllString & sOneLine & vbCrLf
                        End If
                    End If

                Loop While sOneLine IsNot Nothing
                If Not sAllString = "" Then
                    dCommand.CommandText = sAllString
                    dCommand.ExecuteNonQuery()
                End If
                Exit Sub
            Catch ex As Exception
                Throw New ApplicationException(ex.Message, ex)
            Finally
                If Not sr Is Nothing Then sr.Close()
            End Try

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not dCommand Is Nothing Then
                dCommand.Dispose()
                dCommand = Nothing
            End If
            If Not Mydb Is Nothing Then Mydb.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' 根据文件更新/插入/创建等语句
    ''' </summary>
    ''' <param name="sSql">Sql脚本</param>
    ''' <param name="sRunBz">默认为GO,可指定为分号，效果一样</param>
    Public Sub RunSqlScript(ByVal sSql As String, Optional ByVal sRunBz As String = "GO", Optional ByVal nTimeOut As Int16 = 0)
        Dim dCommand As SqlCommand
        ' Applies the same batching to an in-memory script split into lines. Each piece is trimmed
        ' before comparison, so surrounding whitespace never stops a separator match.
        Dim Mydb As Mydb = New Mydb : dCommand = New SqlCommand
        Dim sOneLine As String = "", sAllString As String = ""
        Try
            Mydb.OpenDBConnection()
            dCommand.Connection = Mydb.Connection : dCommand.CommandTimeout = nTimeOut
            For Each sOneLine In sSql.Split(vbCrLf)
                Try
                    If Not sOneLine Is Nothing Then
                        sOneLine = sOneLine.Trim()
                        If UCase(sOneLine) = UCase(sRunBz) Then   '遇到GO也执行
                            If sAllString <> "" Then
                                Try
                                    dCommand.CommandText = sAllString
                                    dCommand.ExecuteNonQuery()
                                Catch ex As Exception
                                    Throw New ApplicationException(ex.Message, ex)
                                End Try
                            End If
                            sAllString = ""
                        Else
                            '遇到语句累加，只有累加不为空的
                            If sOneLine <> "" Then sAllString = sAllString & sOneLine & vbCrLf
                        End If
                    End If
                Catch ex As Exception
                    Throw New ApplicationException(ex.Message, ex)
                End Try
            Next
            If Not sAllString = "" Then
                dCommand.CommandText = sAllString
                dCommand.ExecuteNonQuery()
            End If
            Exit Sub
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not dCommand Is Nothing Then
                dCommand.Dispose()
                dCommand = Nothing
            End If
            If Not Mydb Is Nothing Then
                Mydb.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' 执行sql语句，返回多个cstr,cnum,....今天收到分号 关于SqlServer的分号，BS表示不支持，分号最好不用，太容易混淆
    ''' </summary>
    ''' <param name="sSql">要执行的sql语句</param>
    ''' <param name="sMode">V:表示返回类型为文本，N则要返回数字的0字符串</param>
    Public Function RunOneOneS(ByVal sSql As String, Optional ByVal sMode As String = "V") As String
        ' Splits sSql at every ";" and runs each non-empty piece with ExecuteScalar, joining the
        ' results with commas in order. "select 1;select null" gives "1," in V mode and "1,0" in N
        ' mode. Pieces holding only whitespace are still sent. In N mode Str gives positive
        ' numbers a leading space, which Trim removes.
        Dim dCommand As SqlCommand : dCommand = Nothing
        Dim Mydb As Mydb = New Mydb
        Dim sPV As Object : Dim sPam As Object = "" : Dim i As Int16
        Dim sRet As String = ""
        Try
            Mydb.OpenDBConnection()
            dCommand = New SqlCommand("", Mydb.Connection)
            dCommand.CommandType = CommandType.Text : dCommand.CommandTimeout = 0
            i = -1
            For Each sSelect In sSql.Split(";")
                Try
                    i = i + 1
                    If Not sSelect Is Nothing And Not sSelect = "" Then
                        dCommand.CommandText = sSelect
                        sPam = dCommand.ExecuteScalar
                        If sMode = "V" Then
                            If IsDBNull(sPam) Then sPam = ""
                            If IsNothing(sPam) Then sPam = ""
                        End If
                        If sMode = "N" Then
                            If IsDBNull(sPam) Then sPam = "0"
                            If IsNothing(sPam) Then sPam = "0"
                            sPam = Trim(Str(sPam))
                        End If
                        sRet = sRet & sPam & ","
                    End If
                Catch ex As Exception
                    Throw New ApplicationException(ex.Message, ex)
                Finally

                End Try
            Next
            ' Drops the final comma. If no piece ran, the result is "".
            If sRet.Length > 0 Then
                sRet = Mid(sRet, 1, sRet.Length - 1)
            End If
            Return sRet
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
        End Try
    End Function
    ''' <summary>
    ''' 执行返回第一行第一列
    ''' </summary>
    ''' <param name="sSql">要执行的sql语句</param>
    ''' <param name="mCon">数据库连接</param>
    ''' <param name="sMode">V:表示返回类型为文本，N则要返回数字的0字符串</param>
    Public Function RunOneOne(ByVal sSql As String, ByVal mCon As SqlClient.SqlConnection, Optional ByVal sMode As String = "V") As String
        ' Uses the caller's connection with a 5-second timeout. In N mode a null becomes 0, and
        ' Str formats numbers with a period as decimal separator regardless of culture, so 12.5
        ' gives "12.5". In V mode a null becomes "". Any other mode returns the value's string
        ' form, with a null still ending as "" through the check below.
        Dim dCommand As SqlClient.SqlCommand : dCommand = Nothing
        Try
            dCommand = New SqlClient.SqlCommand(sSql, mCon)
            dCommand.CommandType = CommandType.Text : dCommand.CommandTimeout = 5
            Dim sPam = dCommand.ExecuteScalar
            If sMode = "V" Then
                If IsDBNull(sPam) Then sPam = ""
                If IsNothing(sPam) Then sPam = ""
            End If
            If sMode = "N" Then
                If IsDBNull(sPam) Then sPam = 0
                If IsNothing(sPam) Then sPam = 0
                sPam = Trim(Str(sPam))
            End If
            Dim sRetPam As String = sPam
            If IsNothing(sRetPam) Then sRetPam = ""
            dCommand.Dispose() : dCommand = Nothing
            Return sRetPam
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try

    End Function
    Public Function RunOneOne(ByVal sSql As String, Optional ByVal sMode As String = "V") As String
        ' Same conversion as the overload above, but on its own connection with no timeout limit.
        ' Finally disposes Mydb and the command.
        Dim dCommand As SqlClient.SqlCommand : dCommand = Nothing
        Dim Mydb As Mydb = New Mydb
        Dim sRetPam As String
        Dim sPam As Object = ""
        Try
            Mydb.OpenDBConnection()
            dCommand = New SqlClient.SqlCommand(sSql, Mydb.Connection)
            dCommand.CommandType = CommandType.Text : dCommand.CommandTimeout = 0
            sPam = dCommand.ExecuteScalar
            If sMode = "V" Then
                If IsDBNull(sPam) Then sPam = ""
                If IsNothing(sPam) Then sPam = ""
            End If
            If sMode = "N" Then
                If IsDBNull(sPam) Then sPam = 0
                If IsNothing(sPam) Then sPam = 0
                sPam = Trim(Str(sPam))
            End If
            sRetPam = sPam
            If IsNothing(sRetPam) Then sRetPam = ""
            dCommand.Dispose() : dCommand = Nothing
            Return sRetPam
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.Dispose()
            If Not dCommand Is Nothing Then dCommand.Dispose()
        End Try

    End Function

    Public Sub RunSqlIud(ByVal sSql As String)
        ' Runs one statement with the default command timeout and discards the affected-row count.
        ' The connection is closed in Finally.
        Dim Mydb As Mydb = New Mydb : Dim dComm As SqlClient.SqlCommand = Nothing
        Try
            Mydb.OpenDBConnection()
            dComm = New SqlClient.SqlCommand(sSql, Mydb.Connection)
            dComm.CommandType = CommandType.Text
            dComm.ExecuteNonQuery()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
            If Not dComm Is Nothing Then dComm.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' 使用外部连接执行Sql语句，如UpdateSql。不再使用Mydb 
    ''' </summary>
    Public Sub RunSqlIud(ByVal sSql As String, ByVal dCon As SqlClient.SqlConnection)
        ' Runs on the caller's connection, which must already be open and stays open.
        Dim dComm As SqlClient.SqlCommand = Nothing
        Try
            dComm = New SqlClient.SqlCommand(sSql, dCon)
            dComm.CommandType = CommandType.Text
            dComm.ExecuteNonQuery()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not dComm Is Nothing Then dComm.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' 判断表中是否有满足条件的数据
    ''' </summary>
    ''' <param name="sWhere">Where也可以不传</param>
    Public Function IsExists(ByVal sTableName As String, ByVal sWhere As String) As Boolean
        ' Builds "Select Top 1 'Y' from <table><where>". sWhere gets " Where " prepended unless it
        ' already contains WHERE anywhere, case-insensitive. "id=5" becomes " Where id=5", and ""
        ' adds just a space. A condition such as "nowhere=1" counts as already having WHERE and is
        ' sent without the keyword.
        Dim Mydb As Mydb = New Mydb
        Dim dRead As SqlDataReader = Nothing
        Dim sSelect As String, strWhere As String, dComm As SqlClient.SqlCommand = Nothing
        Try
            If Not (UCase(sWhere).Contains("WHERE")) And Not sWhere = "" Then
                strWhere = " Where " + sWhere
            Else
                strWhere = " " + sWhere
            End If
            sSelect = "Select Top 1 'Y' from " & sTableName & strWhere
            Mydb.OpenDBConnection()
            dComm = New SqlClient.SqlCommand(sSelect, Mydb.Connection)
            dRead = dComm.ExecuteReader(CommandBehavior.SingleRow)
            If Not dRead.HasRows Then Return False
            Return True
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
            If Not dComm Is Nothing Then
                dComm.Dispose() : dComm = Nothing
            End If
            If Not dRead Is Nothing Then
                dRead.Close() : dRead = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' 判断表中是否有满足条件的数据 批量
    ''' </summary>
    ''' <param name="sWhere">每个数据表一行
    ''' 注意:分行用分号，如每行都有where时，不要输入Where，如没有 任意一行没有时，要输入Where
    '''</param>
    Public Function IsExistsMore(ByVal sTableName As String, ByVal sWhere As String) As ArrayList
        ' Table names and conditions are both split on ";" and paired by position, giving one
        ' Boolean per table in order. sWhere needs at least as many parts as there are tables,
        ' otherwise the index lookup throws. An empty sWhere therefore works only for a single
        ' table.
        Dim Mydb As Mydb = New Mydb : Dim aList As ArrayList = New ArrayList
        Dim i As Int16 : Dim dRead As SqlDataReader = Nothing
        Dim sSelect As String, sWhereItem As String, dComm As SqlClient.SqlCommand = Nothing
        Dim sCurTable As String
        Try
            i = 0
            For Each sCurTable In sTableName.Split(";")
                ' The emptiness test looks at the whole sWhere, not the current part. In "a=1;"
                ' the empty second part still gets " Where " prepended.
                If Not (UCase(sWhere.Split(";")(i)).Contains("WHERE")) And Not sWhere = "" Then
                    sWhereItem = " Where " + sWhere.Split(";")(i)
                Else
                    sWhereItem = " " + sWhere.Split(";")(i)
                End If
                i = i + 1
                sSelect = "Select Top 1 'Y' from " & sCurTable & sWhereItem
                Mydb.OpenDBConnection()
                dComm = New SqlClient.SqlCommand(sSelect, Mydb.Connection)
                dRead = dComm.ExecuteReader(CommandBehavior.SingleRow)
                If Not dRead.HasRows Then
                    aList.Add(False)
                Else
                    aList.Add(True)
                End If
                ' Closing the reader before the next iteration lets the command run again on the
                ' same connection.
                dRead.Close()
            Next
            Return aList
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
            If Not dComm Is Nothing Then
                dComm.Dispose() : dComm = Nothing
            End If
            If Not dRead Is Nothing Then
                dRead.Close() : dRead = Nothing
            End If
        End Try
    End Function

    Public Sub UpdateDatatable(ByVal dTab As DataTable, ByVal sSelect As String)

        ' SqlCommandBuilder derives INSERT, UPDATE and DELETE commands from sSelect, which must
        ' name one table and return its primary key or a unique column. Update sends each row
        ' according to its RowState.
        Dim Mydb As Mydb = New Mydb : Dim dAdapter As SqlClient.SqlDataAdapter
        Try
            Mydb.OpenDBConnection()
            dAdapter = New SqlClient.SqlDataAdapter(sSelect, Mydb.Connection)
            Dim ComBu As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(dAdapter)
            dAdapter.Update(dTab)
        Catch ex As Exception
            ' Rows written before the error were already accepted by Update, so RejectChanges only
            ' reverts rows still pending in dTab. The database keeps the earlier writes.
            dTab.RejectChanges()
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
        End Try

    End Sub

    Public Function GetDataRowS(ByVal sSql As String) As ArrayList
        ' Each ";"-separated, non-empty query fills a fresh DataTable, and the list receives its
        ' first row or Nothing. There is one entry per query, in order, so positions match the
        ' non-empty pieces. Each returned row still belongs to its own DataTable.
        Dim Mydb As Mydb = New Mydb : Dim dAdapter As SqlClient.SqlDataAdapter = Nothing
        Dim aList As ArrayList = New ArrayList : Dim dTab As DataTable = New DataTable
        Dim dRow As DataRow : dRow = Nothing
        Try
            Mydb.OpenDBConnection()
            dAdapter = New SqlClient.SqlDataAdapter("", Mydb.Connection)
            For Each sSelect In sSql.Split(";")
                If Not sSelect Is Nothing And Not sSelect = "" Then
                    dAdapter.SelectCommand.CommandText = sSelect
                    ' dTab is never Nothing at this point, so every query gets a new table and
                    ' rows from earlier queries are not mixed in.
                    If Not dTab Is Nothing Then
                        dTab = New DataTable
                    End If
                    dAdapter.Fill(dTab)
                    If dTab.Rows.Count <= 0 Then
                        aList.Add(Nothing)
                    Else
                        aList.Add(dTab.Rows(0))
                    End If
                End If
            Next
            Return aList
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
            If Not dTab Is Nothing Then dTab.Dispose()
            If Not dAdapter Is Nothing Then dAdapter.Dispose()
        End Try


    End Function

    Public Function GetDataRow(ByVal sSql As String) As DataRow

        ' Returns the first row of the result, or Nothing when there is none. Any further rows are
        ' filled and discarded.
        Dim Mydb As Mydb = New Mydb : Dim dAdapter As SqlClient.SqlDataAdapter = Nothing
        Dim dTab As DataTable = New DataTable : Dim dRow As DataRow : dRow = Nothing
        Try
            Mydb.OpenDBConnection()
            dAdapter = New SqlClient.SqlDataAdapter(sSql, Mydb.Connection)
            dAdapter.Fill(dTab)
            If dTab.Rows.Count <= 0 Then
                Return Nothing
            Else
                dRow = dTab.Rows(0)
            End If
            dAdapter.Dispose() : Return dRow
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then
                Mydb.CloseDBConnection()
            End If
            If Not dTab Is Nothing Then
                dTab.Dispose()
            End If
            If Not dAdapter Is Nothing Then
                dAdapter.Dispose()
            End If
        End Try
    End Function

    Public Function GetDataRow(ByVal sSql As String, ByVal dCon As SqlClient.SqlConnection) As DataRow

        ' Same as GetDataRow but on the caller's connection. Fill opens a closed connection itself
        ' and closes it again afterwards, so the connection may be passed open or closed.
        Dim dAdapter As SqlClient.SqlDataAdapter : dAdapter = Nothing
        Dim dTab As DataTable = New DataTable : Dim dRow As DataRow : dRow = Nothing
        Try
            dAdapter = New SqlClient.SqlDataAdapter(sSql, dCon)
            dAdapter.Fill(dTab)
            If dTab.Rows.Count <= 0 Then
                Return Nothing
            Else
                dRow = dTab.Rows(0)
            End If
            dAdapter.Dispose()
            Return dRow
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not dTab Is Nothing Then dTab.Dispose()
            If Not dAdapter Is Nothing Then dAdapter.Dispose()

        End Try
    End Function

    Public Function GetReader(ByVal sSql As String) As ArrayList
        ' Returns the first row as an ArrayList of ItemRow objects, one per column in column
        ' order, each built from the column's name and value. Returns Nothing when the query
        ' yields no rows.
        Dim Mydb As Mydb = New Mydb : Dim dReader As SqlClient.SqlDataReader = Nothing
        Dim cols As ArrayList = New ArrayList
        Try
            Mydb.OpenDBConnection()
            Dim dCommand As New SqlClient.SqlCommand(sSql, Mydb.Connection)
            dReader = dCommand.ExecuteReader(CommandBehavior.SingleRow)
            If Not dReader.HasRows Then Return Nothing
            dReader.Read()
            Dim d As TableInfo.ItemRow : Dim i As Integer
            For i = 0 To dReader.FieldCount - 1
                d = New ItemRow(dReader.GetName(i), dReader(i))
                cols.Add(d)
            Next
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
        End Try
        Return cols
    End Function
    Public Function GetReaders(ByVal sSql As String) As ArrayList
        ' OpenDBConnection sits before Try, so a failure to open propagates as is, without the
        ' ApplicationException wrapper and without running Finally. Each non-empty ";"-separated
        ' query adds, in query order, one ItemRows holding an ItemRow per column of its first row,
        ' or Nothing.
        Dim Mydb As Mydb = New Mydb : Dim dReader As SqlClient.SqlDataReader = Nothing
        Dim aRows As ArrayList = New ArrayList : Dim arrAllItemRow As ItemRows : Dim dComm As SqlClient.SqlCommand = Nothing
        Mydb.OpenDBConnection()
        Try
            dComm = New SqlClient.SqlCommand("", Mydb.Connection)
            For Each sSelect In sSql.Split(";")
                If Not sSelect Is Nothing And Not sSelect = "" Then
                    arrAllItemRow = New ItemRows
                    dComm.CommandText = sSelect
                    dReader = dComm.ExecuteReader(CommandBehavior.SingleRow)
                    If Not dReader.HasRows Then
                        aRows.Add(Nothing)
                    Else
                        dReader.Read()
                        Dim i As Integer, arrSingleItemRow As ItemRow
                        For i = 0 To dReader.FieldCount - 1
                            arrSingleItemRow = New ItemRow(dReader.GetName(i), dReader(i))
                            arrAllItemRow.ItemRow.Add(arrSingleItemRow)
                        Next
                        aRows.Add(arrAllItemRow)
                    End If
                    dReader.Close()
                End If
            Next

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
            If Not dComm Is Nothing Then dComm.Dispose() : dComm = Nothing
            If Not dReader Is Nothing Then dReader.Close() : dReader = Nothing
        End Try
        Return aRows
    End Function

    Public Function GetDataTable(ByVal sSql As String) As DataTable
        ' Errors are written through Acctools.WriteFile with "APP", and Nothing is returned
        ' instead of throwing, so callers must test for Nothing. Text rejected by ValidQuery
        ' returns an empty table not named "Table". For example, "select * from t where note like
        ' '%update %'" is never run.
        Dim Mydb As Mydb = New Mydb : Dim dAdapter As SqlClient.SqlDataAdapter = Nothing : Dim dTab As DataTable = New DataTable
        Try
            Mydb.OpenDBConnection()
            dAdapter = New SqlClient.SqlDataAdapter(sSql, Mydb.Connection)
            If ValidQuery(sSql) Then
                dAdapter.Fill(dTab) : dTab.TableName = "Table"
            End If
            dAdapter.Dispose()
        Catch ex As Exception
            Acctools.WriteFile(ex.Message, "APP")
            Return Nothing
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
            If Not dAdapter Is Nothing Then dAdapter.Dispose()
        End Try
        Return dTab
    End Function

    ''' <summary>
    ''' GetDataTableWeb
    ''' </summary>
    Public Function GetDataTable(ByVal sSql As String, ByVal dCon As SqlClient.SqlConnection) As DataTable
        ' Same as the GetDataTable above but on the caller's connection. Fill leaves the
        ' connection in the open or closed state it found it in.
        Dim dAdapter As SqlClient.SqlDataAdapter : dAdapter = Nothing : Dim dTab As DataTable = New DataTable
        Try
            dAdapter = New SqlClient.SqlDataAdapter(sSql, dCon)
            If ValidQuery(sSql) Then
                dAdapter.Fill(dTab) : dTab.TableName = "Table"
            End If
            dAdapter.Dispose()
            Return dTab
        Catch ex As Exception : Acctools.WriteFile(ex.Message, "APP") : Return Nothing
        Finally : If Not dAdapter Is Nothing Then dAdapter.Dispose()

        End Try


    End Function
    ''' <summary>
    ''' One batch can return several result sets, which Fill stores as Table, Table1 and so on.
    ''' sTableNames renames them by position and must have at least as many names as there are
    ''' tables, otherwise the index error is logged and Nothing returned. The 1200-second timeout
    ''' allows up to 20 minutes. Unlike GetDataTable, no ValidQuery check is applied.
    ''' </summary>
    Public Function GetDataSet(ByVal sSql As String, Optional ByVal sTableNames() As String = Nothing) As DataSet
        Dim Mydb As Mydb = New Mydb : Dim dAdapter As SqlClient.SqlDataAdapter = Nothing : Dim dSet As DataSet = New DataSet
        Try
            dSet.DataSetName = "DataSet"
            Mydb.OpenDBConnection()
            dAdapter = New SqlClient.SqlDataAdapter(sSql, Mydb.Connection)
            dAdapter.SelectCommand.CommandTimeout = 1200
            dAdapter.Fill(dSet)

            Dim i As Int16
            If Not sTableNames Is Nothing Then
                For i = 0 To dSet.Tables.Count - 1
                    dSet.Tables(i).TableName = sTableNames(i)
                Next
            End If
            Return dSet
        Catch ex As Exception
            Acctools.WriteFile("GetDataSet(DB):" & vbCrLf & ex.Message, "APP")
            Return Nothing
        Finally
            If Not Mydb Is Nothing Then Mydb.CloseDBConnection()
            If Not dAdapter Is Nothing Then dAdapter.Dispose()

        End Try
    End Function
    Public Function GetDataSet(ByVal sSql As String, ByVal sTableNames() As String, ByVal dcon As SqlClient.SqlConnection) As DataSet

        ' Same as the overload above but on the caller's connection and with the default command
        ' timeout. sTableNames may be Nothing to keep the default table names.
        Dim dAdapter As SqlClient.SqlDataAdapter : dAdapter = Nothing : Dim dSet As DataSet = New DataSet
        Try
            dSet.DataSetName = "DataSet"
            dAdapter = New SqlClient.SqlDataAdapter(sSql, dcon)
            dAdapter.Fill(dSet)
            Dim i As Int16
            If Not sTableNames Is Nothing Then
                For i = 0 To dSet.Tables.Count - 1
                    dSet.Tables(i).TableName = sTableNames(i)
                Next
            End If
            Return dSet
        Catch ex As Exception
            Acctools.WriteFile("GetDataSet(DB):" & vbCrLf & ex.Message, "APP")
            Return Nothing
        Finally
            If Not dAdapter Is Nothing Then dAdapter.Dispose()

        End Try

    End Function

    Private Shared Function ValidQuery(ByVal QueryString As String) As Boolean
        ' InStr returns 0 when the text is absent. The check is case-insensitive and needs the
        ' keyword followed by a space: "SELECT * FROM t" gives True, and "delete from t" gives
        ' False.
        If InStr(UCase(QueryString), "INSERT ") = 0 And InStr(UCase(QueryString), "UPDATE ") = 0 And InStr(UCase(QueryString), "DELETE ") = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
