Imports System.Text
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Net.Sockets 
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports DbFactory.DbFactory
Imports System.Runtime.InteropServices
Imports System.ServiceModel

<CallbackBehavior(IncludeExceptionDetailInFaults:=True, UseSynchronizationContext:=False,ValidateMustUnderstand:=True)> _
Partial Public Class AccWcfData
    Implements WcfProxy.IService1Callback, IDisposable

    Public Event ServerSay As ServerSayEventHandler
    Public ShowDxx As d_ShowXX

#Region "系统属性定义"
    ''' <summary>
    ''' ANSI entry point of the WinINet connectivity check: it takes a URL and flags and returns
    ''' nonzero when a connection to that URL can be made, zero otherwise.
    ''' </summary>
    Private Declare Function InternetCheckConnection Lib "wininet.dll" _
    Alias "InternetCheckConnectionA" (ByVal lpszUrl As String, _
    ByVal dwFlags As Integer, ByVal dwReserved As Integer) As Integer


    Dim context As InstanceContext
    ''' <summary>
    ''' Flag for the IDisposable pattern the class implements, so that disposal work runs once even
    ''' if Dispose is called again.
    ''' </summary>
    Private disposedValue As Boolean
#End Region

#Region "结束长连接"
    ''' <summary>
    ''' Opens a client through StartLogin and, for the LANEND gateway only, asks the server to keep
    ''' a long-lived connection. It returns "Y" on success and a message string otherwise. Any
    ''' exception closes the client, logs the message and its inner message, and becomes an error
    ''' string rather than a throw. Callers must compare the result with "Y", not check for Nothing.
    ''' </summary>
    Public Function CreateLongWcfConnection() As String
        WriteFile(_LogFile, "开始创建长连接", "APP")
        Try
            ' Here a failed login returns at once. The VIP-mode methods below ignore the login
            ' result and go by the myCodsClient null check alone.
            If Me.StartLogin("") = False Then
                Return "连接错误!!"
            End If

            If myCodsClient Is Nothing Then
                Return "连接器返回客户上下文为空!!"
            End If

            ' For any other gateway value, the login is still made and "Y" is returned, but no
            ' long-connection request is sent.
            If GateWay = "LANEND" Then
                myCodsClient.CreateLongWcfConnection(GateWay)
            End If
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【CreateLongWcf】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Return "建立长连接错误!!"
        End Try
        Return "Y"
    End Function
    ''' <summary>
    ''' Counterpart of CreateLongWcfConnection. With no client it returns silently. Otherwise it
    ''' sends the kill request only for LANEND and then closes the client.
    ''' </summary>
    Public Sub KillLongWcfConnection()
        WriteFile(_LogFile, "正在谋杀长连接...", "APP")
        Try
            If myCodsClient Is Nothing Then
                Exit Sub
            End If
            ' The same gateway test as in CreateLongWcfConnection, so a connection opened on
            ' LANEND is released with the same GateWay value.
            If GateWay = "LANEND" Then
                myCodsClient.KillLongWcfConnection(Me.GateWay)
            End If
            ' The client is closed on the normal path and in the Catch, so a failed kill request
            ' still leaves no client open.
            Me.CloseClient()
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【KillLongWcfConnection】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            ' Unlike CreateLongWcfConnection, failures here are rethrown as an
            ' ApplicationException. It keeps the original message and carries the original
            ' exception as InnerException.
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub

#End Region

