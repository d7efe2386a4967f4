Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices
Imports System.ServiceModel
Imports MicrocodeShared.IniFiles
Imports MicrocodeShared.MicrocodeStrIoClass
Imports Newtonsoft
Imports Newtonsoft.Json
Imports WcfClientClass.Debug
Imports WcfClientClass

Imports GetWcfDataSet
Imports GetWcfDataSet.WcfGetDataSet

Namespace MyWcf
Partial Public Class WcfCods
    Implements WcfClientClass.IService1, IDisposable
    Private Function makeJfDhInsert(ByVal sNy As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sOnlyid As String, ByVal dRow As DataRow, ByVal dVipRow As DataRow, ByVal dCon As SqlClient.SqlConnection) As String
        Dim sMeonlyid As String = ""

        Dim sCtype As String
        Dim sInsertSql As String = ""
        Dim sBcInsertSql As String = ""
        Dim sUpdateSql As String = ""
        Dim sSpGroupSql As String
        Dim sJe As String
        Dim sHjJe As String
        Dim sNowDate As String
        Dim sNowTime As String
        Dim sVipHy As String
        Dim sBcHy As String
        ' sNowTime goes into bccard's ctime column as HH:mm:ss, so that column holds a time of day
        ' without a date.
        sNowTime = Format(Date.Now, "HH:mm:ss")
        sNowDate = Format(DateTime.Now, "yyyy-MM-dd")

        sCtype = MicrocodeShared.MicrocodeStrIoClass.GetS.CVT(dRow("ctype"))

        ' The item type comes from the upper-cased spno marker: the all-underscore code means JE,
        ' the all-equals code means CS, and any other product code is a JF item. This value
        ' decides below whether a balance record is also built.
        Select Case Strings.UCase(dRow("spno").ToString)

            Case "________"
                sCtype = "JE"
            Case "========"
                sCtype = "CS"
            Case Else
                sCtype = "JF"
        End Select
        ' A new GUID is made on each call and is written to both vipjfdh.meonlyid and
        ' bccard.onlyid, so the two records of one exchange line can be matched.
        Dim bId As Guid = Guid.NewGuid
        sMeonlyid = bId.ToString

        ' Tokens inside quotes become text literals and unquoted ones such as LSJ, DSSL and NEEDJF
        ' are numeric. GetS.CNT output is placed raw, so it must render as a valid SQL number.
        sInsertSql = "insert into vipjfdh(ny,meonlyid,mid,no1,ctype,skj,sky,spno,longmc,lsj"
        sInsertSql &= ",dssl,vipid,needjf,alluse,usesl,usejf,onlyid,viptjfq,vipjfq,viptjeq,vipbzjeq,vipjeq,vipbzcsq,vipcsq) values ("
        sInsertSql &= "'@NY@','@MEID@','@MID@','@NO1@','@CTYPE@','@SKJ@','@SKY@','@SPNO@','@LONGMC@',"
        sInsertSql &= "@LSJ@,@DSSL@,'@VIPID@',@NEEDJF@,@ALLUSE@,@USESL@,@USEJF@,'@ONLYID@',@VIPTJFQ@,@VIPJFQ@,@VIPTJEQ@,"
        sInsertSql &= "@VIPBZJEQ@,@VIPJEQ@,@VIPBZCSQ@,@VIPCSQ@)"

        sInsertSql = ReplaceExp(sInsertSql, "@NY@", sNy)
        sInsertSql = ReplaceExp(sInsertSql, "@MEID@", sMeonlyid)
        sInsertSql = ReplaceExp(sInsertSql, "@MID@", GetS.CVT(dVipRow("mid")))
        sInsertSql = ReplaceExp(sInsertSql, "@NO1@", sNo1)

        sInsertSql = ReplaceExp(sInsertSql, "@CTYPE@", sCtype)
        sInsertSql = ReplaceExp(sInsertSql, "@SKJ@", sSkj)
        sInsertSql = ReplaceExp(sInsertSql, "@SKY@", sSky)
        sInsertSql = ReplaceExp(sInsertSql, "@SPNO@", GetS.CVT(dRow("spno")))
        sInsertSql = ReplaceExp(sInsertSql, "@LONGMC@", GetS.CVT(dRow("longmc")))
        sInsertSql = ReplaceExp(sInsertSql, "@LSJ@", GetS.CNT(dRow("lsj")))
        sInsertSql = ReplaceExp(sInsertSql, "@DSSL@", GetS.CNT(dRow("dssl")))
        sInsertSql = ReplaceExp(sInsertSql, "@VIPID@", GetS.CVT(dVipRow("id")))
        sInsertSql = ReplaceExp(sInsertSql, "@NEEDJF@", GetS.CNT(dRow("needjf")))
        sInsertSql = ReplaceExp(sInsertSql, "@ALLUSE@", GetS.CNT(dRow("alluse")))
        sInsertSql = ReplaceExp(sInsertSql, "@USESL@", GetS.CNT(dRow("usesl")))
        sInsertSql = ReplaceExp(sInsertSql, "@USEJF@", GetS.CNT(dRow("usejf")))
        sInsertSql = ReplaceExp(sInsertSql, "@ONLYID@", sOnlyid)
        ' The VIP*Q columns record the card balances tjf, jfds, tje, bzje, syje, bzcs and sycs as
        ' read before this exchange, not after it.
        sInsertSql = ReplaceExp(sInsertSql, "@VIPTJFQ@", GetS.CNT(dVipRow("tjf")).ToString)
        sInsertSql = ReplaceExp(sInsertSql, "@VIPJFQ@", GetS.CNT(dVipRow("jfds")).ToString)
        sInsertSql = ReplaceExp(sInsertSql, "@VIPTJEQ@", GetS.CNT(dVipRow("tje")).ToString)
        sInsertSql = ReplaceExp(sInsertSql, "@VIPBZJEQ@", GetS.CNT(dVipRow("bzje")).ToString)
        sInsertSql = ReplaceExp(sInsertSql, "@VIPJEQ@", GetS.CNT(dVipRow("syje")).ToString)
        sInsertSql = ReplaceExp(sInsertSql, "@VIPBZCSQ@", GetS.CNT(dVipRow("bzcs")).ToString)
        sInsertSql = ReplaceExp(sInsertSql, "@VIPCSQ@", GetS.CNT(dVipRow("sycs")).ToString)
        sUpdateSql = "update card set tjf=tjf+@USEJF@ ,jfds=jfds-@USEJF@,jfje=jfje-@JFJE@ where id='@VIPID@'"
        ' The cash value of the exchanged items is quantity times retail price. For example, usesl
        ' 2 and lsj 15.5 give 31, which the card update subtracts from jfje while it moves usejf
        ' from jfds to tjf.
        sHjJe = (GetS.CNT(dRow("usesl")) * GetS.CNT(dRow("lsj"))).ToString
        sUpdateSql = ReplaceExp(sUpdateSql, "@USEJF@", GetS.CNT(dRow("useJF")))
        sUpdateSql = ReplaceExp(sUpdateSql, "@VIPID@", GetS.CVT(dVipRow("id")))
        sUpdateSql = ReplaceExp(sUpdateSql, "@JFJE@", sHjJe)
        ' Adds the exchanged quantity to otherje2 on the spgroupmx row that offered this item,
        ' matched by parent id and spno.
        sSpGroupSql = "update spgroupmx set otherje2=otherje2+@USESL@ where parentid='@PARENTID@' and parentbz='@VIPJFDH' and spno='@SPNO@'"
        sSpGroupSql = ReplaceExp(sSpGroupSql, "@USESL@", GetS.CNT(dRow("usesl")))
        sSpGroupSql = ReplaceExp(sSpGroupSql, "@PARENTID@", GetS.CNT(dRow("parentid")))
        sSpGroupSql = ReplaceExp(sSpGroupSql, "@SPNO@", GetS.CVT(dRow("spno")))

        ' The vipjfdh insert runs here on the connection passed in, so it uses whatever the caller
        ' holds open on dCon.
        RunSql(sInsertSql, dCon)
        ' JF items return the insert text that just ran. JE and CS items go on to build a balance
        ' top-up and then return an empty string.
        Select Case Strings.UCase(sCtype)
            Case "JF"
                Return sInsertSql
            Case Else
                sJe = ""
                sBcHy = ""
                sVipHy = ""
                Select Case Strings.UCase(sCtype)
                    Case "JE"
                        sJe = GetS.CNT(dVipRow("syje"))
                        sBcHy = GetS.CNT(dRow("usesl"))
                        sUpdateSql = "update card set bzje=bzje+@BCJE@ ,syje=syje+@BCJE@ where id='@VIPID@'"
                    Case "CS"
                        sJe = GetS.CNT(dVipRow("sycs"))
                        sBcHy = GetS.CNT(dRow("usesl"))
                        sUpdateSql = "update card set bzcs=bzcs+@BCJE@ ,sycs=sycs+@BCJE@ where id='@VIPID@'"
                End Select

                ' The new balance is the current balance plus the quantity. For example, syje 100
                ' and usesl 20 give bchje 120.
                Dim nVal As Double
                nVal = Val(sJe) + Val(sBcHy)
                sVipHy = nVal.ToString
                '计算本次
                sBcInsertSql = "insert into bccard(no1,ny,sx,id,mc,xz,syje,bcje,bchje,ctime,blr,czy,"
                sBcInsertSql = sBcInsertSql & "cs,ifdelyy,onlyid,mid) values("
                ' sx and cs are fixed at 99, and ifdelyy carries a fixed label. blr and czy take
                ' the skj and sky values and are placed unquoted.
                sBcInsertSql = sBcInsertSql & "'@NO1@','@NY@','99','@VIPID@','@VIPMC@','@BCTYPE@',@SYJE@,"
                sBcInsertSql = sBcInsertSql & "@BCJE@,@BCHJE@,'@NOWTIME@',@BLR@,@CZY@,@CS@,'积分兑换','@MEID@','@MID@')"
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@NO1@", sNo1)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@NY@", sNy)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@VIPID@", GetS.CVT(dVipRow("id")))
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@VIPMC@", GetS.CVT(dVipRow("mc")))
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@BCTYPE@", sCtype)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@SYJE@", sJe)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@BCJE@", sBcHy)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@BCHJE@", sVipHy)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@NOWTIME@", sNowTime)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@BLR@", sSkj)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@CZY@", sSky)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@CS@", "99")
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@MEID@", sMeonlyid)
                sBcInsertSql = ReplaceExp(sBcInsertSql, "@MID@", GetS.CVT(dVipRow("mid")))
                ' The same quantity fills both @BCJE@ occurrences, so the stored total and the
                ' remaining balance rise by equal amounts.
                sUpdateSql = ReplaceExp(sUpdateSql, "@BCJE@", sBcHy)

                sUpdateSql = ReplaceExp(sUpdateSql, "@VIPID@", GetS.CVT(dVipRow("id")))

                Return ""

        End Select
    End Function

    ''' <summary>
    ''' 积分兑换
    ''' </summary>
    Public Function VipJfDh(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, ByVal sInfo As String, ByVal sGateWay As String) As Byte() Implements WcfClientClass.IService1.VipJfDh
        ' With the LanEnd gateway the request is passed on unchanged to the service described by
        ' MakeSendParaInfo. If no parameter object can be built, the caller receives MC.
        If Strings.UCase(sGateWay) = "LANEND" Then
            Dim aAppWcf As GetDataParaInfo
            aAppWcf = MakeSendParaInfo("LanEnd", "VIP,SUB", "VIPCARD", sNo1, sSkj, "Sub", "", "", "", "", sGateWay)
            If aAppWcf Is Nothing Then
                Return System.Text.Encoding.Default.GetBytes("MC")
            End If
            WriteFile("[Lanend 进行跳跃式连接]", "APP")
            Return aAppWcf.VipJfDh(sMode, sNo1, sSkj, sSky, sId, sPassword, nJe, sInfo, sGateWay)
        End If
        Dim aDbCon As New Mydb
        Dim dSet As New DataSet
        Dim dVipTable As DataTable = Nothing
        Dim dItemTable As DataTable = Nothing
        Dim sBodyString As String = ""
        Dim sYwid As String = ""
        Dim dDateTime As New DataTable
        Try
            aDbCon.OpenDBConnection()
            ' Quotes in sId are doubled before the id is spliced into the card lookup, and only
            ' the first matching card is used.
            dVipTable = GetDataTable("select top 1 * from card where id='" & Strings.Replace(sId, "'", "''") & "'", aDbCon.Connection)

            If dVipTable Is Nothing Then
                Return Encoding.Default.GetBytes("NO")
            End If
            ' The status codes are NO when no card is found, -0 when jfds is negative and 0 when
            ' it is exactly zero. Only a positive points balance continues.
            If dVipTable.Rows.Count <= 0 Then
                Return Encoding.Default.GetBytes("NO")
            End If
            If dVipTable.Rows(0).Item("jfds") < 0 Then
                Return Encoding.Default.GetBytes("-0")
            End If
            If dVipTable.Rows(0).Item("jfds") = 0 Then
                Return Encoding.Default.GetBytes("0")
            End If


            ' ywid links the card to its yw_lists rows, whose types shape the data-set name.
            sYwid = dVipTable.Rows(0).Item("ywid")
            Dim dt As DataTable
            dt = GetDataTable("select tag,type from yw_lists where pid='" & sYwid & "'")
            Dim sDsName As String
            Dim dListRow As DataRow
            Dim sVipType As String
            ' Starting from an underscore, each list row adds L for a 领用 type and J for 支付, 现金卡 or
            ' 代金, in row order. For example, one row of each kind gives _LJ, and no matching rows
            ' leave just _.
            sDsName = "_"
            sVipType = ""
            If Not dt Is Nothing Then
                For Each dListRow In dt.Rows
                    sVipType = GetVipType(dListRow("type"))
                    Select Case Strings.UCase(sVipType)

                        Case "领用"

                            sDsName &= "L"

                        Case "支付", "现金卡", "代金"

                            sDsName &= "J"

                    End Select

                Next
            End If
            dSet.DataSetName = sDsName
            Dim sTodayTime As String

            sTodayTime = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim sOtherSqlWhere As String

            ' Rows with an empty or null other2 always pass. Other rows pass only when the current
            ' timestamp lies between the values that dbo.getstring returns for positions 1 and 2
            ' of other2 split on ';'.
            sOtherSqlWhere = " and  ((isnull(other2,'')='') or (('{0}'>=dbo.getstring(other2,1,';','') and '{0}'<=dbo.getstring(other2,2,';',''))))"
            sOtherSqlWhere = String.Format(sOtherSqlWhere, sTodayTime)


            ' Only rows tagged @VIPJFDH are offered, ordered by spno. They carry constant 0.00 in
            ' usesl and usejf, the columns makeJfDhInsert later reads quantities from.
            sBodyString = "SELECT b.parentid,b.spno,b.jg,b.ishaveson,b.other1,b.other2,b.otherje2,s.longmc,s.dssl,s.lsj,b.onlyid,0.00 AS usesl,0.00 AS usejf,B.RowIndex,b.other2 "
            sBodyString &= "FROM  dbo.spgroupmx AS B left JOIN  dbo.zsp0 AS s ON (B.spno=s.spno) "
            sBodyString &= "WHERE  b.parentbz='@VIPJFDH' " & sOtherSqlWhere & " order by b.spno"
            WriteFile(sBodyString, "APP")

            dItemTable = GetDataTable(sBodyString, aDbCon.Connection)
            ' ND means no exchange item is currently available.
            If dItemTable Is Nothing Then
                Return Encoding.Default.GetBytes("ND")
            End If
            If dItemTable.Rows.Count <= 0 Then
                Return Encoding.Default.GetBytes("ND")
            End If
            ' The client receives tables named VIP and DH plus an empty table whose name carries
            ' the server date and time as DATE_yyyy-MM-dd_HH:mm:ss.
            dItemTable.TableName = "DH"
            dVipTable.TableName = "VIP"
            dDateTime.TableName = "DATE_" & Format(Date.Now, "yyyy-MM-dd") & "_" & Format(Date.Now, "HH:mm:ss")
            ''进行写dataset

            dSet.Tables.Add(dVipTable)
            dSet.Tables.Add(dItemTable)
            dSet.Tables.Add(dDateTime)
            Dim bData As Byte()
            ' The bytes are produced before the Finally block disposes the tables and data set.
            bData = GetGzipBydataSet(dSet)


            Return bData

        Catch ex As Exception
            ' Any exception is logged with its message and reported to the caller only as ER.
            WriteFile("【VipJhDh】" & vbCrLf & ex.Message, "APP")
            Return Text.Encoding.Default.GetBytes("ER")
        Finally
            ' This cleanup runs on every exit path, including the early status-code returns, and
            ' it closes the Mydb connection opened above.
            If dVipTable IsNot Nothing Then
                dVipTable.Dispose()
            End If
            If dItemTable IsNot Nothing Then
                dItemTable.Dispose()
            End If
            If dDateTime IsNot Nothing Then
                dDateTime.Dispose()
            End If
            If dSet IsNot Nothing Then
                dSet.Dispose()
            End If
            If aDbCon IsNot Nothing Then
                aDbCon.CloseDBConnection()
                aDbCon.Dispose()
            End If
        End Try

    End Function


End Class
End Namespace
