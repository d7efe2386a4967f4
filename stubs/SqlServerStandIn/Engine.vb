' Stand-in for Microsoft SQL Server (see Program.vb): one client session; runs the T-SQL it gets on SQLite.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Text

Public Class Tok
    Public K As Char, T As String   ' K: " " blank/comment, s string, q [quoted], v @var, n number, w word, p punctuation
    Public Sub New(k As Char, t As String)
        Me.K = k : Me.T = t
    End Sub
    Public Function [Is](word As String) As Boolean
        Return (K = "w"c OrElse K = "q"c) AndAlso String.Equals(T.Trim("["c, "]"c), word, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Public Class Var
    Public Value As Object = DBNull.Value, Type As String = ""
End Class

Public Class RpcParam
    Public Name As String, Status As Integer, Type As TypeInfo, Value As Object
End Class

Public Class PDecl
    Public Name As String, Type As String = "", DefaultExpr As List(Of Tok), IsOut As Boolean
End Class

''' <summary>Value conversions between what the client sends, what SQLite holds and what T-SQL declares.</summary>
Public Module Conv
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public Function ToStr(v As Object) As String
        If v Is Nothing OrElse IsDBNull(v) Then Return ""
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(DirectCast(v, Byte()))
        Return Convert.ToString(v, Inv)
    End Function
    Public Function ToDec(v As Object) As Decimal
        If TypeOf v Is String Then Return Decimal.Parse(CStr(v).Trim(), NumberStyles.Float, Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
        Return Convert.ToDecimal(v, Inv)
    End Function
    Public Function ToDbl(v As Object) As Double
        If TypeOf v Is String Then Return Double.Parse(CStr(v).Trim(), NumberStyles.Float, Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1.0, 0.0)
        Return Convert.ToDouble(v, Inv)
    End Function
    Public Function ToLng(v As Object) As Long
        If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return CLng(v)
        Return CLng(Decimal.Truncate(ToDec(v)))
    End Function
    Public Function ToDate(v As Object) As DateTime
        If TypeOf v Is DateTime Then Return CDate(v)
        If TypeOf v Is String Then Return DateTime.Parse(CStr(v), Inv)
        Return New DateTime(1900, 1, 1).AddDays(ToDbl(v))
    End Function
    Public Function IsTextType(t As String) As Boolean
        t = t.ToLowerInvariant()
        Return t.Contains("char") OrElse t.Contains("text") OrElse t.Contains("clob") OrElse t.Contains("xml")
    End Function
    ''' <summary>A value assigned to a variable of declared T-SQL type t.</summary>
    Public Function Coerce(v As Object, t As String) As Object
        If v Is Nothing OrElse IsDBNull(v) OrElse t = "" Then Return If(v, DBNull.Value)
        Dim l = t.ToLowerInvariant()
        ' Text is not cut to the declared length, so a varchar(3) variable keeps 'abcdef' here,
        ' whereas SQL Server truncates it to 'abc' on assignment.
        If IsTextType(l) Then Return ToStr(v)
        ' Integer types are not range-checked, so 300 assigned to a tinyint stays 300, where SQL
        ' Server raises an arithmetic overflow.
        If l.Contains("int") Then Return ToLng(v)
        If l.StartsWith("dec") OrElse l.StartsWith("numeric") OrElse l.Contains("money") Then
            Dim p = Prec(l)
            Return Decimal.Round(ToDec(v), p(1), MidpointRounding.AwayFromZero)
        End If
        If l.StartsWith("float") OrElse l.StartsWith("real") Then Return ToDbl(v)
        If l.Contains("date") OrElse l.Contains("time") Then Return ToDate(v)
        If l.StartsWith("bit") Then Return If(ToDbl(v) <> 0, 1L, 0L)
        Return v
    End Function
    ''' <summary>Precision and scale of decimal(p,s), numeric(p,s), money.</summary>
    Public Function Prec(t As String) As Integer()
        If t.Contains("money") Then Return {19, 4}
        Dim m = RegularExpressions.Regex.Match(t, "\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\)")
        If Not m.Success Then Return {18, 0}
        Return {CInt(m.Groups(1).Value), If(m.Groups(2).Success, CInt(m.Groups(2).Value), 0)}
    End Function
    Public Function ForSqlite(v As Object) As Object
        If TypeOf v Is DateTime Then Return ToStr(v)
        If TypeOf v Is Decimal Then Return CDbl(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        Return v
    End Function
End Module

Public Class Session
    Public Out As New TdsOut, LastError As String, Db As String
    Private ReadOnly Folder As String, LoginDb As String
    Private Conn As SQLiteConnection, TranCount As Integer, TranId As Long, NoCount As Boolean
    Private TextCols As HashSet(Of String), TextColsVersion As Long, Pending As Long(), InProc As Boolean, LastIf As Boolean = True
    Private Shared ReadOnly StrFuncs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"ltrim", "rtrim", "trim", "upper", "lower", "substring", "substr", "replace", "left", "right"}
    Private Shared ReadOnly StmtWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"SELECT", "SET", "RETURN", "UPDATE", "INSERT", "DELETE", "DECLARE", "BEGIN", "PRINT", "RAISERROR", "COMMIT", "ROLLBACK", "EXEC", "EXECUTE"}

    Public Sub New(folder As String, db As String)
        Me.Folder = folder
        UseDb(If(db = "", "master", db))
        LoginDb = Me.Db
    End Sub

    Public Sub UseDb(name As String)
        name = name.Trim("["c, "]"c)
        If name = "" OrElse name.Any(Function(c) Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c)) Then Throw New TdsError(911, "Database '" & name & "' does not exist.")
        If Conn IsNot Nothing Then Conn.Close()
        ' SQLite creates a missing database file when the connection opens. Any name that passes
        ' the check above therefore opens as an empty database in this stub, unlike SQL Server,
        ' which raises error 911 for a database that does not exist.
        Conn = New SQLiteConnection("Data Source=" & Path.Combine(Folder, name & ".db"))
        Conn.Open()
        Query("PRAGMA busy_timeout=30000", Nothing, Nothing, Nothing, 0)
        Db = name : TextCols = Nothing : TranCount = 0
    End Sub

    Public Sub Close()
        If Conn IsNot Nothing Then Conn.Close()
    End Sub

    ''' <summary>A pooled connection taken again: roll back what is open, go back to the login database.</summary>
    Public Sub Reset()
        ' Only the open transaction, the current database and NOCOUNT are reset here. SQL Server's
        ' connection reset also restores the other SET options and drops the session's temporary
        ' tables.
        If TranCount > 0 Then Query("ROLLBACK", Nothing, Nothing, Nothing, 0) : TranCount = 0
        If Db <> LoginDb Then UseDb(LoginDb)
        NoCount = False
    End Sub

    Private Sub StmtDone(status As Integer, curCmd As Integer, count As Long)
        FlushPending(True)
        Pending = {status, curCmd, count}
    End Sub
    Private Sub FlushPending(more As Boolean)
        If Pending Is Nothing Then Return
        Out.Done(If(InProc, &HFF, &HFD), CInt(Pending(0)) Or If(more, 1, 0), CInt(Pending(1)), Pending(2))
        Pending = Nothing
    End Sub
    Private Sub Fail(ex As Exception)
        FlushPending(True)
        Dim m = ex.Message.Replace(vbCrLf, " ").Replace(vbLf, " ")
        ' Only a few SQLite message texts map to SQL Server error numbers. Any other failure
        ' reaches the client as error 50000, where SQL Server would report its own number for the
        ' same fault.
        Dim num = If(TypeOf ex Is TdsError, DirectCast(ex, TdsError).Number, If(m.Contains("no such table"), 208,
                  If(m.Contains("no such column"), 207, If(m.Contains("syntax error"), 102, If(m.Contains("UNIQUE constraint"), 2627, 50000)))))
        LastError = m
        Out.Error(num, m)
    End Sub

    ' ---- requests ----
    Public Sub Batch(text As String)
        InProc = False : Pending = Nothing
        Try
            RunText(text, NewVars())
            If Pending Is Nothing Then StmtDone(0, 0, 0)
            FlushPending(False)
        Catch ex As Exception
            Fail(ex) : Out.Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    Public Sub Rpc(p As Byte())
        InProc = True : Pending = Nothing
        Try
            Dim r As New TdsReader(p)
            r.SkipAllHeaders()
            Dim n = r.U16(), name As String
            If n = &HFFFF Then
                Dim id = r.U16()
                ' Only procedure id 10 is run. Other ids, such as those SQL Server uses for
                ' sp_prepare, sp_execute or sp_prepexec, become a name that no routine has, so
                ' they fail with error 2812.
                name = If(id = 10, "sp_executesql", "sp_procid" & id)
            Else
                name = Encoding.Unicode.GetString(r.Bytes(n * 2))
            End If
            r.U16()
            Dim ps As New List(Of RpcParam)
            While r.Pos < p.Length AndAlso p(r.Pos) <> &H80 AndAlso p(r.Pos) <> &HFF
                Dim rp As New RpcParam With {.Name = r.BVarchar(), .Status = r.U8()}
                rp.Type = r.ReadTypeInfo() : rp.Value = r.ReadValue(rp.Type)
                ps.Add(rp)
            End While
            Dim rc = CallProc(name, ps)
            FlushPending(True)
            Out.B(&H79) : Out.I32(rc)
            For i = 0 To ps.Count - 1
                If (ps(i).Status And 1) = 1 Then Out.ReturnValue(i, ps(i).Name, ps(i).Type, ps(i).Value)
            Next
            Out.Done(&HFE, 0, 0, 0)
        Catch ex As Exception
            Fail(ex) : Out.Done(&HFE, 2, 0, 0)
        End Try
    End Sub

    ''' <summary>Transaction-manager request: begin (5), commit (7), rollback (8).</summary>
    Public Sub TransMgr(p As Byte())
        InProc = False : Pending = Nothing
        Try
            Dim r As New TdsReader(p)
            r.SkipAllHeaders()
            Select Case r.U16()
                Case 5 : BeginTran()
                Case 7 : CommitTran()
                Case 8 : RollbackTran()
                ' Save-point, promote and distributed-transaction requests are refused here,
                ' though SQL Server carries them out.
                Case Else : Throw New TdsError(8009, "The stand-in takes only begin, commit and rollback requests.")
            End Select
            Out.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            Fail(ex) : Out.Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    Private Sub BeginTran()
        If TranCount = 0 Then
            Query("BEGIN IMMEDIATE", Nothing, Nothing, Nothing, 0)
            TranId += 1
            Out.EnvBytes(8, BitConverter.GetBytes(TranId), New Byte() {})
        End If
        TranCount += 1
    End Sub
    Private Sub CommitTran()
        If TranCount = 0 Then Throw New TdsError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        TranCount -= 1
        If TranCount = 0 Then
            Query("COMMIT", Nothing, Nothing, Nothing, 0)
            Out.EnvBytes(9, New Byte() {}, BitConverter.GetBytes(TranId))
        End If
    End Sub
    Private Sub RollbackTran()
        If TranCount = 0 Then Throw New TdsError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        Query("ROLLBACK", Nothing, Nothing, Nothing, 0)
        TranCount = 0
        Out.EnvBytes(10, New Byte() {}, BitConverter.GetBytes(TranId))
    End Sub

    Private Shared Function NewVars() As Dictionary(Of String, Var)
        Return New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
    End Function

    ' ---- procedures ----
    Private Function CallProc(name As String, ps As List(Of RpcParam)) As Integer
        name = Unq(name)
        If name.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase) Then name = Unq(name.Substring(4))
        Dim vars = NewVars()
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            ' The parameter declaration string in the second argument is skipped, so the variables
            ' take the client's values untyped. SQL Server instead declares each one with the type
            ' given there.
            For Each q In ps.Skip(2)
                vars(q.Name) = New Var With {.Value = q.Value}
            Next
            ExecList(SplitStatements(Tokenize(ToStr(ps(0).Value))), vars)
            For Each q In ps.Skip(2)
                q.Value = vars(q.Name).Value
            Next
            Return 0
        End If
        If name.Equals("sp_helpindex", StringComparison.OrdinalIgnoreCase) Then HelpIndex(ToStr(ps(0).Value)) : Return 0
        Dim def = GetRoutine(name, "P")
        If def Is Nothing Then Throw New TdsError(2812, "Could not find stored procedure '" & name & "'.")
        Dim decls = ParseParams(def(0))
        For i = 0 To decls.Count - 1
            Dim d = decls(i)
            Dim q = ps.FirstOrDefault(Function(x) String.Equals(x.Name, d.Name, StringComparison.OrdinalIgnoreCase))
            If q Is Nothing AndAlso i < ps.Count AndAlso ps(i).Name = "" Then q = ps(i)
            Dim v As Object = DBNull.Value
            If q IsNot Nothing Then
                v = q.Value
            ElseIf d.DefaultExpr IsNot Nothing Then
                v = Eval(d.DefaultExpr, vars)
            End If
            vars(d.Name) = New Var With {.Type = d.Type, .Value = Coerce(v, d.Type)}
        Next
        Dim rc = ExecList(SplitStatements(Tokenize(def(1))), vars)
        For i = 0 To decls.Count - 1
            Dim d = decls(i)
            Dim q = ps.FirstOrDefault(Function(x) String.Equals(x.Name, d.Name, StringComparison.OrdinalIgnoreCase))
            If q Is Nothing AndAlso i < ps.Count AndAlso ps(i).Name = "" Then q = ps(i)
            If q IsNot Nothing Then q.Value = vars(d.Name).Value
        Next
        Return If(rc, 0)
    End Function

    ''' <summary>sp_helpindex: index_name, index_description, index_keys, as SQL Server words them.</summary>
    Private Sub HelpIndex(table As String)
        table = Unq(table)
        If table.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase) Then table = Unq(table.Substring(4))
        Dim cols = Query("SELECT name, type, pk FROM pragma_table_info('" & table.Replace("'", "''") & "')", Nothing, Nothing, Nothing, 0)
        If cols.Count = 0 Then Throw New TdsError(15009, "The object '" & table & "' does not exist in database '" & Db & "' or is invalid for this operation.")
        Dim rows As New List(Of Object())
        For Each ix In Query("SELECT name, [unique], origin FROM pragma_index_list('" & table.Replace("'", "''") & "')", Nothing, Nothing, Nothing, 0)
            Dim keys = Query("SELECT name FROM pragma_index_info('" & ToStr(ix(0)).Replace("'", "''") & "') ORDER BY seqno", Nothing, Nothing, Nothing, 0)
            Dim isPk = ToStr(ix(2)) = "pk"
            rows.Add({If(isPk, "PK_" & table, ix(0)),
                      If(isPk, "clustered, unique, primary key", "nonclustered" & If(ToLng(ix(1)) = 1, ", unique", "")) & " located on PRIMARY",
                      String.Join(", ", keys.Select(Function(k) ToStr(k(0))))})
        Next
        Dim rowidPk = cols.Where(Function(c) ToLng(c(2)) > 0).ToList()
        If rowidPk.Count = 1 AndAlso ToStr(rowidPk(0)(1)).ToUpperInvariant() = "INTEGER" AndAlso Not rows.Any(Function(x) ToStr(x(0)) = "PK_" & table) Then
            rows.Insert(0, {"PK_" & table, "clustered, unique, primary key located on PRIMARY", ToStr(rowidPk(0)(0))})
        End If
        ' With no index rows nothing is sent, whereas SQL Server's sp_helpindex returns a message
        ' that the object has no indexes.
        If rows.Count = 0 Then Return
        SendResult({"index_name", "index_description", "index_keys"}, {"nvarchar", "varchar", "nvarchar"}, rows)
        StmtDone(&H10, &HC1, rows.Count)
    End Sub

    Private Function GetRoutine(name As String, kind As String) As String()
        Try
            Dim r = Query("SELECT params, body FROM __routines WHERE name = @n AND kind = @k", Nothing, Nothing, Nothing, 0, {"@n", name, "@k", kind})
            If r.Count = 0 Then Return Nothing
            Return {ToStr(r(0)(0)), ToStr(r(0)(1))}
        Catch ex As SQLiteException
            Return Nothing
        End Try
    End Function

    ''' <summary>CREATE PROCEDURE name @a type [= default] [OUTPUT], ... AS [BEGIN] statements; [END] and
    ''' CREATE FUNCTION dbo.name(@a type, ...) RETURNS type AS BEGIN RETURN (expr) END are kept in __routines.</summary>
    Private Sub Define(t As List(Of Tok))
        Dim i = t.FindIndex(Function(k) k.Is("PROC") OrElse k.Is("PROCEDURE") OrElse k.Is("FUNCTION"))
        Dim kind = If(t(i).Is("FUNCTION"), "F", "P")
        i = NextNw(t, i + 1)
        If t(i).Is("dbo") AndAlso t(i + 1).T = "." Then i = NextNw(t, i + 2)
        Dim name = Unq(t(i).T)
        Dim asAt = i + 1, depth = 0
        While asAt < t.Count AndAlso Not (depth = 0 AndAlso t(asAt).Is("AS"))
            If t(asAt).T = "(" Then depth += 1
            If t(asAt).T = ")" Then depth -= 1
            asAt += 1
        End While
        Dim ps = t.GetRange(i + 1, asAt - i - 1)
        If kind = "F" Then ps = ps.GetRange(0, ps.FindLastIndex(Function(k) k.Is("RETURNS")))
        Dim body = t.GetRange(asAt + 1, t.Count - asAt - 1)
        Dim b = NextNw(body, 0)
        If b >= 0 AndAlso body(b).Is("BEGIN") Then
            Dim e = PrevNw(body, body.Count - 1)
            body = body.GetRange(b + 1, If(body(e).Is("END"), e, body.Count) - b - 1)
        End If
        If kind = "F" Then body = body.GetRange(body.FindIndex(Function(k) k.Is("RETURN")) + 1, body.Count - body.FindIndex(Function(k) k.Is("RETURN")) - 1)
        Query("CREATE TABLE IF NOT EXISTS __routines(name TEXT PRIMARY KEY COLLATE NOCASE, kind TEXT, params TEXT, body TEXT)", Nothing, Nothing, Nothing, 0)
        Query("INSERT OR REPLACE INTO __routines VALUES(@n, @k, @p, @b)", Nothing, Nothing, Nothing, 0, {"@n", name, "@k", kind, "@p", Join(ps), "@b", Join(body)})
    End Sub

    Private Shared Function ParseParams(text As String) As List(Of PDecl)
        Dim t = Tokenize(text), r As New List(Of PDecl)
        Dim f = NextNw(t, 0)
        If f >= 0 AndAlso t(f).T = "(" AndAlso MatchParen(t, f) = PrevNw(t, t.Count - 1) Then t = t.GetRange(f + 1, MatchParen(t, f) - f - 1)
        For Each part In SplitOn(t, ",")
            Dim nw = part.Where(Function(k) k.K <> " "c).ToList()
            If nw.Count = 0 Then Continue For
            Dim d As New PDecl With {.Name = nw(0).T, .IsOut = nw.Any(Function(k) k.Is("OUTPUT") OrElse k.Is("OUT"))}
            Dim stopAt = nw.FindIndex(1, Function(k) k.T = "=" OrElse k.Is("OUTPUT") OrElse k.Is("OUT") OrElse k.Is("READONLY"))
            If stopAt < 0 Then stopAt = nw.Count
            d.Type = String.Join(" ", nw.Skip(1).Take(stopAt - 1).Select(Function(k) k.T)).Replace(" (", "(").Replace("( ", "(")
            If d.Type.StartsWith("AS ", StringComparison.OrdinalIgnoreCase) Then d.Type = d.Type.Substring(3)
            If stopAt < nw.Count AndAlso nw(stopAt).T = "=" Then d.DefaultExpr = nw.Skip(stopAt + 1).TakeWhile(Function(k) Not (k.Is("OUTPUT") OrElse k.Is("OUT"))).ToList()
            r.Add(d)
        Next
        Return r
    End Function

    ' ---- statements ----
    ''' <summary>A batch, a procedure body or an sp_executesql text. Returns the RETURN value, or Nothing.</summary>
    Private Function RunText(text As String, vars As Dictionary(Of String, Var)) As Integer?
        Dim t = Tokenize(text)
        Dim w = t.Where(Function(k) k.K <> " "c).Take(3).Select(Function(k) k.T.ToUpperInvariant()).Concat({"", "", ""}).ToArray()
        If (w(0) = "CREATE" OrElse w(0) = "ALTER") AndAlso (w(1) = "PROC" OrElse w(1) = "PROCEDURE" OrElse w(1) = "FUNCTION") Then
            Define(t) : StmtDone(0, 0, 0) : Return Nothing
        End If
        If w(0) = "CREATE" AndAlso w(1) = "TRIGGER" Then
            Query(text, Nothing, Nothing, Nothing, 0) : StmtDone(0, 0, 0) : Return Nothing
        End If
        Return ExecList(SplitStatements(t), vars)
    End Function

    Private Function ExecList(stmts As List(Of List(Of Tok)), vars As Dictionary(Of String, Var)) As Integer?
        For Each s In stmts
            Dim rc = ExecStmt(s, vars)
            If rc.HasValue Then Return rc
        Next
        Return Nothing
    End Function

    Private Function ExecStmt(s As List(Of Tok), vars As Dictionary(Of String, Var)) As Integer?
        Dim nw = s.Where(Function(k) k.K <> " "c).ToList()
        If nw.Count = 0 Then Return Nothing
        Dim w0 = nw(0).T.ToUpperInvariant(), w1 = If(nw.Count > 1, nw(1).T.ToUpperInvariant(), "")
        Dim rest = s.GetRange(s.IndexOf(nw(0)) + 1, s.Count - s.IndexOf(nw(0)) - 1)
        If nw(0).K <> "w"c Then w0 = ""
        Select Case w0
            Case "DECLARE"
                For Each part In SplitOn(rest, ",")
                    Dim pn = part.Where(Function(k) k.K <> " "c).ToList()
                    Dim eq = pn.FindIndex(Function(k) k.T = "=")
                    Dim v As New Var With {.Type = String.Join(" ", pn.Skip(1).Take(If(eq < 0, pn.Count, eq) - 1).Select(Function(k) k.T)).Replace(" (", "(")}
                    If v.Type.StartsWith("AS ", StringComparison.OrdinalIgnoreCase) Then v.Type = v.Type.Substring(3)
                    If eq > 0 Then v.Value = Coerce(Eval(pn.Skip(eq + 1).ToList(), vars), v.Type)
                    vars(pn(0).T) = v
                Next
                Return Nothing
            Case "SET"
                ' Apart from NOCOUNT, every SET option, such as XACT_ABORT or ANSI_NULLS, is
                ' accepted and ignored here, where SQL Server would change the session's
                ' behaviour.
                If nw(1).K = "v"c Then
                    Assign(vars, nw(1).T, Eval(rest.GetRange(rest.IndexOf(nw(2)) + 1, rest.Count - rest.IndexOf(nw(2)) - 1), vars))
                ElseIf w1 = "NOCOUNT" Then
                    NoCount = nw(2).Is("ON")
                End If
                Return Nothing
            Case "IF", "ELSE"
                If w0 = "ELSE" Then
                    If LastIf Then Return Nothing
                    Return ExecStmt(rest, vars)
                End If
                Dim depth = 0, k = 0
                While k < rest.Count AndAlso Not (depth = 0 AndAlso rest(k).K = "w"c AndAlso StmtWords.Contains(rest(k).T))
                    If rest(k).T = "(" Then depth += 1
                    If rest(k).T = ")" Then depth -= 1
                    k += 1
                End While
                Dim cond As New List(Of Tok) From {New Tok("w"c, "CASE WHEN (")}
                cond.AddRange(rest.GetRange(0, k)) : cond.Add(New Tok("w"c, ") THEN 1 ELSE 0 END"))
                LastIf = ToLng(Eval(cond, vars)) = 1
                If LastIf Then Return ExecStmt(rest.GetRange(k, rest.Count - k), vars)
                Return Nothing
            Case "RETURN"
                If nw.Count = 1 Then Return 0
                Return CInt(ToLng(Eval(rest, vars)))
            Case "BEGIN", "COMMIT", "ROLLBACK"
                ' BEGIN ... END blocks are refused with error 156, while SQL Server runs them as
                ' statement blocks, so an IF body here must be a single statement.
                If w0 = "BEGIN" AndAlso Not (w1 = "TRAN" OrElse w1 = "TRANSACTION") Then Throw New TdsError(156, "The stand-in does not run BEGIN ... END blocks.")
                If w0 = "BEGIN" Then BeginTran() Else If w0 = "COMMIT" Then CommitTran() Else RollbackTran()
                StmtDone(0, 0, 0) : Return Nothing
            Case "USE"
                Dim old = Db
                UseDb(nw(1).T) : Out.EnvString(1, Db, old) : StmtDone(0, 0, 0) : Return Nothing
            ' PRINT sends nothing, while SQL Server returns the text to the client as an
            ' informational message.
            Case "PRINT" : Return Nothing
            ' Every RAISERROR fails the request as error 50000 with the first string literal,
            ' ignoring severity, state and format arguments. In SQL Server a severity of 10 or
            ' less only sends an informational message and the batch goes on.
            Case "RAISERROR"
                Dim m = nw.FirstOrDefault(Function(k) k.K = "s"c)
                Throw New TdsError(50000, If(m Is Nothing, "RAISERROR", m.T.Substring(1, m.T.Length - 2).Replace("''", "'")))
            Case "DROP"
                If w1 = "PROC" OrElse w1 = "PROCEDURE" OrElse w1 = "FUNCTION" Then
                    Dim n = nw(2)
                    If n.Is("dbo") Then n = nw(4)
                    Query("DELETE FROM __routines WHERE name = @n", Nothing, Nothing, Nothing, 0, {"@n", Unq(n.T)})
                    StmtDone(0, 0, 0) : Return Nothing
                End If
            Case "SELECT"
                If nw.Count > 2 AndAlso nw(1).K = "v"c AndAlso nw(2).T = "=" Then SelectAssign(rest, vars) : Return Nothing
        End Select
        RunSql(s, vars, w0)
        Return Nothing
    End Function

    Private Sub Assign(vars As Dictionary(Of String, Var), name As String, v As Object)
        If Not vars.ContainsKey(name) Then Throw New TdsError(137, "Must declare the scalar variable """ & name & """.")
        vars(name).Value = Coerce(v, vars(name).Type)
    End Sub

    ''' <summary>SELECT @v = expr[, @w = expr] [FROM ...]: the first row's values go to the variables.</summary>
    Private Sub SelectAssign(rest As List(Of Tok), vars As Dictionary(Of String, Var))
        Dim depth = 0, e = 0
        While e < rest.Count AndAlso Not (depth = 0 AndAlso rest(e).Is("FROM"))
            If rest(e).T = "(" Then depth += 1
            If rest(e).T = ")" Then depth -= 1
            e += 1
        End While
        Dim names As New List(Of String), q As New List(Of Tok) From {New Tok("w"c, "SELECT ")}
        For Each item In SplitOn(rest.GetRange(0, e), ",")
            Dim f = NextNw(item, 0), eq = NextNw(item, f + 1)
            names.Add(item(f).T)
            If names.Count > 1 Then q.Add(New Tok("p"c, ","))
            q.AddRange(item.GetRange(eq + 1, item.Count - eq - 1))
        Next
        q.Add(New Tok(" "c, " ")) : q.AddRange(rest.GetRange(e, rest.Count - e))
        Dim rows = Query(Rewrite(q, vars), vars, Nothing, Nothing, 0)
        If rows.Count > 0 Then
            ' Only the first row is assigned, whereas SQL Server assigns for each row in turn, so
            ' its variables end with the last row's values.
            For i = 0 To names.Count - 1
                Assign(vars, names(i), rows(0)(i))
            Next
        End If
        StmtDone(0, &HC1, rows.Count)
    End Sub

    Private Function Eval(expr As List(Of Tok), vars As Dictionary(Of String, Var)) As Object
        Dim q As New List(Of Tok) From {New Tok("w"c, "SELECT ")}
        q.AddRange(expr)
        Dim rows = Query(Rewrite(q, vars), vars, Nothing, Nothing, 0)
        Return If(rows.Count = 0, DBNull.Value, rows(0)(0))
    End Function

    Private Sub RunSql(s As List(Of Tok), vars As Dictionary(Of String, Var), first As String)
        Dim names As List(Of String) = Nothing, decls As List(Of String) = Nothing, affected As Integer
        Dim rows = Query(Rewrite(s, vars), vars, names, decls, affected)
        If names.Count > 0 Then
            SendResult(names, decls, rows)
            StmtDone(If(NoCount, 0, &H10), &HC1, rows.Count)
        Else
            Dim cmd = If(first = "INSERT", &HC3, If(first = "UPDATE", &HC5, If(first = "DELETE", &HC4, 0)))
            StmtDone(If(cmd = 0 OrElse NoCount, 0, &H10), cmd, Math.Max(0, affected))
        End If
    End Sub

    ''' <summary>Runs one SQLite statement; binds the variables it names (and extra name/value pairs).</summary>
    Private Function Query(sql As String, vars As Dictionary(Of String, Var), ByRef names As List(Of String), ByRef decls As List(Of String), ByRef affected As Integer, Optional extra As Object() = Nothing) As List(Of Object())
        Using cmd As New SQLiteCommand(sql, Conn)
            If vars IsNot Nothing Then
                For Each m As RegularExpressions.Match In RegularExpressions.Regex.Matches(sql, "@\w+")
                    If vars.ContainsKey(m.Value) AndAlso Not cmd.Parameters.Contains(m.Value) Then cmd.Parameters.AddWithValue(m.Value, ForSqlite(vars(m.Value).Value))
                Next
            End If
            If extra IsNot Nothing Then
                For i = 0 To extra.Length - 1 Step 2
                    cmd.Parameters.AddWithValue(CStr(extra(i)), extra(i + 1))
                Next
            End If
            Dim rows As New List(Of Object())
            Using r = cmd.ExecuteReader()
                names = New List(Of String) : decls = New List(Of String)
                For i = 0 To r.FieldCount - 1
                    names.Add(r.GetName(i)) : decls.Add(If(r.GetDataTypeName(i), ""))
                Next
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    For i = 0 To r.FieldCount - 1
                        Try
                            row(i) = r.GetValue(i)
                        Catch
                            row(i) = r.GetString(i)   ' text that does not fit the declared type, as stored
                        End Try
                    Next
                    rows.Add(row)
                End While
                r.Close()
                affected = r.RecordsAffected
            End Using
            Return rows
        End Using
    End Function

    Private Sub SendResult(names As IList(Of String), decls As IList(Of String), rows As List(Of Object()))
        Dim types As New List(Of TypeInfo)
        For i = 0 To names.Count - 1
            Dim c = i
            types.Add(ColType(decls(i), rows.Select(Function(r) r(c)).Where(Function(v) v IsNot Nothing AndAlso Not IsDBNull(v)).ToList()))
        Next
        Out.ColMetadata(names, types)
        For Each r In rows
            Out.Row(types, r)
        Next
    End Sub

    ''' <summary>The column's type: from the declared T-SQL type, else from the values SQLite holds.</summary>
    Private Shared Function ColType(decl As String, vals As List(Of Object)) As TypeInfo
        Dim d = decl.ToLowerInvariant()
        Dim bigInt = vals.Any(Function(v) (TypeOf v Is Long) AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue))
        Dim strType = TypeInfo.Make(&HE7, If(vals.Any(Function(v) ToStr(v).Length > 4000), &HFFFF, 8000))
        ' uniqueidentifier columns go out as nvarchar strings rather than as SQL Server's GUID
        ' type.
        If IsTextType(d) OrElse d.Contains("uniqueidentifier") Then Return strType
        If d.Contains("bigint") Then Return TypeInfo.Make(&H26, 8)
        If d.Contains("smallint") Then Return TypeInfo.Make(&H26, 2)
        If d.Contains("tinyint") Then Return TypeInfo.Make(&H26, 1)
        If d.Contains("int") Then Return TypeInfo.Make(&H26, If(bigInt, 8, 4))
        If d.StartsWith("dec") OrElse d.StartsWith("numeric") OrElse d.Contains("money") Then
            Dim p = Prec(d)
            Return TypeInfo.Make(&H6C, If(p(0) <= 9, 5, If(p(0) <= 19, 9, If(p(0) <= 28, 13, 17))), CByte(p(0)), CByte(p(1)))
        End If
        ' real columns go out as 8-byte floats, where SQL Server sends real as a 4-byte float.
        If d.StartsWith("float") OrElse d.StartsWith("real") OrElse d.StartsWith("double") Then Return TypeInfo.Make(&H6D, 8)
        ' date, time, datetime2 and datetimeoffset all go out as an 8-byte datetime, while SQL
        ' Server sends each as its own type with its own precision.
        If d.Contains("date") OrElse d.Contains("time") Then Return TypeInfo.Make(&H6F, 8)
        If d = "bit" OrElse d.StartsWith("bool") Then Return TypeInfo.Make(&H68, 1)
        Dim binType = TypeInfo.Make(&HA5, If(vals.Any(Function(v) TypeOf v Is Byte() AndAlso DirectCast(v, Byte()).Length > 8000), &HFFFF, 8000))
        If d.Contains("binary") OrElse d.Contains("image") OrElse d.Contains("blob") Then Return binType
        If vals.Count = 0 Then Return strType
        If vals.All(Function(v) TypeOf v Is Byte()) Then Return binType
        If vals.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is Boolean) Then Return TypeInfo.Make(&H26, If(bigInt, 8, 4))
        If vals.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal) Then Return TypeInfo.Make(&H6D, 8)
        If vals.All(Function(v) TypeOf v Is DateTime OrElse (TypeOf v Is String AndAlso RegularExpressions.Regex.IsMatch(CStr(v), "^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$"))) Then Return TypeInfo.Make(&H6F, 8)
        Return strType
    End Function

    ' ---- T-SQL to SQLite ----
    ''' <summary>dbo.f(...) calls expanded, dbo. dropped, ISNULL, GETDATE(), TOP and + between strings put into SQLite's words.</summary>
    Private Function Rewrite(src As List(Of Tok), vars As Dictionary(Of String, Var)) As String
        Dim t As New List(Of Tok)(src)
        ExpandFunctions(t)
        For i = t.Count - 1 To 0 Step -1
            Dim k = t(i), n = NextNw(t, i + 1)
            If k.Is("dbo") AndAlso n = i + 1 AndAlso t(n).T = "." Then
                t.RemoveRange(i, 2)
            ElseIf k.Is("isnull") AndAlso n > 0 AndAlso t(n).T = "(" Then
                t(i) = New Tok("w"c, "ifnull")
            ElseIf k.Is("getdate") AndAlso n > 0 AndAlso t(n).T = "(" AndAlso NextNw(t, n + 1) > 0 AndAlso t(NextNw(t, n + 1)).T = ")" Then
                t.RemoveRange(i, NextNw(t, n + 1) - i + 1)
                t.Insert(i, New Tok("w"c, "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))"))
            End If
        Next
        Top(t)
        Plus(t, Function(v) vars IsNot Nothing AndAlso vars.ContainsKey(v) AndAlso If(vars(v).Type <> "", IsTextType(vars(v).Type), TypeOf vars(v).Value Is String))
        Return Join(t)
    End Function

    Private Sub ExpandFunctions(t As List(Of Tok))
        Dim guard = 0, i = 0
        While i < t.Count - 3
            If t(i).Is("dbo") AndAlso t(i + 1).T = "." AndAlso NextNw(t, i + 3) > 0 AndAlso t(NextNw(t, i + 3)).T = "(" Then
                Dim f = GetRoutine(Unq(t(i + 2).T), "F")
                If f IsNot Nothing Then
                    guard += 1
                    If guard > 100 Then Throw New TdsError(217, "Function nesting too deep.")
                    Dim open = NextNw(t, i + 3), close = MatchParen(t, open)
                    Dim args = SplitOn(t.GetRange(open + 1, close - open - 1), ",")
                    Dim decls = ParseParams(f(0))
                    Dim body = Tokenize(f(1))
                    Plus(body, Function(v) decls.Any(Function(d) String.Equals(d.Name, v, StringComparison.OrdinalIgnoreCase) AndAlso IsTextType(d.Type)))
                    Dim ex As New List(Of Tok) From {New Tok("p"c, "(")}
                    For Each k In body
                        Dim pi = If(k.K = "v"c, decls.FindIndex(Function(d) String.Equals(d.Name, k.T, StringComparison.OrdinalIgnoreCase)), -1)
                        If pi < 0 Then ex.Add(k) : Continue For
                        ex.Add(New Tok("p"c, "("))
                        If pi < args.Count Then ex.AddRange(args(pi)) Else ex.Add(New Tok("w"c, "NULL"))
                        ex.Add(New Tok("p"c, ")"))
                    Next
                    ex.Add(New Tok("p"c, ")"))
                    t.RemoveRange(i, close - i + 1) : t.InsertRange(i, ex)
                    Continue While
                End If
            End If
            i += 1
        End While
    End Sub

    ''' <summary>SELECT [DISTINCT] TOP n ... becomes SELECT ... LIMIT n at the end of that SELECT.</summary>
    Private Shared Sub Top(t As List(Of Tok))
        Do
            Dim i = -1, sel = -1
            For m = 0 To t.Count - 1
                If t(m).Is("top") Then
                    Dim p = PrevNw(t, m - 1)
                    If p >= 0 AndAlso (t(p).Is("distinct") OrElse t(p).Is("all")) Then p = PrevNw(t, p - 1)
                    If p >= 0 AndAlso t(p).Is("select") Then i = m : sel = p : Exit For
                End If
            Next
            If i < 0 Then Return
            Dim j = NextNw(t, i + 1), last = j, n = t(j).T
            If t(j).T = "(" Then last = MatchParen(t, j) : n = Join(t.GetRange(j + 1, last - j - 1))
            t.RemoveRange(i, last - i + 1)
            Dim depth = 0, e = t.Count
            For m = sel To t.Count - 1
                If t(m).T = "(" Then depth += 1
                If t(m).T = ")" Then
                    If depth = 0 Then e = m : Exit For
                    depth -= 1
                End If
            Next
            t.Insert(e, New Tok("w"c, " LIMIT " & n & " "))
        Loop
    End Sub

    ''' <summary>a + b becomes a || b when either side is a string: a literal, a text column, a text variable or a string function.</summary>
    Private Sub Plus(t As List(Of Tok), varIsText As Func(Of String, Boolean))
        For i = 0 To t.Count - 1
            If t(i).K <> "p"c OrElse t(i).T <> "+" Then Continue For
            Dim l = PrevNw(t, i - 1), r = NextNw(t, i + 1)
            If l < 0 OrElse r < 0 OrElse t(l).K = "p"c AndAlso t(l).T <> ")" Then Continue For
            If IsTextOperand(t, l, True, varIsText) OrElse IsTextOperand(t, r, False, varIsText) Then t(i) = New Tok("p"c, "||")
        Next
    End Sub

    Private Function IsTextOperand(t As List(Of Tok), i As Integer, left As Boolean, varIsText As Func(Of String, Boolean)) As Boolean
        Dim k = t(i)
        If k.K = "s"c Then Return True
        If k.K = "v"c Then Return varIsText(k.T)
        If k.T = ")" AndAlso left Then
            Dim depth = 0
            For m = i To 0 Step -1
                If t(m).T = ")" Then depth += 1
                If t(m).T = "(" Then depth -= 1
                If depth = 0 Then
                    Dim f = PrevNw(t, m - 1)
                    Return f >= 0 AndAlso t(f).K = "w"c AndAlso StrFuncs.Contains(t(f).T)
                End If
            Next
            Return False
        End If
        If k.K <> "w"c AndAlso k.K <> "q"c Then Return False
        If Not left Then
            Dim n = NextNw(t, i + 1)
            If n > 0 AndAlso t(n).T = "(" Then Return StrFuncs.Contains(k.T)
            While n > 0 AndAlso t(n).T = "." AndAlso NextNw(t, n + 1) > 0
                k = t(NextNw(t, n + 1)) : n = NextNw(t, NextNw(t, n + 1) + 1)
            End While
        End If
        Dim version = ToLng(Query("PRAGMA schema_version", Nothing, Nothing, Nothing, 0)(0)(0))
        If TextCols Is Nothing OrElse version <> TextColsVersion Then
            TextCols = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) : TextColsVersion = version
            For Each c In Query("SELECT p.name, p.type FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table'", Nothing, Nothing, Nothing, 0)
                If IsTextType(ToStr(c(1))) Then TextCols.Add(ToStr(c(0)))
            Next
        End If
        Return TextCols.Contains(Unq(k.T))
    End Function

    ' ---- tokens ----
    Public Shared Function Tokenize(s As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0
        While i < s.Length
            Dim c = s(i), j = i + 1, kind = "p"c
            If Char.IsWhiteSpace(c) Then
                While j < s.Length AndAlso Char.IsWhiteSpace(s(j))
                    j += 1
                End While
                kind = " "c
            ElseIf c = "-"c AndAlso j < s.Length AndAlso s(j) = "-"c Then
                j = s.IndexOf(vbLf, i) : If j < 0 Then j = s.Length
                kind = " "c
            ElseIf c = "/"c AndAlso j < s.Length AndAlso s(j) = "*"c Then
                j = s.IndexOf("*/", i + 2) : j = If(j < 0, s.Length, j + 2)
                kind = " "c
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso j < s.Length AndAlso s(j) = "'"c) Then
                If c <> "'"c Then i += 1 : j += 1
                While j < s.Length
                    If s(j) = "'"c Then
                        If j + 1 < s.Length AndAlso s(j + 1) = "'"c Then j += 1 Else Exit While
                    End If
                    j += 1
                End While
                j = Math.Min(j + 1, s.Length) : kind = "s"c
            ElseIf c = "["c OrElse c = """"c Then
                j = s.IndexOf(If(c = "["c, "]"c, """"c), i + 1) : j = If(j < 0, s.Length, j + 1)
                kind = "q"c
            ElseIf c = "@"c Then
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c OrElse s(j) = "@"c OrElse s(j) = "#"c)
                    j += 1
                End While
                kind = "v"c
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso j < s.Length AndAlso Char.IsDigit(s(j))) Then
                While j < s.Length AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c)
                    j += 1
                End While
                kind = "n"c
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c OrElse s(j) = "#"c OrElse s(j) = "$"c)
                    j += 1
                End While
                kind = "w"c
            ElseIf j < s.Length AndAlso {">=", "<=", "<>", "!=", "||", "=="}.Contains(s.Substring(i, 2)) Then
                j += 1
            End If
            r.Add(New Tok(kind, s.Substring(i, j - i)))
            i = j
        End While
        Return r
    End Function

    Private Shared Function Join(t As IEnumerable(Of Tok)) As String
        Return String.Concat(t.Select(Function(k) k.T))
    End Function
    Private Shared Function Unq(s As String) As String
        Return s.Trim().Trim("["c, "]"c, """"c)
    End Function
    Private Shared Function NextNw(t As List(Of Tok), i As Integer) As Integer
        For m = Math.Max(i, 0) To t.Count - 1
            If t(m).K <> " "c Then Return m
        Next
        Return -1
    End Function
    Private Shared Function PrevNw(t As List(Of Tok), i As Integer) As Integer
        For m = Math.Min(i, t.Count - 1) To 0 Step -1
            If t(m).K <> " "c Then Return m
        Next
        Return -1
    End Function
    Private Shared Function MatchParen(t As List(Of Tok), i As Integer) As Integer
        Dim depth = 0
        For m = i To t.Count - 1
            If t(m).T = "(" Then depth += 1
            If t(m).T = ")" Then depth -= 1 : If depth = 0 Then Return m
        Next
        Return t.Count - 1
    End Function
    ''' <summary>Splits on a punctuation token outside parentheses.</summary>
    Private Shared Function SplitOn(t As List(Of Tok), sep As String) As List(Of List(Of Tok))
        Dim r As New List(Of List(Of Tok)), cur As New List(Of Tok), depth = 0
        For Each k In t
            If k.T = "(" Then depth += 1
            If k.T = ")" Then depth -= 1
            If depth = 0 AndAlso k.K = "p"c AndAlso k.T = sep Then r.Add(cur) : cur = New List(Of Tok) Else cur.Add(k)
        Next
        r.Add(cur)
        Return r
    End Function
    Private Shared Function SplitStatements(t As List(Of Tok)) As List(Of List(Of Tok))
        ' Statements are split only at semicolons, so two statements without a semicolon between
        ' them are treated as one, unlike SQL Server, where the semicolon is optional.
        Return SplitOn(t, ";").Where(Function(s) s.Any(Function(k) k.K <> " "c)).ToList()
    End Function
End Class
