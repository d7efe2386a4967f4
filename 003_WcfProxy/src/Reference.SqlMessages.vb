' Defines the wrapped message bodies that a WCF client exchanges with a service: gateway and SQL
' strings, byte arrays, ids, commands and messages going out, and Booleans, strings, byte arrays
' or objects coming back. Most operations pair a Request class holding its parameters as ordered
' body members with a Response class holding the single return value, or nothing when the
' operation returns no value. The serializer builds each object through its parameterless
' constructor and then fills the public fields, while callers use the full constructor to set
' every field in one call. Wrapper names, the wrapper namespace, member order and the exact casing
' of field names together form the wire contract, so each must match the service. The imported
' namespace supplies ClientInfoBase, which ClientItemAdded carries as an array.
Imports WcfClientClass



''' <summary>
''' Request body for CheckAndRunMore. With IsWrapped true, both fields are written inside one
''' element named by WrapperName in WrapperNamespace. The service matches on that wrapper, not on
''' the class name, so the class can be renamed but the wrapper values cannot. DebuggerStepThrough
''' makes the debugger step over these constructors.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="CheckAndRunMore", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class CheckAndRunMoreRequest
    
    ''' <summary>
    ''' Order 0 puts this element first inside the wrapper. IsNullable makes XmlSerializer write
    ''' Nothing as an element flagged nil rather than leaving it out, so the element is always
    ''' present in the body.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String
    
    ''' <summary>
    ''' DataType base64Binary sends the byte array as base64 text, so three bytes travel as four
    ''' characters. A Nothing array is written as a nil element, while an empty array becomes an
    ''' empty element.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public dTableBytes() As Byte
    
    ''' <summary>
    ''' The serializer calls this constructor to create the object before it fills the fields from
    ''' an incoming message, so the constructor must stay public and parameterless.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Sets both body fields in one call. The array is assigned by reference, not copied, so
    ''' changes made to the caller's array before the message is serialized show up in what is sent.
    ''' </summary>
    Public Sub New(ByVal sGateWay As String, ByVal dTableBytes() As Byte)
        MyBase.New
        Me.sGateWay = sGateWay
        Me.dTableBytes = dTableBytes
    End Sub
End Class

''' <summary>
''' Reply wrapper for CheckAndRunMore, carrying one Boolean result.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="CheckAndRunMoreResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class CheckAndRunMoreResponse
    
    ''' <summary>
    ''' Boolean is a value type, so IsNullable is not set. If the element is absent, the field keeps
    ''' its default of False after construction.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
    Public CheckAndRunMoreResult As Boolean
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal CheckAndRunMoreResult As Boolean)
        MyBase.New
        Me.CheckAndRunMoreResult = CheckAndRunMoreResult
    End Sub
End Class

''' <summary>
''' Request body for RunSqlMore. It has the same shape as CheckAndRunMoreRequest, but its gateway
''' field is spelled sGateway with a lowercase w.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="RunSqlMore", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class RunSqlMoreRequest
    
    ''' <summary>
    ''' The field name becomes the XML element name, and XML names are case-sensitive. sGateway here
    ''' and sGateWay in the other requests are therefore different elements, and each must keep the
    ''' casing the service reads.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateway As String
    
    ''' <summary>
    ''' Order 1 places the bytes after the gateway. Base64 and nil handling are the same as in
    ''' CheckAndRunMoreRequest.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public dTableBytes() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Argument order follows the Order values of the body members.
    ''' </summary>
    Public Sub New(ByVal sGateway As String, ByVal dTableBytes() As Byte)
        MyBase.New
        Me.sGateway = sGateway
        Me.dTableBytes = dTableBytes
    End Sub
End Class

''' <summary>
''' Reply wrapper for RunSqlMore, carrying one Boolean. It defaults to False when the element is
''' absent.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="RunSqlMoreResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class RunSqlMoreResponse
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
    Public RunSqlMoreResult As Boolean
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal RunSqlMoreResult As Boolean)
        MyBase.New
        Me.RunSqlMoreResult = RunSqlMoreResult
    End Sub
End Class

''' <summary>
''' Request body for CheckAndRun. It carries a gateway and three SQL strings as body members in
''' Order 0 through 3.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="CheckAndRun", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class CheckAndRunRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String
    
    ''' <summary>
    ''' Order values fix the sequence of elements inside the wrapper. A new member takes the next
    ''' free number, because renumbering existing members changes the XML the service receives.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSqlCheck As String
    
    ''' <summary>
    ''' Order 2 places this string third, after sSqlCheck.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSqlHaveRun As String
    
    ''' <summary>
    ''' Order 3 places this string last. Like the other strings, Nothing is sent as a nil element.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSqlNoHaveRun As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Parameters follow the same sequence as Order 0 to 3, so positional callers fill the fields
    ''' in wire order.
    ''' </summary>
    Public Sub New(ByVal sGateWay As String, ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String)
        MyBase.New
        Me.sGateWay = sGateWay
        Me.sSqlCheck = sSqlCheck
        Me.sSqlHaveRun = sSqlHaveRun
        Me.sSqlNoHaveRun = sSqlNoHaveRun
    End Sub
End Class

''' <summary>
''' Reply wrapper for CheckAndRun, carrying one Boolean result.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="CheckAndRunResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class CheckAndRunResponse
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
    Public CheckAndRunResult As Boolean
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal CheckAndRunResult As Boolean)
        MyBase.New
        Me.CheckAndRunResult = CheckAndRunResult
    End Sub
End Class

''' <summary>
''' Request body for RunOneOneS, with gateway, SQL and mode strings. Its fields match
''' RunOneOneRequest exactly, so only WrapperName tells the two operations apart on the wire.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="RunOneOneS", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class RunOneOneSRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSql As String
    
    ''' <summary>
    ''' sMode is passed through unchanged. Nothing here checks its value.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sGateWay As String, ByVal sSql As String, ByVal sMode As String)
        MyBase.New
        Me.sGateWay = sGateWay
        Me.sSql = sSql
        Me.sMode = sMode
    End Sub
