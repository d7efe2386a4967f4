' Serves member (VIP) card lookups in two modes, Z by card and Q by pq id, and returns the result
' as a byte array. Each public method either forwards the request through a LanEnd control when
' the gateway is "LANEND", after rewriting the key with getVipDog, or checks the key with
' checkCanUseVip and queries the local database. The local path opens one SqlConnection, passes it
' to every Seek helper in turn, and packs the collected tables into a DataSet named "VipReturn"
' that GetGzipBydataSet turns into bytes. Helpers that can fail return Object: either a DataTable
' to continue with, or a Byte() holding a short status code that the caller returns to the client
' unchanged. The Finally blocks close the connection and dispose every table on each exit path.
Imports WcfClientClass
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports System.Xml.Serialization
Imports System.Data
Imports System.Data.SqlClient

Imports AccessClass
Imports Newtonsoft.Json
Imports System.Text
Imports System.Transactions
Imports MicrocodeShared.MicrocodeStrIoClass.GetS


Namespace MyWcf
    Partial Public Class WcfCods
        Implements IDisposable, IService1


        ''' <summary>
        ''' Logs the distributed identifier and final status of a finished transaction to the APP
        ''' log; the signature matches the TransactionCompleted event of System.Transactions.
        ''' </summary>
        Private Sub transaction_TransactionCompleted(ByVal sender As Object, ByVal e As System.Transactions.TransactionEventArgs)
            '在一个事务处理完成后，这个时间被触发

            Me.WriteFile("<服务端>事务全局ID：" & e.Transaction.TransactionInformation.DistributedIdentifier.ToString(), "APP")
            WriteFile("<服务端>事务执行结果：" & e.Transaction.TransactionInformation.Status, "APP")

        End Sub


        ''' <summary>
        ''' Builds the key sent on a forwarded call from the comma-separated sSky. With no comma it
        ''' returns "NODOG". When the second field is filled, sSky comes back unchanged: "A,B" stays
        ''' "A,B". When the second field is blank, the id from GetWcfDataSet.Dog.getDogId is
        ''' appended, so "A," becomes "A," plus that id.
        ''' </summary>
        Private Function getVipDog(ByVal sSc As String, ByVal sSky As String) As String
            Dim sTcid As String = ""
            Dim sReturn As String = ""
            sReturn = sSky
            ' Split on text with no comma yields one element, so both "ABC" and an empty string
            ' take this branch.
            If sSky.Split(",".ToCharArray).Length <= 1 Then
                WriteFile(sSky & " " & sSc & ":Vip无安全上传认证..." & Date.Now.ToString, "APP")


                Return "NODOG"
            Else
                ' Only index 1 is read; any fields after the second are ignored here.
                sTcid = sSky.Split(",".ToCharArray)(1)

                If sTcid.Trim = "" Then
                    Try
                        '改用软加密传入密码
                        sTcid = GetWcfDataSet.Dog.getDogId()

                    Catch ex As Exception
                        ' A failing id lookup is logged and leaves the id empty, so the result
                        ' becomes "first," with nothing after the comma.
                        WriteFile("【DOG】!!" & ex.Message, "APP")
                        sTcid = ""
                    End Try

                    ' Only the first field is kept when the key is rebuilt: "K,,X" becomes "K,"
                    ' plus the id, and "X" is dropped.
                    sReturn = sSky.Split(",".ToCharArray)(0) & ","
                    sReturn = sReturn & sTcid

                End If

                Return sReturn
            End If

        End Function


        ''' <summary>
        ''' Returns "OK" when sSky has no second field or when checkDogId accepts the id. It returns
        ''' "NZ" when the second field is blank, and otherwise passes on whatever non-"OK" value
        ''' checkDogId gives. Unlike getVipDog, a key with no comma passes here.
        ''' </summary>
        Private Function checkCanUseVip(ByVal sSc As String, ByVal sSky As String, ByVal sSkj As String) As String
            Dim sTcid As String = ""
            Dim vv As String = ""
            ' The empty branch means a key without a comma skips the dog check entirely and
            ' reaches Return "OK".
            If sSky.Split(",".ToCharArray).Length <= 1 Then

            Else
                sTcid = sSky.Split(",".ToCharArray)(1)

                If sTcid.Trim = "" Then
                    Return "NZ"
                End If
                ' ApplicationBase normally ends with a directory separator, so plain concatenation
                ' gives a path under the application folder's setup directory.
                Dim sDogPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "setup\Dog.Ini"
                ' The store number sSc and sSkj go to checkDogId together with the id and the ini
                ' path; vv holds its verdict.
                vv = checkDogId(sTcid, sDogPath, sSc, sSkj)
                If vv <> "OK" Then
                    WriteFile(sSc & ":VIP Dog没注册..." & "[" & sTcid & "]" & Date.Now.ToString, "APP")

                    Return vv

                End If
            End If
            Return "OK"
        End Function


        ''' <summary>
        ''' Z模式
        ''' </summary>
        Public Function GetZVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte() Implements IService1.GetZVip
            ' Z-mode lookup. After the gateway and key checks, it finds the card, its group (type
            ' "Z"), the group's list rows, the prize and selection lists, and the package items,
            ' then compresses them. It returns Nothing when a helper returns Nothing or an
            ' exception occurs, a status-code byte array when a check fails, and otherwise the
            ' compressed DataSet.
            Dim vArr() As Byte = Nothing
            Dim dSet As New DataSet

            WriteFile("================================================================", "APP")
            WriteFile(sNo1 & " " & sSkj, "APP")
            ' Writes the raw sSky key to the log; GetQVip does not write this line.
            WriteFile("DogKey:" & sNo1 & " " & sSky, "APP")
            WriteFile("----------------------------------------------------------------", "APP")
            WriteFile("[服务端进行Z模式会员查询]", "APP")

