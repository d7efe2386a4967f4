Option Explicit On
Option Strict Off
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary


''' <summary>
''' Each instance holds one row of the ClientLastAccept table as eight InfoBase objects. It builds
''' the SQL text for that row and copies values to and from DataRows, looking its columns up by
''' property name through reflection.
''' </summary>
<Serializable()> Public Class ClientLastAcceptInfo

    ''' <summary>
    ''' Each InfoBase is created in both constructors before AddEvent runs. The properties hand
    ''' these objects out directly and let callers replace them. A replacement set after
    ''' construction gets no forwarding handlers, because AddEvent only hooked the originals.
    ''' </summary>
    Private _wcfid, _no1, _bz, _lastdate, _lasttime, _chgdate, _chgtime, _onlyid As InfoBase

    ''' <summary>
    ''' Both events re-raise the events of the InfoBase fields through VChanging and VChanged.
    ''' NonSerialized keeps the listeners out of the stream, so clone does not carry them into the
    ''' copy.
    ''' </summary>
    <NonSerialized()> Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
    <NonSerialized()> Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)

    ''' <summary>
    ''' Chooses which attribute of an InfoBase getValueS returns. The numbers only serve as Select
    ''' Case labels.
    ''' </summary>
    Public Enum ValueOne As Integer
        Value = 0
        OldValue = 1
        ValueType = 2
        IsChanged = 3
        FieldName = 4
        Visible = 5
        Descriptor = 6
    End Enum

    ''' <summary>
    ''' Hooks every public property whose value is an InfoBase, so a change to any field surfaces as
    ''' this object's event. It must run after all the fields exist, which is why both constructors
    ''' call it last. TryCast skips any property that is Nothing or not an InfoBase.
    ''' </summary>
    Private Sub AddEvent()
        Dim oInfo As InfoBase = Nothing
        Dim infoClass = Me.GetType
        For Each pro As Reflection.PropertyInfo In infoClass.GetProperties
            oInfo = TryCast(pro.GetValue(Me, Nothing), InfoBase)
            If Not oInfo Is Nothing Then
                AddHandler oInfo.ValueChanging, AddressOf VChanging
                AddHandler oInfo.ValueChanged, AddressOf VChanged
            End If
        Next
    End Sub

    Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanging(FieldName, value)
    End Sub
    Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanged(FieldName, value)
    End Sub

    Public Property wcfid() As InfoBase
        Get
            Return _wcfid
        End Get
        Set(ByVal value As InfoBase)
            _wcfid = value
        End Set
    End Property

    Public Property no1() As InfoBase
        Get
            Return _no1
        End Get
        Set(ByVal value As InfoBase)
            _no1 = value
        End Set
    End Property

    Public Property bz() As InfoBase
        Get
            Return _bz
        End Get
        Set(ByVal value As InfoBase)
            _bz = value
        End Set
    End Property

    Public Property lastdate() As InfoBase
        Get
            Return _lastdate
        End Get
        Set(ByVal value As InfoBase)
            _lastdate = value
        End Set
    End Property

    Public Property lasttime() As InfoBase
        Get
            Return _lasttime
        End Get
        Set(ByVal value As InfoBase)
            _lasttime = value
        End Set
    End Property

    Public Property chgdate() As InfoBase
        Get
            Return _chgdate
        End Get
        Set(ByVal value As InfoBase)
            _chgdate = value
        End Set
    End Property

    Public Property chgtime() As InfoBase
        Get
            Return _chgtime
        End Get
        Set(ByVal value As InfoBase)
            _chgtime = value
        End Set
    End Property

    Public Property onlyid() As InfoBase
        Get
            Return _onlyid
        End Get
        Set(ByVal value As InfoBase)
            _onlyid = value
        End Set
    End Property

    ''' <summary>
    ''' Both stamps come from one Date.Now reading, so the date and the time always describe the
    ''' same instant. Clearing isChanged afterwards keeps these automatic stamps from counting as
    ''' user edits.
    ''' </summary>
    Public Sub SetDateTime()
        Dim dNow As Date = Date.Now
        _chgdate.value = Format(dNow, "yyyy-MM-dd")
        _chgtime.value = Format(dNow, "HH:mm:ss")
        _chgdate.isChanged = False
        _chgtime.isChanged = False
    End Sub
    ''' <summary>
    ''' Rebuilds onlyid by joining the values of the fields named in GetOnlyId, in that order, with
    ''' no separator. With string values "A1", "7" and "X" for wcfid, no1 and bz, onlyid becomes
    ''' "A17X". The reset to "" is needed so that repeated calls do not keep appending.
    ''' </summary>
    Public Sub SetOnlyId()
        Dim arrOnlyId() As String = GetOnlyId.Split(",")
        _onlyid.value = ""
        For Each it As String In arrOnlyId
            _onlyid.value += getValue(it)
        Next
    End Sub

    ''' <summary>
    ''' Every field starts with an empty value, except chgdate and chgtime, which start at
    ''' "2000-01-01" and "00:00:00".
    ''' </summary>
    Public Sub New()
        _wcfid = New InfoBase("wcfid", "wcfid", "", "wcfid", 0, 0)
        _no1 = New InfoBase("no1", "no1", "", "no1", 0, 0)
        _bz = New InfoBase("bz", "bz", "", "bz", 0, 0)
        _lastdate = New InfoBase("lastdate", "lastdate", "", "lastdate", 0, 0)
        _lasttime = New InfoBase("lasttime", "lasttime", "", "lasttime", 0, 0)
        _chgdate = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate", 0, 0)
        _chgtime = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime", 0, 0)
        _onlyid = New InfoBase("onlyid", "onlyid", "", "onlyid", 0, 0)
        AddEvent()
    End Sub

    ''' <summary>
    ''' When dDate is True, the defaults are replaced at once by the current date and time. When it
    ''' is False, the result is the same as the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal dDate As Boolean)
        _wcfid = New InfoBase("wcfid", "wcfid", "", "wcfid", 0, 0)
        _no1 = New InfoBase("no1", "no1", "", "no1", 0, 0)
        _bz = New InfoBase("bz", "bz", "", "bz", 0, 0)
        _lastdate = New InfoBase("lastdate", "lastdate", "", "lastdate", 0, 0)
        _lasttime = New InfoBase("lasttime", "lasttime", "", "lasttime", 0, 0)
        _chgdate = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate", 0, 0)
        _chgtime = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime", 0, 0)
        _onlyid = New InfoBase("onlyid", "onlyid", "", "onlyid", 0, 0)
        If dDate Then
            SetDateTime()
        End If
        AddEvent()
    End Sub

    ''' <summary> 返回所对应的表名</summary>
    Public Function TableName() As String
        ' The name carries a space on each side so it can be concatenated straight into SQL text.
        ' CheckString relies on this.
        Return " ClientLastAccept "
    End Function

    ''' <summary> 克隆信息自己到一个新的信息</summary>
    Public Function clone() As ClientLastAcceptInfo
        ' Makes a deep copy by binary serialization through a memory stream, so the InfoBase
        ' objects are duplicated rather than shared. Deserialization does not run New, so AddEvent
        ' is not called on the copy.
        Dim ms As New System.IO.MemoryStream
        Dim context As New StreamingContext(StreamingContextStates.Clone)
        Dim bf As Formatters.Binary.BinaryFormatter = New Formatters.Binary.BinaryFormatter(Nothing, context)
        bf.Serialize(ms, Me)
        ' The stream must be rewound after writing, or Deserialize would start reading at the end
        ' of the data.
        ms.Seek(0, SeekOrigin.Begin)
        clone = CType(bf.Deserialize(ms), ClientLastAcceptInfo)
        ms.Close()
    End Function


#Region " GetValue 相关 "

    Public Function getValue(ByVal sName As String) As Object
        Return getValueS(sName, ValueOne.Value)
    End Function
    Public Function getOldValue(ByVal sName As String) As Object
        Return getValueS(sName, ValueOne.OldValue)
    End Function
    Public Function getValueDescriptor(ByVal sName As String) As Object
        Return getValueS(sName, ValueOne.Descriptor)
    End Function
    Public Function getValueVisible(ByVal sName As String) As Object
        Return getValueS(sName, ValueOne.Visible)
    End Function
    Public Function getValueFieldName(ByVal sName As String) As Object
        Return getValueS(sName, ValueOne.FieldName)
    End Function
    Public Function getValueIsChanged(ByVal sName As String) As Object
        Return getValueS(sName, ValueOne.IsChanged)
    End Function
    Public Function getValueType(ByVal sName As String) As Object
        Return getValueS(sName, ValueOne.ValueType)
    End Function

    ''' <summary>
    ''' Matches property names case-insensitively, so "WCFID" and "wcfid" find the same field, and
    ''' the first match wins. When no property matches, it returns Nothing. When the name matches,
    ''' it returns the attribute chosen by GetValueOne.
    ''' </summary>
    Public Function getValueS(ByVal sName As String, ByVal GetValueOne As ValueOne) As Object
        Dim gcls As Reflection.PropertyInfo
        For Each gcls In Me.GetType.GetProperties
            If UCase(gcls.Name) = UCase(sName) Then
                Dim oInfo As InfoBase = CType(gcls.GetValue(Me, Nothing), InfoBase)
                Select Case GetValueOne
                    Case ValueOne.Value
                        Return oInfo.value
                    Case ValueOne.OldValue
                        Return oInfo.oldvalue
                    Case ValueOne.ValueType
                        Return oInfo.valueType
                    Case ValueOne.Descriptor
                        Return oInfo.Descriptor
                    Case ValueOne.FieldName
                        Return oInfo.fieldName
                    Case ValueOne.Visible
                        Return oInfo.visible
                    Case ValueOne.IsChanged
                        Return oInfo.isChanged
                End Select
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region " Insert 生成相关 "

    ''' <summary> 增加一条表信息-生成Insert语句sql语句</summary>
    ''' <param name="dAutoOnlyid">是否为操作类型字段赋值,默认为真</param>
    ''' <param name="dAutoChgDate">是否为修改时间赋值,默认为真</param>
    Public Function InsertString(ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, _
                Optional ByVal dAutoChgDate As Boolean = True) As String
        ' The stamps and onlyid are refreshed before the SQL is built, so the statement contains
        ' the new values. Turning either flag off keeps whatever the caller already set.
        If dAutoChgDate Then SetDateTime()
        If dAutoOnlyid Then SetOnlyId()
        Return SharedTools.MakeDbInsert(Me, Nothing, sOnlyidList, sNoInsert)
    End Function

    ''' <summary> 增加一条表信息-生成Insert语句sql语句</summary>
    ''' <param name="dAutoOnlyid">是否为操作类型字段赋值,默认为真</param>
    ''' <param name="dAutoChgDate">是否为修改时间赋值,默认为真</param>
    Public Function InsertString(ByVal sOnlyId As String, ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        ' This overload differs from the one above only in passing sOnlyId, rather than Nothing,
        ' through to SharedTools.MakeDbInsert.
        If dAutoChgDate Then SetDateTime()
        If dAutoOnlyid Then SetOnlyId()
        Return SharedTools.MakeDbInsert(Me, sOnlyId, sOnlyidList, sNoInsert)
    End Function
#End Region

#Region " UpdateString 相关 "

    ''' <summary> 修改一条表信息-生成Upate语句sql语句</summary>
    ''' <param name="dAutoOnlyid">是否为操作类型字段赋值,默认为真</param>
    ''' <param name="dAutoChgDate">是否为修改时间赋值,默认为真</param>
    Public Function UpdateString(ByVal sUpdateString As String, ByVal sWhereFieldList As String, ByVal sNoUpDate As String, _
                ByVal sWhere As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        ' Same order as InsertString: first the timestamps, then onlyid, then statement
        ' generation. This way the generated UPDATE sees the refreshed fields.
        If dAutoChgDate Then SetDateTime()
        If dAutoOnlyid Then SetOnlyId()
        Return SharedTools.MakeDbUpdate(Me, sUpdateString, sWhereFieldList, sNoUpDate, sWhere)
    End Function

    ''' <summary> 修改一条表信息-生成Upate语句sql语句</summary>
    ''' <param name="dAutoOnlyid">是否为操作类型字段赋值,默认为真</param>
    ''' <param name="dAutoChgDate">是否为修改时间赋值,默认为真</param>
    Public Function UpdateString(ByVal sWhereFieldList As String, ByVal sNoUpDate As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        ' This overload passes Nothing for both the update text and the where text, leaving
        ' SharedTools.MakeDbUpdate to work only from the field lists.
        If dAutoChgDate Then SetDateTime()
        If dAutoOnlyid Then SetOnlyId()
        Return SharedTools.MakeDbUpdate(Me, Nothing, sWhereFieldList, sNoUpDate, Nothing)
    End Function
#End Region

    ''' <summary> 删除一条表信息-生成Delete语句sql语句</summary>
    Public Function DeleteString(ByVal sWhere) As String
        Dim sWhere2 As String
        ' A condition that does not already begin with WHERE (ignoring case and surrounding
        ' spaces) gets " Where " prepended. For example, "wcfid='1'" yields "Delete from
        ' ClientLastAccept  Where wcfid='1'". An empty string yields a statement with no condition
        ' at all. The parameter has no declared type, so it is an Object handled late-bound.
        If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
            sWhere2 = " Where " + sWhere
        Else
            sWhere2 = sWhere
        End If
        Return "Delete from ClientLastAccept " & sWhere2
    End Function

#Region " GetOneString 相关 "

    ''' <summary> 查询一条表信息-生成查询语句</summary>
    Public Function GetOneString(ByVal sSelect As String, ByVal sWhere As String) As String
        Return GetOne(sSelect, sWhere, Nothing, Nothing)
    End Function

    ''' <summary> 查询一条表信息-生成查询语句</summary>
    Public Function GetOneString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Return GetOne(sSelect, Nothing, sFieldList, sValueList)
    End Function
#End Region

#Region " GetMoreString 相关 "

    ''' <summary> 查询多条表信息-生成查询语句</summary>
    Public Function GetMoreString(ByVal sSelect As String, ByVal sWhere As String) As String
        Return GetMore(sSelect, sWhere, Nothing, Nothing)
    End Function

    ''' <summary> 查询多条表信息-生成查询语句</summary>
    Public Function GetMoreString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Return GetMore(sSelect, Nothing, sFieldList, sValueList)
    End Function
#End Region

#Region " 辅助函数 "

    ''' <summary>
    ''' When sWhere is Nothing, the condition is built by SharedTools from the parallel field and
    ''' value lists. Otherwise sWhere is used, with " Where " added when missing. Any exception is
    ''' rethrown as an ApplicationException with the original as its inner exception.
    ''' </summary>
    Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sSql As String
        Dim sWhere2 As String = ""
        Try
            If sWhere Is Nothing Then
                sWhere2 = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                ' The test here is Contains, not the StartsWith used in DeleteString. Any
                ' occurrence of the word WHERE anywhere in the text therefore counts as a clause
                ' already present, and the text is used unchanged.
                If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
                    sWhere2 = " Where " & sWhere
                Else
                    sWhere2 = sWhere
                End If
            End If
            ' "Top 1" limits the query to a single row. This is the only difference from GetMore.
            sSql = "Select Top 1 " & sSelect & " from ClientLastAccept " & sWhere2
            GetOne = sSql
        Catch ex As Exception
            Throw New System.ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function

    Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sSql As String
        Dim sWhere2 As String = ""
        Try
            If sWhere Is Nothing Then
                sWhere2 = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                ' The same WHERE rule as GetOne, including the Contains test.
                If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
                    sWhere2 = " Where " & sWhere
                Else
                    sWhere2 = sWhere
                End If
            End If
            sSql = "Select  " & sSelect & " from ClientLastAccept " & sWhere2
            GetMore = sSql
        Catch ex As Exception
            Throw New System.ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function

#End Region

#Region " 转换相关 "

    ''' <summary> 将一个row的值转换到指定的信息类</summary>
    Public Function Convert(ByVal dRow As DataRow) As ClientLastAcceptInfo
        ' Returns Nothing for a missing row. It also returns Nothing when no column name,
        ' lowercased, matches a property name. Otherwise it fills Me in place and returns Me.
        If dRow Is Nothing Then
            Return Nothing
        Else
            Dim dValue As Boolean = False
            For Each col As DataColumn In dRow.Table.Columns
                ' Lowercasing the column name lets a column such as "WcfId" find the property
                ' wcfid. GetProperty matches case-sensitively by default.
                Dim pro As Reflection.PropertyInfo = Me.GetType.GetProperty(LCase(col.ColumnName))
                If Not pro Is Nothing Then
                    Dim ofield As InfoBase = CType(pro.GetValue(Me, Nothing), InfoBase)
                    ' The row is read by the field's own fieldName rather than col.ColumnName.
                    ' Setting value and oldvalue to the same value, and clearing isChanged, marks
                    ' the loaded row as unmodified.
                    ofield.value = dRow(ofield.fieldName)
                    ofield.oldvalue = dRow(ofield.fieldName)
                    ofield.isChanged = False
                    ofield.visible = True
                    dValue = True
                End If
            Next

            If dValue Then
                Return Me
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary> 将一个数据行对象的值转换到指定的信息类</summary>
    Public Function Convert(ByVal Reader As ArrayList) As ClientLastAcceptInfo
        ' Each item is read late-bound through .name and .value, which Option Strict Off allows.
        ' Unlike the DataRow overload, dValue becomes True for any non-empty list, so Me is
        ' returned even when no item name matches a property.
        If Reader Is Nothing Then
            Return Nothing
        Else
            Dim dValue As Boolean = False
            For i As Integer = 0 To Reader.Count - 1
                dValue = True

                Dim pro As Reflection.PropertyInfo = Me.GetType.GetProperty(LCase(Reader(i).name))
                If Not pro Is Nothing Then
                    Dim ofield As InfoBase = CType(pro.GetValue(Me, Nothing), InfoBase)
                    ofield.value = Reader(i).value
                    ofield.oldvalue = Reader(i).value
                    ofield.isChanged = False
                    ofield.visible = True
                End If
            Next
            If dValue Then
                Return Me
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary> 将信息值写入指定的数据行</summary>
    Public Sub Convert(ByVal _ClientLastAcceptInfo As ClientLastAcceptInfo, ByRef dRow As DataRow)
        ' Writes the fields of the given object, not of Me, into the row. Columns without a
        ' matching property are left unchanged. Each value passes through SharedTools.ReturnValue
        ' before it is stored.
        If dRow Is Nothing Then
            Exit Sub
        Else
            Dim dValue As Boolean = False
            For Each col As DataColumn In dRow.Table.Columns
                Dim pro As Reflection.PropertyInfo = _ClientLastAcceptInfo.GetType.GetProperty(LCase(col.ColumnName))
                If Not pro Is Nothing Then
                    Dim ofield As InfoBase = CType(pro.GetValue(_ClientLastAcceptInfo, Nothing), InfoBase)
                    dRow(ofield.fieldName) = SharedTools.ReturnValue(ofield.value)
                End If
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Uses the same case-insensitive name match as getValueS. It changes only the value, not
    ''' oldvalue. An unknown name is ignored without error.
    ''' </summary>
    Public Sub SetValue(ByVal sName As String, ByVal value As Object)
        Dim gcls As Reflection.PropertyInfo
        For Each gcls In Me.GetType.GetProperties
            If UCase(gcls.Name) = UCase(sName) Then
                Dim oInfo As InfoBase = CType(gcls.GetValue(Me, Nothing), InfoBase)
                oInfo.value = value
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Copying value into oldvalue makes the current state the new baseline. The CType requires
    ''' every public property to be an InfoBase, which holds for all eight here. isChanged is not
    ''' touched.
    ''' </summary>
    Public Sub AcceptChanges()
        For Each gcls In Me.GetType.GetProperties
            Dim oInfo As InfoBase = CType(gcls.GetValue(Me, Nothing), InfoBase)
            oInfo.oldvalue = oInfo.value
        Next
    End Sub

    Public Function GetOnlyidAnd() As String
        ' Passes the key list from GetOnlyId to SharedTools.MakeOnlyidString. CheckString and
        ' CheckHaveRun use the result as their condition.
        Return SharedTools.MakeOnlyidString(Me, GetOnlyId)
    End Function


#Region " 数据库操作 "

    ''' <summary>
    ''' Returns True only for a non-Nothing table with at least one row. The row contents are not
    ''' inspected, so it fits the result of running CheckString.
    ''' </summary>
    Public Function iFExistInTab(ByVal oTab As DataTable) As Boolean
        Dim i As Boolean = False
        If oTab Is Nothing Then
            Return i
        Else
            If oTab.Rows.Count <= 0 Then
                Return i
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary> 检查是否存在字符串语句</summary>
    Public Function CheckString() As String
        ' With the padded table name, the text reads "Select Top 1 'Y' from   ClientLastAccept
        ' Where " followed by the key condition. Any returned row means the record exists.
        Return "Select Top 1 'Y' from  " + TableName() + " Where " + GetOnlyidAnd()
    End Function

    ''' <summary> 检查并运行字符串语句中存在: True则修改 / False则插入 </summary>
    Public Function CheckHaveRun() As String
        ' Resolves to the two-argument UpdateString, with the key condition as the where field
        ' list and nothing excluded. The default flags refresh the timestamps and onlyid.
        Return UpdateString(GetOnlyidAnd(), "")
    End Function

    ''' <summary> 检查并运行字符串语句中不存在: True则修改 / False则插入 </summary>
    Public Function CheckNoHaveRun() As String
        ' With two string arguments, this binds to the InsertString overload taking sOnlyidList
        ' and sNoInsert, not the one with sOnlyId first.
        Return InsertString(GetOnlyId(), "")
    End Function


#End Region

    ''' <summary> 复制同类型的另一个对象中的值</summary>
    Public Sub CopyValuesToMe(ByVal oInfo As Object)
        ' The source may be any object. Its InfoBase properties are matched by each InfoBase's own
        ' name, not by the property name, and go through SetValue. Names that are absent here are
        ' skipped.
        If oInfo Is Nothing Then Exit Sub
        Dim temp As InfoBase
        For Each gcls In oInfo.GetType.GetProperties
            temp = TryCast(gcls.GetValue(oInfo, Nothing), InfoBase)
            If temp IsNot Nothing Then
                SetValue(temp.name, temp.value)
            End If
        Next
    End Sub

    '''<summary>定义主键(唯一记录表中一条记录的字段)</summary>
    Public Function GetOnlyId() As String
        ' The comma-separated key fields. The order matters, because SetOnlyId joins the values in
        ' exactly this sequence.
        Return "wcfid,no1,bz"
    End Function

End Class
