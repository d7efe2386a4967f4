' Declares the client side of a duplex service: the operations a client can call on IService1 and
' the IService1Callback operations the server can call back on the client. Each operation takes
' one request message object and, unless it is one-way, returns one response message object. WCF
' routes every message by its Action string, not by the method name. Because IService1 names
' IService1Callback as its callback contract, a channel for it has to be opened duplex, with a
' callback implementation supplied through an InstanceContext, so server calls come back over the
' same session. Every operation uses XmlSerializer, so the XML attributes on the message classes
' define the wire shape.
Option Strict On
Option Explicit On



''' <summary>
''' ConfigurationName ties this interface to the contract attribute of endpoint elements in the
''' application config, so changing the name on only one side stops the endpoint from loading.
''' CallbackContract needs a binding that supports duplex, such as NetTcpBinding or
''' WSDualHttpBinding; building a channel over a non-duplex binding such as BasicHttpBinding throws.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="IService1", CallbackContract:=GetType(IService1Callback))>  _
Public Interface IService1
    
    ''' <summary>
    ''' This is a two-way call: the calling thread blocks until FishLeaveResponse arrives or the
    ''' binding's send timeout passes, and a timeout surfaces as a TimeoutException. Action and
    ''' ReplyAction must equal the server's values exactly.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/FishLeave", ReplyAction:="http://tempuri.org/IService1/FishLeaveResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function FishLeave(ByVal request As WcfProxy.FishLeaveRequest) As WcfProxy.FishLeaveResponse
    
    ''' <summary>
    ''' An unhandled server exception comes back here as a FaultException instead of a response. On
    ''' a sessionful channel it also leaves the channel faulted, so later calls fail until a new
    ''' channel is opened.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/CodsLeave", ReplyAction:="http://tempuri.org/IService1/CodsLeaveResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function CodsLeave(ByVal request As WcfProxy.CodsLeaveRequest) As WcfProxy.CodsLeaveResponse
    
    ''' <summary>
    ''' XmlSerializerFormat means XmlSerializer writes the request and response classes. They need
    ''' public parameterless constructors, and only public fields and properties cross the wire.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/SendToCods", ReplyAction:="http://tempuri.org/IService1/SendToCodsResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function SendToCods(ByVal request As WcfProxy.SendToCodsRequest) As WcfProxy.SendToCodsResponse
    
    ''' <summary>
    ''' One-way: the call returns once the message is handed to the transport. No reply and no
    ''' server exception come back, so a caller cannot learn from this call whether Join succeeded.
    ''' That is why there is no ReplyAction and the parameter type carries no Request suffix.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://tempuri.org/IService1/Join"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Sub Join(ByVal request As WcfProxy.Join)
    
    ''' <summary>
    ''' Callers see the method name, but the wire identity is the Action string. Renaming the method
    ''' alone keeps the service reachable; changing Action without the server breaks dispatch.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/test", ReplyAction:="http://tempuri.org/IService1/testResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function test(ByVal request As WcfProxy.testRequest) As WcfProxy.testResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/ImAlive", ReplyAction:="http://tempuri.org/IService1/ImAliveResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function ImAlive(ByVal request As WcfProxy.ImAliveRequest) As WcfProxy.ImAliveResponse
    
    ''' <summary>
    ''' A large reply is limited by the client binding's maxReceivedMessageSize. A reply over that
    ''' limit fails on receipt with a quota error rather than arriving truncated.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetAllUser", ReplyAction:="http://tempuri.org/IService1/GetAllUserResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetAllUser(ByVal request As WcfProxy.GetAllUserRequest) As WcfProxy.GetAllUserResponse
    
    ''' <summary>
    ''' Every Action here follows the same pattern: a fixed prefix plus the operation name. The
    ''' matching ReplyAction appends Response, and a new operation must copy the server's exact
    ''' strings.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/FileLength", ReplyAction:="http://tempuri.org/IService1/FileLengthResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function FileLength(ByVal request As WcfProxy.FileLengthRequest) As WcfProxy.FileLengthResponse
    
    ''' <summary>
    ''' Under the default buffered transfer mode, the whole reply is held in memory before this
    ''' method returns.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/DownloadFileBybyte", ReplyAction:="http://tempuri.org/IService1/DownloadFileBybyteResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function DownloadFileBybyte(ByVal request As WcfProxy.DownloadFileBybyteRequest) As WcfProxy.DownloadFileBybyteResponse
    
    ''' <summary>
    ''' In message-contract style, the single parameter and the return value are whole messages.
    ''' Callers build a GetDataRequest themselves and read results off GetDataResponse.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetData", ReplyAction:="http://tempuri.org/IService1/GetDataResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetData(ByVal request As WcfProxy.GetDataRequest) As WcfProxy.GetDataResponse
    
    ''' <summary>
    ''' Calling this on a closed or faulted channel throws, either ObjectDisposedException or
    ''' CommunicationObjectFaultedException, before anything is sent.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetDataAccessVer", ReplyAction:="http://tempuri.org/IService1/GetDataAccessVerResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetDataAccessVer(ByVal request As WcfProxy.GetDataAccessVerRequest) As WcfProxy.GetDataAccessVerResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/AcceptXs", ReplyAction:="http://tempuri.org/IService1/AcceptXsResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function AcceptXs(ByVal request As WcfProxy.AcceptXsRequest) As WcfProxy.AcceptXsResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetDataByWcf", ReplyAction:="http://tempuri.org/IService1/GetDataByWcfResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetDataByWcf(ByVal request As WcfProxy.GetDataByWcfRequest) As WcfProxy.GetDataByWcfResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetDataByDset", ReplyAction:="http://tempuri.org/IService1/GetDataByDsetResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetDataByDset(ByVal request As WcfProxy.GetDataByDsetRequest) As WcfProxy.GetDataByDsetResponse
    
    ''' <summary>
    ''' Its request and response classes belong to this operation alone. Adding a member to
    ''' GetDsetBytesRequest changes only this message, and the server must accept the new element.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetDsetBytes", ReplyAction:="http://tempuri.org/IService1/GetDsetBytesResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetDsetBytes(ByVal request As WcfProxy.GetDsetBytesRequest) As WcfProxy.GetDsetBytesResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetDset", ReplyAction:="http://tempuri.org/IService1/GetDsetResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetDset(ByVal request As WcfProxy.GetDsetRequest) As WcfProxy.GetDsetResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/SendXs", ReplyAction:="http://tempuri.org/IService1/SendXsResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function SendXs(ByVal request As WcfProxy.SendXsRequest) As WcfProxy.SendXsResponse
    
    ''' <summary>
    ''' The lowercase first letter is part of both Action strings, and WCF matches Actions as exact,
    ''' case-sensitive strings. The casing has to stay as the server declares it.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/getServerDateTime", ReplyAction:="http://tempuri.org/IService1/getServerDateTimeResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function getServerDateTime(ByVal request As WcfProxy.getServerDateTimeRequest) As WcfProxy.getServerDateTimeResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/VipSubJfDh", ReplyAction:="http://tempuri.org/IService1/VipSubJfDhResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function VipSubJfDh(ByVal request As WcfProxy.VipSubJfDhRequest) As WcfProxy.VipSubJfDhResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/VipJfDh", ReplyAction:="http://tempuri.org/IService1/VipJfDhResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function VipJfDh(ByVal request As WcfProxy.VipJfDhRequest) As WcfProxy.VipJfDhResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/UpdateOk", ReplyAction:="http://tempuri.org/IService1/UpdateOkResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function UpdateOk(ByVal request As WcfProxy.UpdateOkRequest) As WcfProxy.UpdateOkResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/VipFill", ReplyAction:="http://tempuri.org/IService1/VipFillResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function VipFill(ByVal request As WcfProxy.VipFillRequest) As WcfProxy.VipFillResponse
    
    ''' <summary>
    ''' VipFillV2 has its own Action. If the server has no operation with this Action, the call
    ''' fails with an ActionNotSupported fault instead of falling back to VipFill.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/VipFillV2", ReplyAction:="http://tempuri.org/IService1/VipFillV2Response"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function VipFillV2(ByVal request As WcfProxy.VipFillV2Request) As WcfProxy.VipFillV2Response
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/VipJzSub", ReplyAction:="http://tempuri.org/IService1/VipJzSubResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function VipJzSub(ByVal request As WcfProxy.VipJzSubRequest) As WcfProxy.VipJzSubResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetSeekZVip", ReplyAction:="http://tempuri.org/IService1/GetSeekZVipResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetSeekZVip(ByVal request As WcfProxy.GetSeekZVipRequest) As WcfProxy.GetSeekZVipResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetSeekQVip", ReplyAction:="http://tempuri.org/IService1/GetSeekQVipResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetSeekQVip(ByVal request As WcfProxy.GetSeekQVipRequest) As WcfProxy.GetSeekQVipResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetZVip", ReplyAction:="http://tempuri.org/IService1/GetZVipResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetZVip(ByVal request As WcfProxy.GetZVipRequest) As WcfProxy.GetZVipResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetQVip", ReplyAction:="http://tempuri.org/IService1/GetQVipResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetQVip(ByVal request As WcfProxy.GetQVipRequest) As WcfProxy.GetQVipResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/CheckVer", ReplyAction:="http://tempuri.org/IService1/CheckVerResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function CheckVer(ByVal request As WcfProxy.CheckVerRequest) As WcfProxy.CheckVerResponse
    
    ''' <summary>
    ''' Nothing in this contract sets a ProtectionLevel, so how this message is protected depends
    ''' entirely on the binding configuration.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/changeVipPassword", ReplyAction:="http://tempuri.org/IService1/changeVipPasswordResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function changeVipPassword(ByVal request As WcfProxy.changeVipPasswordRequest) As WcfProxy.changeVipPasswordResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetPdInstSpxx", ReplyAction:="http://tempuri.org/IService1/GetPdInstSpxxResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetPdInstSpxx(ByVal request As WcfProxy.GetPdInstSpxxRequest) As WcfProxy.GetPdInstSpxxResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/CheckAndRunMore", ReplyAction:="http://tempuri.org/IService1/CheckAndRunMoreResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function CheckAndRunMore(ByVal request As WcfProxy.CheckAndRunMoreRequest) As WcfProxy.CheckAndRunMoreResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/RunSqlMore", ReplyAction:="http://tempuri.org/IService1/RunSqlMoreResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function RunSqlMore(ByVal request As WcfProxy.RunSqlMoreRequest) As WcfProxy.RunSqlMoreResponse
    
    ''' <summary>
    ''' CheckAndRun and CheckAndRunMore are separate operations with separate message classes, so
    ''' one request type cannot be passed to the other.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/CheckAndRun", ReplyAction:="http://tempuri.org/IService1/CheckAndRunResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function CheckAndRun(ByVal request As WcfProxy.CheckAndRunRequest) As WcfProxy.CheckAndRunResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/RunOneOneS", ReplyAction:="http://tempuri.org/IService1/RunOneOneSResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function RunOneOneS(ByVal request As WcfProxy.RunOneOneSRequest) As WcfProxy.RunOneOneSResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/RunOneOne", ReplyAction:="http://tempuri.org/IService1/RunOneOneResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function RunOneOne(ByVal request As WcfProxy.RunOneOneRequest) As WcfProxy.RunOneOneResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/RunSql", ReplyAction:="http://tempuri.org/IService1/RunSqlResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function RunSql(ByVal request As WcfProxy.RunSqlRequest) As WcfProxy.RunSqlResponse
    
    ''' <summary>
    ''' The request and response classes define what is sent, as XML elements written by
    ''' XmlSerializer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetDataSetByBytes", ReplyAction:="http://tempuri.org/IService1/GetDataSetByBytesResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetDataSetByBytes(ByVal request As WcfProxy.GetDataSetByBytesRequest) As WcfProxy.GetDataSetByBytesResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetDataTableByBytes", ReplyAction:="http://tempuri.org/IService1/GetDataTableByBytesResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetDataTableByBytes(ByVal request As WcfProxy.GetDataTableByBytesRequest) As WcfProxy.GetDataTableByBytesResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/KillLongWcfConnection", ReplyAction:="http://tempuri.org/IService1/KillLongWcfConnectionResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function KillLongWcfConnection(ByVal request As WcfProxy.KillLongWcfConnectionRequest) As WcfProxy.KillLongWcfConnectionResponse
    
    ''' <summary>
    ''' Each call here blocks its thread like any other two-way operation. Issuing it from a UI
    ''' thread freezes that thread until the reply or the timeout.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/CreateLongWcfConnection", ReplyAction:="http://tempuri.org/IService1/CreateLongWcfConnectionResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function CreateLongWcfConnection(ByVal request As WcfProxy.CreateLongWcfConnectionRequest) As WcfProxy.CreateLongWcfConnectionResponse
    
    ''' <summary>
    ''' This runs over the same duplex session that carries the callbacks. If this channel closes or
    ''' faults, the server can no longer reach the client's callback handlers either.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/SendMessage", ReplyAction:="http://tempuri.org/IService1/SendMessageResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function SendMessage(ByVal request As WcfProxy.SendMessageRequest) As WcfProxy.SendMessageResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/WcfToWcf", ReplyAction:="http://tempuri.org/IService1/WcfToWcfResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function WcfToWcf(ByVal request As WcfProxy.WcfToWcfRequest) As WcfProxy.WcfToWcfResponse
    
    ''' <summary>
    ''' The underscore in the name appears unchanged in both Action strings and must stay there to
    ''' match the server.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/Monitor_Command", ReplyAction:="http://tempuri.org/IService1/Monitor_CommandResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function Monitor_Command(ByVal request As WcfProxy.Monitor_CommandRequest) As WcfProxy.Monitor_CommandResponse
    
    ''' <summary>
    ''' This is the last client-to-server operation. Server-to-client calls are declared only in
    ''' IService1Callback below, never here.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetObjectValue", ReplyAction:="http://tempuri.org/IService1/GetObjectValueResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetObjectValue(ByVal request As WcfProxy.GetObjectValueRequest) As WcfProxy.GetObjectValueResponse
End Interface

''' <summary>
''' This interface carries no ServiceContract attribute, yet WCF treats it as a contract because
''' IService1 names it as CallbackContract. The client implements it and passes the implementation
''' in an InstanceContext when creating the duplex channel. Its methods then run on the client
''' whenever the server sends these Actions.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
Public Interface IService1Callback
    
    ''' <summary>
    ''' One-way callback: the server does not wait for the client's handler. Exceptions thrown in
    ''' the handler are never returned to the server.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://tempuri.org/IService1/ReceiveMessage"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Sub ReceiveMessage(ByVal request As WcfProxy.ReceiveMessage)
    
    ''' <summary>
    ''' By default a callback is dispatched through the synchronization context of the thread that
    ''' opened the channel. If that was a UI thread, this handler runs there and waits until the
    ''' thread is free.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://tempuri.org/IService1/CodsGetMessage"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Sub CodsGetMessage(ByVal request As WcfProxy.CodsGetMessage)
    
    ''' <summary>
    ''' This is also one-way, so the server's send finishes without any confirmation that the client
    ''' handled the message.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(IsOneWay:=true, Action:="http://tempuri.org/IService1/ClientItemAdded"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Sub ClientItemAdded(ByVal request As WcfProxy.ClientItemAdded)
    
    ''' <summary>
    ''' This is the only two-way callback: the server blocks until the client's handler returns a
    ''' GetCardIdResponse. If this arrives while the client's UI thread is blocked in a two-way call
    ''' to the service, and callbacks use that thread's synchronization context, the handler cannot
    ''' run and both sides wait until a timeout. The request type carries the Solicit suffix instead
    ''' of Request.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/GetCardId", ReplyAction:="http://tempuri.org/IService1/GetCardIdResponse"),  _
     System.ServiceModel.XmlSerializerFormatAttribute()>  _
    Function GetCardId(ByVal request As WcfProxy.GetCardIdSolicit) As WcfProxy.GetCardIdResponse
End Interface

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "3.0.4506.2152")>  _
<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(TypeName:="ClientInfoBase.ClientMode", [Namespace]:="http://schemas.datacontract.org/2004/07/WcfClientClass")>  _
Public Enum ClientInfoBaseClientMode
    
    '''<remarks/>
    Cods
    
    '''<remarks/>
    Pos
    
    '''<remarks/>
    Ht
    
    '''<remarks/>
    GetGx
    
    '''<remarks/>
    SendXs
    
    '''<remarks/>
    Monitor
End Enum
