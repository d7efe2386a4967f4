Imports System.Web
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.Script.Serialization
Imports WcfClientClass
Imports System.Net.Mail

Namespace MyWcf
    Partial Public Class WcfCods
        Implements WcfClientClass.IService1, IDisposable

        ''' <summary>
        ''' Handles a card deduction request. When the gateway is "LANEND", the whole request is
        ''' forwarded unchanged. Otherwise the method unpacks oSub, validates it, records it and
        ''' passes ticket rows to Vip_Sub_PQ. Possible replies: "NO" bytes after an exception; the
        ''' marked table named "ERR" when validation fails; "HV" when sonlyid is already recorded;
        ''' leftover rows named "ERROR" when some rows had no handling; "OK" bytes when no balance
        ''' rows apply; or the balance table named "OK", holding "Q" (before) and "H" (after)
        ''' values.
        ''' </summary>
        Public Function VipJzSub(ByVal sGateWay As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sNy As String, ByVal sLsh As String, ByVal sonlyid As String, ByVal oPara() As Byte, ByVal oSub() As Byte) As Byte() Implements WcfClientClass.IService1.VipJzSub
            '会员卡计次计时卡新增子项目
            ' Gateway 网关
            ' No1  //no1 站号
            'Skj 机器id
            'Ny 稽算月份
            'Lsh 流水号
            Dim dSubTable As DataTable, dSyTable As DataTable
            ' This is the default reply. The Catch block returns it, so any exception ends as the
            ' bytes of "NO".
            Dim dResult() As Byte = Encoding.Default.GetBytes("NO")
            Dim dCon As Mydb
            Dim okSub As Boolean
            Dim sQt As String
            Dim dParaInfo As GetDataParaInfo

            ' The gateway test ignores case. If MakeSendParaInfo gives Nothing, the method returns
            ' Nothing rather than "NO".
            If UCase(sGateWay) = "LANEND" Then
                dParaInfo = MakeSendParaInfo("LanEnd", "VIP,SUB", "VIPCARD", sNo1, sSkj, "Sub", "", "", "", "", sGateWay)
                If dParaInfo Is Nothing Then Return Nothing
                WriteFile("[Lanend 进行跳跃式连接]", "APP")
                dResult = dParaInfo.VipJzSub(sGateWay, sNo1, sSkj, sSky, sNy, sLsh, sonlyid, oPara, oSub)
                Return dResult
            End If

            ' UnZipDataTable returns Nothing on bad input. The first use of the table inside
            ' checkSubVipIsOk then throws, which lands in the Catch block and yields "NO".
            dSubTable = UnZipDataTable(oSub)
            dSyTable = CreateSyTable()
            dCon = New Mydb
            okSub = False
            sQt = ""
            Try
                sQt = ""
                dCon.OpenDBConnection()

                ' Validation runs before anything is written. On failure, the same table goes back
                ' to the client, named "ERR" and carrying a reason in each row's mark column. sQt
                ' is still empty here, so the Finally block neither commits nor rolls back.
                okSub = checkSubVipIsOk(dSubTable, dCon.Connection)
                If okSub = False Then
                    dResult = ZipDataTable(dSubTable)
                    Return dResult
                End If
                ' FillSyTable must run before the "Q" read so that the balance rows exist. It also
                ' drops tag '?' rows from dSubTable, so those rows are reported in the balance
                ' table but never inserted or passed on.
                FillSyTable(dSyTable, dSubTable)
                MakeSyTableJe(dSyTable, dCon.Connection, "Q")
                ' This duplicate check on sonlyid runs before the transaction begins, and a count
                ' above zero returns "HV". sQt then holds the count text, which is neither "OK"
                ' nor "ERROR", so no commit or rollback is sent.
                sQt = RunOneOne("select count(*) from  XsVipSub_M where onlyid='" & EscapeSqlLiteral(sonlyid) & "'", "N", dCon.Connection)
                If Val(sQt) > 0 Then

                    Return Encoding.Default.GetBytes("HV")
                End If

                ' From here on sQt stays "ERROR" until success. Any exception or early return
                ' after BEGIN TRANSACTION therefore makes the Finally block roll back.
                sQt = "ERROR"
                RunSql("BEGIN TRANSACTION", dCon.Connection)
                InsertIntoSubTemp(dSubTable, sNo1, sSkj, sSky, sNy, sLsh, sonlyid, dCon.Connection)
                subVip(dSubTable, dCon.Connection, sonlyid, sNo1, sSkj, sSky, sLsh)

                ' Any row still present after subVip had no handling, so the transaction is rolled
                ' back and those rows are returned.
                If dSubTable.Rows.Count > 0 Then
                    sQt = "ERROR"
                    dSubTable.TableName = "ERROR"
                    dResult = ZipDataTable(dSubTable)
                    Return dResult
                End If
                ' The "H" read runs inside the still-open transaction, so it sees what subVip and
                ' InsertIntoSubTemp changed before the commit.
                MakeSyTableJe(dSyTable, dCon.Connection, "H")

                ' sQt is set before the last two returns so that both replies commit. If
                ' ZipDataTable then throws, the Catch block switches sQt back to "ERROR" and the
                ' work is rolled back.
                sQt = "OK"
                If dSyTable.Rows.Count <= 0 Then
                    Return Encoding.Default.GetBytes("OK")
                End If


                dSyTable.TableName = "OK"
                dResult = ZipDataTable(dSyTable)

                Return dResult
            Catch ex As Exception
                WriteFile("【VipJzSub 】" & vbCrLf & ex.Message, "APP")
                sQt = "ERROR"
                Return dResult
            Finally
                ' Only the final value of sQt decides between commit and rollback. Both statements
                ' must run on dCon before the connection is closed below.
                If sQt = "OK" Then
                    RunSql("COMMIT", dCon.Connection)
                End If
                If sQt = "ERROR" Then
                    RunSql("rollback", dCon.Connection)
                End If

                If Not dCon Is Nothing Then
                    dCon.CloseDBConnection()
                    dCon.Dispose()
                End If
                If Not dSyTable Is Nothing Then
                    dSyTable.Dispose()
                End If

                If Not dSubTable Is Nothing Then
                    dSubTable.Dispose()
                End If
            End Try

        End Function
        ''' <summary>
        ''' Fills the je column of the balance rows whose QH equals sQh (case ignored) with a card
        ''' value chosen by the row's mode: C reads sycs, J reads syje and F reads jfds, each from
        ''' the card with that id. Rows of any other mode keep "0". Example: the row (H, J, "A1")
        ''' receives card A1's syje as text.
        ''' </summary>
        Private Sub MakeSyTableJe(ByRef dSyTable As DataTable, ByVal dCon As SqlConnection, ByVal sQh As String)
            Dim dRowSy As DataRow
            Dim sMode As String, sId As String, sSql As String
            Dim sToMode As String
            ' An empty balance table means no Z or ? row mapped to a mode, so no query is needed.
            If dSyTable.Rows.Count <= 0 Then Return
            sMode = ""
            sId = ""
            sSql = ""
            sToMode = ""
            Dim sJe As String

            For Each dRowSy In dSyTable.Rows
                If UCase(dRowSy("QH")) = UCase(sQh) Then
                    sMode = dRowSy("mode")
                    sId = dRowSy("id")
                    sToMode = " where id='" & EscapeSqlLiteral(sId) & "'"
                    sSql = ""
                    Select Case sMode
                        Case "C"
                            sSql = "select top 1 sycs from card "
                        Case "J"
                            sSql = "select top 1 syje from card "
                        Case "F"
                            sSql = "select top 1 jfds from card "
                        Case Else
                            sSql = ""
                    End Select
                    If sSql.Trim <> "" Then

                        sJe = RunOneOne(sSql & sToMode, "N", dCon)
                        dRowSy("je") = sJe
                    End If
                End If
            Next
            dSyTable.AcceptChanges()
        End Sub
        ''' <summary>
        ''' Removes every row tagged '?' and accepts the removal, so later loops and Rows.Count no
        ''' longer see those rows.
        ''' </summary>
        Private Sub delSubTableIs_1111(ByRef dSubTable As DataTable)
            Dim dRows() As DataRow, i As Integer, dRow As DataRow
            dRows = dSubTable.Select("tag='?'")
            For i = 0 To dRows.Length - 1
                dRow = dRows(i)
                dRow.Delete()
            Next
            dSubTable.AcceptChanges()
        End Sub

        ''' <summary>
        ''' Adds one "Q" and one "H" balance row, with je "0", for each dSubTable row that is tagged
        ''' Z or ? and whose GetVipType name maps to a kind. The count types 领用, 计次 and 套餐 map to C,
        ''' the money types 支付, 现金卡 and 代金 map to J, and 积分 maps to F. Example: a tag Z 计次 row for
        ''' vipid "A1" adds (Q, C, A1, 0) and (H, C, A1, 0). A vipid that appears on two rows gets
        ''' two pairs.
        ''' </summary>
        Private Sub FillSyTable(ByRef dSyTable As DataTable, ByVal dSubTable As DataTable)
            Dim dRow As DataRow
            Dim dRowSy As DataRow
            Dim sMode As String = "", stag As String = "", sVipId As String = ""
            Dim sSyType As String = ""

            stag = ""
            sVipId = ""
            sMode = ""
            sSyType = ""
            For Each dRow In dSubTable.Rows
                sMode = GetVipType(dRow("viptype"))

                stag = dRow("tag")
                sVipId = dRow("vipid")
                sSyType = ""
                If stag = "Z" Or stag = "?" Then
                    Select Case UCase(sMode)
                        Case "领用", "计次", "套餐"
                            sSyType = "C"
                        Case "支付", "现金卡", "代金"
                            sSyType = "J"
                        Case "积分"
                            sSyType = "F"
                        Case Else
                            sSyType = ""
                    End Select
                End If

                If sSyType <> "" Then
                    dRowSy = dSyTable.NewRow
                    dRowSy("QH") = "Q"
                    dRowSy("mode") = sSyType
                    dRowSy("id") = sVipId
                    dRowSy("je") = "0"
                    dSyTable.Rows.Add(dRowSy)

                    dRowSy = dSyTable.NewRow
                    dRowSy("QH") = "H"
                    dRowSy("mode") = sSyType
                    dRowSy("id") = sVipId
                    dRowSy("je") = "0"
                    dSyTable.Rows.Add(dRowSy)
                End If
            Next
            dSyTable.AcceptChanges()
            ' '?' rows are dropped here, after validation has already checked them, so they never
            ' reach InsertIntoSubTemp or subVip.
            delSubTableIs_1111(dSubTable)
        End Sub

        ''' <summary>
        ''' All four columns are strings, so je holds whatever text RunOneOne returns.
        ''' </summary>
        Private Function CreateSyTable() As DataTable
            Dim dTab As DataTable, dCol As DataColumn
            dTab = New DataTable

            dCol = New DataColumn("QH", GetType(System.String))
            dTab.Columns.Add(dCol)
            dCol = New DataColumn("mode", GetType(System.String))
            dTab.Columns.Add(dCol)
            dCol = New DataColumn("id", GetType(System.String))
            dTab.Columns.Add(dCol)

            dCol = New DataColumn("je", GetType(System.String))
            dTab.Columns.Add(dCol)

            Return dTab
        End Function

        ''' <summary>
        ''' Runs the Vip_Sub_PQ stored procedure with a 120-second timeout on the connection the
        ''' caller began its transaction on. It returns "OK" when the call completes. Otherwise it
        ''' logs the exception and any inner message, and returns "ERR".
        ''' </summary>
        Private Function Vip_Sub_PQ(ByVal sPid As String, ByVal sId As String, ByVal sSc As String, ByVal sskj As String, ByVal sSky As String, ByVal sLsh As String, ByVal mCon As SqlConnection) As String
            Dim mCmd As SqlCommand = Nothing
            Dim sQt As String = "OK"

            Try
                mCmd = New SqlCommand("Vip_Sub_PQ", mCon)
                mCmd.CommandType = CommandType.StoredProcedure
                mCmd.CommandTimeout = 120
                mCmd.Parameters.Add(New SqlParameter("@sPid", SqlDbType.VarChar, 50))
                mCmd.Parameters.Add(New SqlParameter("@sId", SqlDbType.VarChar, 50))
                mCmd.Parameters.Add(New SqlParameter("@sSc", SqlDbType.VarChar, 4))
                mCmd.Parameters.Add(New SqlParameter("@sSkj", SqlDbType.VarChar, 4))
                mCmd.Parameters.Add(New SqlParameter("@sSky", SqlDbType.VarChar, 4))
                mCmd.Parameters.Add(New SqlParameter("@slsh", SqlDbType.VarChar, 10))

                mCmd.Parameters("@sPid").Value = sPid
                mCmd.Parameters("@sId").Value = sId
                mCmd.Parameters("@sSc").Value = sSc
                mCmd.Parameters("@sSkj").Value = sskj
                mCmd.Parameters("@sSky").Value = sSky
                mCmd.Parameters("@sLsh").Value = sLsh
                mCmd.ExecuteNonQuery()
                mCmd.Dispose()
                mCmd = Nothing

                Return sQt
            Catch ex As Exception
                WriteFile("Vip_Sub_PQ:" & ex.Message, "APP")
                If Not ex.InnerException Is Nothing Then
                    WriteFile("Vip_Sub_PQ:" & ex.InnerException.Message, "APP")
                End If
            Finally
                If Not mCmd Is Nothing Then
                    mCmd.Dispose()
                    mCmd = Nothing
                End If
            End Try

            Return "ERR"
        End Function
        ''' <summary>
        ''' Sends each row tagged O or Q to Vip_Sub_PQ and then deletes those rows. Next it deletes
        ''' rows of count types, then rows of points and money types, so whatever remains is
        ''' unhandled for the caller. If nothing remains, the XsVipSub_M rows for sOnlyid, just
        ''' written by InsertIntoSubTemp, are deleted in the same transaction.
        ''' </summary>
        Private Sub subVip(ByRef dSubTable As DataTable, ByVal dCon As SqlConnection, ByVal sOnlyid As String, ByVal sSc As String, ByVal sskj As String, ByVal sSky As String, ByVal sLsh As String)
            Dim dRows() As DataRow, i As Integer, dRow As DataRow
            Dim lstPiaoList As List(Of String)
            dRows = dSubTable.Select("tag='O' or tag='Q'")

            lstPiaoList = createPiaoList(dRows)
            Dim sDeletePiao As String = "delete from Vip_pq_Lists where pid='{0}' and id='{1}'"
            Dim sPid As String, sId As String, sSql As String
            sPid = ""
            sId = ""
            sSql = ""
            Dim sMode As String = ""
            Dim sJe As String = "", sJe1 As String = ""

            ' Each item has the form "pid,vipid". Splitting on commas assumes neither value
            ' contains a comma, otherwise the wrong pieces are sent.
            For Each sItem As String In lstPiaoList
                sPid = sItem.Split(",")(0)
                sId = sItem.Split(",")(1)
                ' Throwing instead of returning lets VipJzSub's Catch block turn the failure into
                ' a rollback and the "NO" reply.
                If Vip_Sub_PQ(sPid, sId, sSc, sskj, sSky, sLsh, dCon) <> "OK" Then
                    Throw New Exception("Vip_Sub_PQ ERR: " & sPid & "," & sId)
                End If

            Next
            ' Deleted rows stay in the collection until AcceptChanges removes them. Only then do
            ' the later loops and Rows.Count see just the remaining rows.
            For i = dRows.Length - 1 To 0 Step -1
                dRows(i).Delete()
            Next
            dSubTable.AcceptChanges()
            lstPiaoList.Clear()
            For Each dRow In dSubTable.Rows
                sMode = GetVipType(dRow("viptype"))

                Select Case UCase(sMode)
                    Case "领用", "计次", "套餐"
                        sId = dRow("pid") + "," + dRow("vipid")

                        ' Unlike createPiaoList, this list keeps each pid,vipid pair only once.
                        If lstPiaoList.IndexOf(sId) = -1 Then
                            lstPiaoList.Add(sId)
                        End If

                    Case Else

                End Select

            Next
            For Each sp As String In lstPiaoList
                sSql = String.Format(sDeletePiao, sp.Split(",")(0), sp.Split(",")(1))

            Next

            For i = dSubTable.Rows.Count - 1 To 0 Step -1
                sMode = GetVipType(dSubTable.Rows(i)("viptype"))
                Select Case UCase(sMode)
                    Case "领用", "计次", "套餐"
                        dSubTable.Rows(i).Delete()

                    Case Else

                End Select
            Next
            dSubTable.AcceptChanges()
            sJe = "0"
            sJe1 = "0"
            For Each dRow In dSubTable.Rows
                sMode = GetVipType(dRow("viptype"))
                sId = dRow("vipid")
                Select Case UCase(sMode)
                    Case "积分"
                        sJe1 = dRow("je")
                        sJe = dRow("je1")
                        sSql = String.Format("update card set jfds=jfds+({0}),jfje=jfje+({1}) where id='{2}'", sJe1.ToString, sJe.ToString, sId)
                    Case "支付", "现金卡", "代金"
                        sJe = dRow("je")
                        sSql = String.Format("update card set syje=syje-({0}) where id='{1}'", sJe.ToString, sId)
                    Case Else
                End Select
            Next

            For i = dSubTable.Rows.Count - 1 To 0 Step -1
                sMode = GetVipType(dSubTable.Rows(i)("viptype"))
                Select Case UCase(sMode)
                    Case "积分", "支付", "现金卡", "代金"
                        dSubTable.Rows(i).Delete()

                    Case Else

                End Select
            Next
            dSubTable.AcceptChanges()
            If dSubTable.Rows.Count <= 0 Then
                RunSql("delete from XsVipSub_M where onlyid='" & EscapeSqlLiteral(sOnlyid) & "'", dCon)
            End If

        End Sub
        ''' <summary>
        ''' Builds one "pid,vipid" string per row, keeping order and duplicates, so a pair that
        ''' appears twice is sent to Vip_Sub_PQ twice.
        ''' </summary>
        Private Function createPiaoList(ByVal dRows() As DataRow) As List(Of String)
            Dim slist As New List(Of String), dRow As DataRow
            Dim sLine As String = ""
            For Each dRow In dRows
                sLine = dRow("pid") + "," + dRow("vipid")
                slist.Add(sLine)
            Next
            Return slist

        End Function
        ''' <summary>
        ''' Writes one XsVipSub_M row per table row by filling placeholders in an INSERT template.
        ''' If fielddesc lists a note field for xsvipsub_M, the template that includes note is used,
        ''' with note always empty. Text values go through EscapeSqlLiteral, while je and je1 go in
        ''' unquoted as their ToString text. Bz is always "VIP" and ctime holds only the time of
        ''' day. Each row is a separate statement on the caller's connection.
        ''' </summary>
        Private Sub InsertIntoSubTemp(ByVal dSubTab As DataTable, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal sNy As String, ByVal sLsh As String, ByVal sOnlyid As String, ByVal dCon As SqlConnection)
            Dim sSQL, sSQL1, sResult As String
            Dim sNoteSql As String


            Dim dRow As DataRow
            sSQL1 = ""
            sNoteSql = "select 'Y' from fielddesc where table_name='xsvipsub_M' and field_name='note'"

            sSQL = "insert into XsVipSub_M(Mode, tag, ywgroupid, Vipid, Bz, Sc, Ny, ctime, Lsh, jqh, sky, viptype, ywlistid, je, je1, onlyid) values "
            sSQL += "('@Mode@', '@tag@', '@ywgroupid@', '@Vipid@', '@Bz@', '@Sc@', '@Ny@', '@ctime@', '@Lsh@', '@jqh@', '@sky@', '@viptype@', '@ywlistid@', @je@, @je1@, '@onlyid@')"
            sResult = ""
            sResult = RunOneOne(sNoteSql, "V", dCon)
            If sResult = "Y" Then
                sSQL = "insert into XsVipSub_M(Mode, tag, ywgroupid, Vipid, Bz, Sc, Ny, ctime, Lsh, jqh, sky, viptype, ywlistid, je, je1, onlyid,note) values "
                sSQL += "('@Mode@', '@tag@', '@ywgroupid@', '@Vipid@', '@Bz@', '@Sc@', '@Ny@', '@ctime@', '@Lsh@', '@jqh@', '@sky@', '@viptype@', '@ywlistid@', @je@, @je1@, '@onlyid@','@note@')"

            End If
            sSQL1 = ""
            For Each dRow In dSubTab.Rows
                ' The template is copied afresh for each row, so values filled in for one row
                ' never carry into the next.
                sSQL1 = sSQL
                sSQL1 = ReplaceExp(sSQL1, "@Mode@", EscapeSqlLiteral(dRow("mode")))
                sSQL1 = ReplaceExp(sSQL1, "@tag@", EscapeSqlLiteral(dRow("tag")))
                sSQL1 = ReplaceExp(sSQL1, "@ywgroupid@", EscapeSqlLiteral(dRow("pid")))
                sSQL1 = ReplaceExp(sSQL1, "@Vipid@", EscapeSqlLiteral(dRow("vipid")))

                sSQL1 = ReplaceExp(sSQL1, "@VipType@", EscapeSqlLiteral(dRow("VipType")))

                sSQL1 = ReplaceExp(sSQL1, "@je@", dRow("je").ToString)
                sSQL1 = ReplaceExp(sSQL1, "@je1@", dRow("je1").ToString)

                sSQL1 = ReplaceExp(sSQL1, "@YwListid@", EscapeSqlLiteral(dRow("ywlistid")))
                sSQL1 = ReplaceExp(sSQL1, "@onlyid@", EscapeSqlLiteral(sOnlyid))
                sSQL1 = ReplaceExp(sSQL1, "@Bz@", "VIP")
                sSQL1 = ReplaceExp(sSQL1, "@Sc@", EscapeSqlLiteral(sNo1))
                sSQL1 = ReplaceExp(sSQL1, "@Ny@", EscapeSqlLiteral(sNy))
                sSQL1 = ReplaceExp(sSQL1, "@ctime@", Format(Date.Now, "HH:mm:ss"))
                sSQL1 = ReplaceExp(sSQL1, "@Lsh@", EscapeSqlLiteral(sLsh))
                sSQL1 = ReplaceExp(sSQL1, "@Jqh@", EscapeSqlLiteral(sSkj))
                sSQL1 = ReplaceExp(sSQL1, "@sky@", EscapeSqlLiteral(sSky))
                sSQL1 = ReplaceExp(sSQL1, "@note@", "")
                RunSql(sSQL1, dCon)
            Next
        End Sub

        ''' <summary>
        ''' Checks every row, writing "Y" or a reason into its mark column, and returns False
        ''' (renaming the table "ERR") if any row fails. A tag O row only needs its vipid in
        ''' Vip_pq_Lists. Any other row needs a card with that id; count types then need sycs above
        ''' zero, and money types need syje of at least the row's je. After one failure, later card
        ''' rows are checked for existence only. Example: syje 50 against je 80 on a 支付 row gives
        ''' "剩余金额不足!".
        ''' </summary>
        Private Function checkSubVipIsOk(ByRef dSubTab As DataTable, ByVal dCon As SqlConnection) As Boolean
            Dim dRow As DataRow
            Dim sMode As String = ""
            Dim sTag As String = ""
            Dim sVipId As String = ""
            Dim sSQL As String = ""
            Dim sResult As String = ""

            Dim iSyCs As Decimal = 0
            Dim dSyJe As Decimal = 0
            Dim iVipThisCs As Decimal = 0
            Dim dVipThisJe As Decimal = 0
            Dim dtJu As DataTable = Nothing

            checkSubVipIsOk = False
            iSyCs = 0
            dSyJe = 0
            iVipThisCs = 0
            dVipThisJe = 0
            checkSubVipIsOk = True

            For Each dRow In dSubTab.Rows
                dRow("mark") = "Y"
                sMode = GetVipType(dRow("viptype"))

                sVipId = dRow("vipid")
                sTag = dRow("tag")

                ' je is the amount compared with syje for money types. For count types only the
                ' card's sycs is checked, not je.
                iVipThisCs = dRow("je")
                dVipThisJe = dRow("je1")

                If UCase(sTag) = "O" Then
                    sSQL = "select top 1 'Y' from dbo.Vip_pq_Lists where id='" & EscapeSqlLiteral(sVipId) & "'"
                    sResult = RunOneOne(sSQL, "V", dCon)
                    If sResult <> "Y" Then
                        dRow("mark") = "没有找到这个票!" & sVipId
                        checkSubVipIsOk = False
                    End If
                Else
                    sSQL = String.Format("select top 1 syje,sycs from card where id='{0}'", EscapeSqlLiteral(sVipId))
                    ' This lookup uses the GetDataTable overload that takes no connection rather
                    ' than dCon. A Nothing result and an empty result are both reported as a
                    ' missing card.
                    dtJu = GetDataTable(sSQL)

                    If dtJu Is Nothing Then
                        dRow("mark") = "没有找到这个卡!" & sVipId
                        checkSubVipIsOk = False
                    ElseIf dtJu.Rows.Count <= 0 Then
                        dRow("mark") = "没有找到这个卡!" & sVipId
                        checkSubVipIsOk = False
                    Else
                        iSyCs = dtJu.Rows(0)("sycs")
                        dSyJe = dtJu.Rows(0)("syje")
                    End If

                    If checkSubVipIsOk = True Then


                        Select Case UCase(sMode)
                            Case "领用", "计次", "套餐"
                                If iSyCs <= 0 Then
                                    dRow("mark") = "领用次数不足!" & sVipId
                                    checkSubVipIsOk = False
                                End If
                            Case "支付", "现金卡", "代金"
                                If dSyJe < iVipThisCs Then
                                    dRow("mark") = "剩余金额不足!" & sVipId
                                    checkSubVipIsOk = False
                                End If
                        End Select
                    End If
                End If


            Next
            If checkSubVipIsOk = False Then
                dSubTab.TableName = "ERR"
            End If
            dSubTab.AcceptChanges()

        End Function

        ''' <summary>
        ''' Gunzips Gzd in 4097-byte chunks (BufferB(4096) has 4097 elements) and deserializes the
        ''' result with BinaryFormatter, limited by UnZipTableBinder, into a DataTable, which
        ''' matches what GetZipDataTable produces. Every failure is logged and returns Nothing,
        ''' including Nothing input, a disallowed type, or a DataSet where a DataTable is expected.
        ''' </summary>
        Private Function UnZipDataTable(ByVal Gzd() As Byte) As DataTable
            Dim zdata() As Byte
            Dim dResult As DataTable = Nothing
            Try
                Dim Bf As BinaryFormatter
                Dim ms As MemoryStream
                Dim Dt As DataTable

                Dim inStream As MemoryStream
                Dim DeStream As GZipStream
                Dim Dabt As Object


                Dim BufferB(4096) As Byte
                Dim i As Integer

                Try
                    inStream = New MemoryStream()
                    inStream.Write(Gzd, 0, Gzd.Length)
                    inStream.Position = 0

                    ' leaveOpen True keeps inStream usable after DeStream.Close; inStream is
                    ' closed separately below.
                    DeStream = New GZipStream(inStream, CompressionMode.Decompress, True)

                    ms = New MemoryStream()
                    i = -1

                    i = DeStream.Read(BufferB, 0, BufferB.Length)
                    While i > 0
                        ms.Write(BufferB, 0, i)
                        i = DeStream.Read(BufferB, 0, BufferB.Length)
                    End While

                    DeStream.Close()
                    zdata = ms.ToArray()
                    ms.Close()

                    inStream.Close()

                    ms = New MemoryStream(zdata)
                    Bf = New BinaryFormatter()
                    ' The binder must be set before Deserialize, because it decides which types
                    ' the stream may create.
                    Bf.Binder = New UnZipTableBinder()
                    Dabt = Bf.Deserialize(ms)
                    Dt = CType(Dabt, DataTable)

                    Return Dt
                Catch ex As Exception
                    WriteFile("【UnZipDataTable】" & vbCrLf & ex.Message, "APP")
                    If Not ex.InnerException Is Nothing Then
                        WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
                    End If
                End Try

            Finally
            End Try
            Return dResult
        End Function

        ''' <summary>
        ''' Doubles each single quote so the value can sit inside a '...' SQL literal; for example,
        ''' a'b becomes a''b. Nothing passes through unchanged.
        ''' </summary>
        Private Shared Function EscapeSqlLiteral(ByVal sValue As String) As String
            If sValue Is Nothing Then Return sValue
            Return sValue.Replace("'", "''")
        End Function

        ''' <summary>
        ''' This overload is chosen when the argument is typed Object, such as a DataRow field.
        ''' Strings are escaped, and every other value, including DBNull, is returned as is.
        ''' </summary>
        Private Shared Function EscapeSqlLiteral(ByVal oValue As Object) As Object
            If TypeOf oValue Is String Then
                Return EscapeSqlLiteral(CStr(oValue))
            End If
            Return oValue
        End Function

        ''' <summary>
        ''' Allows from System.Data only DataTable, DataSet, a few supporting types and anything
        ''' under System.Data.SqlTypes, and from mscorlib only a fixed list of basic and collection
        ''' types. Assemblies are matched by simple name, so any version passes. Every other type
        ''' raises SerializationException, which UnZipDataTable logs before returning Nothing.
        ''' </summary>
        Friend NotInheritable Class UnZipTableBinder
            Inherits SerializationBinder

            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                Dim sAsm As String = New System.Reflection.AssemblyName(assemblyName).Name
                If sAsm = "System.Data" Then
                    If typeName = "System.Data.DataTable" OrElse typeName = "System.Data.DataSet" OrElse typeName = "System.Data.SerializationFormat" OrElse typeName = "System.Data.SchemaSerializationMode" OrElse typeName = "System.Data.PropertyCollection" OrElse typeName = "System.Data.MappingType" OrElse typeName = "System.Data.DataSetDateTime" OrElse typeName.StartsWith("System.Data.SqlTypes.") Then
                        ' The type is loaded with the full assembly name from the stream, and True
                        ' makes a load failure throw instead of returning Nothing.
                        Return Type.GetType(typeName & ", " & assemblyName, True)
                    End If
                ElseIf sAsm = "mscorlib" Then
                    Select Case typeName
                        Case "System.DBNull", "System.UnitySerializationHolder", "System.Version", "System.Guid", "System.TimeSpan", "System.DateTimeOffset", "System.Collections.ArrayList", "System.Collections.Hashtable", "System.Collections.BitArray"
                            Return Type.GetType(typeName & ", " & assemblyName, True)
                    End Select
                End If
                Throw New SerializationException("Type not allowed: " & typeName)
            End Function
        End Class
    End Class
End Namespace
