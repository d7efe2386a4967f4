Imports System.ServiceModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="FishLeave", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class FishLeaveRequest
    
    ''' <summary>
    ''' The body is wrapped in an element named by WrapperName in the tempuri namespace, so renaming
    ''' the class leaves the wire unchanged but changing WrapperName does not. With IsNullable, a
    ''' null sId is sent as an empty element marked xsi:nil instead of being left out.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public sId As String
    
    ''' <summary>
    ''' A public parameterless constructor is needed so the serializer can create the object before
    ''' filling its fields from an incoming message.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sId As String)
        MyBase.New
        Me.sId = sId
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="FishLeaveResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class FishLeaveResponse
    
    ''' <summary>
    ''' This has no body members, so the reply is only an empty wrapper element. It still has to
    ''' exist for the call to wait for the reply.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="CodsLeave", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class CodsLeaveRequest
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public sId As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sId As String)
        MyBase.New
        Me.sId = sId
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="CodsLeaveResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class CodsLeaveResponse
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="SendToCods", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class SendToCodsRequest
    
    ''' <summary>
    ''' Body members are written in ascending Order, so sId always comes before smessage. Changing
    ''' either Order value changes the element sequence the service reads.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public sId As String
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)> _
    Public smessage As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sId As String, ByVal smessage As String)
        MyBase.New
        Me.sId = sId
        Me.smessage = smessage
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="SendToCodsResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class SendToCodsResponse
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "3.0.4506.2152"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/WcfClientClass")>  _
Partial Public Class ClientInfoBase
    
    ''' <summary>
    ''' Each element name is taken from the public property name, including the leading underscore,
    ''' not from this backing field. Renaming a property changes the XML element.
    ''' </summary>
    Private _HostNameField As String
    
    Private _IpAddressField As String
    
    Private _JoinModeField As ClientInfoBaseClientMode
    
    Private _LastTimeField As Date
    
    Private _LoginTimeField As Date
    
    Private _OnlyIdField As String
    
    Private _PrevTimeField As Date
    
    Private _UserIdField As String
    
    Private _UserNameField As String
    
    ''' <summary>
    ''' XmlSerializer requires Order on every element in a class once any element uses it. A new
    ''' property must take the next Order value (9 here), or serialization throws.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, [Order]:=0)>  _
    Public Property _HostName() As String
        Get
            Return Me._HostNameField
        End Get
        Set
            Me._HostNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, [Order]:=1)>  _
    Public Property _IpAddress() As String
        Get
            Return Me._IpAddressField
        End Get
        Set
            Me._IpAddressField = value
        End Set
    End Property
    
    ''' <summary>
    ''' _JoinMode and the three Date properties have no IsNullable because they are value types and
    ''' are always sent. An unset Date goes out as Date.MinValue, not as nil.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute([Order]:=2)>  _
    Public Property _JoinMode() As ClientInfoBaseClientMode
        Get
            Return Me._JoinModeField
        End Get
        Set
            Me._JoinModeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute([Order]:=3)>  _
    Public Property _LastTime() As Date
        Get
            Return Me._LastTimeField
        End Get
        Set
            Me._LastTimeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute([Order]:=4)>  _
    Public Property _LoginTime() As Date
        Get
            Return Me._LoginTimeField
        End Get
        Set
            Me._LoginTimeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, [Order]:=5)>  _
    Public Property _OnlyId() As String
        Get
            Return Me._OnlyIdField
        End Get
        Set
            Me._OnlyIdField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute([Order]:=6)>  _
    Public Property _PrevTime() As Date
        Get
            Return Me._PrevTimeField
        End Get
        Set
            Me._PrevTimeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, [Order]:=7)>  _
    Public Property _UserId() As String
        Get
            Return Me._UserIdField
        End Get
        Set
            Me._UserIdField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, [Order]:=8)>  _
    Public Property _UserName() As String
        Get
            Return Me._UserNameField
        End Get
        Set
            Me._UserNameField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "3.0.4506.2152"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/WcfClientClass")>  _
Partial Public Class SendXsReturn
    
    Private _FileNameField As String
    
    Private _StateField As String
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, [Order]:=0)>  _
    Public Property _FileName() As String
        Get
            Return Me._FileNameField
        End Get
        Set
            Me._FileNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, [Order]:=1)>  _
    Public Property _State() As String
        Get
            Return Me._StateField
        End Get
        Set
            Me._StateField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("svcutil", "3.0.4506.2152"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/WcfClientClass")>  _
Partial Public Class XsBytes
    
    ''' <summary>
    ''' These types use the datacontract namespace, while the message members that carry them use
    ''' tempuri. Each element must stay in the namespace declared on its own type.
    ''' </summary>
    Private _BytesField() As Byte
    
    Private _FileNameField As String
    
    Private _FullFileNameField As String
    
    ''' <summary>
    ''' base64Binary sends the array as text about 4/3 its size. For example, 3000 bytes become 4000
    ''' characters, so message size limits must allow for the larger form.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true, [Order]:=0)>  _
    Public Property _Bytes() As Byte()
        Get
            Return Me._BytesField
        End Get
        Set
            Me._BytesField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, [Order]:=1)>  _
    Public Property _FileName() As String
        Get
            Return Me._FileNameField
        End Get
        Set
            Me._FileNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, [Order]:=2)>  _
    Public Property _FullFileName() As String
        Get
            Return Me._FullFileNameField
        End Get
        Set
            Me._FullFileNameField = value
        End Set
    End Property
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="Join", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class Join
    
    ''' <summary>
    ''' MeInfo is the only body member, so a null MeInfo sends a nil element and no client details.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public MeInfo As ClientInfoBase
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal MeInfo As ClientInfoBase)
        MyBase.New
        Me.MeInfo = MeInfo
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="test", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class testRequest
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="testResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class testResponse
    
    ''' <summary>
    ''' The single string in the reply is read from the element named testResult.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public testResult As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal testResult As String)
        MyBase.New
        Me.testResult = testResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="ImAlive", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class ImAliveRequest
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public sId As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sId As String)
        MyBase.New
        Me.sId = sId
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="ImAliveResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class ImAliveResponse
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="GetAllUser", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class GetAllUserRequest
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="GetAllUserResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class GetAllUserResponse
    
    ''' <summary>
    ''' The array is wrapped in one element, with each entry an item in the datacontract namespace.
    ''' A null array is sent as nil, and an empty array as an empty wrapper, so callers must handle
    ''' both.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/WcfClientClass"), _
     System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public GetAllUserResult() As ClientInfoBase
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetAllUserResult() As ClientInfoBase)
        MyBase.New
        Me.GetAllUserResult = GetAllUserResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="FileLength", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class FileLengthRequest
    
    ''' <summary>
    ''' The three strings go out in the order sPathBz, sBz, sFile. The element names come from the
    ''' field names, so their case must stay exactly as written.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public sPathBz As String
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)> _
    Public sBz As String
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)> _
    Public sFile As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sPathBz As String, ByVal sBz As String, ByVal sFile As String)
        MyBase.New
        Me.sPathBz = sPathBz
        Me.sBz = sBz
        Me.sFile = sFile
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="FileLengthResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class FileLengthResponse
    
    ''' <summary>
    ''' The result is a Long with no IsNullable, so it is always present. Lengths above
    ''' Integer.MaxValue (2,147,483,647) fit.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public FileLengthResult As Long
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal FileLengthResult As Long)
        MyBase.New
        Me.FileLengthResult = FileLengthResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="DownloadFileBybyte", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class DownloadFileBybyteRequest
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public sPathBz As String
    
    ''' <summary>
    ''' This field is spelled sbz, while the one in FileLengthRequest is sBz. XML names are
    ''' case-sensitive, so the two elements differ on the wire, and renaming either one breaks
    ''' matching with the service.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)> _
    Public sbz As String
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)> _
    Public sFile As String
    
    ''' <summary>
    ''' buffer and lSeek are Long and are sent after the three strings. As a worked sum, a
    ''' 10000-byte file read in chunks of 4096 needs three calls at offsets 0, 4096 and 8192, and
    ''' the last one covers 1808 bytes.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)> _
    Public buffer As Long
    
    <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)> _
    Public lSeek As Long
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sPathBz As String, ByVal sbz As String, ByVal sFile As String, ByVal buffer As Long, ByVal lSeek As Long)
        MyBase.New
        Me.sPathBz = sPathBz
        Me.sbz = sbz
        Me.sFile = sFile
        Me.buffer = buffer
        Me.lSeek = lSeek
    End Sub
End Class

<System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
<System.ServiceModel.MessageContractAttribute(WrapperName:="DownloadFileBybyteResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)> _
Partial Public Class DownloadFileBybyteResponse
    
    ''' <summary>
    ''' The chunk arrives as base64 text. A null result comes back as nil, so callers must check for
    ''' Nothing before reading its length.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true), _
     System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)> _
    Public DownloadFileBybyteResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal DownloadFileBybyteResult() As Byte)
        MyBase.New
        Me.DownloadFileBybyteResult = DownloadFileBybyteResult
    End Sub
End Class
