' Declares the native ClSmApi.dll entry points and the fixed-layout records they exchange, so a
' caller can connect to a scale, push PLU records and disconnect. Connect returns a handle that
' the caller must pass to SendLabelPLU and Disconnect, and every PluFile needs Initialize before
' it is marshaled.
Imports System.Runtime.InteropServices
Module DLLCall
    ''' <summary>
    ''' Status codes returned by the library; PluStruClass compares SendLabelPLU results with the
    ''' literal 6, which is E_OK here.
    ''' </summary>
    Public Const E_OK = &H6
    Public Const invalid_plu_number = &H7
    Public Const invalid_barcode_number = &H8
    Public Const invalid_isf_number = &H9
    Public Const invalid_nutrition_number = &HA
    Public Const invalid_sans_number = &HB
    Public Const invalid_text_number = &HC
    Public Const invalid_ingredient_number = &HD
    Public Const invalid_tare_number = &HE
    Public Const user_need_confirm_to_overwrite = &HF
    Public Const Invalid_scale_number = &H10
    Public Const Communication_Err = &H11

    ''' <summary>
    ''' One text slot: the marshaler copies TxtValue inline as a fixed 35-character buffer, so
    ''' longer text is cut off.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Structure SM_ASCII_TXT
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=35)> _
        Dim TxtValue As String
        Dim TwsFontSize As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
     Structure Sm_EAN_data
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=20)> _
        Dim ItemCode As String
        Dim BarCodeType As Integer
        Dim BarRightData As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
     Structure Sm_Nutrition_Unit
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=10)> _
        Dim txtCalorieName As String         '热量名称

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=5)> _
        Dim txtCalorie As String             '热量

        Dim servingBQty As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=3)> _
        Dim servingBUnit As String
    End Structure

    ''' <summary>
    ''' Field order and SizeConst values define the native memory layout, so reordering or resizing
    ''' any member changes what the library reads.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Structure PluFile
        Dim PLUNo As Integer
        Dim UPrice As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=5)>
        Dim Commodity() As SM_ASCII_TXT
        Dim UBDate As Integer
        Dim WeightUnit As Integer
        Dim UPriceOverride As Integer
        Dim LabelFormat1 As Integer
        Dim LabelFormat2 As Integer
        Dim LabelFormat3 As Integer
        Dim LabelFormat4 As Integer
        Dim BarFormat As Integer
        Dim EANFlags As Integer
        Dim EAN_Data As Sm_EAN_data
        Dim MG As Integer
        Dim SBDate As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=5)>
        Dim SpText() As SM_ASCII_TXT
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=15)>
        Dim Ingredient() As SM_ASCII_TXT
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=30)> _
        Dim SPMessage() As SM_ASCII_TXT
        Dim Nutrition As Sm_Nutrition_Unit

        ''' <summary>
        ''' ReDim n creates n+1 elements, so these lengths match the SizeConst values 5, 5, 15 and
        ''' 30; ByValArray members must already exist when the record is marshaled.
        ''' </summary>
        Public Sub Initialize()
            ReDim Commodity(4)
            ReDim SpText(4)
            ReDim Ingredient(14)
            ReDim SPMessage(29)
        End Sub
    End Structure


    ''' <summary>
    ''' Callers treat a result of zero or below as a failed connection and anything else as the
    ''' handle for later calls.
    ''' </summary>
    <DllImport("ClSmApi.dll", EntryPoint:="ConnectSM", CharSet:=CharSet.Unicode, ExactSpelling:=False, _
        CallingConvention:=CallingConvention.StdCall)> _
    Public Function Connect(ByVal SmIP As String, ByVal SMPort As Integer) As Integer
    End Function
    ''' <summary>
    ''' ByRef hands the native side a pointer to the whole marshaled record.
    ''' </summary>
    <DllImport("ClSmApi.dll", EntryPoint:="SendLabelPLU", CharSet:=CharSet.Unicode, ExactSpelling:=False, _
        CallingConvention:=CallingConvention.StdCall)> _
    Public Function SendLabelPLU(ByVal Conn As Integer, ByRef SendPluFile As PluFile) As Integer
    End Function

    <DllImport("ClSmApi.dll", EntryPoint:="DisConnectSM", CharSet:=CharSet.Unicode, ExactSpelling:=False, _
        CallingConvention:=CallingConvention.StdCall)> _
    Public Function Disconnect(ByVal Conn As Integer) As Integer
    End Function
End Module
