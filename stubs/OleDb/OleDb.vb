' Stand-in for System.Data.OleDb with the Microsoft Jet 4.0 OLE DB provider (Mono's System.Data.OleDb is not
' implemented), compiled as source into 006 AccessShared only, where these types take the place of System.Data's.
' Only the classes and members 006 uses, over the SQLite file of the Jet stand-in (stubs/AccessEngine, AccessEngine.Jet).
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Text.RegularExpressions
Imports AccessEngine

Namespace Global.System.Data.OleDb
    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Indexes As New Guid("c8b5221e-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Implements IDisposable
        Friend Db As SQLiteConnection
        Friend ReadOnly Readers As New List(Of OleDbDataReader)
        Public Property ConnectionString As String

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Db Is Nothing, ConnectionState.Closed, Db.State)
            End Get
        End Property

        ''' <summary>
        ''' Open on a connection that is already open opens the file again and replaces Db; the real
        ''' OleDbConnection throws InvalidOperationException instead.
        ''' </summary>
        Public Sub Open()
            Db = Jet.Open(ConnectionString)
        End Sub

        Public Sub Close()
            Readers.ToList().ForEach(Sub(x) x.Close())
            If Db IsNot Nothing Then Db.Dispose()
            Db = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>Only the "Tables" collection, as the Tables schema rowset.</summary>
        Public Function GetSchema(collectionName As String, restrictionValues As String()) As DataTable
            ' collectionName is ignored, so every collection name yields the Tables rowset,
            ' whereas the real class returns the collection that was named.
            Return GetOleDbSchemaTable(OleDbSchemaGuid.Tables, restrictionValues)
        End Function

        ''' <summary>
        ''' The Tables {catalog, schema, name, type}, Columns {catalog, schema, table, column} and Indexes
        ''' {catalog, schema, index, type, table} rowsets; names match without regard to case, as in Jet.
        ''' </summary>
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Dim r(4) As Object
            If restrictions IsNot Nothing Then Array.Copy(restrictions, r, restrictions.Length)
            Dim ok = Function(want As Object, v As String) want Is Nothing OrElse IsDBNull(want) OrElse String.Equals(CStr(want), v, StringComparison.OrdinalIgnoreCase)
            Dim dt As DataTable
            If schema = OleDbSchemaGuid.Tables Then
                ' Only four columns and only tables and views; the real Jet Tables rowset also has
                ' TABLE_GUID, DESCRIPTION, TABLE_PROPID and the creation and modification dates,
                ' and lists the system tables.
                dt = Rowset("TABLE_CATALOG,TABLE_SCHEMA,TABLE_NAME,TABLE_TYPE")
                For Each t As DataRow In Jet.Query(Db, "select name, upper(type) from sqlite_master where type in ('table','view') and name not like 'sqlite%' order by name").Rows
                    If ok(r(2), t(0)) AndAlso ok(r(3), t(1)) Then dt.Rows.Add(DBNull.Value, DBNull.Value, t(0), t(1))
                Next
            ElseIf schema = OleDbSchemaGuid.Columns Then
                dt = Rowset("TABLE_CATALOG,TABLE_SCHEMA,TABLE_NAME,COLUMN_NAME,ORDINAL_POSITION:Int64,DATA_TYPE:Int32,CHARACTER_MAXIMUM_LENGTH:Int64,NUMERIC_PRECISION:Int32,NUMERIC_SCALE:Int16")
                For Each t As DataRow In GetOleDbSchemaTable(OleDbSchemaGuid.Tables, {Nothing, Nothing, r(2)}).Rows
                    For Each c As DataRow In Jet.Query(Db, "select name, type, cid + 1 from pragma_table_info(@p0) order by cid", t("TABLE_NAME")).Rows
                        If Not ok(r(3), c(0)) Then Continue For
                        ' The declared type, as the ADOX stand-in writes it: varchar(n) / decimal(p,s) / others.
                        Dim m = Regex.Match(c(1).ToString(), "^\s*(\w*)\s*(?:\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\))?")
                        Dim n = UCase(m.Groups(1).Value), a = m.Groups(2).Value, b = m.Groups(3).Value
                        Dim ty As Object() ' DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE
                        If n = "DECIMAL" OrElse n = "NUMERIC" Then
                            ty = {131, DBNull.Value, If(a = "", "18", a), If(b = "", "0", b)}
                        ElseIf n.Contains("INT") Then
                            ty = {3, DBNull.Value, 10, DBNull.Value}
                        ElseIf n = "REAL" OrElse n.Contains("FLOA") OrElse n.Contains("DOUB") Then
                            ty = {5, DBNull.Value, 15, DBNull.Value}
                        ElseIf n.Contains("DATE") OrElse n.Contains("TIME") Then
                            ty = {7, DBNull.Value, DBNull.Value, DBNull.Value}
                        Else
                            ty = {130, If(a = "", "0", a), DBNull.Value, DBNull.Value}
                        End If
                        dt.Rows.Add({DBNull.Value, DBNull.Value, t("TABLE_NAME"), c(0), c(2)}.Concat(ty).ToArray())
                    Next
                Next
            ElseIf schema = OleDbSchemaGuid.Indexes Then
                dt = Rowset("TABLE_CATALOG,TABLE_SCHEMA,TABLE_NAME,INDEX_NAME,PRIMARY_KEY:Boolean,UNIQUE:Boolean,ORDINAL_POSITION:Int64,COLUMN_NAME")
                For Each i In Jet.Indexes(Db, Nothing)
                    ' Indexes without CREATE INDEX text are left out and the fourth restriction
                    ' (TYPE) is ignored; the real Indexes rowset honours it and carries more
                    ' columns, such as NULLS and CARDINALITY.
                    If Not (ok(r(2), i.Name) AndAlso ok(r(4), i.Table)) Then Continue For
                    For k = 0 To i.Columns.Count - 1
                        dt.Rows.Add(DBNull.Value, DBNull.Value, i.Table, i.Name, i.Primary, i.Unique, k + 1, i.Columns(k))
                    Next
                Next
            Else
                Throw New NotSupportedException("Schema rowset " & schema.ToString())
            End If
            dt.AcceptChanges()
            Return dt
        End Function

        ''' <summary>A rowset table from "NAME[:Type],..." (String when no type is given).</summary>
        Private Shared Function Rowset(spec As String) As DataTable
            Dim dt As New DataTable
            For Each c In spec.Split(","c)
                Dim p = c.Split(":"c)
                dt.Columns.Add(p(0), If(p.Length > 1, Type.GetType("System." & p(1)), GetType(String)))
            Next
            Return dt
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        ''' <summary>
        ''' Both are stored but never passed on: every command runs as SQL text, whereas the real
        ''' OleDbCommand also runs table names and stored procedures and applies the timeout.
        ''' </summary>
        Public Property CommandType As CommandType = CommandType.Text
        Public Property CommandTimeout As Integer = 30

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ''' <summary>The SQLite command for the (translated) Jet SQL on the open connection.</summary>
        Friend Function Prepared() As SQLiteCommand
            If Connection?.Db Is Nothing Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection.")
            ' Only "select top n" is rewritten here (and the text-file import is taken in
            ' ExecuteNonQuery), so any other Jet SQL that SQLite lacks fails where Jet would run
            ' it.
            Return New SQLiteCommand(Jet.Translate(CommandText), Connection.Db)
        End Function

        Public Function ExecuteNonQuery() As Integer
            Dim n As Integer
            If Connection?.Db IsNot Nothing AndAlso Jet.TryTextImport(CommandText, Connection.Db, n) Then Return n
            Using c = Prepared()
                Return c.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using c = Prepared()
                Return c.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteReader(Optional behavior As CommandBehavior = CommandBehavior.Default) As OleDbDataReader
            Dim c = Prepared()
            Return New OleDbDataReader(Connection, c, c.ExecuteReader(behavior))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataReader
        Inherits DbDataReader
        Private ReadOnly conn As OleDbConnection
        Private ReadOnly cmd As SQLiteCommand
        Private ReadOnly r As SQLiteDataReader

        Friend Sub New(conn As OleDbConnection, cmd As SQLiteCommand, r As SQLiteDataReader)
            Me.conn = conn
            Me.cmd = cmd
            Me.r = r
            conn.Readers.Add(Me)
        End Sub

        ' Closing twice is harmless; closing the connection closes its readers first (an open SQLite
        ' statement would keep the file locked).
        Public Overrides Sub Close()
            If Not conn.Readers.Remove(Me) Then Return
            r.Close()
            cmd.Dispose()
        End Sub

        Public Overrides Function GetSchemaTable() As DataTable
            Return r.GetSchemaTable()
        End Function
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return r.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return r.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return r.RecordsAffected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return r(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return r(name)
            End Get
        End Property
        Public Overrides Function Read() As Boolean
            Return r.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return r.NextResult()
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return r.GetEnumerator()
        End Function
        Public Overrides Function GetName(ordinal As Integer) As String
            Return r.GetName(ordinal)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return r.GetOrdinal(name)
        End Function
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return r.GetDataTypeName(ordinal)
        End Function
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return r.GetFieldType(ordinal)
        End Function
        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return r.GetValue(ordinal)
        End Function
        Public Overrides Function GetValues(values As Object()) As Integer
            Return r.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return r.IsDBNull(ordinal)
        End Function
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return r.GetBoolean(ordinal)
        End Function
        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return r.GetByte(ordinal)
        End Function
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer As Byte(), bufferOffset As Integer, length As Integer) As Long
            Return r.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return r.GetChar(ordinal)
        End Function
        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer As Char(), bufferOffset As Integer, length As Integer) As Long
            Return r.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return r.GetDateTime(ordinal)
        End Function
        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return r.GetDecimal(ordinal)
        End Function
        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return r.GetDouble(ordinal)
        End Function
        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return r.GetFloat(ordinal)
        End Function
        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return r.GetGuid(ordinal)
        End Function
        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return r.GetInt16(ordinal)
        End Function
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return r.GetInt32(ordinal)
        End Function
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return r.GetInt64(ordinal)
        End Function
        Public Overrides Function GetString(ordinal As Integer) As String
            Return r.GetString(ordinal)
        End Function
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable
        Public Property SelectCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Function Fill(dataTable As DataTable) As Integer
            Using c = SelectCommand.Prepared(), a As New SQLiteDataAdapter(c)
                Return a.Fill(dataTable)
            End Using
        End Function

        Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
            Using c = SelectCommand.Prepared(), a As New SQLiteDataAdapter(c)
                Return a.Fill(dataSet, srcTable)
            End Using
        End Function

        Public Function FillSchema(dataTable As DataTable, schemaType As SchemaType) As DataTable
            Using c = SelectCommand.Prepared(), a As New SQLiteDataAdapter(c)
                Return a.FillSchema(dataTable, schemaType)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
