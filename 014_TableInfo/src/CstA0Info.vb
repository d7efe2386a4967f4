''' <summary>
''' Holds one CstA0 table row as a set of InfoBase column objects and builds SQL text against that
''' table. Both constructors create every column object with its default, then AddEvent subscribes
''' to each one so column changes surface as this object's ValueChanging and ValueChanged events.
''' Name-based access works by reflection over the public properties: getValueS, SetValue, the
''' Convert overloads and CopyValuesToMe all find a column by its property name. The insert and
''' update builders first stamp chgdate/chgtime and rebuild onlyid from the key fields listed by
''' GetOnlyId, then pass the object to SharedTools, while select and delete text is assembled here.
''' </summary>
<Serializable()> _
Public Class CstA0Info
#Region "一次事件对应多个事件处理"
  Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
  Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)

  ''' <summary>
  ''' Subscribes the relay handlers to every InfoBase-valued public property. It runs only from the
  ''' constructors, after all fields are assigned; a column object set later through a property
  ''' setter is not wired, so its changes do not reach this object's events. Calling it a second
  ''' time would subscribe twice, and each change would then be raised twice.
  ''' </summary>
  Private Sub AddEvent()
    Dim oInfo As InfoBase = Nothing
    For Each oProperty As System.Reflection.PropertyInfo In Me.GetType().GetProperties
      ' TryCast yields Nothing for a property that is Nothing or not an InfoBase, and the If skips
      ' such properties instead of failing.
      oInfo = TryCast(oProperty.GetValue(Me, Nothing), InfoBase)
      If Not oInfo Is Nothing Then
        AddHandler oInfo.ValueChanging, AddressOf VChanging
        AddHandler oInfo.ValueChanged, AddressOf VChanged

      End If
    Next
  End Sub

  ''' <summary>
  ''' Re-raises a column's event unchanged, so a listener on this object gets the same field name
  ''' and value that the column reported.
  ''' </summary>
  Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
    RaiseEvent ValueChanging(FieldName, value)
  End Sub
  Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
    RaiseEvent ValueChanged(FieldName, value)
  End Sub

#End Region

  ''' <summary>
  ''' Selects which InfoBase member getValueS returns. Only the names are compared in the Select
  ''' Case; the numbers are not used elsewhere in this class.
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
  ''' Each backing field holds one column object. Both constructors fill every field, so the getters
  ''' return Nothing only after a caller has assigned Nothing through a setter. In that case
  ''' AcceptChanges, getValueS and SetValue fail with a null reference when they reach that
  ''' property.
  ''' </summary>
  Private _subject As InfoBase
  Public Property subject() As InfoBase
    Get
      Return _subject
    End Get
    Set(ByVal value As InfoBase)
      _subject = value
    End Set
  End Property
  Private _no1 As InfoBase
  Public Property no1() As InfoBase
    Get
      Return _no1
    End Get
    Set(ByVal value As InfoBase)
      _no1 = value
    End Set
  End Property
  Private _ny1 As InfoBase
  Public Property ny1() As InfoBase
    Get
      Return _ny1
    End Get
    Set(ByVal value As InfoBase)
      _ny1 = value
    End Set
  End Property
  Private _ny2 As InfoBase
  Public Property ny2() As InfoBase
    Get
      Return _ny2
    End Get
    Set(ByVal value As InfoBase)
      _ny2 = value
    End Set
  End Property
  Private _time1 As InfoBase
  Public Property time1() As InfoBase
    Get
      Return _time1
    End Get
    Set(ByVal value As InfoBase)
      _time1 = value
    End Set
  End Property
  Private _time2 As InfoBase
  Public Property time2() As InfoBase
    Get
      Return _time2
    End Get
    Set(ByVal value As InfoBase)
      _time2 = value
    End Set
  End Property
  Private _id As InfoBase
  Public Property id() As InfoBase
    Get
      Return _id
    End Get
    Set(ByVal value As InfoBase)
      _id = value
    End Set
  End Property
  Private _spz As InfoBase
  Public Property spz() As InfoBase
    Get
      Return _spz
    End Get
    Set(ByVal value As InfoBase)
      _spz = value
    End Set
  End Property
  Private _cxmode As InfoBase
  Public Property cxmode() As InfoBase
    Get
      Return _cxmode
    End Get
    Set(ByVal value As InfoBase)
      _cxmode = value
    End Set
  End Property
  Private _je As InfoBase
  Public Property je() As InfoBase
    Get
      Return _je
    End Get
    Set(ByVal value As InfoBase)
      _je = value
    End Set
  End Property
  Private _dj As InfoBase
  Public Property dj() As InfoBase
    Get
      Return _dj
    End Get
    Set(ByVal value As InfoBase)
      _dj = value
    End Set
  End Property
  Private _tjtype As InfoBase
  Public Property tjtype() As InfoBase
    Get
      Return _tjtype
    End Get
    Set(ByVal value As InfoBase)
      _tjtype = value
    End Set
  End Property
  Private _selectspz As InfoBase
  Public Property selectspz() As InfoBase
    Get
      Return _selectspz
    End Get
    Set(ByVal value As InfoBase)
      _selectspz = value
    End Set
  End Property
  Private _selectrow As InfoBase
  Public Property selectrow() As InfoBase
    Get
      Return _selectrow
    End Get
    Set(ByVal value As InfoBase)
      _selectrow = value
    End Set
  End Property
  Private _tabletype As InfoBase
  Public Property tabletype() As InfoBase
    Get
      Return _tabletype
    End Get
    Set(ByVal value As InfoBase)
      _tabletype = value
    End Set
  End Property
  Private _isonce As InfoBase
  Public Property isonce() As InfoBase
    Get
      Return _isonce
    End Get
    Set(ByVal value As InfoBase)
      _isonce = value
    End Set
  End Property
  Private _repeat As InfoBase
  Public Property repeat() As InfoBase
    Get
      Return _repeat
    End Get
    Set(ByVal value As InfoBase)
      _repeat = value
    End Set
  End Property
  Private _chgdate As InfoBase
  Public Property chgdate() As InfoBase
    Get
      Return _chgdate
    End Get
    Set(ByVal value As InfoBase)
      _chgdate = value
    End Set
  End Property
  Private _chgtime As InfoBase
  Public Property chgtime() As InfoBase
    Get
      Return _chgtime
    End Get
    Set(ByVal value As InfoBase)
      _chgtime = value
    End Set
  End Property
  Private _chgmode As InfoBase
  Public Property chgmode() As InfoBase
    Get
      Return _chgmode
    End Get
    Set(ByVal value As InfoBase)
      _chgmode = value
    End Set
  End Property
  Private _onlyid As InfoBase
  Public Property onlyid() As InfoBase
    Get
      Return _onlyid
    End Get
    Set(ByVal value As InfoBase)
      _onlyid = value
    End Set
  End Property
  ''' <summary>
  ''' 设置日期时间
  ''' </summary>
  Public Sub SetDateTime()
    ' Date.Now is read once so that the date and the time come from the same instant. Separate
    ' reads could straddle midnight and give a date that does not match the time.
    Dim dNow As Date = Date.Now
    ' The formats give a dash-separated year-month-day text and a 24-hour time with seconds.
    _chgdate.value = Format(dNow, "yyyy-MM-dd")
    _chgtime.value = Format(dNow, "HH:mm:ss")

    ' Both flags end up False whatever the value assignments did to them, so the stamp is not
    ' counted as a change.
    _chgdate.isChanged = False
    _chgtime.isChanged = False
  End Sub
  ''' <summary>
  ''' 设置唯一性字段
  ''' </summary>
  Public Sub SetOnlyId()
    ' The key list is "no1,id,spz", so onlyid becomes the three values joined with no separator.
    ' With the defaults this is "0001" + "getdate" + "123456", which gives "0001getdate123456".
    Dim sOnlyIDList() As String = GetOnlyId.Split(",")

    ' The field is reset first because the loop appends to its current value. Without the reset,
    ' each call would grow the key.
    _onlyid.value = ""

    For Each sName As String In sOnlyIDList
      _onlyid.value = _onlyid.value + getValue(sName)
    Next
  End Sub

  ''' <summary>
  ''' Leaves chgdate and chgtime at their fixed defaults. Use New(True) to stamp the current date
  ''' and time instead.
  ''' </summary>
  Public Sub New()
    _subject = New InfoBase("subject", "subject", "促销主题", "subject", 0, 0)
    _no1 = New InfoBase("no1", "no1", "0001", "no1", 0, 0)
    _ny1 = New InfoBase("ny1", "ny1", "replaceCONVERT[varchar]10,getdate,102,.,-", "ny1", 0, 0)
    _ny2 = New InfoBase("ny2", "ny2", "replaceCONVERT[varchar]10,getdate,102,.,-", "ny2", 0, 0)
    _time1 = New InfoBase("time1", "time1", "CONVERT[varchar]8,getdate,8", "time1", 0, 0)
    _time2 = New InfoBase("time2", "time2", "CONVERT[varchar]8,getdate,8", "time2", 0, 0)
    _id = New InfoBase("id", "id", "getdate", "id", 0, 0)
    _spz = New InfoBase("spz", "spz", "123456", "spz", 0, 0)
    _cxmode = New InfoBase("cxmode", "cxmode", "赠送", "cxmode", 0, 0)
    _je = New InfoBase("je", "je", 0, "je", 0, 0)
    _dj = New InfoBase("dj", "dj", 0, "dj", 0, 0)
    _tjtype = New InfoBase("tjtype", "tjtype", "金额", "tjtype", 0, 0)
    _selectspz = New InfoBase("selectspz", "selectspz", 1, "selectspz", 0, 0)
    _selectrow = New InfoBase("selectrow", "selectrow", 1, "selectrow", 0, 0)
    _tabletype = New InfoBase("tabletype", "tabletype", "N", "tabletype", 0, 0)
    _isonce = New InfoBase("isonce", "isonce", "N", "isonce", 0, 0)
    _repeat = New InfoBase("repeat", "repeat", "N", "repeat", 0, 0)
    _chgdate = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate", 0, 0)
    _chgtime = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime", 0, 0)
    _chgmode = New InfoBase("chgmode", "chgmode", "N", "chgmode", 0, 0)
    _onlyid = New InfoBase("onlyid", "onlyid", "getdate", "onlyid", 0, 0)

    ' This must come after every field is created, because AddEvent reads the fields through their
    ' properties.
    AddEvent()
  End Sub
  ''' <summary>
  ''' dDate True stamps chgdate/chgtime through SetDateTime before the events are wired. That
  ''' stamping therefore raises nothing on this object.
  ''' </summary>
  Public Sub New(ByVal dDate As Boolean)
    _subject = New InfoBase("subject", "subject", "促销主题", "subject", 0, 0)
    _no1 = New InfoBase("no1", "no1", "0001", "no1", 0, 0)
    _ny1 = New InfoBase("ny1", "ny1", "replaceCONVERT[varchar]10,getdate,102,.,-", "ny1", 0, 0)
    _ny2 = New InfoBase("ny2", "ny2", "replaceCONVERT[varchar]10,getdate,102,.,-", "ny2", 0, 0)
    _time1 = New InfoBase("time1", "time1", "CONVERT[varchar]8,getdate,8", "time1", 0, 0)
    _time2 = New InfoBase("time2", "time2", "CONVERT[varchar]8,getdate,8", "time2", 0, 0)
    _id = New InfoBase("id", "id", "getdate", "id", 0, 0)
    _spz = New InfoBase("spz", "spz", "123456", "spz", 0, 0)
    _cxmode = New InfoBase("cxmode", "cxmode", "赠送", "cxmode", 0, 0)
    _je = New InfoBase("je", "je", 0, "je", 0, 0)
    _dj = New InfoBase("dj", "dj", 0, "dj", 0, 0)
    _tjtype = New InfoBase("tjtype", "tjtype", "金额", "tjtype", 0, 0)
    _selectspz = New InfoBase("selectspz", "selectspz", 1, "selectspz", 0, 0)
    _selectrow = New InfoBase("selectrow", "selectrow", 1, "selectrow", 0, 0)
    _tabletype = New InfoBase("tabletype", "tabletype", "N", "tabletype", 0, 0)
    _isonce = New InfoBase("isonce", "isonce", "N", "isonce", 0, 0)
    _repeat = New InfoBase("repeat", "repeat", "N", "repeat", 0, 0)
    _chgdate = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate", 0, 0)
    _chgtime = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime", 0, 0)
    _chgmode = New InfoBase("chgmode", "chgmode", "N", "chgmode", 0, 0)
    _onlyid = New InfoBase("onlyid", "onlyid", "getdate", "onlyid", 0, 0)

    If dDate Then
      SetDateTime()
    End If

    AddEvent()
  End Sub
  ''' <summary>
  ''' The name is padded with spaces so callers can concatenate it directly between SQL keywords, as
  ''' CheckString does.
  ''' </summary>
  Public Function TableName() As String
    Return " CstA0 "
  End Function
#Region "克隆"
  ''' <summary>
  ''' 克隆
  ''' </summary>
  Public Function clone() As CstA0Info
    ' Construct a BinaryFormatter and use it 
    ' to serialize the data to the stream. 
    Dim ms As New System.IO.MemoryStream
    ' The Clone streaming state is handed to the formatter and is visible to any serialization
    ' callbacks of the serialized objects.
    Dim sc As New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Clone)
    Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, sc)

    ' The subscriber lists are detached so that listeners are not pulled into the binary stream.
    ' They are restored in Finally even if Serialize throws. The clone is deserialized from a
    ' stream in which both event fields were empty, so it starts with no outside subscribers.
    Dim hChanging As ValueChangingEventHandler = ValueChangingEvent
    Dim hChanged As ValueChangedEventHandler = ValueChangedEvent
    ValueChangingEvent = Nothing
    ValueChangedEvent = Nothing
    Try
      formatter.Serialize(ms, Me)
    Finally
      ValueChangingEvent = hChanging
      ValueChangedEvent = hChanged
    End Try
    ' The stream is rewound so that Deserialize reads from the first byte written.
    ms.Seek(0, System.IO.SeekOrigin.Begin)

    ' Deserialize the object from the stream and 
    ' assign the reference to the return value. 
    clone = CType(formatter.Deserialize(ms), CstA0Info)

    ' Close the Memory Stream. 
    ms.Close()
  End Function
