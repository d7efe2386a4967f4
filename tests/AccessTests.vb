Imports Xunit

' J24 on the Access backend (006 AccessShared over the Access engine stand-in), through DbFactory as 008
' AccWcfData creates it, and 002's structure/index export on AccessShared itself.
Public Class AccessTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder under the temp path, named with a fresh 32-digit GUID, because
    ''' xUnit builds a new instance of the class for every Fact; a run therefore never finds
    ''' databases or logs left by another test or another run.
    ''' </summary>
    Private ReadOnly sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "AccessTests_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Receives every string the factory passes to the show delegate that NewAcc sets.
    ''' </summary>
    Private ReadOnly lShow As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after each Fact and removes the folder with everything in it; the Exists check
        ' covers a test in which nothing created the folder.
        If IO.Directory.Exists(sDir) Then IO.Directory.Delete(sDir, True)
    End Sub

    ' As 008 AccWcfData.New does for Dbtype=ACCESS.
    Private Function NewAcc(ByVal sDbName As String) As DbFactory.DbFactory
        ' Log file, show delegate, mode, folder and database name are all set before the first
        ' call that works on the database; two factories with different DbName values in the same
        ' sDir, as in the round-trip test, work on separate databases.
        Dim Acc As New DbFactory.DbFactory(DbFactory.DbFactory.DbType.Access)
        Acc._LogFile = IO.Path.Combine(sDir, "acc.log")
        Acc.setVposShowXx = New IAccSqliteInterFace.d_ShowPosXx(AddressOf lShow.Add)
        Acc._mode = IAccSqliteInterFace.E_SetMode.DATA
        Acc.Path = sDir
        Acc.DbName = sDbName
        Return Acc
    End Function

    ' T_Structure / T_Indexs rows as head office sends them (008 SyncStruc_index).
    Private Shared Function Stru(ParamArray rows()() As String) As DataTable
        ' The empty table comes from AccessShared's own CreateStruTableLikeSql, so hand-written
        ' rows have the same layout as the export in StructureExportLikeSqlRoundTrip; each row is
        ' table, column, type.
        Dim dTab As DataTable = (New AccessShared.AccessShared).CreateStruTableLikeSql()
        For Each r In rows
            ' A String() is taken as the Object() param array of Rows.Add, one value per column in
            ' order; a row with more values than columns throws.
            dTab.Rows.Add(r)
        Next
        Return dTab
    End Function

    Private Shared Function Indexs(ParamArray rows()() As String) As DataTable
        ' Index rows are table, index name, three Y/N flags and a comma-separated column list,
        ' e.g. {"spxx", "spxx_pk", "N", "Y", "Y", "spno"}.
        Dim dTab As DataTable = (New AccessShared.AccessShared).CreateIndexTableLikeSql()
        For Each r In rows
            dTab.Rows.Add(r)
        Next
        Return dTab
    End Function

    ''' <summary>
    ''' Shared base structure; tests build a later version with Concat, which returns a new array,
    ''' so SpxxStru itself stays the same for every test.
    ''' </summary>
    Private Shared ReadOnly SpxxStru As String()() = {
        New String() {"spxx", "spno", "VARCHAR"}, New String() {"spxx", "spname", "NVARCHAR"}, New String() {"spxx", "price", "NUMERIC"}}

    <Fact>
    Public Sub CreateDbSyncTableAndIndex()
        Dim Acc = NewAcc("AccData.Mdb")
        ' False at first, because the folder is new for this test.
        Assert.False(Acc.CheckDbisExists())
        Assert.True(Acc.CreateDB())
        Assert.True(Acc.CheckDbisExists())
        Assert.False(Acc.CheckTableExist("spxx"))

        Acc.SyncTable(Stru(SpxxStru), "spxx")
        Acc.SyncIndex(Indexs(New String() {"spxx", "spxx_pk", "N", "Y", "Y", "spno"}), "spxx")
        ' The table was synced as "spxx" and is found as "SPXX", so the name lookup ignores case.
        Assert.True(Acc.CheckTableExist("SPXX"))
        Acc.RunSqlIud("insert into spxx (spno, spname, price) values ('A1', 'Apple', 2.5)")
        ' The primary key refuses a second A1; text compares without case, as in Jet.
        Assert.Throws(Of ApplicationException)(Function() Acc.RunSqlIud("insert into spxx (spno) values ('a1')"))

        ' A later structure adds a column and an index: the table keeps its rows.
        Acc.SyncTable(Stru(SpxxStru.Concat({New String() {"spxx", "qty", "NUMERIC"}}).ToArray()), "spxx")
        ' spxx_name covers qty, which exists only after the SyncTable call just above, so the
        ' table is synced before its indexes.
        Acc.SyncIndex(Indexs(New String() {"spxx", "spxx_pk", "N", "Y", "Y", "spno"},
                             New String() {"spxx", "spxx_name", "N", "N", "N", "spname,qty"}), "spxx")
        Acc.RunSqlIud("update spxx set qty = 3.25 where spno = 'A1'")
        ' The filter 'APPLE' matches the stored 'Apple' only because text compares without case;
        ' the decimal 3.25 comes back as the string "3.25".
        Assert.Equal("3.25", Acc.RunOneOne("select qty from spxx where spname = 'APPLE'", "N"))
        ' xsrq is created only after this, so the one table name is returned as the whole string.
        Assert.Equal("spxx", Acc.getTables())
        ' A date column has neither a length nor a precision: the table still syncs.
        Acc.RunSqlIud("create table xsrq (ny varchar(10), rq datetime)")
        Acc.SyncTable(Stru({"xsrq", "ny", "VARCHAR"}, {"xsrq", "rq", "DATETIME"}), "xsrq")
        Assert.True(Acc.CheckTableExist("xsrq"))
        Acc.Close()
        Acc.CloseAdox()
    End Sub

    <Fact>
    Public Sub RunSqlMoreCheckAndRunMoreGetDataSet()
        Dim Acc = NewAcc("AccData.Mdb")
        Acc.CreateDB()
        Acc.SyncTable(Stru(SpxxStru), "spxx")

        ' Each row of this table carries one statement; RunSqlMore runs both inserts, leaving A1
        ' and B2.
        Dim dRun As DataTable = Acc.CreateRunSqlTable()
        For Each s In {"insert into spxx (spno, spname, price) values ('A1', 'Apple', 2.5)",
                       "insert into spxx (spno, spname, price) values ('B2', 'Bread', 4)"}
            dRun.Rows.Add(s)
        Next
        Assert.True(Acc.RunSqlMore(dRun))

        ' 008 MakeCheckAndRun: Jet's "select top 1" check, the update when found, the insert when not.
        Dim dCheck As DataTable = Acc.CreateCheckAndRunTable()
        ' B2 exists, so its check finds a row and the update runs (Brown bread, 5); C3 does not,
        ' so the insert runs. The table then holds A1, B2 and C3.
        For Each r In {New String() {"B2", "Brown bread", "5"}, New String() {"C3", "Cheese", "7.5"}}
            Acc.addCheckAndRunTable(dCheck, "select top 1 'Y' from spxx Where spno='" & r(0) & "'",
                                    "Insert into spxx([spno],[spname],[price]) Values ('" & r(0) & "','" & r(1) & "'," & r(2) & ")",
                                    "update spxx Set [spno]='" & r(0) & "',[spname]='" & r(1) & "',[price]=" & r(2) & " Where spno='" & r(0) & "'")
        Next
        Assert.True(Acc.CheckAndRunMore(dCheck))

        ' 008 StartSendXs: one "select Top n" per table, each into the table of that name.
        Dim dSet As DataSet = Acc.getDataSet("select Top 2 * from spxx order by spno desc;select * from spxx where spno='B2'", {"first", "b2"})
        ' Sorting A1, B2, C3 by spno descending and taking the top 2 gives C3, then B2.
        Assert.Equal({"C3", "B2"}, dSet.Tables("first").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("spno"))).ToArray())
        Assert.Equal("Brown bread", dSet.Tables("b2").Rows(0)("spname"))
        Assert.Equal(5D, CDec(dSet.Tables("b2").Rows(0)("price")))
        ' Three rows: A1 and B2 from RunSqlMore and C3 from the insert; the update changed B2 in
        ' place instead of adding a row.
        Assert.Equal("3", Acc.RunOneOne("select count(*) from spxx", "N"))
    End Sub

    ' 002 GetTableStru_Index_FromAccess exports the structure and indexes in the SQL-Server-like form, which
    ' 008 applies to another database with SyncTable/SyncIndex; applied, it exports the same again.
    <Fact>
    Public Sub StructureExportLikeSqlRoundTrip()
        Dim Acc = NewAcc("AccData.Mdb")
        Acc.CreateDB()
        Acc.SyncTable(Stru(SpxxStru), "spxx")
        Acc.SyncIndex(Indexs(New String() {"spxx", "spxx_pk", "N", "Y", "Y", "spno"},
                             New String() {"spxx", "spxx_name", "N", "N", "N", "spname,price"}), "spxx")

        ' A fresh AccessShared is pointed at the named file, so the export reads what the factory
        ' wrote rather than anything the factory holds; the names of the two tables it fills are
        ' used at 193 and 194.
        Dim Export = Function(sDbName As String) As DataSet
                         Dim dSet As New DataSet
                         Dim sAcc As New AccessShared.AccessShared
                         sAcc.Path = sDir
                         sAcc.DbName = sDbName
                         Dim dIndex As DataTable = sAcc.CreateIndexTableLikeSql
                         Dim dStru As DataTable = sAcc.CreateStruTableLikeSql
                         For Each s As String In "spxx".Split(",")
                             sAcc.MakeIndexLikeSql(s, dIndex)
                             sAcc.MakeStruTableLikeSql(s, dStru)
                         Next
                         dSet.Tables.Add(dIndex)
                         dSet.Tables.Add(dStru)
                         Return dSet
                     End Function
        Dim dOut As DataSet = Export("AccData.Mdb")
        ' Each row is joined with "|" and the rows are sorted, so the comparison ignores row
        ' order.
        Dim Rows = Function(dTab As DataTable) dTab.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).OrderBy(Function(s) s).ToArray()
        ' spno was synced as VARCHAR but is exported as NVARCHAR, while spname and price keep
        ' their types.
        Assert.Equal({"spxx|price|NUMERIC", "spxx|spname|NVARCHAR", "spxx|spno|NVARCHAR"}, Rows(dOut.Tables("T_Structure")))
        Assert.Equal({"spxx|spxx_name|N|N|N|spname,price", "spxx|spxx_pk|N|Y|Y|spno"}, Rows(dOut.Tables("T_Indexs")))

        ' A second database in the same folder receives the exported rows, NVARCHAR included.
        Dim Other = NewAcc("Other.Mdb")
        Other.CreateDB()
        Other.SyncTable(dOut.Tables("T_Structure"), "spxx")
        Other.SyncIndex(dOut.Tables("T_Indexs"), "spxx")
        Dim dAgain As DataSet = Export("Other.Mdb")
        ' Export, sync and export again give the same rows, so an exported structure can be
        ' reapplied without drift.
        Assert.Equal(Rows(dOut.Tables("T_Structure")), Rows(dAgain.Tables("T_Structure")))
        Assert.Equal(Rows(dOut.Tables("T_Indexs")), Rows(dAgain.Tables("T_Indexs")))
    End Sub
End Class