#Region "测试IC卡条码"  'GetZipDataSet
    ''' <summary>
    ''' Per-call pattern shared by most methods below: log, StartLogin("VIP"), give up if
    ''' myCodsClient is Nothing, make one service call, close the client. The server returns the
    ''' query result as a byte array holding one table per name in sTablename. The caller is left to
    ''' unpack it.
    ''' </summary>
    Public Function GetZipDataSet(sSql As String, ByVal sTablename As String()) As Byte()

        WriteFile(_LogFile, "开始测试IC卡网络..", "APP")

        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        ' The Boolean from StartLogin is not acted on. Whether the call goes ahead depends only on
        ' myCodsClient being non-null afterwards.
        If Me.StartLogin("VIP") = False Then
        End If
        If myCodsClient Is Nothing Then
            Return Nothing
        End If
        Try
            Dim Temp As String = ""
            ' Returns whatever bytes the server sends, or Nothing when no client exists.
            ' Exceptions are logged and rethrown wrapped in ApplicationException.
            Dim dSet As Byte() = myCodsClient.GetDataSetByBytes(GateWay, sSql, sTablename)
            CloseClient()
            If dSet Is Nothing Then
                Return Nothing
            End If
            Return dSet
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【ICVipFillCheck】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseClient()
        End Try
    End Function
    ''' <summary>
    ''' Single-table form of GetZipDataSet: same login, close and rethrow handling, but the server
    ''' is asked for one table's bytes and no table names are sent.
    ''' </summary>
    Public Function GetZipDataTable(sSql As String) As Byte()

        WriteFile(_LogFile, "开始测试IC卡网络..", "APP")

        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        If Me.StartLogin("VIP") = False Then
        End If
        If myCodsClient Is Nothing Then
            Return Nothing
        End If
        Try
            Dim Temp As String = ""
            Dim dSet As Byte() = myCodsClient.GetDataTableByBytes(GateWay, sSql)
            CloseClient()
            If dSet Is Nothing Then
                Return Nothing
            End If
            Return dSet
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【ICVipFillCheck】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseClient()
        End Try
    End Function
    ''' <summary>
    ''' Unlike GetZipDataTable, this neither logs in nor closes the client. It relies on
    ''' myCodsClient already being open, for example after CreateLongWcfConnection, and leaves it
    ''' open for further calls.
    ''' </summary>
    Public Function GetDataTableByBytes(sSql As String) As Byte()
        Try
            ' Any failure, including a NullReferenceException when no client exists, is logged and
            ' turned into a Nothing result. Callers cannot tell a failure from an empty reply.
            Return myCodsClient.GetDataTableByBytes(GateWay, sSql)
        Catch ex As Exception
            WriteFile(_LogFile, "【GetDataTableByBytes】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Multi-table counterpart of GetDataTableByBytes with the same rule: it uses the existing
    ''' client, does not close it, and returns Nothing on any exception.
    ''' </summary>
    Public Function GetDataSetByBytes(sSql As String, sTablenames as String()) As Byte()
        Try
            Return myCodsClient.GetDataSetByBytes(GateWay, sSql, sTablenames)
        Catch ex As Exception
            WriteFile(_LogFile, "【GetDataTableByBytes】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        End Try
        Return Nothing
    End Function
#End Region

#Region "19号中心运行SQL"     'RunSql
    ''' <summary>
    ''' Runs a statement through a freshly opened client. It returns "OK" when the call completes
    ''' and a message string when no client could be obtained.
    ''' </summary>
    Public Function RunSql(sSql As String) As String

        WriteFile(_LogFile, "开始登陆网络...", "APP")

        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        If Me.StartLogin("VIP") = False Then
        End If
        If myCodsClient Is Nothing Then
            Return "后台电脑连接中心服务器错误!!"
        End If
        Try
            Dim Temp As String = ""
            ' The server's reply, if any, is not inspected. Reaching the next line counts as
            ' success.
            myCodsClient.RunSql(GateWay, sSql)

            CloseClient()
            Return "OK"
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【RUNSQL】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            ' A service failure is thrown as ApplicationException, not returned as text. Callers
            ' must handle both the message result and the exception.
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseClient()
        End Try
    End Function
#End Region

#Region "测试IC卡条码"  'RunOneOnev2
    ''' <summary>
    ''' Fetches a table with sSql and reduces it to a single value: the first column of the first
    ''' row as a string, or "N" when there is nothing to read.
    ''' </summary>
    Public Function RunOneOnev2(sSql As String, sMode As String) As String

        WriteFile(_LogFile, "开始测试IC卡网络..", "APP")

        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        If Me.StartLogin("VIP") = False Then
        End If
        If myCodsClient Is Nothing Then
            Return "后台电脑连接中心服务器错误!!"
        End If

        Try
            Dim Temp As String = ""
            Dim dSet As DataTable
            Dim dzip As Byte()

            ' The client is closed right after the fetch, before the bytes are unpacked, so
            ' unpacking errors happen with no connection open.
            dzip = myCodsClient.GetDataTableByBytes(GateWay, sSql)
            CloseClient()
            If dzip Is Nothing Then
                Return "N"
            End If

            ' UnZipDataTable turns the compressed bytes back into a DataTable. A Nothing result
            ' from it is also reported as "N".
            dSet = UnZipDataTable(dzip)
            If dSet Is Nothing Then
                Return "N"
            End If
            ' A table with columns but no rows also yields "N". A cell that genuinely holds "N"
            ' cannot be told apart from these cases.
            If dSet.Rows.Count <= 0 Then
                Return "N"
            End If
            ' If the first cell is DBNull, CType to String throws InvalidCastException. That
            ' exception is caught below and rethrown as ApplicationException instead of yielding
            ' "N".
            Temp = CType(dSet.Rows(0).Item(0), String)

            Return Temp
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【ICVipFillCheck】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseClient()
        End Try
    End Function

#End Region

#Region "条码"  'RunOneOne 查询用这个
    ''' <summary>
    ''' Pass-through to the server's RunOneOne on the already open client. It does not log in or
    ''' close. Any exception is logged and the method returns Nothing.
    ''' </summary>
    Public Function RunOneOne(sSql As String, sMode As String) As String
        Try
            Return myCodsClient.RunOneOne(GateWay, sSql, sMode)
        Catch ex As Exception
            WriteFile(_LogFile, "【RunOneOne】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same shape as RunOneOne but calls the server's RunOneOneS. A failure likewise returns
    ''' Nothing after logging.
    ''' </summary>
    Public Function RunOneOneS(sSql As String, sMode As String) As String
        Try
            Return myCodsClient.RunOneOneS(GateWay, sSql, sMode)
        Catch ex As Exception
            WriteFile(_LogFile, "【RunOneOneS】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sends a check query and two alternative statements in one call to the server. The Boolean
    ''' result comes from the server.
    ''' </summary>
    Public Function CheckAndRun(sSqlCheck As String, sSqlHaveRun As String, sSqlNoHaveRun As String) As Boolean
        Try
            ' On an exception the Catch logs and control falls off the end of the function, so VB
            ' returns the default value False.
            Return myCodsClient.CheckAndRun(GateWay, sSqlCheck, sSqlHaveRun, sSqlNoHaveRun)
        Catch ex As Exception
            WriteFile(_LogFile, "【CheckAndRun】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        End Try
    End Function
#End Region

#Region "运行更多SQL"
    ''' <summary>
    ''' Sends a serialized batch as bytes on the existing client. Failures are logged and give
    ''' False, the same as a server-side False.
    ''' </summary>
    Public Function RunSqlMore(ByVal dTableBytes() As Byte) As Boolean
        Try
            Return myCodsClient.RunSqlMore(GateWay, dTableBytes)
        Catch ex As Exception
            WriteFile(_LogFile, "【RunSqlMore】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Forwards the count parameters to the server unchanged, with GateWay prepended, and returns
    ''' its byte reply. It uses the open client and returns Nothing on any exception.
    ''' </summary>
    Public Function GetPdInstSpxx(ByVal iWs As Int16, ByVal sIfBc As String, _
        ByVal sValue As String, ByVal sNy As String, ByVal sBz As String, _
        ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal nPdsl As Decimal) As Byte()
        Try
            Return myCodsClient.GetPdInstSpxx(GateWay, iWs, sIfBc, sValue, sNy, sBz, sNo1, sSkj, sSky, nPdsl)
        Catch ex As Exception
            WriteFile(_LogFile, "【RunSqlMore】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Byte-batch form of CheckAndRun. With no explicit Return after the Catch, an exception also
    ''' yields the default False.
    ''' </summary>
    Public Function CheckAndRunMore(ByVal dTableBytes() As Byte) As Boolean
        Try
            Return myCodsClient.CheckAndRunMore(GateWay, dTableBytes)
        Catch ex As Exception
            WriteFile(_LogFile, "【CheckAndRunMore】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        End Try
    End Function

#End Region

#Region "VIP查询Z"  'GetSeekZVip
    ''' <summary>
    ''' VIP lookup that always reads the dongle id locally and appends it to sSky as "sky,dogid"
    ''' before sending. Its failure results differ: marker bytes when no client exists, Nothing when
    ''' the service call throws.
    ''' </summary>
    Public Function GetSeekZVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, _
    ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String) As Byte()
        WriteFile(_LogFile, "开始GetZvip..", "APP")
        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        sCheckNetError = ""
        If Me.StartLogin("VIP") = False Then
        End If

        If myCodsClient Is Nothing Then
            ' A two-character marker encoded with the system ANSI code page. Callers must check
            ' for these bytes as well as for Nothing.
            Return System.Text.Encoding.Default.GetBytes("FF")
        End If
        Dim DogId As String = ""
        Try
             ' A dongle read failure is logged and does not stop the lookup. The id is sent empty,
             ' so sSky "03" would go out as "03,".
             DogId = Dog.getDogId()

        Catch ex As Exception
            WriteFile(_LogFile, "【DOG】!!" & ex.Message, "APP")
            DogId = ""
        End Try
        Try
            Dim OBuffer As Byte() = Nothing
            ' Note the argument order: GateWay is passed last here, while the query pass-throughs
            ' above pass it first.
            OBuffer = myCodsClient.GetSeekZVip(sScanMode, sNo1, sSkj, sSky & "," & DogId, sSeekMode, sSeekId, GateWay)
            CloseClient()
            Return OBuffer
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【GetZVip】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile(_LogFile, "GetZVip!!Error", "APP")
            Return Nothing
        Finally
            CloseClient()
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetSeekZVip, calling the server's GetSeekQVip. It has the same marker, dongle
    ''' and error handling.
    ''' </summary>
    Public Function GetSeekQVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, _
        ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String) As Byte()
        WriteFile(_LogFile, "开始GetQvip..", "APP")
        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        sCheckNetError = ""
        If Me.StartLogin("VIP") = False Then
        End If

        If myCodsClient Is Nothing Then
            Return System.Text.Encoding.Default.GetBytes("FF")
        End If
        Dim DogId As String = ""
        Try
            DogId = Dog.getDogId()

        Catch ex As Exception
            WriteFile(_LogFile, "【DOG】!!" & ex.Message, "APP")
            DogId = ""
        End Try
        Try
            Dim OBuffer As Byte() = Nothing
            OBuffer = myCodsClient.GetSeekQVip(sScanMode, sNo1, sSkj, sSky & "," & DogId, sSeekMode, sSeekId, GateWay)
            CloseClient()
            Return OBuffer
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【GetQVip】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile(_LogFile, "GetQVip!!Error", "APP")
            Return Nothing
        Finally
            CloseClient()
        End Try
    End Function
