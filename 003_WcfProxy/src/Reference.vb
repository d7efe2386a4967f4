''' <summary>
''' Defines the request and response message contracts that a service proxy sends and receives, one
''' class per message. Every class is wrapped: its fields become child elements of one wrapper
''' element named by WrapperName, and all wrappers share one namespace. Each field's Order fixes its
''' position inside the wrapper, and the XmlElement and XmlArray attributes mean the XmlSerializer
''' writes the body, so reference-type fields left as Nothing go out as nil elements. Most responses
''' return a single base64 byte array, while getServerDateTime and VipSubJfDh return strings,
''' GetDset a DataSet and SendXs an array. Every class has a parameterless constructor, and classes
''' with members also take all of them in one constructor.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetData", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataRequest

    ''' <summary>
    ''' Order 0 puts this element first inside the GetData wrapper. Renumbering any Order here
    ''' changes the element sequence on the wire and must match what the service expects. With
    ''' IsNullable true, a Nothing value is written as an element marked nil rather than being left
    ''' out.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String

    ''' <summary>
    ''' Order 1 follows sMode. The element name is taken from the field name exactly as spelled, so
    ''' renaming the field renames the XML element.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sWcfId As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sWcfName As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sNo1 As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sBz As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sLastDate As String

    ''' <summary>
    ''' Last member at Order 6, so a GetData body holds exactly seven string elements in the order
    ''' sMode through sLastTime.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sLastTime As String

    ''' <summary>
    ''' The serializer needs this public parameterless constructor when reading a message. It leaves
    ''' every field Nothing, which would serialize as seven nil elements.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Parameters run in the same sequence as the Order values 0 to 6. Because all seven are
    ''' strings, swapping two arguments still compiles but sends each value under the wrong element
    ''' name.
    ''' </summary>
    Public Sub New(ByVal sMode As String, ByVal sWcfId As String, ByVal sWcfName As String, ByVal sNo1 As String, ByVal sBz As String, ByVal sLastDate As String, ByVal sLastTime As String)
        MyBase.New
        Me.sMode = sMode
        Me.sWcfId = sWcfId
        Me.sWcfName = sWcfName
        Me.sNo1 = sNo1
        Me.sBz = sBz
        Me.sLastDate = sLastDate
        Me.sLastTime = sLastTime
    End Sub
End Class

''' <summary>
''' Reply to GetData, carrying one byte array as its only body element inside the GetDataResponse
''' wrapper.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataResponse

    ''' <summary>
    ''' DataType base64Binary makes the array travel as base64 text, four characters per three bytes
    ''' rounded up. For example, 3 bytes become 4 characters and 4 bytes become 8 characters with
    ''' padding. A Nothing array arrives as a nil element, while a zero-length array arrives as an
    ''' empty element, so callers can tell the two apart.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public GetDataResult() As Byte

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Keeps a reference to the caller's array, not a copy, so changes made to that array after
    ''' construction are visible through this field.
    ''' </summary>
    Public Sub New(ByVal GetDataResult() As Byte)
        MyBase.New
        Me.GetDataResult = GetDataResult
    End Sub
End Class

''' <summary>
''' Request with eleven string members at Order 0 to 10. Some names repeat from GetData at different
''' positions: sMode sits at Order 5 here but at Order 0 in GetDataRequest, so positions cannot be
''' assumed from one message to another.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataAccessVer", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataAccessVerRequest

    ''' <summary>
    ''' First element of the GetDataAccessVer body; a Nothing value is sent as nil like every other
    ''' string here.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGetMode As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sWcfInfo As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sBz As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSc As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSkj As String

    ''' <summary>
    ''' sMode is in the middle of this message (Order 5), after sSkj and before sLastNy.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sLastNy As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sLastTime As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sParaVer As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=9),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sStructureVer As String

    ''' <summary>
    ''' Highest Order in this class, so sGateway is the last element written inside the wrapper.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=10),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateway As String

    ''' <summary>
    ''' Used by the serializer; every one of the eleven fields starts as Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' The argument list mirrors Order 0 to 10 one for one. With eleven string parameters, a
    ''' misplaced argument is not caught by the compiler, so named arguments are the surest way to
    ''' call this.
    ''' </summary>
    Public Sub New(ByVal sGetMode As String, ByVal sWcfInfo As String, ByVal sBz As String, ByVal sSc As String, ByVal sSkj As String, ByVal sMode As String, ByVal sLastNy As String, ByVal sLastTime As String, ByVal sParaVer As String, ByVal sStructureVer As String, ByVal sGateway As String)
        MyBase.New
        Me.sGetMode = sGetMode
        Me.sWcfInfo = sWcfInfo
        Me.sBz = sBz
        Me.sSc = sSc
        Me.sSkj = sSkj
        Me.sMode = sMode
        Me.sLastNy = sLastNy
        Me.sLastTime = sLastTime
        Me.sParaVer = sParaVer
        Me.sStructureVer = sStructureVer
        Me.sGateway = sGateway
    End Sub
