Imports Xunit

Public Class TableInfoTests
    ' J27: a sales row as 002 SaveXsToDb builds it: the check SQL must find the row the insert SQL writes.
    <Fact>
    Public Sub SalesRowInsertAndCheck()
        Dim oXs As New TableInfo.XsInfo
        oXs.ny.value = "A7"
        oXs.onlyid.value = "X1"
        oXs.spno.value = "0001"
        oXs.sl.value = 2
        Dim sCheck As String = oXs.CheckString()
        Dim sInsert As String = oXs.InsertString("onlyid", "")

        Assert.EndsWith("Xs  Where ny='A7' and onlyid='X1'", sCheck)
        Assert.StartsWith("Insert into Xs (", sInsert)
        Dim sCols As String = sInsert.Substring(sInsert.IndexOf("(") + 1, sInsert.IndexOf(")") - sInsert.IndexOf("(") - 1)
        Dim sVals As String = sInsert.Substring(sInsert.LastIndexOf("(") + 1).TrimEnd(")"c)
        Dim aCols = sCols.Split(","c), aVals = sVals.Split(","c)
        Assert.Equal(aCols.Length, aVals.Length)
        Assert.Equal("'X1'", aVals(Array.IndexOf(aCols, "onlyid")))
        Assert.Equal("'A7'", aVals(Array.IndexOf(aCols, "ny")))
        Assert.Equal("2", aVals(Array.IndexOf(aCols, "sl")))
    End Sub

    ' A key list without onlyid rebuilds onlyid from the keys.
    <Fact>
    Public Sub OnlyidIsBuiltFromOtherKeys()
        Dim oCst As New TableInfo.Cst0Info
        oCst.no1.value = "0002"
        oCst.id.value = "7"
        oCst.spz.value = "S"
        oCst.SetOnlyId()
        Assert.Equal("00027S", oCst.onlyid.value)
    End Sub
End Class
