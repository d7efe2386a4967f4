' Declares the record layouts and native entry points used to exchange PLU records, hotkey tables
' and message files with scales through PBusDrv.dll. The structures go to the DLL by reference,
' and each has an Initialize method that sizes its fixed arrays to the lengths the marshaling
' attributes declare. Connections are opened either by serial number, port and baud rate or by IP
' address, and each form has a matching disconnect call keyed the same way. File transfers take
' the two reference file names and the address directly.
Imports System.Runtime.InteropServices
''' <summary>
''' One PLU record, laid out field by field in declared order as structures are by default, with its
''' strings marshaled as ANSI text through the Declare statements below.
''' </summary>
Public Structure TPlu
    Public PLUName As String ' //商品名称(英语装载字符串)
    Public LFCode As Long ' //LF码
    Public Code As String ' //厂商代码(英语装载字符串)
    Public BarCode As Integer ' //条形码
    Public UnitPrice As Integer
    Public WeightUnit As Integer ' //重量单位 //0=1g,1=10g,2=100g,3=1kg,4=10g
    Public Deptment As Integer
    Public Tare As Double '  //皮重
    Public ShlefTime As Integer ' //保质期
    Public PackageType As Integer ' //包装类型 0=没有1=编辑2=花　体
    Public PackageWeight As Double ' //包装重量
    Public Tolerance As Integer  ' //允差范围
    Public Message1 As Integer '  //第一行附属信息
    Public Reserved As Byte '   //保留 用于对齐
    Public Reserved1 As Integer '  //保留 用于对齐
    Public Message2 As Integer '  //第二行附属信息
    Public Reserved2 As Byte '   //保留 用于对齐
    Public MultiLabel As Byte '    //多种标签模式 0-不改变 1-1 2-2
    Public Rebate As SByte '      //折扣 0-9 0-.0折
    Public Account As Integer '  //记账信息(保留不用)
    ''' <summary>
    ''' Zeroes every field and sets both text fields to empty strings rather than Nothing, except
    ''' WeightUnit, which starts at 4.
    ''' </summary>
    Public Sub Initialize()
        Me.Account = 0
        Me.BarCode = 0
        Me.Code = ""
        Me.Deptment = 0
        Me.LFCode = 0
        Me.Message1 = 0
        Me.Message2 = 0
        Me.MultiLabel = 0
        Me.PackageType = 0
        Me.PackageWeight = 0
        Me.PLUName = ""
        Me.Rebate = 0
        Me.Reserved = 0
        Me.Reserved1 = 0
        Me.Reserved2 = 0
        Me.ShlefTime = 0
        Me.Tare = 0
        Me.Tolerance = 0
        Me.UnitPrice = 0
        Me.WeightUnit = 4

    End Sub

End Structure
Public Structure TPLUCluster
    ''' <summary>
    ''' Marshaled as an inline block of exactly four TPlu records, so Initialize sizes PLU to that
    ''' count before the cluster is passed to PBusTransferPLUCluster.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, sizeconst:=4)> Public PLU() As TPlu '    //PLU 数组
    Public Sub Initialize()
        ' Upper bound 3 gives indices 0 to 3, four elements, matching SizeConst 4.
        ReDim PLU(3)
        For i As Integer = LBound(PLU) To UBound(PLU)
            PLU(i) = New TPlu
            ' PLU(i) is an array element, so the structure method changes the stored record in
            ' place rather than a copy.
            PLU(i).Initialize()
        Next
    End Sub
End Structure
Public Structure THotkeyTable
    ''' <summary>
    ''' Inline block of 84 integers; the array is Nothing until Initialize creates it.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=84)> Public Hotkey() As Integer
    Public Sub Initialize()
        ' Upper bound 83 gives 84 zeroed entries, matching SizeConst.
        ReDim Hotkey(83)

    End Sub
End Structure

Public Class A_DLL_Call

    ''' <summary>
    ''' Serial form: SerialNO, port name and baud rate pick the link, and PBusDisConnect later takes
    ''' the same SerialNO.
    ''' </summary>
    Public Declare Function PBusConnect Lib "PBusDrv.dll" (ByVal RefLFZKFileName As String, ByVal RefCFGFileName As String, ByVal SerialNO As Short, ByVal CommName As String, ByVal BaudRate As Short) As Integer
    ''' <summary>
    ''' Network form, keyed by IPAddr; PBusDisConnectEx closes it by that same address.
    ''' </summary>
    Public Declare Function PBusConnectEx Lib "PBusDrv.dll" (ByVal RefLFZKFileName As String, ByVal RefCFGFileName As String, ByVal IPAddr As String) As Integer
    Public Declare Function PBusDisConnect Lib "PBusDrv.dll" (ByVal SerialNO As Short) As Integer
    Public Declare Function PBusDisConnectEx Lib "PBusDrv.dll" (ByVal IPAddr As String) As Integer
    ''' <summary>
    ''' Sends four PLU records in one call, since TPLUCluster always holds four.
    ''' </summary>
    Public Declare Function PBusTransferPLUCluster Lib "PBusDrv.dll" (ByRef PLUCluster As TPLUCluster) As Integer
    Public Declare Function PBusTransferMessage Lib "PBusDrv.dll" (ByVal id As Integer, ByVal sMessage As String, ByVal nLen As Integer) As Integer
    Public Declare Function PBusTransferHotkey Lib "PBusDrv.dll" (ByRef HotkeyTable As THotkeyTable, ByVal TableIndex As Integer) As Integer
    Public Declare Function PBusPLUToStr Lib "PBusDrv.dll" (ByRef PLU As TPlu, ByVal LPStr As String) As Integer
    Public Declare Function PBusStrToPLU Lib "PBusDrv.dll" (ByVal LPStr As String, ByRef PLU As TPlu) As Integer
    ''' <summary>
    ''' ANSI MessageBoxA variant, matching the default ANSI string handling of Declare; returns the
    ''' code of the pressed button.
    ''' </summary>
    Declare Function MessageBox Lib "user32.dll" Alias "MessageBoxA" ( _
                    ByVal hwnd As Integer, _
                    ByVal lpText As String, _
                    ByVal lpCaption As String, _
                    ByVal wType As Integer) As Integer '消息通用函数
    Public Declare Function PBusTransferHotkeyFile Lib "PBusDrv.dll" (ByVal RefLFZKFileName As String, ByVal RefCFGFileName As String, ByVal IPAddr As String, ByVal aKeyCount As Integer, ByVal sKeyFileName As String, ByVal dShowProgress As Boolean) As Integer
    ''' <summary>
    ''' The managed name binds to the export PBusTransferMessageFile1, and VBByRefStr lets the DLL
    ''' write back into each String argument.
    ''' </summary>
    Public Declare Function PBusTransferMessageFile Lib "PBusDrv.dll" Alias "PBusTransferMessageFile1" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef RefLFZKFileName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef RefCFGFileName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef IPAddr As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sFileName As String, ByVal dShowProgress As Boolean) As Integer
    ''' <summary>
    ''' Takes the same arguments as PBusTransferMessageFile plus FileType, with strings passed the
    ''' same way.
    ''' </summary>
    Public Declare Function PBusTransferFile Lib "PBusDrv.dll" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef RefLFZKFileName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef RefCFGFileName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef IPAddr As String, ByVal FileType As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sFileName As String, ByVal dShowProgress As Boolean) As Integer
End Class