#End Region

#Region "VIP查询Z"  'GetSeekZVip
    ''' <summary>
    ''' Unlike GetSeekZVip, the caller may supply the dongle id inside sSky as "sky,dogid". The
    ''' local dongle is read only when that part is missing or empty. The id is resolved before
    ''' logging in.
    ''' </summary>
    Public Function GetZVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, _
     ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String) As Byte()
        WriteFile(_LogFile, "开始GetZvip..", "APP")
        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        sCheckNetError = ""
        Dim sDogIds As String = ""
        Dim sSky2 As String = ""
        Dim DogId As String = ""
        Try
            ' Examples: "03,ABC" sends "03,ABC" unchanged. "03," and "03" both become "03,"
            ' followed by the locally read id. If sSky is Nothing, Split throws, the Catch empties
            ' DogId, and sSky2 stays "", so "," is sent.
            sDogIds = sSky
            sSky2 = sDogIds.Split(","c)(0)
            ' Only the first two comma parts are used. In "03,A,B" the "B" is dropped.
            If sDogIds.Split(","c).Length >= 2 Then
                DogId = sDogIds.Split(","c)(1)
                If DogId = "" Then
                    DogId = Dog.getDogId()
                End If
            Else
                DogId = Dog.getDogId()
            End If

        Catch ex As Exception
            WriteFile(_LogFile, "【DOG】!!" & ex.Message, "APP")
            DogId = ""
        End Try
        ' Login happens after the id parsing, so a slow or failing dongle read delays the
        ' connection rather than holding it open.
        If Me.StartLogin("VIP") = False Then
        End If

        If myCodsClient Is Nothing Then
            Return System.Text.Encoding.Default.GetBytes("FF")
        End If


        Try
            Dim OBuffer As Byte() = Nothing
            ' sSky2 and DogId are rejoined with one comma, so the server always receives exactly
            ' two parts whatever extra parts the caller passed.
            OBuffer = myCodsClient.GetZVip(sScanMode, sNo1, sSkj, sSky2 & "," & DogId, sSeekMode, sSeekId, GateWay)
            CloseClient()
            Return OBuffer
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【GetZVip】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile(_LogFile, "GetZVip!!Error", "APP")
            Return Nothing
        Finally
            CloseClient()
        End Try
    End Function
    ''' <summary>
    ''' Behaves like GetSeekQVip but calls the server's GetQVip. The local dongle id is always
    ''' appended to sSky, even if sSky already contains one.
    ''' </summary>
    Public Function GetQVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, _
        ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String) As Byte()
        WriteFile(_LogFile, "开始GetQvip..", "APP")
        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        sCheckNetError = ""
        If Me.StartLogin("VIP") = False Then
        End If

        If myCodsClient Is Nothing Then
            Return System.Text.Encoding.Default.GetBytes("FF")
        End If
        Dim DogId As String = ""
        Try
            DogId = Dog.getDogId()

        Catch ex As Exception
            WriteFile(_LogFile, "【DOG】!!" & ex.Message, "APP")
            DogId = ""
        End Try
        Try
            Dim OBuffer As Byte() = Nothing
            OBuffer = myCodsClient.GetQVip(sScanMode, sNo1, sSkj, sSky & "," & DogId, sSeekMode, sSeekId, GateWay)
            CloseClient()
            Return OBuffer
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【GetQVip】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile(_LogFile, "GetQVip!!Error", "APP")
            Return Nothing
        Finally
            CloseClient()
        End Try
    End Function
#End Region

#Region "清空临时文件夹"
    ''' <summary>
    ''' Deletes only the files directly inside sDir. Subfolders and their contents are kept, and a
    ''' missing folder is a silent no-op. A locked or read-only file makes DeleteFile throw, which
    ''' stops the loop partway.
    ''' </summary>
    Private Sub DelTempFile(ByVal sDir As String)
        If Not My.Computer.FileSystem.DirectoryExists(sDir) Then
            Exit Sub
        End If
        ' GetFiles returns the whole list before the loop starts, so deleting inside the loop does
        ' not disturb the enumeration.
        For Each sFile As String In My.Computer.FileSystem.GetFiles(sDir)
            My.Computer.FileSystem.DeleteFile(sFile)
        Next
    End Sub
