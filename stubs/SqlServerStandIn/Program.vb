' Stand-in for Microsoft SQL Server, which 002 (WcfCodsV2) and 011 (DbHelperSqlServer) reach through
' System.Data.SqlClient. It is a small TDS 7.4 server over SQLite (System.Data.SQLite), one file per database:
'     mono SqlServerStandIn.exe <port> <datafolder>        listens on 127.0.0.1:<port>, keeps <datafolder>/<db>.db
'     mono SqlServerStandIn.exe --load <datafolder> <db> <file.sql>   runs a script (batches split on GO lines) and exits
' It answers PRELOGIN without encryption, takes any LOGIN7, runs SQL batches, RPC calls (sp_executesql, sp_helpindex
' and procedures kept in the database) and transaction-manager begin/commit/rollback.
' Statements are split on ";" and run on SQLite after these T-SQL rewrites: TOP n -> LIMIT n, ISNULL -> ifnull,
' GETDATE() -> local time text (sent as datetime), dbo. dropped, N'..' -> '..', + between strings -> ||, BEGIN/COMMIT/ROLLBACK
' TRANSACTION on the session's own SQLite connection, and dbo.f(x, y) expanded inline.
' The procedure and function forms it runs (one statement per ";"; no BEGIN..END blocks inside):
'     CREATE PROCEDURE Name @a varchar(20), @b int = 0, @c decimal(18,2) OUTPUT
'     AS
'     BEGIN
'       DECLARE @v int;                                  (DECLARE @v type [= expr])
'       SET @v = (select count(*) from t where x = @a);  (SET @v = expr)
'       SELECT @c = sum(y) FROM t WHERE x = @a;          (SELECT @v = expr[, @w = expr] FROM ...: the first row)
'       IF @v = 0 RETURN 1;                              (IF <condition> <one statement>; ELSE <one statement>)
'       UPDATE t SET y = y + @b WHERE x = @a;            (any other statement runs on SQLite with @variables bound)
'       SELECT * FROM t WHERE x = @a;                    (a SELECT that assigns nothing is a result set)
'       RETURN 0;
'     END
'     CREATE FUNCTION dbo.Name(@a varchar(50), @b int) RETURNS varchar(200) AS BEGIN RETURN (<expr>) END
' Triggers are written in SQLite's own syntax and passed through. Procedures and functions live in table __routines.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        If args.Length = 4 AndAlso args(0) = "--load" Then Return Load(args(1), args(2), args(3))
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: SqlServerStandIn.exe <port> <datafolder> | --load <datafolder> <db> <file.sql>")
            Return 2
        End If
        Directory.CreateDirectory(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & args(0) & ", data in " & args(1))
        Do
            Dim c = listener.AcceptTcpClient()
            Dim th As New Thread(Sub() Serve(c, args(1))) With {.IsBackground = True}
            th.Start()
        Loop
    End Function

    Private Sub Serve(c As TcpClient, folder As String)
        Dim s As Session = Nothing, packetSize = 4096
        Try
            c.NoDelay = True
            Dim st = c.GetStream()
            Do
                Dim type = 0, status = 0
                Dim p = ReadMessage(st, type, status)
                If p Is Nothing Then Exit Do
                If s IsNot Nothing AndAlso (status And 8) <> 0 Then s.Reset()
                Dim o As New TdsOut
                Select Case type
                    Case 18
                        o.Raw(PreloginReply())
                    Case 16
                        Dim db = ParseLogin(p, packetSize)
                        Try
                            s = New Session(folder, db)
                            LoginReply(o, s.Db, packetSize)
                        Catch ex As Exception
                            o.Error(4060, "Cannot open database """ & db & """ requested by the login. " & ex.Message)
                            o.Done(&HFD, 2, 0, 0)
                        End Try
                    Case 1
                        Dim r As New TdsReader(p)
                        r.SkipAllHeaders()
                        s.Batch(Encoding.Unicode.GetString(p, r.Pos, p.Length - r.Pos))
                        o = s.Out : s.Out = New TdsOut
                    Case 3
                        s.Rpc(p)
                        o = s.Out : s.Out = New TdsOut
                    Case 14
                        s.TransMgr(p)
                        o = s.Out : s.Out = New TdsOut
                    Case 6
                        o.Done(&HFD, &H20, 0, 0)
                    Case Else
                        Exit Do
                End Select
                SendMessage(st, o.Ms.ToArray(), packetSize)
            Loop
        Catch ex As IOException
        Finally
            If s IsNot Nothing Then s.Close()
            c.Close()
        End Try
    End Sub

    ''' <summary>--load: each batch as if a client had sent it; errors go to stderr and make the exit code 1.</summary>
    Private Function Load(folder As String, db As String, script As String) As Integer
        Directory.CreateDirectory(folder)
        Dim s As New Session(folder, db), failed = 0, batch As New StringBuilder
        For Each line In File.ReadAllLines(script).Concat({"GO"})
            If Not line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then batch.AppendLine(line) : Continue For
            If batch.ToString().Trim() <> "" Then
                s.LastError = Nothing
                s.Batch(batch.ToString())
                s.Out = New TdsOut
                If s.LastError IsNot Nothing Then
                    failed += 1
                    Console.Error.WriteLine(script & ": " & s.LastError & vbLf & batch.ToString())
                End If
            End If
            batch.Clear()
        Next
        s.Close()
        Return If(failed > 0, 1, 0)
    End Function
End Module