End Class

''' <summary>
''' Reply to GetDataAccessVer with one base64 byte array, following the same nil-versus-empty rule
''' as the other byte results.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataAccessVerResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataAccessVerResponse

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public GetDataAccessVerResult() As Byte

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Stores the given array reference unchanged.
    ''' </summary>
    Public Sub New(ByVal GetDataAccessVerResult() As Byte)
        MyBase.New
        Me.GetDataAccessVerResult = GetDataAccessVerResult
    End Sub
End Class

''' <summary>
''' The only request that leads with binary data: a byte array at Order 0 followed by five strings.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="AcceptXs", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class AcceptXsRequest

    ''' <summary>
    ''' Sent as base64 text, so the element grows to about four thirds of the raw size. For example,
    ''' a 300-byte array becomes 400 characters. Nothing is sent as a nil element.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public dZipSet() As Byte

    ''' <summary>
    ''' Order 1 to 5 continue with strings; sWcfInfo, sBz, sSc and sSkj appear in the same relative
    ''' order as in GetDataAccessVerRequest.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sWcfInfo As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sBz As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSc As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSkj As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateway As String

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' The byte array is assigned by reference, so filling or changing it after this call still
    ''' affects what is serialized when the message is sent.
    ''' </summary>
    Public Sub New(ByVal dZipSet() As Byte, ByVal sWcfInfo As String, ByVal sBz As String, ByVal sSc As String, ByVal sSkj As String, ByVal sGateway As String)
        MyBase.New
        Me.dZipSet = dZipSet
        Me.sWcfInfo = sWcfInfo
        Me.sBz = sBz
        Me.sSc = sSc
        Me.sSkj = sSkj
        Me.sGateway = sGateway
    End Sub
End Class

''' <summary>
''' Reply to AcceptXs, again a single base64 byte array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="AcceptXsResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class AcceptXsResponse

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public AcceptXsResult() As Byte

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal AcceptXsResult() As Byte)
        MyBase.New
        Me.AcceptXsResult = AcceptXsResult
    End Sub
End Class

''' <summary>
''' Same fields as GetDataRequest with sWcfMode added in front at Order 0. Every other member moves
''' down one place, so sMode is at Order 1 and sLastTime at Order 7 here, against 0 and 6 in
''' GetDataRequest.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataByWcf", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataByWcfRequest

    ''' <summary>
    ''' New first element that has no counterpart in the GetData body.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sWcfMode As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sWcfId As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sWcfName As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sNo1 As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sBz As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sLastDate As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sLastTime As String

    ''' <summary>
    ''' Parameterless form for deserialization; all eight fields start as Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Eight string parameters in Order sequence, with sWcfMode first, so a call copied from the
    ''' GetDataRequest constructor would shift every value by one element.
    ''' </summary>
    Public Sub New(ByVal sWcfMode As String, ByVal sMode As String, ByVal sWcfId As String, ByVal sWcfName As String, ByVal sNo1 As String, ByVal sBz As String, ByVal sLastDate As String, ByVal sLastTime As String)
        MyBase.New
        Me.sWcfMode = sWcfMode
        Me.sMode = sMode
        Me.sWcfId = sWcfId
        Me.sWcfName = sWcfName
        Me.sNo1 = sNo1
        Me.sBz = sBz
        Me.sLastDate = sLastDate
        Me.sLastTime = sLastTime
    End Sub
End Class

''' <summary>
''' Reply to GetDataByWcf with one base64 byte array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataByWcfResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataByWcfResponse

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public GetDataByWcfResult() As Byte

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal GetDataByWcfResult() As Byte)
        MyBase.New
        Me.GetDataByWcfResult = GetDataByWcfResult
    End Sub
End Class

