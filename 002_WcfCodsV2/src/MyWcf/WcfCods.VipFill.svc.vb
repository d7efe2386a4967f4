Imports System.ServiceModel
Imports System.ServiceModel.Activation
Imports Newtonsoft
Imports ZipDbClass.ZipDb
Imports KCService.KCService
Imports GetWcfDataSet.WcfDataSet
Imports TableInfo
Imports System.Data.SqlClient
Imports MicrocodeShared
Namespace MyWcf
Partial Public Class WcfCods
    Implements WcfClientClass.IService1, IDisposable
    ''' <summary>
    ''' Records a charge on a membership card in one of three modes: JE adjusts the stored amount,
    ''' CS the remaining count and JF the points. The steps run in this order: gateway relay,
    ''' cashier permission, the zero and negative-amount rules, card lookup, password limits, and
    ''' finally a bccard log row written inside a transaction. Every outcome is a string: error
    ''' text, "NODOG", or "OK:before,amount,after,onlyid".
    ''' </summary>
    Public Function VipFill(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, _
                            ByVal sInfo As String, ByVal sGateWay As String) As String Implements WcfClientClass.IService1.VipFill
        Dim sMm As String = ""
        Dim nSyje As Decimal = 0D
        Dim nEndje As Decimal = 0D
        ' With the LANEND gateway none of the local checks below run. The call is relayed through
        ' the object returned by MakeSendParaInfo, and its reply is returned unchanged.
        If UCase(sGateWay) = "LANEND" Then

            Dim mm As GetDataParaInfo = MakeSendParaInfo("LanEnd", "VIP,SUB", "VIPCARD", sNo1, sSkj, "Sub", "", "", "", "", sGateWay)
            If mm Is Nothing Then
                Return "制作参数类错误!(GetDataParaInfo)"
            End If
            WriteFile("[Lanend 进行跳跃式连接]", "APP")
            ' The getVipDog value is passed to the remote VipFill in the position where sSky was
            ' received. A "NODOG" answer stops the relay.
            Dim sDog As String = getVipDog(sNo1, sSky)
            If sDog = "NODOG" Then
                Return "NODOG"
            End If
            sMm = mm.VipFill(sMode, sNo1, sSkj, sDog, sId, sPassword, nJe, sInfo, sGateWay)
            Return sMm
        End If


        '判断收款员是否有充值权限
        Dim vipFlowStr As String = checkCanUseVip(sNo1, sSky, sSkj)
        ' checkCanUseVip must answer exactly "OK". Any other text goes back to the caller as the
        ' refusal.
        If vipFlowStr <> "OK" Then
            Return vipFlowStr
        End If
        ' Zero is refused before a connection is opened, so every later branch sees either a
        ' strictly positive or a strictly negative amount.
        If nJe = 0D Then Return "此充值服务器拒绝[0]的充值!!"
        Dim mdb As New Mydb
        Dim aSql As String = "此充值服务器拒绝【负数】的充值!!"
        Try
            mdb.OpenDBConnection()
            ' Negative amounts must pass CanFillFs, which is configured per mode and per store and
            ' looks in bccard for a matching earlier positive charge. Its text is returned
            ' whenever it is not "OK".
            If nJe < 0D Then
                aSql = CanFillFs(sMode, sNo1, nJe, mdb.Connection)
                If aSql <> "OK" Then
                    Return aSql
                End If
            End If


            ' The multiple-of rule in checkJeBs applies only to positive JE charges. CS, JF and
            ' negative JE amounts skip it.
            If UCase(sMode) = "JE" And nJe > 0D Then
                Dim bMa As String = ""
                bMa = checkJeBs(sMode, sNo1, nJe, mdb.Connection)
                If bMa <> "OK" Then
                    Return bMa
                End If
            End If


            ' Doubling single quotes keeps these values inside the quoted SQL literals built
            ' below. The escaped copies are used only in text SQL, while the insert later binds
            ' the raw sId as a parameter.
            Dim sIdSql As String = Replace(sId, "'", "''")
            Dim sPasswordSql As String = Replace(sPassword, "'", "''")
            Dim bSql As String = ""
            Dim bRead As String = ""
            Dim bCard As DataTable = Nothing
            ' Existence is tested first so that a missing card gets its own message. The full row
            ' is then read for the name and the balances.
            bSql = "select top 1 'Y' from card where id='" & sIdSql & "'"
            bRead = RunOneOne(bSql, "V", mdb.Connection)
            If bRead <> "Y" Then

                Return "此会员卡不存在!!"
            End If
            bCard = GetDataTable("select id,mc,bzje,syje,bzcs,sycs,ywid,jfds from card where id='" & sIdSql & "'", mdb.Connection)
            If bCard Is Nothing Then
                Return "会员卡数据集空"
            End If
            If bCard.Rows.Count <= 0 Then
                Return "会员卡数据集为0,此会员卡不存在!!"
            End If


            ' The gmpara row is keyed by the password in para1. JE takes its limit from para2, CS
            ' from para3, and JF uses a fixed 1000. For any other sMode, bSql still holds the card
            ' existence query; its result has no md column, so reading md below throws into the
            ' outer handler.
            If UCase(sMode) = "JE" Then
                bSql = "select top 1 isnull(para2,'') as maxje,para4 as md,para5 as sky from gmpara where id='FILLVIP' and para1='" & sPasswordSql & "'"
            End If
            If UCase(sMode) = "CS" Then
                bSql = "select top 1 isnull(para3,'') as maxje,para4 as md,para5 as sky from gmpara where id='FILLVIP' and para1='" & sPasswordSql & "'"
            End If
            If UCase(sMode) = "JF" Then
                bSql = "select top 1 1000 as maxje,para4 as md,para5 as sky from gmpara where id='FILLVIPJF' and para1='" & sPasswordSql & "'"
            End If


            ' A negative amount may not push the chosen balance below zero. With syje 30 and nJe
            ' -50, 30 + (-50) = -20 and the charge is refused; -30 would be allowed and leave 0.
            If nJe < 0D Then
                Dim dMinus As Decimal = 0D
                Select Case UCase(sMode)
                    Case "JF" '积分
                        dMinus = CDec(Val(bCard.Rows(0).Item("jfds").ToString))
                        If nJe + dMinus < 0D Then
                            Return "负数充值太大造成【积分】为负数!!"
                        End If
                    Case "CS"
                        dMinus = CDec(Val(bCard.Rows(0).Item("sycs").ToString))
                        If nJe + dMinus < 0D Then
                            Return "负数充值太大造成【剩余次数】为负数!!"
                        End If
                    Case "JE"
                        dMinus = CDec(Val(bCard.Rows(0).Item("syje").ToString))
                        If nJe + dMinus < 0D Then
                            Return "负数充值太大造成【剩余金额】为负数!!"
                        End If
                End Select
            End If
            Dim dMaxJe As Decimal = 0D
            Dim bDr As DataTable = GetDataTable(bSql, mdb.Connection)
            If bDr Is Nothing Then
                Return "密码数据集(空),密码验证失败!"
            End If
            If bDr.Rows.Count <= 0 Then
                Return "密码数据集(0),密码验证失败!"
            End If


            ' The password row's md list must accept the store code sNo1, and its sky list must
            ' accept the whole sSky string as received. Both tests are made through CheckInList.
            If CheckInList(bDr.Rows(0)("md"), sNo1) = False Then


                Return "您所在的门店不允许充值!"
            End If
            If CheckInList(bDr.Rows(0)("sky"), sSky) = False Then
                Return "您使用的收款员不允许充值"
            End If


            ' An empty para2 or para3 becomes '' through isnull, Val turns that into 0, and the
            ' password is treated as withdrawn. Only positive amounts can exceed the limit: with a
            ' limit of 500, 600 is refused, while any negative value passes this test.
            dMaxJe = Val(bDr.Rows(0)("maxje"))
            If dMaxJe <= 0D Then
                Return "此密码的充值权限已经被取消!!"
            End If
            If nJe > dMaxJe Then
                Return "此密码最大充值为(" & dMaxJe.ToString() & ")已经超出充值范围"
            End If


            '准备充值动作 
            Dim sTagName As String = "" '充值后的金额保存的目标字段名称

            Dim xsql As String = ""
            Dim sWa As String = ""
            Dim xz As String = ""
            Dim syje As String = "" '充值后的金额
            Dim sDate As String = "" '充值日期
            Dim sTime As String = "" '充值时间
            Dim sMid As String = "" '会员门店代码
            ' A fresh GUID identifies the log row through onlyid and is returned as the last field
            ' of the success string.
            Dim mNew As Guid = Guid.NewGuid                                      '生成新的GUID
            Dim sOnlyid As String = mNew.ToString()
            sMid = RunOneOne("select top 1 mid from card  where id='" & sIdSql & "'", "V", mdb.Connection)
            If UCase(sMode) = "JE" Then
                xsql = "update card set bzje=bzje+(" & nJe.ToString & "),syje=syje+(" & nJe.ToString & ") where id='" & sIdSql & "'"
                ' nEndje holds the balance before this charge. It is logged as syje, and bchje is
                ' derived from it.
                nEndje = CDec(Val(RunOneOne("select top 1 syje from card  where id='" & sIdSql & "'", "N", mdb.Connection)))
                xz = "JE"
                sTagName = "Syje"
            End If
            If UCase(sMode) = "CS" Then

                xsql = "update card set bzcs=bzcs+(" & nJe.ToString & "),sycs=sycs+(" & nJe.ToString & ") where id='" & sIdSql & "'"
                nEndje = CDec(Val(RunOneOne("select top 1 sycs from card  where id='" & sIdSql & "'", "N", mdb.Connection)))
                xz = "CS"
                sTagName = "Sycs"
            End If
            If UCase(sMode) = "JF" Then
                xsql = "update card set Jfds=Jfds+(" & nJe.ToString & ") where id='" & sIdSql & "'"
                nEndje = CDec(Val(RunOneOne("select top 1 Jfds from card  where id='" & sIdSql & "'", "N", mdb.Connection)))
                xz = "JF"
                sTagName = "Jfds"
            End If
            ' By default ny and chgdate take today's date and ctime and chgtime take the current
            ' time, all from the server clock.
            sDate = Format(Date.Now, "yyyy-MM-dd")
            sTime = Format(Date.Now, "HH:mm:ss")

            Dim sCsy As String = ""
            Dim sSfzz As String = ""

            ' sInfo is split on semicolons. The first 10 characters of part one replace the date
            ' used for both ny and chgdate. When at least three parts exist, parts two and three
            ' supply a mode and a value; for "<date>;IC;120" they give IC and 120.
            If sInfo.Trim <> "" Then
                sDate = Mid(sInfo.Split(";")(0), 1, 10)
                If sInfo.Split(";").Length >= 3 Then
                    sCsy = sInfo.Split(";")(1)
                    sSfzz = sInfo.Split(";")(2)
                End If
            End If
            ' In IC mode a non-blank supplied value replaces the balance read from the card. With
            ' 120 and nJe 50, the row logs syje 120 and bchje 170 whatever the stored figure is.
            If sCsy = "IC" Then
                If sSfzz.Trim <> "" Then
                    nEndje = CDec(Val(sSfzz))
                End If
            End If
            sWa = "INSERT INTO dbo.bccard"

            sWa = sWa & "(No1,ny,sx,id,mid,mc,xz,syje,bcje,bchje,ctime,blr,czy,cs,ifdel,ifdelyy,onlyid,chgdate,chgtime,chgmode) values "
            sWa = sWa & "(@no1,@ny,99,@id,@mid,@mc,@xz,@syje,@bcje,@bchje,@ctime,@blr,@czy,99,'N',@ifdelyy,@onlyid,@chgdate,@chgtime,'E')"
            syje = (nEndje + nJe).ToString
            Dim sIfdelyy As String
            If sCsy = "IC" Then
                sIfdelyy = "门店IC"
            Else
                sIfdelyy = "门店充值"
            End If

            Try
                ' The transaction is opened as T-SQL on the shared connection, so the insert and
                ' the read that follows belong to it until commit or rollback.
                RunSql("BEGIN TRANSACTION", mdb.Connection)
                Using cmdIns As New SqlCommand(sWa, mdb.Connection)
                    ' If(x, "") turns Nothing into an empty string. A parameter whose value is
                    ' Nothing is not sent, and the insert would fail for a missing parameter.
                    cmdIns.Parameters.AddWithValue("@no1", If(sNo1, ""))
                    cmdIns.Parameters.AddWithValue("@ny", If(sDate, ""))
                    cmdIns.Parameters.AddWithValue("@id", If(sId, ""))
                    cmdIns.Parameters.AddWithValue("@mid", If(sMid, ""))
                    cmdIns.Parameters.AddWithValue("@mc", If(CObj(MicrocodeShared.MicrocodeStrIoClass.GetS.CVT(bCard.Rows(0).Item("mc"))), ""))
                    cmdIns.Parameters.AddWithValue("@xz", If(xz, ""))
                    cmdIns.Parameters.AddWithValue("@syje", nEndje)
                    cmdIns.Parameters.AddWithValue("@bcje", nJe)
                    cmdIns.Parameters.AddWithValue("@bchje", nEndje + nJe)
                    cmdIns.Parameters.AddWithValue("@ctime", If(sTime, ""))
                    cmdIns.Parameters.AddWithValue("@blr", If(sSkj, ""))
                    ' Only the text before the first comma of sSky is stored as czy.
                    cmdIns.Parameters.AddWithValue("@czy", sSky.Split(",")(0))
                    cmdIns.Parameters.AddWithValue("@ifdelyy", sIfdelyy)
                    cmdIns.Parameters.AddWithValue("@onlyid", sOnlyid)
                    cmdIns.Parameters.AddWithValue("@chgdate", If(sDate, ""))
                    cmdIns.Parameters.AddWithValue("@chgtime", If(sTime, ""))
                    cmdIns.ExecuteNonQuery()
                End Using
                ' The balance is read again inside the transaction, after the insert, and returned
                ' as the third field. For example, the result is "OK:30,50,80,<onlyid>" when the
                ' card then reads 80.
                If UCase(sMode) = "JE" Then
                    nSyje = CDec(Val(RunOneOne("select top 1 syje from card  where id='" & sIdSql & "'", "N", mdb.Connection)))
                End If
                If UCase(sMode) = "CS" Then
                    nSyje = CDec(Val(RunOneOne("select top 1 sycs from card  where id='" & sIdSql & "'", "N", mdb.Connection)))
                End If
                If UCase(sMode) = "JF" Then
                    nSyje = CDec(Val(RunOneOne("select top 1 Jfds from card  where id='" & sIdSql & "'", "N", mdb.Connection)))
                End If

                RunSql("commit", mdb.Connection)
                Return "OK:" & nEndje.ToString & "," & nJe.ToString & "," & nSyje.ToString & "," & sOnlyid
            Catch ex As Exception
                ' Any failure between BEGIN TRANSACTION and commit is rolled back and logged. The
                ' caller gets a fixed message without the exception text.
                RunSql("ROLLBACK ", mdb.Connection)

                WriteFile("【VipFill】RunSql" & vbCrLf & ex.Message, "APP")
                Return "充值发生错误!!(RunSql...)"

            End Try


        Catch ex As Exception
            ' Exceptions raised during validation land here, including the ApplicationException
            ' rethrown by checkJeBs and CanFillFs, and their message is returned to the caller.
            WriteFile("【VipFill】" & vbCrLf & ex.Message, "APP")
            Return "充值错误!!发生在外围算法!" & vbCrLf & ex.Message

        Finally
            ' Finally disposes Mydb on every path, including the early returns made after the
            ' connection was opened.
            If mdb IsNot Nothing Then
                mdb.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Requires a charge to be a multiple of gmpara '会员充值倍数' para1 for the stores listed in para2.
    ''' With no row, or with a multiple of 0 or less, every amount passes. With a multiple of 100,
    ''' 250 Mod 100 = 50 and 250 is refused, while 300 passes. A para1 that CDec cannot convert
    ''' throws; the error is logged and rethrown as an ApplicationException wrapping the original.
    ''' </summary>
    Private Function checkJeBs(ByVal sMode As String, ByVal sSc As String, ByVal nJe As Decimal, ByVal dCon As System.Data.SqlClient.SqlConnection) As String
        Dim dTa As DataTable = Nothing
        Dim bs As Decimal = 0D
        ' sSc1 keeps "ALL" when the gmpara row is missing.
        Dim sSc1 As String = "ALL"
        Try
            dTa = GetDataTable("select para1,para2 from gmpara where id='会员充值倍数'", dCon)
            If dTa IsNot Nothing Then
                If dTa.Rows.Count > 0 Then
                    bs = CDec(dTa.Rows(0).Item("para1").ToString)
                    sSc1 = dTa.Rows(0).Item("para2").ToString
                End If
                dTa.Dispose()

            End If
            If bs <= 0 Then
                Return "OK"
            End If
            '门店判断
            If CheckInList(sSc1, sSc) = True Then
                If nJe Mod bs <> 0 Then
                    Return "服务器设置充值必须是【" & bs.ToString & "】的倍数!"
                End If
            End If
            Return "OK"
        Catch ex As Exception
            WriteFile("CanFillFs:" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                WriteFile("CanFillFs:" + ex.InnerException.Message, "APP")
            End If
            Throw New System.ApplicationException(ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Decides whether a negative charge nJe is allowed for store sSc. A store in the mode's
    ''' exception list passes at once: para1 for JE, para2 for JF and para3 for CS of '门店充值负数限制例外'.
    ''' Otherwise the mode's flag in '门店充值负数' must be "Y", and bccard must still hold an unmatched
    ''' positive charge of the same size within a time window.
    ''' </summary>
    Private Function CanFillFs(ByVal sMode As String, ByVal sSc As String, ByVal nJe As Decimal, ByVal dCon As System.Data.SqlClient.SqlConnection) As String


        Dim dTa As DataTable = Nothing
        Dim sje As String = ""
        Dim sJf As String = ""
        Dim sCs As String = ""
        ' These are the window lengths in hours for each mode. They stay at 4 when the row is
        ' missing, and a configured 0 is also turned into 4 further down.
        Dim nMinusTime As Decimal = 4
        Dim nMinusTimeJf As Decimal = 4
        Dim nMinusTimeCs As Decimal = 4
        Dim sMda As String = "NO"
        Dim sMj As String = "NO"
        Dim sMc As String = "NO"
        Try
            dTa = GetDataTable("select para1,para2,para3,para4,para5 from gmpara where id='门店充值负数限制例外'", dCon)
            If dTa IsNot Nothing Then
                If dTa.Rows.Count > 0 Then
                    sMda = dTa.Rows(0).Item("para1").ToString
                    sMj = dTa.Rows(0).Item("para2").ToString
                    sMc = dTa.Rows(0).Item("para3").ToString
                End If
                dTa.Dispose()
            End If


            '空
            dTa = Nothing
            ' Blank exception lists become "NO", the same as when no row exists.
            If sMda = "" Then
                sMda = "NO"
            End If
            If sMj = "" Then
                sMj = "NO"
            End If
            If sMc = "" Then
                sMc = "NO"
            End If

            Select Case UCase(sMode)
                Case UCase("JE")
                    If CheckInList(sMda, sSc) = True Then
                        Return "OK"
                    End If
                Case UCase("JF")
                    If CheckInList(sMj, sSc) = True Then
                        Return "OK"
                    End If
                Case UCase("CS")
                    If CheckInList(sMc, sSc) = True Then
                        Return "OK"
                    End If
            End Select

            dTa = GetDataTable("select para1,para2,para3,para4,para5 from gmpara where id='门店充值负数'", dCon)
            If dTa IsNot Nothing Then
                If dTa.Rows.Count > 0 Then
                    sje = dTa.Rows(0).Item("para1").ToString
                    sJf = dTa.Rows(0).Item("para2").ToString
                    sCs = dTa.Rows(0).Item("para3").ToString
                End If
                dTa.Dispose()
            End If

            dTa = Nothing
            dTa = GetDataTable("select para1,para2,para3,para4,para5 from gmpara where id='门店充值负数时间差'", dCon)
            If dTa IsNot Nothing Then
                If dTa.Rows.Count > 0 Then
                    nMinusTime = CDec(Val(dTa.Rows(0).Item("para1").ToString))
                    nMinusTimeJf = CDec(Val(dTa.Rows(0).Item("para2").ToString))
                    nMinusTimeCs = CDec(Val(dTa.Rows(0).Item("para3").ToString))
                End If
                dTa.Dispose()
            End If
            Select Case UCase(sMode)
                Case UCase("JE")
                    If sje <> "Y" Then
                        Return "服务器拒绝【负数充值】"
                    End If
                Case UCase("JF")
                    If sJf <> "Y" Then
                        Return "服务器拒绝【负数充积分】"
                    End If
                Case UCase("CS")
                    If sCs <> "Y" Then
                        Return "服务器拒绝【负数充次数】"
                    End If
                ' Modes other than JE, JF and CS are refused here, so the later Case Else is not
                ' reached.
                Case Else
                    Return "服务器拒绝【负数】"
            End Select
            nMinusTime = CDec(IIf(nMinusTime = 0, 4, nMinusTime))
            nMinusTimeJf = CDec(IIf(nMinusTimeJf = 0, 4, nMinusTimeJf))
            nMinusTimeCs = CDec(IIf(nMinusTimeCs = 0, 4, nMinusTimeCs))
            Dim bSql As String = ""
            Dim bRead As String = ""
            ' cDateSt (now) is the upper bound and sDate (now minus the mode's hours) is the lower
            ' bound. A negative hour count leaves ERDes empty, and the method then returns "OK"
            ' without checking history.
            Dim cDateSt As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim cDateEd As Date = Date.Now '结束时间
            Dim ERDes As String = ""
            Select Case UCase(sMode)
                Case UCase("JE")
                    cDateEd = Date.Now.AddHours(0 - nMinusTime)
                    If nMinusTime > 0 Then
                        ' serverdate and servertime are joined and compared as text, which orders
                        ' correctly because the bounds use the same zero-padded yyyy-MM-dd
                        ' HH:mm:ss layout. Rows are matched by absolute amount, so both earlier
                        ' charges and earlier corrections of the same size come back.
                        ERDes = "select bcje from bccard where serverdate+' '+servertime>='{0}' and serverdate+' '+servertime<='{1}' and No1='{2}' and xz='JE' and sx='99' and abs(bcje)={3}"
                    End If

                Case UCase("JF")
                    cDateEd = Date.Now.AddHours(0 - nMinusTimeJf)
                    If nMinusTimeJf > 0 Then
                        ERDes = "select bcje from bccard where serverdate+' '+servertime>='{0}' and serverdate+' '+servertime<='{1}' and No1='{2}' and xz='JF' and sx='99' and abs(bcje)={3}"
                    End If

                Case UCase("CS")
                    cDateEd = Date.Now.AddHours(0 - nMinusTimeCs)
                    If nMinusTimeCs > 0 Then
                        ERDes = "select bcje from bccard where serverdate+' '+servertime>='{0}' and serverdate+' '+servertime<='{1}' and No1='{2}' and xz='CS' and sx='99' and abs(bcje)={3}"
                    End If

                Case Else
                    cDateEd = Date.Now.AddHours(-4)
                    If nMinusTime > 0 Then
                        ERDes = "select bcje from bccard where serverdate+' '+servertime>='{0}' and serverdate+' '+servertime<='{1}' and No1='{2}' and xz='JE' and sx='99' and abs(bcje)={3}"
                    End If
            End Select
            If ERDes.Trim = "" Then
                Return "OK"
            End If
            '小于零的时候才做验证
            Dim sDate As String = Format(cDateEd, "yyyy-MM-dd HH:mm:ss")
            Dim dTaBccard As DataTable = Nothing
            bSql = String.Format(ERDes, sDate, cDateSt, Replace(sSc, "'", "''"), Math.Abs(nJe).ToString)
            dTaBccard = GetDataTable(bSql, dCon)
            If dTaBccard Is Nothing Then
                Return "返回Nothing数据库!"
            End If
            ' nSameValueNum counts earlier corrections of exactly nJe within the window. Each one
            ' cancels one positive charge.
            Dim nSameValueNum As Integer = dTaBccard.Select("bcje=" & nJe.ToString).Count
            Dim n As Integer = 1
            ' Negative rows are dropped, and so are the first nSameValueNum positive rows. With
            ' nJe -50 and rows +50, +50, -50 the count is 1, one +50 remains, and the result is
            ' "OK"; with rows +50, -50 nothing remains and the charge is refused. Delete only
            ' marks rows, so the loop still walks the full collection until AcceptChanges removes
            ' them.
            For Each dr As DataRow In dTaBccard.Rows
                If Val(dr.Item("bcje").ToString) < 0 Then
                    dr.Delete()
                Else
                    If n <= nSameValueNum Then
                        dr.Delete()
                    End If
                    n = n + 1
                End If
            Next
            dTaBccard.AcceptChanges()
            If dTaBccard.Rows.Count > 0 Then
                Return "OK"
            End If
            Return "在时间范围内没有可以修正的充值!!"
        Catch ex As Exception
            WriteFile("CanFillFs:" + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                WriteFile("CanFillFs:" + ex.InnerException.Message, "APP")
            End If
            Throw New System.ApplicationException(ex.Message, ex)
        End Try

    End Function

End Class
End Namespace
