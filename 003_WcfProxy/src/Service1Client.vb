Option Strict On
Option Explicit On



''' <summary>
''' The duplex client of IService1: the callback object goes in through the InstanceContext, the
''' binding and address through the constructor. Each operation builds its request message and
''' hands back the result member of the response message.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
Partial Public Class Service1Client
    Inherits System.ServiceModel.DuplexClientBase(Of WcfProxy.IService1)
    
    ''' <summary>
    ''' The only constructor here. callbackInstance should wrap an object implementing the callback
    ''' contract, such as CallBack, while binding and remoteAddress fix how and where the channel
    ''' connects. Nothing is opened until the first operation is called.
    ''' </summary>
    Public Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, binding, remoteAddress)
    End Sub
    
    Public Function test() As String
        Dim inValue As WcfProxy.testRequest = New WcfProxy.testRequest()
        ' Every wrapper follows this pattern: it builds the request message from its arguments in
        ' order and calls the operation on Channel, which opens the client on first use. It then
        ' blocks until the response message returns. Faults and communication errors from the call
        ' reach the caller unchanged.
        Dim retVal As WcfProxy.testResponse = MyBase.Channel.test(inValue)
        Return retVal.testResult
    End Function
    
    Public Sub ImAlive(ByVal sId As String)
        Dim inValue As WcfProxy.ImAliveRequest = New WcfProxy.ImAliveRequest(sId)
        ' Operations with no result still wait for their response message, which is received and
        ' then dropped, so a server fault is still raised here.
        Dim retVal As WcfProxy.ImAliveResponse = MyBase.Channel.ImAlive(inValue)
    End Sub
    
    Public Sub WcfToWcf(ByVal sid As String, ByVal sMessage As String)
        Dim inValue As WcfProxy.WcfToWcfRequest = New WcfProxy.WcfToWcfRequest(sid, sMessage)
        ' As with ImAlive, the reply is awaited and discarded; both strings are passed through as
        ' given.
        Dim retVal As WcfProxy.WcfToWcfResponse = MyBase.Channel.WcfToWcf(inValue)
    End Sub
    
    Public Function FileLength(ByVal sPathBz As String, ByVal sBz As String, ByVal sFile As String) As Long
        Dim inValue As WcfProxy.FileLengthRequest = New WcfProxy.FileLengthRequest(sPathBz, sBz, sFile)
        ' Returns the length from the response as a Long; the three strings go into the request in
        ' parameter order.
        Dim retVal As WcfProxy.FileLengthResponse = MyBase.Channel.FileLength(inValue)
        Return retVal.FileLengthResult
    End Function
    
    Public Function DownloadFileBybyte(ByVal sPathBz As String, ByVal sbz As String, ByVal sFile As String, ByVal buffer As Long, ByVal lSeek As Long) As Byte()
        ' buffer and lSeek are forwarded as given, and the byte array in the response is returned
        ' directly. No splitting, looping or reassembly happens in this wrapper.
        Dim inValue As WcfProxy.DownloadFileBybyteRequest = New WcfProxy.DownloadFileBybyteRequest(sPathBz, sbz, sFile, buffer, lSeek)
        Dim retVal As WcfProxy.DownloadFileBybyteResponse = MyBase.Channel.DownloadFileBybyte(inValue)
        Return retVal.DownloadFileBybyteResult
    End Function
    
    Public Function GetDataAccessVer(ByVal sGetMode As String, ByVal sWcfInfo As String, ByVal sBz As String, ByVal sSc As String, ByVal sSkj As String, ByVal sMode As String, ByVal sLastNy As String, ByVal sLastTime As String, ByVal sParaVer As String, ByVal sStructureVer As String, ByVal sGateway As String) As Byte()
        ' The eleven strings are passed by position to the request constructor. Reordering
        ' parameters here or there sends values in the wrong fields with no error.
        Dim inValue As WcfProxy.GetDataAccessVerRequest = New WcfProxy.GetDataAccessVerRequest(sGetMode, sWcfInfo, sBz, sSc, sSkj, sMode, sLastNy, sLastTime, sParaVer, sStructureVer, sGateway)
        Dim retVal As WcfProxy.GetDataAccessVerResponse = MyBase.Channel.GetDataAccessVer(inValue)
        Return retVal.GetDataAccessVerResult
    End Function
    
    Public Function AcceptXs(ByVal dZipSet() As Byte, ByVal sWcfInfo As String, ByVal sBz As String, ByVal sSc As String, ByVal sSkj As String, ByVal sGateway As String) As Byte()
        ' The dZipSet byte array travels as is; any packing or unpacking of it happens outside
        ' this wrapper.
        Dim inValue As WcfProxy.AcceptXsRequest = New WcfProxy.AcceptXsRequest(dZipSet, sWcfInfo, sBz, sSc, sSkj, sGateway)
        Dim retVal As WcfProxy.AcceptXsResponse = MyBase.Channel.AcceptXs(inValue)
        Return retVal.AcceptXsResult
    End Function
    
    Public Function getServerDateTime(ByVal sMode As String, ByVal sNo1 As String, ByVal sSKJ As String, ByVal sInfo As String, ByVal sGateWay As String) As String
        Dim inValue As WcfProxy.getServerDateTimeRequest = New WcfProxy.getServerDateTimeRequest(sMode, sNo1, sSKJ, sInfo, sGateWay)
        ' Returns the result string exactly as the response carries it, with no parsing into a
        ' date value.
        Dim retVal As WcfProxy.getServerDateTimeResponse = MyBase.Channel.getServerDateTime(inValue)
        Return retVal.getServerDateTimeResult
    End Function
    
    Public Function VipSubJfDh(ByVal sGateWay As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sNy As String, ByVal sOnlyid As String, ByVal oPara() As Byte, ByVal oSub() As Byte) As String
        ' oPara and oSub are sent as raw byte arrays next to the identifying strings, and the
        ' reply is a string.
        Dim inValue As WcfProxy.VipSubJfDhRequest = New WcfProxy.VipSubJfDhRequest(sGateWay, sNo1, sSkj, sSky, sNy, sOnlyid, oPara, oSub)
        Dim retVal As WcfProxy.VipSubJfDhResponse = MyBase.Channel.VipSubJfDh(inValue)
        Return retVal.VipSubJfDhResult
    End Function
    
    Public Function VipJfDh(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, ByVal sInfo As String, ByVal sGateWay As String) As Byte()
        ' nJe is sent as a Decimal rather than as text. The result is a byte array, unlike
        ' VipFill, which takes the same nine arguments and returns a string.
        Dim inValue As WcfProxy.VipJfDhRequest = New WcfProxy.VipJfDhRequest(sMode, sNo1, sSkj, sSky, sId, sPassword, nJe, sInfo, sGateWay)
        Dim retVal As WcfProxy.VipJfDhResponse = MyBase.Channel.VipJfDh(inValue)
        Return retVal.VipJfDhResult
    End Function
    
    Public Sub UpdateOk(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sMessage As String, ByVal sGateWay As String)
        Dim inValue As WcfProxy.UpdateOkRequest = New WcfProxy.UpdateOkRequest(sMode, sNo1, sSkj, sSky, sMessage, sGateWay)
        ' Like ImAlive, the response is awaited and ignored.
        Dim retVal As WcfProxy.UpdateOkResponse = MyBase.Channel.UpdateOk(inValue)
    End Sub
    
    Public Function VipFill(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, ByVal sInfo As String, ByVal sGateWay As String) As String
        Dim inValue As WcfProxy.VipFillRequest = New WcfProxy.VipFillRequest(sMode, sNo1, sSkj, sSky, sId, sPassword, nJe, sInfo, sGateWay)
        Dim retVal As WcfProxy.VipFillResponse = MyBase.Channel.VipFill(inValue)
        Return retVal.VipFillResult
    End Function
    
    Public Function VipJzSub(ByVal sGateWay As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sNy As String, ByVal sLsh As String, ByVal sonlyid As String, ByVal oPara() As Byte, ByVal oSub() As Byte) As Byte()
        ' Same shape as VipSubJfDh with sLsh added, but the result comes back as bytes.
        Dim inValue As WcfProxy.VipJzSubRequest = New WcfProxy.VipJzSubRequest(sGateWay, sNo1, sSkj, sSky, sNy, sLsh, sonlyid, oPara, oSub)
        Dim retVal As WcfProxy.VipJzSubResponse = MyBase.Channel.VipJzSub(inValue)
        Return retVal.VipJzSubResult
    End Function
    
    Public Function GetSeekZVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
        ' This and the next three lookups take the same seven strings in the same order. They
        ' differ only in the operation invoked and its response type.
        Dim inValue As WcfProxy.GetSeekZVipRequest = New WcfProxy.GetSeekZVipRequest(sScanMode, sNo1, sSkj, sSky, sSeekMode, sSeekId, sGateWay)
        Dim retVal As WcfProxy.GetSeekZVipResponse = MyBase.Channel.GetSeekZVip(inValue)
        Return retVal.GetSeekZVipResult
    End Function
    
    Public Function GetSeekQVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
        Dim inValue As WcfProxy.GetSeekQVipRequest = New WcfProxy.GetSeekQVipRequest(sScanMode, sNo1, sSkj, sSky, sSeekMode, sSeekId, sGateWay)
        Dim retVal As WcfProxy.GetSeekQVipResponse = MyBase.Channel.GetSeekQVip(inValue)
        Return retVal.GetSeekQVipResult
    End Function
    
    Public Function GetZVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
        Dim inValue As WcfProxy.GetZVipRequest = New WcfProxy.GetZVipRequest(sScanMode, sNo1, sSkj, sSky, sSeekMode, sSeekId, sGateWay)
        Dim retVal As WcfProxy.GetZVipResponse = MyBase.Channel.GetZVip(inValue)
        Return retVal.GetZVipResult
    End Function
    
    Public Function GetQVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
        Dim inValue As WcfProxy.GetQVipRequest = New WcfProxy.GetQVipRequest(sScanMode, sNo1, sSkj, sSky, sSeekMode, sSeekId, sGateWay)
        Dim retVal As WcfProxy.GetQVipResponse = MyBase.Channel.GetQVip(inValue)
        Return retVal.GetQVipResult
    End Function
    
    Public Function CheckVer(ByVal sNo1 As String, ByVal sUpdateId As String, ByVal sGateway As String) As Byte()
        Dim inValue As WcfProxy.CheckVerRequest = New WcfProxy.CheckVerRequest(sNo1, sUpdateId, sGateway)
        Dim retVal As WcfProxy.CheckVerResponse = MyBase.Channel.CheckVer(inValue)
        Return retVal.CheckVerResult
    End Function
    
    ''' <summary>
    ''' sInfo is forwarded as a string array after the seven single strings, and the reply is a
    ''' plain string.
    ''' </summary>
    Public Function changeVipPassword(ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sCardId As String, ByVal sNewPassword As String, ByVal sGateway As String, ByVal sDogId As String, ByVal sInfo() As String) As String
        Dim inValue As WcfProxy.changeVipPasswordRequest = New WcfProxy.changeVipPasswordRequest(sNo1, sSkj, sSky, sCardId, sNewPassword, sGateway, sDogId, sInfo)
        Dim retVal As WcfProxy.changeVipPasswordResponse = MyBase.Channel.changeVipPassword(inValue)
        Return retVal.changeVipPasswordResult
    End Function
    
    Public Function GetPdInstSpxx(ByVal sGateway As String, ByVal iWs As Short, ByVal sIfBc As String, ByVal sValue As String, ByVal sNy As String, ByVal sBz As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal nPdsl As Decimal) As Byte()
        ' iWs stays a Short and nPdsl a Decimal in the request message, next to the eight strings.
        Dim inValue As WcfProxy.GetPdInstSpxxRequest = New WcfProxy.GetPdInstSpxxRequest(sGateway, iWs, sIfBc, sValue, sNy, sBz, sNo1, sSkj, sSky, nPdsl)
        Dim retVal As WcfProxy.GetPdInstSpxxResponse = MyBase.Channel.GetPdInstSpxx(inValue)
        Return retVal.GetPdInstSpxxResult
    End Function
    
    Public Function CheckAndRunMore(ByVal sGateWay As String, ByVal dTableBytes() As Byte) As Boolean
        ' CheckAndRunMore and RunSqlMore each take a gateway and one byte array. They return only
        ' the Boolean the response carries.
        Dim inValue As WcfProxy.CheckAndRunMoreRequest = New WcfProxy.CheckAndRunMoreRequest(sGateWay, dTableBytes)
        Dim retVal As WcfProxy.CheckAndRunMoreResponse = MyBase.Channel.CheckAndRunMore(inValue)
        Return retVal.CheckAndRunMoreResult
    End Function
    
    Public Function RunSqlMore(ByVal sGateway As String, ByVal dTableBytes() As Byte) As Boolean
        Dim inValue As WcfProxy.RunSqlMoreRequest = New WcfProxy.RunSqlMoreRequest(sGateway, dTableBytes)
        Dim retVal As WcfProxy.RunSqlMoreResponse = MyBase.Channel.RunSqlMore(inValue)
        Return retVal.RunSqlMoreResult
    End Function
    
    Public Function CheckAndRun(ByVal sGateWay As String, ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String) As Boolean
        ' All three SQL strings are sent unchanged in one request, and only a Boolean comes back
        ' to the caller.
        Dim inValue As WcfProxy.CheckAndRunRequest = New WcfProxy.CheckAndRunRequest(sGateWay, sSqlCheck, sSqlHaveRun, sSqlNoHaveRun)
        Dim retVal As WcfProxy.CheckAndRunResponse = MyBase.Channel.CheckAndRun(inValue)
        Return retVal.CheckAndRunResult
    End Function
    
    Public Function RunOneOneS(ByVal sGateWay As String, ByVal sSql As String, ByVal sMode As String) As String
        ' RunOneOneS and RunOneOne take the same three parameters and both return a string; they
        ' differ only in the operation called.
        Dim inValue As WcfProxy.RunOneOneSRequest = New WcfProxy.RunOneOneSRequest(sGateWay, sSql, sMode)
        Dim retVal As WcfProxy.RunOneOneSResponse = MyBase.Channel.RunOneOneS(inValue)
        Return retVal.RunOneOneSResult
    End Function
    
    Public Function RunOneOne(ByVal sGateWay As String, ByVal sSql As String, ByVal sMode As String) As String
        Dim inValue As WcfProxy.RunOneOneRequest = New WcfProxy.RunOneOneRequest(sGateWay, sSql, sMode)
        Dim retVal As WcfProxy.RunOneOneResponse = MyBase.Channel.RunOneOne(inValue)
        Return retVal.RunOneOneResult
    End Function
    
    Public Sub RunSql(ByVal sGateWay As String, ByVal sSql As String)
        Dim inValue As WcfProxy.RunSqlRequest = New WcfProxy.RunSqlRequest(sGateWay, sSql)
        ' Void operation: the response is received and dropped once it arrives.
        Dim retVal As WcfProxy.RunSqlResponse = MyBase.Channel.RunSql(inValue)
    End Sub
    
    Public Function GetDataSetByBytes(ByVal sGateWay As String, ByVal sSql As String, ByVal sTablenames() As String) As Byte()
        ' sTablenames is sent as an array with the SQL. The result comes back as a byte array,
        ' which the caller must decode.
        Dim inValue As WcfProxy.GetDataSetByBytesRequest = New WcfProxy.GetDataSetByBytesRequest(sGateWay, sSql, sTablenames)
        Dim retVal As WcfProxy.GetDataSetByBytesResponse = MyBase.Channel.GetDataSetByBytes(inValue)
        Return retVal.GetDataSetByBytesResult
    End Function
    
    Public Function GetDataTableByBytes(ByVal sGateWay As String, ByVal sSql As String) As Byte()
        ' Single-query counterpart of GetDataSetByBytes; its result also comes back as a byte
        ' array.
        Dim inValue As WcfProxy.GetDataTableByBytesRequest = New WcfProxy.GetDataTableByBytesRequest(sGateWay, sSql)
        Dim retVal As WcfProxy.GetDataTableByBytesResponse = MyBase.Channel.GetDataTableByBytes(inValue)
        Return retVal.GetDataTableByBytesResult
    End Function
    
    Public Sub KillLongWcfConnection(ByVal sGateWay As String)
        Dim inValue As WcfProxy.KillLongWcfConnectionRequest = New WcfProxy.KillLongWcfConnectionRequest(sGateWay)
        ' Like RunSql, this returns only after the response arrives and discards it.
        Dim retVal As WcfProxy.KillLongWcfConnectionResponse = MyBase.Channel.KillLongWcfConnection(inValue)
    End Sub
    
    Public Function CreateLongWcfConnection(ByVal sGateWay As String) As String
        Dim inValue As WcfProxy.CreateLongWcfConnectionRequest = New WcfProxy.CreateLongWcfConnectionRequest(sGateWay)
        ' Returns the string the response carries and nothing else.
        Dim retVal As WcfProxy.CreateLongWcfConnectionResponse = MyBase.Channel.CreateLongWcfConnection(inValue)
        Return retVal.CreateLongWcfConnectionResult
    End Function
End Class