''' <summary>
''' Same seven members in the same Order as GetDataRequest. Only the wrapper name differs, so the
''' wrapper element alone tells the two messages apart on the wire.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataByDset", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataByDsetRequest

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sWcfId As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sWcfName As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sNo1 As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sBz As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sLastDate As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sLastTime As String

    ''' <summary>
    ''' Used by the serializer; leaves all seven strings Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Argument order matches GetDataRequest's constructor exactly, so the same call shape works
    ''' for both classes.
    ''' </summary>
    Public Sub New(ByVal sMode As String, ByVal sWcfId As String, ByVal sWcfName As String, ByVal sNo1 As String, ByVal sBz As String, ByVal sLastDate As String, ByVal sLastTime As String)
        MyBase.New
        Me.sMode = sMode
        Me.sWcfId = sWcfId
        Me.sWcfName = sWcfName
        Me.sNo1 = sNo1
        Me.sBz = sBz
        Me.sLastDate = sLastDate
        Me.sLastTime = sLastTime
    End Sub
End Class

''' <summary>
''' Reply to GetDataByDset, one base64 byte array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDataByDsetResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDataByDsetResponse

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public GetDataByDsetResult() As Byte

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal GetDataByDsetResult() As Byte)
        MyBase.New
        Me.GetDataByDsetResult = GetDataByDsetResult
    End Sub
End Class

''' <summary>
''' No body members, so the request body is just an empty GetDsetBytes wrapper element; all
''' selection is left to the operation itself.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDsetBytes", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDsetBytesRequest

    Public Sub New()
        MyBase.New
    End Sub
End Class

''' <summary>
''' Reply carrying a single base64 byte array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDsetBytesResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDsetBytesResponse

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public GetDsetBytesResult() As Byte

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Keeps the caller's array reference.
    ''' </summary>
    Public Sub New(ByVal GetDsetBytesResult() As Byte)
        MyBase.New
        Me.GetDsetBytesResult = GetDsetBytesResult
    End Sub
End Class

''' <summary>
''' Also has no members; the body is an empty GetDset wrapper element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDset", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDsetRequest

    Public Sub New()
        MyBase.New
    End Sub
End Class

''' <summary>
''' The only response here whose result is a DataSet rather than bytes or a string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="GetDsetResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class GetDsetResponse

    ''' <summary>
    ''' DataSet implements IXmlSerializable, so the serializer writes it through the DataSet's own
    ''' schema-and-data XML instead of field by field. A Nothing value arrives as a nil element.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public GetDsetResult As System.Data.DataSet

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Stores the DataSet reference as given; the same object is shared with the caller.
    ''' </summary>
    Public Sub New(ByVal GetDsetResult As System.Data.DataSet)
        MyBase.New
        Me.GetDsetResult = GetDsetResult
    End Sub
End Class

''' <summary>
''' Request mixing a string, a Short, an array of XsBytes items and two strings, in Order 0 to 4.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="SendXs", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class SendXsRequest

    ''' <summary>
    ''' Unlike most string members here, the field name has no leading s, and the element name
    ''' follows it as spelled.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public WcfMode As String

    ''' <summary>
    ''' Short is a value type and has no nullable setting, so this element is always written. It
    ''' ranges from -32768 to 32767 and is 0 when built with the parameterless constructor.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
    Public nRetNum As Short

    ''' <summary>
    ''' XmlArray makes the array a container element named oXsByte with one child per item.
    ''' XmlArrayItem places those children in their own namespace, separate from the wrapper's.
    ''' Nothing yields a nil container, and a zero-length array yields an empty container.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true),  _
     System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://schemas.datacontract.org/2004/07/WcfClientClass")>  _
    Public oXsByte() As XsBytes

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sXsSharedPath As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sXsBackPath As String

    ''' <summary>
    ''' Parameterless form: WcfMode and the paths start as Nothing, the array as Nothing, and
    ''' nRetNum as 0.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Parameters follow Order 0 to 4. The XsBytes array is stored by reference, so its items are
    ''' not copied.
    ''' </summary>
    Public Sub New(ByVal WcfMode As String, ByVal nRetNum As Short, ByVal oXsByte() As XsBytes, ByVal sXsSharedPath As String, ByVal sXsBackPath As String)
        MyBase.New
        Me.WcfMode = WcfMode
        Me.nRetNum = nRetNum
        Me.oXsByte = oXsByte
        Me.sXsSharedPath = sXsSharedPath
        Me.sXsBackPath = sXsBackPath
    End Sub
End Class

