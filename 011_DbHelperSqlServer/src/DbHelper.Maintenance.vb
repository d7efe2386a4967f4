Imports IAccSqliteInterFace.E_SetMode
Imports IAccSqliteInterFace
Partial Public Class DbHelper


    ''' <summary>
    ''' Default password that DatabaseFullPath puts after pwd= until the dbPassWord property or
    ''' MakeOtherPath replaces it.
    ''' </summary>
    Private _password As String = "<db-password>"
    ''' <summary>
    ''' Default login that DatabaseFullPath puts after uid=; the dbUser property and MakeOtherPath
    ''' overwrite it.
    ''' </summary>
    Private _dbUser As String = "evletec"
#Region "IDbInterFace 实现"
    ''' <summary>
    ''' Reads and writes o_Mode directly, so assigning this property does not go through SetMode.
    ''' </summary>
    Public Property _mode As IAccSqliteInterFace.E_SetMode Implements IDbInterFace._mode
        Get
            Return o_Mode
        End Get
        Set(ByVal value As IAccSqliteInterFace.E_SetMode)
            o_Mode = value
        End Set
    End Property

    Public Property _LogFile As String Implements IDbInterFace._LogFile
        Get
            Return ssLogFile
        End Get
        Set(ByVal value As String)
            ssLogFile = value
        End Set
    End Property

    Public Sub OpenAdox() Implements IDbInterFace.OpenAdox
    End Sub

    Public Sub SyncTable(ByVal sStructureTable As System.Data.DataTable, ByVal sTableName As String) Implements IDbInterFace.SyncTable
    End Sub

    Public Property isLite As Boolean Implements IDbInterFace.isLite
        Get
            Return _isLite
        End Get
        Set(ByVal value As Boolean)
            _isLite = value
        End Set
    End Property

    Public Sub SetMode(ByVal oMode As IAccSqliteInterFace.E_SetMode) Implements IDbInterFace.SetMode
    End Sub

    Public Sub CloseAdox() Implements IDbInterFace.CloseAdox
    End Sub

    Public Sub SyncMdbXs() Implements IDbInterFace.SyncMdbXs
        Return
    End Sub

    Public Sub SyncIndex(ByVal dIndexTable As System.Data.DataTable, ByVal sTableName As String) Implements IDbInterFace.SyncIndex
    End Sub

    Public Property Stru_Index_File As String Implements IDbInterFace.Stru_Index_File
        Get
            Return _Stru_Index_File
        End Get
        Set(ByVal value As String)
            _Stru_Index_File = value
        End Set
    End Property

    Public Property setVposShowXx As d_ShowPosXx Implements IDbInterFace.setVposShowXx
        Get
            Return _setVposShowXx
        End Get
        Set(ByVal value As d_ShowPosXx)
            _setVposShowXx = value
        End Set
    End Property

    Public Property Path As String Implements IDbInterFace.Path
        Get
            Return _path
        End Get
        Set(ByVal value As String)
            _path = value
        End Set
    End Property

    Public Property DbName As String Implements IDbInterFace.DbName
        Get
            Return _DbName
        End Get
        Set(ByVal value As String)
            _DbName = value


        End Set
    End Property

    ''' <summary>
    ''' Builds a SQL Server connection string, not a file path: Path is the server and DbName the
    ''' database. Or evaluates both sides, so _DbName and _path must both be non-Nothing before this
    ''' is read.
    ''' </summary>
    Public ReadOnly Property DatabaseFullPath As String Implements IDbInterFace.DatabaseFullPath
        Get
            ' A blank server or database gives "", which the RunProc overload that opens its own
            ' connection passes on to Mydb.
            If _DbName.Trim = "" Or _path.Trim = "" Then
                Return ""

            End If
            ' With Path "srv1" and DbName "acc" this gives
            ' "server=srv1;database=acc;uid=<login>;pwd=<password>;pooling=true;...". Every
            ' distinct string gets its own pool, holding 5 to 100 connections; connection lifetime
            ' 0 places no age limit on pooled connections.
            Return "server=" & _path & ";database=" & _DbName & ";uid=" & dbUser & ";pwd=" & dbPassWord &
                  ";pooling=true;connection lifetime=0;min pool size =5;max pool size=100;"

        End Get
    End Property
    Public Sub Open() Implements IDbInterFace.Open
    End Sub

    Public Function Compact_Big() As Boolean Implements IDbInterFace.Compact_Big
        Return True
    End Function

    Public Function Compact_MDB() As Boolean Implements IDbInterFace.Compact_MDB
        Return True
    End Function

    Public Function CheckDbHaveDataAndFix() As Boolean Implements IDbInterFace.CheckDbHaveDataAndFix


        Return True
    End Function

    Public ReadOnly Property isOpened As Boolean Implements IDbInterFace.isOpened
        Get
            Return True

        End Get

    End Property

    Public ReadOnly Property isOpenedAdox As Boolean Implements IDbInterFace.isOpenedAdox
        Get

            Return True
        End Get

    End Property

    ''' <summary>
    ''' Reuses the interface's four arguments for SQL Server: the data path becomes the server, the
    ''' data name the database, and the two Xs arguments become the login and the password that
    ''' DatabaseFullPath reads.
    ''' </summary>
    Public Sub MakeOtherPath(ByVal sDataPath As String, ByVal sDataName As String, ByVal sXsPath As String, ByVal sXsName As String) Implements IDbInterFace.MakeOtherPath
        DbName = sDataName
        Path = sDataPath
        dbUser = sXsPath
        dbPassWord = sXsName
    End Sub

    Public Function CheckDbhaveTable() As Boolean Implements IDbInterFace.CheckDbhaveTable


        Return True
    End Function


    Public Function BulkFromDatatable(ByVal dTab As System.Data.DataTable, ByVal sTableName As String, ByVal configPath As String) As Boolean Implements IDbInterFace.BulkFromDatatable
        Return True
    End Function
    Public Sub SyncMdbXsShared() Implements IDbInterFace.SyncMdbXsShared
    End Sub

    Public Sub SyncMdbXsShared_Lite() Implements IDbInterFace.SyncMdbXsShared_Lite
    End Sub

    Public Sub Close() Implements IDbInterFace.Close
    End Sub

    Public Function CreateDB() As Boolean Implements IDbInterFace.CreateDB

        Return True
    End Function
#End Region

    Public Property dbPassWord As String Implements IDbInterFace.dbPassWord
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value
        End Set
    End Property

    Public Property dbUser As String Implements IDbInterFace.dbUser
        Get
            Return _dbUser
        End Get
        Set(ByVal value As String)
            _dbUser = value
        End Set
    End Property

    ''' <summary>
    ''' Runs a stored procedure on a connection the caller owns; it is neither opened nor closed
    ''' here, and Fill opens a closed connection and closes it again. The result is a DataSet named
    ''' "ProcDset" holding one table per result set, then a "ReturnValues" table.
    ''' </summary>
    Public Function RunProc(ByVal sProcName As String,
                            ByVal sParaListString As String,
                            ByVal oSqlConnection As SqlClient.SqlConnection) As DataSet
        Dim bFileTag As Byte()
        Dim mCommand As SqlClient.SqlCommand = Nothing
        Dim mAdapter As SqlClient.SqlDataAdapter = Nothing
        Dim mDataSet As DataSet = Nothing
        Try
            mCommand = New SqlClient.SqlCommand()
            ' A timeout of 0 lets long procedures run without limit.
            mCommand.CommandTimeout = 0
            mCommand.CommandText = sProcName
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.Connection = oSqlConnection
            ' Nothing or a blank list runs the procedure without parameters; otherwise GetSqlPara
            ' must parse every piece or the call fails.
            If Not sParaListString Is Nothing Then
                If sParaListString.Trim <> "" Then
                    Dim commandParams As IList(Of SqlClient.SqlParameter)
                    commandParams = GetSqlPara(sParaListString)

                    For Each oPara As SqlClient.SqlParameter In commandParams
                        mCommand.Parameters.Add(oPara)
                    Next 'add all


                End If

            End If
            mAdapter = New SqlClient.SqlDataAdapter(mCommand)
            mDataSet = New DataSet("ProcDset")
            Dim dw As Data.Common.DbDataAdapter
            dw = mAdapter
            ' Fill reads every result set; output and return parameters get their values only
            ' after those readers finish, which is why they are read back after this call.
            dw.Fill(mDataSet)
            ' Added after Fill, so the procedure's own tables keep indices 0 to n-1 and this table
            ' comes last.
            Dim mdTab As New DataTable("ReturnValues")
            mdTab.Columns.Add("key", GetType(String))
            mdTab.Columns.Add("value", GetType(String))
            mDataSet.Tables.Add(mdTab)
            Dim sValue As String = ""
            ' Lists every Output, InputOutput and ReturnValue parameter by name in the order it
            ' was added, with its value as text; a DBNull value becomes "" through ToString.
            For Each mP As SqlClient.SqlParameter In mCommand.Parameters
                If mP.Direction = ParameterDirection.InputOutput Or
              mP.Direction = ParameterDirection.Output Or
              mP.Direction = ParameterDirection.ReturnValue Then
                    If Not mP.Value Is Nothing Then
                        sValue = mP.Value.ToString
                    End If
                    mdTab.Rows.Add(mP.ParameterName, sValue)

                End If
            Next
            Return mDataSet

        Catch ex As Exception
            ' Every failure, including a parse error from GetSqlPara, reaches the caller as an
            ' ApplicationException carrying the original message and exception.
            Throw New ApplicationException(ex.Message, ex)
        Finally
            ' Only the adapter and command are released; the caller's connection stays as Fill
            ' left it.
            If Not mAdapter Is Nothing Then
                mAdapter.Dispose()
            End If
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Same as the overload above, but it opens its own connection from DatabaseFullPath through
    ''' Mydb, so Path, DbName, dbUser and dbPassWord must be set first.
    ''' </summary>
    Public Function RunProc(ByVal sProcName As String,
                          ByVal sParaListString As String) As DataSet
        Dim bFileTag As Byte()
        Dim mCommand As SqlClient.SqlCommand = Nothing
        Dim mAdapter As SqlClient.SqlDataAdapter = Nothing
        Dim mDataSet As DataSet = Nothing
        Dim mDb As New Mydb(Me.DatabaseFullPath)
        Try
            ' Opened explicitly so the connection stays open until the Finally block closes it.
            mDb.OpenDBConnection()
            mCommand = New SqlClient.SqlCommand()
            mCommand.CommandTimeout = 0
            mCommand.CommandText = sProcName
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.Connection = mDb.Connection
            If Not sParaListString Is Nothing Then
                If sParaListString.Trim <> "" Then
                    Dim commandParams As IList(Of SqlClient.SqlParameter)
                    commandParams = GetSqlPara(sParaListString)

                    For Each oPara As SqlClient.SqlParameter In commandParams
                        mCommand.Parameters.Add(oPara)
                    Next 'add all

                End If

            End If
            mAdapter = New SqlClient.SqlDataAdapter(mCommand)
            mDataSet = New DataSet("ProcDset")
            Dim dw As Data.Common.DbDataAdapter
            dw = mAdapter
            dw.Fill(mDataSet)
            Dim mdTab As New DataTable("ReturnValues")
            mdTab.Columns.Add("key", GetType(String))
            mdTab.Columns.Add("value", GetType(String))
            mDataSet.Tables.Add(mdTab)
            Dim sValue As String = ""
            For Each mP As SqlClient.SqlParameter In mCommand.Parameters
                If mP.Direction = ParameterDirection.InputOutput Or
              mP.Direction = ParameterDirection.Output Or
              mP.Direction = ParameterDirection.ReturnValue Then
                    If Not mP.Value Is Nothing Then
                        sValue = mP.Value.ToString
                    End If
                    mdTab.Rows.Add(mP.ParameterName, sValue)

                End If
            Next
            Return mDataSet

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not mAdapter Is Nothing Then
                mAdapter.Dispose()
            End If
            ' Runs on success and on failure; with pooling on, closing hands the connection back
            ' to the pool.
            If Not mDb Is Nothing Then
                mDb.CloseDBConnection()
                mDb = Nothing
            End If
            If Not mCommand Is Nothing Then
                mCommand.Dispose()
                mCommand = Nothing
            End If

        End Try

    End Function
    Private Function GetSqlPara(ByVal sParaList As String) As IList(Of SqlClient.SqlParameter)
        Dim mList As New List(Of SqlClient.SqlParameter)
        Dim mPara As SqlClient.SqlParameter = Nothing
        '类型;参数:值;
        Dim sArr() As String = sParaList.Split(";")
        Dim OnePV, sP, sV, SType, sOneFix As String
        Dim iSype As Integer
        OnePV = ""
        sP = ""
        sV = ""
        sOneFix = ""
        SType = ""
        Try
            Dim sFix As String = ""
            For Each OnePV In sArr
                sFix = ""
                If OnePV.Trim <> "" Then
                    ' The class's own GetPv and GetPvM are called here, not the trimming ones in
                    ' Acctools, so spaces around names, types and values are kept. A piece with no
                    ' "=" or no ":" makes Mid throw.
                    Call GetPv(OnePV, sP, sV)
                    Call GetPvM(sP, SType, sOneFix)
                    ' "int:in" splits into type "int" and direction "in"; parts after a second ":"
                    ' are ignored. With no direction, sFix stays "" and the parameter keeps its
                    ' default Input direction.
                    If sOneFix.Split(":").Length > 1 Then
                        sFix = sOneFix.Split(":")(1)
                        sOneFix = sOneFix.Split(":")(0)

                    End If
                    mPara = New SqlClient.SqlParameter
                    ' "numeric" is not a SqlDbType name, so it is mapped to Decimal by hand; no
                    ' Size is set in this case.
                    If UCase(sOneFix) = "NUMERIC" Then
                        mPara.SqlDbType = SqlDbType.Decimal
                    Else
                        Try
                            ' Matches the type name without regard to case, e.g. "nvarchar" gives
                            ' NVarChar. An unknown name throws before Size is set, so the VarChar
                            ' fallback keeps the default size.
                            mPara.SqlDbType = System.Enum.Parse(GetType(SqlDbType), sOneFix, True)
                            mPara.Size = Integer.MaxValue
                        Catch ex As Exception
                            mPara.SqlDbType = SqlDbType.VarChar '默认是字符
                        End Try

                    End If
                   
                    mPara.ParameterName = SType
                    ' Any direction word not listed here leaves the direction at Input.
                    Select Case UCase(sFix)
                        Case "IN", "INPUT", "I"
                            mPara.Direction = ParameterDirection.Input
                        Case "OUTPUT", "OUT", "O"
                            mPara.Direction = ParameterDirection.Output
                        Case "IN_OUT", "INOUT", "INPUTOUTPUT", "INPUTOUTPPUT", "IO"
                            mPara.Direction = ParameterDirection.InputOutput
                        Case "RETURN", "RETURNVALUE", "VALUE"
                            mPara.Direction = ParameterDirection.ReturnValue
                    End Select
                    ' These tokens, compared in upper case, send DBNull. Any other value goes as
                    ' the text after "=", and the server converts it to the parameter's type.
                    Select Case UCase(sV)
                        Case "IS NULL", "DBNULL", "@NULL@", "SQLNULL", "PARANULL", "'NULL'"
                            mPara.SqlValue = DBNull.Value
                        Case Else
                            mPara.SqlValue = sV

                    End Select
                  
                    mList.Add(mPara)

                End If
            Next
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)

        End Try
        Return mList
    End Function
    Private Sub GetPv(ByVal sString As String, ByRef sP As String, ByRef sV As String)
        Dim nIn As Int16 = 0
        Try

            nIn = sString.IndexOf("=")
            sP = Mid(sString, 1, nIn)
            sV = Mid(sString, nIn + 2, sString.Length - nIn)
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub
    Private Sub GetPvM(ByVal sString As String, ByRef sP As String, ByRef sV As String)
        Dim nIn As Int16 = 0
        Try

            nIn = sString.IndexOf(":")
            sP = Mid(sString, 1, nIn)
            sV = Mid(sString, nIn + 2, sString.Length - nIn)
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub
    Public Function CheckTableExist(ByVal sTableName As String) As Boolean Implements IDbInterFace.CheckTableExist
        '已由checkAndrun函数取代

        Return True
    End Function
#Region "检查数据库是否存在调用"

    Public Function CheckDbisExists() As Boolean Implements IDbInterFace.CheckDbisExists

        Return True
    End Function

#End Region


#Region "V3.2 CheckAndRun函数开始"


#End Region


End Class