#End Region

  ''' <summary>
  ''' These wrappers differ only in the ValueOne member they pass to getValueS.
  ''' </summary>
  Public Function getValue(ByVal sName As String) As Object
    Return getValueS(sName, TableInfo.CstA0Info.ValueOne.Value)
  End Function
  Public Function getOldValue(ByVal sName As String) As Object
    Return getValueS(sName, TableInfo.CstA0Info.ValueOne.OldValue)
  End Function
  Public Function getValueDescriptor(ByVal sName As String) As Object
    Return getValueS(sName, TableInfo.CstA0Info.ValueOne.Descriptor)
  End Function
  Public Function getValueVisible(ByVal sName As String) As Object
    Return getValueS(sName, TableInfo.CstA0Info.ValueOne.Visible)
  End Function
  Public Function getValueFieldName(ByVal sName As String) As Object
    Return getValueS(sName, TableInfo.CstA0Info.ValueOne.FieldName)
  End Function
  Public Function getValueIsChanged(ByVal sName As String) As Object
    Return getValueS(sName, TableInfo.CstA0Info.ValueOne.IsChanged)
  End Function
  Public Function getValueType(ByVal sName As String) As Object
    Return getValueS(sName, TableInfo.CstA0Info.ValueOne.ValueType)
  End Function

  ''' <summary>
  ''' Matches the property name without regard to case and returns the requested member of the first
  ''' match. For example, ("SPZ", ValueOne.Value) returns "123456" on a new instance. An unknown
  ''' name returns Nothing, which callers cannot tell apart from a stored Nothing.
  ''' </summary>
  Public Function getValueS(ByVal sName As String, ByVal GetValueOne As TableInfo.CstA0Info.ValueOne) As Object
    Dim oInfo As InfoBase
    For Each oProperty As System.Reflection.PropertyInfo In Me.GetType().GetProperties
      If UCase(oProperty.Name) = UCase(sName) Then
        oInfo = CType(oProperty.GetValue(Me, Nothing), InfoBase)
        Select Case GetValueOne
          Case TableInfo.CstA0Info.ValueOne.Value
            Return oInfo.value
          Case TableInfo.CstA0Info.ValueOne.OldValue
            Return oInfo.oldvalue
          Case TableInfo.CstA0Info.ValueOne.ValueType
            Return oInfo.valueType
          Case TableInfo.CstA0Info.ValueOne.Descriptor
            Return oInfo.Descriptor
          Case TableInfo.CstA0Info.ValueOne.FieldName
            Return oInfo.fieldName
          Case TableInfo.CstA0Info.ValueOne.Visible
            Return oInfo.visible
          Case TableInfo.CstA0Info.ValueOne.IsChanged
            Return oInfo.isChanged
        End Select
      End If
    Next
    Return Nothing
  End Function
  ''' <summary>
  ''' Refreshes the stamps and onlyid first, unless the flags say otherwise, so the generated INSERT
  ''' carries them. It passes Nothing as the single key argument, unlike the overload below.
  ''' </summary>
  Public Function InsertString(ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
    If dAutoChgDate Then
      SetDateTime()
    End If

    If dAutoOnlyid Then
      SetOnlyId()
    End If

    Return SharedTools.MakeDbInsert(Me, Nothing, sOnlyidList, sNoInsert)
  End Function
  ''' <summary>
  ''' Same as the overload above, but it also forwards sOnlyId to SharedTools.MakeDbInsert.
  ''' </summary>
  Public Function InsertString(ByVal sOnlyId As String, ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
    If dAutoChgDate Then
      SetDateTime()
    End If

    If dAutoOnlyid Then
      SetOnlyId()
    End If

    Return SharedTools.MakeDbInsert(Me, sOnlyId, sOnlyidList, sNoInsert)
  End Function
  ''' <summary>
  ''' Stamps, rebuilds onlyid, then forwards an explicit update string and WHERE text along with the
  ''' field lists.
  ''' </summary>
  Public Function UpdateString(ByVal sUpdateString As String, ByVal sWhereFieldList As String, ByVal sNoUpDate As String, ByVal sWhere As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
    If dAutoChgDate Then
      SetDateTime()
    End If

    If dAutoOnlyid Then
      SetOnlyId()
    End If

    Return SharedTools.MakeDbUpdate(Me, sUpdateString, sWhereFieldList, sNoUpDate, sWhere)
  End Function
  ''' <summary>
  ''' Forwards only the WHERE field list and the excluded fields, with Nothing for the update and
  ''' WHERE text.
  ''' </summary>
  Public Function UpdateString(ByVal sWhereFieldList As String, ByVal sNoUpDate As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
    If dAutoChgDate Then
      SetDateTime()
    End If

    If dAutoOnlyid Then
      SetOnlyId()
    End If

    Return SharedTools.MakeDbUpdate(Me, Nothing, sWhereFieldList, sNoUpDate, Nothing)
  End Function
  Public Function DeleteString(ByVal sWhere) As String
    Dim sNewWhere As String
    ' " Where " is added unless the trimmed text already starts with WHERE in any case, or is
    ' empty. For example, "id='1'" gives "Delete from CstA0  Where id='1'". An empty argument
    ' gives a statement with no condition.
    If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
      sNewWhere = " Where " + sWhere
    Else
      sNewWhere = sWhere
    End If

    Return "Delete from CstA0 " + sNewWhere
  End Function

  ''' <summary>
  ''' Overload resolution picks this version for two string arguments and the field/value version
  ''' for three.
  ''' </summary>
  Public Function GetOneString(ByVal sSelect As String, ByVal sWhere As String) As String
    Return GetOne(sSelect, sWhere, Nothing, Nothing)
  End Function
  Public Function GetOneString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
    Return GetOne(sSelect, Nothing, sFieldList, sValueList)
  End Function
  Public Function GetMoreString(ByVal sSelect As String, ByVal sWhere As String) As String
    Return GetMore(sSelect, sWhere, Nothing, Nothing)
  End Function
  Public Function GetMoreString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
    Return GetMore(sSelect, Nothing, sFieldList, sValueList)
  End Function

  ''' <summary>
  ''' Nothing for sWhere means SharedTools.GetSelectWhere builds the condition from the field and
  ''' value lists. Otherwise " Where " is prefixed unless the text contains WHERE anywhere, in any
  ''' case. Any failure is rethrown as an ApplicationException with the same message and the
  ''' original exception as inner.
  ''' </summary>
  Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
    Dim sNewWhere As String = ""

    Try
      If sWhere Is Nothing Then
        sNewWhere = SharedTools.GetSelectWhere(sFieldList, sValueList)
      Else
        If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
          sNewWhere = " Where " + sWhere
        Else
          sNewWhere = sWhere
        End If
      End If

      ' For example, ("*", "id='1'") gives "Select Top 1 * from CstA0  Where id='1'".
      Return "Select Top 1 " + sSelect + " from CstA0 " + sNewWhere
    Catch ex As Exception
      Throw New ApplicationException(ex.Message, ex)
    Finally

    End Try
  End Function
  ''' <summary>
  ''' Uses the same WHERE handling as GetOne, but without Top 1, so every matching row is selected.
  ''' </summary>
  Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
    Dim sNewWhere As String = ""
    Try
      If sWhere Is Nothing Then
        sNewWhere = SharedTools.GetSelectWhere(sFieldList, sValueList)
      Else
        If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
          sNewWhere = " Where " + sWhere
        Else
          sNewWhere = sWhere
        End If
      End If

      Return "Select  " + sSelect + " from CstA0 " + sNewWhere
    Catch ex As Exception
      Throw New ApplicationException(ex.Message, ex)
    Finally

    End Try
  End Function

  ''' <summary>
  ''' Fills this instance in place from the row and returns Me, not a new object. Column names are
  ''' lower-cased because GetProperty matches names case-sensitively and every property here is
  ''' lower-case. Each matched column is loaded as both value and oldvalue, so the column reads as
  ''' unchanged and visible. If no column names a property, Nothing is returned, although the
  ''' instance itself is left untouched.
  ''' </summary>
  Public Function Convert(ByVal dRow As DataRow) As CstA0Info
    If dRow Is Nothing Then Return Nothing

    Dim dExists As Boolean = False
    Dim oInfo As InfoBase
    For Each dCol As DataColumn In dRow.Table.Columns
      Dim oProperty As System.Reflection.PropertyInfo = Me.GetType().GetProperty(LCase(dCol.ColumnName))
      If Not oProperty Is Nothing Then
        oInfo = CType(oProperty.GetValue(Me, Nothing), InfoBase)
        ' The row is read by the column object's fieldName, not by dCol.ColumnName, so a column
        ' object must name a field that the row contains.
        oInfo.value = dRow(oInfo.fieldName)
        oInfo.oldvalue = dRow(oInfo.fieldName)
        oInfo.isChanged = False
        oInfo.visible = True

        dExists = True
      End If
    Next

    If dExists Then
      Return Me
    Else
      Return Nothing
    End If
  End Function
  ''' <summary>
  ''' Elements are read late-bound through their name and value members. dExists turns True for any
  ''' non-empty list, even one whose names match no property. So Me is returned for any non-empty
  ''' list, and Nothing for an empty list or Nothing.
  ''' </summary>
  Public Function Convert(ByVal Reader As ArrayList) As CstA0Info
    If Reader Is Nothing Then Return Nothing
    Dim dExists As Boolean = False
    Dim oInfo As InfoBase
    For i As Integer = 0 To Reader.Count - 1
      dExists = True
      Dim oProperty As System.Reflection.PropertyInfo = Me.GetType().GetProperty(LCase(Reader(i).name))
      If Not oProperty Is Nothing Then
        oInfo = CType(oProperty.GetValue(Me, Nothing), InfoBase)
        oInfo.value = Reader(i).value
        oInfo.oldvalue = Reader(i).value
        oInfo.isChanged = False
        oInfo.visible = True
      End If
    Next

    If dExists Then
      Return Me
    Else
      Return Nothing
    End If
  End Function
  ''' <summary>
  ''' Copies in the reverse direction: every row column that names a property of _CstA0Info receives
  ''' that column's value after it passes through SharedTools.ReturnValue. Columns with no matching
  ''' property keep their contents. A Nothing row leaves everything untouched.
  ''' </summary>
  Public Sub Convert(ByVal _CstA0Info As CstA0Info, ByRef dRow As DataRow)
    If dRow Is Nothing Then Exit Sub

    Dim dExists As Boolean = False
    Dim oInfo As InfoBase
    For Each dCol As DataColumn In dRow.Table.Columns
      Dim oProperty As System.Reflection.PropertyInfo = _CstA0Info.GetType().GetProperty(LCase(dCol.ColumnName))
      If Not oProperty Is Nothing Then
        oInfo = CType(oProperty.GetValue(_CstA0Info, Nothing), InfoBase)

        dRow(oInfo.fieldName) = SharedTools.ReturnValue(oInfo.value)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Sets only the first property whose name matches without regard to case. An unknown name is
  ''' ignored without error. Only value is written; oldvalue is left as it was.
  ''' </summary>
  Public Sub SetValue(ByVal sName As String, ByVal value As Object)
    Dim oInfo As InfoBase
    For Each oProperty As System.Reflection.PropertyInfo In Me.GetType().GetProperties
      If UCase(oProperty.Name) = UCase(sName) Then
        oInfo = CType(oProperty.GetValue(Me, Nothing), InfoBase)
        oInfo.value = value
        Exit For
      End If
    Next
  End Sub

  ''' <summary>
  ''' Copies each current value into oldvalue, so later comparisons start from the present state.
  ''' The isChanged flags are not touched.
  ''' </summary>
  Public Sub AcceptChanges()
    Dim oInfo As InfoBase
    For Each oProperty As System.Reflection.PropertyInfo In Me.GetType().GetProperties
      oInfo = CType(oProperty.GetValue(Me, Nothing), InfoBase)
      oInfo.oldvalue = oInfo.value
    Next
  End Sub
  ''' <summary>
  ''' Builds the key condition from the same "no1,id,spz" list that SetOnlyId uses.
  ''' </summary>
  Public Function GetOnlyidAnd() As String
    Return SharedTools.MakeOnlyidString(Me, GetOnlyId())
  End Function

  ''' <summary>
  ''' Returns False for a missing table or one with no rows, and True otherwise. The row contents
  ''' are never compared with this object.
  ''' </summary>
  Public Function iFExistInTab(ByVal oTab As DataTable) As Boolean
    Dim bExist As Boolean = False
    If oTab Is Nothing Then
      Return bExist
    Else
      If oTab.Rows.Count <= 0 Then
        Return bExist
      End If
    End If

    Return True
  End Function
  ''' <summary>
  ''' Returns a single 'Y' when a CstA0 row matches the key condition built by GetOnlyidAnd.
  ''' </summary>
  Public Function CheckString() As String
    Return "Select Top 1 'Y' from  " + TableName() + " Where " + GetOnlyidAnd()
  End Function

  ''' <summary>
  ''' With these argument types this resolves to the two-string UpdateString overload. The key
  ''' condition goes in as the WHERE field list, no field is excluded, and both the stamps and
  ''' onlyid are refreshed.
  ''' </summary>
  Public Function CheckHaveRun() As String
    Return UpdateString(GetOnlyidAnd(), "", True, True)
  End Function
  ''' <summary>
  ''' This resolves to the InsertString overload without sOnlyId. The key field list goes in as
  ''' sOnlyidList, no field is excluded, and both the stamps and onlyid are refreshed.
  ''' </summary>
  Public Function CheckNoHaveRun() As String
    Return InsertString(GetOnlyId(), "", True, True)
  End Function

  ''' <summary>
  ''' Accepts any object. Each of its properties that holds an InfoBase is copied here through
  ''' SetValue, keyed by the InfoBase's name rather than by the source property's name. Names that
  ''' have no match here are skipped.
  ''' </summary>
  Public Sub CopyValuesToMe(ByVal oInfo As Object)
    If oInfo Is Nothing Then Exit Sub

    Dim oI As InfoBase
    For Each oProperty As System.Reflection.PropertyInfo In oInfo.GetType().GetProperties
      oI = TryCast(oProperty.GetValue(oInfo, Nothing), InfoBase)
      If Not oI Is Nothing Then
        SetValue(oI.name, oI.value)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Key fields, comma separated and without spaces. SetOnlyId splits on the comma, so the order
  ''' here fixes the order in which the values are joined into onlyid.
  ''' </summary>
  Public Function GetOnlyId() As String
    Return "no1,id,spz"
  End Function

End Class