#Region "连锁服务器转发查询，或单店服务器本地查询"



            ' MakeSendParaInfo runs on every call, including local ones, but its result is used
            ' only when the gateway is LANEND.
            Dim LanEndControl As GetDataParaInfo = MakeSendParaInfo("LanEnd", "VIP," & sScanMode, "VIPCARD", sNo1, sSkj, "ONECARD", "", "", "", "", sGateWay)
            '如果是分布式服务器 ，请求转发
            WriteFile("创建本地:OSendPara :" & sGateWay, "APP")
            ' UCase makes the test case-insensitive, so "lanend" also forwards.
            If UCase(sGateWay) = "LANEND" Then
                If LanEndControl Is Nothing Then
                    Return Nothing
                Else
                    WriteFile("[Lanend 进行跳跃式连接]", "APP")
                    ' The forwarded call sends the key rewritten by getVipDog instead of sSky; a
                    ' key without a comma stops here with "VD".
                    Dim wDog As String = getVipDog(sNo1, sSky)
                    If wDog = "NODOG" Then
                        ' Status codes are two ASCII letters, so Encoding.Default gives the same
                        ' bytes under any ANSI code page.
                        Return System.Text.Encoding.Default.GetBytes("VD")
                    End If

                    vArr = LanEndControl.GetZVip(sScanMode, sNo1, sSkj, wDog, sSeekMode, sSeekId, sGateWay)

                    Return vArr
                End If


            End If