End Class

''' <summary>
''' Reply for RunOneOneS with one string result. A nil element deserializes as Nothing, so callers
''' must allow for it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="RunOneOneSResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class RunOneOneSResponse
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public RunOneOneSResult As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal RunOneOneSResult As String)
        MyBase.New
        Me.RunOneOneSResult = RunOneOneSResult
    End Sub
End Class

''' <summary>
''' Request body for RunOneOne. It has the same three ordered strings as RunOneOneSRequest under a
''' different wrapper name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="RunOneOne", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class RunOneOneRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSql As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Stores the three strings in their Order sequence of gateway, SQL and mode.
    ''' </summary>
    Public Sub New(ByVal sGateWay As String, ByVal sSql As String, ByVal sMode As String)
        MyBase.New
        Me.sGateWay = sGateWay
        Me.sSql = sSql
        Me.sMode = sMode
    End Sub
End Class

''' <summary>
''' Reply for RunOneOne, carrying a nullable string result.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="RunOneOneResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class RunOneOneResponse
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public RunOneOneResult As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal RunOneOneResult As String)
        MyBase.New
        Me.RunOneOneResult = RunOneOneResult
    End Sub
End Class

''' <summary>
''' Request body for RunSql, carrying only a gateway and SQL text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="RunSql", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class RunSqlRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSql As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sGateWay As String, ByVal sSql As String)
        MyBase.New
        Me.sGateWay = sGateWay
        Me.sSql = sSql
    End Sub
End Class

''' <summary>
''' RunSqlResponse has no body members, so the reply is an empty wrapper element and gives the
''' caller no result value.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="RunSqlResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class RunSqlResponse
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

''' <summary>
''' Request body for GetDataSetByBytes. It carries a gateway, SQL text and an array of table names.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataSetByBytes", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataSetByBytesRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSql As String
    
    ''' <summary>
    ''' XmlArray writes one sTablenames element holding one child per string, and XmlArrayItem puts
    ''' those children in the separate namespace given here rather than in the wrapper namespace. A
    ''' Nothing array is sent as nil, and an empty array becomes an empty element.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true), System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://schemas.microsoft.com/2003/10/Serialization/Arrays")>  _
    Public sTablenames() As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' The table-name array is stored by reference, just like the byte arrays in the other
    ''' requests.
    ''' </summary>
    Public Sub New(ByVal sGateWay As String, ByVal sSql As String, ByVal sTablenames() As String)
        MyBase.New
        Me.sGateWay = sGateWay
        Me.sSql = sSql
        Me.sTablenames = sTablenames
    End Sub
End Class

''' <summary>
''' Reply for GetDataSetByBytes, carrying the result as a byte array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataSetByBytesResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataSetByBytesResponse
    
    ''' <summary>
    ''' The result arrives as base64 text and is decoded back into bytes. Interpreting those bytes
    ''' is left to the caller, and a nil element yields Nothing.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public GetDataSetByBytesResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetDataSetByBytesResult() As Byte)
        MyBase.New
        Me.GetDataSetByBytesResult = GetDataSetByBytesResult
    End Sub
End Class

''' <summary>
''' Request body for GetDataTableByBytes. It carries only a gateway and SQL text, with no table
''' names.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataTableByBytes", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataTableByBytesRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSql As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sGateWay As String, ByVal sSql As String)
        MyBase.New
        Me.sGateWay = sGateWay
        Me.sSql = sSql
    End Sub
End Class

''' <summary>
''' Reply for GetDataTableByBytes, carrying a base64-encoded byte array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataTableByBytesResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataTableByBytesResponse
    
    ''' <summary>
    ''' A nil element yields Nothing rather than an empty array, so callers must check for both.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public GetDataTableByBytesResult() As Byte
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetDataTableByBytesResult() As Byte)
        MyBase.New
        Me.GetDataTableByBytesResult = GetDataTableByBytesResult
    End Sub
End Class

''' <summary>
''' Request body for KillLongWcfConnection, carrying only the gateway string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="KillLongWcfConnection", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class KillLongWcfConnectionRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sGateWay As String)
        MyBase.New
        Me.sGateWay = sGateWay
    End Sub
End Class

