Imports Xunit
Imports ZipDbClass

Public Class ZipDbClassTests
    ' J25: a DataSet and a DataTable go through the zip format and come back whole.
    <Fact>
    Public Sub DataSetAndTableRoundTrip()
        Dim oSet As New DataSet("AccData")
        Dim oTab As DataTable = oSet.Tables.Add("sc0")
        oTab.Columns.Add("spno", GetType(String))
        oTab.Columns.Add("sj", GetType(Decimal))
        oTab.Rows.Add("0001", 12.5D)
        oTab.Rows.Add("0002", 3D)

        ' The set goes through ZipDataSet and straight back through UnZipDataSet, so the table
        ' name, row count and cell value must all survive the zip format.
        Dim oBack As DataSet = DSClass.UnZipDataSet(DSClass.ZipDataSet(oSet))
        Assert.Equal("sc0", oBack.Tables(0).TableName)
        Assert.Equal(2, oBack.Tables("sc0").Rows.Count)
        ' The cell is compared as an Object, so the check holds only if the column comes back
        ' typed as Decimal.
        Assert.Equal(12.5D, oBack.Tables("sc0").Rows(0)("sj"))

        ' The same table, still inside oSet, is zipped on its own; reading Rows(1) checks that row
        ' order is kept.
        Dim oTabBack As DataTable = DSClass.UnZipDataTable(DSClass.ZipDataTable(oTab))
        Assert.Equal("0002", oTabBack.Rows(1)("spno"))
    End Sub
End Class
