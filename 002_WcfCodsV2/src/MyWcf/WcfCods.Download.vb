Imports System.IO
Imports System.Xml
Imports System.Data
Imports System.ServiceModel
Imports System.Data.OleDb
Imports WcfClientClass
Imports System.ServiceModel.Description
Imports System.ServiceModel.Channels
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports MicrocodeShared
Imports GetWcfDataSet
Imports KCService
Imports TableInfo
Imports System.Transactions
Imports Newtonsoft

Namespace MyWcf
Partial Public Class WcfCods
    Implements WcfClientClass.IService1
    Implements IDisposable
    ''' <summary>
    ''' Handles a Z-mode member lookup and also routes other requests. A LANEND gateway forwards the
    ''' whole request, several scan modes go to voucher or card handlers, and only the remaining
    ''' modes run the local card lookup that returns a gzip-compressed DataSet. Every reply is a
    ''' byte array holding either that compressed data or short text such as "VD", "ND" or a
    ''' checkCanUseVip message.
    ''' </summary>
    Public Function GetSeekZVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte() Implements WcfClientClass.IService1.GetSeekZVip
        Dim bRet As Byte() = Nothing
        Dim Db As Mydb
        Dim ywTable, yw_Lists, spTable, sp2Table, lwTable, xzTable As DataTable
        Dim ret As New DataSet
        WriteFile("================================================================", "APP")
        WriteFile(sNo1 + " " + sSkj, "APP")
        WriteFile("----------------------------------------------------------------", "APP")
        WriteFile("[Z模式Seek会员查询]", "APP")
        ' The send parameters are built on every call but used only on the LANEND branch, where a
        ' Nothing result ends the call with Nothing.
        Dim oSendPara As GetDataParaInfo = MakeSendParaInfo("LanEnd", "VIP," + sScanMode, "VIPSEEKCARD", sNo1, sSkj, "ONECARD", "", "", "", "", sGateWay)
        WriteFile("创建本地:OSendPara :" & sGateWay, "APP")
        If UCase(sGateWay) = "LANEND" Then
            If oSendPara Is Nothing Then Return Nothing
            WriteFile("[Lanend 进行跳跃式连接]", "APP")
            ' The dongle value returned here is forwarded in place of sSky, so the remote side
            ' receives it instead of the cashier code.
            Dim sVipDog As String = getVipDog(sNo1, sSky)

            If sVipDog = "NODOG" Then
                Return System.Text.Encoding.Default.GetBytes("VD")
            Else
                bRet = oSendPara.GetSeekZVip(sScanMode, sNo1, sSkj, sVipDog, sSeekMode, sSeekId, sGateWay)
            End If
            Return bRet

        End If
        ' These scan-mode comparisons ignore case and run before checkCanUseVip, so the card,
        ' voucher and cancel handlers return their own replies without that check.
        Dim sCheckUser As String = ""
        If UCase(sScanMode) = "KARGO" Then
            bRet = active_Kar_GO(sNo1)

            Return bRet
        End If
        If UCase(sScanMode) = UCase("vouchers_get") Then
            bRet = Ad_Get_Info(sNo1)

            Return bRet
        End If
        If UCase(sScanMode) = UCase("AD_CANC_USE_PL") Then
            bRet = Ad_Canc_Use_PL(sNo1, sSeekId)

            Return bRet
        End If
        If UCase(sScanMode) = UCase("AD_CANC_USE") Then
            bRet = Ad_Canc_Use(sNo1)

            Return bRet
        End If

        If UCase(sScanMode) = UCase("VOU_PAY") Then
            bRet = vouchers_Pay(sNo1)

            Return bRet

        End If
        If UCase(sScanMode) = UCase("VOU_PAY_PL") Then
            bRet = vouchers_Pay_PL(sNo1, sSeekId)

            Return bRet

        End If

        ' Any result other than exactly "OK" is encoded with the server's ANSI code page and
        ' returned as the reply text.
        sCheckUser = checkCanUseVip(sNo1, sSky, sSkj)

        If sCheckUser <> "OK" Then Return System.Text.Encoding.Default.GetBytes(sCheckUser) '增加安全码
        Db = New Mydb
        Dim Seektable As DataTable = Nothing
        ywTable = Nothing
        yw_Lists = Nothing
        lwTable = Nothing
        xzTable = Nothing
        spTable = Nothing
        sp2Table = Nothing
        Dim tmp As Object = Nothing
        Dim sYwid As String = ""
        Try
            Db.OpenDBConnection()

            ' SeekCardId, SeekYwGroup and SeekYwLists each return one of three things: Nothing,
            ' which ends the call with Nothing; a Byte() reply, which is passed back unchanged; or
            ' a DataTable to continue with.
            tmp = SeekCardId(sSeekMode, sSeekId, Db.Connection)
            If tmp Is Nothing Then Return Nothing
            If tmp.GetType() Is GetType(Byte()) Then Return tmp
            Seektable = tmp
            ' Only the first row of the card table supplies the business id, and a blank id
            ' answers "ND".
            sYwid = MicrocodeStrIoClass.GetS.CVT(Seektable.Rows(0)("ywid"))
            If sYwid.Trim = "" Then Return System.Text.Encoding.Default.GetBytes("ND") '没有发现业务ID
            tmp = SeekYwGroup(sYwid, Db.Connection, "Z")
            If tmp Is Nothing Then Return Nothing
            If tmp.GetType() Is GetType(Byte()) Then Return tmp
            ywTable = tmp
            tmp = SeekYwLists(sScanMode, sYwid, Db.Connection, "Z")
            If tmp Is Nothing Then Return Nothing
            If tmp.GetType() Is GetType(Byte()) Then Return tmp
            yw_Lists = tmp '多电话Seek联系方式  
            '
            '根据设置提供信息中客户电话是否可以用于保存
            '
            Dim sTelCanSave As String = getVipTelCanSave(Db.Connection)
            ' For a phone lookup, phone entries are pruned unless the switch is exactly "Y".
            ' seekLySp and the reply then use the pruned list.
            If UCase(sSeekMode) = "TEL" Then '如果是通过电话
                If sTelCanSave <> "Y" Then  '电话检索模式不允许录入电话
                    KillYw_List_By_Tel(yw_Lists)

                End If
            End If

            lwTable = SeekLwLists(sYwid, Db.Connection, "Z")
            xzTable = SeekXzLists(sYwid, Db.Connection, "Z")
            Dim tmpTable As DataSet = seekLySp(sNo1, yw_Lists, Db.Connection)
            If Not tmpTable Is Nothing Then
                ' Copies are taken because a DataTable can belong to only one DataSet, and the
                ' originals still belong to tmpTable.
                spTable = tmpTable.Tables(0).Copy()
                sp2Table = tmpTable.Tables(1).Copy()
                tmpTable.Dispose()

            End If
            ' The dataset and table names set below form the layout the caller reads. The three
            ' required tables are always present, and the four optional ones only when found.
            Dim ds As New DataSet
            ds.DataSetName = "VipReturn"
            Seektable.TableName = "Card"
            ds.Tables.Add(Seektable)

            '添加业务组信息
            ywTable.TableName = "yw_group"
            ds.Tables.Add(ywTable)
            '添加业务联系信息
            yw_Lists.TableName = "yw_Lists"
            ds.Tables.Add(yw_Lists)
            '添加奖励组信息
            If Not lwTable Is Nothing Then
                lwTable.TableName = "vip_lw_lists"
                ds.Tables.Add(lwTable)
            End If

            '协赠
            If Not xzTable Is Nothing Then
                xzTable.TableName = "vip_xz_lists"
                ds.Tables.Add(xzTable)
            End If
            If Not spTable Is Nothing Then
                spTable.TableName = "spgroupmx"
                ds.Tables.Add(spTable)
            End If
            If Not sp2Table Is Nothing Then
                sp2Table.TableName = "spgroupmx2"
                ds.Tables.Add(sp2Table)
            End If

            ' If anything above throws, bRet stays Nothing and the caller receives Nothing after
            ' the error is logged.
            bRet = GetGzipBydataSet(ds)

        Catch ex As Exception
            WriteFile("【GetZVip End】" + vbCrLf + ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")
        Finally
            ' The Finally block also runs on every early Return above, so the connection is closed
            ' and each loaded table disposed on all paths. The compressed bytes are already built
            ' by then.
            If Not Db Is Nothing Then
                Db.CloseDBConnection()
                Db.Dispose()

            End If
            If Not Seektable Is Nothing Then Seektable.Dispose()
            If Not ywTable Is Nothing Then ywTable.Dispose()
            If Not yw_Lists Is Nothing Then yw_Lists.Dispose()
            If Not lwTable Is Nothing Then lwTable.Dispose()
            If Not xzTable Is Nothing Then xzTable.Dispose()
            If Not spTable Is Nothing Then spTable.Dispose()
            If Not sp2Table Is Nothing Then sp2Table.Dispose()
        End Try
        Return bRet
    End Function
  
    ''' <summary>
    ''' Returns the size in bytes of a file under ApplicationBase\sPathBz\sBz, or 0 when the path
    ''' leaves the application base or the file does not exist. The folder is created when missing,
    ''' so a first call for a new folder still returns 0. Because the Catch is empty, a failure
    ''' reading Length also yields 0.
    ''' </summary>
    Public Function FileLength(ByVal sPathBz As String, ByVal sBz As String, ByVal sFile As String) As Long Implements WcfClientClass.IService1.FileLength
        Dim retLen As Long
        Dim temp As FileInfo
        Dim theStream As FileStream

        Dim d As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + sPathBz + "\" + sBz
        If Not IsInsideAppBase(d) OrElse Not IsInsideAppBase(d + "\" + sFile) Then
            Return 0
        End If
        If Not Directory.Exists(d) Then
            Directory.CreateDirectory(d)
        End If

        If Not File.Exists(d + "\" + sFile) Then
            Return 0
        End If
        temp = New FileInfo(d + "\" + sFile)
        theStream = temp.OpenRead()

        Try

            retLen = theStream.Length
        Catch ex As Exception

        Finally
            theStream.Close()

        End Try
        Return retLen

    End Function

    ''' <summary>
    ''' Returns chunk number lSeek, counted from 1, where each chunk holds buffer + 1 bytes because
    ''' ReDim ret(buffer) sets the upper bound, not the length. Returns Nothing for a path outside
    ''' the application base or a missing file.
    ''' </summary>
    Public Function DownloadFileBybyte(ByVal sPathBz As String, ByVal sbz As String, ByVal sFile As String, ByVal buffer As Long, ByVal lSeek As Long) As Byte() Implements WcfClientClass.IService1.DownloadFileBybyte
        Dim d As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + sPathBz + "\" + sbz

        If Not IsInsideAppBase(d) OrElse Not IsInsideAppBase(d + "\" + sFile) Then
            Return Nothing
        End If
        If Not Directory.Exists(d) Then
            Directory.CreateDirectory(d)
        End If

        If Not File.Exists(d + "\" + sFile) Then
            Return Nothing
        End If
        Dim ret As Byte() = Nothing
        Dim temp = New FileInfo(d + "\" + sFile)

        Dim theStream As FileStream = temp.OpenRead()

        Dim lLen As Long = temp.Length
        Dim lPos As Long = 0
        Try
            ' Chunk n starts at (buffer + 1) * (n - 1), so for lSeek = 1 both branches give 0.
            If (lSeek - 1) = 0 Then
                lPos = 0
            Else
                lPos = (buffer + 1) * (lSeek - 1)
            End If
            ' The last chunk is cut to the bytes left. Example: a 2500-byte file with buffer 999
            ' and lSeek 3 starts at 2000. Since 2500 - 3000 is negative, ReDim ret(2500 - (1998 +
            ' 3)) gives bounds 0..499, exactly the 500 remaining bytes.
            If (lLen - (buffer + 1) * lSeek) < 0 Then
                ReDim ret(lLen - (buffer * (lSeek - 1) + lSeek))
            Else
                ReDim ret(buffer)
            End If
            theStream.Seek(lPos, System.IO.SeekOrigin.Begin)
            theStream.Read(ret, 0, ret.Length)
        Catch ex As Exception
            ' Any seek or read failure is rethrown as an ApplicationException that wraps the
            ' original.
            Throw New ApplicationException(ex.Message, ex)

        Finally
            theStream.Close()
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Resolves both paths with Path.GetFullPath, which folds ".." segments, then requires the full
    ''' path to start with the application base, ignoring case. Any exception while resolving, such
    ''' as illegal path characters, counts as outside.
    ''' </summary>
    Private Function IsInsideAppBase(ByVal sPath As String) As Boolean
        Try
            Dim sBase As String = Path.GetFullPath(AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
            Dim sFull As String = Path.GetFullPath(sPath)
            Return sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for every input.
    ''' </summary>
    Public Function GetDataByWcf(ByVal sWcfMode As String, ByVal sMode As String, ByVal sWcfId As String, ByVal sWcfName As String, ByVal sNo1 As String, ByVal sBz As String, ByVal sLastDate As String, ByVal sLastTime As String) As System.Byte() Implements WcfClientClass.IService1.GetDataByWcf

        Return Nothing
    End Function

    ''' <summary>
    ''' Decides whether a sync must be full. "ALL" stays "ALL"; otherwise the requested mode is kept
    ''' only if the last sync is recent enough.
    ''' </summary>
    Private Function GetDataMode(ByVal sParaMode As String, ByVal sMode As String, ByVal slastDate As String, ByVal sLastTime As String, ByVal sNowTime As DateTime) As String

        If UCase(sMode) = "ALL" Then Return "ALL"
        Dim retMode As String = sMode
        Dim lastDate As DateTime = Nothing
        Dim ts As TimeSpan = Nothing
        Dim tmpFile As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Update\Setup.Ini"
        ' The window defaults to 172800 seconds (48 hours). With sParaMode "FILE" it is read from
        ' AllMode/AllTime in Update\Setup.Ini, and any value of 3600 or less falls back to the
        ' default, including non-numeric text that Val reads as 0.
        Dim allTime As Long = 172800
        If sParaMode = "FILE" Then
            allTime = Val(MicrocodeStrIoClass.GetS.RIni(tmpFile, "AllMode", "AllTime", "172800"))

        End If
        If allTime <= 3600 Then allTime = 172800
        ' Date and time are joined with a space before parsing, and an unparsable pair forces
        ' "ALL". Example: with the default window, a last sync 48 hours and one second ago gives
        ' "ALL".
        If Not DateTime.TryParse(slastDate + " " + sLastTime, lastDate) Then Return "ALL"

        ts = sNowTime - lastDate
        If ts.TotalSeconds > allTime Then
            Return "ALL"
        End If
        Return sMode
    End Function

    ''' <summary>
    ''' Builds an incremental or full data package for a store. Each key in the Update\Setup.Ini
    ''' section named sBz + "_DB" supplies one SQL query and one table name. The queries are filled
    ''' in by ReplPara, run as one batch, joined with a table of all ini settings and returned
    ''' compressed. Large results are written to files on disk instead, and the reply is the text
    ''' "USERAR".
    ''' </summary>
    Public Function GetData(ByVal sMode As String, ByVal sWcfId As String, ByVal sWcfName As String, ByVal sNo1 As String, ByVal sBz As String, ByVal sLastDate As String, ByVal sLastTime As String) As System.Byte() Implements WcfClientClass.IService1.GetData
        Dim tmpFile As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Update\Setup.Ini"
        Dim sPath As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Gx\" + sBz + "\" + sNo1
        Dim Nums As Integer = MicrocodeStrIoClass.Ini.NumKeys(tmpFile, sBz + "_DB")
        Dim sTableName As String = ""
        Dim sTable As String = ""
        Dim sContent As String = ""
        Dim sSplit As String() = Nothing
        Dim drTmp As DataRow = Nothing
        Dim oServerTable As New ClientLastAcceptInfo

        Dim mainTable As DataSet = Nothing
        Dim ret As Byte()
        Dim sSqls As String = ""
        Dim sTables As String = ""
        Dim condition As String = "where wcfid='" & sWcfId & "' and no1='" & sNo1 & "' and bz='" & sBz & "'"
        Dim rarSize As Long = 102400000 '缺省
        Dim db As New DbHelper
        Dim dbMy As Mydb = New Mydb
        Dim dNowTime As DateTime = DateTime.Now
        Dim sFileHead As String = ""
        Dim gs As DataTable = Nothing
        Dim nDelDays As Int16 = -2
        Dim nSpxxChg As Int16 = -2
        Dim mode As String
        mode = sMode
        ' The adjusted mode drives the SQL and the dataset name, while the file name below keeps
        ' the requested sMode.
        mode = GetDataMode("FILE", sMode, sLastDate, sLastTime, dNowTime)
        sFileHead = "N_" + sMode + "_" + sWcfId + "_" + sBz + "_" + sNo1
        If Not IsInsideAppBase(sPath) OrElse Not IsInsideAppBase(sPath + "\" + sFileHead + ".Xml") Then
            dbMy.Dispose()
            Return Nothing
        End If
        If Not Directory.Exists(sPath) Then
            Directory.CreateDirectory(sPath)
        End If
        Try
            dbMy.OpenDBConnection()
        Catch ex As Exception
            WriteFile("数据库打开失败!!" + ex.ToString, "APP")
            If Not dbMy Is Nothing Then
                dbMy.CloseDBConnection()
                dbMy.Dispose()
            End If
            If Not db Is Nothing Then db = Nothing
            Return Nothing
        End Try


        oServerTable.wcfid.value = sWcfId
        oServerTable.no1.value = sNo1
        oServerTable.bz.value = sBz
        oServerTable.lastdate.value = sLastDate
        oServerTable.lasttime.value = sLastTime

        oServerTable.SetOnlyId() '设置主键号
        oServerTable.SetDateTime() '设置刷新时间
        Try
            ' rarSize is the size limit in bytes for the compressed reply. Zero, negative or
            ' non-numeric settings fall back to 10240000.
            rarSize = Val(MicrocodeStrIoClass.GetS.RIni(tmpFile, "Rar", "useRarSize", "10240000")) ' '默认为10M

            If rarSize <= 0 Then rarSize = 10240000
            ' Both day offsets are added to the current date, so the default -2 reaches back two
            ' days. They are read with Val and stored as Int16.
            nDelDays = Val(MicrocodeStrIoClass.GetS.RIni(tmpFile, "DelSync", "Days", "-2")) '默认向前删除2天
            nSpxxChg = Val(MicrocodeStrIoClass.GetS.RIni(tmpFile, "DelSync", "Chgs", "-2")) '默认每次比传3天的赠送
            For i = 0 To Nums - 1
                sContent = MicrocodeStrIoClass.Ini.GetKey(tmpFile, sBz + "_DB", CShort(i))
                ' Each ini entry has the form "name=SQL;name=table", and GetPv keeps the text
                ' after the first "=" of each part. An entry with no ";" makes sSplit(1) throw,
                ' which is logged and ends the whole call with Nothing.
                sContent = MicrocodeStrIoClass.GetS.RIni(tmpFile, sBz + "_DB", sContent, "")
                If sContent.Trim <> "" Then
                    sSplit = sContent.Split(";")
                    '如果为一个表名

                    GetPv(sSplit(0), "", sTableName)
                    GetPv(sSplit(1), "", sTable)
                    ' A blank table name is replaced by a new GUID string, so every result table
                    ' still gets a distinct name.
                    If sTable.Trim = "" Then
                        Dim gds As Guid = Guid.NewGuid()
                        sTable = gds.ToString()
                    End If

                    sTableName = ReplPara(sTableName, mode, sBz, sNo1, oServerTable.lastdate.value, oServerTable.lasttime.value, dNowTime, nDelDays, nSpxxChg)


                    sSqls = sSqls + sTableName + ";"
                    sTables = sTables + sTable + ","

                End If

            Next
            ' With no usable entries, including a missing section, the call returns Nothing, and
            ' Finally still closes the connection.
            If sSqls.Length > 0 Then

                sSqls = Mid(sSqls, 1, sSqls.Length - 1)

            Else
                Return Nothing
            End If
            If sTables.Length > 0 Then

                sTables = Mid(sTables, 1, sTables.Length - 1)
            End If

            ' The statements are sent as one ";"-separated batch, and the table names are passed
            ' in the same order as the statements.
            mainTable = db.GetDataSet(sSqls, sTables.Split(","), dbMy.Connection)

            ' The settings table is optional, so when GetParaTable fails the package is sent
            ' without it.
            gs = GetParaTable(tmpFile)

            If Not gs Is Nothing Then
                mainTable.Tables.Add(gs)
            End If

            ' The dataset name records the moment of the sync as "yyyy+MM+dd_HH+mm+ss_" followed
            ' by the mode used.
            mainTable.DataSetName = Format(dNowTime, "yyyy+MM+dd_HH+mm+ss_" + mode)
            ret = GetZipSDataSet(mainTable, sSqls, sTables.Split(","))

            ' Over the limit, the uncompressed DataSet is written as XML with its schema under
            ' Gx\sBz\sNo1, after deleting any existing .Xml and .Rar files of the same name.
            ' ZipFile is then called with the .Rar target and the file head followed by "*.Xml".
            If ret.Count > rarSize Then '大于默认值，分包一次下载

                If File.Exists(sPath + "\" + sFileHead + ".Xml") Then Kill(sPath + "\" + sFileHead + ".Xml")
                mainTable.WriteXml(sPath + "\" + sFileHead + ".Xml", XmlWriteMode.WriteSchema)
                If File.Exists(sPath + "\" + sFileHead + ".Rar") Then Kill(sPath + "\" + sFileHead + ".Rar")
                ZipFile(sPath + "\" + sFileHead + ".Rar", sPath + "\" + sFileHead + "*.Xml")
                ret = Text.Encoding.Default.GetBytes("USERAR")

                Return ret
            End If

            Return ret
        Catch ex As Exception
            WriteFile("[GetDataByDataBase]:" + vbCrLf + ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then WriteFile("[GetDataByDataBase.Inner]:" + vbCrLf + ex.InnerException.Message, "APP")
            Return Nothing
        Finally
            If Not oServerTable Is Nothing Then oServerTable = Nothing
            If Not dbMy Is Nothing Then
                dbMy.CloseDBConnection()
                dbMy.Dispose()
            End If
            If Not db Is Nothing Then db = Nothing


        End Try
    End Function
    ''' <summary>
    ''' Flattens the ini file into rows of section, key and value, in section and key order. An
    ''' empty file gives an empty table, and any read error is logged and gives Nothing.
    ''' </summary>
    Private Function GetParaTable(ByVal sFile As String) As DataTable
        Dim dt As New DataTable
        Dim dc As DataColumn = Nothing
        Dim dr As DataRow = Nothing

        dc = New DataColumn("id", GetType(System.String))
        dt.Columns.Add(dc)
        dc = New DataColumn("key", GetType(System.String))
        dt.Columns.Add(dc)
        dc = New DataColumn("value", GetType(System.String))
        dt.Columns.Add(dc)
        dt.TableName = "ParaTable"

        Dim nSections As Integer = -1
        Dim nKeys As Integer = -1
        Dim sSection As String = ""
        Dim sKey As String = ""
        Dim sValue As String = ""


        Try
            Dim i, j As Integer

            nSections = MicrocodeStrIoClass.Ini.TotalSections(sFile)

            For i = 0 To nSections - 1
                sSection = MicrocodeStrIoClass.Ini.GetSection(sFile, CShort(i))
                nKeys = MicrocodeStrIoClass.Ini.NumKeys(sFile, sSection)
                For j = 0 To nKeys - 1
                    sKey = MicrocodeStrIoClass.Ini.GetKey(sFile, sSection, CShort(j))
                    sValue = MicrocodeStrIoClass.GetS.RIni(sFile, sSection, sKey, "")
                    dr = dt.NewRow()
                    dr.Item("id") = sSection
                    dr.Item("key") = sKey
                    dr.Item("value") = sValue
                    dt.Rows.Add(dr)
                Next
            Next

            Return dt
        Catch ex As Exception
            WriteFile("[GetParaTable]: From GetParaTable" + vbCrLf + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then WriteFile("[GetParaTable.Inner]:" + vbCrLf + ex.InnerException.Message, "APP")
            Return Nothing
        Finally

        End Try
    End Function

    Private Function ReplPara(ByVal sString As String, ByVal sMode As String, ByVal sBz As String, ByVal sNo1 As String, ByVal sLastDate As String, ByVal sLastTime As String, ByVal dSelectDate As DateTime, ByVal nDelDays As Int16, ByVal nSpxxChgDays As Int16) As String
        Dim sWhere As String = sString
        Dim runWhere As String = ""
        Dim tmpLastDate As String = sLastDate
        Dim delWhere As String = ""
        Dim startDate As String = ""
        Dim tmpChgWhere As String = ""
        Dim sChgStartdate As String = ""
        sWhere = ReplaceExp(sWhere, "@No1", sNo1.Replace("'", "''"))
        sWhere = ReplaceExp(sWhere, "@Bz", sBz.Replace("'", "''"))
        If UCase(sMode) = "ALL" Or sMode.Trim = "" Then
            tmpLastDate = ""
        End If
        If tmpLastDate.Trim = "" Then
            sWhere = ReplaceExp(sWhere, "<@Part>", "1=1")
            ' Example: with nDelDays -2, the delete window covers Ny from two days before today up
            ' to today, both ends inclusive.
            startDate = Format(dSelectDate.AddDays(nDelDays), "yyyy-MM-dd")
            delWhere = "Ny>='" + startDate + "' And Ny<='" + Format(dSelectDate, "yyyy-MM-dd") + "'"

            sChgStartdate = Format(dSelectDate.AddDays(nSpxxChgDays), "yyyy-MM-dd")
            tmpChgWhere = "Ny>='" + sChgStartdate + "' And Ny<='" + Format(dSelectDate, "yyyy-MM-dd") + "'" '最后两天的信息
            sWhere = ReplaceExp(sWhere, "<@DelPart>", delWhere)
            sWhere = ReplaceExp(sWhere, "<@Chgpart>", tmpChgWhere)
            Return sWhere
        End If
        ' These bounds compare strings. ChgDate+ChgTime and Ny+cTime only order correctly when
        ' stored as "yyyy-MM-dd" and "HH:mm:ss" joined without a space, matching the now value
        ' formatted here.
        runWhere = " ChgDate+ChgTime>='" + sLastDate + sLastTime + "' And ChgDate+ChgTime<='" + Format(dSelectDate, "yyyy-MM-ddHH:mm:ss") + "'"
        delWhere = "Ny>='" + sLastDate + "' And Ny<='" + Format(dSelectDate, "yyyy-MM-dd") + "' And Ny+cTime>='" + sLastDate + sLastTime + "' And Ny+cTime<='" + Format(dSelectDate, "yyyy-MM-ddHH:mm:ss") + "'"
        tmpChgWhere = "Ny>='" + sLastDate + "' And Ny<='" + Format(dSelectDate, "yyyy-MM-dd") + "' And Ny+cTime>='" + sLastDate + sLastTime + "' And Ny+cTime<='" + Format(dSelectDate, "yyyy-MM-ddHH:mm:ss") + "'"
        sWhere = ReplaceExp(sWhere, "<@Part>", runWhere)
        sWhere = ReplaceExp(sWhere, "<@DelPart>", delWhere)
        ' Matching ignores case, so this fills templates written as <@Chgpart> as well as
        ' <@ChgPart>.
        sWhere = ReplaceExp(sWhere, "<@ChgPart>", tmpChgWhere)
        Return sWhere
    End Function
    ''' <summary>
    ''' The pattern is treated as a regular expression and matched case-insensitively. The empty
    ''' Regex instance only serves to reach the Replace overload that takes a pattern.
    ''' </summary>
    Private Function ReplaceExp(ByVal srcstr As String, ByVal patrn As String, ByVal replStr As String) As String
        Dim regEx As New Regex("", RegexOptions.IgnoreCase)
        ReplaceExp = regEx.Replace(srcstr, patrn, replStr, RegexOptions.IgnoreCase)
    End Function
    ''' <summary>
    ''' Splits at the first separator: sP receives the trimmed text before it and sV the trimmed
    ''' text after it. Example: in "sql=select a=1" the separator is at index 3, so sP is "sql" and
    ''' sV is "select a=1". Without a separator both become empty.
    ''' </summary>
    Private Sub GetPv(ByVal sString As String, ByRef sP As String, ByRef sV As String, Optional ByVal sSplit As String = "=")
        Dim c As Int16 = 0
        Try
            c = sString.IndexOf(sSplit)

            If c <= -1 Then
                sV = ""
                sP = ""
                Exit Sub
            End If
            sP = Mid(sString, 1, c).Trim
            ' Mid counts from 1, so c + 2 is the first character after a one-character separator.
            sV = Mid(sString, c + 2, sString.Length - c).Trim
            If sV Is Nothing Then sV = ""


        Catch ex As Exception
            WriteFile("GetPv:" + ex.Message, "APP")
            If Not ex.InnerException Is Nothing Then WriteFile("GetPv:" + ex.InnerException.Message, "APP")
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing for every input.
    ''' </summary>
    Public Function GetDataByDset(ByVal sMode As String, ByVal sWcfId As String, ByVal sWcfName As String, ByVal sNo1 As String, ByVal sBz As String, ByVal sLastDate As String, ByVal sLastTime As String) As System.Byte() Implements WcfClientClass.IService1.GetDataByDset


        Return Nothing
    End Function

End Class
End Namespace
