' Handles point-of-sale service requests for promotions, gift card activation and member lookup,
' each taking its arguments from the terminal and replying with a byte array. The reply holds
' either text in the system default encoding or a compressed data set. The two promotion methods
' pass the terminal's store, terminal and cashier fields to stored procedures and read back the
' output parameter @sReturn from the unzipped result. Card activation looks up the card's product
' row, calls reg_Card_SafeMode, writes a log row and builds receipt text. Member lookup either
' hands the query to a gateway object or gathers several member and product tables into one named
' data set.
Option Strict Off
Imports System.ServiceModel.Description
Imports System.ServiceModel.Web
Imports System.Xml.Serialization
Imports System.Text
Imports WcfClientClass
Imports System.Transactions
Imports AccessShared
Imports MicrocodeShared
Imports System.ServiceModel
Imports TableInfo

Namespace MyWcf

Partial Public Class WcfCods
    Implements IService1, IDisposable

    ''' <summary>
    ''' 撤销活动功能
    ''' </summary>
    Public Function Ad_Canc_Use(ByVal sInfo As String) As Byte()
        ' Replies that start with "ERR:" report failures; exceptions raised inside the Try are
        ' turned into such a reply instead of reaching the caller.
        Dim myDB As Mydb
        Dim sret As String = "ERR:系统错误"
        Dim skj, md As String, skj_ny As String = ""
        Dim time As String = ""
        Dim s As String
        Dim skj_ky As String = ""
        Dim sky As String = ""
        Dim ddate2 As String = ""
        Dim ds_tag As String = ""
        Dim error_info As String
        Dim itag As Decimal

        Dim retData As Byte()
        Dim retds As DataSet
        ' Fields are expected in this order: mode, store, terminal, cashier, voucher id, sale
        ' date, terminal date, time, client info. Fewer than nine fields fail inside the Try and
        ' come back as ERR text.
        Dim param() As String = sInfo.Split(","c)
        myDB = New Mydb
        s = "" : error_info = "" : ds_tag = ""
        itag = 0 : retds = Nothing
        Dim cmd_exp As String = ""
        Dim scloudInfo As String = ""
        Try
            skj = param(0) : md = param(1)
            skj_ky = param(2) : sky = param(3)
            ds_tag = param(4)
            ddate2 = param(5) '销售日期
            skj_ny = param(6) '收款机日期
            time = param(7)
            scloudInfo = param(8)
            s = "【撤销活动】门店:" & md & "收款机:" & skj_ky & "收款员:" & sky & "票号:" & ds_tag & "销售日:" & ddate2 & "收款机日期:" & skj_ny & " " & time & "收款机信息:" & scloudInfo
            WriteFile_user("【活动】", "=============================撤销开始=========================", "APP")
            WriteFile_user("【活动】", "Xs_Tag:" & s, "APP")
            myDB.OpenDBConnection()
            '调用服务器活动功能
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@svoucher_id", "varchar", ds_tag, False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sNo1", "varchar", md, False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sSkj", "varchar", skj_ky, False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sSky", "varchar", sky, False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sMode", "varchar", skj, False)


            ' Date and time come from the server clock. The sale date, terminal date and time in
            ' the request are only written to the log.
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sDate", "varchar", Format(Date.Now, "yyyy-MM-dd"), False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sTime", "varchar", Format(Date.Now, "HH:mm:ss"), False)
            ' The user id joins store, terminal and cashier with underscores, e.g. store 001,
            ' terminal 02, cashier 15 gives "001_02_15".
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sUserId", "varchar", md & "_" & skj_ky & "_" & sky, False)

            ' @sInfo is always sent as an empty string.
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sInfo", "varchar", "", False)


            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sReturn", "varchar", "", True)
            ' RunProc returns the procedure's result in compressed form, so it must be unzipped
            ' before any value can be read from it.
            retData = Tools.RunProc("AD_Canc_Use", cmd_exp,
                              myDB.Connection)


            retds = ZipDbClass.DSClass.UnZipDataSet(retData)
            ' The procedure's @sReturn text is passed to the terminal unchanged, so whether it
            ' signals success or failure is decided by the procedure.
            sret = Tools.getProcReturnValue(retds, "@sReturn")
            WriteFile_user("【活动】", "【活动】服务器数据库Check结束:结果  " & sret, "APP")
            Ad_Canc_Use = System.Text.Encoding.Default.GetBytes(sret)
        Catch ex As Exception
            ' The reply joins the outer message and, when present, the inner exception message
            ' with a line break.
            sret = "ERR:【撤销活动】系统发生错误->" & ex.Message
            If ex.InnerException IsNot Nothing Then
                sret &= vbCrLf & ex.InnerException.Message
            End If
            Ad_Canc_Use = System.Text.Encoding.Default.GetBytes(sret)

        Finally
            WriteFile_user("【活动】", "=============================撤销活动结束=========================", "APP")
            ' Finally also runs after the return value is assigned, so the connection is released
            ' on success and on failure; retds is disposed only when unzipping got that far.
            myDB.Dispose()
            myDB = Nothing
            If retds IsNot Nothing Then
                retds.Dispose()
                retds = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Applies promotions to a sale through AD_Get_info with the same base fields as the cancel
    ''' path, plus an amount and an optional first fan id. The reply is either text or the raw
    ''' compressed result, depending on how many tables come back.
    ''' </summary>
    Public Function Ad_Get_Info(ByVal sInfo As String) As Byte()
        Dim myDB As Mydb
        Dim sret As String = "ERR:系统错误"
        Dim skj, md As String, skj_ny As String = ""
        Dim time As String = ""
        Dim s As String
        Dim skj_ky As String = ""
        Dim sky As String = ""
        Dim ds_tag As String, ddate2 As String = ""
        Dim error_info As String

        Dim retData As Byte()
        Dim retds As DataSet
        ' Fields 0 to 8 match the cancel call, field 9 is the amount and is required, and field 10
        ' is optional; when it is absent, an empty first fan id is sent.
        Dim param() As String = sInfo.Split(","c)
        myDB = New Mydb
        s = "" : error_info = "" : ds_tag = ""
        Dim lfix_money As Decimal
        lfix_money = 0 : retds = Nothing
        Dim cmd_exp As String = ""
        Dim scloudInfo As String = ""
        Dim sfirst_fans_id As String = ""
        Try

            skj = param(0) : md = param(1) : skj_ky = param(2)
            sky = param(3) : ds_tag = param(4)
            ddate2 = param(5) '销售日期
            skj_ny = param(6) '收款机日期
            time = param(7)
            scloudInfo = param(8)
            ' Val reads the leading numeric part, so "12.50" becomes 12.5, while a non-numeric
            ' field gives 0 rather than an error.
            lfix_money = Val(param(9)) '笔额
            If param.Length > 10 Then
                sfirst_fans_id = param(10)
            End If

            s = "门店:" & md & "收款机:" & skj_ky & "收款员:" & sky & "票号:" & ds_tag & "销售日:" & ddate2 & "收款机日期:" & skj_ny & " " & time & "收款机信息:" & scloudInfo
            WriteFile_user("【活动】", "=============================活动开始=========================", "APP")
            WriteFile_user("【活动】", "Xs_Tag:" & s, "APP")
            myDB.OpenDBConnection()
            '调用服务器活动功能
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@svoucher_id", "varchar", ds_tag, False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sFirst_Fans_id", "varchar", sfirst_fans_id, False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sNo1", "varchar", md, False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sSkj", "varchar", skj_ky, False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sSky", "varchar", sky, False)

            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sMode", "varchar", skj, False)

            ' The amount is sent as text, e.g. 12.5 becomes "12.5".
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@nje", "numeric", lfix_money.ToString, False)

            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sDate", "varchar", Format(Date.Now, "yyyy-MM-dd"), False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sTime", "varchar", Format(Date.Now, "HH:mm:ss"), False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sUserId", "varchar", md & "_" & skj_ky & "_" & sky, False)

            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sInfo", "varchar", "", False)
            Call Tools.MakeSqlserverProcPara(cmd_exp, "@sReturn", "varchar", "", True)
            retData = Tools.RunProc("AD_Get_info", cmd_exp,
                              myDB.Connection)

            retds = ZipDbClass.DSClass.UnZipDataSet(retData)
            ' One table or fewer means only the output parameter came back, so its text is the
            ' reply. With more tables, the untouched compressed buffer is returned, so the caller
            ' must tell plain text apart from compressed bytes.
            If retds.Tables.Count <= 1 Then '老版本成功只返回成功信息的情况
                sret = Tools.getProcReturnValue(retds, "@sReturn")
                WriteFile_user("【活动】", "【活动】服务器数据库Check结束:结果  " & sret, "APP")
                Ad_Get_Info = System.Text.Encoding.Default.GetBytes(sret)
            Else
                ' Returning here still runs Finally, which disposes retds; retData is the original
                ' buffer and is not affected by that.
                Return retData
            End If
        Catch ex As Exception
            sret = "ERR:【活动】系统发生错误->" & ex.Message
            If ex.InnerException IsNot Nothing Then
                sret &= vbCrLf & ex.InnerException.Message
            End If
            Ad_Get_Info = System.Text.Encoding.Default.GetBytes(sret)

        Finally
            WriteFile_user("【活动】", "=============================活动结束=========================", "APP")

            myDB.Dispose()
            myDB = Nothing
            If retds IsNot Nothing Then
                retds.Dispose()
                retds = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' 卡购激活
    ''' </summary>
    Public Function active_Kar_GO(ByVal sInfo As String) As Byte()
        Dim sRet As String
        Dim sInfoClass, terminalId As String
        Dim da_kgf As DataTable
        Dim param() As String

        Dim mermant_id As String = "YOUR_MERCHANT_ID" '卡购商户id
        Dim o_ColInfo As KargoCardInfo
        Dim retData As Byte()
        Dim sMd, sSkj, skj_ny As String
        Dim ds_tag, sSkjNy As String
        Dim sql As String
        Dim sky As String
        Dim ctime As String = ""
        Dim clientinfo As String = ""
        sRet = "ERR:系统错误"
        Dim Skj_Name, ShangPiNameBySkj, SpBarCode As String
        ShangPiNameBySkj = ""
        Skj_Name = "" : sky = "" : ctime = "" : clientinfo = ""
        Dim myDB As Mydb

        ' Fields are store, terminal, cashier, scanned code, voucher id, terminal date, client
        ' time, client info and info class. Parsing happens before the Try, so a short field list
        ' raises an exception to the caller instead of producing an ERR reply.
        param = sInfo.Split(","c)
        sMd = "" : sky = "" : sSkj = "" : sql = ""
        ds_tag = "" : sInfoClass = "" : SpBarCode = ""
        sMd = param(0)
        sSkj = param(1)
        sky = param(2)
        skj_ny = param(3)
        ' The scanned code must be longer than 15 characters. Characters 1 to 13 become the UPC,
        ' and the card number takes up to 19 characters from position 14. A 20-character code
        ' therefore gives a 7-character card number.
        If skj_ny.Length <= 15 Then
            Return System.Text.Encoding.Default.GetBytes("ERR:扫描的激活码不正确")
        End If

        ds_tag = param(4)
        sSkjNy = param(5)
        ctime = param(6)
        clientinfo = param(7)
        sInfoClass = param(8)
        ' The terminal id is the fixed prefix followed by store and terminal, e.g. store "001" and
        ' terminal "02" give "41400102".
        terminalId = "414" & sMd & sSkj

        '创建卡购实体实例，并写入交易字段
        o_ColInfo = New KargoCardInfo

        o_ColInfo.MerchantId = mermant_id
        o_ColInfo.TerminalID = terminalId
        o_ColInfo.UPC = Mid(skj_ny, 1, 13)
        ' The transaction time is local time with milliseconds and the UTC offset.
        o_ColInfo.TransDate = Format(Date.Now, "yyyy-MM-ddTHH:mm:ss.fffzzz")
        ' The transaction id is the store code followed by the value from Tools.getRndNumber. It
        ' is reported on the receipt and stored in the log row.
        o_ColInfo.TransID = sMd & Tools.getRndNumber(8, 0)

        '应该是上次交易时存的TransID 资源有限这点后面想办法处理！
        o_ColInfo.CheckTransID = sMd & Tools.getRndNumber(8, 0)
        o_ColInfo.CardNo = Mid(skj_ny, 14, 19)

        myDB = New Mydb
        sql = ""
        Dim input_curentdate As String = Format(Date.Now, "yyyy年MM月dd日 HH:mm:ss")
        Try
            Call WriteFile(System.DateTime.Now.ToString() & "   正在激活->terminalid=" & o_ColInfo.TerminalID & " upc=" & o_ColInfo.UPC & " transid=" & o_ColInfo.TransID & " cardno=" & o_ColInfo.CardNo, "APP")
            myDB.OpenDBConnection()

            ' Store "ALL_" (any letter case) searches zsp0 by barcode alone; any other store is
            ' limited to its own rows in sc0. Single quotes are doubled so each value stays inside
            ' its SQL literal.
            If UCase(sMd) = "ALL_" Then
                sql = "select top 1 spno,longmc,lsj,bz from zsp0 where bz='" & o_ColInfo.UPC.Replace("'", "''") & "'"
            Else
                sql = "select top 1 spno,longmc,lsj,bz from sc0 where no1='" & sMd.Replace("'", "''") & "' and bz='" & o_ColInfo.UPC.Replace("'", "''") & "'"
            End If

            retData = GetZipDataTable(sql, myDB.Connection)
            da_kgf = ZipDbClass.DSClass.UnZipDataTable(retData) '把公司数据库中需要的卡信息读出来
            ' A missing table and an empty table get different ERR replies. No activation is
            ' attempted until a product row is found.
            If da_kgf Is Nothing Then
                Return System.Text.Encoding.Default.GetBytes("ERR:此卡在公司服务器不能被查询.")

            End If
            If da_kgf.Rows.Count <= 0 Then
                Return System.Text.Encoding.Default.GetBytes("ERR:此卡在公司服务器数据库不存在.")
            End If

            ' The face value comes from lsj through Val, so an empty or non-numeric price becomes
            ' 0 and activation is refused. This same amount later fills both the amount and je
            ' columns.
            o_ColInfo.Amount = Val(da_kgf.Rows(0).Item("lsj").ToString)
            If o_ColInfo.Amount <= 0 Then
                Return System.Text.Encoding.Default.GetBytes("ERR:此卡的面值是0不允许激活")


            End If

            ' longmc becomes the product name line on the receipt, and bz is printed on the
            ' barcode line.
            Skj_Name = da_kgf.Rows(0).Item("longmc").ToString
            SpBarCode = da_kgf.Rows(0).Item("spno").ToString
            ShangPiNameBySkj = da_kgf.Rows(0).Item("bz").ToString
            input_curentdate = Format(Date.Now, "yyyy年MM月dd日 HH:mm:ss")

            If o_ColInfo Is Nothing Then Return System.Text.Encoding.Default.GetBytes("Ko 是个空")
            WriteFile_Bz(System.DateTime.Now.ToString & "---------------------------------------", "kargo_", "APP")
            WriteFile_Bz(System.DateTime.Now.ToString & "   第一次数据库访问完毕   terminalid=" & o_ColInfo.TerminalID & " upc=" & o_ColInfo.UPC & " transid=" & o_ColInfo.TransID & " cardno=" & o_ColInfo.CardNo, "kargo_", "APP")
            WriteFile_Bz(System.DateTime.Now.ToString & "   开始卡购激活   terminalid=" & o_ColInfo.TerminalID & " upc=" & o_ColInfo.UPC & " transid=" & o_ColInfo.TransID & " cardno=" & o_ColInfo.CardNo, "kargo_", "APP")
            ' Any result other than exactly "OK" is returned to the terminal as it stands, and no
            ' log row is written.
            sRet = o_ColInfo.reg_Card_SafeMode()
            WriteFile_Bz(System.DateTime.Now.ToString & sRet & "   卡购激活完毕!   terminalid=" & o_ColInfo.TerminalID & " upc=" & o_ColInfo.UPC & " transid=" & o_ColInfo.TransID & " cardno=" & o_ColInfo.CardNo, "kargo_", "APP")
            If sRet <> "OK" Then
                Return System.Text.Encoding.Default.GetBytes(sRet)
            End If
            WriteFile_Bz(System.DateTime.Now.ToString & "[" & sRet & "]   卡购激活完毕!   terminalid=" & o_ColInfo.TerminalID & " upc=" & o_ColInfo.UPC & " transid=" & o_ColInfo.TransID & " cardno=" & o_ColInfo.CardNo, "kargo_", "APP")

            '把激活的信息插入数据库记录
            sql = "insert into kargo_log (card_id,md,skj,sky,skj_ny,merchant_id,terminal_id,trans_id,amount,ctime,clientinfo,je) values "
            ' ReplaceExp fills the placeholders one at a time. Text values are quoted with their
            ' single quotes doubled, while amount and je are inserted as bare numbers. card_id
            ' receives the whole scanned code, and the skj_ny column receives the terminal date
            ' field.
            sql &= "('{card_id}','{md}','{skj}','{sky}','{skj_ny}','{merchant_id}','{terminal_id}','{trans_id}',{amount},'{ctime}','{clientinfo}',{je})"

            sql = ReplaceExp(sql, "{card_id}", skj_ny.Replace("'", "''"))
            sql = ReplaceExp(sql, "{md}", sMd.Replace("'", "''"))
            sql = ReplaceExp(sql, "{skj}", sSkj.Replace("'", "''"))
            sql = ReplaceExp(sql, "{sky}", sky.Replace("'", "''"))
            sql = ReplaceExp(sql, "{skj_ny}", sSkjNy.Replace("'", "''"))
            sql = ReplaceExp(sql, "{merchant_id}", o_ColInfo.MerchantId.Replace("'", "''"))
            sql = ReplaceExp(sql, "{terminal_id}", o_ColInfo.TerminalID.Replace("'", "''"))
            sql = ReplaceExp(sql, "{trans_id}", o_ColInfo.TransID.Replace("'", "''"))

            sql = ReplaceExp(sql, "{amount}", o_ColInfo.Amount.ToString) '因为返回的金额不正确
            sql = ReplaceExp(sql, "{je}", o_ColInfo.Amount.ToString)

            sql = ReplaceExp(sql, "{ctime}", ctime.Replace("'", "''"))
            sql = ReplaceExp(sql, "{clientinfo}", clientinfo.Replace("'", "''"))
            ' The insert runs only after activation has returned OK. An exception here still
            ' yields an ERR reply even though the card was already activated.
            RunSql(sql, myDB.Connection)

            ' The receipt text starts with "OK:". The braced tokens are sent as they stand and are
            ' not filled in by this method.
            sRet = "OK:"
            sRet = sRet & "门店:{xsuse.sc}电话:{para.tel}" & vbCrLf
            sRet = sRet & "地址:{para.address}" & vbCrLf
            sRet = sRet & "收款机:" & sSkj & "收款员:" & sky & vbCrLf
            sRet = sRet & "品名:" & Skj_Name & vbCrLf
            sRet = sRet & "条码:" & ShangPiNameBySkj & vbCrLf
            sRet = sRet & "面值" & o_ColInfo.Amount.ToString() & vbCrLf

            sRet = sRet & "激活卡号:" & o_ColInfo.CardNo & vbCrLf
            ' The activation time was captured after the product lookup, and the print time is
            ' taken now, so the two can differ.
            sRet = sRet & "激活时间:" & input_curentdate & vbCrLf
            sRet = sRet & "打印时间:" & Format(Date.Now, "yyyy年MM月dd日 HH:mm:ss") & vbCrLf
            sRet = sRet & "星桥交易号:" & o_ColInfo.TransID & vbCrLf
            sRet = sRet & "卡购商城在本店全新上市" & vbCrLf
            sRet = sRet & "您可以凭此小票访问" & vbCrLf
            sRet = sRet & "www.kargomall.cn/fapiao 申请开具发票" & vbCrLf
            sRet = sRet & vbCrLf
            sRet = sRet & vbCrLf
            sRet = sRet & vbCrLf
            sRet = sRet & vbCrLf
            WriteFile_Bz(System.DateTime.Now.ToString() & "   数据库写日志完毕,开始返回消息给收款机   terminalid=" & o_ColInfo.TerminalID & " upc=" & o_ColInfo.UPC & " transid=" & o_ColInfo.TransID & " cardno=" & o_ColInfo.CardNo, "Kargo_", "APP")
            WriteFile_Bz(System.DateTime.Now.ToString() & "---------------------------------------", "kargo_", "APP")
            Return System.Text.Encoding.Default.GetBytes(sRet)

        Catch ex As Exception
            ' The error reply carries the source, stack trace, outer message and, when present,
            ' the inner message and source. This lets the terminal show the full failure.
            sRet = "ERR:系统调用Active_Kargo 错误->"
            sRet &= "[错误源]" & ex.Source & vbCrLf
            sRet &= "[堆栈跟踪]" & ex.StackTrace & vbCrLf
            sRet &= "[1级错误描述]" & ex.Message & vbCrLf
            If ex.InnerException IsNot Nothing Then
                sRet &= "[2级错误描述]" & ex.InnerException.Message.ToString & vbCrLf
                If ex.InnerException.Source IsNot Nothing Then
                    sRet &= "[2级Source]" & ex.InnerException.Source.ToString & vbCrLf
                End If

            End If
            Return System.Text.Encoding.Default.GetBytes(sRet)
        Finally
            ' Every return inside the Try passes through here, so the connection is disposed on
            ' each path that opened it.
            myDB.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Finds a member by seek id. For the LANEND gateway the query is delegated to a parameter
    ''' object; otherwise it is answered from the local database as a compressed data set of member,
    ''' business and product tables.
    ''' </summary>
    Public Function GetSeekQVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte() Implements IService1.GetSeekQVip
        ' Nothing is the result on the local path when an exception is caught, because the Catch
        ' only writes to the log.
        GetSeekQVip = Nothing
        WriteFile("================================================================", "APP")
        WriteFile(sNo1 & " " & sSkj, "APP")
        WriteFile("----------------------------------------------------------------", "APP")
        WriteFile("[服务端进行Q模式会员查询]", "APP")
        Dim myDB As Mydb
        Dim dt_result, dt_lsplistGroup, dt_spgroupmx, dt_spgroupmx2, dt_vip_lw_lists, dt_vip_xz_lists, dt_vipYnewlists As DataTable
        Dim sPara As GetDataParaInfo


        Dim dsfanskp As DataSet
        '增加生成参数
        sPara = MakeSendParaInfo("LanEnd", "VIP," & sScanMode, "VIPCARD", sNo1, sSkj, "ONECARD", "", "", "", "", sGateWay)
        WriteFile("创建本地:OSendPara :" & sGateWay, "APP")
        ' Gateway names are compared without regard to case. A Nothing parameter object ends the
        ' call with Nothing before the dongle check.
        If UCase(sGateWay) = "LANEND" Then
            If sPara Is Nothing Then Return Nothing
            WriteFile("[Lanend 进行跳跃式连接]", "APP")
            Dim spara_vipdog As String = getVipDog(sNo1, sSky)
            If spara_vipdog = "NODOG" Then
                Return System.Text.Encoding.Default.GetBytes("VD") '发现您的会员信息关联着狗，但是没有插入卡狗;
            End If
            GetSeekQVip = sPara.GetSeekQVip(sScanMode, sNo1, sSkj, sSky, sSeekMode, sSeekId, sGateWay)

        Else

            '获取会员基础信息
            Dim ret As Object, s As String
            Dim sRet As String = "", sSaveTelSameVipSwitch As String, dsout As New DataSet
            ' The member check must return exactly "OK"; any other text becomes the reply before a
            ' connection is opened.
            sRet = checkCanUseVip(sNo1, sSky, sSkj)
            If sRet <> "OK" Then Return System.Text.Encoding.Default.GetBytes(sRet)


            myDB = New Mydb
            dt_vipYnewlists = Nothing : dt_result = Nothing : dt_lsplistGroup = Nothing : dt_vip_lw_lists = Nothing : dt_vip_xz_lists = Nothing
            dt_spgroupmx = Nothing : dt_spgroupmx2 = Nothing : ret = Nothing

            s = ""
            Try
                myDB.OpenDBConnection()

                ' Each Seek helper returns Nothing, which ends the call with Nothing, or a byte
                ' array, which is passed straight back as the reply. Any other result is used as a
                ' DataTable.
                ret = SeekPqId(sSeekId, myDB.Connection)
                If ret Is Nothing Then Return Nothing
                If ret.GetType Is GetType(Byte()) Then


                    Return ret
                End If
                dt_result = DirectCast(ret, DataTable)
                ' The pid is read from the first row of the member table. A blank pid gives the
                ' reply "ND".
                s = MicrocodeStrIoClass.GetS.CVT(dt_result.Rows(0).Item("pid"))
                If s.Trim = "" Then
                    Return System.Text.Encoding.Default.GetBytes("ND")
                End If
                ret = SeekYwGroup(s, myDB.Connection, "O")
                If ret Is Nothing Then Return Nothing
                If ret.GetType Is GetType(Byte()) Then


                    Return ret
                End If
                dt_lsplistGroup = DirectCast(ret, DataTable)
                ret = SeekYwLists(sScanMode, s, myDB.Connection, "O")
                If ret Is Nothing Then Return Nothing
                If ret.GetType Is GetType(Byte()) Then


                    Return ret
                End If
                dt_vipYnewlists = DirectCast(ret, DataTable)


                ' With seek mode TEL and a switch value other than exactly "Y", KillYw_List_By_Tel
                ' alters the business list before it is packed into the reply.
                sSaveTelSameVipSwitch = getVipTelCanSave(myDB.Connection)
                If UCase(sSeekMode) = "TEL" Then
                    If sSaveTelSameVipSwitch <> "Y" Then
                        KillYw_List_By_Tel(dt_vipYnewlists)
                    End If
                End If
                ' These two lists may come back as Nothing, in which case their tables are left
                ' out of the reply.
                dt_vip_lw_lists = SeekLwLists(s, myDB.Connection, "O")
                dt_vip_xz_lists = SeekXzLists(s, myDB.Connection, "O")
                ' The first two tables are copied so that dsfanskp can be disposed while the
                ' copies go into the reply as spgroupmx and spgroupmx2.
                dsfanskp = seekLySp(sNo1, dt_vipYnewlists, myDB.Connection)
                If dsfanskp IsNot Nothing Then
                    dt_spgroupmx = dsfanskp.Tables(0).Copy
                    dt_spgroupmx2 = dsfanskp.Tables(1).Copy
                    dsfanskp.Dispose()
                End If

                ' Tables are renamed so the reply always contains Vip_Pq_Lists, yw_group and
                ' yw_Lists; the other four tables appear only when they were found.
                With dsout
                    .DataSetName = "VipReturn"
                    dt_result.TableName = "Vip_Pq_Lists"
                    .Tables.Add(dt_result)
                    dt_lsplistGroup.TableName = "yw_group"
                    .Tables.Add(dt_lsplistGroup)
                    dt_vipYnewlists.TableName = "yw_Lists"
                    .Tables.Add(dt_vipYnewlists)
                    If dt_vip_lw_lists IsNot Nothing Then
                        dt_vip_lw_lists.TableName = "vip_lw_lists"
                        .Tables.Add(dt_vip_lw_lists)
                    End If
                    If dt_vip_xz_lists IsNot Nothing Then
                        dt_vip_xz_lists.TableName = "vip_xz_lists"
                        .Tables.Add(dt_vip_xz_lists)
                    End If

                    If dt_spgroupmx IsNot Nothing Then
                        dt_spgroupmx.TableName = "spgroupmx"
                        .Tables.Add(dt_spgroupmx)
                    End If
                    If dt_spgroupmx2 IsNot Nothing Then
                        dt_spgroupmx2.TableName = "spgroupmx2"
                        .Tables.Add(dt_spgroupmx2)
                    End If
                End With
                ' The data set is compressed before Finally disposes the tables, so the returned
                ' bytes do not depend on them.
                Return GetGzipBydataSet(dsout)


            Catch ex As Exception
                ' Exceptions are only logged here, so the caller receives Nothing with no error
                ' text.
                WriteFile("【GetZVip End】" & vbCrLf & ex.Message, "APP")
                If ex.InnerException IsNot Nothing Then
                    WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
                End If
            Finally
                If myDB IsNot Nothing Then
                    myDB.CloseDBConnection()
                    myDB.Dispose()
                End If
                ' Each table is disposed after compression, whether or not it was added to dsout.
                If dt_result IsNot Nothing Then dt_result.Dispose()
                If dt_lsplistGroup IsNot Nothing Then dt_lsplistGroup.Dispose()
                If dt_vipYnewlists IsNot Nothing Then dt_vipYnewlists.Dispose()
                If dt_vip_lw_lists IsNot Nothing Then dt_vip_lw_lists.Dispose()
                If dt_vip_xz_lists IsNot Nothing Then dt_vip_xz_lists.Dispose()
                If dt_spgroupmx IsNot Nothing Then dt_spgroupmx.Dispose()
                If dt_spgroupmx2 IsNot Nothing Then dt_spgroupmx2.Dispose()
            End Try
        End If
    End Function

End Class


End Namespace
