Imports System.ComponentModel.Composition.Hosting
Imports System.Data.Common
Imports System.Deployment.Application
Imports System.Runtime.InteropServices
Imports System.ServiceModel.Channels
Imports System.Transactions
Imports AccessShared
Imports MidaviaShared
Imports Ini22.MidaviaIniClass
Imports Midavia.UU
Imports WcfClientClass
Imports WcfCodsV2.MyWcf
Imports WcfClientClassV2
Imports VIP.Vip
Imports Ini

Namespace MyWcf
 Partial Public Class WcfCods
      Implements WcfClientClass.IService1, IDisposable '实现接口

  ''' <summary>
  ''' Registers the caller in the shared Clients registry, then broadcasts a login notice carrying
  ''' the caller's address. Any failure, including one from the registry or the notice, is rethrown
  ''' as an ApplicationException that keeps the original message and inner exception.
  ''' </summary>
  Public Sub Join(ByVal MeInfo As ClientInfoBase) Implements IService1.Join
   Try
    ' The callback channel is the duplex path back to this caller. It is stored with the client so
    ' the service can push messages to the caller later, outside this call.
    Dim myCallback As WcfClientClass.IServiceCallBack = OperationContext.Current.GetCallbackChannel(Of WcfClientClass.IServiceCallBack)()
    ' Clients is shared by every session, so additions, removals and snapshots all lock on the
    ' same object.
    SyncLock Clients
     Clients.AddClient(MeInfo, myCallback, OperationContext.Current.Channel)
    End SyncLock
    Dim mps As MessageProperties = OperationContext.Current.IncomingMessageProperties
    Dim rmep As RemoteEndpointMessageProperty

    ' Calls over the net.pipe transport come from the same machine, so a fixed "LocalHost" address
    ' and port 0 are used instead of reading the remote endpoint property. The scheme is compared
    ' case-insensitively.
    If UCase(mps.Via.Scheme) = UCase("NET.PIPE") Then
     rmep = New RemoteEndpointMessageProperty("LocalHost", 0)
    Else
     rmep = mps(RemoteEndpointMessageProperty.Name)
    End If
    ' The notice text holds the user id, user name, address and port. The joining user's id is
    ' passed as the first argument to SendToCods.
    Me.SendToCods(MeInfo.UserId, "【系统通知】" & MeInfo.UserId & " " & MeInfo.UserName & "已经登陆成功!!【" & rmep.Address.ToString & " " & rmep.Port.ToString & " 】")

   Catch ex As Exception
    Throw New ApplicationException(ex.Message, ex)
   Finally

   End Try
  End Sub
  ''' <summary>
  ''' Drops the client with this id from the registry under the shared lock. It behaves exactly like
  ''' CodsLeave.
  ''' </summary>
  Public Sub FishLeave(ByVal sId As String) Implements IService1.FishLeave
   SyncLock Clients
    Clients.RemoveClient(sId)
   End SyncLock
  End Sub
  Public Sub CodsLeave(ByVal sId As String) Implements IService1.CodsLeave
   SyncLock Clients
    Clients.RemoveClient(sId)
   End SyncLock
  End Sub
  ''' <summary>
  ''' Returns a fixed string whatever the service state, so callers can use it to confirm the
  ''' service answers.
  ''' </summary>
  Function test() As String Implements IService1.test

   Return "My is Cods"

  End Function

  Public Sub ClientItemAdded()
  End Sub
  Public Function GetAllUser() As System.Collections.Generic.List(Of WcfClientClass.ClientInfoBase) Implements IService1.GetAllUser
   SyncLock Clients ' a copy: the reply is written after the lock, while other calls may join or leave
    Return New List(Of WcfClientClass.ClientInfoBase)(Clients.Items)
   End SyncLock
  End Function

  ''' <summary>
  ''' A heartbeat that moves the previous LastTime into PrevTime and stamps LastTime with the
  ''' current time. After two calls, PrevTime holds the first call's time and LastTime the second's.
  ''' Unknown ids are ignored, and the registry is read without taking the Clients lock.
  ''' </summary>
  Public Sub ImAlive(ByVal sId As String) Implements IService1.ImAlive
   Dim oMe As ClientInfoBase = Clients.GetInfoByUserId(sId)
   If oMe IsNot Nothing Then oMe.PrevTime = oMe.LastTime : oMe.LastTime = Date.Now
  End Sub


