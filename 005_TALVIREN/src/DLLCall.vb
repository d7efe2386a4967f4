' Declares the record layouts and stdcall entry points used to talk to a scale through
' SMScaleAPI.dll. Connect returns an Integer, and every other function takes an Integer as its
' first argument; after the session, that value goes to Disconnect. Call PluFile's Initialize
' before sending a PluFile, because its three fixed-length arrays are only created there and must
' match the lengths the marshaler expects.
Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Sequential layout keeps the fields in declaration order, so the native side finds them at the
''' expected offsets. Reordering or inserting fields here shifts that layout.
''' </summary>
<StructLayoutAttribute(LayoutKind.Sequential)> _
Public Structure MutilBarcode

    Public Sub Initialize()

    End Sub

    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public MutilBarFunc As Integer '多條碼功能碼
    ''' <summary>
    ''' This is marshaled as an inline buffer of 50 characters. The last slot holds the terminator,
    ''' so a longer string is cut to 49 characters when passed to native code.
    ''' </summary>
    <MarshalAsAttribute(UnmanagedType.ByValTStr, SizeConst:=50)> _
    Public MutilBarData As String '多條碼資料
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public MutilBarType As Integer '多條碼屬性
End Structure

'PLU內容
<StructLayoutAttribute(LayoutKind.Sequential)> _
Public Structure PluFile
    'PLU data -----------  Attribute
    Public Sub Initialize()
        ' Assigning New to each nested structure resets its fields to zero or Nothing before the
        ' nested Initialize calls run.
        EAN_Data = New SM_EANData
        MBarcode1 = New MutilBarcode
        Discount = New SMDiscount
        EAN_Data.Initialize()
        MBarcode1.Initialize()

        ' 0 To 3 gives four elements, matching SizeConst 4 on Commodity. Each element is created
        ' and initialized so no slot keeps default contents.
        ReDim Commodity(0 To 3)
        For i As Integer = LBound(Commodity) To UBound(Commodity)
            Commodity(i) = New SM_ASCII_TXT
            Commodity(i).Initialize()
        Next
        ' 0 To 15 - 1 yields 15 elements, the SizeConst declared on Ingredient.
        ReDim Ingredient(0 To 15 - 1)
        For i As Integer = LBound(Ingredient) To UBound(Ingredient)
            Ingredient(i) = New SM_ASCII_TXT
            Ingredient(i).Initialize()
        Next
        ' 0 To 30 - 1 yields 30 elements, matching SizeConst 30 on SPMessage. Changing the ReDim
        ' bound or the SizeConst alone breaks the match between array and marshaled layout.
        ReDim SPMessage(0 To 30 - 1)
        For i As Integer = LBound(SPMessage) To UBound(SPMessage)
            SPMessage(i) = New SM_ASCII_TXT
            SPMessage(i).Initialize()
        Next
    End Sub
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public PLUNo As Integer           'PLU編號(Scale-T),99999,每一台的PLU號碼不同
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public WeightUnit As Integer      '單位  1-KG 2-LB
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public UPriceOverride As Integer  's 1.YES 2.NO
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public UPrice As Integer          '單價
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public LabelFormat1 As Integer    '標籤格式
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public LabelFormat2 As Integer    '標籤格式
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public BarFormat As Integer       '條碼格式
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public EANFlags As Integer        '標準格式
    <MarshalAsAttribute(UnmanagedType.Struct)> _
    Public EAN_Data As SM_EANData     '49碼資料(23byte)  自由設定
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public MG As Integer              '主類
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public SBDate As Integer          'Sell By Date
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public UBDate As Integer          'Use By Date
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public Cost As Integer            '成本價
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public Tare As Integer            '去皮量
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public QTY As Integer             '數量
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public TaxNo As Integer          '稅號
    'New
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public Traceability As Integer          '追蹤性
    <MarshalAsAttribute(UnmanagedType.I4)> _
    Public TraceabilityL As Integer       '追蹤日期
    '------多條碼---------
    <MarshalAsAttribute(UnmanagedType.Struct)> _
    Public MBarcode1 As MutilBarcode
    '-------多折扣-------------
    <MarshalAsAttribute(UnmanagedType.Struct)> _
    Public Discount As SMDiscount
 ' New End
    '-------------------New
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> _
        Public Commodity As SM_ASCII_TXT() '商品資料
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=15)> _
     Public Ingredient As SM_ASCII_TXT() '成份表
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=30)> _
          Public SPMessage As SM_ASCII_TXT() '特殊訊息
    'New End

End Structure


''' <summary>
''' Each Shared function has an empty body because DllImport routes the call to the named native
''' export. The VB name can differ from the export, as DelAllPlus maps to DelPluFile.
''' </summary>
Public Class DLLCall

    ''' <summary>
    ''' Every import below loads this library name through the normal DLL search at first call.
    ''' </summary>
    Const strDll As String = "SMScaleAPI.dll"

    ' Connect the Scale via the Ethernet.
    <DllImport(strDll, CharSet:=CharSet.Ansi, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="ConnectScale")> _
    Public Shared Function Connect(ByVal IPAddr As String, ByVal Port As Integer) As Integer

    End Function

    ' Close the Scale via the Ethernet.
    <DllImport(strDll, CharSet:=CharSet.Ansi, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="CloseConnect")> _
    Public Shared Function Disconnect(ByVal sock As Integer) As Integer

    End Function

    <DllImport(strDll, CharSet:=CharSet.Ansi, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="DelPluFile")> _
    Public Shared Function DelAllPlus(ByVal sock As Integer) As Integer

    End Function

    ''' <summary>
    ''' PLUData is passed ByRef, so native code receives a pointer to a marshaled copy of the whole
    ''' PluFile, including its inline arrays.
    ''' </summary>
    <DllImport(strDll, CharSet:=CharSet.Ansi, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="SendLPlu")> _
    Public Shared Function SendLabelPLU(ByVal sock As Integer, ByRef PLUData As PluFile) As Integer

    End Function

    ''MainGroup Commands 
    <DllImport(strDll, CharSet:=CharSet.Ansi, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="SendMainGroup")> _
    Public Shared Function SendMainGroup(ByVal sock As Integer, ByRef MGData As MGFile) As Integer

    End Function
    ''' <summary>
    ''' This takes only the Integer handle, with no record argument, and calls the DelMGFile export.
    ''' </summary>
    <DllImport(strDll, CharSet:=CharSet.Ansi, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="DelMGFile")> _
    Public Shared Function DelAllMGs(ByVal sock As Integer) As Integer

    End Function

    ''Department Commands
    <DllImport(strDll, CharSet:=CharSet.Ansi, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="SendDepartment")> _
    Public Shared Function SendDepartment(ByVal sock As Integer, ByRef DeptData As DeptFile) As Integer

    End Function
    ''' <summary>
    ''' Like DelAllMGs, this passes only the Integer handle, here to the DelDeptFile export.
    ''' </summary>
    <DllImport(strDll, CharSet:=CharSet.Ansi, CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="DelDeptFile")> _
    Public Shared Function DelAllDepts(ByVal sock As Integer) As Integer

    End Function

End Class