''' <summary>
''' Reply to SendXs; the result is an array of SendXsReturn items, not a byte array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="SendXsResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class SendXsResponse

    ''' <summary>
    ''' Same container layout as the request's array: a nil container for Nothing, an empty one for
    ''' zero items, and items in the separate item namespace.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true),  _
     System.Xml.Serialization.XmlArrayItemAttribute(Namespace:="http://schemas.datacontract.org/2004/07/WcfClientClass")>  _
    Public SendXsResult() As SendXsReturn

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal SendXsResult() As SendXsReturn)
        MyBase.New
        Me.SendXsResult = SendXsResult
    End Sub
End Class

''' <summary>
''' The wrapper name starts with a lower-case letter, and XML names are case-sensitive, so it must
''' match the operation name exactly. Field names such as sSKJ and sGateWay are cased differently
''' from sSkj and sGateway in other messages, and those spellings carry over to the element names.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="getServerDateTime", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class getServerDateTimeRequest

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sNo1 As String

    ''' <summary>
    ''' Element name is sSKJ, not sSkj, because it is taken from this field's spelling.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSKJ As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sInfo As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Five string parameters in Order 0 to 4.
    ''' </summary>
    Public Sub New(ByVal sMode As String, ByVal sNo1 As String, ByVal sSKJ As String, ByVal sInfo As String, ByVal sGateWay As String)
        MyBase.New
        Me.sMode = sMode
        Me.sNo1 = sNo1
        Me.sSKJ = sSKJ
        Me.sInfo = sInfo
        Me.sGateWay = sGateWay
    End Sub
End Class

''' <summary>
''' Reply whose result is a plain string rather than bytes.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="getServerDateTimeResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class getServerDateTimeResponse

    ''' <summary>
    ''' Arrives as Nothing when the service sends a nil element, so callers should check it before
    ''' parsing it.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public getServerDateTimeResult As String

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal getServerDateTimeResult As String)
        MyBase.New
        Me.getServerDateTimeResult = getServerDateTimeResult
    End Sub
End Class

''' <summary>
''' Request with six strings at Order 0 to 5 followed by two base64 byte arrays at Order 6 and 7.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipSubJfDh", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class VipSubJfDhRequest

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sNo1 As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSkj As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSky As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sNy As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sOnlyid As String

    ''' <summary>
    ''' oPara and oSub are each base64 text with the same rule as the other byte fields: Nothing
    ''' becomes nil, and a zero-length array becomes an empty element.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public oPara() As Byte

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public oSub() As Byte

    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Both byte arrays are kept by reference; the strings are immutable, so only the arrays can
    ''' change after construction.
    ''' </summary>
    Public Sub New(ByVal sGateWay As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sNy As String, ByVal sOnlyid As String, ByVal oPara() As Byte, ByVal oSub() As Byte)
        MyBase.New
        Me.sGateWay = sGateWay
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sNy = sNy
        Me.sOnlyid = sOnlyid
        Me.oPara = oPara
        Me.oSub = oSub
    End Sub
End Class

''' <summary>
''' Reply to VipSubJfDh; the result is a string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipSubJfDhResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class VipSubJfDhResponse

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public VipSubJfDhResult As String

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal VipSubJfDhResult As String)
        MyBase.New
        Me.VipSubJfDhResult = VipSubJfDhResult
    End Sub
End Class

''' <summary>
''' Request with eight string members plus one Decimal, nJe at Order 6.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipJfDh", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class VipJfDhRequest

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sNo1 As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSkj As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSky As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sId As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sPassword As String

    ''' <summary>
    ''' Decimal is a value type with no nullable setting, so nJe is always written and is 0 after
    ''' the parameterless constructor.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=6)>  _
    Public nJe As Decimal

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=7),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sInfo As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=8),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String

    ''' <summary>
    ''' Serializer constructor; all eight strings start as Nothing and nJe as 0.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Nine parameters in Order 0 to 8, with the Decimal in seventh place between sPassword and
    ''' sInfo.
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

''' <summary>
''' Reply to VipJfDh with a single base64 byte array.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="VipJfDhResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class VipJfDhResponse

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
    Public VipJfDhResult() As Byte

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal VipJfDhResult() As Byte)
        MyBase.New
        Me.VipJfDhResult = VipJfDhResult
    End Sub
End Class

''' <summary>
''' Request with six strings at Order 0 to 5, sharing the sMode, sNo1, sSkj and sSky prefix with
''' VipJfDhRequest and adding sMessage before sGateWay.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="UpdateOk", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
Public Class UpdateOkRequest

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMode As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sNo1 As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=2),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSkj As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=3),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sSky As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=4),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sMessage As String

    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=5),  _
     System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public sGateWay As String

    ''' <summary>
    ''' Used by the serializer; leaves all six fields Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Arguments follow Order 0 to 5, so sMessage must be passed fifth and sGateWay last.
    ''' </summary>
    Public Sub New(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sMessage As String, ByVal sGateWay As String)
        MyBase.New
        Me.sMode = sMode
        Me.sNo1 = sNo1
        Me.sSkj = sSkj
        Me.sSky = sSky
        Me.sMessage = sMessage
        Me.sGateWay = sGateWay
    End Sub
End Class
