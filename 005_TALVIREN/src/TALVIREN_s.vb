' Three structures whose attributes fix an unmanaged layout in declaration order: each Int32
' becomes a 4-byte integer and each Name an inline 17-character buffer.
Imports System.Runtime.InteropServices

Public Structure DeptFile
    <MarshalAs(UnmanagedType.I4)>
    Dim RecordNo As Int32           '@序號
    <MarshalAs(UnmanagedType.I4)>
    Dim RecSize As Int32            '@紀錄大小
    ''' <summary>
    ''' The buffer includes the terminating null, so at most 16 characters of Name survive; with
    ''' ANSI characters Name ends at byte 25, and CodeType is padded to offset 28, giving 32 bytes.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValTStr, sizeConst:=17)>
    Dim Name As String              '16 N1名稱
    <MarshalAs(UnmanagedType.I4)>
    Dim CodeType As Int32           '#條碼型態
End Structure

Public Structure MGFile
    <MarshalAs(UnmanagedType.I4)>
    Dim RecordNo As Int32           '@序號
    <MarshalAs(UnmanagedType.I4)>
    Dim RecSize As Int32            '@紀錄大小
    <MarshalAs(UnmanagedType.I4)>
    Dim LnDeptNo As Int32           '@所屬部門號
    ''' <summary>
    ''' Name spans offsets 12 to 29 here, so TaxRateNo is padded to offset 32 and the structure
    ''' takes 36 bytes.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValTStr, sizeConst:=17)>
    Dim Name As String              '16 N1名稱
    <MarshalAs(UnmanagedType.I4)>
    Dim TaxRateNo As Int32          '#關連稅率
End Structure

''' <summary>
''' Ten Int32 fields marshal to 40 bytes with no padding.
''' </summary>
Public Structure SMDiscount
    <MarshalAs(UnmanagedType.I4)>
    Dim StartDate As Int32          '@開始日
    <MarshalAs(UnmanagedType.I4)>
    Dim StartTime As Int32          '@開始時間
    <MarshalAs(UnmanagedType.I4)>
    Dim EndDate As Int32            '@結束日
    <MarshalAs(UnmanagedType.I4)>
    Dim EndTime As Int32            '@結束時間
    <MarshalAs(UnmanagedType.I4)>
    Dim FirstLIM As Int32           '@第一限額
    <MarshalAs(UnmanagedType.I4)>
    Dim Within1stLIM As Int32       '@第一限額內
    <MarshalAs(UnmanagedType.I4)>
    Dim SecondLIM As Int32          '@第二限額
    <MarshalAs(UnmanagedType.I4)>
    Dim Within2ndLIM As Int32       '@二限額內
    <MarshalAs(UnmanagedType.I4)>
    Dim DisType As Int32            '@折扣類別
    <MarshalAs(UnmanagedType.I4)>
    Dim MarkDown As Int32           '#係數設定
End Structure
