Imports System.IO
Imports TALVIREN
Imports Xunit

' The scale stand-ins log where SMSCALE_LOG / PBUSDRV_LOG say, process-wide: these tests run alone.
<CollectionDefinition("Scales", DisableParallelization:=True)>
Public Class ScalesCollection
End Class

''' <summary>J28: 005's other scale drivers, each got through TMC_Tools.getAclasByType as a caller gets it.</summary>
<Collection("Scales")>
Public Class TalvirenTests
    Implements IDisposable
    Private ReadOnly sDir As String = Path.Combine(Path.GetTempPath(), "talviren_" & Guid.NewGuid.ToString("N").Substring(0, 8))

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(sDir) Then Directory.Delete(sDir, True)
    End Sub

    Private Shared Function Items() As DataTable
        Items = New DataTable("sc0")
        For Each sCol As String In {"spno", "mc", "lsj", "dw"}
            Items.Columns.Add(sCol)
        Next
        Items.Rows.Add("123456", "Apple", "12.5", "kg")
        Items.Rows.Add("4567890", "Pear", "3", "box.个")
    End Function

    ' LSX: the PLU file of two items goes to the scale through PBusDrv; a file that does not exist fails.
    <Fact>
    Public Sub LsxSendsPluFile()
        Environment.SetEnvironmentVariable("PBUSDRV_LOG", sDir & "/PBusDrv.log")
        Dim oLsx As ITmc_Interface = TMC_Tools.getAclasByType(TMC_Tools.TMC_Type.顶尖条码秤_LSX, 0)
        Dim lShow As New List(Of String)
        Dim dShow As New TMC_Tools.dd_SendShow(Sub(sBz, sShow) lShow.Add(sShow))
        oLsx.spno_len = 6
        Assert.Equal("True", oLsx.MakeTmcTextFile(Items(), sDir & "/Tmc/Plu.txt", "Code:spno,pluName:mc,unitPrice:lsj,WeightUnit:dw", dShow))
        oLsx.sendToTmcOneFile(sDir & "/Tmc/Plu.txt", "127.0.0.1", "1", dShow, False)
        oLsx.sendToTmcOneFile(sDir & "/Tmc/None.txt", "127.0.0.1", "2", dShow, False)
        Dim aLines() As String = File.ReadAllLines(sDir & "/Tmc/Plu.txt")
        Assert.StartsWith(String.Join(vbTab, "0", "Apple", "0", "123456", "0", "1250", "0", ""), aLines(0))
        Assert.StartsWith(String.Join(vbTab, "0", "Pear", "0", "567890", "0", "300", "1", ""), aLines(1))
        Assert.Contains("PBusTransferFile 127.0.0.1 " & sDir & "/Tmc/Plu.txt -> 2" & vbLf & "  " & aLines(0) & vbLf & "  " & aLines(1) & vbLf, File.ReadAllText(sDir & "/PBusDrv.log"))
        Assert.Equal({"★成功★:Ip=127.0.0.1编号=:1", "■■■失败■■■:Ip=127.0.0.1编号=:2"}, lShow)
        ' a name with a comma, and a byte-sized setting given as a literal
        Dim oItems As DataTable = Items()
        oItems.Rows(0)("mc") = "Apple, red"
        Assert.Equal("True", oLsx.MakeTmcTextFile(oItems, sDir & "/Tmc/Plu2.txt", "Code:spno,pluName:mc,unitPrice:lsj,WeightUnit:dw,MultiLabel:1", dShow))
        Assert.StartsWith(String.Join(vbTab, "0", "Apple, red", "0", "123456"), File.ReadAllLines(sDir & "/Tmc/Plu2.txt")(0))
    End Sub

    ' DH: mode 1 (5-digit price) writes one fixed-width line per item, numbered from 1.
    <Fact>
    Public Sub DhWritesPluLines()
        Dim oDh As ITmc_Interface = TMC_Tools.getAclasByType(TMC_Tools.TMC_Type.大华条码秤, 1)
        Assert.Equal("True", oDh.MakeTmcTextFile(Items(), sDir & "/Dh/Plu.txt", "Spno:spno,longmc1:mc,Lsj:lsj,spgg:dw", Nothing))
        Assert.Equal({"0001" & "123456" & "01250" & "0" & "000" & "24" & "00000" & "0A" & "AppleB",
                      "0002" & "567890" & "00300" & "1" & "000" & "24" & "00000" & "0A" & "PearB"}, File.ReadAllLines(sDir & "/Dh/Plu.txt"))
        ' a name with a comma
        Dim oItems As DataTable = Items()
        oItems.Rows(0)("mc") = "Apple, red"
        Assert.Equal("True", oDh.MakeTmcTextFile(oItems, sDir & "/Dh/Plu2.txt", "Spno:spno,longmc1:mc,Lsj:lsj,spgg:dw", Nothing))
        Assert.EndsWith("0A" & "Apple, reB", File.ReadAllLines(sDir & "/Dh/Plu2.txt")(0))
    End Sub

    ' BarCode: the PLU MakePLUInfoFormString makes of a line reaches the scale; deleting all PLUs is recorded.
    <Fact>
    Public Sub BarCodeSendsPlu()
        Directory.CreateDirectory(sDir)
        Environment.SetEnvironmentVariable("SMSCALE_LOG", sDir & "/SMScaleAPI.log")
        Dim nHandle As Integer = DLLCall.Connect("127.0.0.1", 5001)
        Assert.Equal(6, DLLCall.SendLabelPLU(nHandle, New BarCode().MakePLUInfoFormString("123456,12.5,Apple,7,0")))
        DLLCall.DelAllPlus(nHandle)
        DLLCall.Disconnect(nHandle)
        Dim sLog As String = File.ReadAllText(sDir & "/SMScaleAPI.log")
        Assert.Contains("SendLPlu " & nHandle & " PLUNo=23456 UPrice=1250 ItemCode=2345600000 Name=Apple" & vbLf, sLog)
        Assert.Contains("DelPluFile " & nHandle & vbLf, sLog)
    End Sub
End Class
