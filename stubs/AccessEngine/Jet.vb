' Stand-in for the Microsoft Jet 4.0 database engine (no Jet, no COM on Mono): the engine part shared by the
' ADODB, ADOX, JRO and DAO stand-ins of this assembly and by the System.Data.OleDb stand-in (stubs/OleDb).
' An .mdb path holds an SQLite file; System.Data.SQLite does the work.
Imports System.Data.SQLite
Imports System.Text.RegularExpressions

Namespace AccessEngine
    Public NotInheritable Class Jet
        ''' <summary>Marks a primary-key index in its CREATE INDEX text (SQLite has no primary key index of its own).</summary>
        Public Const PkMark As String = "/*PRIMARY KEY*/"

        ''' <summary>The file named by "Data Source=" of a Jet connection string, or the string itself when it is a plain path; "\" is the path separator.</summary>
        Public Shared Function FileOf(connStr As String) As String
            Dim m = Regex.Match(connStr, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase)
            Return If(m.Success, m.Groups(1).Value, connStr).Trim().Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        ''' <summary>Opens the database file; like Jet, a missing file is an error, not a new database.</summary>
        Public Shared Function Open(connStr As String) As SQLiteConnection
            Dim f = FileOf(connStr)
            If Not IO.File.Exists(f) Then Throw New IO.FileNotFoundException("Could not find file '" & f & "'.", f)
            Dim db As New SQLiteConnection("Data Source=" & f)
            db.Open()
            Return db
        End Function

        ''' <summary>Creates an empty database file; like Jet, an existing file is an error.</summary>
        Public Shared Sub Create(connStr As String)
            Dim f = FileOf(connStr)
            If IO.File.Exists(f) Then Throw New IO.IOException("Database already exists.")
            SQLiteConnection.CreateFile(f)
        End Sub

        Private Shared ReadOnly TopN As New Regex("^(\s*select\s+)top\s+(\d+)\s+(.*?)[\s;]*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ''' <summary>Jet SQL the callers send that SQLite lacks: "select top n ..." becomes "select ... limit n".</summary>
        Public Shared Function Translate(sql As String) As String
            Dim m = TopN.Match(sql)
            If m.Success Then Return m.Groups(1).Value & m.Groups(3).Value & " limit " & m.Groups(2).Value
            Return sql
        End Function

        Private Shared ReadOnly TextImport As New Regex("^\s*insert\s+into\s+(\S+)\s+select\s+\*\s+from\s+\[TEXT;[^\]]*?Database=([^;\]]*)[^\]]*\]\.\[([^\]]+)\]\s*$", RegexOptions.IgnoreCase)

        ''' <summary>
        ''' Jet's text driver: "insert into T select * from [TEXT;HDR=YES;Database=dir;...].[file]" reads the
        ''' comma-separated file (first line: column names; text in double quotes) into T in one transaction.
        ''' False when the SQL is not of that form.
        ''' </summary>
        Public Shared Function TryTextImport(sql As String, db As SQLiteConnection, ByRef rows As Integer) As Boolean
            Dim m = TextImport.Match(sql)
            If Not m.Success Then Return False
            Dim lines = IO.File.ReadAllLines(m.Groups(2).Value & "\" & m.Groups(3).Value) ' the path as the caller wrote the file
            Dim cols = Fields(lines(0))
            Using tr = db.BeginTransaction(), c As New SQLiteCommand(db)
                c.CommandText = "insert into [" & m.Groups(1).Value & "] ([" & String.Join("],[", cols) & "]) values (" &
                    String.Join(",", cols.Select(Function(x, i) "@p" & i)) & ")"
                For Each line In lines.Skip(1).Where(Function(x) x <> "")
                    Dim v = Fields(line)
                    c.Parameters.Clear()
                    For i = 0 To cols.Count - 1
                        c.Parameters.AddWithValue("@p" & i, v(i))
                    Next
                    rows += c.ExecuteNonQuery()
                Next
                tr.Commit()
            End Using
            Return True
        End Function

        Private Shared Function Fields(line As String) As List(Of String)
            Return Regex.Matches(line, "(?:^|,)(""[^""]*""|[^,]*)").Cast(Of Match)().Select(Function(x) x.Groups(1).Value.Trim(""""c)).ToList()
        End Function

        Public Class IndexInfo
            Public Table, Name As String
            Public Unique, Primary As Boolean
            Public Columns As New List(Of String)
        End Class

        ''' <summary>The indexes of one table (or of all tables when table is Nothing) that were made by CREATE INDEX, columns in order.</summary>
        Public Shared Function Indexes(db As SQLiteConnection, table As String) As List(Of IndexInfo)
            Dim list As New List(Of IndexInfo)
            For Each r As DataRow In Query(db, "select tbl_name, name, sql from sqlite_master where type='index' and sql is not null" &
                                           If(table Is Nothing, "", " and tbl_name=@p0 collate nocase") & " order by tbl_name, name", table).Rows
                Dim i As New IndexInfo With {.Table = r(0), .Name = r(1), .Unique = r(2).ToString().ToUpper().StartsWith("CREATE UNIQUE"),
                                            .Primary = r(2).ToString().Contains(PkMark)}
                For Each c As DataRow In Query(db, "select name from pragma_index_info(@p0) order by seqno", i.Name).Rows
                    i.Columns.Add(c(0))
                Next
                list.Add(i)
            Next
            Return list
        End Function

        Public Shared Function Query(db As SQLiteConnection, sql As String, ParamArray args() As Object) As DataTable
            Using c = Command(db, sql, args), r = c.ExecuteReader()
                Dim dt As New DataTable
                dt.Load(r)
                Return dt
            End Using
        End Function

        Public Shared Sub Exec(db As SQLiteConnection, sql As String, ParamArray args() As Object)
            Using c = Command(db, sql, args)
                c.ExecuteNonQuery()
            End Using
        End Sub

        Private Shared Function Command(db As SQLiteConnection, sql As String, args() As Object) As SQLiteCommand
            Dim c As New SQLiteCommand(sql, db)
            For i = 0 To args.Length - 1
                c.Parameters.AddWithValue("@p" & i, args(i))
            Next
            Return c
        End Function
    End Class
End Namespace
