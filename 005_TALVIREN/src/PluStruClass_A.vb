' Turns rows of a DataTable into tab-separated PLU records in a text file, and passes prepared
' files to scales through the A_DLL_Call and DLLCall wrappers. Each row is mapped by a
' "Property:Column" list. setMeValue finds a property of this class by name through reflection,
' and the property setters normalise the value into the single shared Plu record. supdateConfig
' then overrides chosen fields, and MakeOnePluFileLine writes Plu out as one line. Because Plu is
' one instance field, each row must be fully built and written before the next row is reset into
' it. The send methods hand a file path, together with lfzk.dat and system.cfg from the assembly
' folder, to the scale library, and report the outcome through the d_SendShow callback or the log.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Threading
Imports TMC_Tools
Public Class PluStruClass_A
    Implements IDisposable, ITmc_Interface
#Region "定义"
    ''' <summary>
    ''' The one TPlu record that every property setter writes into and that MakeOnePluFileLine
    ''' reads; it is reset by Initialize in the constructor and again before each table row.
    ''' </summary>
    Dim Plu As TPlu
    ''' <summary>
    ''' Number of trailing characters MakePLUNo keeps from an item number; it must be set before
    ''' Code is assigned, because MakePLUNo uses it in Substring.
    ''' </summary>
    Public Property spno_len As Integer Implements ITmc_Interface.spno_len
    ''' <summary>
    ''' Comma-separated "Name:Value" pairs, applied through setValueForStrRow after each row's own
    ''' values, so any property named here overrides what the table supplied.
    ''' </summary>
    Public Property supdateConfig() As String Implements ITmc_Interface.supdateConfig
        Get
            Return _supdateConfig
        End Get
        Set(ByVal value As String)
            _supdateConfig = value
        End Set
    End Property
    ''' <summary>
    ''' Folder whose files sendToTmc sends; CheckisRun refuses to run when it is blank or holds no
    ''' files.
    ''' </summary>
    Public Property sTmcPath() As String Implements ITmc_Interface.sTmcPath
        Get
            Return _sTmcPath
        End Get
        Set(ByVal value As String)
            _sTmcPath = value
        End Set
    End Property
    ''' <summary>
    ''' Comma-separated "ip:port" entries; sendToTmc indexes the part after the colon, so an entry
    ''' without a colon throws.
    ''' </summary>
    Public Property sIpConfig() As String Implements ITmc_Interface.sIpConfig
        Get
            Return _sIpConfig
        End Get
        Set(ByVal value As String)
            _sIpConfig = value
        End Set
    End Property
    ''' <summary>
    ''' The setter goes through MakePLUNo, so the stored value is a number built from the last
    ''' spno_len characters, not the raw text given.
    ''' </summary>
    Property Code() As String
        Get
            Return Plu.Code
        End Get
        Set(ByVal value As String)
            Plu.Code = MakePLUNo(value)
        End Set
    End Property
    Property pluName() As String
        Get
            Return Plu.PLUName
        End Get
        Set(ByVal value As String)
            Plu.PLUName = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the raw text because Plu.LFCode receives only the numeric Val of it; the getter
    ''' returns this text rather than the number.
    ''' </summary>
    Dim _LFcode As String
    Property LFCode() As String
        Get
            Return _LFcode
        End Get
        Set(ByVal value As String)
            ' Val reads leading numeric characters and gives 0 when there are none, e.g. "12ab"
            ' becomes 12 and "ab" becomes 0.
            Plu.LFCode = Val(value)
            _LFcode = value
        End Set
    End Property

    ''' <summary>
    ''' Stored through Val, so leading zeros are lost ("00123" is kept as 123), and the getter
    ''' returns that numeric form as text.
    ''' </summary>
    Property barCode() As String
        Get
            Return Plu.BarCode
        End Get
        Set(ByVal value As String)
            Plu.BarCode = Val(value)
        End Set
    End Property
    Property unitPrice() As String
        Get
            Return Plu.UnitPrice
        End Get
        Set(ByVal value As String)
            ' MakePrice stores the price in hundredths, e.g. "12.5" is stored as 1250.
            Plu.UnitPrice = MakePrice(value)
        End Set
    End Property
    Property WeightUnit() As String
        Get
            Return Plu.WeightUnit
        End Get
        Set(ByVal value As String)
            Plu.WeightUnit = value
        End Set
    End Property
    Property Deptment() As String
        Get
            Return Plu.Deptment
        End Get
        Set(ByVal value As String)
            Plu.Deptment = value
        End Set
    End Property
    ''' <summary>
    ''' Tare, ShlefTime, PackageType, PackageWeight, Tolerance and Account all pass through Val, so
    ''' text that is not numeric becomes 0 instead of raising an error.
    ''' </summary>
    Property Tare() As String
        Get
            Return Plu.Tare
        End Get
        Set(ByVal value As String)
            Plu.Tare = Val(value)
        End Set
    End Property
    Property ShlefTime() As String
        Get
            Return Plu.ShlefTime
        End Get
        Set(ByVal value As String)
            Plu.ShlefTime = Val(value)
        End Set
    End Property
    Property PackageType() As String
        Get
            Return Plu.PackageType
        End Get
        Set(ByVal value As String)
            Plu.PackageType = Val(value)
        End Set
    End Property
    Property PackageWeight() As String
        Get
            Return Plu.PackageWeight
        End Get
        Set(ByVal value As String)
            Plu.PackageWeight = Val(value)
        End Set
    End Property
    Property Tolerance() As String
        Get
            Return Plu.Tolerance
        End Get
        Set(ByVal value As String)
            Plu.Tolerance = Val(value)
        End Set
    End Property
    ''' <summary>
    ''' 售价编号
    ''' </summary>
    Property Message1() As Integer
        Get
            Return Plu.Message1
        End Get
        Set(ByVal value As Integer)
            Plu.Message1 = value
        End Set
    End Property

    Property Reserved() As Byte
        Get
            Return Plu.Reserved
        End Get
        Set(ByVal value As Byte)
            Plu.Reserved = value
        End Set
    End Property
    Property Reserved1() As String
        Get
            Return Plu.Reserved1
        End Get
        Set(ByVal value As String)
            Plu.Reserved1 = value
        End Set
    End Property
    ''' <summary>
    ''' 效期编号
    ''' </summary>
    Property Message2() As Integer
        Get
            Return Plu.Message2
        End Get
        Set(ByVal value As Integer)
            Plu.Message2 = value
        End Set
    End Property
    Property Reserved2() As Byte
        Get
            Return Plu.Reserved2
        End Get
        Set(ByVal value As Byte)
            Plu.Reserved2 = value
        End Set
    End Property
    Property MultiLabel() As Byte
        Get
            Return Plu.MultiLabel
        End Get
        Set(ByVal value As Byte)
            Plu.MultiLabel = value
        End Set
    End Property
    ''' <summary>
    ''' Signed byte; setMeValue converts with CSByte, so a value outside -128..127 raises an
    ''' OverflowException, which MakeTmcTextFile catches and reports.
    ''' </summary>
    Property Rebate() As SByte
        Get
            Return Plu.Rebate
        End Get
        Set(ByVal value As SByte)
            Plu.Rebate = value
        End Set
    End Property
    Property Account() As String
        Get
            Return Plu.Account
        End Get
        Set(ByVal value As String)
            Plu.Account = Val(value)
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Column order is fixed: a leading "0", then 17 Plu fields from PLUName to MultiLabel, then
    ''' two trailing "0" columns, giving 20 tab-separated columns; Reserved, Reserved1 and Reserved2
    ''' are not written, and any reader of this file depends on this order.
    ''' </summary>
    Public Function MakeOnePluFileLine() As String
        Dim sString As String
        sString = ""
        sString += "0" + vbTab
        sString += Plu.PLUName.ToString() + vbTab
        sString += Plu.LFCode.ToString() + vbTab
        sString += Plu.Code.ToString() + vbTab
        sString += Plu.BarCode.ToString() + vbTab
        sString += Plu.UnitPrice.ToString() + vbTab
        sString += Plu.WeightUnit.ToString() + vbTab
        sString += Plu.Deptment.ToString() + vbTab
        sString += Plu.Tare.ToString() + vbTab
        sString += Plu.ShlefTime.ToString() + vbTab
        sString += Plu.PackageType.ToString() + vbTab
        sString += Plu.PackageWeight.ToString() + vbTab
        sString += Plu.Tolerance.ToString() + vbTab
        sString += Plu.Message1.ToString() + vbTab
        sString += Plu.Message2.ToString() + vbTab
        sString += Plu.Account.ToString() + vbTab


        sString += Plu.Rebate.ToString() + vbTab
        sString += Plu.MultiLabel.ToString() + vbTab

        sString += "0" + vbTab
        sString += "0"
        Return sString
    End Function
    ''' <summary>
    ''' Initializes Plu so its fields are ready before any property setter runs.
    ''' </summary>
    Public Sub New()
        Plu.Initialize()
    End Sub
    Private Sub InitClass()
    End Sub
    Dim _sTmcPath As String = ""
    Dim _sIpConfig As String = ""
    Dim _supdateConfig As String = ""
    ''' <summary>
    ''' 切换
    ''' </summary>
    ''' <remarks>切换编号</remarks>
    Private Function MakePLUNo(ByVal sSpno As String) As Integer
        If sSpno = "" Then Return "000000"
        Dim barCodeNo As Integer
        Dim strNO As String = "00" & sSpno
        barCodeNo = CInt(strNO.Substring(strNO.Length - spno_len, spno_len))
        Dim sSpno0 As String = ""
        For i As Integer = 1 To spno_len
            sSpno0 += "0"
        Next
        Dim sRes As String = Format(barCodeNo, "00000000")
        Return CInt(sRes)
    End Function
    ''' <summary>
    ''' Rounds to two decimals and removes the point, so the result is in hundredths: 3.456 gives
    ''' "3.46" and then 346, and -1.5 gives "-1.50" and then -150. The String argument from
    ''' unitPrice is converted to Double on the way in, so text that is not numeric throws.
    ''' </summary>
    Private Function MakePrice(ByVal nPrice As Double) As Integer
        Dim Price As String
        Price = Format(CType(nPrice, Double), "####0.00")

        Return ( _
            Price.Replace(".", "") _
            )
    End Function
    Dim _ConnResult As Integer = 0
    ''' <summary>
    ''' Looks up a public instance property by name, ignoring case, so "unitprice" finds unitPrice.
    ''' Unknown names return silently. Only Integer, Double, Byte, SByte and String properties are
    ''' assigned; numeric types go through Val first, and String properties leave conversion to
    ''' their own setters.
    ''' </summary>
    Private Sub setMeValue(ByVal sName As String, ByVal sValue As String)
        Dim info As System.Reflection.PropertyInfo = Me.[GetType]().GetProperty(sName, System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.SetProperty)
        If info Is Nothing Then Return
        Dim t As Type = info.PropertyType
        If t Is GetType(Integer) Then
            info.SetValue(Me, CInt(Val(sValue)), Nothing)
        End If
        If t Is GetType(Double) Then
            info.SetValue(Me, CDbl(Val(sValue)), Nothing)
        End If
        If t Is GetType(Byte) Then
            info.SetValue(Me, CByte(Val(sValue)), Nothing)
        End If
        If t Is GetType(SByte) Then
            info.SetValue(Me, CSByte(Val(sValue)), Nothing)
        End If
        If t Is GetType(String) Then
            info.SetValue(Me, sValue, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Parses "Name:Value,Name:Value", e.g. "Tare:5,Deptment:2". An entry without a colon throws
    ''' IndexOutOfRangeException, and a value containing ',' or ':' is cut at that character.
    ''' </summary>
    Private Sub setValueForStrRow(ByVal sStrRow As String)
        If sStrRow = "" Then Return
        Dim ss As String = sStrRow
        Dim cc() As String = ss.Split(",")
        For i As Integer = 0 To cc.Count - 1
            Dim cc1() As String = cc(i).Split(":")
            setMeValue(cc1(0), cc1(1))
        Next
    End Sub

    ''' <summary>
    ''' Passes only when both settings are non-blank and sTmcPath holds at least one file; a folder
    ''' that does not exist makes GetFiles throw here instead of returning False.
    ''' </summary>
    Private Function CheckisRun() As Boolean
        If sIpConfig.Trim() = "" Then Return False
        If sTmcPath.Trim() = "" Then Return False
        If Directory.GetFiles(sTmcPath).Length <= 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Declared As String, so the Boolean results come back as "True" or "False". A null or empty
    ''' table returns "True" without touching any file. Otherwise the whole parent folder of
    ''' sSendfile is deleted and recreated first, so any other files in that folder are lost.
    ''' </summary>
    Public Function MakeTmcTextFile(ByVal dTmcTab As DataTable, _
                                    ByVal sSendfile As String, _
                                    ByVal sTmcField As String, _
                                    ByVal d_SendShow As dd_SendShow) As String Implements ITmc_Interface.MakeTmcTextFile
        If dTmcTab Is Nothing Then Return True
        If dTmcTab.Rows.Count <= 0 Then Return True


        Dim sRow As String = ""

        Dim sSendPath As String
        Dim sSendFileName As String
        sSendPath = My.Computer.FileSystem.GetParentPath(sSendfile)
        Try
            ' A failure while clearing the folder is only reported; the method still goes on to
            ' open the StreamWriter below, which throws if the folder is unusable.
            If My.Computer.FileSystem.DirectoryExists(sSendPath) Then My.Computer.FileSystem.DeleteDirectory(sSendPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
            My.Computer.FileSystem.CreateDirectory(sSendPath)
            If My.Computer.FileSystem.FileExists(sSendfile) Then My.Computer.FileSystem.DeleteFile(sSendfile)
        Catch ex As Exception
            If Not d_SendShow Is Nothing Then
                d_SendShow("ERROR", ex.Message)
                If Not ex.InnerException Is Nothing Then
                    d_SendShow("ERROR", ex.InnerException.Message)
                End If
            End If
        End Try

        Dim s2 As StreamWriter = Nothing
        Dim sString As String = ""
        Dim sParaName As String = ""
        Dim sSendFld As String = ""
        ' Entries look like "pluName:goods_name,unitPrice:price", with the property name before
        ' the colon and a column name or constant after it; each entry needs a colon.
        Dim sTmcRows() As String = sTmcField.Split(New Char() {","c})
        s2 = New StreamWriter(sSendfile, False, System.Text.Encoding.Default)
        Try
            For Each dataRow As DataRow In dTmcTab.Rows
                sString = ""
                ' Resets the shared record so that no value from the previous row carries into
                ' this one.
                Plu.Initialize()
                InitClass()
                For Each aRow As String In sTmcRows
                    sParaName = aRow.Split(":")(0)
                    sSendFld = aRow.Split(":")(1)
                    ' When the text after the colon names a column, that column's value is used
                    ' after getParaValue; otherwise the text itself is the value, so "Deptment:3"
                    ' sets 3 on every row.
                    If dTmcTab.Columns.Contains(sSendFld) Then
                        sSendFld = getParaValue(sParaName, dataRow(sSendFld).ToString())
                    End If
                    setMeValue(sParaName, sSendFld)
                    sString += sParaName + ":" + sSendFld + ","
                Next
                If sString.Trim().Length > 0 Then sString = Mid(sString, 1, sString.Length - 1)
                ' Applied after the table values, so settings in supdateConfig take precedence
                ' over the table.
                setValueForStrRow(supdateConfig)
                sString = MakeOnePluFileLine()
                s2.WriteLine(sString)
            Next
            Return True
        Catch ex As Exception
            If Not d_SendShow Is Nothing Then
                d_SendShow("ERROR", ex.Message)
                If Not ex.InnerException Is Nothing Then
                    d_SendShow("ERROR", ex.InnerException.Message + vbCrLf + sString)
                End If
            End If
            Return False
        Finally
            If Not s2 Is Nothing Then
                s2.Close()
                s2.Dispose()
            End If
        End Try

    End Function
    ''' <summary>
    ''' 产生参数
    ''' </summary>
    Private Function getParaValue(ByVal sId As String, ByVal sValue As String) As String
        ' Only WeightUnit is translated, and the name check ignores case: a value containing one
        ' of the three dot-prefixed piece-unit markers becomes "1" (e.g. "02.个"), and any other
        ' value, such as "kg", becomes "0". All other fields pass through unchanged.
        If UCase(sId) = UCase("WeightUnit") Then
            If sValue.Contains(".计件") Or sValue.Contains(".个") Or sValue.Contains(".件") Then
                Return "1"
            Else
                Return "0"
            End If
        Else
            Return sValue
        End If
    End Function
    Private Sub Clear_Plu(ByVal sTmcIp As String, ByVal d_SendShow As dd_SendShow)

    End Sub
    ''' <summary>
    ''' "CLEAR", in any case, is routed to Clear_Plu instead of being sent. Otherwise the file goes
    ''' to PBusTransferFile with lfzk.dat and system.cfg from the assembly folder. sTmcPort appears
    ''' only in the status message, and exceptions are reported through d_SendShow, not rethrown.
    ''' </summary>
    Public Sub sendToTmcOneFile(ByVal sFile As String, _
                                ByVal sTmcIp As String, _
                                ByVal sTmcPort As String, _
                                ByVal d_SendShow As dd_SendShow, _
                        Optional ByVal dShowPBar As Boolean = True) Implements ITmc_Interface.sendToTmcOneFile
        If UCase(sFile) = "CLEAR" Then
            Clear_Plu(sTmcIp, d_SendShow)
            Return
        End If
        Dim pPath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim ErrorString As String = ""
        Dim RetVal As Integer = 0
        Dim SendPortCount As Integer = 0
        Dim PLUFileName As String = pPath + "\lfzk.dat"
        Dim SystemName As String = pPath + "\system.cfg"
        Dim HotKeyString As String = pPath + "\hotkey.txt"
        Dim nIndex As Integer = 0
        Try
            ' Only the sign of the result is checked: a negative value is reported as failure, and
            ' zero or above as success.
            SendPortCount = A_DLL_Call.PBusTransferFile(PLUFileName, SystemName, sTmcIp, 0, sFile, dShowPBar)
            If SendPortCount < 0 Then
                If Not d_SendShow Is Nothing Then
                    d_SendShow("Send", "■■■失败■■■:Ip=" + sTmcIp + "编号=:" + sTmcPort + ErrorString)
                End If
            Else
                If Not d_SendShow Is Nothing Then
                    d_SendShow("Send", "★成功★:Ip=" + sTmcIp + "编号=:" + sTmcPort + ErrorString)
                End If
            End If
          
        Catch ex As Exception
            If Not d_SendShow Is Nothing Then
                d_SendShow("ERROR", "sendtomc:" + ex.Message + " Index:" + nIndex.ToString() + " " + ErrorString + vbCrLf + ex.Message)
            End If
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' For each "ip:port" in sIpConfig, connects through DLLCall.Connect. A result of zero or less
    ''' ends the whole method, so later scales are not tried. Each non-blank line of each file is
    ''' parsed as "Name:Value" pairs, then supdateConfig is applied. Messages go to a message box
    ''' when dShowBox is True and to the log otherwise.
    ''' </summary>
    Public Sub sendToTmc(Optional ByVal dShowBox As Boolean = False, Optional ByVal dDelFile As Boolean = True) Implements ITmc_Interface.sendToTmc
        If Not CheckisRun() Then Return

        Dim fInfo As System.Array = getFiles()
        Dim c() As String = sIpConfig.Split(",")
        Dim sTmcIp As String = ""
        Dim sTmcPort As String = ""
        Dim sRw As StreamReader = Nothing
        Dim sFile As String = ""
        Dim conn As Integer = 0
        Dim SendResult As Integer = 0
        Dim nLine As Integer = 0
        Dim nIndex As Integer = 0
        For Each acofig As String In c
            Dim c1() As String = acofig.Split(":")
            sTmcIp = c1(0)
            sTmcPort = c1(1)
            conn = DLLCall.Connect(sTmcIp, sTmcPort)
            If conn <= 0 Then
                If dShowBox Then
                    MsgBox("sendtomc:->称连接失败" + acofig)
                Else
                    WriteFile("sendtomc:->称连接失败" + acofig)
                End If
                Return
            End If
            ' The file list is read once, before any scale is contacted, and reused for every
            ' ip:port entry, oldest file first.
            For Each fl As FileInfo In fInfo
                Try
                    nIndex = 0
                    sRw = New StreamReader(fl.FullName, System.Text.Encoding.Default)
                    sFile = sRw.ReadLine()
                    Do While Not sFile Is Nothing
                        If sFile.Trim() <> "" Then
                            nIndex += 1
                            InitClass()
                            setValueForStrRow(sFile)
                            setValueForStrRow(supdateConfig)
                            ' A SendResult other than 6 is reported with the line number and text,
                            ' and the connection from Connect is closed.
                            If SendResult <> 6 Then
                                If dShowBox Then
                                    MsgBox("发送数据失败，SendResult：" + SendResult.ToString() + " Index:" + nIndex.ToString() + " " + sFile)
                                Else
                                    WriteFile("SendToTmc:发送数据失败，SendResult：" + SendResult.ToString() + " Index:" + nIndex.ToString() + " " + sFile)
                                End If
                                DLLCall.Disconnect(conn)
                            End If

                        End If
                        nLine += 1

                        sFile = sRw.ReadLine()
                    Loop
                    If Not sRw Is Nothing Then
                        sRw.Close()
                        sRw.Dispose()
                        sRw = Nothing
                    End If
                    ' With dDelFile set, a file is deleted only after it has been read through
                    ' without an exception.
                    If dDelFile Then
                        If My.Computer.FileSystem.FileExists(fl.FullName) Then My.Computer.FileSystem.DeleteFile(fl.FullName)
                    End If
                Catch ex As Exception
                    If dShowBox Then
                        MsgBox("sendtomc:" + ex.Message + " Index:" + nIndex.ToString() + " " + sFile)
                    Else
                        WriteFile("sendtomc:" + ex.Message + " Index:" + nIndex.ToString() + " " + sFile)
                    End If
                Finally
                    If Not sRw Is Nothing Then
                        sRw.Close()
                        sRw.Dispose()
                    End If
                    ' Runs after every file, whether or not it succeeded, closing the library
                    ' session for this IP.
                    A_DLL_Call.PBusDisConnectEx(sTmcIp)
                End Try
            Next
            ' Pauses one second between scales.
            Thread.Sleep(1000)
        Next
    End Sub
    ''' <summary>
    ''' 写错误日志
    ''' </summary>
    Private Sub WriteFile(ByVal sString As String, Optional ByVal sMode As String = "APP")
        Dim sFileName As String = ""
        Dim s2 As StreamWriter = Nothing
        Try
            sFileName = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log\" + Format(DateTime.Now, "yyyyMMdd") + "\" + Format(DateTime.Now, "yyyyMMdd") + ".Log"
            If Not Directory.Exists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log\" + Format(DateTime.Now, "yyyyMMdd")) Then
                Directory.CreateDirectory(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log\" + Format(DateTime.Now, "yyyyMMdd"))
            End If
            If sMode = "APP" Then
                s2 = New StreamWriter(sFileName, True, System.Text.Encoding.Default)
            Else
                s2 = New StreamWriter(sFileName, False, System.Text.Encoding.Default)
                s2.WriteLine("重写:wcfsendandAcc:" + sMode)
            End If
            s2.WriteLine(sString)
        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine("【WriteFile】" + vbCrLf + ex.Message)
            If Not ex.InnerException Is Nothing Then
                System.Diagnostics.Debug.WriteLine("【Inner】" + vbCrLf + ex.InnerException.Message)
            End If
        Finally
            If Not s2 Is Nothing Then
                s2.Close()
                s2.Dispose()
                s2 = Nothing
            End If
        End Try
    End Sub

    Private Sub TMCDisconnect()
    End Sub
    ''' <summary>
    ''' Both arguments are cast to FileInfo, so passing any other type throws InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements ITmc_Interface.Compare
        Dim fx As FileInfo = x
        Dim fy As FileInfo = y
        ' Returns a negative value when x was written earlier than y, zero when equal and a
        ' positive value otherwise.
        Return fx.LastWriteTime.CompareTo(fy.LastWriteTime)
    End Function
    ''' <summary>
    ''' Returns every file in sTmcPath sorted by last write time, ascending through Compare, so
    ''' sendToTmc sends the oldest files first.
    ''' </summary>
    Private Function getFiles() As Array
        Dim pls As PluStruClass = Nothing
        Dim mydir As New System.IO.DirectoryInfo(sTmcPath)
        Dim fInfo() As System.IO.FileInfo = mydir.GetFiles()
        Array.Sort(fInfo, AddressOf Compare)
        Return fInfo
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' 检测冗余的调用

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

            End If

            Plu = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' Visual Basic 添加此代码是为了正确实现可处置模式。
    Public Sub Dispose() Implements IDisposable.Dispose, ITmc_Interface.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    ''' <summary>
    ''' 发送热键文件。
    ''' </summary>
    Public Sub sendHotKeyToTmc(ByVal dHotKeyFile As String, ByVal nKeyCount As Integer, ByVal sTmcIp As String, ByVal sTmcPort As String, ByVal d_SendShow As dd_SendShow) Implements ITmc_Interface.sendHotKeyToTmc

        Dim pPath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim PLUFileName As String = pPath + "\lfzk.dat"
        Dim SystemName As String = pPath + "\system.cfg"
        Dim HotKeyString As String = pPath + "\hotkey.txt"
        Dim SendPortCount As Integer = 0
        Dim nIndex As Integer = 0

        Try
            nIndex = 0
            SendPortCount = A_DLL_Call.PBusTransferHotkeyFile(PLUFileName, SystemName, sTmcIp, nKeyCount, dHotKeyFile, False)
            If SendPortCount < 0 Then
                If Not d_SendShow Is Nothing Then
                    d_SendShow("Send", "■■■失败■■■:Ip=" + sTmcIp + "编号=:" + sTmcPort)
                End If
            Else
                If Not d_SendShow Is Nothing Then
                    d_SendShow("Send", "★成功★:Ip=" + sTmcIp + "编号=:" + sTmcPort)
                End If
              
            End If
           
        Catch ex As Exception
            If Not d_SendShow Is Nothing Then
                d_SendShow("ERROR", "sendtomc:" + ex.Message + " Index:" + nIndex.ToString() + " " + vbCrLf + ex.Message)
            End If
        Finally
        End Try
        TMCDisconnect()
        Thread.Sleep(1000)
    End Sub
    ''' <summary>
    ''' 生成热键文件。以前某PLU号，需要相应设置热键文件。
    ''' </summary>
    Public Function MakeHotKeyTextFile(ByVal dHotKeyTab As DataTable, _
    ByVal sSendfile As String, _
    ByVal sTmcField As String, _
    ByVal d_SendShow As dd_SendShow) As String Implements ITmc_Interface.MakeHotKeyTextFile
        If dHotKeyTab Is Nothing Then Return True
        If dHotKeyTab.Rows.Count <= 0 Then Return True


        Dim sRow As String = ""

        Dim sSendPath As String
        Dim sSendFileName As String
        ' As in MakeTmcTextFile, the parent folder is wiped and recreated first, but here any
        ' error from that step is ignored silently.
        sSendPath = My.Computer.FileSystem.GetParentPath(sSendfile)
        Try
            If My.Computer.FileSystem.DirectoryExists(sSendPath) Then My.Computer.FileSystem.DeleteDirectory(sSendPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
            My.Computer.FileSystem.CreateDirectory(sSendPath)
            If My.Computer.FileSystem.FileExists(sSendfile) Then My.Computer.FileSystem.DeleteFile(sSendfile)
        Catch ex As Exception

        End Try
        Dim s2 As StreamWriter = Nothing
        Dim sString As String = ""
        Dim sParaName As String = ""
        Dim sSendFld As String = ""
        Dim nKeyCount As Integer = 0

        s2 = New StreamWriter(sSendfile, False, System.Text.Encoding.Default)
        Try
            For Each dataRow As DataRow In dHotKeyTab.Rows
                sString = dataRow("spno1").ToString()
                s2.WriteLine(sString)
            Next
            For Each dataRow As DataRow In dHotKeyTab.Rows
                sString = dataRow("spno2").ToString()
                s2.WriteLine(sString)
            Next
            Return True
        Catch ex As Exception
            If Not d_SendShow Is Nothing Then
                d_SendShow("ERROR", ex.Message)
                If Not ex.InnerException Is Nothing Then
                    d_SendShow("ERROR", ex.InnerException.Message)
                End If
            End If
            Return False
        Finally
            If Not s2 Is Nothing Then
                s2.Close()
                s2.Dispose()
            End If
        End Try

    End Function
    ''' <summary>
    ''' 发送消息内容
    ''' </summary>
    Public Sub sendMessageToTmc(ByVal sMessageFile As String, ByVal sTmcIp As String, ByVal sTmcPort As String, ByVal d_SendShow As dd_SendShow) Implements ITmc_Interface.sendMessageToTmc

        Dim pPath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim PLUFileName As String = pPath + "\lfzk.dat"
        Dim SystemName As String = pPath + "\system.cfg"
        Dim SendPortCount As Integer = 0
        Dim nIndex As Integer = 0
        Dim nKeyCount As Integer = 0
        Threading.Thread.Sleep(1000)
        Try
            nIndex = 0
            SendPortCount = A_DLL_Call.PBusTransferMessageFile(PLUFileName, SystemName, sTmcIp, sMessageFile, False)
            If SendPortCount < 0 Then
                If Not d_SendShow Is Nothing Then
                    d_SendShow("Send", "下传[message]■■■失败■■■:Ip=" + sTmcIp + "编号=:" + sTmcPort)
                End If
            Else
                If Not d_SendShow Is Nothing Then
                    d_SendShow("Send", "★成功★[message]:Ip=" + sTmcIp + "编号=:" + sTmcPort)
                End If
               
            End If
           
        Catch ex As Exception
            If Not d_SendShow Is Nothing Then
                d_SendShow("ERROR", "sendtomc:" + ex.Message + " Index:" + nIndex.ToString() + " " + vbCrLf + ex.Message)
            End If
        Finally
        End Try
        TMCDisconnect()
        Thread.Sleep(1000)
    End Sub
End Class
