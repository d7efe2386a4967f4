#Region "Imports"
Imports System
Imports System.ServiceModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Web
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Microsoft.VisualBasic
Imports System.Math


Imports System.ServiceModel.Web

Imports System.Data.SqlClient.SqlConnection

#End Region
Namespace MyWcf
    Partial Public Class WcfCods
        Implements WcfClientClass.IService1
        Implements IDisposable

#Region "会员充值服务"
        ''' <summary>
        ''' Records a JE (amount), CS (count) or JF (points) charge on a membership card. It returns
        ''' error text, "NODOG", or "OK:before,amount,after,onlyid". The checks run in order:
        ''' gateway relay, cashier permission, zero amount, card existence, negative-balance guard,
        ''' then password limits by store and cashier; after that a bccard row is inserted inside a
        ''' transaction. This method calls neither CanFillFs nor checkJeBs, and it never reads sNy.
        ''' </summary>
        Public Function VipFillV2(sMode As String, sNy As String, sNo1 As String, sSkj As String, sSky As String, sId As String, sPassword As String, nJe As Decimal, sInfo As String, sGateWay As String) As String Implements WcfClientClass.IService1.VipFillV2
            Dim sql As String = ""
            Dim nYe As Decimal = 0, nOldJe As Decimal = 0
            ' With LANEND the call is relayed to the VipFill of the object built by
            ' MakeSendParaInfo, with the getVipDog value in the position where sSky was received.
            ' A "NODOG" answer ends the call.
            If UCase(sGateWay) = "LANEND" Then
                Dim sipara As GetDataParaInfo
                sipara = MakeSendParaInfo("LanEnd", "VIP,SUB", "VIPCARD", sNo1, sSkj, "Sub", "", "", "", "", sGateWay)
                If sipara Is Nothing Then
                    Return "制作参数类错误!(GetDataParaInfo)"
                End If
                WriteFile("[Lanend 进行跳跃式连接]", "APP")
                Dim sDogno As String
                sDogno = getVipDog(sNo1, sSky)
                If sDogno = "NODOG" Then
                    Return "NODOG"
                End If
                sql = sipara.VipFill(sMode, sNo1, sSkj, sDogno, sId, sPassword, nJe, sInfo, sGateWay)
                Return sql
            End If
            Dim sResult As String
            sResult = checkCanUseVip(sNo1, sSky, sSkj)
            ' Any text from checkCanUseVip other than "OK" is returned as the refusal.
            If sResult = "OK" Then
            Else
                Return sResult
            End If
            If nJe = 0 Then
                Return "此充值服务器拒绝[0]的充值!!"
            End If
            ' sqlText doubles single quotes in values placed inside SQL string literals and
            ' returns Nothing unchanged.
            Dim sqlText As Func(Of String, String) = Function(v As String) If(v Is Nothing, v, v.Replace("'", "''"))
            Dim dbHelper As Mydb = New Mydb()
            Dim bOk As Boolean = True
            Try
                dbHelper.OpenDBConnection()
                '  如果是负数抵消,需要 计算抵消的金额对不对
                If nJe < 0 Then
                End If
                Dim sqlstr As String = ""
                Dim sret2 As String = ""
                Dim dt As DataTable = Nothing
                Dim dt2 As DataTable
                '#######################################################
                '######     第一步 : 验证卡是否存在,为下面工作打伏笔
                sqlstr = "select top 1 'Y' from card where id='" & sqlText(sId) & "'"
                ' The existence test gives a missing card its own message before the full row is
                ' read for the name and the balances.
                sret2 = RunOneOne(sqlstr, "V", dbHelper.Connection)
                If sret2 <> "Y" Then
                    Return "此会员卡不存在!!"
                End If
                dt = GetDataTable("select id,mc,bzje,syje,bzcs,sycs,ywid,jfds from card where id='" & sqlText(sId) & "'", dbHelper.Connection)
                If dt Is Nothing Then
                    Return "会员卡数据集空"
                End If
                If dt.Rows.Count <= 0 Then
                    Return "会员卡数据集为0,此会员卡不存在!!"
                End If
                '######     第二步 : 验证密码收款员 充值权限
                '  7月12日,2017年,修改, 增加了充积分的功能
                If UCase(sMode) = "JE" Then
                    ' The password is matched against gmpara para1. JE takes its limit from para2,
                    ' CS from para3, and JF uses a fixed 1000. Any other sMode leaves sqlstr
                    ' holding the card existence query; its result has no md column, so the later
                    ' read throws into the outer handler.
                    sqlstr = "select top 1 isnull(para2,'') as maxje,para4 as md,para5 as sky from gmpara where id='FILLVIP' and para1='" & sqlText(sPassword) & "'"
                End If
                If UCase(sMode) = "CS" Then
                    sqlstr = "select top 1 isnull(para3,'') as maxje,para4 as md,para5 as sky from gmpara where id='FILLVIP' and para1='" & sqlText(sPassword) & "'"
                End If
                If UCase(sMode) = "JF" Then
                    sqlstr = "select top 1 1000 as maxje,para4 as md,para5 as sky from gmpara where id='FILLVIPJF' and para1='" & sqlText(sPassword) & "'"
                End If
                '' 第三步 : 看下是否会造成负数,如果当前字段是负数,则使充值额度为0,可以充正数不能充负数
                If nJe < 0 Then
                    ' A negative amount may not take the current value below zero. With 20 points
                    ' and nJe -30 the sum is -10 and the charge is refused.
                    Dim nOlderNum As Decimal = 0.00
                    Select Case UCase(sMode)
                        Case "JF"
                            nOlderNum = CDec(Val(dt.Rows(0).Item("jfds").ToString()))
                            If (nJe + nOlderNum) < 0 Then
                                Return "负数充值太大造成【积分】为负数!!"
                            End If
                        Case "CS"
                            nOlderNum = CDec(Val(dt.Rows(0).Item("sycs").ToString()))
                            If (nJe + nOlderNum) < 0 Then
                                Return "负数充值太大造成【剩余次数】为负数!!"
                            End If
                        Case "JE"
                            nOlderNum = CDec(Val(dt.Rows(0).Item("syje").ToString()))
                            If (nJe + nOlderNum) < 0 Then
                                Return "负数充值太大造成【剩余金额】为负数!!"
                            End If
                    End Select
                End If
                '' 第四步 : 验证收款员和充值密码看下是否在本店可以充值
                Dim nLimitje As Decimal = 0.00
                ' The password row must exist, its md list must accept the store, its sky list
                ' must accept the full sSky string, and its limit must be positive.
                dt2 = GetDataTable(sqlstr, dbHelper.Connection)
                If dt2 Is Nothing Then
                    Return "密码数据集(空),密码验证失败!"
                End If
                If dt2.Rows.Count <= 0 Then
                    Return "密码数据集(0),密码验证失败!"
                End If
                '###########################################################
                '######    完成验证工作
                '###########################################################
                If Not CheckInList(dt2.Rows(0).Item("md"), sNo1) Then
                    Return "您所在的门店不允许充值!"
                End If
                If Not CheckInList(dt2.Rows(0).Item("sky"), sSky) Then
                    Return "您使用的收款员不允许充值"
                End If
                ' An empty limit gives Val 0 and is read as withdrawn. A positive nJe above the
                ' limit is refused, while a negative one always passes here.
                nLimitje = CDec(Val(dt2.Rows(0).Item("maxje")))
                If nLimitje <= 0 Then
                    Return "此密码的充值权限已经被取消!!"
                End If
                If nJe > nLimitje Then
                    Return "此密码最大充值为(" & nLimitje.ToString() & ")已经超出充值范围"
                End If
                '###########################################################
                '######    开始工作
                '###########################################################
                '###########################################################
                Dim sUp As String = ""
                Dim sInsert As String = ""
                Dim sMode_VipBccard As String = ""
                Dim sMode_value As String = ""
                Dim sNy_value As String = ""
                Dim sNowje As String = ""
                Dim sMid As String = ""
                ' The card's mid is copied into the log row.
                sMid = RunOneOne("select top 1 mid from card  where id='" & sqlText(sId) & "'", "V", dbHelper.Connection)
                '######              开始 Update 卡的金额
                If UCase(sMode) = "JE" Then
                    sUp = "update card set bzje=bzje+(" & nJe.ToString & "),syje=syje+(" & nJe.ToString & ") where id='" & sqlText(sId) & "'"
                    '    增加这个原因是当时 _IF型 通讯的有BUG,查不到卡,查到卡就回复,现在被修改了,可以不用了,但是不管多恶心
                    nOldJe = CDec(Val(RunOneOne("select top 1 syje from card  where id='" & sqlText(sId) & "'", "N", dbHelper.Connection)))
                    sMode_VipBccard = "JE"
                    sMode_value = "Syje"
                End If
                If UCase(sMode) = "CS" Then
                    sUp = "update card set bzcs=bzcs+(" & nJe.ToString & "),sycs=sycs+(" & nJe.ToString & ") where id='" & sqlText(sId) & "'"
                    nOldJe = CDec(Val(RunOneOne("select top 1 sycs from card  where id='" & sqlText(sId) & "'", "N", dbHelper.Connection)))
                    sMode_VipBccard = "CS"
                    sMode_value = "Sycs"
                End If
                ' 7月1号, 增加此行
                If UCase(sMode) = "JF" Then
                    sUp = "update card set Jfds=Jfds+(" & nJe.ToString & ") where id='" & sqlText(sId) & "'"
                    nOldJe = CDec(Val(RunOneOne("select top 1 Jfds from card  where id='" & sqlText(sId) & "'", "N", dbHelper.Connection)))
                    sMode_VipBccard = "JF"
                    sMode_value = "Jfds"
                End If
                ' 7月7日,修复没有 时间部分的问题
                sNy_value = Format(DateTime.Now, "yyyy-MM-dd")
                Dim sChgdate As String = ""
                Dim sChgtime As String = ""
                sChgdate = Format(DateTime.Now, "yyyy-MM-dd")
                sChgtime = Format(DateTime.Now, "HH:mm:ss")
                Dim sIcNo As String = ""
                Dim sMode_fillMode As String = ""
                ' sSky is cut to its first comma-separated part here, after it has already been
                ' matched in full against the sky list.
                sSky = sSky.Split(",")(0)  '抽出单员名称
                Dim gOnly As Guid = Guid.NewGuid()
                Dim sOnlyid As String = gOnly.ToString()
                ' sInfo has the form "date;mode;value", and the first 10 characters of part one
                ' become ny. With three or more parts, mode "IC" and a non-blank value replace
                ' nOldJe; for "<date>;IC;120" and nJe 50, the row logs 120 and 170.
                If sInfo.Trim() <> "" Then
                    sNy_value = Mid(sInfo.Split(";")(0), 1, 10)
                    If (sInfo.Split(";").Length >= 3) Then
                        sMode_fillMode = sInfo.Split(";")(1)
                        sIcNo = sInfo.Split(";")(2)
                    End If
                End If
                If sMode_fillMode = "IC" Then
                    If sIcNo.Trim() <> "" Then
                        nOldJe = CDec(Val(sIcNo))
                    End If
                End If
                sInsert = "INSERT INTO dbo.bccard"
                sInsert = sInsert & "(No1,ny,sx,id,mid,mc,xz,syje,bcje,bchje,ctime,blr,czy,cs,ifdel,ifdelyy,onlyid,chgdate,chgtime,chgmode) values "
                ' Text tokens are quoted in the template and filled with sqlText-escaped values.
                ' syje, bcje and bchje stay unquoted and receive Decimal.ToString output, for
                ' example 30, 50 and 80.
                sInsert = sInsert & "('@no1@','@ny@',99,'@id@','@mid@','@mc@','@xz@',@syje@,@bcje@,@bchje@,'@ctime@','@blr@','@czy@',99,'N','@ifdelyy@','@onlyid@','@chgdate@','@chgtime@','E')"
                sInsert = ReplaceExp(sInsert, "@no1@", sqlText(sNo1))
                sInsert = ReplaceExp(sInsert, "@ny@", sqlText(sNy_value))
                sInsert = ReplaceExp(sInsert, "@id@", sqlText(sId))
                sInsert = ReplaceExp(sInsert, "@mid@", sqlText(sMid))
                sInsert = ReplaceExp(sInsert, "@mc@", sqlText(MicrocodeShared.MicrocodeStrIoClass.GetS.CVT(dt.Rows(0).Item("mc"))))
                sInsert = ReplaceExp(sInsert, "@xz@", sMode_VipBccard)
                '' 写入保存金额
                sInsert = ReplaceExp(sInsert, "@syje@", nOldJe.ToString())
                sInsert = ReplaceExp(sInsert, "@bcje@", nJe.ToString())
                Dim nFilledje As Decimal = nOldJe + nJe
                sNowje = nFilledje.ToString()
                sInsert = ReplaceExp(sInsert, "@bchje@", sNowje.ToString())
                sInsert = ReplaceExp(sInsert, "@ctime@", sChgtime)
                sInsert = ReplaceExp(sInsert, "@blr@", sqlText(sSkj))
                sInsert = ReplaceExp(sInsert, "@czy@", sqlText(sSky.Split(",")(0)))
                If sMode_fillMode = "IC" Then
                    sInsert = ReplaceExp(sInsert, "@ifdelyy@", "门店IC")
                Else
                    sInsert = ReplaceExp(sInsert, "@ifdelyy@", "门店充值")
                End If
                sInsert = ReplaceExp(sInsert, "@onlyid@", sOnlyid)
                sInsert = ReplaceExp(sInsert, "@chgdate@", sChgdate)
                sInsert = ReplaceExp(sInsert, "@chgtime@", sChgtime)
                Try
                    ' The transaction is started as T-SQL on the shared connection, so the insert
                    ' and the read that follows are committed or rolled back together.
                    RunSql("BEGIN TRANSACTION", dbHelper.Connection)
                    RunSql(sInsert, dbHelper.Connection)
                    '  ok!!
                    '   以上工作完成后,取出金额
                    If UCase(sMode) = "JE" Then
                        ' The value is read back after the insert and returned as the third field,
                        ' as in "OK:30,50,80,<onlyid>".
                        nYe = CDec(Val(RunOneOne("select top 1 syje from card  where id='" & sqlText(sId) & "'", "N", dbHelper.Connection)))
                    End If
                    If UCase(sMode) = "CS" Then
                        nYe = CDec(Val(RunOneOne("select top 1 sycs from card  where id='" & sqlText(sId) & "'", "N", dbHelper.Connection)))
                    End If
                    If UCase(sMode) = "JF" Then
                        nYe = CDec(Val(RunOneOne("select top 1 Jfds from card  where id='" & sqlText(sId) & "'", "N", dbHelper.Connection)))
                    End If
                    RunSql("commit", dbHelper.Connection)
                    Return "OK:" & nOldJe.ToString() & "," & nJe.ToString() & "," & nYe.ToString() & "," & sOnlyid.ToString()
                Catch ex As Exception
                    ' Failures inside the transaction are rolled back and logged. The caller gets
                    ' a fixed message without exception details.
                    RunSql("ROLLBACK ", dbHelper.Connection)
                    WriteFile("【VipFill】RunSql" & Chr(13) & Chr(10) & ex.Message(), "APP")
                    Return "充值发生错误!!(RunSql...)"
                End Try
            Catch ex As Exception
                ' Errors raised during validation or while building the SQL are logged and
                ' returned together with the exception message.
                WriteFile("【VipFill】" & Chr(13) & Chr(10) & ex.Message(), "APP")
                Return "充值错误!!发生在外围算法!" & Chr(13) & Chr(10) & ex.Message
            Finally
                ' Disposing in Finally releases the connection on every return made after it was
                ' opened.
                If dbHelper IsNot Nothing Then
                    dbHelper.Dispose()
                End If
            End Try

        End Function
#End Region

    End Class
End Namespace