#End Region

            ' Only local queries call checkCanUseVip; the forwarded path above returns before
            ' reaching it.
            Dim sFlag As String = checkCanUseVip(sNo1, sSky, sSkj)
            If sFlag <> "OK" Then
                Return System.Text.Encoding.Default.GetBytes(sFlag)

            End If

            Dim dbc As New Mydb
            Dim dWyInfoT As DataTable = Nothing
            Dim dYwGroupT As DataTable = Nothing
            Dim dYwListsT As DataTable = Nothing
            Dim dLwListsT As DataTable = Nothing
            Dim dXzListsT As DataTable = Nothing
            Dim dGroupmx As DataTable = Nothing
            Dim dGroupmx2 As DataTable = Nothing
            Dim oSeekVipValue As Object = Nothing
            Dim sYwid As String = ""
            Try
                ' This single connection is shared by every Seek helper below and is closed in
                ' Finally on every exit, including the early Returns.
                dbc.OpenDBConnection()

                '查询会员卡
                oSeekVipValue = SeekCardId(sSeekMode, sSeekId, dbc.Connection)
                If oSeekVipValue Is Nothing Then
                    Return Nothing
                End If
                ' A Byte() result is a status code from the helper and is handed straight to the
                ' client; anything else is treated as a DataTable.
                If oSeekVipValue.GetType Is GetType(Byte()) Then
                    Return oSeekVipValue
                End If
                dWyInfoT = oSeekVipValue
                ' Only the first row's ywid is used. If the table had no rows, Rows(0) would
                ' throw, and the Catch would leave the result as Nothing.
                sYwid = CVT(dWyInfoT.Rows(0).Item("ywid"))
                If sYwid.Trim = "" Then
                    Return System.Text.Encoding.Default.GetBytes("ND")
                End If

                '查会员类型
                oSeekVipValue = SeekYwGroup(sYwid, dbc.Connection, "Z")
                If oSeekVipValue Is Nothing Then
                    Return Nothing
                End If
                If oSeekVipValue.GetType Is GetType(Byte()) Then
                    Return oSeekVipValue
                End If
                ' Z mode passes "Z" as the group type to the group, list, prize and selection
                ' queries; GetQVip passes "O" instead.
                dYwGroupT = oSeekVipValue

                '查会员属性列表
                oSeekVipValue = SeekYwLists(sScanMode, sYwid, dbc.Connection, "Z")
                If oSeekVipValue Is Nothing Then
                    Return Nothing
                End If
                If oSeekVipValue.GetType Is GetType(Byte()) Then
                    Return oSeekVipValue
                End If
                dYwListsT = oSeekVipValue

                '整理 yw_List物业属性   手机消费收集附加
                Dim sAllowTel As String = getVipTelCanSave(dbc.Connection)
                ' Phone-number lookups strip the stored-value and consumption rows unless the
                ' gmpara setting is exactly "Y". The comparison is case-sensitive, so "y" does not
                ' count.
                If UCase(sSeekMode) = "TEL" Then
                    If sAllowTel <> "Y" Then
                        KillYw_List_By_Tel(dYwListsT)
                    End If
                End If
                '查   奖品列表
                dLwListsT = SeekLwLists(sYwid, dbc.Connection, "Z")
                '查选择相关组合
                dXzListsT = SeekXzLists(sYwid, dbc.Connection, "Z")
                '从逐列中查询套餐清单 
                Dim oSeekFd As DataSet = seekLySp(sNo1, dYwListsT, dbc.Connection)
                ' seekLySp returns Nothing when no package rows are found. The tables are copied
                ' because a DataTable can belong to only one DataSet, and the copies survive
                ' disposing oSeekFd.
                If oSeekFd IsNot Nothing Then
                    dGroupmx = oSeekFd.Tables(0).Copy
                    dGroupmx2 = oSeekFd.Tables(1).Copy
                    oSeekFd.Dispose()
                End If


                ' The table names set below are the names the client sees. Optional tables are
                ' added only when their query returned rows, so the client must allow for them
                ' being absent.
                dSet = New DataSet
                dSet.DataSetName = "VipReturn"

                dWyInfoT.TableName = "Card"
                ' Adding a table to dSet does not stop the Finally block from disposing it after
                ' compression.
                dSet.Tables.Add(dWyInfoT)
                dYwGroupT.TableName = "yw_group"
                dSet.Tables.Add(dYwGroupT)
                dYwListsT.TableName = "yw_Lists"
                dSet.Tables.Add(dYwListsT)

                If dLwListsT IsNot Nothing Then
                    dLwListsT.TableName = "vip_lw_lists"
                    dSet.Tables.Add(dLwListsT)
                End If

                If dXzListsT IsNot Nothing Then
                    dXzListsT.TableName = "vip_xz_lists"
                    dSet.Tables.Add(dXzListsT)
                End If
                If dGroupmx IsNot Nothing Then
                    dGroupmx.TableName = "spgroupmx"
                    dSet.Tables.Add(dGroupmx)
                End If
                If dGroupmx2 IsNot Nothing Then
                    dGroupmx2.TableName = "spgroupmx2"
                    dSet.Tables.Add(dGroupmx2)
                End If
                '组合返回
                vArr = GetGzipBydataSet(dSet)

                Return vArr
            Catch ex As Exception

                ' The exception is logged with its inner message and not rethrown, so control
                ' reaches Return vArr, which is Nothing unless compression had already succeeded.
                WriteFile("【GetZVip End】" & vbCrLf & ex.Message, "APP")

                If ex.InnerException IsNot Nothing Then
                    WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
                End If
            Finally
                ' dbc is created with New before Try, so this test is always true.
                If dbc IsNot Nothing Then
                    dbc.CloseDBConnection()
                    dbc.Dispose()
                End If
                If dWyInfoT IsNot Nothing Then
                    dWyInfoT.Dispose()
                End If
                If dYwGroupT IsNot Nothing Then
                    dYwGroupT.Dispose()
                End If
                If dYwListsT IsNot Nothing Then
                    dYwListsT.Dispose()
                End If
                If dLwListsT IsNot Nothing Then
                    dLwListsT.Dispose()
                End If
                If dXzListsT IsNot Nothing Then
                    dXzListsT.Dispose()
                End If
                If dGroupmx IsNot Nothing Then
                    dGroupmx.Dispose()

                End If
                If dGroupmx2 IsNot Nothing Then
                    dGroupmx2.Dispose()
                End If
            End Try
            ' Reached only after the Catch block; every successful or early exit returns inside
            ' Try.
            Return vArr
        End Function

        ''' <summary>
        ''' Returns what RunOneOne gives for the first para1 of the gmpara row with this id. Callers
        ''' treat only the exact value "Y" as allowing phone-based consumption.
        ''' </summary>
        Private Function getVipTelCanSave(ByVal dCon As SqlConnection) As String
            Dim sAllowTel As String = ""
            sAllowTel = RunOneOne("select Top 1 para1 from gmpara where id='允许会员系统电话号码消费'", "V", dCon)
            Return sAllowTel
        End Function

        ''' <summary>
        ''' Q模式
        ''' </summary>
        Public Function GetQVip(ByVal sScanMode As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sSeekMode As String, ByVal sSeekId As String, ByVal sGateWay As String) As Byte() Implements IService1.GetQVip
            ' Q-mode lookup. It mirrors GetZVip but starts from SeekPqId with sSeekId alone, takes
            ' the group id from the "pid" column, uses group type "O", and names the first
            ' returned table "Vip_Pq_Lists". sSeekMode is used here only for the phone filter.
            Dim vArr() As Byte = Nothing

            WriteFile("================================================================", "APP")
            WriteFile(sNo1 & " " & sSkj, "APP")
            WriteFile("----------------------------------------------------------------", "APP")
            WriteFile("[服务端进行Q模式会员查询]", "APP")


            Dim LanEndControl As GetDataParaInfo = MakeSendParaInfo("LanEnd", "VIP," & sScanMode, "VIPCARD", sNo1, sSkj, "ONECARD", "", "", "", "", sGateWay)
            WriteFile("创建本地:OSendPara :" & sGateWay, "APP")
            If UCase(sGateWay) = "LANEND" Then
                If LanEndControl Is Nothing Then
                    Return Nothing
                Else
                    WriteFile("[Lanend 进行跳跃式连接]", "APP")
                    Dim wDog As String = getVipDog(sNo1, sSky)
                    If wDog = "NODOG" Then
                        Return System.Text.Encoding.Default.GetBytes("VD")

                    End If


                    ' The forwarded request calls GetQVip on the LanEnd control with the rewritten
                    ' key.
                    vArr = LanEndControl.GetQVip(sScanMode, sNo1, sSkj, wDog, sSeekMode, sSeekId, sGateWay)


                    Return vArr
                End If


            End If

            Dim sFlag As String = checkCanUseVip(sNo1, sSky, sSkj)
            If sFlag <> "OK" Then
                Return System.Text.Encoding.Default.GetBytes(sFlag)

            End If

            Dim dbc As New Mydb
            Dim dPqTable As DataTable = Nothing
            Dim dYwGroupT As DataTable = Nothing
            Dim dYwListsT As DataTable = Nothing
            Dim dLwListsT As DataTable = Nothing
            Dim dXzListsT As DataTable = Nothing
            Dim dGroupmx As DataTable = Nothing
            Dim dGroupmx2 As DataTable = Nothing
            Dim oSeekVipValue As Object = Nothing
            Dim sYwid As String = ""
            Try
                dbc.OpenDBConnection()




                '跳跃到 PQ查询
                oSeekVipValue = SeekPqId(sSeekId, dbc.Connection)
                If oSeekVipValue Is Nothing Then
                    Return Nothing

                End If
                If oSeekVipValue.GetType Is GetType(Byte()) Then
                    Return oSeekVipValue

                End If
                ' The pq row's pid plays the same role as the card's ywid in Z mode.
                dPqTable = oSeekVipValue
                sYwid = CVT(dPqTable.Rows(0).Item("pid"))
                If sYwid.Trim = "" Then
                    Return System.Text.Encoding.Default.GetBytes("ND")

                End If

                '查会员类型
                oSeekVipValue = SeekYwGroup(sYwid, dbc.Connection, "O")
                If oSeekVipValue Is Nothing Then
                    Return Nothing

                End If
                If oSeekVipValue.GetType Is GetType(Byte()) Then
                    Return oSeekVipValue

                End If
                ' Q mode passes "O" rather than "Q" to the group, list, prize and selection
                ' queries.
                dYwGroupT = oSeekVipValue

                '查会员属性列表
                oSeekVipValue = SeekYwLists(sScanMode, sYwid, dbc.Connection, "O")
                If oSeekVipValue Is Nothing Then
                    Return Nothing

                End If
                If oSeekVipValue.GetType Is GetType(Byte()) Then
                    Return oSeekVipValue

                End If
                dYwListsT = oSeekVipValue

                '整理 yw_List物业属性   手机消费收集附加
                Dim sAllowTel As String = getVipTelCanSave(dbc.Connection)

                If UCase(sSeekMode) = "TEL" Then
                    If sAllowTel <> "Y" Then
                        KillYw_List_By_Tel(dYwListsT)
                    End If
                End If
                '查   奖品列表
                dLwListsT = SeekLwLists(sYwid, dbc.Connection, "O")
                '查选择相关组合
                dXzListsT = SeekXzLists(sYwid, dbc.Connection, "O")
                '从逐列中查询套餐清单 
                Dim oSeekFd As DataSet = seekLySp(sNo1, dYwListsT, dbc.Connection)
                If oSeekFd IsNot Nothing Then
                    dGroupmx = oSeekFd.Tables(0).Copy
                    dGroupmx2 = oSeekFd.Tables(1).Copy
                    oSeekFd.Dispose()
                End If


                ' Unlike GetZVip, the DataSet here is local to the Try block.
                Dim dSet As New DataSet
                dSet.DataSetName = "VipReturn"

                dPqTable.TableName = "Vip_Pq_Lists"
                dSet.Tables.Add(dPqTable)
                dYwGroupT.TableName = "yw_group"
                dSet.Tables.Add(dYwGroupT)
                dYwListsT.TableName = "yw_Lists"
                dSet.Tables.Add(dYwListsT)

                If dLwListsT IsNot Nothing Then
                    dLwListsT.TableName = "vip_lw_lists"
                    dSet.Tables.Add(dLwListsT)
                End If

                If dXzListsT IsNot Nothing Then
                    dXzListsT.TableName = "vip_xz_lists"
                    dSet.Tables.Add(dXzListsT)
                End If
                If dGroupmx IsNot Nothing Then
                    dGroupmx.TableName = "spgroupmx"
                    dSet.Tables.Add(dGroupmx)
                End If
                If dGroupmx2 IsNot Nothing Then
                    dGroupmx2.TableName = "spgroupmx2"
                    dSet.Tables.Add(dGroupmx2)
                End If
                '组合返回
                vArr = GetGzipBydataSet(dSet)


                '返回
                Return vArr
            Catch ex As Exception

                ' This log entry uses the same tag as GetZVip, so a search by that tag finds
                ' failures from both modes.
                WriteFile("【GetZVip End】" & vbCrLf & ex.Message, "APP")
                If ex.InnerException IsNot Nothing Then
                    WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
                End If


            Finally
                If dbc IsNot Nothing Then
                    dbc.CloseDBConnection()
                    dbc.Dispose()
                End If
                If dPqTable IsNot Nothing Then
                    dPqTable.Dispose()
                End If
                If dYwGroupT IsNot Nothing Then
                    dYwGroupT.Dispose()
                End If
                If dYwListsT IsNot Nothing Then
                    dYwListsT.Dispose()
                End If
                If dLwListsT IsNot Nothing Then
                    dLwListsT.Dispose()
                End If
                If dXzListsT IsNot Nothing Then
                    dXzListsT.Dispose()
                End If
                If dGroupmx IsNot Nothing Then
                    dGroupmx.Dispose()

                End If
                If dGroupmx2 IsNot Nothing Then
                    dGroupmx2.Dispose()
                End If

            End Try
            Return vArr

        End Function


        ''' <summary>
        ''' Deletes list rows whose Type prefix, the text before the first ".", is one of the listed
        ''' stored-value or consumption categories. For example, "储值.1" has the prefix "储值" and is
        ''' removed. The match is exact text, since UCase leaves these characters unchanged.
        ''' </summary>
        Private Sub KillYw_List_By_Tel(ByRef dYwList As DataTable)
            If dYwList Is Nothing Then Exit Sub

            Dim iCount As Integer = dYwList.Rows.Count - 1
            Dim bFlag As Boolean = False
            For Each dRow As DataRow In dYwList.Rows
                Dim sTypeM As String = CType(dRow.Item("Type"), String).Split(".".ToCharArray)(0)
                bFlag = False
                Select Case UCase(sTypeM)
                    Case "领用", "计次", "套餐", "支付", "储值", "现金", "充值", "现金卡", "代金", "模式"
                        bFlag = True
                End Select
                If bFlag Then
                    ' Delete on an Unchanged row only marks it, so the For Each can go on;
                    ' AcceptChanges below then removes the marked rows.
                    dRow.Delete()
                End If
            Next
            dYwList.AcceptChanges()


        End Sub

        ''' <summary>
        ''' Collects package parent rows and their item rows for every list row that GetVipType
        ''' classifies as one of three package categories. Each such row's valueMain is the package
        ''' id. Unlike KillYw_List_By_Tel, the type is classified by GetVipType instead of by
        ''' splitting on ".".
        ''' </summary>
        Private Function seekLySp(ByVal sNo1 As String, ByVal dYwList As DataTable, ByVal dCon As SqlConnection) As DataSet
            Dim sYType As String = ""
            Dim sValueMain As String = ""

            Dim dType1 As DataTable = Nothing
            Dim dType2 As DataTable = Nothing

            ' "top 0" returns only the column layout, giving empty tables with the right columns
            ' for FillLySpDatatable to append to.
            dType1 = GetDataTable("select top 0 parentid,id,spno,jg,ishaveson from spgroupmx", dCon)
            dType2 = GetDataTable("SELECT top 0 id,pid,spgroupmx2.spno,jg,sc0.longmc,sc0.bz,sc0.lsj FROM spgroupmx2 LEFT JOIN sc0 ON (sc0.spno=spgroupmx2.spno)", dCon)

            For Each dRow As DataRow In dYwList.Rows
                sYType = GetVipType(CType(dRow.Item("type"), String))


                ' valueMain is converted to String implicitly and becomes the parentid filter in
                ' FillLySpDatatable.
                sValueMain = dRow.Item("valueMain")
                Select Case UCase(sYType)
                    Case "领用", "计次", "套餐"
                        FillLySpDatatable(sNo1, dType1, dType2, sValueMain, dCon)

                End Select
            Next

            If dType1 Is Nothing Then Return Nothing
            ' Item rows are fetched only for parents that are also appended to dType1, so an empty
            ' dType1 means dType2 is empty too, and both are dropped.
            If dType1.Rows.Count <= 0 Then
                dType1.Dispose()
                dType2.Dispose()
                Return Nothing
            End If
            ' Callers copy these tables and rename them "spgroupmx" and "spgroupmx2".
            dType1.TableName = "spGroupMx"
            dType2.TableName = "spGroupMx2"

            Dim ds1 As DataSet = New DataSet("Spgroup")

            '赋值给数据集
            ds1.Tables.Add(dType1)
            ds1.Tables.Add(dType2)

            Return ds1
        End Function

        Private Sub FillLySpDatatable(ByVal sNo1 As String, ByRef dGroupmx As DataTable, ByRef dGroupmx2 As DataTable, ByVal sTcid As String, ByVal dCon As SqlConnection)
            Dim sSQLStr As String = String.Format("SELECT parentid,id,spno,jg,ishaveson FROM dbo.SpgroupMx WHERE parentid='{0}' AND parentbz='@TCGROUP'", Replace(sTcid, "'", "''"))
            Dim sSQLstr2 As String = "SELECT id,pid,spgroupmx2.spno,jg,sc0.longmc,sc0.bz,sc0.lsj  FROM spgroupmx2 LEFT JOIN sc0 ON (sc0.spno=spgroupmx2.spno) WHERE sc0.no1='{0}'  AND pid='{1}' AND parentbz='@TCGROUP'"


            Dim dTable As DataTable = GetDataTable(sSQLStr, dCon)

            Dim sParentid As String = ""

            For Each dRow As DataRow In dTable.Rows
                sParentid = dRow.Item("id")

                Dim sSql2 As String = String.Format(sSQLstr2, Replace(sNo1, "'", "''"), Replace(sParentid, "'", "''"))
                Dim dTable2 As DataTable = GetDataTable(sSql2, dCon)
                ' The stored ishaveson is overwritten: it becomes "Y" only if this store has item
                ' rows. For example, a parent with three item rows, all for other stores, ends up
                ' "N".
                dRow.Item("ishaveson") = "N"
                If dTable2.Rows.Count > 0 Then
                    If dRow.Item("ishaveson") <> "Y" Then
                        dRow.Item("ishaveson") = "Y"
                    End If
                End If
                FillDataTable(dGroupmx2, dTable2, True)
            Next
            ' Commits the ishaveson edits on the local table before its rows are appended to
            ' dGroupmx.
            dTable.AcceptChanges()
            FillDataTable(dGroupmx, dTable, True)

        End Sub

        ''' <summary>
        ''' Returns Nothing both when the query gives no table and when it gives no rows, so callers
        ''' treat the prize list as optional. sYwType goes into the SQL unescaped; in this file it
        ''' is only "Z" or "O".
        ''' </summary>
        Private Function SeekLwLists(ByVal sYwId As String, ByVal dCon As SqlConnection, ByVal sYwType As String) As DataTable

            Dim sSource As String = "select * from vip_lw_lists "
            Dim sCondition As String = " where ywgroupid='" & Replace(sYwId, "'", "''") & "' and ywtype='" & sYwType & "'"
            Dim dLwListsT As DataTable = Nothing


            dLwListsT = GetDataTable(sSource & sCondition, dCon)

            If dLwListsT Is Nothing Then Return Nothing

            If dLwListsT.Rows.Count <= 0 Then
                Return Nothing
            End If
            Return dLwListsT

        End Function

        ''' <summary>
        ''' Same pattern as SeekLwLists, applied to the selection lists; it returns Nothing for zero
        ''' rows.
        ''' </summary>
        Private Function SeekXzLists(ByVal sYwId As String, ByVal dCon As SqlConnection, ByVal sYwType As String) As DataTable

            Dim sSource As String = "select * from vip_Xz_lists "
            Dim sCondition As String = " where ywgroupid='" & Replace(sYwId, "'", "''") & "' and ywtype='" & sYwType & "'"
            Dim dXzListsT As DataTable = Nothing


            dXzListsT = GetDataTable(sSource & sCondition, dCon)

            If dXzListsT Is Nothing Then Return Nothing

            If dXzListsT.Rows.Count <= 0 Then
                Return Nothing
            End If
            Return dXzListsT

        End Function

        ''' <summary>
        ''' Loads a group's list rows with tag "O" for O groups and "L" otherwise, then filters them
        ''' with DelListsRowByDate and DelAllXsMode. It requires at least one remaining row that
        ''' passes isLy or whose salemode equals the scan mode; scan mode "SEEK" always passes. It
        ''' returns "NS" when rows remain but none qualify. When no rows remain, O groups get "NL",
        ''' while other groups retry with tag 'Z' rows.
        ''' </summary>
        Private Function SeekYwLists(ByVal sScanMode As String, ByVal sYwid As String, ByVal dCon As SqlConnection, ByVal sywType As String) As Object
            Dim bFlag As Boolean
            Dim dQyT As DataTable
            Dim dYwListsT As DataTable = Nothing
            dQyT = Nothing
            Dim bHaveRow As Boolean
            Dim sSource As String = "select * from yw_Lists "
            Dim sCondition As String = " where pid='" & Replace(sYwid, "'", "''") & "' and tag='{0}' order by indexrow"
            bHaveRow = False

            If sywType = "O" Then
                sCondition = String.Format(sCondition, "O")
            Else
                sCondition = String.Format(sCondition, "L")
            End If
            ' The SeekYwLists_Qy table is loaded before the lists so MakeYwListQyValue can merge
            ' it into whichever list is returned.
            dQyT = SeekYwLists_Qy(sYwid, dCon, sywType)
            dYwListsT = GetDataTable(sSource & sCondition, dCon)
            If dYwListsT Is Nothing Then Return Nothing

            bFlag = False
            DelListsRowByDate(dYwListsT)
            DelAllXsMode(sScanMode, dYwListsT)
            For Each dRow As DataRow In dYwListsT.Rows
                ' bHaveRow becomes True only when at least one row survived both filters.
                bHaveRow = True
                If isLy(CStr(dRow.Item("type"))) Then
                    bFlag = True
                    Exit For
                End If
                If UCase(dRow.Item("salemode")) = UCase(sScanMode) Then
                    bFlag = True
                    Exit For
                End If
            Next
            If UCase(sScanMode) = "SEEK" Then bFlag = True
            ' With zero surviving rows the "NS" check is skipped and control moves on to the "NL"
            ' or fallback branch.
            If bHaveRow Then
                If Not bFlag Then
                    Return System.Text.Encoding.Default.GetBytes("NS")
                End If
            End If

            If dYwListsT.Rows.Count > 0 Then
                MakeYwListQyValue(dYwListsT, dQyT)
                Return dYwListsT
            Else
                If sywType = "O" Then
                    Return System.Text.Encoding.Default.GetBytes("NL")
                Else
                    ' Fallback for non-O groups. Here the date filter runs after the qualifying
                    ' check, so a qualifying row that DelListsRowByDate later removes still passes
                    ' the check. If it was the only row, the result is "NL" rather than "NS".
                    sCondition = " where pid='" & Replace(sYwid, "'", "''") & "' and tag='Z' order by indexrow"
                    dYwListsT = GetDataTable(sSource & sCondition, dCon)
                    If dYwListsT Is Nothing Then Return Nothing

                    DelAllXsMode(sScanMode, dYwListsT)
                    If dYwListsT.Rows.Count <= 0 Then
                        Return System.Text.Encoding.Default.GetBytes("NL")
                    End If

                    For Each dRow As DataRow In dYwListsT.Rows
                        If isLy(CStr(dRow.Item("type"))) Then
                            bFlag = True
                            Exit For
                        End If
                        If UCase(dRow.Item("salemode")) = UCase(sScanMode) Then
                            bFlag = True
                            Exit For
                        End If
                    Next
                    ' bFlag carries over from the first pass, where no rows existed, so it is
                    ' False here unless the scan mode is "SEEK".
                    If UCase(sScanMode) = "SEEK" Then bFlag = True
                    If Not bFlag Then
                        Return System.Text.Encoding.Default.GetBytes("NS")
                    End If

                    DelListsRowByDate(dYwListsT)
                    If dYwListsT.Rows.Count <= 0 Then
                        Return System.Text.Encoding.Default.GetBytes("NL")
                    End If
                    MakeYwListQyValue(dYwListsT, dQyT)
                    Return dYwListsT
                End If
            End If
        End Function

        ''' <summary>
        ''' Fetches at most one Yw_Group row matching both the id and the type, then applies
        ''' DelListsRowByDate. If no row remains, the table is disposed and "NG" is returned;
        ''' Nothing means the query gave no table.
        ''' </summary>
        Private Function SeekYwGroup(ByVal sYwId As String, ByVal dCon As SqlConnection, ByVal sYwType As String) As Object
            Dim dYwGroupT As DataTable = Nothing
            Dim sSource As String = "select top 1 * from Yw_Group"
            Dim sCondition As String = " where id='" & Replace(sYwId, "'", "''") & "' and ywtype='" & sYwType & "'"
            sSource = sSource & sCondition

            dYwGroupT = GetDataTable(sSource, dCon)
            If dYwGroupT Is Nothing Then Return Nothing

            DelListsRowByDate(dYwGroupT)
            If dYwGroupT.Rows.Count <= 0 Then
                dYwGroupT.Dispose()
                Return System.Text.Encoding.Default.GetBytes("NG")
            End If
            Return dYwGroupT
        End Function
    End Class
End Namespace
