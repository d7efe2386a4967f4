Imports Xunit

' J24 on sqLiteX: create a database, sync tables and indexes, run SQL and check-and-run batches, query.
Public Class SqliteTests
    Implements IDisposable
    ''' <summary>
    ''' Each test instance gets its own temp folder, and Dispose removes it with everything in it
    ''' after the test.
    ''' </summary>
    Private ReadOnly sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "SqliteTests_" & Guid.NewGuid.ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        If IO.Directory.Exists(sDir) Then IO.Directory.Delete(sDir, True)
    End Sub

    ''' <summary>
    ''' The folder is made before CreateDB, and Path and DbName are set first so that CreateDB
    ''' builds store.db inside it.
    ''' </summary>
    Private Function NewDb() As sqLiteX.sqLiteX
        IO.Directory.CreateDirectory(sDir)
        Dim oDb As New sqLiteX.sqLiteX
        oDb.Path = sDir
        oDb.DbName = "store.db"
        Assert.True(oDb.CreateDB())
        Return oDb
    End Function

    ''' <summary>
    ''' This table has one row per column (table, field, type) in the T_Structure shape that
    ''' SyncTable reads.
    ''' </summary>
    Private Shared Function Structure_() As DataTable
        Dim dt As New DataTable("T_Structure")
        dt.Columns.Add("table_name") : dt.Columns.Add("field_name") : dt.Columns.Add("field_type")
        dt.Rows.Add("goods", "spno", "varchar")
        dt.Rows.Add("goods", "mc", "nvarchar")
        dt.Rows.Add("goods", "lsj", "numeric")
        Return dt
    End Function

    ''' <summary>
    ''' Each row gives an index's flags as "Y"/"N". Fields is a comma list, so ix_goods_mc covers mc
    ''' and lsj.
    ''' </summary>
    Private Shared Function Indexes() As DataTable
        Dim dt As New DataTable("T_Indexs")
        For Each s As String In {"table_name", "index_name", "clustered", "unique", "primary", "fields"}
            dt.Columns.Add(s)
        Next
        dt.Rows.Add("goods", "ix_goods_spno", "N", "Y", "N", "spno")
        dt.Rows.Add("goods", "ix_goods_mc", "N", "N", "N", "mc,lsj")
        Return dt
    End Function

    <Fact>
    Public Sub CreateAndSyncTablesAndIndexes()
        Dim oDb As sqLiteX.sqLiteX = NewDb()
        Assert.True(oDb.CheckDbisExists())
        Dim dStru As DataTable = Structure_()
        oDb.SyncTable(dStru, "goods")
        oDb.SyncIndex(Indexes(), "goods")
        ' The table is looked up as "GOODS" although it was synced as "goods", so this name check
        ' is expected to ignore case.
        Assert.True(oDb.CheckTableExist("GOODS"))
        ' data and sales folders that do not exist yet are made
        Dim oXs As New sqLiteX.sqLiteX
        ' Neither the Data nor the Xs folder exists yet. CreateDB in Xs mode is expected to make
        ' both.
        oXs.MakeOtherPath(sDir & "/Data", "store.db", sDir & "/Xs", "xs.db")
        oXs.SetMode(IAccSqliteInterFace.E_SetMode.Xs)
        Assert.True(oXs.CreateDB())
        Assert.Equal("mc,lsj", oDb.getIndexFields("goods", "ix_goods_mc"))
        Assert.True(oDb.RunSqlIud("insert into goods(spno, mc) values ('001', 'Tea')"))
        ' The index was declared unique as "Y", but the index info reports it as "1".
        Assert.Equal("1", oDb.getIndexInfos("goods").Select("name='ix_goods_spno'")(0)("unique").ToString)

        ' A column the structure gains is added to the live table; the data stays.
        dStru.Rows.Add("goods", "dw", "varchar")
        ' After the resync the table has four fields: spno, mc, lsj and the added dw. The row
        ' inserted earlier is still readable.
        oDb.SyncTable(dStru, "goods")
        Assert.Equal(4, oDb.getFields("goods").Rows.Count)
        Assert.Equal("Tea", oDb.RunOneOne("select mc from goods where spno='001'"))

        ' An index row with no fields drops its index, on this sync and the next; the rows after it are synced.
        Dim dIndex As DataTable = Indexes()
        dIndex.Rows(0)("fields") = ""
        dIndex.Rows.Add("goods", "ix_goods_dw", "N", "N", "N", "dw")
        oDb.SyncIndex(dIndex, "goods")
        ' A second sync, run after ix_goods_spno is already gone, must not fail, and must still
        ' create ix_goods_dw from the row after it.
        oDb.SyncIndex(dIndex, "goods")
        Assert.Equal(0, oDb.getIndexInfos("goods").Select("name='ix_goods_spno'").Length)
        Assert.Equal("dw", oDb.getIndexFields("goods", "ix_goods_dw"))

        ' "F*" form: the structure comes from a data table's own columns.
        Dim dData As New DataTable("price")
        dData.Columns.Add("spno", GetType(String)) : dData.Columns.Add("price", GetType(Decimal))
        ' The "F*" prefix takes the columns from dData itself. getTables then lists both tables as
        ' "goods,price".
        oDb.SyncTable(dData, "F*price")
        Assert.Equal("goods,price", oDb.getTables())
    End Sub

    <Fact>
    Public Sub CheckAndRunMoreUpserts()
        Dim oDb As sqLiteX.sqLiteX = NewDb()
        oDb.SyncTable(Structure_(), "goods")
        oDb.RunSqlIud("insert into goods(spno, mc, lsj) values ('001', 'Tea', 1)")
        Dim dRun As DataTable = oDb.CreateCheckAndRunTable()
        ' '001' exists, so its update sets lsj to 2. '002' is missing, so its insert adds lsj 3.
        ' That leaves 2 rows with a sum of 5.
        oDb.addCheckAndRunTable(dRun, "select 1 from goods where spno='001'", "insert into goods(spno, mc, lsj) values ('001', 'Tea', 2)", "update goods set lsj=2 where spno='001'")
        oDb.addCheckAndRunTable(dRun, "select 1 from goods where spno='002'", "insert into goods(spno, mc, lsj) values ('002', 'Coffee', 3)", "update goods set lsj=3 where spno='002'")
        Assert.True(oDb.CheckAndRunMore(dRun))
        Assert.Equal("2", oDb.RunOneOne("select count(*) from goods"))
        Assert.Equal("5", oDb.RunOneOne("select sum(lsj) from goods", "N"))
    End Sub

    <Fact>
    Public Sub RunOneOneModes()
        Dim oDb As sqLiteX.sqLiteX = NewDb()
        oDb.SyncTable(Structure_(), "goods")
        oDb.RunSqlIud("insert into goods(spno, mc, lsj) values ('001', 'Tea', 12.5)")
        Assert.Equal("Tea", oDb.RunOneOne("select mc from goods where spno='001'", "V"))
        Assert.Equal("", oDb.RunOneOne("select mc from goods where spno='999'", "V"))
        ' In "N" mode both a missing row and the NULL that max() returns over no rows come back as
        ' "0", while 12.5 keeps its decimals.
        Assert.Equal("0", oDb.RunOneOne("select lsj from goods where spno='999'", "N"))
        Assert.Equal("0", oDb.RunOneOne("select max(lsj) from goods where spno='999'", "N"))
        Assert.Equal("12.5", oDb.RunOneOne("select lsj from goods where spno='001'", "N"))
    End Sub

    <Fact>
    Public Sub GetDataSetOverTwoStatements()
        Dim oDb As sqLiteX.sqLiteX = NewDb()
        oDb.SyncTable(Structure_(), "goods")
        ' Each row of this table holds one SQL statement, and RunSqlMore runs the rows as a batch.
        Dim dRun As DataTable = oDb.CreateRunSqlTable()
        dRun.Rows.Add("insert into goods(spno, mc, lsj) values ('001', 'Tea', 1)")
        dRun.Rows.Add("insert into goods(spno, mc, lsj) values ('002', 'Coffee', 2)")
        Assert.True(oDb.RunSqlMore(dRun))

        Dim dSet As DataSet = oDb.GetDataSet("select * from goods order by spno; select count(*) as n from goods", New String() {"Goods", "Cnt"})
        Assert.Equal(2, dSet.Tables.Count)
        Assert.Equal("Coffee", dSet.Tables("Goods").Rows(1)("mc"))
        ' SQLite returns count(*) as a 64-bit integer, hence 2L. A Nothing name array still yields
        ' one table per statement.
        Assert.Equal(2L, dSet.Tables("Cnt").Rows(0)("n"))
        Assert.Equal(2, oDb.GetDataSet("select 1; select 2", CType(Nothing, String())).Tables.Count)
        Assert.Equal("Goods", oDb.GetDataTable("select * from goods", "Goods").TableName)
    End Sub
End Class
