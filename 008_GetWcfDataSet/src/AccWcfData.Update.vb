Imports System.Data
Imports System.Transactions
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MicrocodeShared
Imports WcfProxy
Imports AccessInterface
Imports RDlls.MicrocodeClass
Imports System.ServiceModel
Imports MicrocodeModule.WcfCallBack

Partial Public Class AccWcfData
    Implements WcfProxy.IService1Callback
    Implements IDisposable

    '-----------------声明为WCF的客户端-------------------------

    Public Function VipFill(ByVal sMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sId As String, ByVal sPassword As String, ByVal nJe As Decimal, ByVal sInfo As String) As String
        WriteFile(_LogFile, "开始VipFill..", "APP")
        Dim isInTransaction As Boolean = False

        Dim ErrId As String = ""
        ' StartLogin("VIP") is expected to leave myCodsClient set; when it stays Nothing the
        ' method returns a fixed error text instead of throwing, so callers must inspect the
        ' returned string rather than rely on an exception.
        StartLogin("VIP")
        If myCodsClient Is Nothing Then
            Return "后台电脑连接中心服务器错误!!"
        End If

        Dim sNo As String = ""
        Try
            ' If reading the dog id fails, the error is logged and sNo stays empty, so the server
            ' call still goes ahead with nothing after the comma added below.
            sNo = Dog.getDogId
        Catch ex As Exception
            WriteFile(_LogFile, "【DOG】!!" & ex.Message, "APP")
            sNo = ""

        End Try

        Try
            Dim str As String = ""
            ' The dog id is appended to sSky after a comma, e.g. sSky "01" and id "A7" travel as
            ' "01,A7"; every other argument passes through unchanged and the GateWay field is
            ' added last.
            str = myCodsClient.VipFill(sMode, sNo1, sSkj, sSky & "," & sNo, sId, sPassword, nJe, sInfo, GateWay)
            ' CloseClient runs here, in the handler and again in Finally, so every path calls it
            ' at least twice and it has to cope with an already closed client.
            CloseClient()
            Return str
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【VipFill】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            ' The wrapper keeps the original message and holds the original exception as
            ' InnerException; both levels have already been written to the log above.
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseClient()
        End Try

    End Function
    Public Function VipJzSub(ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sNy As String, ByVal sLsh As String, ByVal sonlyid As String, ByVal oPara As Byte(), ByVal oSub As Byte()) As Byte()
        WriteFile(_LogFile, "开始VipJzSub..", "APP")
        Dim isInTransaction As Boolean = False
        Dim ErrId As String = ""
        StartLogin("VIP")
        If myCodsClient Is Nothing Then
            ' With no client the reply is the text "FF" in the default encoding, so callers tell
            ' it apart from a real reply only by its content.
            Return System.Text.Encoding.Default.GetBytes("FF")
        End If

        Try
            Dim myBytes() As Byte = Nothing
            Try
                ' Unlike VipFill, GateWay is passed first here and the two byte arrays are
                ' forwarded as given.
                myBytes = myCodsClient.VipJzSub(GateWay, sNo1, sSkj, sSky, sNy, sLsh, sonlyid, oPara, oSub)
            Catch ex As Exception
                ' This inner handler only writes log lines and rethrows, so the outer handler
                ' catches it again and callers receive an ApplicationException whose
                ' InnerException is another ApplicationException.
                Try
                    WriteFile(_LogFile, "【Rollback runing...】" & vbCrLf & ex.Message, "APP")
                Catch ex2 As Exception
                    WriteFile(_LogFile, "【Transaction.Current.Rollback】" & vbCrLf & ex2.Message, "APP")
                End Try
                WriteFile(_LogFile, "【VipJzSub:回滚】" & vbCrLf & ex.Message, "APP")
                Throw New ApplicationException(ex.Message, ex)
            Finally

            End Try
            CloseClient()
            ' The server reply is returned as is, which may be Nothing if the service sends no
            ' bytes.
            Return myBytes
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【VipJzSub】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Throw New ApplicationException(ex.Message, ex)
        Finally
            CloseClient()
        End Try

    End Function

    Public Function GetDataFromWcfDream2(ByVal sGetMode As String, ByVal sWcfInfo As String, ByVal sBz As String, ByVal sSc As String, ByVal sSkj As String, ByVal sMode As String, ByVal sLastNy As String, ByVal sLastTime As String, ByVal sParaVer As String, ByVal sStructureVer As String, ByVal sGateWay As String) As Byte()
        WriteFile(_LogFile, "开始Dream2得到数据...", "APP")
        Dim isInTransaction As Boolean = False
        Dim isUpdate As Boolean = False
        Dim sUpdate As String = ""
        StartLogin("")
        If myCodsClient Is Nothing Then

            ' With no client the reply is the single byte "E", the same first letter SendTaskToWcf
            ' reacts to as a failed login.
            Return System.Text.Encoding.Default.GetBytes("E")
        End If
        Try
            ' The reply is either a packed data payload or, when short, a text marker; the request
            ' goes out with the GateWay field.
            Dim bDs() As Byte = myCodsClient.GetDataAccessVer(sGetMode, sWcfInfo, sBz, sSc, sSkj, sMode, sLastNy, sLastTime, sParaVer, sStructureVer, GateWay)
            WriteFile(_LogFile, "【GetDataFromWcfDream2】得到返回值Bytes():" & bDs.Length.ToString, "APP")
            '判断是否是空---[R_**]
            If bDs.Length <= 100 Then
                Dim sName As String = System.Text.Encoding.Default.GetString(bDs)
                Dim s As String = Mid(sName, 1, 2)
                If s = "R_" Then
                    isUpdate = True
                    ' Mid from position 3 with length sName.Length takes the rest of the text,
                    ' e.g. "R_ABC" gives "ABC" and then the archive name "ABC.Rar".
                    sUpdate = Mid(sName, 3, sName.Length) & ".Rar"
                End If
            End If
            If isUpdate Then
                Dim s As String = "N"
                '先准备好空间
                sDownLoadPath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Gx\" & Bz & "\" & sSc & sSkj
                ' Both paths resolve to the same folder, ApplicationBase\Gx\<Bz>\<sSc><sSkj>,
                ' built from the class field Bz; it is emptied before the archive is fetched into
                ' it.
                sDataPath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Gx\" & Bz & "\" & sSc & sSkj
                DelTempFile(sDownLoadPath)
                DelTempFile(sDataPath)
                ' The remote sub path uses the sBz parameter, and the same archive name is given
                ' as both the source name and the local name.
                DownLoadFile("Gx", sBz & "\" & sSc & sSkj, sDownLoadPath, sUpdate, sUpdate, 204800, "后台下载更新数据")
            End If
            CloseClient()
            ' The original bytes are returned even after an archive was downloaded, so the caller
            ' still sees the "R_" marker and must handle the file itself.
            Return bDs
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【GetDataFromWcfDream2】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            WriteFile(_LogFile, "Dream2!!Error", "APP")
            ' Unlike VipFill, failures here are logged and turned into a Nothing result instead of
            ' an exception.
            Return Nothing
        Finally
            CloseClient()
        End Try
    End Function


    Public Sub StartCheckVer()

        ' This is the public entry for the version check; CheckVerToWcf returns nothing and writes
        ' any failure to the log itself.
        CheckVerToWcf()
    End Sub
    Function CheckVerToWcfDream2(ByVal sNo1 As String, ByVal sUpdateId As String) As Byte()
        ' Acc.DbName is set here and set again in Finally, so it holds sDbName after the check
        ' whatever path is taken.
        Acc.DbName = sDbName
        isError = True
        WriteFile(_LogFile, "版本更新检测!!!", "APP")
        StartLogin("")

        If myCodsClient Is Nothing Then
            Return Nothing
        End If
        Dim sCheckVer As String = Nothing
        Dim mDs As DataSet = Nothing
        Dim isGx As Boolean = False
        Dim sAutoRunVer As String = ""
        Dim sCodsVer As String = ""
        Dim sSeaVer As String = ""
        Dim sLanend As String = ""
        Dim sAutoRunSc As String = ""
        Dim sCodsSc As String = ""
        Dim sSeaSc As String = ""
        Dim sLanendSc As String = ""

        Dim bDs As Boolean = False
        Try
            WriteFile(_LogFile, "得到版本信息!!!", "APP")

            ' A Nothing reply makes GetString throw, which the handler below turns into a Nothing
            ' result.
            sCheckVer = System.Text.Encoding.Default.GetString(myCodsClient.CheckVer(sNo1, sUpdateId, GateWay))
            ' The reply is a ";" list of "ID:version:sc" entries, e.g. "AUTORUN:1.2:X;CODS:2.0:Y"
            ' gives AutoRun version "1.2" with sc "X", and empty values for the components that
            ' are absent.
            sAutoRunVer = GetVer(sCheckVer, "AUTORUN")
            sSeaVer = GetVer(sCheckVer, "SEAPOS")
            sCodsVer = GetVer(sCheckVer, "CODS")
            sLanend = GetVer(sCheckVer, "LANEND")
            sAutoRunSc = GetVerSc(sCheckVer, "AUTORUN")
            sSeaSc = GetVerSc(sCheckVer, "SEAPOS")
            sCodsSc = GetVerSc(sCheckVer, "CODS")
            sLanendSc = GetVerSc(sCheckVer, "LANEND")
            Dim sSendVer As String = ""

            ' If none of the four components appears in the list, nothing is checked and the
            ' method returns Nothing rather than the list.
            If sAutoRunVer = "" And sSeaVer = "" And sCodsVer = "" And sLanend = "" Then
                Return Nothing
            End If

            '---检测升级---
            If sAutoRunVer <> "" Then
                ' The local version is read before the comparison so it can be reported as the old
                ' version once DownLoadUpdate succeeds.
                sSendVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\AutoRun\Setup.Ini", "ver", "ver", "")
                isGx = CheckVerIsNew(_UpdatePath & "\AutoRun\Setup.Ini", sAutoRunVer)
                If isGx = True Then
                    DownLoadUpdate("AutoRun", sSendVer, sAutoRunVer, sAutoRunSc)

                End If

            End If

            If sSeaVer <> "" Then
                sSendVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\SeaPos\Setup.Ini", "ver", "ver", "")
                isGx = CheckVerIsNew(_UpdatePath & "\SeaPos\Setup.Ini", sSeaVer)
                If isGx = True Then
                    DownLoadUpdate("SeaPos", sSendVer, sSeaVer, sSeaSc)
                End If
            End If
            If sCodsVer <> "" Then
                sSendVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\Cods\Setup.Ini", "ver", "ver", "")
                isGx = CheckVerIsNew(_UpdatePath & "\Cods\Setup.Ini", sCodsVer)
                If isGx = True Then
                    DownLoadUpdate("Cods", sSendVer, sCodsVer, sCodsSc)
                End If
            End If
            If sLanend <> "" Then
                sSendVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\LanEnd\Setup.Ini", "ver", "ver", "")
                isGx = CheckVerIsNew(_UpdatePath & "\LanEnd\Setup.Ini", sLanend)
                If isGx = True Then
                    DownLoadUpdate("LanEnd", sSendVer, sLanend, sLanendSc)
                End If
            End If
            ' Callers get back the raw version list re-encoded, not whether any download happened;
            ' download results show up only in the log and in the Setup.Ini files.
            Return System.Text.Encoding.Default.GetBytes(sCheckVer)
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【版本更新】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Return Nothing
        Finally
            CloseClient()
            Acc.DbName = sDbName
        End Try
    End Function

    Private Sub CheckVerToWcf()
        Acc.DbName = sDbName
        isError = True
        WriteFile(_LogFile, "版本更新检测!!!", "APP")
        StartLogin("")

        If myCodsClient Is Nothing Then
            Return
        End If
        Dim sCheckVer As String = Nothing
        Dim mDs As DataSet = Nothing
        Dim isGx As Boolean = False
        Dim sAutoRunVer As String = ""
        Dim sCodsVer As String = ""
        Dim sSeaVer As String = ""
        Dim sLanend As String = ""
        Dim sAutoRunSc As String = ""
        Dim sCodsSc As String = ""
        Dim sSeaSc As String = ""
        Dim sLanendSc As String = ""

        Dim bDs As Byte() = Nothing
        Try
            WriteFile(_LogFile, "得到版本信息!!!", "APP")
            ' This variant always identifies itself with No1 and "POS", and unlike
            ' CheckVerToWcfDream2 it checks for a Nothing reply before decoding.
            bDs = myCodsClient.CheckVer(No1, "POS", GateWay)
            If bDs Is Nothing Then
                Return
            End If
            sCheckVer = System.Text.Encoding.Default.GetString(bDs)
            sAutoRunVer = GetVer(sCheckVer, "AUTORUN")
            sSeaVer = GetVer(sCheckVer, "SEAPOS")
            sCodsVer = GetVer(sCheckVer, "CODS")
            sLanend = GetVer(sCheckVer, "LANEND")

            sAutoRunSc = GetVerSc(sCheckVer, "AUTORUN")
            sSeaSc = GetVerSc(sCheckVer, "SEAPOS")
            sCodsSc = GetVerSc(sCheckVer, "CODS")
            sLanendSc = GetVerSc(sCheckVer, "LANEND")
            ' When no component is listed, the method returns early; Finally still closes the
            ' client and restores Acc.DbName.
            If sAutoRunVer = "" And sSeaVer = "" And sCodsVer = "" And sLanend = "" Then
                Return
            End If


            Dim sSendVer As String = ""
            sSendVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\AutoRun\Setup.Ini", "ver", "ver", "")
            '---检测升级---
            If sAutoRunVer <> "" Then
                sSendVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\AutoRun\Setup.Ini", "ver", "ver", "")
                isGx = CheckVerIsNew(_UpdatePath & "\AutoRun\Setup.Ini", sAutoRunVer)
                If isGx = True Then
                    DownLoadUpdate("AutoRun", sSendVer, sAutoRunVer, sAutoRunSc)

                End If
            End If

            If sSeaVer <> "" Then
                sSendVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\SeaPos\Setup.Ini", "ver", "ver", "")
                isGx = CheckVerIsNew(_UpdatePath & "\SeaPos\Setup.Ini", sSeaVer)
                If isGx = True Then
                    DownLoadUpdate("SeaPos", sSendVer, sSeaVer, sSeaSc)
                End If
            End If
            If sCodsVer <> "" Then
                sSendVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\Cods\Setup.Ini", "ver", "ver", "")
                isGx = CheckVerIsNew(_UpdatePath & "\Cods\Setup.Ini", sCodsVer)
                If isGx = True Then
                    DownLoadUpdate("Cods", sSendVer, sCodsVer, sCodsSc)
                End If
            End If
            If sLanend <> "" Then
                sSendVer = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(_UpdatePath & "\LanEnd\Setup.Ini", "ver", "ver", "")
                isGx = CheckVerIsNew(_UpdatePath & "\LanEnd\Setup.Ini", sLanend)
                If isGx = True Then
                    DownLoadUpdate("LanEnd", sSendVer, sLanend, sLanendSc)
                End If
            End If

        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【版本更新】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
        Finally
            CloseClient()
            Acc.DbName = sDbName
        End Try
    End Sub

    Private Function DownLoadUpdate(ByVal sMode As String, ByVal sOldVer As String, ByVal sNewVer As String, ByVal sSc As String) As Boolean
        ' Each component has its own folder, _UpdatePath\<sMode>\, which holds its archive and its
        ' Setup.Ini.
        Dim sPath As String = _UpdatePath & "\" & sMode & "\"
        Try
            '修改了-------防止Rar_在最新版没有删除-顺带解决以前老的
            If My.Computer.FileSystem.FileExists(sPath & sMode & ".Rar_") Then
                My.Computer.FileSystem.DeleteFile(sPath & sMode & ".Rar_")
            End If
            Dim bDown As Boolean = False
            ' The remote folder is Update\SeaPos\ for every sMode; the archive is saved as .Rar_
            ' so the existing .Rar stays in place until the download succeeds.
            bDown = DownLoadFile("Update\SeaPos\", sMode, sPath, sMode & ".Rar", sMode & ".Rar_", 40960, "后台下载更新的应用程序")
            If bDown Then
                ' Only after success are the old Setup.Ini and .Rar removed and .Rar_ renamed to
                ' .Rar, so a failed download leaves the previous archive in place.
                If My.Computer.FileSystem.FileExists(sPath & "Setup.Ini") Then
                    My.Computer.FileSystem.DeleteFile(sPath & "Setup.Ini")
                End If
                If My.Computer.FileSystem.FileExists(sPath & sMode & ".Rar") Then
                    My.Computer.FileSystem.DeleteFile(sPath & sMode & ".Rar")
                End If
                If My.Computer.FileSystem.FileExists(sPath & sMode & ".Rar_") Then
                    My.Computer.FileSystem.RenameFile(sPath & sMode & ".Rar_", sMode & ".Rar")
                End If
                ' The new Setup.Ini records the new version, which CheckVerIsNew reads on the next
                ' check, together with RunOk N, the Sc value and UPdateOk NO.
                MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sPath & "Setup.Ini", "ver", "ver", sNewVer)
                MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sPath & "Setup.Ini", "Run", "RunOk", "N")
                MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sPath & "Setup.Ini", "Sc", "Sc", sSc)
                MicrocodeShared.MicrocodeStrIoClass.GetS.WIni(sPath & "Setup.Ini", "HT", "UPdateOk", "NO")
                Dim sS As String = "老版本:" & sOldVer & " 新版本:" & sNewVer
                Try
                    ' Reporting back to the server is best effort; if it fails, the exception is
                    ' swallowed and the download still counts as a success.
                    myCodsClient.UpdateOk(sMode, No1, SKJ, "DJ", sS, GateWay)
                Catch ex As Exception


                End Try

                Return True
            End If

            ' On a failed download Setup.Ini is deleted, so on the next check CheckVerIsNew finds
            ' an empty local version, returns True and the download is tried again.
            If My.Computer.FileSystem.FileExists(sPath & "Setup.Ini") Then
                My.Computer.FileSystem.DeleteFile(sPath & "Setup.Ini")
            End If
            If My.Computer.FileSystem.FileExists(sPath & sMode & ".Rar_") Then
                My.Computer.FileSystem.DeleteFile(sPath & sMode & ".Rar_")
            End If
            Return False
        Catch ex As Exception
            WriteFile(_LogFile, "【DownLoadUpdate】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            ' An exception gets the same cleanup as a failed download, so a partial .Rar_ never
            ' survives and the next check retries.
            If My.Computer.FileSystem.FileExists(sPath & "Setup.Ini") Then
                My.Computer.FileSystem.DeleteFile(sPath & "Setup.Ini")
            End If
            If My.Computer.FileSystem.FileExists(sPath & sMode & ".Rar_") Then
                My.Computer.FileSystem.DeleteFile(sPath & sMode & ".Rar_")
            End If
            Return False
        End Try

    End Function


    Private Function CheckVerIsNew(ByVal sVerFile As String, ByVal sVer As String) As Boolean
        ' An empty local version, which is what RIni returns here when the key is missing, counts
        ' as out of date, so a component that was never installed is always downloaded.
        Dim sLocalVer As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sVerFile, "ver", "ver", "")

        If sLocalVer = "" Then Return True
        If IsVerGreater(sVer, sLocalVer) Then
            Return True
        End If
        Return False

    End Function
    Public Shared Function IsVerGreater(ByVal sVer As String, ByVal sLocalVer As String) As Boolean
        ' Versions are compared as dot-separated whole numbers, and a missing segment counts as 0:
        ' "1.10" against "1.9" is True because 10 > 9, while "1.2" against "1.2.0" is False.
        Dim aVer() As String = sVer.Trim().Split("."c)
        Dim aLocal() As String = sLocalVer.Trim().Split("."c)
        For i As Integer = 0 To Math.Max(aVer.Length, aLocal.Length) - 1
            Dim nVer As Long = 0
            Dim nLocal As Long = 0
            ' If a segment is not a whole number, e.g. "1.2a", the whole strings are compared with
            ' VB's string > operator instead; an empty version also takes this route because ""
            ' does not parse.
            If i < aVer.Length AndAlso Not Long.TryParse(aVer(i), nVer) Then Return sVer > sLocalVer
            If i < aLocal.Length AndAlso Not Long.TryParse(aLocal(i), nLocal) Then Return sVer > sLocalVer
            If nVer <> nLocal Then Return nVer > nLocal
        Next
        ' Equal versions return False, so the same version as the local one never triggers an
        ' update.
        Return False
    End Function
    Private Function GetVer(ByVal sVerList As String, ByVal sId As String) As String
        Dim sVer As String = ""
        ' Entries that do not split into exactly three parts are skipped; the ID is matched
        ' case-insensitively and the first match wins, e.g. "cods:2.0:Y" matches "CODS" and gives
        ' "2.0".
        Dim mVerList() As String = sVerList.Split(";"c)
        Dim sOneVer As String
        For Each sOneVer In mVerList
            Dim Vers() As String = sOneVer.Split(":"c)
            If Vers.Length = 3 Then
                If UCase(Vers(0)) = UCase(sId) Then
                    Return Vers(1)
                End If

            End If
        Next
        Return sVer
    End Function
    ''' <summary>
    ''' Same parsing as GetVer, but it returns the third field, e.g. "Y" for "CODS:2.0:Y", or ""
    ''' when there is no match.
    ''' </summary>
    Private Function GetVerSc(ByVal sVerList As String, ByVal sId As String) As String
        Dim sVer As String = ""
        Dim mVerList() As String = sVerList.Split(";"c)
        Dim sOneVer As String
        For Each sOneVer In mVerList
            Dim Vers() As String = sOneVer.Split(":"c)
            If Vers.Length = 3 Then
                If UCase(Vers(0)) = UCase(sId) Then
                    Return Vers(2)
                End If

            End If
        Next
        Return sVer
    End Function