#Region " IDisposable Support "

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
   ' disposedValue makes repeated Dispose calls harmless. No resources are released in either
   ' branch.
   If Not Me.disposedValue Then
    If disposing Then
    End If
   End If
   Me.disposedValue = True
  End Sub

  ' Visual Basic 添加此代码是为了正确实现可处置模式。
  Public Sub Dispose() Implements IDisposable.Dispose
   ' 不要更改此代码。请将清理代码放入上面的 Dispose(ByVal disposing As Boolean) 中。
   Dispose(True)
   ' Tells the garbage collector not to run a finalizer for this object, since disposal has
   ' already happened.
   GC.SuppressFinalize(Me)
  End Sub
#End Region

#Region "Sql代码!!!"


  ''' <summary>
  ''' Returns Nothing, so callers of this operation receive no data.
  ''' </summary>
  Public Function GetDsetBytes() As Byte() Implements IService1.GetDsetBytes

   Return Nothing

  End Function

  ''' <summary>
  ''' GetDset
  ''' </summary>
  Public Function GetDset() As DataSet Implements IService1.GetDset

   Return Nothing

  End Function


#End Region
#Region "Update何升级相关函数"
  Public Sub UpdateOk(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sMessage As String, ByVal sGateWay As String) Implements IService1.UpdateOk
   Dim sLocalFile As String
   Dim sUpdateBase As String
   Dim sTime As String

   sTime = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
   Try
    ' GetFullPath resolves any ".." in sMode before the prefix check. For example, sMode "..\x"
    ' resolves outside Update\SeaPos\, so the check fails and the call only logs and returns.
    sUpdateBase = System.IO.Path.GetFullPath(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Update\SeaPos\")
    sLocalFile = System.IO.Path.GetFullPath(sUpdateBase & sMode & "\update.Ini")
    If Not sLocalFile.StartsWith(sUpdateBase, StringComparison.OrdinalIgnoreCase) Then
     WriteFile("写升级信息!!" & sMode, "APP")
     Exit Sub
    End If
    MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sLocalFile, "Update", sNo1 & "_" & sSkj, sMessage & "(" & sTime & ")")
   Catch ex As Exception
    WriteFile("写升级信息!!" & ex.Message, "APP")
   End Try

  End Sub

  ''' <summary>
  ''' Only an update id of "POS", in any letter case, produces version data. Every other id returns
  ''' Nothing.
  ''' </summary>
  Public Function CheckVer(ByVal sNo1 As String, ByVal sUpdateId As String, ByVal sGateway As String) As Byte() Implements IService1.CheckVer
   If UCase(sUpdateId) = "POS" Then
    Return CheckLocalVer(sNo1)
   End If
   Return Nothing
  End Function
  ''' <summary>
  ''' CheckVerDream2不在使用
  ''' </summary>
  Private Function CheckVerDream2(ByVal sNo1 As String, ByVal sUpdateId As String) As Byte()
   Dim aData As Byte()
   Dim sSetupFile As String
   Dim mDb As GetWcfDataSet.AccWcfData


   sSetupFile = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\Setup.Ini"

   mDb = New GetWcfDataSet.AccWcfData(sSetupFile, GetWcfDataSet.AccWcfData.SendMode.DTSet)

   ' Removing the handler before adding it ensures ServerSay is attached exactly once.
   RemoveHandler mDb.ServerSay, AddressOf ServerSay '事件
   AddHandler mDb.ServerSay, AddressOf ServerSay '事件
   Try
    WriteFile("版本检测!!", "APP")
    aData = mDb.CheckVerToWcfDream2(sNo1, sUpdateId)
   Catch ex As Exception
    WriteFile("版本检测!!" & ex.Message, "APP")
    If ex.InnerException IsNot Nothing Then
     WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
    End If
    ' The Finally block still runs after this return, so the client is closed on both the success
    ' path and the failure path.
    Return Nothing
   Finally

    mDb.CloseClient()
    mDb = Nothing
   End Try

   Return aData
  End Function
  ''' <summary>
  ''' Builds one reply covering four packages, in the form
  ''' "AUTORUN:ver:list;SEAPOS:ver:list;CODS:ver:list;LANEND:ver:list", with no trailing separator.
  ''' Each ver is empty unless the store is listed and the package's .Rar archive exists. Each list
  ''' is the raw SC value. For example, with SC "100-200", Ver "3.1", sNo1 "105" and the archive
  ''' present, the first part is "AUTORUN:3.1:100-200;".
  ''' </summary>
  Private Function CheckLocalVer(ByVal sNo1 As String) As Byte()
   Dim sRet As String = ""
   Dim sUpdatePath As String
   Dim sList As String
   Dim sAllVer As String

   sUpdatePath = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Update\SeaPos"
   sAllVer = ""
   sList = ""

   sRet = CheckisNewVer(sUpdatePath & "\AutoRun\Setup.Ini", sNo1)
   If My.Computer.FileSystem.FileExists(sUpdatePath & "\AutoRun\AutoRun.Rar") = False Then
    sRet = "" '有ver但是没有rar,不更新
   End If
   sList = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sUpdatePath & "\AutoRun\Setup.Ini", "SC", "SC", "")
   sAllVer = "AUTORUN:" & sRet & ":" & sList & ";"

   sRet = CheckisNewVer(sUpdatePath & "\SeaPos\Setup.Ini", sNo1)
   If My.Computer.FileSystem.FileExists(sUpdatePath & "\SeaPos\SeaPos.Rar") = False Then
    sRet = "" '有ver但是没有rar,不更新
   End If
   sList = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sUpdatePath & "\SeaPos\Setup.Ini", "SC", "SC", "")
   sAllVer = sAllVer & "SEAPOS:" & sRet & ":" & sList & ";"

   sRet = CheckisNewVer(sUpdatePath & "\CODS\Setup.Ini", sNo1)
   If My.Computer.FileSystem.FileExists(sUpdatePath & "\Cods\Cods.Rar") = False Then
    sRet = "" '有ver但是没有rar,不更新
   End If
   sList = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sUpdatePath & "\CODS\Setup.Ini", "SC", "SC", "")
   sAllVer = sAllVer & "CODS:" & sRet & ":" & sList & ";"

   sRet = CheckisNewVer(sUpdatePath & "\LANEND\Setup.Ini", sNo1)
   If My.Computer.FileSystem.FileExists(sUpdatePath & "\LANEND\LANEND.Rar") = False Then
    sRet = "" '有ver但是没有rar,不更新
   End If
   sList = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sUpdatePath & "\LANEND\Setup.Ini", "SC", "SC", "")
   sAllVer = sAllVer & "LANEND:" & sRet & ":" & sList
   ' The text is encoded with Encoding.Default, the system's default code page, so clients must
   ' decode it the same way.
   Return System.Text.Encoding.Default.GetBytes(sAllVer)

  End Function

  ''' <summary>
  ''' CheckisNewVer
  ''' </summary>
  Private Function CheckisNewVer(ByVal sVerSetupFile As String, ByVal sNo1 As String) As String
   ' Returns the package's Ver value only when its SC list is non-empty and includes sNo1.
   ' Otherwise it returns an empty string, which the caller reads as "no update".
   Dim sSc, sVer As String

   sSc = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sVerSetupFile, "SC", "SC", "")
   If sSc = "" Then
    Return ""
   End If

   If CheckInList(sSc, sNo1) Then
    sVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sVerSetupFile, "Ver", "Ver", "")
    Return sVer
   End If
   Return ""
  End Function
  ''' <summary>
  ''' SC lists are either "ALL" (any letter case), which matches every store, or comma-separated
  ''' items. Each item is a single number or an inclusive range "a-b". Val reads the leading numeric
  ''' part of each piece, so "07" matches "7".
  ''' </summary>
  Private Function CheckInList(ByVal sList As String, ByVal sIn As String) As Boolean
   Dim i As Integer, j As Integer
   Dim sListed() As String

   If UCase(sList) = "ALL" Then Return True

   Dim temp() As String = sList.Split(",")
   Dim temp2() As String = Nothing
   i = 0 : j = 0

   For Each sItem As String In temp
    '//解析-
    temp2 = sItem.Split("-")

    If temp2.Count > 1 Then
     i = Val(temp2(0))
     j = Val(temp2(1))

     ' Example: for the list "1,5-9" and sIn "7", the item "5-9" gives i=5 and j=9, and 7 falls
     ' within that range, so the result is True.
     If Val(sIn) >= i And Val(sIn) <= j Then
      Return True
     End If

    Else
     If Val(sIn) = Val(sItem) Then Return True
    End If
   Next

   Return False
  End Function
