Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Loads 002's Database\Schema.sql into a database of its own in the SQL Server stand-in that
''' build.sh runs on 127.0.0.1,14330, batch by batch as the stand-in's --load sends them.
''' </summary>
Public Class SchemaFixture
    Public ReadOnly ConnectionString As String = "server=127.0.0.1,14330;database=schematests_" & Guid.NewGuid.ToString("N").Substring(0, 8) & ";uid=sa;pwd=sa"
    Public ReadOnly RepoDir As String

    Public Sub New()
        RepoDir = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.File.Exists(IO.Path.Combine(RepoDir, "Program.sln"))
            RepoDir = IO.Path.GetDirectoryName(RepoDir.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Using con As New SqlConnection(ConnectionString)
            con.Open()
            For Each sBatch As String In Regex.Split(IO.File.ReadAllText(SchemaFile), "^GO\s*$", RegexOptions.Multiline)
                If sBatch.Trim <> "" Then
                    Using cmd As New SqlCommand(sBatch, con)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Next
        End Using
    End Sub

    Public ReadOnly Property SchemaFile As String
        Get
            Return IO.Path.Combine(RepoDir, "002_WcfCodsV2", "src", "Database", "Schema.sql")
        End Get
    End Property

    Public Function One(con As SqlConnection, sSql As String) As Object
        Using cmd As New SqlCommand(sSql, con)
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class

''' <summary>The service's database: its schema, procedures, function and triggers as the jobs use them.</summary>
Public Class SchemaTests
    Implements IClassFixture(Of SchemaFixture)
    Private ReadOnly Fx As SchemaFixture

    Public Sub New(fx As SchemaFixture)
        Me.Fx = fx
    End Sub

    ' README's way to make a database: the stand-in's --load runs the whole script and exits 0.
    <Fact>
    Public Sub LoadCommandMakesTheDatabase()
        Dim sExe As String = IO.Path.Combine(Fx.RepoDir, "stubs", "SqlServerStandIn", "bin", "Debug", "SqlServerStandIn.exe")
        Dim sData As String = IO.Path.Combine(IO.Path.GetTempPath(), "schemaload_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sData)
        Try
            Dim oInfo As New ProcessStartInfo("mono", """" & sExe & """ --load """ & sData & """ headoffice """ & Fx.SchemaFile & """") With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
            Using p As Process = Process.Start(oInfo)
                Dim sErr As String = p.StandardError.ReadToEnd & p.StandardOutput.ReadToEnd
                Assert.True(p.WaitForExit(120000))
                Assert.True(p.ExitCode = 0, sErr)
            End Using
            Assert.True(IO.File.Exists(IO.Path.Combine(sData, "headoffice.db")))
        Finally
            IO.Directory.Delete(sData, True)
        End Try
    End Sub

    ' GetSeekZVip VOU_PAY: WcfCods.vouchers_Pay calls the procedure through Tools.RunProc and answers
    ' with its output @sReturn; a voucher pays once. The service finds its database through Mydb, so
    ' it runs in an AppDomain whose base folder holds a Setup.Ini naming this database.
    <Fact>
    Public Sub VouchersPayAnswersWithTheProcedureOutput()
        Using con As New SqlConnection(Fx.ConnectionString)
            con.Open()
            Fx.One(con, "insert into ad_vouchers (voucher_id, je, ny1, ny2, state) values ('Q100', 50, '2000-01-01', '2099-12-31', 'N')")
        End Using
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "SchemaTests_" & Guid.NewGuid.ToString("N")) & "/"
        IO.Directory.CreateDirectory(sDir)
        IO.File.WriteAllText(sDir & "Setup.Ini", "[Mydb]" & vbLf & "ConnectionString=" & Fx.ConnectionString & vbLf)
        Dim oDomain As AppDomain = AppDomain.CreateDomain("J16", Nothing, New AppDomainSetup With {.ApplicationBase = sDir})
        Try
            Dim oRun As VoucherRun = CType(oDomain.CreateInstanceFromAndUnwrap(GetType(VoucherRun).Assembly.Location, GetType(VoucherRun).FullName), VoucherRun)
            Dim sInfo As String = "VOU_PAY,0001,01,0007,Q100,2024-05-01,2024-05-01,10:00:00,,50,L1,O1"
            Assert.Equal("OK", oRun.Pay(sInfo))
            Assert.StartsWith("ERR:", oRun.Pay(sInfo))
        Finally
            AppDomain.Unload(oDomain)
            IO.Directory.Delete(sDir, True)
        End Try
        Using con As New SqlConnection(Fx.ConnectionString)
            con.Open()
            Assert.Equal("Y", Fx.One(con, "select state from ad_vouchers where voucher_id='Q100'"))
            Assert.Equal("L1", Fx.One(con, "select lsh from ad_vouchers where voucher_id='Q100'"))
        End Using
    End Sub

    ' VipFill: the bccard row it inserts (with parameters, as it does) moves the card's stored value,
    ' which it reads back in the same transaction; the row takes the server's date and time.
    <Fact>
    Public Sub RechargeRowMovesTheCard()
        Using con As New SqlConnection(Fx.ConnectionString)
            con.Open()
            Using cmd As New SqlCommand("insert into card (id, mc, syje, bzje, sycs, bzcs, jfds) values ('V200', 'Test', 10, 10, 1, 1, 0)", con)
                cmd.ExecuteNonQuery()
            End Using
            Using tr As SqlTransaction = con.BeginTransaction
                Using cmd As New SqlCommand("INSERT INTO dbo.bccard(No1,ny,sx,id,mid,mc,xz,syje,bcje,bchje,ctime,blr,czy,cs,ifdel,ifdelyy,onlyid,chgdate,chgtime,chgmode) values (@no1,@ny,99,@id,@mid,@mc,@xz,@syje,@bcje,@bchje,@ctime,@blr,@czy,99,'N',@ifdelyy,@onlyid,@chgdate,@chgtime,'E')", con, tr)
                    For Each p As String() In {({"@no1", "0001"}), ({"@ny", "2024-05-01"}), ({"@id", "V200"}), ({"@mid", "0001"}), ({"@mc", "Test"}), ({"@xz", "JE"}), ({"@ctime", "10:00:00"}), ({"@blr", "01"}), ({"@czy", "0007"}), ({"@ifdelyy", "x"}), ({"@onlyid", "G1"}), ({"@chgdate", "2024-05-01"}), ({"@chgtime", "10:00:00"})}
                        cmd.Parameters.AddWithValue(p(0), p(1))
                    Next
                    cmd.Parameters.AddWithValue("@syje", 10D)
                    cmd.Parameters.AddWithValue("@bcje", 25.5D)
                    cmd.Parameters.AddWithValue("@bchje", 35.5D)
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd As New SqlCommand("select top 1 syje from card  where id='V200'", con, tr)
                    Assert.Equal(35.5D, CDec(cmd.ExecuteScalar()))
                End Using
                tr.Commit()
            End Using
            Assert.Equal(35.5D, CDec(Fx.One(con, "select bzje from card where id='V200'")))
            Assert.Equal(Format(Date.Now, "yyyy-MM-dd"), Fx.One(con, "select serverdate from bccard where onlyid='G1'"))
        End Using
    End Sub

    ' VipJfDh lists the points catalogue whose other2 time span (read with dbo.getstring) holds now;
    ' VipSubJfDh's vipjfdh rows take the points off the card and add a money item to its stored value.
    <Fact>
    Public Sub PointsExchangeCatalogueAndRows()
        Using con As New SqlConnection(Fx.ConnectionString)
            con.Open()
            For Each sSql As String In {"insert into card (id, mc, syje, jfds, tjf) values ('V300', 'Test', 5, 1000, 0)",
                                        "insert into zsp0 (no1, spno, longmc, lsj, dssl) values ('ALL_', 'P1', 'Cup', 3, 0)",
                                        "insert into spgroupmx (parentid, parentbz, spno, other2, otherje2, onlyid) values ('G', '@VIPJFDH', 'P1', '2000-01-01 00:00:00;2099-12-31 23:59:59', 0, 'a')",
                                        "insert into spgroupmx (parentid, parentbz, spno, other2, otherje2, onlyid) values ('G', '@VIPJFDH', 'P2', '2000-01-01 00:00:00;2001-12-31 23:59:59', 0, 'b')",
                                        "insert into spgroupmx (parentid, parentbz, spno, other2, otherje2, onlyid) values ('G', '@VIPJFDH', 'P3', '', 0, 'c')"}
                Fx.One(con, sSql)
            Next
            ' The where clause as VipJfDh builds it (002 WcfCods.2.svc.vb).
            Dim sWhere As String = String.Format(" and  ((isnull(other2,'')='') or (('{0}'>=dbo.getstring(other2,1,';','') and '{0}'<=dbo.getstring(other2,2,';',''))))", Format(Date.Now, "yyyy-MM-dd HH:mm:ss"))
            Dim dTab As New DataTable
            Using da As New SqlDataAdapter("SELECT b.parentid,b.spno,b.jg,s.longmc,s.lsj FROM  dbo.spgroupmx AS B left JOIN  dbo.zsp0 AS s ON (B.spno=s.spno) WHERE  b.parentbz='@VIPJFDH' " & sWhere & " order by b.spno", con)
                da.Fill(dTab)
            End Using
            Assert.Equal(New String() {"P1", "P3"}, dTab.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("spno"))).ToArray)

            Fx.One(con, "insert into vipjfdh(ny,meonlyid,mid,no1,ctype,skj,sky,spno,longmc,lsj,dssl,vipid,needjf,alluse,usesl,usejf,onlyid) values ('2024-05-01','M1','0001','0001','JF','01','07','P1','Cup',3,0,'V300',100,0,1,100,'O1')")
            Fx.One(con, "insert into vipjfdh(ny,meonlyid,mid,no1,ctype,skj,sky,spno,longmc,lsj,dssl,vipid,needjf,alluse,usesl,usejf,onlyid) values ('2024-05-01','M2','0001','0001','JE','01','07','________','',0,0,'V300',200,0,20,200,'O1')")
            Assert.Equal(700D, CDec(Fx.One(con, "select jfds from card where id='V300'")))
            Assert.Equal(300D, CDec(Fx.One(con, "select tjf from card where id='V300'")))
            Assert.Equal(25D, CDec(Fx.One(con, "select syje from card where id='V300'")))
            Assert.Equal(1, CInt(Fx.One(con, "select count(*) from bccard where onlyid='M2' and xz='JE' and bcje=20")))
        End Using
    End Sub
End Class

Public Class VoucherRun
    Inherits MarshalByRefObject

    Public Function Pay(ByVal sInfo As String) As String
        Return Text.Encoding.Default.GetString(New WcfCodsV2.MyWcf.WcfCods().vouchers_Pay(sInfo))
    End Function
End Class
