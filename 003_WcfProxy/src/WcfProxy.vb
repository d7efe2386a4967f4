' Defines the wrapped request and response message bodies for a set of WCF service operations.
' Each request class names its operation's wrapper element and carries that operation's inputs as
' ordered body members. Each matching response class carries a single result member, except
' UpdateOkResponse, which carries none. A caller fills a request through its field-per-argument
' constructor, WCF writes the fields inside the wrapper element in ascending Order, and the reply
' is read into the class whose wrapper is the operation name plus Response. The classes share no
' state; each is a bag of public, mutable fields, and element names come straight from field
' names, so renaming a field or changing an Order changes what goes over the wire.
Option Strict On
Option Explicit On


<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="UpdateOkResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class UpdateOkResponse
    
    ''' <summary>
    ''' Nothing is declared in this class besides this constructor, so the reply's wrapper element
    ''' arrives empty, and receiving it only signals that the operation returned.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipFill", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class VipFillRequest
    
    ''' <summary>
    ''' Order 0 puts this element first inside the VipFill wrapper. The parameterized constructor
    ''' below takes its arguments in the same order as the Order values 0 through 8, so adding or
    ''' moving a member means updating both. With IsNullable set, XmlSerializer writes a Nothing
    ''' string as an element marked nil instead of leaving it out.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sMode As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    ''' <summary>
    ''' Like every member here without an ElementName, the element is named exactly after the field,
    ''' so a rename in code is also a rename on the wire.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSkj As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSky As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sId As String
    
    ''' <summary>
    ''' The string is serialized as given; this class applies no transformation to it.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sPassword As String
    
    ''' <summary>
    ''' Decimal is a value type, so it can never be Nothing and takes no IsNullable setting. A
    ''' request built with the parameterless constructor sends 0 here unless the field is assigned.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6)> _
    Public nJe As Decimal
    
    ''' <summary>
    ''' The members from here on sit after the numeric nJe at Order 6, so their positions stay fixed
    ''' as long as nJe keeps its slot.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sInfo As String
    
    ''' <summary>
    ''' The element is spelled sGateWay, with a capital W. CheckVer, changeVipPassword and
    ''' GetPdInstSpxx use sGateway instead, and because XML names are case-sensitive the two
    ''' spellings are distinct elements.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateWay As String
    
    ''' <summary>
    ''' Leaves every string Nothing and nJe at 0. XmlSerializer needs a public parameterless
    ''' constructor to create instances while reading.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Assigns each argument to the field of the same name. Me is required because each parameter
    ''' shadows its field; without it the assignment would go to the parameter and the field would
    ''' stay unset. Every argument except nJe is a String, so two swapped arguments still compile
    ''' and silently land in the wrong elements.
    ''' </summary>
    Public Sub New(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, ByVal sInfo As String, ByVal sGateWay As String)
        MyBase.New
        Me.sMode = sMode
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sId = sId
        Me.sPassword = sPassword
        Me.nJe = nJe
        Me.sInfo = sInfo
        Me.sGateWay = sGateWay
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipFillResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class VipFillResponse
    
    ''' <summary>
    ''' This is the reply's only body member. It is a plain String, unlike the base64 byte-array
    ''' results of most other replies in this file, so callers read it directly with no decoding.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public VipFillResult As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Lets a reply be built in code with its result already set, with the same content the
    ''' serializer would produce when reading it.
    ''' </summary>
    Public Sub New(ByVal VipFillResult As String)
        MyBase.New
        Me.VipFillResult = VipFillResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipFillV2", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class VipFillV2Request
    
    ''' <summary>
    ''' VipFillV2 has the same members as VipFillRequest, except that sNy is inserted at Order 1,
    ''' which pushes every later member up by one. For example, sGateWay is Order 8 in VipFill but
    ''' Order 9 here, so the two requests cannot stand in for each other on the wire.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sMode As String
    
    ''' <summary>
    ''' Second in both the element order and the constructor's parameter list; it is the one member
    ''' that VipFill lacks.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNy As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSkj As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSky As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sId As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sPassword As String
    
    ''' <summary>
    ''' nJe is Order 7 here rather than 6, because sNy shifted it; it still defaults to 0 when
    ''' unset.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7)> _
    Public nJe As Decimal
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sInfo As String
    
    ''' <summary>
    ''' As in VipFillRequest, this member is last and spelled sGateWay.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=9), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateWay As String
    
    ''' <summary>
    ''' Leaves all strings, including sNy, as Nothing, which goes out as nil elements, and nJe at 0.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Callers moving a call from VipFillRequest must insert sNy as the second argument. Its
    ''' neighbours are all Strings, so an argument list missing it fails only on count, but one with
    ''' sNy in the wrong slot compiles and shifts values into the wrong elements.
    ''' </summary>
    Public Sub New(ByVal sMode As String, ByVal sNy As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, ByVal sInfo As String, ByVal sGateWay As String)
        MyBase.New
        Me.sMode = sMode
        Me.sNy = sNy
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sId = sId
        Me.sPassword = sPassword
        Me.nJe = nJe
        Me.sInfo = sInfo
        Me.sGateWay = sGateWay
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipFillV2Response", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class VipFillV2Response
    
    ''' <summary>
    ''' Like VipFillResult, this result is a String. Only the element name differs, so code reading
    ''' one can read the other by swapping the field.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public VipFillV2Result As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal VipFillV2Result As String)
        MyBase.New
        Me.VipFillV2Result = VipFillV2Result
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipJzSub", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class VipJzSubRequest
    
    ''' <summary>
    ''' Unlike the VipFill requests, this request puts sGateWay first, at Order 0, so the gateway
    ''' element leads the wrapper instead of closing it.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateWay As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSkj As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSky As String
    
    ''' <summary>
    ''' The same sNy name as in VipFillV2Request, but at Order 4 here. Each wrapper fixes its own
    ''' positions, so no position carries over between operations.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNy As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sLsh As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sonlyid As String
    
    ''' <summary>
    ''' DataType base64Binary makes the byte array travel as base64 text inside a single element,
    ''' and IsNullable writes a Nothing array as a nil element. This class neither builds nor
    ''' inspects the bytes.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7), _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)> _
    Public oPara() As Byte
    
    ''' <summary>
    ''' Same encoding as oPara. The last member, at Order 8.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8), _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)> _
    Public oSub() As Byte
    
    ''' <summary>
    ''' Leaves both byte arrays Nothing, so they are sent nil unless they are assigned first.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' The byte arrays are stored by reference, not copied. If the caller changes oPara or oSub
    ''' after construction but before the message is serialized, the changed bytes are what gets
    ''' sent.
    ''' </summary>
    Public Sub New(ByVal sGateWay As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sNy As String, ByVal sLsh As String, ByVal sonlyid As String, ByVal oPara() As Byte, ByVal oSub() As Byte)
        MyBase.New
        Me.sGateWay = sGateWay
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sNy = sNy
        Me.sLsh = sLsh
        Me.sonlyid = sonlyid
        Me.oPara = oPara
        Me.oSub = oSub
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipJzSubResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class VipJzSubResponse
    
    ''' <summary>
    ''' The reply's base64 text is decoded back into this array when the message is read. A nil
    ''' element leaves it Nothing, so callers must check for Nothing before using Length or
    ''' indexing.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)> _
    Public VipJzSubResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal VipJzSubResult() As Byte)
        MyBase.New
        Me.VipJzSubResult = VipJzSubResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetSeekZVip", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetSeekZVipRequest
    
    ''' <summary>
    ''' The GetSeekZVip, GetSeekQVip, GetZVip and GetQVip requests all have these same seven string
    ''' members in the same Order. They differ only in wrapper name, so the wrapper element alone
    ''' tells the service which operation is meant.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sScanMode As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSkj As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSky As String
    
    ''' <summary>
    ''' Follows the three common members at Orders 1 to 3; it and sSeekId are the only members whose
    ''' names speak of seeking.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSeekMode As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSeekId As String
    
    ''' <summary>
    ''' The last member at Order 6, spelled sGateWay, matching the VipFill requests rather than
    ''' CheckVer.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateWay As String
    
    ''' <summary>
    ''' Every member is a String, so an instance built this way sends seven nil elements until its
    ''' fields are filled.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' All seven parameters are Strings, so the compiler catches only a wrong count; the argument
    ''' order must match the Order values by hand.
    ''' </summary>
    Public Sub New(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String)
        MyBase.New
        Me.sScanMode = sScanMode
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sSeekMode = sSeekMode
        Me.sSeekId = sSeekId
        Me.sGateWay = sGateWay
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetSeekZVipResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetSeekZVipResponse
    
    ''' <summary>
    ''' Decoded from base64 on receipt; it is Nothing when the reply's element is nil.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)> _
    Public GetSeekZVipResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetSeekZVipResult() As Byte)
        MyBase.New
        Me.GetSeekZVipResult = GetSeekZVipResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetSeekQVip", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetSeekQVipRequest
    
    ''' <summary>
    ''' Identical in name, type and Order to GetSeekZVipRequest's first member; only the enclosing
    ''' wrapper differs.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sScanMode As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSkj As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSky As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSeekMode As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSeekId As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateWay As String
    
    ''' <summary>
    ''' Leaves all seven strings Nothing, as in the other seek requests.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Same signature as the GetSeekZVipRequest constructor, so switching between the two
    ''' operations only means building the other class with the same arguments.
    ''' </summary>
    Public Sub New(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String)
        MyBase.New
        Me.sScanMode = sScanMode
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sSeekMode = sSeekMode
        Me.sSeekId = sSeekId
        Me.sGateWay = sGateWay
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetSeekQVipResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetSeekQVipResponse
    
    ''' <summary>
    ''' The byte-array result of GetSeekQVip, in the same base64 form as the GetSeekZVip result.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)> _
    Public GetSeekQVipResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetSeekQVipResult() As Byte)
        MyBase.New
        Me.GetSeekQVipResult = GetSeekQVipResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetZVip", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetZVipRequest
    
    ''' <summary>
    ''' GetZVip uses the same member layout as the seek requests above, so code filling one can fill
    ''' this the same way.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sScanMode As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSkj As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSky As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSeekMode As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSeekId As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateWay As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Argument order is scan mode, the three common strings, the seek pair, then the gateway,
    ''' matching Orders 0 to 6.
    ''' </summary>
    Public Sub New(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String)
        MyBase.New
        Me.sScanMode = sScanMode
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sSeekMode = sSeekMode
        Me.sSeekId = sSeekId
        Me.sGateWay = sGateWay
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetZVipResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetZVipResponse
    
    ''' <summary>
    ''' The result arrives as base64 and is decoded into bytes; check for Nothing before reading it.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)> _
    Public GetZVipResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetZVipResult() As Byte)
        MyBase.New
        Me.GetZVipResult = GetZVipResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetQVip", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetQVipRequest
    
    ''' <summary>
    ''' GetQVip completes the group of four requests that share this exact layout.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sScanMode As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSkj As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSky As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSeekMode As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSeekId As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateWay As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Assigns the same seven fields, in the same sequence, as the other three constructors of this
    ''' shape.
    ''' </summary>
    Public Sub New(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String)
        MyBase.New
        Me.sScanMode = sScanMode
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sSeekMode = sSeekMode
        Me.sSeekId = sSeekId
        Me.sGateWay = sGateWay
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetQVipResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetQVipResponse
    
    ''' <summary>
    ''' Like the other byte-array results, it is left Nothing when the reply's element is nil.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)> _
    Public GetQVipResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetQVipResult() As Byte)
        MyBase.New
        Me.GetQVipResult = GetQVipResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="CheckVer", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class CheckVerRequest
    
    ''' <summary>
    ''' CheckVer is the smallest request with members, just three strings, and sNo1 leads it at
    ''' Order 0.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sUpdateId As String
    
    ''' <summary>
    ''' Spelled sGateway with a lower-case w. The element name follows the field exactly, so it is
    ''' not interchangeable with the sGateWay elements of other requests.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateway As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Argument order sNo1, sUpdateId, sGateway matches Orders 0 to 2. All three are Strings, so
    ''' swapping two of them still compiles.
    ''' </summary>
    Public Sub New(ByVal sNo1 As String, ByVal sUpdateId As String, ByVal sGateway As String)
        MyBase.New
        Me.sNo1 = sNo1
        Me.sUpdateId = sUpdateId
        Me.sGateway = sGateway
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="CheckVerResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class CheckVerResponse
    
    ''' <summary>
    ''' Returned as base64 bytes rather than text, so callers decode it themselves if it holds
    ''' structured content. It is Nothing if the element was nil.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)> _
    Public CheckVerResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal CheckVerResult() As Byte)
        MyBase.New
        Me.CheckVerResult = CheckVerResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="changeVipPassword", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class changeVipPasswordRequest
    
    ''' <summary>
    ''' changeVipPassword begins with the same sNo1, sSkj, sSky run used at the front of the seek
    ''' requests, here at Orders 0 to 2.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSkj As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSky As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sCardId As String
    
    ''' <summary>
    ''' Serialized as given, like every other string member.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNewPassword As String
    
    ''' <summary>
    ''' Spelled sGateway with a lower-case w, as in CheckVer, and placed mid-message at Order 5
    ''' rather than first or last.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateway As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sDogId As String
    
    ''' <summary>
    ''' Unlike the single sInfo strings of the VipFill requests, this is a String array.
    ''' XmlArrayAttribute wraps all items in one sInfo element, and XmlArrayItemAttribute puts each
    ''' item element in the serialization arrays namespace rather than the wrapper's namespace. A
    ''' Nothing array is written as a nil sInfo element, and an empty array as an sInfo element with
    ''' no items.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7), _
     System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true), _
     System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://schemas.microsoft.com/2003/10/Serialization/Arrays")> _
    Public sInfo() As String
    
    ''' <summary>
    ''' Leaves sInfo as Nothing rather than an empty array, which XmlSerializer writes differently,
    ''' as explained on the field.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' The sInfo array is stored by reference, so changing its elements before the call is
    ''' serialized changes what is sent.
    ''' </summary>
    Public Sub New(ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sCardId As String, ByVal sNewPassword As String, ByVal sGateway As String, ByVal sDogId As String, ByVal sInfo() As String)
        MyBase.New
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sCardId = sCardId
        Me.sNewPassword = sNewPassword
        Me.sGateway = sGateway
        Me.sDogId = sDogId
        Me.sInfo = sInfo
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="changeVipPasswordResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class changeVipPasswordResponse
    
    ''' <summary>
    ''' This reply's result is a String, as with the VipFill operations.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public changeVipPasswordResult As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal changeVipPasswordResult As String)
        MyBase.New
        Me.changeVipPasswordResult = changeVipPasswordResult
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetPdInstSpxx", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetPdInstSpxxRequest
    
    ''' <summary>
    ''' GetPdInstSpxx puts sGateway, lower-case w, first at Order 0, like the sGateWay of VipJzSub
    ''' but with the other spelling.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sGateway As String
    
    ''' <summary>
    ''' A Short is serialized as an XML short, so only values from -32768 to 32767 fit. As a value
    ''' type it is never nil and defaults to 0.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)> _
    Public iWs As Short
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sIfBc As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sValue As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNy As String
    
    ''' <summary>
    ''' Followed by the three common strings, which here sit at Orders 6 to 8 instead of at the
    ''' front as in other requests.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sBz As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sNo1 As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSkj As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8), _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> _
    Public sSky As String
    
    ''' <summary>
    ''' The last member, a Decimal, which defaults to 0 when the parameterless constructor is used.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=9)> _
    Public nPdsl As Decimal
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' The numeric arguments come second (iWs) and last (nPdsl), mirroring Orders 1 and 9. The
    ''' seven strings between them are positional, so two swapped String arguments compile without
    ''' warning.
    ''' </summary>
    Public Sub New(ByVal sGateway As String, ByVal iWs As Short, ByVal sIfBc As String, ByVal sValue As String, ByVal sNy As String, ByVal sBz As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal nPdsl As Decimal)
        MyBase.New
        Me.sGateway = sGateway
        Me.iWs = iWs
        Me.sIfBc = sIfBc
        Me.sValue = sValue
        Me.sNy = sNy
        Me.sBz = sBz
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.nPdsl = nPdsl
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetPdInstSpxxResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Partial Public Class GetPdInstSpxxResponse
    
    ''' <summary>
    ''' The result is base64-decoded into bytes on receipt, and it is Nothing when the reply's
    ''' element is nil.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)> _
    Public GetPdInstSpxxResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetPdInstSpxxResult() As Byte)
        MyBase.New
        Me.GetPdInstSpxxResult = GetPdInstSpxxResult
    End Sub
End Class