#End Region
#Region "VIP规划"

  ''' <summary>
  ''' For the LANEND gateway, the request is forwarded through a relay object, and the local device
  ''' id is filled in when none is given. Otherwise the dog id must pass checkDogId against
  ''' setup\Dog.Ini before the card's kl column is updated. The method returns "OK", an error text,
  ''' or the exception message.
  ''' </summary>
  Public Function changeVipPassword(ByVal sNo1 As String,
                                    ByVal sSkj As String,
                                    ByVal sSky As String,
                                    ByVal sCardId As String,
                                    ByVal sNewPassword As String,
                                    ByVal sGateway As String,
                                    ByVal sDogId As String,
                                    ByVal sInfo() As String) As String Implements IService1.changeVipPassword
   Dim sRet As String = "ERR"
   Dim pse As GetDataParaInfo
   Dim sql As String, sb As String
   Dim sDogRet As String
   '//先检测Dog是否注册
   Dim sDogFile As String, db As Mydb

   If UCase(sGateway) = "LANEND" Then
    pse = MakeSendParaInfo("LanEnd", "VIP,CHGPASSWORD", "VIPCARD", sNo1, sSkj, "VIPCHGPASSWORD", "", "", "", "", sGateway)
    If pse Is Nothing Then
     changeVipPassword = "创建GetDataParaInfo类型出错!"
     Exit Function
    End If
    WriteFile("[Lanend 进行跳跃式连接]", "APP")
    If sDogId.Trim = "" Then sDogId = GetWcfDataSet.Dog.getDogId()
    sRet = pse.changeVipPassword(sNo1, sSkj, sSky, sCardId, sNewPassword, sGateway, sDogId, sInfo)
    changeVipPassword = sRet
   Else
    sDogFile = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "setup\Dog.Ini"
    sDogRet = Me.checkDogId(sDogId, sDogFile, sNo1, sSkj)
    If sDogRet <> "OK" Then '//检测不通过
     Me.WriteFile("Vip更改密码:" & sNo1 & " " & sCardId & " " & sSkj & " " & sSky & ":Dog没注册...[" & sDogId & "]" & Date.Now.ToString, "APP")
     Return "安全设备没有注册!!"
    End If

    db = New Mydb()
    ' Single quotes are doubled so the card id and password stay inside their SQL string literals.
    sb = "update card set kl='" & Replace(sNewPassword, "'", "''") & "' where id='" & Replace(sCardId, "'", "''") & "'"

    Try
     db.OpenDBConnection()
     Me.RunSql(sb, db.Connection)
     Return "OK"
    Catch ex As Exception
     ' On failure the connection is closed before logging. The Finally block disposes db on every
     ' path.
     db.CloseDBConnection()
     Me.WriteFile("【VipSubJhDh】" & vbCrLf & ex.Message, "APP")
     Return ex.Message
    Finally
     If Not db Is Nothing Then
      db.Dispose()
     End If
    End Try
   End If

   ' Only the LANEND branch reaches this line, so it returns the forwarded result.
   Return sRet

  End Function

  ''' <summary>
  ''' VIP积分兑换!!
  ''' </summary>
  Public Function VipSubJfDh(ByVal sGateWay As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sNy As String, ByVal sOnlyid As String, ByVal oPara As Byte(), ByVal oSub As Byte()) As String Implements IService1.VipSubJfDh
   ' Redeems VIP points. LANEND requests are forwarded. Local requests unpack the redemption rows,
   ' check that the card's jfds balance covers the summed usejf, write one record per row and then
   ' a header, all inside a single transaction.
   Dim sRet As String = "ERR"
   Dim pse As GetDataParaInfo
   Dim db As Mydb
   Dim dPara As DataTable, dSub As DataTable, dHis As DataTable, dVip As DataTable
   Dim sVipId As String, sHisId As String
   Dim cJf As Decimal = 0, cJfAll As Decimal = 0, cTmpJf As Decimal = 0, cAFjf As Decimal, cBFjf As Decimal
   Dim sIntegralId As String, sCodsId As String

   If UCase(sGateWay) = "LANEND" Then
    pse = MakeSendParaInfo("LanEnd", "VIP,SUB", "VIPCARD", sNo1, sSkj, "Sub", "", "", "", "", sGateWay)
    If pse Is Nothing Then Return "创建GetDataParaInfo类型出错!"
    WriteFile("[Lanend 进行跳跃式连接]", "APP")
    sRet = pse.VipSubJfDh(sGateWay, sNo1, sSkj, sSky, sNy, sOnlyid, oPara, oSub)
    Return sRet
   End If

   db = New Mydb()

   '//解压数据
   dSub = UnZipDataTable(oSub)
   ' The unpacked table's TableName carries the card id that the rows belong to.
   sVipId = dSub.TableName
   dVip = Nothing
   cJf = 0 : cJfAll = 0 : cTmpJf = 0
   sIntegralId = ""

   Try
    db.OpenDBConnection()
    ' The transaction is opened explicitly on this connection, so every early return below issues
    ' ROLLBACK first. Leaving one out would keep the transaction open on the connection.
    Me.RunSql("BEGIN TRANSACTION", db.Connection)

    dVip = Me.GetDataTable("SELECT id,mid,mc,bzje,syje,jfds,bzcs,sycs,tje,tjf FROM card where id='" & Replace(sVipId, "'", "''") & "'", db.Connection)
    If dVip Is Nothing Then
     Me.RunSql("ROLLBACK", db.Connection)
     Return "没有发现这个会员信息!!Nothing"
    End If
    If dVip.Rows.Count <= 0 Then
     Me.RunSql("ROLLBACK", db.Connection)
     Return "没有发现这个会员信息!!RowCount"
    End If

    '//***看够不够
    cJfAll = 0
    For Each R As DataRow In dSub.Rows
     ' Null usejf values count as zero. For example, rows of 30, null and 20 total 50. A jfds
     ' balance of 40 would then be rejected at the check below.
     cJfAll += IIf(IsDBNull(R("usejf")), 0, R("usejf"))
    Next
    cTmpJf = IIf(IsDBNull(dVip.Rows.Item(0).Item("jfds")), 0, dVip.Rows.Item(0).Item("jfds"))
    If cTmpJf < cJfAll Then
     Me.RunSql("ROLLBACK", db.Connection)
     Return "剩余积分不足!请查询剩余积分数,如有疑问请致电公司!!"
    End If


    '//**写剩余行的DH
    For Each R As DataRow In dSub.Rows
     Me.makeJfDhInsert(sNy, sNo1, sSkj, sSky, sOnlyid, R, dVip.Rows.Item(0), db.Connection)
    Next

    '//**写头DH
    dVip = Me.GetDataTable("SELECT id,mid,mc,bzje,syje,jfds,bzcs,sycs,tje,tjf FROM card where id='" & Replace(sVipId, "'", "''") & "'", db.Connection)
    If dVip IsNot Nothing Then
     If dVip.Rows.Count > 0 Then
      Me.makeJfdhInsertH(sNy, sOnlyid, dVip.Rows.Item(0), db.Connection)
     End If
    End If

    Me.RunSql("commit", db.Connection)
    Return "OK"

   Catch ex As Exception
    ' Any exception rolls back all inserts made so far, and the message is returned to the caller
    ' instead of "OK".
    Me.RunSql("ROLLBACK", db.Connection)
    db.CloseDBConnection()
    Me.WriteFile("【VipSubJhDh】" & vbCrLf & ex.Message, "APP")
    Return ex.Message
   Finally
    If Not db Is Nothing Then
     db.Dispose()
    End If
   End Try
  End Function
  ''' <summary>
  ''' Returns "OK" without issuing any SQL, so the header step currently writes nothing.
  ''' </summary>
  Private Function makeJfdhInsertH(ByVal sNy As String, ByVal sOnlyid As String, ByVal dVipRow As DataRow, ByVal dCon As SqlClient.SqlConnection)
   Dim sql As String = ""
   Return "OK"
  End Function

#End Region
 End Class
End Namespace
