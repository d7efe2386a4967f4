''' <summary>
''' Wraps a connection to a scale made through DLLCall and builds the PluFile record for one product
''' from a comma-separated string. Connection settings sit in private fields with fixed initial
''' values behind read-only properties, so only this class changes them. _ConnResult holds the value
''' returned by DLLCall.Connect and is shared by Conn, Disconnect and DelAllPlu, with values above
''' zero treated as a working connection. The two structures give EAN data and label text a
''' sequential layout and fixed-length strings, so they can be marshaled to native code.
''' </summary>
Public Class BarCode

#Region "自身属性定义"
    Private _BarCodeNo As String = "1"
    Private _IpAdd As String = "192.168.1.3"
    Private _Port As String = "2003"
    Private _LabelFormat As Integer = &H11
    Private _FontSize As Integer = &H15
    Private _CodeStartStr As Integer = &H18
    Private _ConnResult As Integer = 0
    Private PLUInfo As PluFile


    Public ReadOnly Property BarCodeNo As String
        Get
            Return _BarCodeNo
        End Get
    End Property

    Public ReadOnly Property IpAdd As String
        Get
            Return _IpAdd
        End Get
    End Property

    Public ReadOnly Property Ports As String
        Get
            Return _Port
        End Get
    End Property

    Public ReadOnly Property LabelFormat As Integer
        Get
            Return _LabelFormat
        End Get
    End Property

    Public ReadOnly Property FontSize As Integer
        Get
            Return _FontSize
        End Get
    End Property

    Public ReadOnly Property StartStr As Integer
        Get
            Dim Value As Integer
            Value = Value
            Return Value
        End Get
    End Property

    Public Property ConnResultValue As Object
        Get
            ' Assigning to the property name inside Get sets its return value. The setter converts
            ' the Object to Integer implicitly, so a non-numeric value throws
            ' InvalidCastException.
            ConnResultValue = _ConnResult
        End Get
        Set(ByVal value As Object)
            _ConnResult = value
        End Set
    End Property

#End Region


#Region "自身函数定义"
    Public Sub Conn()
        ' Any stored value of zero or more is disconnected first, including the initial 0 and the
        ' 0 left by Disconnect. Results of zero or less are reported in a message box and kept in
        ' _ConnResult.
        If _ConnResult >= 0 Then DLLCall.Disconnect(_ConnResult)
        _ConnResult = DLLCall.Connect(_IpAdd, _Port)
        If _ConnResult <= 0 Then
            MsgBox("连接设备失败，请查设备是否就绪或设置是否正确。" & vbCrLf & _
                    "当前信息如下：" & vbCrLf & _
                    "IP:" & _IpAdd & "端口：" & _Port & vbCrLf & _
                    "结果：" & _ConnResult, MsgBoxStyle.Critical, "连接失败")
        End If
    End Sub

    Public Sub Disconnect()
        If Not _ConnResult < 0 Then DLLCall.Disconnect(_ConnResult)
        _ConnResult = 0
    End Sub

#End Region

#Region "自身函数定义"
    Public Sub New()
        _BarCodeNo = "GM"
    End Sub

    ''' <summary>
    ''' Prefixing four zeros gives at least five characters for any non-empty input, and the last
    ''' five are converted to Integer. So "123" gives 123 and "1234567" gives 34567. Empty input
    ''' gives 0, and non-digit text throws InvalidCastException.
    ''' </summary>
    Private Function MakePLUNo(ByVal sSpno As String) As Integer
        If sSpno = "" Then
            Return "000000"
        Else
            Dim spno As String = "0000" & sSpno
            MakePLUNo = spno.Substring(spno.Length - 5, 5)
            MakePLUNo = Format(MakePLUNo, "00000")
        End If
    End Function

    Private Function MakePrice(ByVal nPrice As Double) As Integer

        ' 12.5 formats as "12.50", and removing the point gives 1250.
        Return Format(nPrice, "####0.00").Replace(".", "")
    End Function

    Public Function MakePLUInfoFormStringV2(ByVal sString As String) As PluFile

        Dim sStr() As String = sString.Split(",")
        PLUInfo = Nothing

        Return PLUInfo
    End Function


    ''' <summary>
    ''' Expects at least five fields: product number, price, label text, the UBDate value and the
    ''' weight unit. Fewer fields throw IndexOutOfRangeException.
    ''' </summary>
    Public Function MakePLUInfoFormString(ByVal sString As String) As PluFile
        Dim sStr() As String = sString.Split(",")

        PLUInfo = Nothing
        PLUInfo.Initialize()
        PLUInfo.PLUNo = MakePLUNo(sStr(0))
        PLUInfo.WeightUnit = CInt(sStr(4))
        PLUInfo.UPriceOverride = 1    '改单价IF 0:PLU中包括价格信息，1:PLU中无价格
        PLUInfo.UPrice = MakePrice(CDbl(sStr(1)))  ' 单价
        PLUInfo.LabelFormat1 = _LabelFormat    '打印格式
        PLUInfo.BarFormat = 5  '设置条码的高度--SetEANHeight   
        PLUInfo.EANFlags = _CodeStartStr    '设置码制的标识--SetEANFlag 

        ' PLUNo 123 gives "0012300000", which is ten characters and fits the 11-character ItemCode
        ' buffer together with its terminator.
        PLUInfo.EAN_Data.ItemCode = Format(PLUInfo.PLUNo, "00000") & "00000"
        PLUInfo.EAN_Data.BarCodeType = 0
        PLUInfo.EAN_Data.BarRightData = 1 '设置条码后面生成的位数--SetEANExData 
        PLUInfo.MG = 997  '部门号
        PLUInfo.SBDate = 0
        PLUInfo.UBDate = CInt(sStr(3)) '保质期就是时间差

        ' 改PLU文字
        PLUInfo.Commodity(0).TwsFontSize = _FontSize
        PLUInfo.Commodity(0).TxtValue = sStr(2)

        Return PLUInfo
    End Function

    ''' <summary>
    ''' Opens a connection of its own and stores it in _ConnResult. It returns 1 after the
    ''' delete succeeds. Otherwise it returns the connect result, or 0 after closing the
    ''' connection if the delete throws.
    ''' </summary>
    Public Function DelAllPlu()
        _ConnResult = DLLCall.Connect(_IpAdd, _Port)

        If _ConnResult > 0 Then
            Try
                DLLCall.DelAllPlus(_ConnResult)
                ' After a successful delete, _ConnResult still holds the closed connection's
                ' value, so a later Conn passes it to DLLCall.Disconnect again.
                DLLCall.Disconnect(_ConnResult)
                DelAllPlu = 1
                Exit Function
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, "删除PLU失败")
                Disconnect()
            End Try
        End If
        DelAllPlu = _ConnResult
    End Function
#End Region

End Class

<System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Structure SM_EANData
    ''' <summary>
    ''' SizeConst 11 leaves room for ten characters plus the terminating null when marshaled.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=11)> _
    Public ItemCode As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.I4)> _
    Public BarCodeType As Integer
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.I4)> _
    Public BarRightData As Integer

    Public Sub Initialize()

    End Sub
End Structure

<System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential)> _
Public Structure SM_ASCII_TXT
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.I4)> _
    Public TwsFontSize As Integer
    ''' <summary>
    ''' Holds up to 100 characters of label text plus the terminating null.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=101)> _
    Public TxtValue As String


    Public Sub Initialize()

    End Sub
End Structure
