''' <summary>DataTable helpers of the SQL Server backend.</summary>
Friend Module dbTools
    ''' <summary>True when dTab has a column named sColName (the name matches without regard to case).</summary>
    Public Function checkColNameHave(ByVal sColName As String, ByVal dTab As DataTable) As Boolean
        Return dTab.Columns.Contains(sColName)
    End Function
End Module