''' <summary>
''' The empty reply body means the operation returns no value to the caller.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="KillLongWcfConnectionResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class KillLongWcfConnectionResponse
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

''' <summary>
''' Request body for CreateLongWcfConnection, carrying only the gateway string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="CreateLongWcfConnection", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class CreateLongWcfConnectionRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sGateWay As String)
        MyBase.New
        Me.sGateWay = sGateWay
    End Sub
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="CreateLongWcfConnectionResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class CreateLongWcfConnectionResponse
    
    ''' <summary>
    ''' The string returned by the service for CreateLongWcfConnection. It can be Nothing when the
    ''' element is sent as nil.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public CreateLongWcfConnectionResult As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal CreateLongWcfConnectionResult As String)
        MyBase.New
        Me.CreateLongWcfConnectionResult = CreateLongWcfConnectionResult
    End Sub
End Class

''' <summary>
''' Request body for SendMessage, carrying an id and a message string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="SendMessage", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class SendMessageRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sid As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMessage As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sid As String, ByVal sMessage As String)
        MyBase.New
        Me.sid = sid
        Me.sMessage = sMessage
    End Sub
End Class

''' <summary>
''' Empty reply wrapper, so SendMessage returns nothing.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="SendMessageResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class SendMessageResponse
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

''' <summary>
''' Request body for WcfToWcf. It has the same two members as SendMessageRequest, so only the
''' wrapper name selects the operation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="WcfToWcf", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class WcfToWcfRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sid As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMessage As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sid As String, ByVal sMessage As String)
        MyBase.New
        Me.sid = sid
        Me.sMessage = sMessage
    End Sub
End Class

''' <summary>
''' Empty reply wrapper for WcfToWcf.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="WcfToWcfResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class WcfToWcfResponse
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

''' <summary>
''' Request body for Monitor_Command, carrying an id, a command string and a mode string in Order 0
''' to 2.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="Monitor_Command", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class Monitor_CommandRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sId As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sCommand As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sId As String, ByVal sCommand As String, ByVal sMode As String)
        MyBase.New
        Me.sId = sId
        Me.sCommand = sCommand
        Me.sMode = sMode
    End Sub
End Class

''' <summary>
''' Empty reply wrapper, so Monitor_Command returns no value.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="Monitor_CommandResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class Monitor_CommandResponse
    
    Public Sub New()
        MyBase.New
    End Sub
End Class

''' <summary>
''' Request body for GetObjectValue, carrying an id, a sGet string and a mode string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetObjectValue", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetObjectValueRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sId As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGet As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sId As String, ByVal sGet As String, ByVal sMode As String)
        MyBase.New
        Me.sId = sId
        Me.sGet = sGet
        Me.sMode = sMode
    End Sub
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetObjectValueResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetObjectValueResponse
    
    ''' <summary>
    ''' Declared as Object, so XmlSerializer records the runtime type with xsi:type and can handle
    ''' only types it knows. Callers must cast the result and should expect Nothing for a nil
    ''' element.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public GetObjectValueResult As Object
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetObjectValueResult As Object)
        MyBase.New
        Me.GetObjectValueResult = GetObjectValueResult
    End Sub
End Class

''' <summary>
''' Message body with WrapperName ReceiveMessage. The class name matches the wrapper without a
''' Request suffix, and it carries the same id and message pair as SendMessageRequest.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="ReceiveMessage", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class ReceiveMessage
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sId As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMessage As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sId As String, ByVal sMessage As String)
        MyBase.New
        Me.sId = sId
        Me.sMessage = sMessage
    End Sub
End Class

''' <summary>
''' Message body with WrapperName CodsGetMessage. It has the same id and message members and casing
''' as ReceiveMessage.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="CodsGetMessage", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class CodsGetMessage
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sId As String
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMessage As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sId As String, ByVal sMessage As String)
        MyBase.New
        Me.sId = sId
        Me.sMessage = sMessage
    End Sub
End Class

''' <summary>
''' Message body for ClientItemAdded, carrying an array of ClientInfoBase from the imported
''' namespace.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="ClientItemAdded", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class ClientItemAdded
    
    ''' <summary>
    ''' Array items are written in the data-contract namespace named after WcfClientClass, which is
    ''' the namespace ClientInfoBase is imported from, so both sides resolve the same type. Nothing
    ''' is sent as nil.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true), System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://schemas.datacontract.org/2004/07/WcfClientClass")>  _
    Public sData() As ClientInfoBase
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sData() As ClientInfoBase)
        MyBase.New
        Me.sData = sData
    End Sub
End Class

''' <summary>
''' Request body whose wire wrapper is GetCardId, while the class is named GetCardIdSolicit. The
''' service sees only the WrapperName, so the class name can differ.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetCardId", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetCardIdSolicit
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sId As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal sId As String)
        MyBase.New
        Me.sId = sId
    End Sub
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetCardIdResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetCardIdResponse
    
    ''' <summary>
    ''' Card id string returned for GetCardId. It is Nothing when the service sends a nil element.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public GetCardIdResult As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    Public Sub New(ByVal GetCardIdResult As String)
        MyBase.New
        Me.GetCardIdResult = GetCardIdResult
    End Sub
End Class
