''' <summary>
''' Creates empty DataTables of string SQL columns and appends rows to them: single-column run
''' lists, and three-column rows pairing a check statement with its run and not-run statements.
''' </summary>
Public Module Tools
    Public Function createRunDatatable() As DataTable
        Dim dtResult As New DataTable

        dtResult.Columns.Add("runsql", GetType(System.String))
        Return dtResult
    End Function
    ''' <summary>
    '''  在runDataTable中添加一行
    ''' </summary>
    Public Sub addRunSqlIntoRunDatatable(ByRef dRunDatatable As DataTable, ByVal sRunSql As String)
        ' The value fills the first column, which is runsql in tables from createRunDatatable.
        dRunDatatable.Rows.Add(sRunSql)
    End Sub
    ''' <summary>
    ''' 建立检查是否存在对应字段的DataTable,返回空表。检查语句，或者已执行语句，或者未执行语句
    ''' </summary>
    Public Function createCheckAndRunDatatable() As DataTable
        Dim dtResult As New DataTable

        dtResult.Columns.Add("Sqlcheck", GetType(System.String))
        dtResult.Columns.Add("SqlHaveRun", GetType(System.String))
        dtResult.Columns.Add("SqlNoHaveRun", GetType(System.String))
        Return dtResult
    End Function
    ''' <summary>
    ''' 在DTCheckAndRun中添加一行
    ''' </summary>
    Public Sub addCheckAndRun(ByRef dCheckAndRun As DataTable, ByVal sCheck As String, ByVal sHaveRun As String, ByVal sNoHaveRun As String)
        Dim row As DataRow

        row = dCheckAndRun.NewRow()
        ' Column lookup by name falls back to a case-insensitive match, so these names reach the
        ' columns Sqlcheck, SqlHaveRun and SqlNoHaveRun.
        row("sqlcheck") = sCheck
        row("sqlhaverun") = sHaveRun
        row("sqlNoHaveRun") = sNoHaveRun
        dCheckAndRun.Rows.Add(row)
        ' Commits every pending row in the table, so the new row is marked Unchanged rather than
        ' Added.
        dCheckAndRun.AcceptChanges()
    End Sub
End Module
