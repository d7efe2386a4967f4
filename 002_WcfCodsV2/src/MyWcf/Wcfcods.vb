Imports System
Imports System.IO
Imports MicrocodeShared
Imports System.Text
Imports ZipDbClass
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data
Imports AccessShared
Imports System.Xml.Linq
Imports System.Xml
Imports System.ServiceModel
Imports System.Runtime.InteropServices
Imports WcfClientClass
Imports KCService
Imports TableInfo
Imports GetWcfDataSet


Namespace MyWcf

    <Guid("D48C8D48-23E0-4CFC-B740-812CC74A986F"), ServiceBehavior(ConcurrencyMode:=ConcurrencyMode.Multiple, InstanceContextMode:=InstanceContextMode.PerCall), ServiceThrottling(1000, 1000, 1000)> Partial Public Class WcfCods
        Implements WcfClientClass.IService1, IDisposable
        Shared LongWcf As GetWcfDataSet.AccWcfData
        Shared Clients As New WcfClientClass.ClientInfo
        Private _Mode As String = ""

        ''' <summary>
        ''' Handles a client's data request and answers either with data or with a short status
        ''' code. It returns "T" when setup fails or a server switch blocks updates, "U" while the
        ''' structure is being upgraded, "A" when CheckAccCanUse fails, and Nothing after an
        ''' exception. Otherwise it returns the client data bytes, or "R_" plus a GUID when
        ''' MakeRarDset writes the payload to a file. A LANEND gateway (any letter case) forwards
        ''' the whole request before any of those checks run.
        ''' </summary>
        Public Function GetDataAccessVer(sGetMode As String, sWcfInfo As String, sBz As String, sSc As String,
                                         sSkj As String, sMode As String, sLastNy As String, sLastTime As String, sParaVer As String,
                                         sStructureVer As String, sGateway As String) As Byte() Implements WcfClientClass.IService1.GetDataAccessVer
            ' Runs on every request, before logging or parameter parsing, so the executable is
            ' removed even when the request later fails.
            Kill_Dog_Reg()
            Dim bReturnDataSet() As Byte = Nothing
            Dim dSet As New DataSet
            WriteFile("================================================================", "APP")
            WriteFile(sGetMode & " " & sWcfInfo, "APP")
            WriteFile(sBz & " " & sSc & " " & sSkj, "APP")
            WriteFile(sMode & " " & sLastNy & " " & sLastTime, "APP")
            WriteFile("---------------------------------------------------------------", "APP")
            WriteFile("[服务端开始,为了扩展需要,为这些参数产生类信息]", "APP")
            ' The WCF mode is fixed to "LanEnd" here, whatever sGetMode holds; sGetMode is only
            ' logged.
            Dim oSendPara As GetDataParaInfo = MakeSendParaInfo("LanEnd", sWcfInfo, sBz, sSc, sSkj, sMode, sLastNy, sLastTime, sParaVer, sStructureVer, sGateway)
            If oSendPara Is Nothing Then
                WriteFile("初始化参数失败!", "APP")
                Return Encoding.Default.GetBytes("T")
            End If
            ' UCase makes this gateway test case-insensitive, unlike RunOneOne and the other
            ' LongWcf-backed methods, which compare "LANEND" exactly.
            If UCase(sGateway) = "LANEND" Then
                WriteFile("[Lanend 进行跳跃式连接]", "APP")
                bReturnDataSet = oSendPara.LanEndGetDataFromDream2("LanEnd", sWcfInfo, sBz, sSc, sSkj, sMode, sLastNy, sLastTime, sParaVer, sStructureVer, sGateway)
                Return bReturnDataSet
            End If
            Dim sCanGxIniFile As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "setup\canGx.Ini"
            ' The ini-file switch is checked first and the gmpara table second; either one
            ' answering False blocks the update with "T".
            If checkCanGxOrXs("GX", sSc, sCanGxIniFile) = False Then '服务器阻止更新
                WriteFile("服务器阻止【" & sSc & "】更新!", "APP")
                Return Encoding.Default.GetBytes("T")
            End If

            If checkCanGxOrXsFromDb("GX", sSc) = False Then '服务器阻止更新
                WriteFile("服务器数据库阻止【" & sSc & "】更新!", "APP")
                Return Encoding.Default.GetBytes("T")
            End If


            ' The upgrade flag is checked before account usability, so a client gets "U" during an
            ' upgrade even if its account would also fail.
            If oSendPara.StruIsUpdating = True Then
                WriteFile("服务器处于升级中...", "APP")
                Return Encoding.Default.GetBytes("U")
            End If
            If oSendPara.CheckAccCanUse = False Then
                Return Encoding.Default.GetBytes("A")
            End If
            ' ChangeMode runs before Mode is read below, so the ALL test sees the adjusted value,
            ' not necessarily the raw sMode.
            oSendPara.ChangeMode()
            ' By default both kinds of definition listed in this string are requested;
            ' getStruUpdateMode may replace it only in the partial-update branch.
            Dim sI As String = "结构,索引"
            ' ALL always marks the structure as new and asks for data too. Any other mode marks
            ' the structure new only when checkCanUpdateStru allows it, and then turns data
            ' fetching off.
            If UCase(oSendPara.Mode) = "ALL" Then
                oSendPara.SetStruIsNew()
                oSendPara.SetGetDataIsTRUE()
            Else
                If oSendPara.checkCanUpdateStru() = True Then
                    oSendPara.SetStruIsNew()
                    oSendPara.SetGetDataIsFalse()
                    sI = oSendPara.getStruUpdateMode()
                End If
            End If

            ' Tables are appended to dSet in a fixed order: structure/index first, then the
            ' parameter, POD and POD-config tables, then whatever GetClientData adds.
            GetNewStru_And_Index(dSet, oSendPara, sI)
            oSendPara.MakeStru_ParaTable(dSet, sSc)
            oSendPara.Make_Server_POD_Table(dSet, sSc)
            oSendPara.Make_Server_POD_Config_Table(dSet, sSc)

            Try
                oSendPara.GetClientData(dSet, bReturnDataSet)
                ' Packing is attempted only when dSet holds at least one table; otherwise
                ' bReturnDataSet goes back as GetClientData left it.
                If dSet.Tables.Count > 0 Then
                    bReturnDataSet = MakeRarDset(oSendPara, bReturnDataSet, dSet)

                Else

                End If
                oSendPara = Nothing
                Return bReturnDataSet
            Catch ex As Exception
                WriteFile("ERROR!!!=========================", "APP")
                WriteFile(ex.Message, "APP")
                If ex.InnerException IsNot Nothing Then
                    WriteFile(ex.InnerException.Message, "APP")
                End If
                ' Any exception from data gathering or packing is logged, together with its inner
                ' message, and the client receives Nothing rather than a status code.
                Return Nothing
            End Try


        End Function
        ''' <summary>
        ''' Reads the update or upload switch from the gmpara table; "GX" and any unknown mode read
        ''' id MdAccept, and "XS" reads MdSendXs. Only an exact "N" or "0" blocks. An empty result,
        ''' "Y", "1", any other text such as a lowercase "n", or a database exception all allow the
        ''' operation. sSc plays no part in the decision.
        ''' </summary>
        Private Function checkCanGxOrXsFromDb(sMode As String, sSc As String) As Boolean
            Dim db As New DbHelper
            Dim sId As String = ""

            Try
                Select Case UCase(sMode)
                    Case "GX"
                        sId = "MdAccept"
                    Case "XS"
                        sId = "MdSendXs"
                    Case Else
                        sId = "MdAccept"
                End Select
                ' The only value spliced into this SQL is sId, which can only be one of the two
                ' constants chosen above.
                Dim sMd As String = db.RunOneOne("select Top 1 para1 from gmpara where  id='" & sId & "'", "V")
                If sMd = "" Then '连不到数
                    Return True
                End If
                If sMd = "Y" Or sMd = "1" Then
                    Return True
                End If
                If sMd = "N" Or sMd = "0" Then

                    Return False

                End If

                Return True


            Catch ex As Exception
                WriteFile("checkCanGxOrXsFromDb:" & ex.Message, "APP")
                If ex.InnerException IsNot Nothing Then
                    WriteFile("checkCanGxOrXsFromDb:" & ex.InnerException.Message, "APP")
                End If

                Return True
            End Try


        End Function
        ''' <summary>
        ''' Decides from the [GX] or [XS] section of canGx.Ini whether a shop may proceed. A missing
        ''' file or an empty MD key allows everyone. MD=ALL (any case) blocks everyone; otherwise
        ''' the shop is blocked only when CheckInList finds sSc in the MD value.
        ''' </summary>
        Private Function checkCanGxOrXs(sMode As String, sSc As String, sFile As String) As Boolean
            If Not My.Computer.FileSystem.FileExists(sFile) Then
                Return True
            End If

            Dim sMd As String = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, sMode, "MD", "")
            If sMd = "" Then
                Return True
            End If
            If UCase(sMd) = "ALL" Then
                Return False
            End If
            If CheckInList(sMd, sSc) = True Then
                Return False
            Else
                Return True
            End If
        End Function
        '------------------
        Private Function MakeRarDset(oSendPara As GetDataParaInfo, dReturnDataSet() As Byte, dSetO As DataSet) As Byte()
            ' With no payload there is nothing to measure, so Nothing is passed straight back to
            ' the caller.
            If dReturnDataSet Is Nothing Then
                Return Nothing

            End If
            ' This default is overwritten by the ini read below. That read supplies "102400" when
            ' the key is missing, and Val turns a non-numeric value into 0, which sends every
            ' non-empty payload to a file.
            Dim iMaxBytes As Long = 1024 * 100

            ' Sc and Skj are joined without a separator, so Bz "A", Sc "01" and Skj "2" give the
            ' folder Gx\A\012.
            Dim sGxDir As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Gx\" & oSendPara.Bz & "\" & oSendPara.Sc & oSendPara.Skj
            Dim myguid As Guid = System.Guid.NewGuid()
            Dim sid As String = myguid.ToString
            iMaxBytes = Val(MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(oSendPara.SetupFile, "Rar", "useRarSize", "102400"))
            ' If IsInFolder rejects the path, the in-memory bytes are returned unpacked rather
            ' than failing the request.
            If Not IsInFolder(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Gx", oSendPara.Bz & "\" & oSendPara.Sc & oSendPara.Skj) Then
                WriteFile("MakeRarDset 目录无效:" & sGxDir, "APP")
                Return dReturnDataSet
            End If
            If My.Computer.FileSystem.DirectoryExists(sGxDir) = False Then
                My.Computer.FileSystem.CreateDirectory(sGxDir)
            End If
            ' Only payloads larger than the threshold go to disk. For example, 150000 bytes
            ' against 102400 is written as XML and zipped, and the client gets back "R_" plus the
            ' GUID, which names the .Rar file to fetch from this folder.
            If dReturnDataSet.Count() > iMaxBytes Then
                ' Clearing the folder first leaves only the files from this request in it; earlier
                ' packed files for the same Bz/Sc/Skj are deleted.
                DelTempFile(sGxDir)
                ' WriteSchema keeps the table definitions alongside the rows, so the dataset can
                ' be rebuilt with column types on the other side.
                dSetO.WriteXml(sGxDir & "\" & sid & ".Xml", XmlWriteMode.WriteSchema)
                ' The wildcard pattern matches the XML file just written, because the GUID prefix
                ' is unique to this call.
                ZipFile(sGxDir & "\" & sid & ".Rar", sGxDir & "\" & sid & "*.Xml")
                Dim bReturnDataSet(100) As Char
                bReturnDataSet = "R_" & sid
                ' The reply is the text "R_" followed by the 36-character GUID, encoded with the
                ' server's default code page.
                Return Encoding.Default.GetBytes(bReturnDataSet)

            Else
                Return dReturnDataSet
            End If

        End Function
        ''' <summary>
        ''' Deletes only files directly in sDir; subfolders and their contents are left untouched.
        ''' </summary>
        Private Sub DelTempFile(sDir As String)
            For Each sTmpF As String In My.Computer.FileSystem.GetFiles(sDir, FileIO.SearchOption.SearchTopLevelOnly)
                My.Computer.FileSystem.DeleteFile(sTmpF)

            Next
        End Sub
        ''' <summary>
        ''' Does nothing unless the parameter object flags a new structure version. It copies at
        ''' most the first two returned tables, and each only when it has rows. Copy is needed
        ''' because a DataTable can belong to only one DataSet at a time. The source set is disposed
        ''' in Finally whether or not copying succeeds.
        ''' </summary>
        Private Sub GetNewStru_And_Index(dSet As DataSet, oSendPara As GetDataParaInfo, sStru_Or_Index As String)
            If oSendPara.StruIsNewVer = True Then
                Dim dSetst As DataSet = oSendPara.GetStruAndIndex(sStru_Or_Index) '得到新的数据结构或索引定义
                If dSetst Is Nothing = False Then
                    Try
                        WriteFile("GetNewStru_And_Index 得到数据结构或索引->【" & sStru_Or_Index & "】", "APP")
                        If dSetst.Tables.Count > 0 Then
                            If dSetst.Tables(0).Rows.Count > 0 Then dSet.Tables.Add(dSetst.Tables(0).Copy)

                            If dSetst.Tables.Count > 1 Then
                                If dSetst.Tables(1).Rows.Count > 0 Then dSet.Tables.Add(dSetst.Tables(1).Copy)

                            End If
                        End If
                    Catch ex As Exception
                        WriteFile("[得到新版本的数据结构或索引(Clone)]->【" & sStru_Or_Index & "】" & ControlChars.NewLine & ex.Message, "APP")
                        If ex.InnerException Is Nothing = False Then
                            WriteFile("[得到新版本的数据结构或索引(Clone).Inner]:->【" & sStru_Or_Index & "】" & ControlChars.NewLine & ex.InnerException.Message, "APP")

                        End If
                    Finally
                        dSetst.Dispose()
                    End Try

                End If


            End If

        End Sub
        ''' <summary>
        ''' Builds the parameter object shared by every service entry point; InitData runs last so
        ''' that it sees all assigned fields. sParaVer is split on "|": for example, "3|ab12|7"
        ''' gives ParaVer "3", Local_POD_md5 "ab12" and local_POD_Config_Ver "7". An empty sParaVer
        ''' still yields ParaVer "". Any exception is logged and Nothing is returned, which callers
        ''' turn into "T".
        ''' </summary>
        Private Function MakeSendParaInfo(sWcfMode As String, sWcfInfo As String, sBz As String, sSc As String,
                                          sSkj As String, sMode As String, sLastNy As String, sLastTime As String, sParaVer As String,
                                         sStructureVer As String, sGateWay As String) As GetDataParaInfo
            Try
                Dim oSendPara As New GetDataParaInfo
                oSendPara.MakeWcfInfo(sWcfInfo)
                oSendPara.WcfMode = sWcfMode
                oSendPara.Sc = sSc
                oSendPara.Bz = sBz
                oSendPara.Skj = sSkj

                oSendPara.Mode = sMode

                oSendPara.LastNy = sLastNy
                oSendPara.LastTime = sLastTime
                oSendPara.ParaVer = sParaVer.Split("|")(0)
                If sParaVer.Split("|").Length > 1 Then oSendPara.Local_POD_md5 = sParaVer.Split("|")(1)
                If sParaVer.Split("|").Length > 2 Then oSendPara.local_POD_Config_Ver = sParaVer.Split("|")(2)
                oSendPara.GateWay = sGateWay
                oSendPara.StructureVer = sStructureVer
                oSendPara.InitData()
                Return oSendPara
            Catch ex As Exception
                WriteFile("[MakeSendParaInfo]" & ex.Message, "APP")

            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Deletes DogReg.exe from the application folder if present; any file error is swallowed
        ''' so the service call continues.
        ''' </summary>
        Public Sub Kill_Dog_Reg()
            Dim sFIle As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "DogReg.exe"
            Try

                If My.Computer.FileSystem.FileExists(sFIle) = True Then
                    My.Computer.FileSystem.DeleteFile(sFIle)

                End If
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Accepts a zipped sales upload. Nothing in gives Nothing out, and a failed parameter
        ''' setup gives "T". The LANEND branch (any case) forwards the upload after ensuring a dog
        ''' id is present. The other branch validates the dog id, then applies the XS switches from
        ''' the ini file and the database before storing the data locally.
        ''' </summary>
        Public Function AcceptXs(dZipSet() As Byte, sWcfInfo As String, sBz As String, sSc As String, sSkj As String, sGateway As String) As Byte() Implements WcfClientClass.IService1.AcceptXs
            Kill_Dog_Reg()
            If dZipSet Is Nothing Then
                WriteFile("[AcceptXs 传上来的销售数据集合是Nothing]", "APP")
                Return Nothing

            End If
            Dim sFrom As String = ""
            Dim bReturnDataSet() As Byte = Nothing
            Dim oSendPara As GetDataParaInfo = MakeSendParaInfo("LanEnd", sWcfInfo, sBz, sSc, sSkj, "", "", "", "", "", sGateway)
            If oSendPara Is Nothing Then
                WriteFile("初始化参数失败!", "APP")
                Return Encoding.Default.GetBytes("T")
            End If
            If UCase(sGateway) = "LANEND" Then

                ' The third comma-separated field of sWcfInfo carries the dog id, so fewer than
                ' three fields gives "D".
                If sWcfInfo.Split(",").Length <= 2 Then
                    WriteFile(sBz & " " & sSc & ":无安全上传认证..." & Date.Now.ToString, "APP")
                    Return Encoding.Default.GetBytes("D")

                End If
                sFrom = sWcfInfo.Split(",")(2)
                ' When the third field is blank, the server's own dog id is used instead (an empty
                ' string if reading it throws). sWcfInfo is then rebuilt with exactly three
                ' fields, so "a,b,,x" becomes "a,b,<dog id>" and anything after the third field is
                ' dropped.
                If sFrom.Trim = "" Then
                    Try
                        sFrom = GetWcfDataSet.Dog.getDogId()

                    Catch ex As Exception
                        WriteFile("【DOG】!!" & ex.Message, "APP")
                        sFrom = ""
                    End Try
                    Dim sWcfParts() As String = sWcfInfo.Split(",")
                    sWcfInfo = sWcfParts(0) & ","
                    sWcfInfo = sWcfInfo & sWcfParts(1) & ","
                    sWcfInfo = sWcfInfo & sFrom
                End If
                bReturnDataSet = oSendPara.AcceptXsFromDream2(dZipSet, sWcfInfo, sBz, sSc, sSkj, sGateway)
                Return bReturnDataSet


            Else
                ' With two or fewer fields, the dog check is skipped entirely and only the XS
                ' switches below apply.
                If sWcfInfo.Split(",").Length <= 2 Then '注册的号也在里面
                Else
                    sFrom = sWcfInfo.Split(",")(2)
                    If sFrom.Trim = "" Then
                        ' A present but blank third field is answered with "Z" rather than checked
                        ' against Dog.Ini.
                        Return Encoding.Default.GetBytes("Z")
                    End If
                    Dim sDogFile As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "setup\Dog.Ini"
                    Dim sDog As String = checkDogId(sFrom, sDogFile, sSc, sSkj)
                    ' Any result other than "OK" (that is, "D" or "X") is returned to the client
                    ' as the reply code.
                    If sDog <> "OK" Then '狗没注册
                        WriteFile(sBz & " " & sSc & ":Dog没注册..." & "[" & sFrom & " " & sSc & " " & sSkj & "]" & Date.Now.ToString, "APP")
                        Return Encoding.Default.GetBytes(sDog)
                    End If
                End If

                Dim sCanGxIniFile As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "setup\canGx.Ini"
                If checkCanGxOrXs("XS", sSc, sCanGxIniFile) = False Then '服务器阻止更新
                    WriteFile(sBz & " " & sSc & " " & sSkj & ":服务器阻止上传销售!" & Date.Now.ToString, "APP")
                    Return Encoding.Default.GetBytes("T")
                End If
                If checkCanGxOrXsFromDb("XS", sSc) = False Then '服务器阻止更新
                    WriteFile("服务器数据库阻止更新!", "APP")
                    Return Encoding.Default.GetBytes("T")
                End If
                bReturnDataSet = oSendPara.AcceptXs(dZipSet, sSc, sSkj)
                Return bReturnDataSet
            End If

        End Function


        ''' <summary>
        ''' Trims the value, then strips NUL, line-feed, carriage-return and tab characters anywhere
        ''' inside it. For example, " a&lt;tab&gt;b&lt;CR&gt;&lt;LF&gt;" trims to "a&lt;tab&gt;b"
        ''' and ends as "ab".
        ''' </summary>
        Private Function repIni(sValue As String) As String
            Dim sTmp As String = sValue.Trim
            If sValue.Contains(Chr(0)) = True Then
                sTmp = Replace(sTmp, Chr(0), "")
            End If
            If sValue.Contains(vbLf) = True Then
                sTmp = Replace(sTmp, vbLf, "")
            End If
            If sValue.Contains(Chr(13)) = True Then
                sTmp = Replace(sTmp, Chr(13), "")
            End If
            If sValue.Contains(Chr(9)) = True Then
                sTmp = Replace(sTmp, Chr(9), "")
            End If

            Return sTmp

        End Function
        ''' <summary>
        ''' Produces a numeric string by starting from a seed chosen by sForMe, adding each
        ''' character's code multiplied by a step, and shifting the total right by 10 bits. For
        ''' example, "A" with "2016" gives 7676789 + 65 × 98756 = 14095929, and 14095929 &gt;&gt; 10
        ''' = "13765". An unlisted sForMe leaves both seed and step at 0, so every input hashes to
        ''' "0". Blank input returns "".
        ''' </summary>
        Public Function getMeHash(sString As String, sForMe As String) As String
            If sString.Trim = "" Then Return ""
            Dim sChar() As Char = sString.ToCharArray
            Dim sHash As String = ""
            Dim sk1, sk2 As ULong
            sk1 = 0
            sk2 = 0
            Select Case UCase(sForMe)
                Case ""
                    sk2 = 7373789
                    sk1 = 73737
                Case "2014"
                    sk2 = 7373789
                    sk1 = 73737
                Case "2015"
                    sk2 = 7373789
                    sk1 = 73737
                Case "2016"
                    sk2 = 7676789
                    sk1 = 98756

            End Select
            For Each sC As Char In sChar
                sk2 = sk2 + AscW(sC) * sk1

            Next
            Dim sHD As ULong

            sHD = sk2 >> 10
            sHash = sHD.ToString
            Return sHash
        End Function
        Private Function getDogDateOk(sForMe As String) As Boolean
            Dim sNowNy As String = Format(DateTime.Now, "yyyy-MM-dd")
            Return True
        End Function
        ''' <summary>
        ''' Looks up the dog id in the DogID section of Dog.Ini under the key
        ''' "Dog_&lt;id&gt;_&lt;hash&gt;". The result is "OK" when an entry exists and contains no
        ''' stop word, "D" when there is no entry, and "X" when the entry contains a stop word or
        ''' when any step throws.
        ''' </summary>
        Private Function checkDogId(sDogId As String, sFile As String, sSc As String, sSkj As String) As String
            Dim s As String = ""
            Dim sDog As String = ""
            Dim sHash As String = ""
            Dim sMd As String = ""
            sDog = sDogId
            Try
                WriteFile("Dog_" & sDog, "APP")
                ' The hash is taken over this CdkeyV2 transform of the id, not over the raw id, so
                ' the ini keys must be generated with the same key and the same seeds.
                s = MicrocodeShared.MicrocodeStrIoClass.En.CdkeyV2(sDog, "<CDKEY_KEY>")
                sHash = getMeHash(s, "")
                sMd = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "DogID", "Dog_" & sDog & "_" & sHash, "")

                sMd = ""
                If sMd.Trim <> "" Then
                    If getDogDateOk("") = False Then Return "D"
                    Return "OK"
                End If
                ' Only the value read with the "2016" seeds reaches the checks below.
                sHash = getMeHash(s, "2016")
                sMd = MicrocodeShared.MicrocodeStrIoClass.GetS.RIni(sFile, "DogID", "Dog_" & sDog & "_" & sHash, "")


                If sMd.Trim = "" Then Return "D"
                ' Matching is case-sensitive, which is why both lowercase and capitalised English
                ' words are listed; other casings such as "KILL" or "STOP" still give "OK".
                If sMd.Contains("禁止") = True Then
                    Return "X"
                End If
                If sMd.Contains("不使用") = True Then
                    Return "X"
                End If
                If sMd.Contains("停") = True Then
                    Return "X"
                End If
                If sMd.Contains("放弃") = True Then
                    Return "X"
                End If
                If sMd.Contains("kill") = True Then
                    Return "X"
                End If
                If sMd.Contains("stop") = True Then
                    Return "X"
                End If
                If sMd.Contains("over") = True Then
                    Return "X"
                End If
                If sMd.Contains("Kill") = True Then
                    Return "X"
                End If
                If sMd.Contains("Stop") = True Then
                    Return "X"
                End If
                If sMd.Contains("Over") = True Then
                    Return "X"
                End If
                Return "OK"
            Catch ex As Exception
                WriteFile(ex.Message, "APP")
                Return "X"
            End Try

        End Function

        ''' <summary>
        ''' Replaces the shared long-lived connection, closing and disposing any previous one first,
        ''' so one call here affects every later request on this server. Only an exact "LANEND"
        ''' returns the connection's own result; every other gateway value gets "Y".
        ''' </summary>
        Public Function CreateLongWcfConnection(sGateWay As String) As String Implements WcfClientClass.IService1.CreateLongWcfConnection
            Dim sFIle As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\Setup.Ini"
            If LongWcf Is Nothing = False Then
                LongWcf.CloseClient()
                LongWcf.Dispose()
                LongWcf = Nothing
            End If
            LongWcf = New GetWcfDataSet.AccWcfData(sFIle, 2)
            If sGateWay = "LANEND" Then
                Return LongWcf.CreateLongWcfConnection

            End If
            Return "Y"
        End Function
        ''' <summary>
        ''' Safe to call when no connection exists. The remote kill is sent only for an exact
        ''' "LANEND", but the shared object is disposed and cleared for any gateway value.
        ''' </summary>
        Public Sub KillLongWcfConnection(sGateWay As String) Implements WcfClientClass.IService1.KillLongWcfConnection
            If LongWcf Is Nothing Then Exit Sub

            If sGateWay = "LANEND" Then LongWcf.KillLongWcfConnection()
            LongWcf.Dispose()
            LongWcf = Nothing

        End Sub
        ''' <summary>
        ''' A fresh parameter object built with fixed "ZipDataTable,Command" info serves the LANEND
        ''' case (any letter case); other gateways run the query through the local GetZipDataTable.
        ''' </summary>
        Public Function GetDataTableByBytes(sGateWay As String, sSql As String) As Byte() Implements WcfClientClass.IService1.GetDataTableByBytes
            Dim sReturnBytes() As Byte = Nothing

            Dim oSendPara As GetDataParaInfo = MakeSendParaInfo("LanEnd", "ZipDataTable,Command", "", "", "", "", "", "", "", "", "")

            If UCase(sGateWay) = "LANEND" Then
                WriteFile("[Lanend 进行跳跃式连接]", "APP")
                Return oSendPara.getZipDataTable("LanEnd", sSql)

            End If
            Return GetZipDataTable(sSql)

        End Function
        ''' <summary>
        ''' Same routing as GetDataTableByBytes, but it returns a zipped dataset whose tables are
        ''' named from sTablenames.
        ''' </summary>
        Public Function GetDataSetByBytes(sGateWay As String, sSql As String, sTablenames() As String) As Byte() Implements WcfClientClass.IService1.GetDataSetByBytes

            Dim sReturnBytes() As Byte = Nothing
            Dim oSendPara As GetDataParaInfo = MakeSendParaInfo("LanEnd", "ZipDataSet,Command", "", "", "", "", "", "", "", "", "")
            If UCase(sGateWay) = "LANEND" Then
                WriteFile("[Lanend 进行跳跃式连接]", "APP")
                Return oSendPara.getZipDataSet("LanEnd", sSql, sTablenames)


            End If
            Return GetZipDataSet(sSql, sTablenames)

        End Function
        ''' <summary>
        ''' LANEND (any case) forwards the statement; every other gateway value executes it locally
        ''' through RunSqlIud. No result is returned either way.
        ''' </summary>
        Public Sub RunSql(sGateWay As String, sSql As String) Implements WcfClientClass.IService1.RunSql
            Dim sReturnBytes() As Byte = Nothing
            Dim oSendPara As GetDataParaInfo = MakeSendParaInfo("LanEnd", "RunSql,Command", "", "", "", "", "", "", "", "", "")
            If UCase(sGateWay) = "LANEND" Then
                WriteFile("[Lanend 进行跳跃式连接]", "APP")
                oSendPara.RunSql("LanEnd", sSql)


            Else

                RunSqlIud(sSql)
            End If

        End Sub
        ''' <summary>
        ''' The exact string "LANEND" routes to the shared LongWcf, which must already have been
        ''' created by CreateLongWcfConnection; any other value, including "LanEnd", runs the query
        ''' locally.
        ''' </summary>
        Public Function RunOneOne(sGateWay As String, sSql As String, sMode As String) As String Implements WcfClientClass.IService1.RunOneOne
            If sGateWay = "LANEND" Then
                Return LongWcf.RunOneOne(sSql, sMode)
            End If
            Return RunOneOneValue(sSql, sMode)
        End Function
        ''' <summary>
        ''' Same routing rule as RunOneOne, but it uses the multi-value helpers.
        ''' </summary>
        Public Function RunOneOneS(sGateWay As String, sSql As String, sMode As String) As String Implements WcfClientClass.IService1.RunOneOneS
            If sGateWay = "LANEND" Then
                Return LongWcf.RunOneOneS(sSql, sMode)
            End If
            Return RunOneMoreValue(sSql, sMode)
        End Function
        ''' <summary>
        ''' Passes the check query and both conditional statements unchanged to either the shared
        ''' connection or the local helper; the exact-match "LANEND" rule decides which.
        ''' </summary>
        Public Function CheckAndRun(sGateWay As String, sSqlCheck As String, sSqlHaveRun As String, sSqlNoHaveRun As String) As Boolean Implements WcfClientClass.IService1.CheckAndRun
            If sGateWay = "LANEND" Then
                Return LongWcf.CheckAndRun(sSqlCheck, sSqlHaveRun, sSqlNoHaveRun)
            End If
            Return CheckAndRun_Wcf(sSqlCheck, sSqlHaveRun, sSqlNoHaveRun)
        End Function
        ''' <summary>
        ''' The batch of statements arrives as serialized table bytes and is handed on unchanged;
        ''' routing follows the exact-match "LANEND" rule.
        ''' </summary>
        Public Function CheckAndRunMore(sGateWay As String, dTableBytes() As Byte) As Boolean Implements WcfClientClass.IService1.CheckAndRunMore
            If sGateWay = "LANEND" Then
                Return LongWcf.CheckAndRunMore(dTableBytes)
            End If
            Return CheckAndRunMore_Wcf(dTableBytes)
        End Function
        Public Function RunSqlMore(sGateway As String, dTableBytes() As Byte) As Boolean Implements WcfClientClass.IService1.RunSqlMore
            If sGateway = "LANEND" Then
                Return LongWcf.RunSqlMore(dTableBytes)
            End If
            Return RunSqlMore_Wcf(dTableBytes)
        End Function
        ''' <summary>
        ''' All the stocktake arguments are forwarded unchanged; only the exact "LANEND" value
        ''' selects the shared connection.
        ''' </summary>
        Public Function GetPdInstSpxx(sGateway As String, iWs As Short, sIfBc As String, sValue As String, sNy As String,
                                      sBz As String, sNo1 As String, sSkj As String, sSky As String, nPdsl As Decimal) As Byte() Implements WcfClientClass.IService1.GetPdInstSpxx
            If sGateway = "LANEND" Then
                Return LongWcf.GetPdInstSpxx(iWs, sIfBc, sValue, sNy, sBz, sNo1, sSkj, sSky, nPdsl)
            End If
            Return GetPdInstSpxx_Wcf(iWs, sIfBc, sValue, sNy, sBz, sNo1, sSkj, sSky, nPdsl)
        End Function
        ''' <summary>
        ''' Ignores every argument and returns the server's local date and time as
        ''' "yyyy-MM-dd,HH:mm:ss", with a comma between the two parts.
        ''' </summary>
        Public Function getServerDateTime(sMode As String, sNo1 As String, sSKJ As String, sInfoa As String, sGateWay As String) As String Implements WcfClientClass.IService1.getServerDateTime
            Dim sTime As String = Format(DateTime.Now, "yyyy-MM-dd") & ","
            sTime = sTime & Format(DateTime.Now, "HH:mm:ss")
            Return sTime
        End Function
        ''' <summary>
        ''' Backed by a per-instance field, so with PerCall instancing a value set in one call is
        ''' not seen by later calls.
        ''' </summary>
        Public Property Mode() As String Implements WcfClientClass.IService1.Mode
            Get
                Return _Mode
            End Get
            Set(value As String)
                _Mode = value
            End Set
        End Property

        ''' <summary>
        ''' All three messaging methods go through the shared Clients registry. This one sends to
        ''' the listed users on the "POS" channel; SendToCods broadcasts to all users and WcfToWcf
        ''' sends to listed users, both on the "WCF" channel.
        ''' </summary>
        Public Sub SendMessage(sId As String, smessage As String) Implements WcfClientClass.IService1.SendMessage
            Clients.SendToListUser(sId, smessage, "POS")
        End Sub
        Public Sub SendToCods(sId As String, smessage As String) Implements WcfClientClass.IService1.SendToCods
            Clients.SendToAllUser(sId, smessage, "WCF")
        End Sub
        Public Sub WcfToWcf(sId As String, smessage As String) Implements WcfClientClass.IService1.WcfToWcf
            Clients.SendToListUser(sId, smessage, "WCF")
        End Sub
        Public Shared Sub ServerSay(sMessage As String)


        End Sub
        Public Sub Monitor_Command(sId As String, sCommand As String, sMode As String) Implements WcfClientClass.IService1.Monitor_Command

        End Sub
        Public Function GetObjectValue(sId As String, sGet As String, sMode As String) As Object Implements WcfClientClass.IService1.GetObjectValue
            Return Nothing
        End Function

        Private disposedValue As Boolean = False

    End Class

End Namespace