#Region "事务处理-新增任务,完成任务，执行任务,提取数据,应用数据-START"


#Region "[新增任务]-START----不再应用"
    Public Sub StartGetDataByLanend()
        Dim ds As Byte() = Nothing
        ' SendTaskToWcf builds its request from NowTask, so it depends on the steps before it
        ' having prepared NowTask.
        CheckAccDb()
        CreateAutoTask()
        SendTaskToWcf()
        Return
    End Sub

    Public Function getServerDateTime() As String
        StartLogin("")
        If myCodsClient Is Nothing Then
            Return Nothing
        End If
        Dim sDateTime As String = Nothing
        Try
            ' The server time is returned as the service's own text; a missing client or any
            ' failure gives Nothing, so callers must check for it.
            sDateTime = myCodsClient.getServerDateTime(WcfMode, No1, SKJ, "", GateWay)
            CloseClient()
            Return sDateTime
        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "【getServerDateTime】" & vbCrLf & ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End If
            Return Nothing
        Finally
            CloseClient()
        End Try

    End Function

#End Region


    Private Sub SendTaskToWcf()
        Acc.DbName = sDbName
        isError = True
        WriteFile(_LogFile, "登陆更新服务器!!!", "APP")
        StartLogin("")

        If myCodsClient Is Nothing Then
            Return
        End If
        Dim bDs As Byte() = Nothing
        Dim mDs As DataSet = Nothing
        Dim isZip As Boolean = False
        Dim sRarName As String = ""
        Try
            WriteFile(_LogFile, "得到更新数据帧!!!", "APP")
            ' Every request field comes from NowTask; it is cleared again on every path, so each
            ' call serves at most one task.
            bDs = myCodsClient.GetDataAccessVer(WcfMode, NowTask.WcfInfo, NowTask.Bz, NowTask.Sc, NowTask.Skj, NowTask.Mode, NowTask.lastNy, NowTask.LastTime, NowTask.ParaVer, NowTask.StruVer, GateWay)

            If bDs Is Nothing Then
                setVposShowXx("更新返回 空!")
                NowTask = Nothing
                Return
            End If
            '有息或升级
            If bDs.Length <= 100 Then
                Dim sTmp As String = System.Text.Encoding.Default.GetString(bDs)
                Dim s As String = Mid(sTmp, 1, 1)
                If s = "U" Then
                    setVposShowXx("【服务器端结构升级中...】")
                    WriteFile(_LogFile, "【服务器端结构升级中...】", "APP")
                    NowTask = Nothing
                    Return
                End If


                If s = "N" Then
                    If Not HaveErrorShowXx() Then setVposShowXx("数据是最新的")
                    WriteFile(_LogFile, "【无可更新数据接收!!】", "APP")

                    ' An "N" reply carries the server's last position after underscores, with "+"
                    ' standing in for the separators, e.g. "N_x+y_h+m" gives "x-y" and "h:m";
                    ' fewer than three parts throws, and the handler catches it.
                    Dim arrTime() As String = sTmp.Split("_"c)
                    Dim sTimeNy As String = Replace(arrTime(1), "+", "-")
                    Dim sTimeLastTime As String = Replace(arrTime(2), "+", ":")
                    Dim sTpM As String = "Part"
                    ' Saving the position here lets the next request continue from the point the
                    ' server reported, even though no data came back.
                    NowTask.WriteLastNy_time(sTimeNy, sTimeLastTime)
                    WriteFile(_LogFile, "成功完成本次的数据接收工作!!(但是服务器没有数据.)", "APP")
                    NowTask = Nothing
                    Return
                End If
                If s = "E" Then
                    setVposShowXx("后台电脑连网失败.可能没有上网或公司重启服务器")
                    WriteFile(_LogFile, "【登陆服务器失败!!】", "APP")
                    NowTask = Nothing
                    Return
                End If
                If s = "A" Then
                    setVposShowXx("服务端数据正在全部更新中...!暂停提取数据,等待服务器端全部更新成功!!")
                    WriteFile(_LogFile, "服务端数据正在全部更新中...!暂停提取数据,等待服务器端全部更新成功!!", "APP")
                    NowTask = Nothing
                    Return
                End If
                If s = "T" Then
                    setVposShowXx("服务器阻止数据更新!!")
                    WriteFile(_LogFile, "服务器阻止数据更新!!", "APP")
                    NowTask = Nothing
                    Return
                End If
                '更新客户端,升级
                Dim sName As String = System.Text.Encoding.Default.GetString(bDs)
                Dim sHead As String = ""
                sHead = Mid(sName, 1, 2)

                If sHead <> "R_" Then
                    setVposShowXx(sName)
                    WriteFile(_LogFile, sName, "APP")
                    NowTask = Nothing
                    Return
                End If

            End If

            If bDs.Length <= 100 Then
                Dim sName As String = System.Text.Encoding.Default.GetString(bDs)
                Dim s As String = Mid(sName, 1, 2)
                If s = "R_" Then
                    isZip = True
                    sRarName = Mid(sName, 3, sName.Length)

                End If
            End If

            If Not isZip Then
                ' Long replies are unpacked in memory by GetZipSDataSet, while "R_" replies name
                ' an archive that DownloadRarDset fetches and turns into a DataSet.
                mDs = GetZipSDataSet(bDs)
            Else
                '先下载,得到path在解压成数据集.
                mDs = DownloadRarDset(sRarName & ".Rar")
                If mDs Is Nothing Then
                    WriteFile(_LogFile, "得到数据集为空....", "APP")
                    ' If the archive yields no DataSet, the method returns without syncing;
                    ' Finally still closes the client and clears NowTask.
                    Return
                End If
            End If
            ' The client is closed before SyncData, so the connection is not held open while the
            ' local data is applied.
            CloseClient()
            WriteFile(_LogFile, "同步更新数据集...", "APP")
            SyncData(mDs)


        Catch ex As Exception
            CloseClient()
            WriteFile(_LogFile, "◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆", "APP")
            WriteFile(_LogFile, "【SendTaskToWcf】" & vbCrLf & ex.Message, "APP")
            WriteFile(_LogFile, "◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆", "APP")
            If Not ex.InnerException Is Nothing Then
                WriteFile(_LogFile, "◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆", "APP")
                WriteFile(_LogFile, "【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
                WriteFile(_LogFile, "◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆◆", "APP")
            End If
            WriteFile(_LogFile, "任务没有执行成功..", "APP")
            NowTask = Nothing
        Finally
            CloseClient()
            ' Clearing NowTask in Finally covers the normal, early-return and error paths alike,
            ' so the next call needs a freshly prepared task.
            NowTask = Nothing
            Acc.DbName = sDbName

        End Try

    End Sub

#End Region


End Class
