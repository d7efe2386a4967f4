Imports System.ServiceModel
Imports System.Text
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
#Disable Warning BC42105 ' 函数并非所有路径都会返回值
Imports Newtonsoft.Json

Imports AccessShared
Imports MicrocodeShared

Namespace MyWcf
    Partial Public Class WcfCods
        Implements WcfClientClass.IService1, IDisposable

        ''' <summary>
        ''' Looks up one card by id (mode VIP) or by dh (mode TEL), with the mode matched in any
        ''' letter case. It returns an untyped Object, so callers must test its runtime type. The
        ''' result is Nothing when GetDataTable gives Nothing, or a byte array holding a two-letter
        ''' status code encoded with Encoding.Default. When the card passes both the zf check and
        ''' the date check, it is the undisposed DataTable. Any other mode adds no Where clause, so
        ''' the first row of card is read unfiltered.
        ''' </summary>
        Private Function SeekCardId(ByVal sSeekMode As String, sSeekId As String, dCon As SqlClient.SqlConnection)
            Dim dt As DataTable = Nothing
            Dim sYxrq1 As String, sYxrq2 As String, sToday As String
            Dim sCardSql As String = "select top 1 * from card "
            Dim sWhere As String = ""
            Dim sZf As String
            Select Case UCase(sSeekMode)
                Case UCase("VIP")
                    ' Each single quote in the id is doubled so the value stays inside the quoted
                    ' SQL literal; an id like O'B is sent as 'O''B'.
                    sWhere = " Where id='" & Replace(sSeekId, "'", "''") & "'"
                Case UCase("TEL")
                    sWhere = " Where dh='" & Replace(sSeekId, "'", "''") & "'"
            End Select
            dt = GetDataTable(sCardSql & sWhere, dCon)
            ' Nothing from GetDataTable is passed straight through as Nothing. This is distinct
            ' from the NO reply for a query that ran and found no row.
            If dt Is Nothing Then
                Return Nothing
            End If

            ' With no matching row the table is disposed here, because only the success path hands
            ' it to the caller.
            If dt.Rows.Count <= 0 Then
                dt.Dispose()
                Return System.Text.Encoding.Default.GetBytes("NO")
            End If
            ' After upper-casing, each of the four zf values G, Z, T and N ends the lookup with
            ' its own code. Any other value, including an empty one, falls through to the
            ' validity-date check.
            sZf = MicrocodeStrIoClass.GetS.CVT(dt.Rows(0)("zf"))
            Select Case UCase(sZf)
                Case "G"
                    dt.Dispose()
                    Return System.Text.Encoding.Default.GetBytes("GS") '挂失
                Case "Z"
                    dt.Dispose()
                    Return System.Text.Encoding.Default.GetBytes("ZF") '作废
                Case "T"
                    dt.Dispose()
                    Return System.Text.Encoding.Default.GetBytes("TY") '停用
                Case "N"
                    dt.Dispose()
                    Return System.Text.Encoding.Default.GetBytes("NJ") '未激活
            End Select

            ' Today and the two stored dates are compared as strings, so the order holds only when
            ' yxrq1 and yxrq2 use the same zero-padded yyyy-MM-dd form. Both bounds are inclusive,
            ' so a card whose yxrq2 equals today still passes.
            sToday = Format(Date.Now, "yyyy-MM-dd")
            sYxrq1 = MicrocodeStrIoClass.GetS.CVT(dt.Rows(0)("yxrq1"))
            sYxrq2 = MicrocodeStrIoClass.GetS.CVT(dt.Rows(0)("yxrq2"))
            If (sToday >= sYxrq1) And (sToday <= sYxrq2) Then
                ' Only this branch returns the table without disposing it; from here the caller
                ' owns it.
                Return dt
            Else
                dt.Dispose()
                Return System.Text.Encoding.Default.GetBytes("GQ") '过期
            End If

        End Function
        ''' <summary>
        ''' Same contract as SeekCardId, but against Vip_pq_lists by id alone. It returns Nothing,
        ''' NO when no row exists, QN when state is N in any case, and otherwise the undisposed
        ''' DataTable. There is no date check, so any other state value, including an empty one,
        ''' returns the row.
        ''' </summary>
        Private Function SeekPqId(ByVal sSeekId As String, dCon As SqlClient.SqlConnection)
            Dim dt As DataTable = Nothing
            Dim sCardSql As String = "select top 1 * from Vip_pq_lists "
            Dim sWhere As String = " Where id='" & Replace(sSeekId, "'", "''") & "'"

            Dim sStatus As String
            dt = GetDataTable(sCardSql & sWhere, dCon)
            If dt Is Nothing Then
                Return Nothing
            End If

            If dt.Rows.Count <= 0 Then
                dt.Dispose()
                Return System.Text.Encoding.Default.GetBytes("NO")
            End If
            sStatus = MicrocodeStrIoClass.GetS.CVT(dt.Rows(0)("state"))
            Select Case UCase(sStatus)
                Case "N"
                    dt.Dispose()
                    Return System.Text.Encoding.Default.GetBytes("QN") '未使用
            End Select
            Return dt


        End Function
        ''' <summary>
        ''' Executes one statement on the caller's connection, which must already be open. Any
        ''' failure is rethrown as an ApplicationException with the same message and the original as
        ''' InnerException. The command is disposed in Finally whether or not it ran.
        ''' </summary>
        Private Sub RunSql(sSql As String, dCon As SqlClient.SqlConnection)
            Dim dCmd As SqlClient.SqlCommand = Nothing
            Try
                dCmd = New SqlClient.SqlCommand(sSql, dCon)
                dCmd.CommandType = CommandType.Text
                dCmd.ExecuteNonQuery()
            Catch ex As Exception
                Throw New ApplicationException(ex.Message, ex)
            Finally
                If dCmd IsNot Nothing Then
                    dCmd.Dispose()
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Runs each semicolon-separated piece of sSql as a scalar query on dCon and joins the
        ''' results with commas in statement order. Mode N replaces a null result with 0 and passes
        ''' the value through Str and Trim. Mode V, and any other mode, turns a null result into an
        ''' empty entry. Example in mode V: "select 5;select null;" runs two queries and gives "5,".
        ''' </summary>
        Public Function getMoreValues(sSql As String, sMode As String, dCon As SqlClient.SqlConnection) As String
            Dim dCmd As SqlClient.SqlCommand = Nothing
            Dim ifor As Short
            Dim sReturn As String = ""
            Dim sValue As String = ""
            Try
                ' One command object is reused for every statement by swapping CommandText.
                ' CommandTimeout 0 lets each statement run without a time limit.
                dCmd = New SqlClient.SqlCommand("", dCon)
                dCmd.CommandType = CommandType.Text
                dCmd.CommandTimeout = 0
                ifor = -1
                For Each mSql In sSql.Split(";")
                    Try
                        ifor = ifor + 1
                        ' Empty pieces, such as the one after a trailing semicolon, are skipped
                        ' and add no comma.
                        If (Not (mSql Is Nothing)) And (mSql <> "") Then
                            dCmd.CommandText = mSql
                            Dim oValue As Object = dCmd.ExecuteScalar
                            ' DBNull becomes Nothing here. In modes other than V and N, the
                            ' concatenation below treats Nothing as an empty string.
                            sValue = If(IsDBNull(oValue), Nothing, oValue)
                            If sMode = "V" Then
                                If IsDBNull(sValue) Then
                                    sValue = ""
                                End If
                                If IsNothing(sValue) Then
                                    sValue = ""
                                End If

                            End If
                            If sMode = "N" Then
                                If IsDBNull(sValue) Then
                                    sValue = "0"
                                End If
                                If IsNothing(sValue) Then
                                    sValue = "0"
                                End If

                                sValue = Trim(Str((sValue)))

                            End If
                            sReturn = sReturn & sValue & ","
                        End If
                    Catch ex As Exception
                        ' A failing statement stops the loop: later statements do not run, while
                        ' earlier ones have already executed. The exception is wrapped here and
                        ' wrapped again by the outer Catch, so the original sits two
                        ' InnerException levels down.
                        Throw New ApplicationException(ex.Message, ex)
                    Finally

                    End Try
                Next
                ' Drops the trailing comma; the result stays empty when every piece was blank.
                If sReturn.Length > 0 Then
                    sReturn = Mid(sReturn, 1, sReturn.Length - 1)
                End If
                Return sReturn
            Catch ex As Exception
                Throw New ApplicationException(ex.Message, ex)
            Finally

            End Try
        End Function
        ''' <summary>
        ''' Copies every row of dTab into FilldTab with ImportRow, which keeps each row's values and
        ''' RowState. A Nothing table on either side, or an empty source, returns without touching
        ''' FilldTab. With dAcceptChanges left at True, AcceptChanges then commits every row in
        ''' FilldTab, including rows that were already there.
        ''' </summary>
        Public Sub FillDataTable(ByRef FilldTab As DataTable, dTab As DataTable, Optional dAcceptChanges As Boolean = True)
            If (FilldTab Is Nothing) Or (dTab Is Nothing) Then
                Exit Sub
            End If
            Dim dRow As DataRow
            Dim Filled As Boolean
            Filled = False
            If dTab.Rows.Count <= 0 Then
                Exit Sub
            End If

            For Each dRow In dTab.Rows
                FilldTab.ImportRow(dRow)
                Filled = True
            Next
            If Filled Then
                If dAcceptChanges = True Then
                    FilldTab.AcceptChanges()
                End If
            End If


        End Sub
        ''' <summary>
        ''' Returns the text before the first dot of sType, or the whole string when it has no dot;
        ''' for example "A.B.C" gives "A".
        ''' </summary>
        Private Function GetVipType(sType As String) As String
            Return sType.Split(".")(0)
        End Function
        ''' <summary>
        ''' For each row of dQy, writes its qyid and valuemain into the qyid and qyvalue columns of
        ''' every dywListsTab row whose ywitemid and tag both match. When several dQy rows match the
        ''' same list row, the last one wins. A Nothing or empty dQy leaves the table unchanged.
        ''' </summary>
        Private Sub MakeYwListQyValue(ByRef dywListsTab As DataTable, dQy As DataTable)
            If dQy Is Nothing Then
                Exit Sub
            End If
            If dQy.Rows.Count <= 0 Then
                Exit Sub
            End If

            Dim sQyId As String = ""
            Dim sYwitemid As String = ""
            Dim sTag As String = ""
            Dim sValuemain As String = ""
            Dim Matched As Boolean

            Dim MatchRow As DataRow
            Dim dQyRow As DataRow

            For Each dQyRow In dQy.Rows
                sQyId = MicrocodeStrIoClass.GetS.CVT(dQyRow("qyid"))
                sYwitemid = MicrocodeStrIoClass.GetS.CVT(dQyRow("ywitemid"))
                sTag = MicrocodeStrIoClass.GetS.CVT(dQyRow("tag"))
                sValuemain = MicrocodeStrIoClass.GetS.CVT(dQyRow("valuemain"))
                Matched = False
                For Each MatchRow In dywListsTab.Rows
                    If (MatchRow("ywitemid") = sYwitemid) And (MatchRow("tag") = sTag) Then
                        MatchRow("qyid") = sQyId
                        MatchRow("qyvalue") = sValuemain
                        Matched = True
                    End If

                Next
                If Matched Then
                    ' AcceptChanges after each matched rule marks the written values as original,
                    ' so they show no pending modification afterwards. It also commits any other
                    ' pending edits in the table.
                    dywListsTab.AcceptChanges()
                End If
            Next

        End Sub
        ''' <summary>
        ''' Reads every yw_Lists_Qy row for the given ywgroupid and ywtype, with quotes doubled as
        ''' in the other lookups. The table is returned as GetDataTable gave it, possibly Nothing,
        ''' which MakeYwListQyValue accepts.
        ''' </summary>
        Private Function SeekYwLists_Qy(sYwid As String, dCon As SqlClient.SqlConnection, sywType As String) As DataTable
            Dim dt As DataTable = Nothing
            Dim sCardSql As String = "select * from yw_Lists_Qy "
            Dim sWhere As String = " where ywgroupid='" & Replace(sYwid, "'", "''") & "'" & " and ywtype='" & Replace(sywType, "'", "''") & "'"
            dt = GetDataTable(sCardSql & sWhere, dCon)
            Return dt


        End Function
        ''' <summary>
        ''' Acts only when sScanMode is JZ in any letter case. It then keeps rows that either pass
        ''' isLy or have salemode JZ, and removes every other row.
        ''' </summary>
        Private Sub DelAllXsMode(sScanMode As String, ByRef dYwListsTab As DataTable)
            If UCase(sScanMode) <> "JZ" Then
                Exit Sub
            End If
            Dim i As Integer
            Dim sZdy0 As String = ""
            Dim dYwRow As DataRow
            ' Walking from the last index down keeps the indexes still to visit valid after
            ' Rows.Remove. Rows.Remove drops the row from the collection outright rather than
            ' marking it deleted.
            For i = dYwListsTab.Rows.Count - 1 To 0 Step -1
                dYwRow = dYwListsTab.Rows(i)
                If Not isLy(dYwListsTab.Rows(i)("type")) Then
                    If UCase(dYwRow("salemode")) <> "JZ" Then
                        dYwListsTab.Rows.Remove(dYwRow)
                    End If
                End If

            Next
        End Sub
        ''' <summary>
        ''' True when the part of the type before its first dot equals one of three fixed names; a
        ''' type with no dot is compared whole.
        ''' </summary>
        Private Function isLy(sType As String) As Boolean
            Dim sVipType As String = ""
            sVipType = GetVipType(sType)
            If UCase(sVipType) = "领用" Or UCase(sVipType) = "计次" Or UCase(sVipType) = "套餐" Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Removes every row that is not active now. A row stays only when today's yyyy-MM-dd falls
        ''' within ny1..ny2 and the current HH:mm:ss falls within time1..time2, both inclusive. All
        ''' values are compared as strings, so stored ones must share these zero-padded formats.
        ''' </summary>
        Private Sub DelListsRowByDate(ByRef dYwListsTab As DataTable)
            Dim sDateNow As String = ""
            sDateNow = Format(Date.Now, "yyyy-MM-dd")

            Dim sTimeNow As String = ""
            sTimeNow = Format(Date.Now, "HH:mm:ss")
            Dim sNy1 As String = ""
            Dim sNy2 As String = ""
            Dim sTime1 As String = ""
            Dim sTime2 As String = ""

            Dim i As Integer
            Dim dYwRow As DataRow = Nothing
            For i = dYwListsTab.Rows.Count - 1 To 0 Step -1
                dYwRow = dYwListsTab.Rows(i)
                sNy1 = MicrocodeStrIoClass.GetS.CVT(dYwRow("ny1"))
                sNy2 = MicrocodeStrIoClass.GetS.CVT(dYwRow("ny2"))
                sTime1 = MicrocodeStrIoClass.GetS.CVT(dYwRow("time1"))
                sTime2 = MicrocodeStrIoClass.GetS.CVT(dYwRow("time2"))
                If (sDateNow >= sNy1) And (sDateNow <= sNy2) Then
                    ' When time1 <= time2, the window is one span inside a day and a row outside
                    ' it is removed, e.g. 08:00:00..20:00:00 at 21:00:00. When time1 > time2, the
                    ' window wraps past midnight. With 22:00:00..06:00:00 the row is kept at
                    ' 23:30:00 and at 05:00:00, but removed at 12:00:00, which is both before
                    ' time1 and after time2.
                    If ((sTime1 <= sTime2) And ((sTimeNow < sTime1) Or (sTimeNow > sTime2))) Or ((sTime1 > sTime2) And (sTimeNow < sTime1) And (sTimeNow > sTime2)) Then
                        dYwListsTab.Rows.Remove(dYwRow)
                    End If
                Else
                    dYwListsTab.Rows.Remove(dYwRow)
                End If
            Next
        End Sub

        Public Function vouchers_Pay_PL(sInfo As String, sVou_id_List As String) As Byte()
            Dim sReturn As String = "ERR:系统错误"
            Dim ck As String = ""
            Dim sVou_id As String = ""
            Dim sNo As String = ""
            Dim skj As String = ""
            Dim ContainInfo As String = ""
            Dim sTakeny As String = ""
            Dim sTakenday As String = ""
            Dim sTaken As String = ""
            Dim sPszl As String = ""
            Dim sBs As String = ""
            Dim sCircle As String = ""
            Dim sSpotItem As String = ""
            Dim sSky As String = ""
            Dim sXs_tag As String = ""
            Dim sWriteTag As String = ""
            Dim sOnlyid As String = ""

            Dim sFkjy As String = ""
            Dim sFkje As String = ""
            Dim sOsInfo() As String

            sOsInfo = sInfo.Split(",")
            sFkje = "0"
            sOnlyid = ""
            sTaken = ""
            sXs_tag = ""
            ContainInfo = ""

            ck = sOsInfo(0)
            sNo = sOsInfo(1)
            skj = sOsInfo(2)
            sSky = sOsInfo(3)
            sTakenday = sOsInfo(4)
            sTakeny = sOsInfo(5)
            sTaken = sOsInfo(6)
            sSpotItem = sOsInfo(7)
            ContainInfo = sOsInfo(8)
            sFkje = sOsInfo(9)
            sVou_id = sOsInfo(10)
            sOnlyid = sOsInfo(11)
            ContainInfo = "【批量活动请求】门店:" & sNo & "收款机:" & skj & "收款员:" & sSky & "票号:" & sTakenday & "销售日:" & sTakeny & "收款机日期:" & sTaken & " " & sSpotItem & "收款机信息:" & ContainInfo

            ' The tag carries the sale day and onlyid between pipe characters; fields 5 = A and 11
            ' = 7 give ny=|A| and onlyid=|7|.
            sXs_tag = "ny=|" & sTakeny & "| and onlyid=|" & sOnlyid & "|"


            Dim mydb As Mydb
            Dim sReturnValue As String = ""
            Dim sReturnInfo As String = ""


            mydb = New Mydb

            WriteFile_user("【活动】", "批量写服务器数据库开始:", "APP")
            WriteFile_user("【活动】", sXs_tag, "APP")
            WriteFile_user("【活动】", sVou_id_List, "APP")
            Try
                ' Mydb is created before the Try, so a failure in OpenDBConnection is caught below
                ' and turned into the error reply.
                mydb.OpenDBConnection()
                Dim Input_Para As String = ""
                ' Input_Para is passed to MakeSqlserverProcPara once per parameter and then handed
                ' to RunProc. Only @sReturn gets True as the last argument, and it is the name
                ' read back with getProcReturnValue. @sUserId and @sInfo go out empty.
                Tools.MakeSqlserverProcPara(Input_Para, "@svoucher_id_List", "varchar", sVou_id_List, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sNo1", "varchar", sNo, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sSkj", "varchar", skj, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sSky", "varchar", sSky, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sXsny", "varchar", sTakeny, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@slsh", "varchar", sVou_id, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sxs_tag", "varchar", sXs_tag, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sMode", "varchar", ck, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sUserId", "varchar", "", False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sInfo", "varchar", "", False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sReturn", "varchar", "", True)

                Dim dtReturn As DataSet = Nothing
                Dim bReturn() As Byte
                ' RunProc hands back bytes, which UnZipDataSet turns into a DataSet before
                ' @sReturn is read from it.
                bReturn = Tools.RunProc("vouchers_Pay_PL", Input_Para, mydb.Connection)
                dtReturn = ZipDbClass.DSClass.UnZipDataSet(bReturn)

                sReturnValue = Tools.getProcReturnValue(dtReturn, "@sReturn")

                WriteFile_user("【活动】", "批量写服务器数据库结束:返回结果为  " & sReturnValue, "APP")


                Return System.Text.Encoding.Default.GetBytes(sReturnValue)


            Catch ex As Exception
                ' The error reply is a fixed prefix plus the exception message and, when present,
                ' the inner message on a new line. Callers must tell success from failure by the
                ' text itself, since no exception leaves this method.
                sReturnValue = "红包系统发生错误->" & ex.Message
                If ex.InnerException IsNot Nothing Then
                    sReturnValue = sReturnValue & vbCrLf & ex.InnerException.Message
                End If
                Return (System.Text.Encoding.Default.GetBytes(sReturnValue))
            Finally
                ' Finally runs after either Return, so the connection holder is disposed and the
                ' separator logged on both the success and the error path.
                mydb.Dispose()

                WriteFile_user("【活动】", "===========批量===========================================", "APP")
            End Try
        End Function
        Public Function vouchers_Pay(sInfo As String) As Byte()
            Dim sReturn As String = "ERR:系统错误"
            Dim ck As String = ""
            Dim sVou_id As String = ""
            Dim sNo As String = ""
            Dim skj As String = ""
            Dim ContainInfo As String = ""
            Dim sTakeny As String = ""
            Dim sTakenday As String = ""
            Dim sTaken As String = ""
            Dim sPszl As String = ""
            Dim sBs As String = ""
            Dim sCircle As String = ""
            Dim sSpotItem As String = ""
            Dim sSky As String = ""
            Dim sXs_tag As String = ""
            Dim sWriteTag As String = ""
            Dim sOnlyid As String = ""

            Dim sFkjy As String = ""
            Dim sFkje As String = ""
            Dim sOsInfo() As String

            sOsInfo = sInfo.Split(",")
            sFkje = "0"
            sOnlyid = ""
            sTaken = ""
            sXs_tag = ""
            ContainInfo = ""

            ck = sOsInfo(0)
            sNo = sOsInfo(1)
            skj = sOsInfo(2)
            sSky = sOsInfo(3)
            sTakenday = sOsInfo(4)
            sTakeny = sOsInfo(5)
            sTaken = sOsInfo(6)
            sSpotItem = sOsInfo(7)
            ContainInfo = sOsInfo(8)
            sFkje = sOsInfo(9)
            sVou_id = sOsInfo(10)
            sOnlyid = sOsInfo(11)
            ContainInfo = "【活动请求】门店:" & sNo & "收款机:" & skj & "收款员:" & sSky & "票号:" & sTakenday & "销售日:" & sTakeny & "收款机日期:" & sTaken & " " & sSpotItem & "收款机信息:" & ContainInfo

            sXs_tag = "ny=|" & sTakeny & "| and onlyid=|" & sOnlyid & "|"


            Dim mydb As Mydb
            Dim sReturnValue As String = ""
            Dim sReturnInfo As String = ""


            mydb = New Mydb

            WriteFile_user("【活动】", "写服务器数据库开始:", "APP")
            Try
                mydb.OpenDBConnection()
                Dim Input_Para As String = ""
                Tools.MakeSqlserverProcPara(Input_Para, "@svoucher_id", "varchar", sTakenday, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@nfkje", "number", sFkje, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sNo1", "varchar", sNo, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sSkj", "varchar", skj, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sSky", "varchar", sSky, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sXsny", "varchar", sTakeny, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@slsh", "varchar", sVou_id, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sonlyid", "varchar", sOnlyid, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sxs_tag", "varchar", sXs_tag, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sMode", "varchar", ck, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sUserId", "varchar", "", False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sInfo", "varchar", "", False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sReturn", "varchar", "", True)

                Dim dtReturn As DataSet = Nothing
                Dim bReturn() As Byte
                bReturn = Tools.RunProc("vouchers_Pay", Input_Para, mydb.Connection)
                dtReturn = ZipDbClass.DSClass.UnZipDataSet(bReturn)

                sReturnValue = Tools.getProcReturnValue(dtReturn, "@sReturn")

                WriteFile_user("【活动】", "写服务器数据库结束:返回结果为  " & sReturnValue, "APP")


                Return System.Text.Encoding.Default.GetBytes(sReturnValue)


            Catch ex As Exception
                sReturnValue = "红包系统发生错误->" & ex.Message
                If ex.InnerException IsNot Nothing Then
                    sReturnValue = sReturnValue & vbCrLf & ex.InnerException.Message
                End If
                Return (System.Text.Encoding.Default.GetBytes(sReturnValue))
            Finally
                mydb.Dispose()

                WriteFile_user("【活动】", "======================================================", "APP")
            End Try
        End Function
        Public Function Ad_Canc_Use_PL(sInfo As String, svouchers_id_list As String) As Byte()

            Dim sReturn As String = "ERR:系统错误"
            Dim sOsInfo() As String
            Dim sInput As String = ""
            Dim sCK As String = ""
            Dim sNo As String = ""
            Dim sSkj As String = ""
            Dim sSky As String = ""
            Dim sRemark As String = ""
            Dim sTakeny As String = ""
            Dim sTaken As String = ""
            Dim sSpot As String = ""
            Dim sDateNow As String = ""
            Dim sTimeNow As String = ""
            Dim sVipInfo As String = ""
            sOsInfo = sInfo.Split(",")
            Dim mydb As Mydb
            Dim bReturn() As Byte
            Dim sReturnValue As String = ""
            Dim sXs_tag As String = ""
            Dim nmoney As Decimal
            Dim sscanmode As String
            Dim sNow As String
            Dim sToday As String
            Dim dt As DataSet = Nothing
            mydb = New Mydb

            Try
                sCK = sOsInfo(0)
                sNo = sOsInfo(1)
                sSkj = sOsInfo(2)
                sSky = sOsInfo(3)
                sscanmode = sOsInfo(4)
                sTakeny = sOsInfo(5)

                sTaken = sOsInfo(6)
                sSpot = sOsInfo(7)
                sVipInfo = sOsInfo(8)
                ' Here sXs_tag is only a log line and is not sent to the procedure.
                sXs_tag = "【撤销活动批量】门店:" & sNo & "收款机:" & sSkj & "收款员:" & sSky & "票号:" & svouchers_id_list & "销售日:" & sTakeny & "收款机日期:" & sTaken & " " & sSpot & "收款机信息:" & sVipInfo
                WriteFile_user("【活动】", "=============================撤销活动批量开始=========================", "APP")
                WriteFile_user("【活动】", "Xs_Tag:" & sXs_tag, "APP")
                mydb.OpenDBConnection()

                Dim Input_Para As String = ""
                Tools.MakeSqlserverProcPara(Input_Para, "@svoucher_id_List", "varchar", svouchers_id_list, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sNo1", "varchar", sNo, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sSkj", "varchar", sSkj, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sSky", "varchar", sSky, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sMode", "varchar", sCK, False)
                ' @sDate and @sTime come from this server's clock at call time, not from the
                ' request. @sUserId joins fields 1, 2 and 3 with underscores; 01, 02 and A give
                ' 01_02_A.
                Tools.MakeSqlserverProcPara(Input_Para, "@sDate", "varchar", Format(Date.Now(), "yyyy-MM-dd"), False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sTime", "varchar", Format(Date.Now(), "HH:mm:ss"), False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sUserId", "varchar", sNo & "_" & sSkj & "_" & sSky, False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sInfo", "varchar", "", False)
                Tools.MakeSqlserverProcPara(Input_Para, "@sReturn", "varchar", "", True)
                bReturn = Tools.RunProc("AD_Canc_Use_PL", Input_Para, mydb.Connection)

                dt = ZipDbClass.DSClass.UnZipDataSet(bReturn)
                sReturnValue = Tools.getProcReturnValue(dt, "@sReturn")
                WriteFile_user("【活动】", "【活动】服务器数据库Check结束:结果  " & sReturnValue, "APP")
                Return System.Text.Encoding.Default.GetBytes(sReturnValue)


            Catch ex As Exception
                sReturnValue = "ERR:【撤销活动批量】系统发生错误->" & ex.Message
                If ex.InnerException IsNot Nothing Then
                    sReturnValue = sReturnValue & vbCrLf & ex.InnerException.Message
                End If
                Return (System.Text.Encoding.Default.GetBytes(sReturnValue))
            Finally

                WriteFile_user("【活动】", "=============================撤销活动结束=========================", "APP")
                mydb.Dispose()
                mydb = Nothing
                ' dt stays Nothing when the failure came before UnZipDataSet, hence the check. It
                ' is disposed only after the returned bytes were already built from it.
                If dt IsNot Nothing Then
                    dt.Dispose()
                    dt = Nothing
                End If
            End Try
        End Function
    End Class
End Namespace
