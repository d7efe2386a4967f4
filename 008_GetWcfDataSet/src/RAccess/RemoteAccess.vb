Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RAccess
    
    ''' <summary>
    ''' Acts as a SOAP client for one remote web service. It turns each public call into a
    ''' document-literal, wrapped SOAP request sent through the SoapHttpClientProtocol base class.
    ''' Every remote operation has three parts: a blocking method that calls Invoke and casts the
    ''' first result, a pair of Async overloads that call InvokeAsync with a completion delegate
    ''' created on first use, and a private handler that wraps the outcome in event arguments and
    ''' raises the matching Completed event. The endpoint is read from application settings in the
    ''' constructor. The Url and UseDefaultCredentials wrappers share a flag that decides whether
    ''' default credentials are dropped when the address moves off a local host.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="RemoteAccessSoap", [Namespace]:="http://tempuri.org/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object())),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(XmlSerializer))>  _
    Public Class RemoteAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each SendOrPostCallback field holds the completion delegate for one operation. It starts
        ''' as Nothing and is filled on that operation's first Async call, so later calls reuse the
        ''' same delegate. It is handed to InvokeAsync, which posts it back when the reply, a fault
        ''' or a cancellation ends the call.
        ''' </summary>
        Private GetComDsetOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SendIpOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDbStringOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ServerDateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ServerTimeOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckAndRunOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsExistsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsExistsMoreOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The fields for the seven operations declared as Sub (RunSqlFile, RunSqlScript, RunSql,
        ''' Insert, UpdateSql, UpdateDataTable and Delete) are filled and used the same way. Only
        ''' their handlers differ: they raise events that carry no results.
        ''' </summary>
        Private RunSqlFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunSqlScriptOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunSqlOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InsertOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateSqlOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateDataTableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DeleteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetOneOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetOneSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDataRowsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunOneOneSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunOneOneOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDataSetOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAccessDsetOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDataSetOneOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetMoreOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDataTableOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials counts as the caller's own choice rather than the
        ''' constructor's local-host default. While it is False, the Url setter may switch default
        ''' credentials back off when the address moves from a local host to a non-local one. Once
        ''' it is True, the current setting is left alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint address from application settings. Only when that address is
        ''' localhost on a port of 1024 or above does it turn on the process's default credentials,
        ''' and it marks that choice as not made by the caller.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter. The base address is still
            ' Nothing at this point, so IsLocalFileSystemWebService returns False for it and the
            ' setter cannot clear credentials during construction.
            Me.Url = Global.GetWcfDataSet.My.MySettings.Default.GetWcfDataSet_RAccess_RemoteAccess
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed UseDefaultCredentials setter, which also sets the
                ' explicit flag to True. The next line must run after it to put the flag back to
                ' False. Without that, a later move to a remote address would leave default
                ' credentials on.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local starting address the flag becomes True at once. After that, no
                ' later Url change alters UseDefaultCredentials on the caller's behalf.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Hides the base Url so that each change can first decide whether default credentials
        ''' chosen for a local host should be dropped. Reading it just returns the base value.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold before credentials are cleared: the current
                ' address is local, the caller never set UseDefaultCredentials, and the new
                ' address is not local. Moving from localhost on port 8080 to another host on port
                ' 80 clears them. Moving from localhost on 8080 to localhost on 9090 leaves them
                ' on. Text that is not an absolute URI makes the Uri constructor throw here,
                ' before the base address changes.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes through MyBase rather than Me so the explicit flag stays False. Going
                    ' through the shadowed property would record this automatic change as the
                    ' caller's choice and block later automatic changes.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The address is stored only after the check, because the check compares the old
                ' base address against the incoming value.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Hides the base property so that any assignment, even one that repeats the current value,
        ''' marks the setting as chosen by the caller. From then on the Url setter never overrides
        ''' it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once this flag is True, nothing in this class sets it back to False.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event is raised by the matching private handler when its InvokeAsync call
        ''' ends. Subscribers receive this client as sender and arguments built from the call's
        ''' error, its cancelled flag, the userState passed to the Async overload and, for
        ''' operations that return data, the results array.
        ''' </summary>
        Public Event GetComDsetCompleted As GetComDsetCompletedEventHandler
        
        Public Event SendIpCompleted As SendIpCompletedEventHandler
        
        Public Event GetDbStringCompleted As GetDbStringCompletedEventHandler
        
        Public Event ServerDateCompleted As ServerDateCompletedEventHandler
        
        Public Event ServerTimeCompleted As ServerTimeCompletedEventHandler
        
        Public Event CheckAndRunCompleted As CheckAndRunCompletedEventHandler
        
        Public Event IsExistsCompleted As IsExistsCompletedEventHandler
        
        Public Event IsExistsMoreCompleted As IsExistsMoreCompletedEventHandler
        
        ''' <summary>
        ''' The events for RunSqlFile through Delete are declared with their own handler types but
        ''' are raised with plain AsyncCompletedEventArgs. Subscribers therefore get only Error,
        ''' Cancelled and UserState.
        ''' </summary>
        Public Event RunSqlFileCompleted As RunSqlFileCompletedEventHandler
        
        Public Event RunSqlScriptCompleted As RunSqlScriptCompletedEventHandler
        
        Public Event RunSqlCompleted As RunSqlCompletedEventHandler
        
        Public Event InsertCompleted As InsertCompletedEventHandler
        
        Public Event UpdateSqlCompleted As UpdateSqlCompletedEventHandler
        
        Public Event UpdateDataTableCompleted As UpdateDataTableCompletedEventHandler
        
        Public Event DeleteCompleted As DeleteCompletedEventHandler
        
        Public Event GetOneCompleted As GetOneCompletedEventHandler
        
        Public Event GetOneSCompleted As GetOneSCompletedEventHandler
        
        Public Event GetDataRowsCompleted As GetDataRowsCompletedEventHandler
        
        Public Event RunOneOneSCompleted As RunOneOneSCompletedEventHandler
        
        Public Event RunOneOneCompleted As RunOneOneCompletedEventHandler
        
        Public Event GetDataSetCompleted As GetDataSetCompletedEventHandler
        
        Public Event GetAccessDsetCompleted As GetAccessDsetCompletedEventHandler
        
        Public Event GetDataSetOneCompleted As GetDataSetOneCompletedEventHandler
        
        Public Event GetMoreCompleted As GetMoreCompletedEventHandler
        
        Public Event GetDataTableCompleted As GetDataTableCompletedEventHandler
        
        ''' <summary>
        ''' Sends sComId as the only parameter of the remote GetComDset operation and blocks until
        ''' the reply arrives. Invoke returns the response parts as an object array whose first
        ''' element is the return value, cast here to DataSet. A SOAP fault or a transport failure
        ''' surfaces as an exception instead of a result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetComDset", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetComDset(ByVal sComId As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetComDset", New Object() {sComId})
            ' Element 0 is the return value. Later elements would hold out parameters, and this
            ' operation declares none.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as userState, so the completion event carries no token that ties
        ''' it to this particular request.
        ''' </summary>
        Public Overloads Sub GetComDsetAsync(ByVal sComId As String)
            Me.GetComDsetAsync(sComId, Nothing)
        End Sub
        
        ''' <summary>
        ''' Creates the completion delegate only on first use, then starts the call without
        ''' blocking. userState is handed back unchanged in the event arguments and is the key
        ''' CancelAsync uses to find this call. Concurrent calls should each get a distinct
        ''' userState.
        ''' </summary>
        Public Overloads Sub GetComDsetAsync(ByVal sComId As String, ByVal userState As Object)
            If (Me.GetComDsetOperationCompleted Is Nothing) Then
                Me.GetComDsetOperationCompleted = AddressOf Me.OnGetComDsetOperationCompleted
            End If
            Me.InvokeAsync("GetComDset", New Object() {sComId}, Me.GetComDsetOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when InvokeAsync finishes. The check on the event's backing field skips all work
        ''' when nobody has subscribed. Otherwise the callback argument is cast to
        ''' InvokeCompletedEventArgs, and its results, error, cancelled flag and user state are
        ''' passed into GetComDsetCompletedEventArgs.
        ''' </summary>
        Private Sub OnGetComDsetOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetComDsetCompletedEvent) Is Nothing) Then
                ' InvokeAsync supplies an InvokeCompletedEventArgs as the callback argument, which
                ' is why this cast is expected to hold.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetComDsetCompleted(Me, New GetComDsetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends four strings in the order sId, sName, sIp, sPort and casts the first result to
        ''' String. Invoke pairs the array with this method's parameter list by position, so
        ''' reordering either one without the other would send values under the wrong element names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SendIp", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendIp(ByVal sId As String, ByVal sName As String, ByVal sIp As String, ByVal sPort As String) As String
            Dim results() As Object = Me.Invoke("SendIp", New Object() {sId, sName, sIp, sPort})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub SendIpAsync(ByVal sId As String, ByVal sName As String, ByVal sIp As String, ByVal sPort As String)
            Me.SendIpAsync(sId, sName, sIp, sPort, Nothing)
        End Sub
        
        ''' <summary>
        ''' Builds the same four-element array as SendIp. A change to the remote signature has to be
        ''' made in both places, and in the shorter overload above.
        ''' </summary>
        Public Overloads Sub SendIpAsync(ByVal sId As String, ByVal sName As String, ByVal sIp As String, ByVal sPort As String, ByVal userState As Object)
            If (Me.SendIpOperationCompleted Is Nothing) Then
                Me.SendIpOperationCompleted = AddressOf Me.OnSendIpOperationCompleted
            End If
            Me.InvokeAsync("SendIp", New Object() {sId, sName, sIp, sPort}, Me.SendIpOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Unlike the handlers for operations without a return value, this one passes
        ''' invokeArgs.Results into SendIpCompletedEventArgs, so the returned string reaches
        ''' subscribers.
        ''' </summary>
        Private Sub OnSendIpOperationCompleted(ByVal arg As Object)
            If (Not (Me.SendIpCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SendIpCompleted(Me, New SendIpCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no arguments. New Object(-1) {} is an array whose upper bound is -1, meaning zero
        ''' elements, so the request wrapper carries no child values. The first reply element is
        ''' cast to String, and Nothing comes back as Nothing.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDbString", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDbString() As String
            Dim results() As Object = Me.Invoke("GetDbString", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetDbStringAsync()
            Me.GetDbStringAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' The delegate cached in GetDbStringOperationCompleted is shared by every call of this
        ''' operation, while each call keeps its own userState.
        ''' </summary>
        Public Overloads Sub GetDbStringAsync(ByVal userState As Object)
            If (Me.GetDbStringOperationCompleted Is Nothing) Then
                Me.GetDbStringOperationCompleted = AddressOf Me.OnGetDbStringOperationCompleted
            End If
            Me.InvokeAsync("GetDbString", New Object(-1) {}, Me.GetDbStringOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDbStringOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDbStringCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDbStringCompleted(Me, New GetDbStringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns the reply as a String, not a DateTime. Parsing it into a date, and choosing the
        ''' format and culture for that, is left to the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServerDate", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServerDate() As String
            Dim results() As Object = Me.Invoke("ServerDate", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ServerDateAsync()
            Me.ServerDateAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Posts completion through the same delegate for every call. The result of each call is
        ''' matched to its request only by userState.
        ''' </summary>
        Public Overloads Sub ServerDateAsync(ByVal userState As Object)
            If (Me.ServerDateOperationCompleted Is Nothing) Then
                Me.ServerDateOperationCompleted = AddressOf Me.OnServerDateOperationCompleted
            End If
            Me.InvokeAsync("ServerDate", New Object(-1) {}, Me.ServerDateOperationCompleted, userState)
        End Sub
        
        Private Sub OnServerDateOperationCompleted(ByVal arg As Object)
            If (Not (Me.ServerDateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ServerDateCompleted(Me, New ServerDateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Like ServerDate, sends no parameters and yields the first reply element as a String.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ServerTime", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServerTime() As String
            Dim results() As Object = Me.Invoke("ServerTime", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ServerTimeAsync()
            Me.ServerTimeAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Several ServerTimeAsync calls may be in flight at once. Their completions all arrive
        ''' through ServerTimeCompleted and are told apart only by userState.
        ''' </summary>
        Public Overloads Sub ServerTimeAsync(ByVal userState As Object)
            If (Me.ServerTimeOperationCompleted Is Nothing) Then
                Me.ServerTimeOperationCompleted = AddressOf Me.OnServerTimeOperationCompleted
            End If
            Me.InvokeAsync("ServerTime", New Object(-1) {}, Me.ServerTimeOperationCompleted, userState)
        End Sub
        
        Private Sub OnServerTimeOperationCompleted(ByVal arg As Object)
            If (Not (Me.ServerTimeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ServerTimeCompleted(Me, New ServerTimeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes sSqlCheck, sSqlHaveRun and sSqlNoHaveRun in that order and returns the first
        ''' result cast to Boolean. CType of Nothing to Boolean gives False in Visual Basic, so a
        ''' missing return value reads as False rather than throwing.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckAndRun", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckAndRun(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String) As Boolean
            Dim results() As Object = Me.Invoke("CheckAndRun", New Object() {sSqlCheck, sSqlHaveRun, sSqlNoHaveRun})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CheckAndRunAsync(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String)
            Me.CheckAndRunAsync(sSqlCheck, sSqlHaveRun, sSqlNoHaveRun, Nothing)
        End Sub
        
        ''' <summary>
        ''' The three strings go into the array in the same order as in the synchronous call,
        ''' because the serializer matches them to parameters by position.
        ''' </summary>
        Public Overloads Sub CheckAndRunAsync(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String, ByVal userState As Object)
            If (Me.CheckAndRunOperationCompleted Is Nothing) Then
                Me.CheckAndRunOperationCompleted = AddressOf Me.OnCheckAndRunOperationCompleted
            End If
            Me.InvokeAsync("CheckAndRun", New Object() {sSqlCheck, sSqlHaveRun, sSqlNoHaveRun}, Me.CheckAndRunOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Passes the results on so subscribers can read the Boolean outcome. When Error is set,
        ''' the results should not be relied on.
        ''' </summary>
        Private Sub OnCheckAndRunOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckAndRunCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckAndRunCompleted(Me, New CheckAndRunCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends sTableName and sWhere as two separate strings, exactly as given, and casts the
        ''' first result to Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IsExists", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsExists(ByVal sTableName As String, ByVal sWhere As String) As Boolean
            Dim results() As Object = Me.Invoke("IsExists", New Object() {sTableName, sWhere})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub IsExistsAsync(ByVal sTableName As String, ByVal sWhere As String)
            Me.IsExistsAsync(sTableName, sWhere, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the same two-string request as IsExists without blocking. The first call creates
        ''' the cached completion delegate.
        ''' </summary>
        Public Overloads Sub IsExistsAsync(ByVal sTableName As String, ByVal sWhere As String, ByVal userState As Object)
            If (Me.IsExistsOperationCompleted Is Nothing) Then
                Me.IsExistsOperationCompleted = AddressOf Me.OnIsExistsOperationCompleted
            End If
            Me.InvokeAsync("IsExists", New Object() {sTableName, sWhere}, Me.IsExistsOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsExistsOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsExistsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsExistsCompleted(Me, New IsExistsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same two arguments as IsExists, but the first result is cast to an Object
        ''' array. The class-level XmlInclude of Object() lets object arrays be read where the
        ''' schema declares a plain object. A reply of any other type makes this cast throw
        ''' InvalidCastException.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/IsExistsMore", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsExistsMore(ByVal sTableName As String, ByVal sWhere As String) As Object()
            Dim results() As Object = Me.Invoke("IsExistsMore", New Object() {sTableName, sWhere})
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub IsExistsMoreAsync(ByVal sTableName As String, ByVal sWhere As String)
            Me.IsExistsMoreAsync(sTableName, sWhere, Nothing)
        End Sub
        
        Public Overloads Sub IsExistsMoreAsync(ByVal sTableName As String, ByVal sWhere As String, ByVal userState As Object)
            If (Me.IsExistsMoreOperationCompleted Is Nothing) Then
                Me.IsExistsMoreOperationCompleted = AddressOf Me.OnIsExistsMoreOperationCompleted
            End If
            Me.InvokeAsync("IsExistsMore", New Object() {sTableName, sWhere}, Me.IsExistsMoreOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises IsExistsMoreCompleted with the results array intact, leaving its interpretation
        ''' to IsExistsMoreCompletedEventArgs and its subscribers.
        ''' </summary>
        Private Sub OnIsExistsMoreOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsExistsMoreCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsExistsMoreCompleted(Me, New IsExistsMoreCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Declared as Sub, so whatever Invoke returns is discarded. The only outcome the caller
        ''' sees is a normal return or an exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RunSqlFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RunSqlFile(ByVal sSqlFile As String)
            Me.Invoke("RunSqlFile", New Object() {sSqlFile})
        End Sub
        
        Public Overloads Sub RunSqlFileAsync(ByVal sSqlFile As String)
            Me.RunSqlFileAsync(sSqlFile, Nothing)
        End Sub
        
        ''' <summary>
        ''' The parameter array holds only sSqlFile. The string is sent as given, and nothing on
        ''' this side reads a file.
        ''' </summary>
        Public Overloads Sub RunSqlFileAsync(ByVal sSqlFile As String, ByVal userState As Object)
            If (Me.RunSqlFileOperationCompleted Is Nothing) Then
                Me.RunSqlFileOperationCompleted = AddressOf Me.OnRunSqlFileOperationCompleted
            End If
            Me.InvokeAsync("RunSqlFile", New Object() {sSqlFile}, Me.RunSqlFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Uses plain AsyncCompletedEventArgs because there is no result to hand over.
        ''' invokeArgs.Results is not read here.
        ''' </summary>
        Private Sub OnRunSqlFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunSqlFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunSqlFileCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends sSql as a single string and returns nothing. Success means only that no exception
        ''' was thrown.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RunSqlScript", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RunSqlScript(ByVal sSql As String)
            Me.Invoke("RunSqlScript", New Object() {sSql})
        End Sub
        
        Public Overloads Sub RunSqlScriptAsync(ByVal sSql As String)
            Me.RunSqlScriptAsync(sSql, Nothing)
        End Sub
        
        Public Overloads Sub RunSqlScriptAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.RunSqlScriptOperationCompleted Is Nothing) Then
                Me.RunSqlScriptOperationCompleted = AddressOf Me.OnRunSqlScriptOperationCompleted
            End If
            Me.InvokeAsync("RunSqlScript", New Object() {sSql}, Me.RunSqlScriptOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Reports only error, cancellation and user state. A handler must check Error to learn
        ''' whether the remote call failed.
        ''' </summary>
        Private Sub OnRunSqlScriptOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunSqlScriptCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunSqlScriptCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one SQL string and discards the reply. Same shape as RunSqlScript but a separate
        ''' remote operation name, so the two are routed differently by the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RunSql", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RunSql(ByVal sSql As String)
            Me.Invoke("RunSql", New Object() {sSql})
        End Sub
        
        Public Overloads Sub RunSqlAsync(ByVal sSql As String)
            Me.RunSqlAsync(sSql, Nothing)
        End Sub
        
        ''' <summary>
        ''' The callback field is checked for Nothing before assignment, so concurrent first calls
        ''' at worst assign the same method twice.
        ''' </summary>
        Public Overloads Sub RunSqlAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.RunSqlOperationCompleted Is Nothing) Then
                Me.RunSqlOperationCompleted = AddressOf Me.OnRunSqlOperationCompleted
            End If
            Me.InvokeAsync("RunSql", New Object() {sSql}, Me.RunSqlOperationCompleted, userState)
        End Sub
        
        Private Sub OnRunSqlOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunSqlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunSqlCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends sSql to the remote Insert operation. No key, count or other result comes back, so
        ''' a caller needing one must query again afterwards.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Insert", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub Insert(ByVal sSql As String)
            Me.Invoke("Insert", New Object() {sSql})
        End Sub
        
        Public Overloads Sub InsertAsync(ByVal sSql As String)
            Me.InsertAsync(sSql, Nothing)
        End Sub
        
        ''' <summary>
        ''' Non-blocking form of Insert. The completion event reports only success, failure or
        ''' cancellation.
        ''' </summary>
        Public Overloads Sub InsertAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.InsertOperationCompleted Is Nothing) Then
                Me.InsertOperationCompleted = AddressOf Me.OnInsertOperationCompleted
            End If
            Me.InvokeAsync("Insert", New Object() {sSql}, Me.InsertOperationCompleted, userState)
        End Sub
        
        Private Sub OnInsertOperationCompleted(ByVal arg As Object)
            If (Not (Me.InsertCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InsertCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one SQL string to the remote UpdateSql operation. No affected-row count is
        ''' returned.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateSql", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UpdateSql(ByVal sSql As String)
            Me.Invoke("UpdateSql", New Object() {sSql})
        End Sub
        
        Public Overloads Sub UpdateSqlAsync(ByVal sSql As String)
            Me.UpdateSqlAsync(sSql, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts UpdateSql without blocking. The same cached delegate serves every call.
        ''' </summary>
        Public Overloads Sub UpdateSqlAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.UpdateSqlOperationCompleted Is Nothing) Then
                Me.UpdateSqlOperationCompleted = AddressOf Me.OnUpdateSqlOperationCompleted
            End If
            Me.InvokeAsync("UpdateSql", New Object() {sSql}, Me.UpdateSqlOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateSqlOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateSqlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateSqlCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends a DataTable and a select string. The table is XML-serialized into the request at
        ''' call time, so later local edits are not sent, and nothing comes back to reflect remote
        ''' changes. DataTable refuses to serialize without a TableName, so one must be set.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateDataTable", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UpdateDataTable(ByVal dTable As System.Data.DataTable, ByVal sSelect As String)
            Me.Invoke("UpdateDataTable", New Object() {dTable, sSelect})
        End Sub
        
        Public Overloads Sub UpdateDataTableAsync(ByVal dTable As System.Data.DataTable, ByVal sSelect As String)
            Me.UpdateDataTableAsync(dTable, sSelect, Nothing)
        End Sub
        
        ''' <summary>
        ''' The table object is placed in the parameter array as is and serialized only when the
        ''' request is written.
        ''' </summary>
        Public Overloads Sub UpdateDataTableAsync(ByVal dTable As System.Data.DataTable, ByVal sSelect As String, ByVal userState As Object)
            If (Me.UpdateDataTableOperationCompleted Is Nothing) Then
                Me.UpdateDataTableOperationCompleted = AddressOf Me.OnUpdateDataTableOperationCompleted
            End If
            Me.InvokeAsync("UpdateDataTable", New Object() {dTable, sSelect}, Me.UpdateDataTableOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises plain AsyncCompletedEventArgs. The table passed in is not handed back in the
        ''' event arguments.
        ''' </summary>
        Private Sub OnUpdateDataTableOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateDataTableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateDataTableCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one SQL string to the remote Delete operation and returns nothing, so the caller
        ''' cannot tell from the result how many rows were affected.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Delete", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub Delete(ByVal sSql As String)
            Me.Invoke("Delete", New Object() {sSql})
        End Sub
        
        Public Overloads Sub DeleteAsync(ByVal sSql As String)
            Me.DeleteAsync(sSql, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts Delete without blocking. Completion is reported only through DeleteCompleted.
        ''' </summary>
        Public Overloads Sub DeleteAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.DeleteOperationCompleted Is Nothing) Then
                Me.DeleteOperationCompleted = AddressOf Me.OnDeleteOperationCompleted
            End If
            Me.InvokeAsync("Delete", New Object() {sSql}, Me.DeleteOperationCompleted, userState)
        End Sub
        
        Private Sub OnDeleteOperationCompleted(ByVal arg As Object)
            If (Not (Me.DeleteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DeleteCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one SQL string and casts the first reply element to an Object array. A Nothing
        ''' reply is returned as Nothing, so callers should test for it before indexing.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetOne", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetOne(ByVal sSql As String) As Object()
            Dim results() As Object = Me.Invoke("GetOne", New Object() {sSql})
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub GetOneAsync(ByVal sSql As String)
            Me.GetOneAsync(sSql, Nothing)
        End Sub
        
        Public Overloads Sub GetOneAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.GetOneOperationCompleted Is Nothing) Then
                Me.GetOneOperationCompleted = AddressOf Me.OnGetOneOperationCompleted
            End If
            Me.InvokeAsync("GetOne", New Object() {sSql}, Me.GetOneOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Passes the results array into GetOneCompletedEventArgs for subscribers.
        ''' </summary>
        Private Sub OnGetOneOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetOneCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetOneCompleted(Me, New GetOneCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same parameter and return shape as GetOne but a distinct remote operation name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetOneS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetOneS(ByVal sSql As String) As Object()
            Dim results() As Object = Me.Invoke("GetOneS", New Object() {sSql})
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub GetOneSAsync(ByVal sSql As String)
            Me.GetOneSAsync(sSql, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState given here comes back in GetOneSCompleted, which is how a caller pairs
        ''' replies with requests.
        ''' </summary>
        Public Overloads Sub GetOneSAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.GetOneSOperationCompleted Is Nothing) Then
                Me.GetOneSOperationCompleted = AddressOf Me.OnGetOneSOperationCompleted
            End If
            Me.InvokeAsync("GetOneS", New Object() {sSql}, Me.GetOneSOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetOneSOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetOneSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetOneSCompleted(Me, New GetOneSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one SQL string and returns the first reply element as an Object array rather than
        ''' as a DataTable.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDataRows", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDataRows(ByVal sSql As String) As Object()
            Dim results() As Object = Me.Invoke("GetDataRows", New Object() {sSql})
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub GetDataRowsAsync(ByVal sSql As String)
            Me.GetDataRowsAsync(sSql, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts GetDataRows without blocking, using the cached delegate.
        ''' </summary>
        Public Overloads Sub GetDataRowsAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.GetDataRowsOperationCompleted Is Nothing) Then
                Me.GetDataRowsOperationCompleted = AddressOf Me.OnGetDataRowsOperationCompleted
            End If
            Me.InvokeAsync("GetDataRows", New Object() {sSql}, Me.GetDataRowsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDataRowsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDataRowsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDataRowsCompleted(Me, New GetDataRowsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends sSql and sMode in that order and returns an Object array. RunOneOne takes the same
        ''' inputs but returns a String.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RunOneOneS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RunOneOneS(ByVal sSql As String, ByVal sMode As String) As Object()
            Dim results() As Object = Me.Invoke("RunOneOneS", New Object() {sSql, sMode})
            Return CType(results(0),Object())
        End Function
        
        Public Overloads Sub RunOneOneSAsync(ByVal sSql As String, ByVal sMode As String)
            Me.RunOneOneSAsync(sSql, sMode, Nothing)
        End Sub
        
        ''' <summary>
        ''' Keeps the argument order sSql, sMode, matching the synchronous method's parameter list.
        ''' </summary>
        Public Overloads Sub RunOneOneSAsync(ByVal sSql As String, ByVal sMode As String, ByVal userState As Object)
            If (Me.RunOneOneSOperationCompleted Is Nothing) Then
                Me.RunOneOneSOperationCompleted = AddressOf Me.OnRunOneOneSOperationCompleted
            End If
            Me.InvokeAsync("RunOneOneS", New Object() {sSql, sMode}, Me.RunOneOneSOperationCompleted, userState)
        End Sub
        
        Private Sub OnRunOneOneSOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunOneOneSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunOneOneSCompleted(Me, New RunOneOneSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the same two strings as RunOneOneS but casts the first reply element to String.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RunOneOne", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RunOneOne(ByVal sSql As String, ByVal sMode As String) As String
            Dim results() As Object = Me.Invoke("RunOneOne", New Object() {sSql, sMode})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RunOneOneAsync(ByVal sSql As String, ByVal sMode As String)
            Me.RunOneOneAsync(sSql, sMode, Nothing)
        End Sub
        
        ''' <summary>
        ''' Non-blocking form of RunOneOne. Its result reaches subscribers through
        ''' RunOneOneCompletedEventArgs.
        ''' </summary>
        Public Overloads Sub RunOneOneAsync(ByVal sSql As String, ByVal sMode As String, ByVal userState As Object)
            If (Me.RunOneOneOperationCompleted Is Nothing) Then
                Me.RunOneOneOperationCompleted = AddressOf Me.OnRunOneOneOperationCompleted
            End If
            Me.InvokeAsync("RunOneOne", New Object() {sSql, sMode}, Me.RunOneOneOperationCompleted, userState)
        End Sub
        
        Private Sub OnRunOneOneOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunOneOneCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunOneOneCompleted(Me, New RunOneOneCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one SQL string plus a string array of table names and casts the reply to DataSet.
        ''' GetAccessDset differs by taking an array of SQL strings as well.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDataSet", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDataSet(ByVal sSql As String, ByVal sTableNames() As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetDataSet", New Object() {sSql, sTableNames})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetDataSetAsync(ByVal sSql As String, ByVal sTableNames() As String)
            Me.GetDataSetAsync(sSql, sTableNames, Nothing)
        End Sub
        
        ''' <summary>
        ''' Both arguments, including the name array, go into a two-element object array, and each
        ''' one becomes one parameter of the request.
        ''' </summary>
        Public Overloads Sub GetDataSetAsync(ByVal sSql As String, ByVal sTableNames() As String, ByVal userState As Object)
            If (Me.GetDataSetOperationCompleted Is Nothing) Then
                Me.GetDataSetOperationCompleted = AddressOf Me.OnGetDataSetOperationCompleted
            End If
            Me.InvokeAsync("GetDataSet", New Object() {sSql, sTableNames}, Me.GetDataSetOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDataSetOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDataSetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDataSetCompleted(Me, New GetDataSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes parallel arrays of SQL strings and table names and returns a single DataSet built
        ''' from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAccessDset", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAccessDset(ByVal sSql() As String, ByVal sTableNames() As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetAccessDset", New Object() {sSql, sTableNames})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetAccessDsetAsync(ByVal sSql() As String, ByVal sTableNames() As String)
            Me.GetAccessDsetAsync(sSql, sTableNames, Nothing)
        End Sub
        
        ''' <summary>
        ''' Both arrays are passed as they are, and their lengths are not compared here.
        ''' </summary>
        Public Overloads Sub GetAccessDsetAsync(ByVal sSql() As String, ByVal sTableNames() As String, ByVal userState As Object)
            If (Me.GetAccessDsetOperationCompleted Is Nothing) Then
                Me.GetAccessDsetOperationCompleted = AddressOf Me.OnGetAccessDsetOperationCompleted
            End If
            Me.InvokeAsync("GetAccessDset", New Object() {sSql, sTableNames}, Me.GetAccessDsetOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAccessDsetOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAccessDsetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAccessDsetCompleted(Me, New GetAccessDsetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one SQL string and returns the first reply element as a DataSet, with no table
        ''' names supplied.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDataSetOne", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDataSetOne(ByVal sSql As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetDataSetOne", New Object() {sSql})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetDataSetOneAsync(ByVal sSql As String)
            Me.GetDataSetOneAsync(sSql, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts GetDataSetOne without blocking. Completion arrives through
        ''' GetDataSetOneCompleted.
        ''' </summary>
        Public Overloads Sub GetDataSetOneAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.GetDataSetOneOperationCompleted Is Nothing) Then
                Me.GetDataSetOneOperationCompleted = AddressOf Me.OnGetDataSetOneOperationCompleted
            End If
            Me.InvokeAsync("GetDataSetOne", New Object() {sSql}, Me.GetDataSetOneOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDataSetOneOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDataSetOneCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDataSetOneCompleted(Me, New GetDataSetOneCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one SQL string and casts the first reply element to DataTable.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetMore", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMore(ByVal sSql As String) As System.Data.DataTable
            Dim results() As Object = Me.Invoke("GetMore", New Object() {sSql})
            Return CType(results(0),System.Data.DataTable)
        End Function
        
        Public Overloads Sub GetMoreAsync(ByVal sSql As String)
            Me.GetMoreAsync(sSql, Nothing)
        End Sub
        
        ''' <summary>
        ''' Non-blocking form of GetMore, sharing one cached completion delegate.
        ''' </summary>
        Public Overloads Sub GetMoreAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.GetMoreOperationCompleted Is Nothing) Then
                Me.GetMoreOperationCompleted = AddressOf Me.OnGetMoreOperationCompleted
            End If
            Me.InvokeAsync("GetMore", New Object() {sSql}, Me.GetMoreOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetMoreOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMoreCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMoreCompleted(Me, New GetMoreCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as GetMore, sending one SQL string and returning a DataTable, but it is a
        ''' separate remote operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDataTable", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDataTable(ByVal sSql As String) As System.Data.DataTable
            Dim results() As Object = Me.Invoke("GetDataTable", New Object() {sSql})
            Return CType(results(0),System.Data.DataTable)
        End Function
        
        Public Overloads Sub GetDataTableAsync(ByVal sSql As String)
            Me.GetDataTableAsync(sSql, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts GetDataTable without blocking. Its completion handler passes the results on to
        ''' subscribers.
        ''' </summary>
        Public Overloads Sub GetDataTableAsync(ByVal sSql As String, ByVal userState As Object)
            If (Me.GetDataTableOperationCompleted Is Nothing) Then
                Me.GetDataTableOperationCompleted = AddressOf Me.OnGetDataTableOperationCompleted
            End If
            Me.InvokeAsync("GetDataTable", New Object() {sSql}, Me.GetDataTableOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDataTableOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDataTableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDataTableCompleted(Me, New GetDataTableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Makes the base class's protected CancelAsync callable from outside. Passing the
        ''' userState that was given to an Async overload targets that pending call.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an address points at a local host. The result is True only when the host
        ''' name equals localhost in any letter case and the port is 1024 or higher. For example,
        ''' localhost on port 8080 gives True, localhost with no port on http resolves to port 80
        ''' and gives False, and a numeric loopback address gives False because only the name is
        ''' compared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' An absent address returns False here. Any other text must parse as an absolute URI,
            ' or the Uri constructor on the next line throws UriFormatException.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Port is the explicit port, or the scheme's default when none is written. An address
            ' on the default HTTP or HTTPS port therefore never counts as local.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
