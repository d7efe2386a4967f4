Imports System.ServiceModel
Imports System.Data

''' <summary>
''' Exposes the server's operations over a duplex channel whose client side implements
''' IServiceCallBack. SessionMode.Allowed leaves it to the binding whether a session exists.
''' </summary>
<ServiceContract(CallbackContract:=GetType(IServiceCallBack), SessionMode:=SessionMode.Allowed)> _
Public Interface IService1
    ''' <summary>
    ''' Parameters written without ByVal are still passed by value, as ByVal is the Visual Basic
    ''' default, and WCF sends nothing back through them either way.
    ''' </summary>
    <OperationContract()> _
    Function getServerDateTime(ByVal sMode As String, sNo1 As String, sSKJ As String, sInfo As String, sGateWay As String) As String

    <OperationContract()> _
    Function VipSubJfDh(ByVal sGateWay As String, sNo1 As String, sSkj As String, sSky As String, ByVal sNy As String, ByVal sOnlyid As String, oPara() As Byte, oSub() As Byte) As String
    <OperationContract()> _
    Function VipJfDh(ByVal sMode As String, sNo1 As String, sSkj As String, sSky As String, ByVal sId As String, ByVal sPassword As String, nJe As Decimal, ByVal sInfo As String, sGateWay As String) As Byte()

    <OperationContract()> _
    Sub UpdateOk(ByVal sMode As String, ByVal sNo1 As String, sSkj As String, sSky As String, sMessage As String, sGateWay As String)

    <OperationContract()> _
    Function VipFill(ByVal sMode As String, ByVal sNo1 As String, sSkj As String, sSky As String, ByVal sId As String, ByVal sPassword As String, nJe As Decimal, ByVal sInfo As String, sGateWay As String) As String

    <OperationContract()> _
    Function VipFillV2(ByVal sMode As String, sNy As String, ByVal sNo1 As String, sSkj As String, sSky As String, ByVal sId As String, ByVal sPassword As String, nJe As Decimal, ByVal sInfo As String, sGateWay As String) As String

    <OperationContract()> _
    Function VipJzSub(ByVal sGateWay As String, sNo1 As String, sSkj As String, sSky As String, ByVal sNy As String, ByVal sLsh As String, ByVal sonlyid As String, oPara() As Byte, oSub() As Byte) As Byte()


    ''' <summary>
    ''' The four Vip lookup operations share one parameter list and all return Byte(); the layout of
    ''' that payload is set by the implementation.
    ''' </summary>
    <OperationContract()> _
    Function GetSeekZVip(ByVal sScanMode As String, ByVal sNo1 As String, sSkj As String, sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()

    <OperationContract()> _
    Function GetSeekQVip(ByVal sScanMode As String, ByVal sNo1 As String, sSkj As String, sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
    <OperationContract()> _
    Function GetZVip(ByVal sScanMode As String, ByVal sNo1 As String, sSkj As String, sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()
    <OperationContract()> _
    Function GetQVip(ByVal sScanMode As String, ByVal sNo1 As String, sSkj As String, sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte()

    ' '更新客户端
    <OperationContract()> _
    Function CheckVer(ByVal sNo1 As String, ByVal sUpdateId As String, ByVal sGateway As String) As Byte()

    <OperationContract()> _
    Function changeVipPassword(ByVal sNo1 As String, sSkj As String, sSky As String, ByVal sCardId As String, sNewPassword As String, sGateway As String, sDogId As String, sInfo() As String) As String
    <OperationContract()> _
    Function GetPdInstSpxx(ByVal sGateway As String, ByVal iWs As Short, ByVal sIfBc As String, ByVal sValue As String, ByVal sNy As String, ByVal sBz As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal nPdsl As Decimal) As Byte()
    ''' <summary>
    ''' CheckAndRunMore and RunSqlMore take their input as a byte array rather than as SQL strings.
    ''' </summary>
    <OperationContract()> _
    Function CheckAndRunMore(ByVal sGateWay As String, dTableBytes() As Byte) As Boolean
    <OperationContract()> _
    Function RunSqlMore(ByVal sGateway As String, ByVal dTableBytes() As Byte) As Boolean

    <OperationContract()> _
    Function CheckAndRun(ByVal sGateWay As String, ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String) As Boolean


    <OperationContract()> _
    Function RunOneOneS(ByVal sGateWay As String, ByVal sSql As String, ByVal sMode As String) As String

    <OperationContract()> _
    Function RunOneOne(ByVal sGateWay As String, ByVal sSql As String, ByVal sMode As String) As String

    <OperationContract()> _
    Sub RunSql(ByVal sGateWay As String, ByVal sSql As String)

    <OperationContract()> _
    Function GetDataSetByBytes(ByVal sGateWay As String, ByVal sSql As String, ByVal sTablenames As String()) As Byte()

    <OperationContract()> _
    Function GetDataTableByBytes(ByVal sGateWay As String, ByVal sSql As String) As Byte()

    <OperationContract()> _
    Sub KillLongWcfConnection(ByVal sGateWay As String)

    <OperationContract()> _
    Function CreateLongWcfConnection(ByVal sGateWay As String) As String

    ''' <summary>
    ''' Mode carries no OperationContract attribute, so it is not part of the service's wire
    ''' contract and is reachable only on the implementing object.
    ''' </summary>
    Property Mode As String

    ''' <summary>
    ''' These messaging operations are request-reply, so the caller waits until the server has
    ''' finished handling the message before continuing.
    ''' </summary>
    <OperationContract()> _
    Sub SendMessage(ByVal sid As String, ByVal sMessage As String)
    <OperationContract()> _
    Sub WcfToWcf(ByVal sid As String, ByVal sMessage As String)
    <OperationContract()> _
    Sub Monitor_Command(ByVal sId As String, ByVal sCommand As String, ByVal sMode As String)

    ''' <summary>
    ''' The returned Object is serialized by its runtime type, which the serializer must recognise,
    ''' or the reply fails.
    ''' </summary>
    <OperationContract()> _
    Function GetObjectValue(ByVal sId As String, ByVal sGet As String, ByVal sMode As String) As Object


    <OperationContract()> _
    Sub FishLeave(ByVal sId As String)

    <OperationContract()> _
    Sub CodsLeave(ByVal sId As String)

    <OperationContract()> _
    Sub SendToCods(ByVal sId As String, ByVal smessage As String)

    ''' <summary>
    ''' This operation is one-way, so the client gets neither a reply nor a fault from the server's
    ''' handling. IsTerminating False keeps the session open afterwards.
    ''' </summary>
    <OperationContract(IsOneWay:=True, IsTerminating:=False)> _
    Sub Join(ByVal MeInfo As ClientInfoBase)

    ''' <summary>
    ''' Request-reply, unlike Join, so the client learns of a failure.
    ''' </summary>
    <OperationContract(IsTerminating:=False)> _
    Sub ImAlive(ByVal sId As String)

    ''' <summary>
    ''' Returns the descriptive records only; the callback proxies and channels kept alongside them
    ''' are not part of ClientInfoBase.
    ''' </summary>
    <OperationContract()> _
    Function GetAllUser() As List(Of ClientInfoBase)

    <OperationContract()> _
    Function test() As String

    ' output:  返回 文件的实际大小
    <OperationContract()> _
    Function FileLength(ByVal sPathBz As String, ByVal sBz As String, ByVal sFile As String) As Long

    ' output:  以字节方式返回文件
    <OperationContract()> _
    Function DownloadFileBybyte(ByVal sPathBz As String, ByVal sbz As String, ByVal sFile As String, ByVal buffer As Long, ByVal lSeek As Long) As Byte()

    <OperationContract()> _
    Function GetData(ByVal sMode As String, ByVal sWcfId As String, ByVal sWcfName As String, ByVal sNo1 As String, ByVal sBz As String, ByVal sLastDate As String, ByVal sLastTime As String) As Byte()

    <OperationContract()> _
    Function GetDataAccessVer(ByVal sGetMode As String, ByVal sWcfInfo As String, ByVal sBz As String, ByVal sSc As String, ByVal sSkj As String, ByVal sMode As String, ByVal sLastNy As String, ByVal sLastTime As String, ByVal sParaVer As String, ByVal sStructureVer As String, sGateway As String) As Byte()

    <OperationContract()> _
    Function AcceptXs(ByVal dZipSet() As Byte, ByVal sWcfInfo As String, ByVal sBz As String, ByVal sSc As String, ByVal sSkj As String, sGateway As String) As Byte()

    <OperationContract()> _
    Function GetDataByWcf(ByVal sWcfMode As String, ByVal sMode As String, ByVal sWcfId As String, ByVal sWcfName As String, ByVal sNo1 As String, ByVal sBz As String, ByVal sLastDate As String, ByVal sLastTime As String) As Byte()

    '可以向客户端返回值的方法
    <OperationContract(IsOneWay:=False, IsTerminating:=False)> _
    Function GetDataByDset(ByVal sMode As String, ByVal sWcfId As String, ByVal sWcfName As String, ByVal sNo1 As String, ByVal sBz As String, ByVal sLastDate As String, ByVal sLastTime As String) As Byte()

    ''' <summary>
    ''' IsOneWay False and IsTerminating False here and below are the defaults, written out
    ''' explicitly.
    ''' </summary>
    <OperationContract(IsOneWay:=False, IsTerminating:=False)> _
    Function GetDsetBytes() As Byte()
    <OperationContract(IsOneWay:=False, IsTerminating:=False)> _
    Function GetDset() As DataSet

    ''' <summary>
    ''' Takes a list of XsBytes items and answers with an array of SendXsReturn, each pairing a file
    ''' name with a state string.
    ''' </summary>
    <OperationContract(IsOneWay:=False, IsTerminating:=False)>
    Function SendXs(ByVal WcfMode As String, ByVal nRetNum As Short, ByVal oXsByte As List(Of XsBytes), ByVal sXsSharedPath As String, ByVal sXsBackPath As String) As SendXsReturn()
End Interface
''' <summary>
''' Operations the server calls back on the client through the duplex channel. ClientInfo keeps one
''' IServiceCallBack per connected user for this.
''' </summary>
Public Interface IServiceCallBack

    ''' <summary>
    ''' One-way pushes return once the message is handed to the channel, but a faulted or closed
    ''' channel still throws. The senders in ClientInfo treat that exception as the client having
    ''' left.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> _
    Sub ReceiveMessage(ByVal sId As String, ByVal sMessage As String)
    <OperationContract(IsOneWay:=True)> _
    Sub CodsGetMessage(ByVal sId As String, ByVal sMessage As String)

    ''' <summary>
    ''' Takes an IList of client records, so the whole list travels in one call.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> _
    Sub ClientItemAdded(ByVal sData As IList(Of ClientInfoBase))

    ''' <summary>
    ''' Request-reply, unlike the other callbacks, so the server waits for the client to answer. An
    ''' unreachable client surfaces as an exception or a timeout.
    ''' </summary>
    <OperationContract()> _
    Function GetCardId(ByVal sId As String) As String
End Interface