#End Region

#Region "积分兑换的提交工作"
    ''' <summary>
    ''' Submits the exchange with its two byte payloads passed through untouched. The server's
    ''' string reply is returned as is.
    ''' </summary>
    Public Function VipSubJfDh(sNo1 As String, sSkj As String, sSky As String, sNy As String, sOnlyid As String, _
    ByVal oPara As Byte(), oSub As Byte()) As String


        WriteFile(_LogFile, "开始积分兑换的提交工作..", "APP")

        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""
      
       
        sCheckNetError = ""
        If Me.StartLogin("VIP") = False Then
        End If

        If myCodsClient Is Nothing Then
            Return "连接下一节点出错!"
        End If


        Try
            Dim Temp As String
            Dim sTemp As String = "ERR"

            sTemp = myCodsClient.VipSubJfDh(GateWay, sNo1, sSkj, sSky, sNy, sOnlyid, oPara, oSub)
            CloseClient()
            Return sTemp
        Catch ex As Exception

            CloseClient()
            WriteFile(_LogFile, "【VipSubJfDh】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            ' On failure the exception message itself is returned, not thrown. Callers see it as
            ' an ordinary string result alongside the server's replies.
            Return ex.Message
        Finally
            CloseClient()
        End Try

    End Function
#End Region

#Region "VIP收银"
    ''' <summary>
    ''' Byte-returning VIP call. No dongle id is added here, and sSky is sent as given. Every
    ''' failure ends in a two-character marker instead of an exception: one marker when no client
    ''' exists, another when the call throws.
    ''' </summary>
    Public Function VipJfDh(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, _
     ByVal sSky As String, ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, _
     ByVal sInfo As String) As Byte()


        WriteFile(_LogFile, "开始VipFill..", "APP")

        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        sCheckNetError = ""
        If Me.StartLogin("VIP") = False Then
        End If

        If myCodsClient Is Nothing Then
            ' ANSI-encoded marker bytes returned when no client exists, matching the byte return
            ' type so callers test the content, not for Nothing.
            Return System.Text.Encoding.Default.GetBytes("HN")
        End If
        Try
            Dim Temp As String
            Dim sTemp As Byte()
            sTemp = myCodsClient.VipJfDh(sMode, sNo1, sSkj, sSky, sId, sPassword, nJe, sInfo, GateWay)
            CloseClient()
            Return sTemp
        Catch ex As Exception

            CloseClient()
            WriteFile(_LogFile, "【VipFill】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If

            ' This marker differs from the no-client one, so callers can tell a failed call from a
            ' missing connection.
            Return System.Text.Encoding.Default.GetBytes("EA")
        Finally
            CloseClient()
        End Try

    End Function
#End Region

#Region "vip更换密码"
    ''' <summary>
    ''' The dongle id comes from the caller and is read locally only when sDogId is blank. Unlike
    ''' the other VIP methods, the id is sent as its own argument rather than appended to sSky.
    ''' </summary>
    Public Function changeVipPassword(ByVal sNo1 As String, ByVal sSkj As String, _
             ByVal sSky As String, ByVal sCardId As String, ByVal sNewPassword As String, _
             ByVal sGateway As String, ByVal sDogId As String, ByVal sInfo As String()) As String


        WriteFile(_LogFile, "开始changeVipPassword..", "APP")

        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        If Me.StartLogin("VIP") = False Then
        End If
        If myCodsClient Is Nothing Then
            Return "后台电脑连接中心服务器错误!!"
        End If
        ' Trim means an id of spaces only also counts as blank and triggers the local read. A
        ' failed read leaves the id empty rather than aborting.
        If sDogId.Trim() = "" Then
            Try
                sDogId = Dog.getDogId()

            Catch ex As Exception
                WriteFile(_LogFile, "【DOG】!!" & ex.Message, "APP")
                sDogId = ""
            End Try
        End If
        Try
            Dim Temp As String = ""
            ' The sInfo array is forwarded unchanged. The server's string reply is returned to the
            ' caller as is.
            Temp = myCodsClient.changeVipPassword(sNo1, sSkj, sSky, sCardId, sNewPassword, GateWay, sDogId, sInfo)
            CloseClient()
            Return Temp
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【changeVipPassword】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Throw New ApplicationException(ex.Message, ex)

        Finally
            CloseClient()
        End Try

    End Function
#End Region


#Region "VIP收银"
    ''' <summary>
    ''' Logs in, reads the dongle id, then calls the server's VipFill with the id appended to sSky
    ''' as "sky,dogid". No-client cases return a message string. Service failures are thrown.
    ''' </summary>
    Public Function VipFillV2(ByVal sMode As String,ByVal sNy as string, ByVal sNo1 As String, ByVal sSkj As String, _
     ByVal sSky As String, ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, _
     ByVal sInfo As String) As String


        WriteFile(_LogFile, "开始VipFill..", "APP")

        Dim bCheckNet As Boolean = False
        Dim sCheckNetError As String = ""

        sCheckNetError = ""
        If Me.StartLogin("VIP") = False Then
        End If

        If myCodsClient Is Nothing Then
            Return "后台电脑连接中心服务器错误!!"
        End If
        Dim sDogId As String = ""
        Try
            sDogId = Dog.getDogId()

        Catch ex As Exception
            WriteFile(_LogFile, "【DOG】!!" & ex.Message, "APP")
            sDogId = ""
        End Try
        Try
            Dim Temp As String = ""
            ' Example: sSky "03" with dongle id "ABC" is sent as "03,ABC". If the dongle read
            ' failed it is sent as "03,".
            Temp = myCodsClient.VipFill(sMode, sNo1, sSkj, sSky & "," & sDogId, sId, sPassword, nJe, sInfo, GateWay)
            CloseClient()
            Return Temp
        Catch ex As Exception

            CloseClient()
            WriteFile(_LogFile, "【VipFill】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            ' Wrapping in ApplicationException keeps the service message as the new message and
            ' the original exception as InnerException for the caller's own logging.
            Throw New ApplicationException(ex.Message, ex)

        Finally
            CloseClient()
        End Try

    End Function
#End Region
End Class
