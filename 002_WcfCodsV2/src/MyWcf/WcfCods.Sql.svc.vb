Imports System.ServiceModel
Imports System.ServiceModel.Activation
Imports System.Xml.Serialization
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Transactions
Imports WcfClientClass


Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary


Namespace MyWcf
    Partial Public Class WcfCods
        Implements WcfClientClass.IService1, IDisposable

        '设置属性值的过程
        Private Sub SetItemValue(ByVal obj As Object, ByVal sName As String, ByVal sValue As Object)
            '获取对应的属性
            Dim pi As System.Reflection.PropertyInfo = obj.GetType().GetProperty(sName, System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)
            ' The lookup ignores case and only sees public instance properties, so sName "SPNO"
            ' finds a property named Spno. When no property matches, the method does nothing and
            ' raises no error.
            If pi Is Nothing Then
            Else
                ' GetValue returns Object, and the assignment converts it to TableInfo.InfoBase. A
                ' property of another type raises InvalidCastException here. A property that
                ' currently holds Nothing fails on the next line, because the new value is written
                ' into the object the property holds, not into the property itself.
                Dim tmp As TableInfo.InfoBase = pi.GetValue(obj, Nothing)
                tmp.value = sValue
            End If
        End Sub

        '返回DataTable
        Public Function GetDataTable(ByVal sSql As String) As System.Data.DataTable
            ' Each call builds its own DbHelper, so no helper state is shared between service
            ' calls.
            Dim myDb As New DbHelper
            Try
                ' Any exception from the query is swallowed without logging, and the caller only
                ' receives Nothing. Callers must test for Nothing before reading Rows.
                Return myDb.GetDataTable(sSql)
            Catch ex As Exception
                Return Nothing
            Finally
                ' Clearing the local only drops the reference; nothing is disposed or closed here.
                myDb = Nothing
            End Try
        End Function

        '返回DataSet
        Public Function GetDataSet(ByVal sSql As String, ByVal sTableNames As String()) As System.Data.DataSet
            Dim myDb As New DbHelper
            Try
                ' sTableNames is passed through to DbHelper.GetDataSet unchanged, so its order is
                ' whatever that method expects for the result sets.
                Return myDb.GetDataSet(sSql, sTableNames)
            Catch ex As Exception
                ' The outer message is logged, then the inner one when present, both under the
                ' "APP" log with a method-name prefix. The same two-line logging pattern is used
                ' by the wrappers below.
                WriteFile("GetDataSet:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("GetDataSet:" & ex.InnerException.Message, "APP")
                Return Nothing
            Finally
                myDb = Nothing
            End Try
        End Function

        '执行SQL语句
        Public Sub RunSqlIud(ByVal sSql As String)
            Dim myDb As New DbHelper
            Try
                ' Unlike the query wrappers, this one logs and then rethrows, so a failed insert,
                ' update or delete reaches the WCF caller as a fault rather than a silent Nothing.
                myDb.RunSqlIud(sSql)
            Catch ex As Exception
                WriteFile("RunSqlIud:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("RunSqlIud:" & ex.InnerException.Message, "APP")
                Throw
            Finally
            End Try
        End Sub

        '执行SQL语句到一行一列
        Public Function RunOneOneValue(ByVal sSql As String, Optional ByVal sMode As String = "V") As String
            Dim myDb As New DbHelper
            Try
                ' sMode defaults to "V" and is forwarded unchanged. On failure the caller gets
                ' Nothing rather than an empty string.
                Return myDb.RunOneOne(sSql, sMode)
            Catch ex As Exception
                WriteFile("RunOneOneValue:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("RunOneOneValue:" & ex.InnerException.Message, "APP")
                Return Nothing
            Finally
            End Try
        End Function

        '执行SQL语句返回1行多列
        Public Function RunOneMoreValue(ByVal sSql As String, Optional ByVal sMode As String = "V") As String
            Dim myDb As New DbHelper
            Try
                ' Delegates to DbHelper.RunOneOneS with the same mode flag. Errors are logged and
                ' turn into Nothing.
                Return myDb.RunOneOneS(sSql, sMode)
            Catch ex As Exception
                WriteFile("RunOneMoreValue:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("RunOneMoreValue:" & ex.InnerException.Message, "APP")
                Return Nothing
            Finally

            End Try
        End Function

        '查询SQL不存在则执行记录;SQL执行出现异常则返回"N"，否则执行是否存在的SQL语句。
        Public Function CheckAndRun_Wcf(ByVal sSqlCheck As String, ByVal sSqlHaveRun As String, ByVal sSqlNoHaveRun As String) As Boolean
            Dim myDb As New DbHelper
            Try
                ' The boolean comes straight from DbHelper.CheckAndRun. An exception is logged and
                ' reported as False, so False covers both "failed" and whatever False means to
                ' that helper.
                Return myDb.CheckAndRun(sSqlCheck, sSqlHaveRun, sSqlNoHaveRun)
            Catch ex As Exception
                WriteFile("CheckAndRun_Wcf:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("CheckAndRun_Wcf:" & ex.InnerException.Message, "APP")
                Return False
            Finally
            End Try
        End Function

        '查询数据表SQL不存在则执行记录;数据表SQL执行出现异常则返回"N"，否则执行数据表是否存在的SQL语句。
        Public Function CheckAndRunMore_Wcf(ByVal dTableBytes As Byte()) As Boolean
            ' The argument is a gzip-compressed BinaryFormatter DataTable, the format ZipDataTable
            ' produces. Decoding happens before the Try, but GetDataTableByBytes never throws and
            ' yields Nothing on bad input.
            Dim dTable As System.Data.DataTable = GetDataTableByBytes(dTableBytes)
            Dim myDb As New DbHelper
            Try
                Return myDb.CheckAndRunMore(dTable)
            Catch ex As Exception
                WriteFile("CheckAndRunMore_Wcf:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("CheckAndRunMore_Wcf:" & ex.InnerException.Message, "APP")
                Return False
            Finally
            End Try
        End Function

        '顺序的执行数据表里的所有SQL，只要当中有一个失败则返回False.说明:数据表必须存在字段Sql
        Public Function RunSqlMore_Wcf(ByVal dTableBytes As Byte()) As Boolean
            Dim dTable As System.Data.DataTable = GetDataTableByBytes(dTableBytes)
            Dim myDb As New DbHelper
            Try
                ' The table is expected to carry a column named Sql. DbHelper.RunSqlMore decides
                ' the execution order and the stop rule.
                Return myDb.RunSqlMore(dTable)
            Catch ex As Exception
                WriteFile("RunSqlMore_Wcf:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("RunSqlMore_Wcf:" & ex.InnerException.Message, "APP")
                Return False
            Finally
                ' The decoded table is disposed whether the run succeeded or not, since it only
                ' lives for this call.
                If (Not dTable Is Nothing) Then dTable.Dispose() : dTable = Nothing
            End Try
        End Function

        '获取判单实例该单据的商品
        Public Function GetPdInstSpxx_Wcf(ByVal iWs As Int16, ByVal sIfBc As String, ByVal sValue As String, _
                                          ByVal sNy As String, ByVal sBz As String, ByVal sNo1 As String, ByVal sSkj As String, ByVal sSky As String, ByVal nPdsl As Decimal) As Byte()
            ' One Mydb connection is opened below and handed to every private helper. The stored
            ' procedures and queries of this call therefore all run on the same connection, which
            ' the Finally closes.
            Dim myDb As New Mydb

            ' Date and time are captured as strings in yyyy-MM-dd and HH:mm:ss form. The BETWEEN
            ' checks against ny1/ny2 and time1/time2 then compare these text values directly.
            Dim sDate As String = Format(Date.Now, "yyyy-MM-dd")
            Dim sTime As String = Format(Date.Now, "HH:mm:ss")
            Dim sSql As String
            Dim sIf As String = "N"

            ' The placeholders are filled with parameter names, not values, so only @-parameters
            ' reach the SQL text.
            sSql = "SELECT 'Y' FROM allowpdinst WHERE no1={0} AND {1} BETWEEN ny1 AND ny2 AND {2} BETWEEN time1 and time2"
            Try
                ' The connection must be open before RunOneOne and the other helpers run, because
                ' none of them open it themselves.
                myDb.OpenDBConnection()

                sSql = String.Format(sSql, "@sNo1", "@sDate", "@sTime")
                ' Each value is non-Nothing: If(sNo1, "") swaps a missing store number for an
                ' empty string. RunOneOne returns "" on no row or on error, so anything but "Y"
                ' means not allowed.
                sIf = RunOneOne(sSql, "V", myDb.Connection, New SqlParameter("@sNo1", If(sNo1, "")), New SqlParameter("@sDate", sDate), New SqlParameter("@sTime", sTime))
                ' Returns the single byte string "K" instead of a zipped table. The client must
                ' check for these short markers before trying to decompress.
                If sIf <> "Y" Then Return System.Text.Encoding.Default.GetBytes("K")

                '获取sno或者skj或者sky或者tmno等于sValue对应的sno
                Dim sSpno As String
                ' A Nothing result from an exception inside GetMySpnoPos also compares equal to ""
                ' in VB, so both a lookup miss and a lookup failure end in "N".
                sSpno = GetMySpnoPos(iWs, sIfBc, sValue, sBz, sNo1, myDb.Connection)
                If sSpno = "" Then Return System.Text.Encoding.Default.GetBytes("N")

                ' The same column list is read from a different table per sBz. Only the first
                ' matching row is used.
                Dim sSqlC As String = "SELECT top 1 spno,longmc,bz,spgg,dw,jhj,lsj,dssl,mrcs,flno,flno2,gz FROM {0} {1}"
                sSql = sSqlC
                ' sBz is upper-cased, so "a" behaves like "A". Any other value leaves sSql as the
                ' raw template with its {0} {1} markers. That query then errors, GetDataTable logs
                ' it and returns Nothing, and the outer Catch ends with an empty byte array.
                Select Case UCase(sBz)
                    Case "A" '总仓
                        sSql = String.Format(sSqlC, "Zsp0", "where no1='ALL_' and spno=@sSpno")
                    Case "S" '书店
                        sSql = String.Format(sSqlC, "Sc0", "where no1=@sNo1 and spno=@sSpno")
                    Case "K" '库房 
                        sSql = String.Format(sSqlC, "zck0", "where kno=@sNo1 and spno=@sSpno")
                End Select

                Dim dTab As System.Data.DataTable
                ' This call binds to the ParamArray overload of GetDataTable. @sNo1 is supplied
                ' even for "A", where the SQL does not reference it.
                dTab = GetDataTable(sSql, myDb.Connection, New SqlParameter("@sNo1", If(sNo1, "")), New SqlParameter("@sSpno", If(sSpno, "")))
                ' An empty result gives the "N" marker, the same as an unknown product number.
                If dTab.Rows.Count <= 0 Then Return System.Text.Encoding.Default.GetBytes("N")

                ' The single product row is pivoted into name/value pairs. For example, column
                ' spno with value 123 becomes a row ("spno", "123"), which gives the client one
                ' uniform two-column shape.
                Dim dTabRet As New System.Data.DataTable
                Dim dRowRet As System.Data.DataRow

                dTabRet.Columns.Add("name", GetType(String))
                dTabRet.Columns.Add("value", GetType(String))
                For Each dCol As System.Data.DataColumn In dTab.Columns
                    dRowRet = dTabRet.NewRow
                    dRowRet("name") = dCol.ColumnName
                    ' DBNull is stored as an empty string, so every value column holds text.
                    dRowRet("value") = IIf(IsDBNull(dTab.Rows(0)(dCol)) = True, "", dTab.Rows(0)(dCol).ToString)
                    dTabRet.Rows.Add(dRowRet)
                Next

                '获取商品的未审核或者在途数量
                Dim nWshSl As Decimal = 0
                ' Any failure in the procedure is rethrown and ends in the outer Catch, so no
                ' count row is appended after a failed lookup.
                nWshSl = GetSpWshSl(sBz, sNo1, sSpno, myDb.Connection)
                dRowRet = dTabRet.NewRow
                dRowRet("name") = "Wshsl"
                dRowRet("value") = nWshSl.ToString
                dTabRet.Rows.Add(dRowRet)
                dTabRet.AcceptChanges()

                ' TableName carries the status to the client. "OK" means the pending quantity is
                ' exactly 0, and any other value, including negatives, gives "WSH".
                If nWshSl = 0 Then
                    dTabRet.TableName = "OK"
                Else
                    dTabRet.TableName = "WSH"
                End If
                ' A stock-count entry is only inserted when nothing is pending. A failing insert
                ' throws, so the caller gets an empty array rather than an "OK" table.
                If dTabRet.TableName = "OK" Then
                    '新增一条实盘数据
                    Call PdInstOneSp(sNy, sBz, sNo1, sSkj, sSky, sSpno, nPdsl, myDb.Connection)
                End If
                ' The status table is serialized and gzipped by ZipDataTable, which returns
                ' Nothing if that step fails.
                Return ZipDataTable(dTabRet)
            Catch ex As Exception
                WriteFile("GetPdInstSpxx_Wcf:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("GetPdInstSpxx_Wcf:" & ex.InnerException.Message, "APP")
                ' Encoding.Default.GetBytes("") yields a zero-length array, which is how errors
                ' are told apart from the "K" and "N" markers.
                Return System.Text.Encoding.Default.GetBytes("")
            Finally
                ' Closes the shared connection on every path, including the early marker returns.
                If Not (myDb Is Nothing) Then myDb.CloseDBConnection()
            End Try
        End Function


#Region "判单实例读取商品 "
        '执行SQL语句到一行一列
        ' "V"原值，"N"代表非空值
        Private Function RunOneOne(ByVal sSql As String, ByVal sMode As String, ByVal dCon As SqlConnection, ByVal ParamArray sParams() As SqlParameter) As String
            Dim sscom As SqlCommand = Nothing
            Dim sRet As String
            Dim mValue As Object
            Try
                ' The caller's connection is used as is, so it must already be open.
                sscom = New SqlCommand(sSql, dCon)
                sscom.CommandType = CommandType.Text
                ' A timeout of 0 lets the scalar query run without a time limit.
                sscom.CommandTimeout = 0
                ' The SqlParameter objects are added to this command. Each call site therefore
                ' builds fresh ones instead of reusing them.
                If sParams IsNot Nothing Then sscom.Parameters.AddRange(sParams)
                mValue = sscom.ExecuteScalar()
                ' Mode "V" maps no row (Nothing) and NULL to an empty string and keeps any other
                ' value as returned.
                If sMode = "V" Then
                    If IsDBNull(mValue) = True Then mValue = ""
                    If IsNothing(mValue) = True Then mValue = ""
                End If
                ' Mode "N" maps no row or NULL to 0 and then formats the value as text.
                If sMode = "N" Then
                    If IsDBNull(mValue) = True Then mValue = 0
                    If IsNothing(mValue) = True Then mValue = 0
                    ' Str puts a leading space before a non-negative number, and Trim strips it.
                    ' For example, 12.5 becomes " 12.5" and then "12.5".
                    mValue = Trim(Str(mValue))
                End If
                ' Assigning the Object to a String converts numbers and other scalars to their
                ' text form.
                sRet = mValue
                If IsNothing(sRet) = True Then sRet = ""
                sscom.Dispose()
                sscom = Nothing
                Return sRet
            Catch ex As Exception
                ' Errors are logged and swallowed, so control falls through to the final Return
                ' "".
                WriteFile("RunOneOne:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("RunOneOne:" & ex.InnerException.Message, "APP")
            Finally
                If Not (sscom Is Nothing) Then sscom.Dispose()
            End Try
            ' Reached only after an exception, which makes a failed query indistinguishable from
            ' an empty result in "V" mode.
            Return ""
        End Function

        '查询Sql,DataAdapter.Fill,然后返回DataTable
        Private Sub GetDataTable(ByVal sSql As String, ByRef dFillTab As System.Data.DataTable, ByVal mCon As SqlConnection)
            ' This overload fills a table the caller already owns. It is not called elsewhere in
            ' this class.
            Dim msda As SqlDataAdapter = Nothing
            Try
                msda = New SqlDataAdapter(sSql, mCon)
                ' Fill appends to whatever rows dFillTab already holds. On an error, the table
                ' keeps any rows loaded before the failure.
                msda.Fill(dFillTab)
                msda.Dispose()
            Catch ex As Exception
                ' The exception is not rethrown, so the caller only sees a possibly empty table.
                WriteFile("GetDataTable:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("GetDataTable:" & ex.InnerException.Message, "APP")
            Finally
                If Not (msda Is Nothing) Then msda.Dispose()
            End Try
        End Sub

        '查询Sql,DataAdapter.Fill,然后返回DataTable
        Private Function GetDataTable(ByVal sSql As String, ByVal mCon As SqlConnection, ByVal ParamArray sParams() As SqlParameter) As System.Data.DataTable
            ' This is the overload that GetPdInstSpxx_Wcf uses.
            Dim msda As SqlDataAdapter = Nothing
            Dim dRet As New System.Data.DataTable
            Try
                msda = New SqlDataAdapter(sSql, mCon)
                ' The parameters are attached to the adapter's SelectCommand, so the SQL text must
                ' name exactly these @-parameters.
                If sParams IsNot Nothing Then msda.SelectCommand.Parameters.AddRange(sParams)
                ' A fixed name of "Table" gives the result a predictable TableName for later
                ' serialization.
                dRet.TableName = "Table"
                msda.Fill(dRet)
                msda.Dispose()
                Return dRet
            Catch ex As Exception
                WriteFile("GetDataTable:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("GetDataTable:" & ex.InnerException.Message, "APP")
            Finally
                If Not (msda Is Nothing) Then msda.Dispose()
            End Try
            ' Reached only after a logged exception. Callers that read Rows directly will then
            ' throw.
            Return Nothing
        End Function

        '获取sno或者skj或者sky或者tmno等于sValue对应的sno
        Private Function GetMySpnoPos(ByVal iWs As Int16, ByVal sIfBc As String, ByVal sValue As String, ByVal sBz As String, ByVal sNo1 As String, _
                                      ByVal mCon As SqlConnection) As String
            Dim comm As SqlCommand = Nothing
            Dim sRet As String
            Try
                ' The stored procedure receives five inputs and fills four outputs. Only @sReturn
                ' is read back, as the product number.
                comm = New SqlCommand("GetMySpnoPos", mCon)
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = 120
                comm.Parameters.Add(New SqlParameter("@iWs", SqlDbType.Int))
                comm.Parameters.Add(New SqlParameter("@sIFbc", SqlDbType.VarChar, 1))
                comm.Parameters.Add(New SqlParameter("@sValue", SqlDbType.VarChar, 50))
                comm.Parameters.Add(New SqlParameter("@sBz", SqlDbType.VarChar, 1))
                comm.Parameters.Add(New SqlParameter("@sno1", SqlDbType.VarChar, 4))
                ' Output parameters need an explicit size. 50 matches the VarChar size of @sValue.
                comm.Parameters.Add(New SqlParameter("@sReturn", SqlDbType.VarChar, 50))
                comm.Parameters("@sReturn").Direction = ParameterDirection.Output
                comm.Parameters.Add(New SqlParameter("@sReturnBz", SqlDbType.VarChar, 50))
                comm.Parameters("@sReturnBz").Direction = ParameterDirection.Output
                comm.Parameters.Add(New SqlParameter("@sReturnTab", SqlDbType.VarChar, 50))
                comm.Parameters("@sReturnTab").Direction = ParameterDirection.Output
                comm.Parameters.Add(New SqlParameter("@sReturnTm", SqlDbType.VarChar, 50))
                comm.Parameters("@sReturnTm").Direction = ParameterDirection.Output

                comm.Parameters("@iWs").Value = iWs
                comm.Parameters("@sIfBc").Value = sIfBc
                comm.Parameters("@sValue").Value = sValue
                comm.Parameters("@sBz").Value = sBz
                comm.Parameters("@sNo1").Value = sNo1
                ' Output parameters are preset to an empty string before execution.
                comm.Parameters("@sReturn").Value = ""
                comm.Parameters("@sReturnBz").Value = ""
                comm.Parameters("@sReturnTab").Value = ""
                comm.Parameters("@sReturnTm").Value = ""

                ' ExecuteNonQuery runs the procedure. Output values can only be read after it
                ' returns.
                comm.ExecuteNonQuery()
                sRet = comm.Parameters("@sReturn").Value
                comm.Dispose()
                comm = Nothing
                If sRet = "" And sRet Is Nothing = True Then sRet = ""
                Return sRet
            Catch ex As Exception
                WriteFile("GetMySpnoPos:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("GetMySpnoPos:" & ex.InnerException.Message, "APP")
            Finally
                If (Not comm Is Nothing) Then
                    comm.Dispose()
                    comm = Nothing
                End If
            End Try
            ' Reached only after a logged exception. The caller treats Nothing the same as an
            ' empty product number.
            Return Nothing
        End Function


        '获取这些商品的未审核数量或者在途数量
        Private Function GetSpWshSl(ByVal sbz As String, ByVal sScno As String, ByVal sSpno As String, ByVal mCon As SqlConnection) As Decimal
            Dim comm As SqlCommand = Nothing
            Dim nRet As Decimal
            nRet = 0
            Try
                ' A single decimal output, @nSl, returns the quantity still unaudited or in
                ' transit for one product.
                comm = New SqlCommand("GetSpWshSl", mCon)
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = 120
                comm.Parameters.Add(New SqlParameter("@sBz", SqlDbType.VarChar, 1))
                comm.Parameters.Add(New SqlParameter("@sScNo", SqlDbType.VarChar, 4))
                comm.Parameters.Add(New SqlParameter("@sSpno", SqlDbType.VarChar, 50))
                ' No precision or scale is set on this Decimal output parameter.
                comm.Parameters.Add(New SqlParameter("@nSl", SqlDbType.Decimal))

                comm.Parameters("@nSl").Direction = ParameterDirection.Output


                comm.Parameters("@sBz").Value = sbz
                comm.Parameters("@sScNo").Value = sScno
                comm.Parameters("@sSpno").Value = sSpno
                comm.Parameters("@nsL").Value = 0

                comm.ExecuteNonQuery()
                ' The output is read after the procedure finishes.
                nRet = comm.Parameters("@nsl").Value
                comm.Dispose()
                comm = Nothing
                nRet = IIf(IsDBNull(nRet) = True, 0, nRet)
                Return nRet
            Catch ex As Exception
                WriteFile("GetSpWshSl:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("GetSpWshSl:" & ex.InnerException.Message, "APP")
                ' Unlike the lookup helpers, this one rethrows, so GetPdInstSpxx_Wcf never treats
                ' a failed count as zero.
                Throw
            Finally
                If (Not comm Is Nothing) Then
                    comm.Dispose()
                    comm = Nothing
                End If
            End Try
        End Function

        '判单时单商品动态新增
        Private Sub PdInstOneSp(ByVal sNy As String, ByVal sbz As String, ByVal sScno As String, ByVal sSkj As String, ByVal sSky As String, _
                                ByVal sSpno As String, ByVal nPdsl As Decimal, ByVal mCon As SqlConnection)
            Dim comm As SqlCommand = Nothing
            Try
                ' Inserts one stock-count line for the product through the PdInstOneSp procedure.
                ' It returns nothing to the caller.
                comm = New SqlCommand("PdInstOneSp", mCon)
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = 120
                comm.Parameters.Add(New SqlParameter("@sNy", SqlDbType.VarChar, 10))
                comm.Parameters.Add(New SqlParameter("@sBz", SqlDbType.VarChar, 3))
                comm.Parameters.Add(New SqlParameter("@sScNo", SqlDbType.VarChar, 4))
                comm.Parameters.Add(New SqlParameter("@sSkj", SqlDbType.VarChar, 10))
                comm.Parameters.Add(New SqlParameter("@sSky", SqlDbType.VarChar, 10))
                comm.Parameters.Add(New SqlParameter("@sSpno", SqlDbType.VarChar, 50))
                ' @nPdsl carries the counted quantity passed by the client unchanged.
                comm.Parameters.Add(New SqlParameter("@nPdsl", SqlDbType.Decimal))


                comm.Parameters("@sNy").Value = sNy
                comm.Parameters("@sBz").Value = sbz
                comm.Parameters("@sScNo").Value = sScno
                comm.Parameters("@sSkj").Value = sSkj
                comm.Parameters("@sSky").Value = sSky
                comm.Parameters("@sSpno").Value = sSpno
                comm.Parameters("@nPdsl").Value = nPdsl

                ' Only runs after GetPdInstSpxx_Wcf has seen a pending quantity of 0.
                comm.ExecuteNonQuery()

                comm = Nothing
            Catch ex As Exception
                WriteFile("PdInstOneSp:" & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("PdInstOneSp:" & ex.InnerException.Message, "APP")
                ' Rethrown so the outer method returns an empty array rather than a success table.
                Throw
            Finally
                If (Not comm Is Nothing) Then
                    comm.Dispose()
                    comm = Nothing
                End If
            End Try
        End Sub

        '压缩Datatable
        Private Function ZipDataTable(ByVal dTab As System.Data.DataTable) As Byte()
            ' The result is a BinaryFormatter image of the table compressed with gzip.
            ' GetDataTableByBytes reverses exactly these two steps.
            Dim stream As New MemoryStream
            Dim BytsBack() As Byte = Nothing

            Try
                ' The binary remoting format makes the DataTable serialize its data compactly
                ' instead of as XML.
                dTab.RemotingFormat = SerializationFormat.Binary
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(stream, dTab)
                Dim Int32 As Integer
                Dim b() As Byte

                Dim dStrm As MemoryStream
                Dim dGzStream As System.IO.Compression.GZipStream

                '先压缩
                b = stream.ToArray()
                ' The whole serialized buffer is written to the gzip stream in a single Write.
                Int32 = CInt(b.Length)
                dStrm = New MemoryStream
                ' leaveOpen True keeps dStrm usable after the gzip stream is closed. Closing the
                ' gzip stream first is what flushes the final compressed block.
                dGzStream = New System.IO.Compression.GZipStream(dStrm, System.IO.Compression.CompressionMode.Compress, True)
                dGzStream.Write(b, 0, Int32)
                dGzStream.Close()
                stream.Close()
                ' MemoryStream.ToArray still returns the contents after Close, so reading them
                ' here works.
                dStrm.Close()
                BytsBack = dStrm.ToArray()
                Return BytsBack
            Catch ex As Exception
                WriteFile("【ZipDataTable】" & vbCrLf & ex.Message, "APP")
                If Not (ex.InnerException Is Nothing) Then WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message, "APP")
            End Try
            ' Still Nothing when serialization or compression failed.
            Return BytsBack
        End Function

        '提交数据到内存表
        Private Function GetDataTableByBytes(ByVal Gzd() As Byte) As System.Data.DataTable
            ' Decompresses a gzip byte array and deserializes a DataTable from it. Any failure,
            ' including a Nothing or corrupt input, returns Nothing without logging.
            Dim GzdStrmZip As IO.MemoryStream = Nothing
            Dim GzDecompress As System.IO.Compression.GZipStream = Nothing
            Dim GzdStrm As IO.MemoryStream = Nothing
            Dim RtByt() As Byte = Nothing
            Dim sStream As IO.MemoryStream = Nothing
            Dim objValue As Object = Nothing
            Dim Formatter2 As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim dTable As DataTable = Nothing
            Dim i As Integer
            Try
                GzdStrmZip = New IO.MemoryStream
                ' The input is copied into a stream, then rewound to position 0 so decompression
                ' starts at the first byte.
                GzdStrmZip.Write(Gzd, 0, Gzd.Length)
                GzdStrmZip.Position = 0
                ' leaveOpen True leaves GzdStrmZip to be closed separately below.
                GzDecompress = New System.IO.Compression.GZipStream(GzdStrmZip, System.IO.Compression.CompressionMode.Decompress, True)

                sStream = New IO.MemoryStream
                ' VB array bounds are inclusive, so this buffer holds 4097 bytes.
                RtByt = New Byte(4096) {}
                i = -1
                i = GzDecompress.Read(RtByt, 0, RtByt.Length)
                ' Read returns 0 at the end of the compressed data. Each chunk is appended until
                ' then, so any input size is handled.
                While i > 0
                    sStream.Write(RtByt, 0, i)
                    i = GzDecompress.Read(RtByt, 0, RtByt.Length)
                End While
                GzDecompress.Close()
                Dim b() As Byte = sStream.ToArray
                sStream.Close()
                GzdStrmZip.Close()

                sStream = New IO.MemoryStream(b)
                Formatter2 = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ' Type names in the stream are resolved through UnZipTableBinder during
                ' deserialization.
                Formatter2.Binder = New UnZipTableBinder()
                objValue = Formatter2.Deserialize(sStream)

                ' DirectCast throws if the payload holds anything but a DataTable. That exception
                ' is caught and turned into Nothing.
                dTable = DirectCast(objValue, DataTable)
                Return dTable
            Catch ex As Exception
                ' Returns Nothing without logging. The Wcf wrappers then pass that Nothing on to
                ' DbHelper.
                Return Nothing
            Finally
            End Try
        End Function


        ''' <summary>
        ''' Compresses the given DataSet with the same BinaryFormatter plus gzip steps as
        ''' GetGzipBydataSet. sSql and sTablenames do not affect the output.
        ''' </summary>
        Public Function GetZipSDataSet(ByVal dSet As System.Data.DataSet, ByVal sSql As String, ByVal sTablenames() As String) As Byte()
            Dim stream As New MemoryStream
            Dim BytsBack() As Byte = Nothing
            Try
                ' Setting this property changes the caller's DataSet object itself, not a copy.
                dSet.RemotingFormat = SerializationFormat.Binary
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(stream, dSet)
                Dim Int32 As Integer
                Dim b() As Byte

                Dim dStrm As MemoryStream
                Dim dGzStream As System.IO.Compression.GZipStream

                '先压缩
                b = stream.ToArray()
                Int32 = CInt(b.Length)
                dStrm = New MemoryStream
                ' The gzip stream is closed before ToArray so the last compressed block is
                ' written.
                dGzStream = New System.IO.Compression.GZipStream(dStrm, System.IO.Compression.CompressionMode.Compress, True)
                dGzStream.Write(b, 0, Int32)
                dGzStream.Close()
                stream.Close()
                dStrm.Close()
                BytsBack = dStrm.ToArray()
                Return BytsBack

            Catch ex As Exception
                ' Errors return Nothing without being logged.
                Return Nothing

            End Try
        End Function

        '压缩DataSet
        Public Function GetGzipBydataSet(ByVal dSet As System.Data.DataSet) As Byte()
            ' Serializes a DataSet in binary remoting format and gzips it. This is the DataSet
            ' counterpart of ZipDataTable.
            Dim stream As New MemoryStream
            Dim BytsBack() As Byte = Nothing
            Try
                ' The binary remoting format applies to the DataSet and the tables it contains.
                dSet.RemotingFormat = SerializationFormat.Binary
                Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                formatter.Serialize(stream, dSet)
                Dim Int32 As Integer
                Dim b() As Byte

                Dim dStrm As MemoryStream
                Dim dGzStream As System.IO.Compression.GZipStream

                '先压缩
                b = stream.ToArray()
                Int32 = CInt(b.Length)
                dStrm = New MemoryStream
                dGzStream = New System.IO.Compression.GZipStream(dStrm, System.IO.Compression.CompressionMode.Compress, True)
                dGzStream.Write(b, 0, Int32)
                dGzStream.Close()
                stream.Close()
                dStrm.Close()
                BytsBack = dStrm.ToArray()
                Return BytsBack
            Catch ex As Exception
                ' Unlike ZipDataTable, a failure here is not logged.
                Return Nothing

            End Try
        End Function


#End Region
    End Class
End Namespace
