' Turns DataTable rows into text lines of Name:Value pairs and sends each line as a PLU record to
' scales through ClSmApi. MakeTmcTextFile writes the lines; sendToTmc and sendToTmcOneFile read
' them back. For every non-blank line, InitClass resets the one shared PLUInfo record,
' setValueForStrRow applies the line's pairs through the public properties by reflection, then
' applies supdateConfig's pairs, and SendLabelPLU transmits the record. The handle from the last
' Connect is kept in _ConnResult so TMCDisconnect closes whichever connection is current. Problems
' go to the d_SendShow delegate, a message box or a daily log file, depending on the method.
Imports System.IO
Imports System.Text
Imports TMC_Tools.dd_SendShow
Imports TMC_Tools
Public Class PluStruClass
    Implements IDisposable, ITmc_Interface
    ''' <summary>
    ''' A single record reused for every line sent; its arrays are allocated in New, so each line
    ''' must start with InitClass or values from the previous line remain.
    ''' </summary>
    Private PLUInfo As PluFile
    Private _sTmcPath As String = ""
    Private _sIpConfig As String = ""
    Private _supdateConfig As String = ""
    ''' <summary>
    ''' Updated on every Connect, including reconnects, so it always holds the newest handle.
    ''' </summary>
    Private _ConnResult As Integer = 0
    Public Property supdateConfig() As String Implements ITmc_Interface.supdateConfig
        Get
            Return _supdateConfig
        End Get
        Set(ByVal value As String)
            _supdateConfig = value
        End Set
    End Property
    Public Property sTmcPath() As String Implements ITmc_Interface.sTmcPath
        Get
            Return _sTmcPath
        End Get
        Set(ByVal value As String)
            _sTmcPath = value
        End Set
    End Property
    Public Property sIpConfig() As String Implements ITmc_Interface.sIpConfig
        Get
            Return _sIpConfig
        End Get
        Set(ByVal value As String)
            _sIpConfig = value
        End Set
    End Property

    ''' <summary>
    ''' Although typed String, the setters and getters rely on implicit conversion to and from the
    ''' record's Integer fields, so non-numeric text throws.
    ''' </summary>
    Public Property PLUNo() As String
        Get

            Return PLUInfo.PLUNo
        End Get
        Set(ByVal value As String)
            ' Setting the PLU number also rewrites ItemCode, e.g. 123 gives "0012300000", so an
            ' ItemCode pair in a line only survives if it comes after PLUNo.
            PLUInfo.PLUNo = MakePLUNo(value)
            PLUInfo.EAN_Data.ItemCode = Format(PLUInfo.PLUNo, "00000") & "00000"
        End Set
    End Property

    Public Property UPrice() As String '单价
        Get
            Return PLUInfo.UPrice
        End Get
        Set(ByVal value As String)
            ' The price is stored in hundredths: "12.5" becomes 1250.
            PLUInfo.UPrice = MakePrice(value)
        End Set
    End Property

    Public Property TxtValue() As String  '品名
        Get
            ' Only the first of the five Commodity slots is exposed.
            Return PLUInfo.Commodity(0).TxtValue
        End Get
        Set(ByVal value As String)
            PLUInfo.Commodity(0).TxtValue = value
        End Set
    End Property

    Public Property UBDate() As String
        Get
            Return PLUInfo.UBDate
        End Get
        Set(ByVal value As String)
            PLUInfo.UBDate = value
        End Set
    End Property

    Public Property WeightUnit() As String
        Get
            Return PLUInfo.WeightUnit
        End Get
        Set(ByVal value As String)
            PLUInfo.WeightUnit = value
        End Set
    End Property

    Public Property UPriceOverride() As String
        Get
            Return PLUInfo.UPriceOverride
        End Get
        Set(ByVal value As String)
            PLUInfo.UPriceOverride = value
        End Set
    End Property


    Public Property LabelFormat1() As String
        Get
            Return PLUInfo.LabelFormat1
        End Get
        Set(ByVal value As String)
            PLUInfo.LabelFormat1 = value
        End Set
    End Property

    Public Property BarFormat() As String
        Get
            Return PLUInfo.BarFormat
        End Get
        Set(ByVal value As String)
            PLUInfo.BarFormat = value
        End Set
    End Property

    Public Property EANFlags() As String
        Get
            Return PLUInfo.EANFlags
        End Get
        Set(ByVal value As String)
            PLUInfo.EANFlags = value
        End Set
    End Property
    Public Property ItemCode() As String
        Get
            Return PLUInfo.EAN_Data.ItemCode
        End Get
        Set(ByVal value As String)
            PLUInfo.EAN_Data.ItemCode = value
        End Set
    End Property

    Public Property BarCodeType() As String
        Get
            Return PLUInfo.EAN_Data.BarCodeType
        End Get
        Set(ByVal value As String)
            PLUInfo.EAN_Data.BarCodeType = value
        End Set
    End Property

    Public Property BarRightData() As String
        Get
            Return PLUInfo.EAN_Data.BarRightData
        End Get
        Set(ByVal value As String)
            PLUInfo.EAN_Data.BarRightData = value
        End Set
    End Property

    Public Property MG() As String
        Get
            Return PLUInfo.MG
        End Get
        Set(ByVal value As String)
            PLUInfo.MG = value
        End Set
    End Property

    Public Property SBDate() As String
        Get
            Return PLUInfo.SBDate
        End Get
        Set(ByVal value As String)
            PLUInfo.SBDate = value
        End Set
    End Property

    Public Property TwsFontSize() As Integer  '品名字体
        Get
            Return PLUInfo.Commodity(0).TwsFontSize
        End Get
        Set(ByVal value As Integer)
            PLUInfo.Commodity(0).TwsFontSize = value
        End Set
    End Property

    Public Property Ingredient_0() As String
        Get
            Return PLUInfo.Ingredient(0).TxtValue
        End Get
        Set(ByVal value As String)
            ' Setting an ingredient always resets its font size to 14.
            PLUInfo.Ingredient(0).TwsFontSize = 14
            PLUInfo.Ingredient(0).TxtValue = value
        End Set
    End Property

    Public Property Ingredient_1() As String
        Get
            Return PLUInfo.Ingredient(1).TxtValue
        End Get
        Set(ByVal value As String)
            PLUInfo.Ingredient(1).TwsFontSize = 14
            PLUInfo.Ingredient(1).TxtValue = value
        End Set
    End Property

    Public Property Ingredient_2() As String
        Get
            Return PLUInfo.Ingredient(2).TxtValue
        End Get
        Set(ByVal value As String)
            PLUInfo.Ingredient(2).TwsFontSize = 14
            PLUInfo.Ingredient(2).TxtValue = value
        End Set
    End Property

    Public Sub New()
        ' Allocates the marshaled arrays once; the rest of the class assumes they exist.
        PLUInfo.Initialize()
    End Sub
    ''' <summary>
    ''' Restores fixed defaults before each line is applied, so a field missing from a line never
    ''' carries over from the previous one.
    ''' </summary>
    Private Sub InitClass()

        ' Goes through the property, so ItemCode is reset to "0000000000" as a side effect.
        PLUNo = 0
        UPrice = 0
        TxtValue = ""
        PLUInfo.UBDate = 0
        PLUInfo.WeightUnit = 0
        PLUInfo.UPriceOverride = 1
        PLUInfo.LabelFormat1 = 17
        PLUInfo.BarFormat = 5
        PLUInfo.EANFlags = 24
        PLUInfo.EAN_Data.BarCodeType = 0
        PLUInfo.EAN_Data.BarRightData = 1
        PLUInfo.MG = 997
        PLUInfo.SBDate = 0
        PLUInfo.UBDate = 0

        For i As Integer = LBound(PLUInfo.Commodity) To UBound(PLUInfo.Commodity)
            PLUInfo.Commodity(i).TxtValue = ""
            PLUInfo.Commodity(i).TwsFontSize = 14
        Next

        ' Ingredient and SPMessage get fresh arrays of the marshaled length; Commodity keeps its
        ' array and is only cleared.
        ReDim PLUInfo.Ingredient(14)

        For i As Integer = LBound(PLUInfo.Ingredient) To UBound(PLUInfo.Ingredient)

            PLUInfo.Ingredient(i).TxtValue = ""
            PLUInfo.Ingredient(i).TwsFontSize = 14
        Next

        ReDim PLUInfo.SPMessage(29)
        For i As Integer = LBound(PLUInfo.SPMessage) To UBound(PLUInfo.SPMessage)

            PLUInfo.SPMessage(i).TxtValue = ""
            PLUInfo.SPMessage(i).TwsFontSize = 14
        Next



    End Sub

    Private Function MakePLUNo(ByVal sSpno As String) As Integer
        ' An empty number ends up as 0, because the string returned is converted to Integer.
        If sSpno = "" Then Return "000000"
        Dim iSpno As Integer
        Dim sTemp As String
        ' Padding and then keeping the last five characters keeps at most five digits: "123" gives
        ' "00123" (123), and "1234567" gives "34567".
        sTemp = "0000" & sSpno
        iSpno = sTemp.Substring(sTemp.Length - 5, 5)
        Return Format(iSpno, "00000")
    End Function

    Private Function MakePrice(ByVal nPrice As Double) As Integer
        ' The price is formatted to two decimals and the point removed, e.g. 3 becomes "3.00" and
        ' then 300.
        Return Format(nPrice, "####0.00").Replace(".", "")
    End Function

    ''' <summary>
    ''' Looks up a public instance property by name, ignoring case; a name with no matching property
    ''' is silently skipped, and text that Convert.ChangeType or the setter can't convert throws to
    ''' the caller's Catch.
    ''' </summary>
    Private Sub setMeValue(ByVal sName As String, ByVal sValue As String)

        Dim Oprop As System.Reflection.PropertyInfo
        Oprop = Me.[GetType]().GetProperty(sName, System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.[Public] Or
                             System.Reflection.BindingFlags.SetProperty)

        If Oprop Is Nothing Then
            Return
        End If
        Dim PType As Type = Oprop.PropertyType
        Oprop.SetValue(Me,
                           Convert.ChangeType(sValue, PType), Nothing)
    End Sub

    ''' <summary>
    ''' Parses the same "Name:Value,Name:Value" text that MakeTmcTextFile writes, applying pairs
    ''' left to right so a later duplicate name wins.
    ''' </summary>
    Private Sub setValueForStrRow(ByVal sStrRow As String)
        If sStrRow = "" Then Exit Sub
        Dim sColumns() As String
        sColumns = sStrRow.Split(",")
        Dim sTemp() As String
        For i As Integer = 0 To sColumns.Count - 1
            sTemp = sColumns(i).Split(":")
            ' Each pair needs a colon or indexing sTemp(1) throws; with several colons only the
            ' text between the first and second is used, and a value can't contain a comma.
            setMeValue(sTemp(0), sTemp(1))
        Next

    End Sub

    ''' <summary>
    ''' Sending only starts when scales and a source directory are configured and the directory
    ''' holds at least one file; a directory that doesn't exist throws instead of returning False.
    ''' </summary>
    Private Function CheckisRun() As Boolean
        If sIpConfig.Trim = "" Then Return False
        If sTmcPath.Trim = "" Then Return False
        If Directory.GetFiles(sTmcPath).Length <= 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns the strings "True" or "False"; a missing or empty table returns "True" without
    ''' writing anything. sTmcField maps property names to column names.
    ''' </summary>
    Public Function MakeTmcTextFile(dTmcTab As DataTable, sSendfile As String, sTmcField As String, d_SendShow As TMC_Tools.dd_SendShow) As String Implements ITmc_Interface.MakeTmcTextFile
        If dTmcTab Is Nothing Then Return True
        If dTmcTab.Rows.Count <= 0 Then Return True
        Dim sCreateLine As String = ""
        Dim sPath As String = My.Computer.FileSystem.GetParentPath(sSendfile)

        ' Failures while preparing the directory or removing the old file are ignored, and writing
        ' is still attempted.
        Try
            If My.Computer.FileSystem.DirectoryExists(sPath) Then
                My.Computer.FileSystem.DeleteDirectory(sSendfile, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            My.Computer.FileSystem.CreateDirectory(sPath)
            If My.Computer.FileSystem.FileExists(sSendfile) Then
                My.Computer.FileSystem.DeleteFile(sSendfile)
            End If
        Catch ex As Exception

        End Try

        Dim cWrite As StreamWriter = Nothing
        Dim sId As String = ""
        Dim sTmcValue As String = ""
        Dim sColumns() As String
        sColumns = sTmcField.Split(",")

        ' Overwrites the file in the system default code page, which is the same encoding the send
        ' methods read with.
        cWrite = New StreamWriter(sSendfile, False, Encoding.Default)

        Try
            For Each dRow As DataRow In dTmcTab.Rows
                sCreateLine = ""
                For Each sColumn As String In sColumns
                    ' For "PLUNo:SPNO,MG:997", with a column SPNO holding 42 and no column named
                    ' 997, the line becomes "PLUNo:42,MG:997"; a right-hand side that is not a
                    ' column is written as a constant.
                    sId = sColumn.Split(":")(0)
                    sTmcValue = sColumn.Split(":")(1)
                    If dTmcTab.Columns.Contains(sTmcValue) Then
                        sTmcValue = getParaValue(sId, dRow(sTmcValue).ToString)
                    End If
                    sCreateLine &= sId & ":" & sTmcValue & ","

                Next

                If sCreateLine.Trim.Length > 0 Then
                    ' Drops the trailing comma added after the last pair.
                    sCreateLine = Mid(sCreateLine, 1, sCreateLine.Length - 1)
                End If
                cWrite.WriteLine(sCreateLine)
            Next
            Return True
        Catch ex As Exception
            If Not (d_SendShow Is Nothing) Then
                d_SendShow.Invoke("ERROR", ex.Message)
                If Not (ex.InnerException Is Nothing) Then
                    d_SendShow.Invoke("ERROR", ex.InnerException.Message)
                End If
            End If
            Return False
        Finally
            If Not (cWrite Is Nothing) Then
                cWrite.Close()
                cWrite.Dispose()
            End If
        End Try
    End Function

    Private Function getParaValue(ByVal sId As String, ByVal sValue As String) As String

        ' Only WeightUnit gets translated; every other field passes through unchanged.
        If UCase(sId) = UCase("WeightUnit") Then '计重单位 0: 公斤 1:件
            If sValue.Contains(".计件") Or sValue.Contains(".个") Or sValue.Contains(".件") Then
                Return "1"
            Else
                Return "0"
            End If
        End If

        Return sValue
    End Function

    Public Sub sendToTmcOneFile(ByVal sFile As String, ByVal sTmcIp As String, ByVal sTmcPort As String, d_SendShow As TMC_Tools.dd_SendShow, Optional ByVal dShowPBar As Boolean = True) Implements ITmc_Interface.sendToTmcOneFile
        Dim iSendResult As Integer = 0
        Dim Index As Integer = 0
        Dim cReader As StreamReader = Nothing
        Dim sTxtValue As String = ""
        ' The port text is converted to Integer for the native call.
        Dim Result As Integer = DLLCall.Connect(sTmcIp, sTmcPort)
        _ConnResult = Result
        Dim iTempSendResult As Integer = 0
        ' On failure the method leaves before the Try, so no Disconnect is issued for this
        ' attempt.
        If Result <= 0 Then
            If Not (d_SendShow Is Nothing) Then d_SendShow.Invoke("OPEN", "称连接失败->" & sTmcIp & ":" & sTmcPort)
            Exit Sub
        End If

        Try
            iTempSendResult = 0
            cReader = New StreamReader(sFile, Encoding.Default)
            sTxtValue = cReader.ReadLine
            While Not sTxtValue Is Nothing
                If sTxtValue.Trim = "" Then

                Else
                    iTempSendResult += 1
                    InitClass()
                    setValueForStrRow(sTxtValue)
                    ' The configured override pairs are applied after the line's own pairs, so
                    ' they win for any field both set.
                    setValueForStrRow(supdateConfig)
                    iSendResult = DLLCall.SendLabelPLU(Result, PLUInfo)
                    ' Any result other than 6 is reported, and sending continues with the next
                    ' line on the same connection.
                    If iSendResult <> 6 Then
                        If Not (d_SendShow Is Nothing) Then d_SendShow.Invoke("Send", "失败:" & sTmcIp & ":" & sTmcPort & sTxtValue)
                    End If
                    Index += 1

                End If
                sTxtValue = cReader.ReadLine()
            End While
            If Not cReader Is Nothing Then
                cReader.Close()
                cReader.Dispose()
                cReader = Nothing
            End If
        Catch ex As Exception


            If Not (d_SendShow Is Nothing) Then d_SendShow.Invoke("ERROR", "sendtomc:" & ex.Message & " Index:" & iTempSendResult.ToString & " " & sTxtValue & vbCrLf & ex.Message)

        Finally
            If Not cReader Is Nothing Then
                cReader.Close()
                cReader.Dispose()
            End If
            ' The connection is closed even after an exception, and the one-second pause runs
            ' before the caller can connect again.
            TMCDisconnect()
            Threading.Thread.Sleep(1000)
        End Try

    End Sub

    ''' <summary>
    ''' Sends every file in sTmcPath to every scale in sIpConfig ("ip:port,ip:port"), scale by
    ''' scale, reporting by message box when dShowBox is set and to the log file otherwise.
    ''' </summary>
    Public Sub sendToTmc(Optional ByVal dShowBox As Boolean = False, Optional ByVal dDelFile As Boolean = True) Implements ITmc_Interface.sendToTmc


        If Not CheckisRun() Then Exit Sub

        Dim tFileInfo() As System.IO.FileInfo
        ' Files are listed once, oldest write time first, and the same list is used for every
        ' scale.
        tFileInfo = getFiles()

        Dim tConfig() As String = sIpConfig.Split(",")

        Dim sTmcIp As String = ""
        Dim sPort As String = ""
        Dim Result As Integer = 0
        Dim iSendResult As Integer = 0
        Dim Index As Integer = 0
        Dim cReader As StreamReader = Nothing
        Dim sTxtValue As String = ""

        Dim iTempSendResult As Integer = 0
        For Each HttpIp As String In tConfig
            sTmcIp = HttpIp.Split(":")(0)
            sPort = HttpIp.Split(":")(1)
            Result = DLLCall.Connect(sTmcIp, sPort)
            _ConnResult = Result
            If Result <= 0 Then
                If dShowBox Then
                    MsgBox("sendtomc:->称连接失败" & HttpIp)
                Else
                    WriteFile("sendtomc:->称连接失败" & HttpIp)
                End If
                ' A failed connection ends the whole run: later scales are skipped and no file is
                ' deleted.
                Exit Sub
            End If

            ' Every scale reads every file, so deletion has to wait for the last scale.
            For Each dFile As System.IO.FileInfo In tFileInfo
                Try
                    iTempSendResult = 0
                    cReader = New StreamReader(dFile.FullName, Encoding.Default)
                    sTxtValue = cReader.ReadLine
                    While Not sTxtValue Is Nothing
                        If sTxtValue.Trim <> "" Then
                            iTempSendResult += 1
                            InitClass()
                            setValueForStrRow(sTxtValue)
                            setValueForStrRow(supdateConfig)
                            iSendResult = DLLCall.SendLabelPLU(Result, PLUInfo)
                            If iSendResult <> 6 Then
                                If dShowBox Then
                                    MsgBox("发送数据失败，SendResult：" & iSendResult.ToString & " Index:" & iTempSendResult.ToString & " " & sTxtValue)
                                Else
                                    WriteFile("SendToTmc:发送数据失败，SendResult：" & iSendResult.ToString & " Index:" & iTempSendResult.ToString & " " & sTxtValue)

                                End If

                                ' After a failed send the connection is dropped and reopened
                                ' before the next line, and _ConnResult follows the new handle.
                                DLLCall.Disconnect(Result)
                                Result = DLLCall.Connect(sTmcIp, sPort)
                                _ConnResult = Result

                            End If
                        End If
                        Index += 1
                        sTxtValue = cReader.ReadLine()
                    End While
                    If Not cReader Is Nothing Then
                        cReader.Close()
                        cReader.Dispose()
                        cReader = Nothing
                    End If
                    ' A file is deleted once the last scale has read it to the end, whether or not
                    ' every send succeeded. An exception skips the deletion.
                    If dDelFile And HttpIp Is tConfig(tConfig.Length - 1) Then

                        If My.Computer.FileSystem.FileExists(dFile.FullName) Then
                            My.Computer.FileSystem.DeleteFile(dFile.FullName)
                        End If

                    End If
                Catch ex As Exception
                    If dShowBox Then
                        MsgBox("sendtomc:" & ex.Message & " Index:" & iTempSendResult.ToString & " " & sTxtValue)
                    Else
                        WriteFile("sendtomc:" & ex.Message & " Index:" & iTempSendResult.ToString & " " & sTxtValue)
                    End If

                Finally
                    If Not cReader Is Nothing Then
                        cReader.Close()
                        cReader.Dispose()
                    End If
                End Try

            Next
            ' One disconnect per scale, after all its files, then a one-second pause before the
            ' next scale.
            TMCDisconnect()
            Threading.Thread.Sleep(1000)

        Next
    End Sub

    ''' <summary>
    ''' Appends to ApplicationBase\Log\yyyyMMdd\yyyyMMdd.Log, e.g. Log\20240105\20240105.Log,
    ''' creating the day folder if needed.
    ''' </summary>
    Private Sub WriteFile(ByVal sString As String, Optional ByVal sMode As String = "APP")

        Dim sPath As String = ""
        Dim stW As StreamWriter = Nothing
        Try
            sPath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd") & "\" & Format(Date.Now, "yyyyMMdd") & ".Log"
            If Not Directory.Exists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd")) Then
                Directory.CreateDirectory(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd"))
            End If
            ' "APP" appends; any other mode overwrites the day's log and first writes a header
            ' line naming the mode.
            If sMode = "APP" Then
                stW = New StreamWriter(sPath, True, Encoding.Default)
            Else
                stW = New StreamWriter(sPath, False, Encoding.Default)
                stW.WriteLine("重写:wcfsendandAcc:" & sMode)
            End If

            stW.WriteLine(sString)

        Catch ex As Exception
            ' Logging failures go only to debug output and are never raised to the caller.
            System.Diagnostics.Debug.WriteLine("【WriteFile】" & vbCrLf & ex.Message)
            If Not (ex.InnerException Is Nothing) Then System.Diagnostics.Debug.WriteLine("【Inner】" & vbCrLf & ex.InnerException.Message)
        Finally
            If Not (stW Is Nothing) Then
                stW.Close()
                stW.Dispose()
                stW = Nothing
            End If
        End Try
    End Sub

    Private Sub TMCDisconnect()
        ' Uses the last stored handle, which after a reconnect is the newer connection.
        DLLCall.Disconnect(_ConnResult)
    End Sub

    ''' <summary>
    ''' Orders FileInfo objects by LastWriteTime ascending; getFiles uses it to send older files
    ''' first.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements ITmc_Interface.Compare
        Dim x1 As System.IO.FileInfo = DirectCast(x, System.IO.FileInfo)
        Dim x2 As System.IO.FileInfo = DirectCast(y, System.IO.FileInfo)
        Return x1.LastWriteTime.CompareTo(x2.LastWriteTime)
    End Function

    Private Function getFiles() As Array
        Dim diOutput As System.IO.DirectoryInfo
        Dim tFileInfo() As System.IO.FileInfo
        diOutput = New System.IO.DirectoryInfo(sTmcPath)
        tFileInfo = diOutput.GetFiles
        ' The sort is by write time only, so files with equal times have no defined order.
        Array.Sort(tFileInfo, AddressOf Compare)
        Return tFileInfo
    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' 检测冗余的调用

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Runs its body once; setting the record to Nothing drops its arrays, so the instance
        ' can't build records for sending afterwards.
        If Not Me.disposedValue Then
            If disposing Then
            End If

            PLUInfo = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' Visual Basic 添加此代码是为了正确实现可处置模式。
    Public Sub Dispose() Implements IDisposable.Dispose, ITmc_Interface.Dispose
        ' 请勿更改此代码。请将清理代码放入上面的 Dispose (disposing As Boolean) 中。
        Dispose(True)
        ' There is no finalizer in this class; the call only follows the standard pattern.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Sub sendHotKeyToTmc(ByVal dHotKeyFile As String, ByVal nKeyCount As Integer, ByVal sTmcIp As String, ByVal sTmcPort As String, d_SendShow As TMC_Tools.dd_SendShow) Implements ITmc_Interface.sendHotKeyToTmc

    End Sub

    Public Function MakeHotKeyTextFile(dHotKeyTab As DataTable, sSendfile As String, sTmcField As String, d_SendShow As dd_SendShow) As String Implements ITmc_Interface.MakeHotKeyTextFile
        Return ""
    End Function

    Public Sub sendMessageToTmc(ByVal dHotKeyFile As String, ByVal sTmcIp As String, ByVal sTmcPort As String, d_SendShow As dd_SendShow) Implements ITmc_Interface.sendMessageToTmc

    End Sub

    Public Property spno_len As Integer Implements ITmc_Interface.spno_len
End Class
