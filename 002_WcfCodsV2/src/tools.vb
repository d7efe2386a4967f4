' Shared helpers for a WCF data service: JSON conversion through Newtonsoft.Json and
' DataContractJsonSerializer, running SQL Server stored procedures, HTTP GET/POST calls, MD5
' hashing and random string generation. The stored procedure path is the most connected one.
' MakeSqlserverProcPara builds a "name:type[:direction]=value;" string, RunProc turns it into
' SqlParameters through GetSqlPara, and RunProc returns a byte array from DSClass.ZipDataSet.
' getProcReturnValue reads output and return values back from that array or from the DataSet. The
' other helpers are independent and keep no shared state.
Imports System.IO
Imports System.Text
Imports System.Net
Imports Newtonsoft.Json
Imports System.Reflection
Imports System.Runtime.Serialization.Json
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Net.Configuration
Imports ZipDbClass


Module Tools
    ''' <summary>
    ''' Left-pads sString with sBc until nNum is reached, for example AutoBh("42", "0", 5) gives
    ''' "00042". If the length already reaches nNum, the loop does not run and the text is returned
    ''' as is. A multi-character sBc is prepended whole on each pass, so the result can be longer
    ''' than nNum.
    ''' </summary>
    Public Function AutoBh(sString As String, sBc As String, nNum As Int16) As String
        ' Len of Nothing is 0 in VB, so a Nothing input makes the loop run the full nNum times.
        Dim dLen As Int16 = Len(sString), y As Integer, sTemp As String
        If IsDBNull(sString) Or sString Is Nothing Then
            sTemp = ""
        Else
            sTemp = sString
        End If
        sTemp = sString
        For y = 1 To nNum - dLen
            sTemp = sBc & sTemp
        Next
        Return sTemp
    End Function

    Public Function object_To_Json(oObj As Object) As String

        Return JsonConvert.SerializeObject(oObj)

    End Function

    Public Function Json_To_Object(sJson As String, type As Type) As Object

        Return JsonConvert.DeserializeObject(sJson, type)

    End Function

    '对象 转成 字符串反序列化  LoadJson -> ToJson  
    Public Function Deserialize(ByVal jsonText As String, ByVal valueType As Type) As Object
        ' These settings are the same as in Serialize: null members are skipped, JSON members with
        ' no matching property are ignored, and existing collections are replaced instead of
        ' appended to.
        Dim serializer As New JsonSerializer()
        serializer.NullValueHandling = NullValueHandling.Ignore
        serializer.ObjectCreationHandling = ObjectCreationHandling.Replace
        serializer.MissingMemberHandling = MissingMemberHandling.Ignore
        serializer.ReferenceLoopHandling = ReferenceLoopHandling.Ignore

        Dim sr As New StringReader(jsonText)
        Dim jsonReader As New JsonTextReader(sr)

        Dim result As Object = serializer.Deserialize(jsonReader, valueType)

        jsonReader.Close()

        Return result
    End Function

    '对象:Object 转成 字符串序列化  ToJson  Object -> String
    Public Function Serialize(ByVal value As Object, Optional dJsonOutput As Boolean = False) As String
        ' Calling GetType on Nothing throws a NullReferenceException, so value must not be
        ' Nothing.
        Dim type As Type = value.GetType()
        Dim serializer As JsonSerializer = New JsonSerializer()
        serializer.NullValueHandling = NullValueHandling.Ignore
        serializer.ObjectCreationHandling = ObjectCreationHandling.Replace
        serializer.MissingMemberHandling = MissingMemberHandling.Ignore
        serializer.ReferenceLoopHandling = ReferenceLoopHandling.Ignore

        ' The comparisons use Is on the exact runtime type, so a subclass of DataTable or DataSet
        ' does not get the converter.
        If type Is GetType(DataRow) Then
            serializer.Converters.Add(New DataRowConverter())
        ElseIf type Is GetType(DataTable) Then
            serializer.Converters.Add(New DataTableConverter())
        ElseIf type Is GetType(DataSet) Then
            serializer.Converters.Add(New DataSetConverter())
        End If

        Dim sw = New StringWriter()
        Dim writer = New JsonTextWriter(sw)
        If dJsonOutput Then
            writer.Formatting = Formatting.Indented
        Else
            writer.Formatting = Formatting.None
        End If
        ' The string is read from the StringWriter before the writers are closed, so it holds all
        ' the output the serializer wrote.
        writer.QuoteChar = """"c

        serializer.Serialize(writer, value)

        Dim sRr = sw.ToString()

        writer.Close()
        sw.Close()

        Return sRr
    End Function

    ''' <summary>
    ''' Parses "name:type[:direction]=value" entries separated by ";" into SqlParameters. Blank
    ''' entries are skipped, so a trailing ";" from MakeSqlserverProcPara does no harm. Any ";"
    ''' inside a value splits the entry.
    ''' </summary>
    Private Function GetSqlPara(sParaList As String) As IList(Of SqlParameter)
        Dim ofator As New List(Of SqlParameter), oneFactor As SqlParameter = Nothing
        Dim oList As String() = sParaList.Split(";")
        Dim oneOList As String = ""
        Dim oneP As String = ""
        Dim oneV As String = ""
        Dim oneVJ As String = ""
        Dim oneVL As String = ""
        Dim oneOCZ As String = ""
        Try
            For Each oneOList In oList

                oneOCZ = ""

                If oneOList.Trim <> "" Then

                    ' The outputs are used as follows: oneVJ becomes the parameter value, oneP the
                    ' name, and oneVL the type text.
                    Call Acctools.GetPv(oneOList, oneV, oneVJ, "=")
                    Call Acctools.GetPvM(oneV, oneP, oneVL)

                    ' For a type text such as "varchar:Output", the part after the first colon
                    ' becomes the direction and "varchar" stays as the type. Any third segment is
                    ' ignored.
                    If oneVL.Split(":").Length > 1 Then
                        oneOCZ = oneVL.Split(":")(1)
                        oneVL = oneVL.Split(":")(0)
                    End If

                    oneFactor = New SqlParameter()
                    ' NUMERIC has no SqlDbType member of that name, so it is mapped to Decimal.
                    ' Other names are parsed without regard to case, and an unknown name falls
                    ' back to VarChar.
                    If UCase(oneVL) = "NUMERIC" Then
                        oneFactor.SqlDbType = SqlDbType.Decimal
                    Else
                        Try
                            oneFactor.SqlDbType = [Enum].Parse(GetType(SqlDbType), oneVL, True)
                        Catch ex As Exception
                            oneFactor.SqlDbType = SqlDbType.VarChar
                        End Try
                    End If

                    ' The same size applies to every parameter, whatever its type. This gives
                    ' output parameters room for their returned values.
                    oneFactor.Size = 10000

                    oneFactor.ParameterName = oneP
                    ' An empty or unrecognised direction matches no case, so the parameter keeps
                    ' its default direction of Input.
                    Select Case UCase(oneOCZ)
                        Case "IN", "INPUT", "I"
                            oneFactor.Direction = ParameterDirection.Input

                        Case "OUTPUT", "OUT", "O"
                            oneFactor.Direction = ParameterDirection.Output

                        Case "IN_OUT", "INOUT", "INPUTOUTPUT", "INPUTOUTPPUT", "IO"
                            oneFactor.Direction = ParameterDirection.InputOutput

                        Case "RETURN", "RETURNVALUE", "VALUE"
                            oneFactor.Direction = ParameterDirection.ReturnValue

                    End Select

                    ' These marker strings, compared without regard to case, send a database NULL.
                    ' Any other text, including an empty one, is passed as a string value.
                    Select Case UCase(oneVJ)
                        Case "IS NULL", "DBNULL", "@NULL@", "SQLNULL", "PARANULL", "'NULL'"
                            oneFactor.SqlValue = System.DBNull.Value
                        Case Else
                            oneFactor.SqlValue = oneVJ
                    End Select

                    ofator.Add(oneFactor)
                End If
            Next

        Catch ex As Exception
            ' Any failure while parsing is rethrown as an ApplicationException with the same
            ' message and the original as its inner exception.
            Throw New ApplicationException(ex.Message, ex)
        End Try

        Return ofator
    End Function

    '参数: ProcName;Para1:varchar=A;Para2:varchar=B
    '返回值,Wcf序列化byte类型,示例: Dim reByte As Byte() = Tools.RunProc("XXX", "@Name:varchar=Value", oSqlconn)
    '包含output和return
    Public Function RunProc(sProcName As String, sParaListString As String, oSqlConnection As SqlConnection) As Byte()

        Dim oMD = New SqlCommand()
        Dim oAdapter As SqlDataAdapter = Nothing
        Dim oDset As DataSet = Nothing
        Dim oFator As IList(Of SqlParameter)
        Dim reByte As Byte() = Nothing

        Try
            oMD = New SqlCommand()
            ' A CommandTimeout of 0 means the command waits without limit for the procedure to
            ' finish.
            oMD.CommandTimeout = 0
            oMD.CommandText = sProcName
            oMD.CommandType = CommandType.StoredProcedure
            oMD.Connection = oSqlConnection


            If Not sParaListString Is Nothing Then
                If sParaListString.Trim() <> "" Then
                    oFator = GetSqlPara(sParaListString)
                    For Each item In oFator
                        oMD.Parameters.Add(item)
                    Next
                End If

            End If

            oAdapter = New SqlDataAdapter(oMD)
            oDset = New DataSet("ProcDset")
            ' Fill opens the connection if it is closed and restores its earlier state afterwards.
            ' Every result set becomes a table in oDset.
            oAdapter.Fill(oDset)

            ' The ReturnValues table is added after Fill, because output and return values are
            ' only filled in once the result sets have been read. getProcReturnValue looks this
            ' table up by name.
            Dim oretTable As DataTable = New DataTable("ReturnValues")
            oretTable.Columns.Add("key", GetType(String))
            oretTable.Columns.Add("value", GetType(String))

            oDset.Tables.Add(oretTable)
            Dim svValue As String = ""
            For Each oPara As SqlParameter In oMD.Parameters
                If oPara.Direction = ParameterDirection.InputOutput _
                Or oPara.Direction = ParameterDirection.Output _
                Or oPara.Direction = ParameterDirection.ReturnValue Then

                    svValue = ""
                    ' A DBNull value turns into "" through ToString, so NULL outputs and empty
                    ' outputs cannot be told apart.
                    If Not oPara.Value Is Nothing Then
                        svValue = oPara.Value.ToString
                    End If
                    ' Rows are added in parameter order, so the first output, in-out or return
                    ' parameter in the string becomes row 0.
                    oretTable.Rows.Add(oPara.ParameterName, svValue)
                End If
            Next
            ' The DataSet is converted to bytes before the Finally block disposes it.
            reByte = DSClass.ZipDataSet(oDset)

            Return reByte
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
            If Not oAdapter Is Nothing Then oAdapter.Dispose()
            If Not oMD Is Nothing Then
                oMD.Dispose()
                oMD = Nothing
            End If
            If Not oDset Is Nothing Then
                oDset.Dispose()
                oDset = Nothing
            End If
        End Try

    End Function

    Public Function getProcReturnValue(ofromDataSet As DataSet, Optional sReturnName As String = "") As String
        Dim oDr As DataRow(), sreturnValue As String
        ' Throws if the DataSet has no ReturnValues table, so the DataSet is expected to come from
        ' RunProc.
        If ofromDataSet.Tables("ReturnValues").Rows.Count <= 0 Then Return ""
        ' With no name given, the first row is returned, which is the first output-type parameter
        ' RunProc found.
        If sReturnName = "" Then
            Return ofromDataSet.Tables("ReturnValues").Rows(0).Item("value").ToString
        Else

            ' Single quotes are doubled so the name stays a valid literal in the Select filter.
            ' The key must be the full parameter name, including any "@" it was given.
            oDr = ofromDataSet.Tables("ReturnValues").Select("key='" + Replace(sReturnName, "'", "''") + "'")
            If oDr.Length <= 0 Then Return ""
            Return oDr(0)("value")
        End If


    End Function

    Public Function getProcReturnValue(oByte As Byte(), Optional sReturnName As String = "") As String
        Dim sreturnValue As String = "", ofromDataSet As DataSet

        ' Restores the DataSet from RunProc's bytes with DSClass.UnZipDataSet and then uses the
        ' DataSet overload.
        ofromDataSet = DSClass.UnZipDataSet(oByte)
        Return getProcReturnValue(ofromDataSet, sReturnName)


    End Function

    '制作Wcf Sqlserver数据库操作Para的帮助函数
    Public Sub MakeSqlserverProcPara(ByRef sPara As String, sParaName As String, sType As String, sValue As String, Optional dOutput As Boolean = False)
        ' Appends one entry in the format GetSqlPara reads. For example ("@Id", "int", "5", True)
        ' adds "@Id:int:Output=5;".
        sPara += sParaName + ":" + sType + IIf(dOutput, ":Output", "") + "=" + sValue + ";"
    End Sub

    '=================因为字符串前端加密方式,直接传字符串文本到Wcf 存储过程反序出错解决方案,用设置对象属性值======
    Public Sub set_Property_Value(oObject As Object, sName As String, oValue As Object)
        ' The match ignores case and only looks at public instance properties. An unknown name
        ' makes the method return without doing anything.
        Dim prpInfo = oObject.GetType().GetProperty(sName, BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public)
        If prpInfo Is Nothing Then
            Exit Sub
        End If

        ' SetValue throws if oValue cannot be assigned to the property type, because no conversion
        ' is done here.
        prpInfo.SetValue(oObject, oValue, Nothing)
    End Sub

    Public Function SetAllowUnsafeHeaderParsing20(useUnsafe As Boolean) As Boolean
        'Get a reference to .NET Framework configuration assembly.  
        Dim aNetAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(SettingsSection))
        If aNetAssembly IsNot Nothing Then
            ' SettingsSectionInternal is an internal type of System.Net, so it can only be reached
            ' by name through reflection. Each step returns False if the member is not found.
            Dim aSectionType As Type = aNetAssembly.[GetType]("System.Net.Configuration.SettingsSectionInternal")
            If aSectionType IsNot Nothing Then
                ' The static non-public Section property is read with no arguments to get the live
                ' settings object whose field is then changed.
                Dim aConfigObj As Object = aSectionType.InvokeMember("Section", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.GetProperty, Nothing, Nothing,
                   New Object(-1) {})
                If aConfigObj IsNot Nothing Then
                    'Get the information for UnsafeHeaderParsing attribute.  
                    Dim aUseUnsafeHeaderParsing As FieldInfo = aSectionType.GetField("useUnsafeHeaderParsing", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If aUseUnsafeHeaderParsing IsNot Nothing Then
                        'Set UseUnsafeHeaderParsing system property.  
                        aUseUnsafeHeaderParsing.SetValue(aConfigObj, useUnsafe)
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    '获取url请求返回的数据  
    Public Function GetUrlData(sUrl As String, sData As String) As String

        ' sData is added after "?" as given, so the caller must supply it already URL-encoded.
        Dim myRequest As HttpWebRequest = HttpWebRequest.Create(sUrl & "?" & sData)

        Dim myResponse As HttpWebResponse = Nothing
        Dim oIoStream As Stream = Nothing
        Dim oIoReader As StreamReader = Nothing
        ' The timeout is in milliseconds, here 20 seconds.
        myRequest.Timeout = 20000
        Dim reStr As String
        Try
            myResponse = myRequest.GetResponse()
            oIoStream = myResponse.GetResponseStream
            oIoReader = New StreamReader(oIoStream)
            reStr = oIoReader.ReadToEnd()
            Return reStr
        Catch ex As Exception
            ' Errors are written to the "APP" log through Acctools.WriteFile, together with the
            ' inner exception message if there is one.
            Acctools.WriteFile("【GetUrlData】" + vbCrLf + ex.Message, "APP")
            If ex.InnerException IsNot Nothing Then
                Acctools.WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")
            End If

            ' On failure the exception goes on to the caller, which reports it (vouchers: GET_DATA).
            Throw
        Finally
            If Not myRequest Is Nothing Then
                myRequest = Nothing
            End If
            If Not oIoReader Is Nothing Then
                oIoReader.Close()
            End If
            If Not myResponse Is Nothing Then
                myResponse.Close()
            End If
        End Try


    End Function

    Public Function PostUrlData(sUrl As String, sData As String) As String
        Dim request As HttpWebRequest = DirectCast(HttpWebRequest.Create(sUrl), HttpWebRequest)
        request.Method = "POST"

        ' The body is sent as UTF-8 bytes, and ContentLength is set to the byte count before
        ' GetRequestStream is called.
        Dim data As Byte() = Encoding.UTF8.GetBytes(sData)
        request.ContentType = "application/x-www-form-urlencoded"
        request.KeepAlive = False
        request.AllowAutoRedirect = True
        request.ContentLength = data.Length

        Dim newStream As Stream = request.GetRequestStream()
        newStream.Write(data, 0, data.Length)
        newStream.Close()

        Dim response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
        Dim s As String
        Try
            Console.WriteLine(response.StatusDescription)
            newStream = response.GetResponseStream()
            ' The response is decoded as UTF-8 whatever charset the server declares.
            Dim Reader As New StreamReader(newStream, System.Text.Encoding.UTF8)
            s = Reader.ReadToEnd()
            Reader.Close()
            newStream.Close()
        Finally
            response.Close()
        End Try

        Return s

    End Function

    '/// <summary>      
    '/// 将字符串转换成小写的32位的MD5码      
    '/// </summary>      
    '/// <param name="strToHash">需要转换的字符串</param>      
    '/// <returns>小写的32位的MD5密码串</returns>  
    Public Function getMD5(strToHash As String) As String
        Dim 大写的32位的MD5码 As String = ""
        ' The result is 32 lowercase hex characters: 16 hash bytes, each written as two digits by
        ' "x2".
        Dim md5Hasher As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
        Dim hashedDataBytes As Byte() = Encoding.UTF8.GetBytes(strToHash)
        hashedDataBytes = md5Hasher.ComputeHash(hashedDataBytes)
        For Each b As Byte In hashedDataBytes
            大写的32位的MD5码 += b.ToString("x2")
        Next
        Return 大写的32位的MD5码
    End Function

    ''' <summary>
    ''' Builds nLen random characters and, when nSpliteLen &gt; 0, puts a "-" before every group
    ''' after the first. For example nLen 8 and nSpliteLen 4 give a result like "abcd-efgh", which
    ''' is 9 characters.
    ''' </summary>
    Public Function getRndString(Optional nLen As Integer = 16, Optional nSpliteLen As Integer = 0) As String
        Dim nrev As Integer
        ' The alphabet leaves out "o" and "O".
        Dim offv As String = "abcdefghijklmnpqrstuvwxyzABCDEFGHIJKLMNPQRSTUVWXYZ0123456789"
        Dim owv As String = ""
        ' A new unseeded Random is created on each call, seeded from the system clock. Calls made
        ' very close together can return the same string.
        Dim rmdc As New System.Random
        For i = 1 To nLen

            nrev = rmdc.Next(0, offv.Length)

            If nSpliteLen > 0 Then
                If (((i - 1) Mod nSpliteLen) = 0) And (i - 1 <> 0) Then
                    owv = owv + "-"
                End If
            End If
            owv = owv & offv.Substring(nrev, 1)

        Next
        Return owv
    End Function

    Public Function getRndNumber(Optional nLen As Integer = 16, Optional nSpliteLen As Integer = 0) As String
        Dim nrev As Integer
        Dim offv As String = "01234567899876543211357924680"
        Dim owv As String = ""
        ' Seeding with a GUID hash gives each call its own sequence, even when calls follow each
        ' other closely.
        Dim rmdc As New System.Random(Guid.NewGuid.GetHashCode)
        For i = 1 To nLen
            ' nrev ranges from 0 to Length-2 and the character taken is at nrev+1, so the first
            ' character of offv is never chosen.
            nrev = rmdc.Next(0, offv.Length - 1)
            If nSpliteLen > 0 Then
                If (((i - 1) Mod nSpliteLen) = 0) And (i - 1 <> 0) Then
                    owv = owv + "-"
                End If
            End If
            owv = owv & offv.Substring(nrev + 1, 1)
        Next
        Return owv
    End Function

    ''' <summary>
    ''' A generic wrapper around DataContractJsonSerializer for type T. It follows data contract
    ''' rules rather than the Newtonsoft settings used above.
    ''' </summary>
    Public Class JsonConvert(Of T)

        Public Shared Function ObjectToJson(ByVal obj As T) As String
            Dim serializer As DataContractJsonSerializer = New DataContractJsonSerializer(GetType(T))
            Dim ms As MemoryStream = New MemoryStream()
            serializer.WriteObject(ms, obj)
            ' The whole stream is copied into a buffer of its exact length and decoded as UTF-8,
            ' which is the encoding DataContractJsonSerializer writes by default.
            Dim bytes As Byte() = New Byte(ms.Length - 1) {}
            ms.Position = 0
            ms.Read(bytes, 0, ms.Length)
            Dim jsonString As String = Encoding.UTF8.GetString(bytes)
            Return jsonString
        End Function

        Public Shared Function JsonToObject(ByVal jsonString As String) As T
            Dim ser As DataContractJsonSerializer = New DataContractJsonSerializer(GetType(T))
            ' The text is encoded to UTF-8 bytes before reading, because the serializer reads from
            ' a stream and not from a string.
            Dim mstream As MemoryStream = New MemoryStream(Encoding.UTF8.GetBytes(jsonString))
            Dim obj As T = CType(ser.ReadObject(mstream), T)
            Return obj
        End Function
    End Class

End Module
