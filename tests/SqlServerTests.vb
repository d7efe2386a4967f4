Imports System.Data.SqlClient
Imports Xunit

' J24 on SQL Server (011 DbHelper) against the SQL Server stand-in that build.sh starts on 127.0.0.1:14330.
Public Class SqlServerTests
    ''' <summary>
    ''' xUnit builds a new class instance for every Fact, so each test gets its own database name:
    ''' "sqlservertests_" plus the first 8 hex digits of a fresh GUID.
    ''' </summary>
    Private ReadOnly sDb As String = "sqlservertests_" & Guid.NewGuid.ToString("N").Substring(0, 8)

    ''' <summary>
    ''' Each test starts from the same two goods rows: '001' at 3.5 with a Chinese nvarchar name,
    ''' and '002' at 2. The counts and orderings asserted below depend on exactly these rows.
    ''' </summary>
    Private Function Helper() As DbHelperSqlServer.DbHelper
        Dim h As New DbHelperSqlServer.DbHelper
        h.MakeOtherPath("127.0.0.1,14330", sDb, "sa", "sa")
        h.RunSqlIud("create table goods(spno varchar(20), mc nvarchar(40), lsj decimal(18,2))")
        h.RunSqlIud("insert into goods(spno, mc, lsj) values('001', N'苹果', 3.5)")
        h.RunSqlIud("insert into goods(spno, mc, lsj) values('002', 'pear', 2)")
        Return h
    End Function

    <Fact>
    Public Sub RunsStatementsAndReadsValuesAndTables()
        Dim h = Helper()
        Assert.Equal("2", h.RunOneOne("select count(*) from goods"))
        ' In "V" mode a query that finds no row is expected to give "" rather than Nothing or an
        ' error.
        Assert.Equal("", h.RunOneOne("select mc from goods where spno='009'", "V"))
        Assert.Equal("苹果/001", h.RunOneOne("select isnull(mc,'') + '/' + spno from dbo.goods where spno='001'"))
        Dim dt = h.GetDataTable("select top 1 spno, lsj from goods order by lsj desc", "goods")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(3.5D, CDec(dt.Rows(0)("lsj")))
        ' Result sets are named in order. The second query matches only '001', because 3.5 is the
        ' only price above 2.
        Dim ds = h.GetDataSet("select * from goods; select spno from goods where lsj > 2", {"all", "dear"})
        Assert.Equal(2, ds.Tables("all").Rows.Count)
        Assert.Equal("001", ds.Tables("dear").Rows(0)("spno"))
        ' a report's parameter value with a quote
        h.RunSqlIud("create table webuser(userid varchar(20))")
        h.RunSqlIud("insert into webuser(userid) values('u1')")
        Dim sReport As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(sReport, "update goods set mc='<@MC>' where spno='002'")
        ' The value for <@MC> carries a single quote. The assert below expects it to be stored
        ' intact rather than to break the update's string literal.
        h.RunSqlFileReport(sReport, "<@MC>=O'Neil", "u1")
        IO.File.Delete(sReport)
        Assert.Equal("O'Neil", h.RunOneOne("select mc from goods where spno='002'"))
    End Sub

    <Fact>
    Public Sub CheckAndRunMoreUpdatesFoundRowsAndInsertsTheOthers()
        Dim h = Helper()
        Dim t = h.CreateCheckAndRunTable()
        ' Row '001' exists, so its update (lsj=4) is expected to run instead of the insert. Row
        ' '003' does not exist, so its insert runs. That gives 2+1=3 rows, and "N" mode shows the
        ' decimal(18,2) value as "4.00".
        h.addCheckAndRunTable(t, "select 1 from goods where spno='001'", "insert into goods(spno, lsj) values('001', 9)", "update goods set lsj=4 where spno='001'")
        h.addCheckAndRunTable(t, "select 1 from goods where spno='003'", "insert into goods(spno, lsj) values('003', 1)", "update goods set lsj=5 where spno='003'")
        Assert.True(h.CheckAndRunMore(t))
        Assert.Equal("4.00", h.RunOneOne("select lsj from goods where spno='001'", "N"))
        Assert.Equal("3", h.RunOneOne("select count(*) from goods"))
    End Sub

    <Fact>
    Public Sub FailedStatementRollsBackTheTransactionAndSurfacesAsSqlException()
        Dim h = Helper()
        ' The delete succeeds and then the insert into a missing table fails. The error must
        ' arrive wrapped in an ApplicationException, and the count of 2 afterwards shows the
        ' delete was rolled back with it.
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() h.RunSqlList(New List(Of String) From {"delete from goods", "insert into nosuch values(1)"}))
        Assert.IsType(Of SqlException)(ex.GetBaseException())
        Assert.Equal("2", h.RunOneOne("select count(*) from goods"))
    End Sub
End Class
