' Holds one record of the XsState table as a set of InfoBase field objects, each reached through a
' public property of the same name, and builds SQL text for that table. Reflection over the public
' properties ties the class together: event wiring, value lookup, SetValue, AcceptChanges, the
' Convert methods and CopyValuesToMe all find a field by its property name, so every public
' property must return an InfoBase. A record is usually filled by Convert or SetValue, then turned
' into SQL by InsertString or UpdateString, which first stamp chgdate/chgtime and onlyid and then
' pass the object to SharedTools. The key list from GetOnlyId drives SetOnlyId, GetOnlyidAnd and
' the check/insert/update helpers. Changes inside any field are raised again through this object's
' own ValueChanging and ValueChanged events.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
''' <summary>
''' Serializable is required by clone, which copies the whole object through BinaryFormatter; every
''' InfoBase field is serialized with it.
''' </summary>
<Serializable()> _
Public Class XsStateInfo
	''' <summary>
	''' Each field is created once per instance and is the same object its property returns, so
	''' edits made through a property change this record directly.
	''' </summary>
	Private _ny As InfoBase = New InfoBase("ny","ny", "", "日期", 0, 0)
	Private _sc As InfoBase = New InfoBase("sc","sc", "", "商场编号", 0, 0)
	Private _skj As InfoBase = New InfoBase("skj","skj", "", "收款机", 0, 0)
	Private _sky As InfoBase = New InfoBase("sky","sky", "", "收款员", 0, 0)
	Private _id As InfoBase = New InfoBase("id","id", "", "状态Id", 0, 0)
	Private _ms As InfoBase = New InfoBase("ms","ms", "", "状态名称描述", 0, 0)
	Private _indexid As InfoBase = New InfoBase("indexid","indexid", "", "indexid", 0, 0)
	Private _globalcx As InfoBase = New InfoBase("globalcx","globalcx", "", "globalcx", 0, 0)
	Private _cxmode As InfoBase = New InfoBase("cxmode","cxmode", "", "状态模式(A/M)", 0, 0)
	Private _cxlx As InfoBase = New InfoBase("cxlx","cxlx", "", "cxlx", 0, 0)
	Private _zkl As InfoBase = New InfoBase("zkl","zkl", 0, "折扣率", 0, 0)
	Private _zkje As InfoBase = New InfoBase("zkje","zkje", 0, "折扣金额", 0, 0)
	Private _oldlsj As InfoBase = New InfoBase("oldlsj","oldlsj", 0, "变化前的零售价", 0, 0)
	Private _newlsj As InfoBase = New InfoBase("newlsj","newlsj", 0, "变化后的零售价", 0, 0)
	Private _oldje As InfoBase = New InfoBase("oldje","oldje", 0, "变化前的金额", 0, 0)
	Private _je As InfoBase = New InfoBase("je","je", 0, "变化的金额", 0, 0)
	Private _newje As InfoBase = New InfoBase("newje","newje", 0, "变化后的新金额", 0, 0)
	Private _oldsl As InfoBase = New InfoBase("oldsl","oldsl", 0, "变化前的数量", 0, 0)
	Private _sl As InfoBase = New InfoBase("sl","sl", 0, "变化的数量", 0, 0)
	Private _newsl As InfoBase = New InfoBase("newsl","newsl", 0, "变化后的新数量", 0, 0)
	Private _oldvalue As InfoBase = New InfoBase("oldvalue","oldvalue", 0, "变化前的值", 0, 0)
	Private _value As InfoBase = New InfoBase("value","value", 0, "变化的值", 0, 0)
	Private _newvalue As InfoBase = New InfoBase("newvalue","newvalue", 0, "变化后的新值", 0, 0)
	Private _showtext As InfoBase = New InfoBase("showtext","showtext", "", "显示在屏幕上的信息", 0, 0)
	Private _parentonlyid As InfoBase = New InfoBase("parentonlyid","parentonlyid", "", "父级Onlyid", 0, 0)
	Private _chgdate As InfoBase = New InfoBase("chgdate","chgdate", "2000-01-01", "更新日期", 0, 0)
	Private _chgtime As InfoBase = New InfoBase("chgtime","chgtime", "00:00:00", "更新时间", 0, 0)
	Private _chgmod As InfoBase = New InfoBase("chgmod","chgmod", "N", "更新模式", 0, 0)
	Private _onlyid As InfoBase = New InfoBase("onlyid","onlyid", "", "唯一值", 0, 0)
	
    ''' <summary>
    ''' NonSerialized keeps subscribers out of the binary stream, so a copy made by clone starts
    ''' with no listeners on these events.
    ''' </summary>
    <NonSerialized()> Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
    <NonSerialized()> Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)

   
    ''' <summary>
    ''' Walks every public property and subscribes to each InfoBase so field changes bubble up to
    ''' this object. It runs only from the constructors; an InfoBase assigned later through a
    ''' property setter is not subscribed, and deserialization does not run a constructor, so a
    ''' clone is not subscribed either.
    ''' </summary>
    Private Sub AddEvent()

        Dim oTmp As InfoBase = Nothing
        Dim Info As System.Reflection.PropertyInfo
        For Each Info In Me.GetType().GetProperties
            ' TryCast makes this loop skip any property that is not an InfoBase instead of
            ' failing.
            oTmp = TryCast(Info.GetValue(Me, Nothing), InfoBase)
            If Not oTmp Is Nothing Then
                AddHandler oTmp.ValueChanging, AddressOf VChanging
                AddHandler oTmp.ValueChanged, AddressOf VChanged
            End If
        Next

    End Sub

    Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanging(FieldName, value)
    End Sub

    Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanged(FieldName, value)
    End Sub

	Public Property ny() As InfoBase
		Get
			ny = _ny
		End Get
		Set(ByVal Value As InfoBase)
			_ny = Value
		End Set
	End Property
	Public Property sc() As InfoBase
		Get
			sc = _sc
		End Get
		Set(ByVal Value As InfoBase)
			_sc = Value
		End Set
	End Property
	Public Property skj() As InfoBase
		Get
			skj = _skj
		End Get
		Set(ByVal Value As InfoBase)
			_skj = Value
		End Set
	End Property
	Public Property sky() As InfoBase
		Get
			sky = _sky
		End Get
		Set(ByVal Value As InfoBase)
			_sky = Value
		End Set
	End Property
	Public Property id() As InfoBase
		Get
			id = _id
		End Get
		Set(ByVal Value As InfoBase)
			_id = Value
		End Set
	End Property
	Public Property ms() As InfoBase
		Get
			ms = _ms
		End Get
		Set(ByVal Value As InfoBase)
			_ms = Value
		End Set
	End Property
	Public Property indexid() As InfoBase
		Get
			indexid = _indexid
		End Get
		Set(ByVal Value As InfoBase)
			_indexid = Value
		End Set
	End Property
	Public Property globalcx() As InfoBase
		Get
			globalcx = _globalcx
		End Get
		Set(ByVal Value As InfoBase)
			_globalcx = Value
		End Set
	End Property
	Public Property cxmode() As InfoBase
		Get
			cxmode = _cxmode
		End Get
		Set(ByVal Value As InfoBase)
			_cxmode = Value
		End Set
	End Property
	Public Property cxlx() As InfoBase
		Get
			cxlx = _cxlx
		End Get
		Set(ByVal Value As InfoBase)
			_cxlx = Value
		End Set
	End Property
	Public Property zkl() As InfoBase
		Get
			zkl = _zkl
		End Get
		Set(ByVal Value As InfoBase)
			_zkl = Value
		End Set
	End Property
	Public Property zkje() As InfoBase
		Get
			zkje = _zkje
		End Get
		Set(ByVal Value As InfoBase)
			_zkje = Value
		End Set
	End Property
	Public Property oldlsj() As InfoBase
		Get
			oldlsj = _oldlsj
		End Get
		Set(ByVal Value As InfoBase)
			_oldlsj = Value
		End Set
	End Property
	Public Property newlsj() As InfoBase
		Get
			newlsj = _newlsj
		End Get
		Set(ByVal Value As InfoBase)
			_newlsj = Value
		End Set
	End Property
	Public Property oldje() As InfoBase
		Get
			oldje = _oldje
		End Get
		Set(ByVal Value As InfoBase)
			_oldje = Value
		End Set
	End Property
	Public Property je() As InfoBase
		Get
			je = _je
		End Get
		Set(ByVal Value As InfoBase)
			_je = Value
		End Set
	End Property
	Public Property newje() As InfoBase
		Get
			newje = _newje
		End Get
		Set(ByVal Value As InfoBase)
			_newje = Value
		End Set
	End Property
	Public Property oldsl() As InfoBase
		Get
			oldsl = _oldsl
		End Get
		Set(ByVal Value As InfoBase)
			_oldsl = Value
		End Set
	End Property
	Public Property sl() As InfoBase
		Get
			sl = _sl
		End Get
		Set(ByVal Value As InfoBase)
			_sl = Value
		End Set
	End Property
	Public Property newsl() As InfoBase
		Get
			newsl = _newsl
		End Get
		Set(ByVal Value As InfoBase)
			_newsl = Value
		End Set
	End Property
	Public Property oldvalue() As InfoBase
		Get
			oldvalue = _oldvalue
		End Get
		Set(ByVal Value As InfoBase)
			_oldvalue = Value
		End Set
	End Property
	Public Property value() As InfoBase
		Get
			value = _value
		End Get
		Set(ByVal Value As InfoBase)
			_value = Value
		End Set
	End Property
	Public Property newvalue() As InfoBase
		Get
			newvalue = _newvalue
		End Get
		Set(ByVal Value As InfoBase)
			_newvalue = Value
		End Set
	End Property
	Public Property showtext() As InfoBase
		Get
			showtext = _showtext
		End Get
		Set(ByVal Value As InfoBase)
			_showtext = Value
		End Set
	End Property
	Public Property parentonlyid() As InfoBase
		Get
			parentonlyid = _parentonlyid
		End Get
		Set(ByVal Value As InfoBase)
			_parentonlyid = Value
		End Set
	End Property
	Public Property chgdate() As InfoBase
		Get
			chgdate = _chgdate
		End Get
		Set(ByVal Value As InfoBase)
			_chgdate = Value
		End Set
	End Property
	Public Property chgtime() As InfoBase
		Get
			chgtime = _chgtime
		End Get
		Set(ByVal Value As InfoBase)
			_chgtime = Value
		End Set
	End Property
	Public Property chgmod() As InfoBase
		Get
			chgmod = _chgmod
		End Get
		Set(ByVal Value As InfoBase)
			_chgmod = Value
		End Set
	End Property
	Public Property onlyid() As InfoBase
		Get
			onlyid = _onlyid
		End Get
		Set(ByVal Value As InfoBase)
			_onlyid = Value
		End Set
	End Property

	''' <summary>
	''' Both strings come from one Date.Now reading, so the date and time always belong to the same
	''' instant. The change flags are then cleared, so the stamp itself is not marked as a changed
	''' value.
	''' </summary>
	Public Sub SetDateTime()
		Dim dNow As Date = Date.Now
		_chgdate.value = Format(dNow, "yyyy-MM-dd")
		_chgtime.value = Format(dNow, "HH:mm:ss")
		_chgdate.isChanged = False
		_chgtime.isChanged = False
	End Sub

	Public Sub SetOnlyId()
		Dim aOnlyId() As String = GetOnlyId.Split(",")
		Dim sOnlyid As String
		' onlyid is one of its own keys here: it keeps the value it was given.
		If Array.IndexOf(aOnlyId, "onlyid") >= 0 Then Exit Sub
		' The key values are joined with no separator: with ny "A" and a second key "B" the result
		' is "AB".
		_onlyid.value = ""
		For Each sOnlyid In aOnlyId
			_onlyid.value += getValue(sOnlyid)
		Next
	End Sub
	''' <summary>
	''' Field initializers have already run when AddEvent is called, so every property already
	''' returns an InfoBase to subscribe to.
	''' </summary>
	Sub New()
		MyBase.New()
		AddEvent()
	End Sub

	''' <summary>
	''' Passing True stamps chgdate and chgtime at construction; False leaves them as the field
	''' initializers set them.
	''' </summary>
	Sub New(ByVal dDate As Boolean)
		MyBase.New()
		If dDate = True Then
			SetDateTime()
		End If
        AddEvent()
	End Sub

	''' <summary>
	''' The leading and trailing spaces let callers concatenate the name straight into SQL, as
	''' CheckString does.
	''' </summary>
	Public Function TableName() As String
		Return " XsState "
	End Function
	''' <summary>
	''' Deep copy: the object is serialized to memory, the stream is rewound to position 0 so
	''' Deserialize reads from the start, and a new object graph is built. The copy shares no
	''' InfoBase with the original.
	''' </summary>
	Function clone() As XsStateInfo
		Dim formater As New Runtime.Serialization.Formatters.Binary.BinaryFormatter( _
		  Nothing, New Runtime.Serialization.StreamingContext( _
		  Runtime.Serialization.StreamingContextStates.Clone))
		Dim memStream As New System.IO.MemoryStream
		formater.Serialize(memStream, Me)
		memStream.Seek(0, IO.SeekOrigin.Begin)
		clone = formater.Deserialize(memStream)
		memStream.Close()
	End Function
	Function getValue(ByVal sName As String) As Object
		Return getValueS(sName, ValueOne.Value)
	End Function
	Function getOldValue(ByVal sName As String) As Object
		Return getValueS(sName, ValueOne.OldValue)
	End Function
	Function getValueDescriptor(ByVal sName As String) As Object
		Return getValueS(sName, ValueOne.Descriptor)
	End Function
	Function getValueVisible(ByVal sName As String) As Object
		Return getValueS(sName, ValueOne.Visible)
	End Function
	Function getValueFieldName(ByVal sName As String) As Object
		Return getValueS(sName, ValueOne.FieldName)
	End Function
	Function getValueIsChanged(ByVal sName As String) As Object
		Return getValueS(sName, ValueOne.IsChanged)
	End Function
	Function getValueType(ByVal sName As String) As Object
		Return getValueS(sName, ValueOne.ValueType)
	End Function
	''' <summary>
	''' Linear, case-insensitive scan of the public properties: "NY", "ny" and "Ny" all find the ny
	''' field. An unknown name gives Nothing, as does a ValueOne member with no Case branch.
	''' </summary>
	Function getValueS(ByVal sName As String, ByVal GetValueOne As ValueOne) As Object
		Dim oTmp As InfoBase
		Dim Info As System.Reflection.PropertyInfo
        For Each Info In Me.GetType().GetProperties
            If UCase(Info.Name) = UCase(sName) Then
                ' The property value is assigned to an InfoBase variable without a cast, so a
                ' public property of another type would fail here.
                oTmp = Info.GetValue(Me, Nothing)
                Select Case GetValueOne
                    Case ValueOne.Value
                        Return oTmp.value
                    Case ValueOne.OldValue
                        Return oTmp.oldvalue
                    Case ValueOne.ValueType
                        Return oTmp.valueType
                    Case ValueOne.Descriptor
                        Return oTmp.Descriptor
                    Case ValueOne.FieldName
                        Return oTmp.fieldName
                    Case ValueOne.Visible
                        Return oTmp.visible
                    Case ValueOne.IsChanged
                        Return oTmp.isChanged
                End Select
            End If
        Next
        Return Nothing
	End Function


	''' <summary>
	''' Stamping runs before SetOnlyId, so a key built from chgdate or chgtime would see the new
	''' stamp. Either step can be turned off through the optional flags; this overload passes
	''' Nothing where the other passes sOnlyId.
	''' </summary>
	Function InsertString(ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
		If dAutoChgDate Then
			SetDateTime()
		End If
		If dAutoOnlyid Then
			SetOnlyId()
		End If
		return SharedTools.MakeDbInsert(Me, Nothing, sOnlyidList, sNoInsert)
	End Function
	Function InsertString(ByVal sOnlyId As String, ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
		If dAutoChgDate Then
			SetDateTime()
		End If
		If dAutoOnlyid Then
			SetOnlyId()
		End If
		return SharedTools.MakeDbInsert(Me, sOnlyId, sOnlyidList, sNoInsert)
	End Function
	''' <summary>
	''' Same stamping order as InsertString; this overload passes the caller's update text and extra
	''' condition through to MakeDbUpdate.
	''' </summary>
	Function UpdateString(ByVal sUpdateString As String, ByVal sWhereFieldList As String, ByVal sNoUpDate As String, ByVal sWhere As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
		If dAutoChgDate Then
			SetDateTime()
		End If
		If dAutoOnlyid Then
			SetOnlyId()
		End If
		return SharedTools.MakeDbUpdate(Me, sUpdateString, sWhereFieldList, sNoUpDate, sWhere)
	End Function
	''' <summary>
	''' The short overload leaves both the update text and the extra condition as Nothing, so
	''' MakeDbUpdate works only from the where-field list and the no-update list.
	''' </summary>
	Function UpdateString(ByVal sWhereFieldList As String, ByVal sNoUpDate As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
		If dAutoChgDate Then
			SetDateTime()
		End If
		If dAutoOnlyid Then
			SetOnlyId()
		End If
		return SharedTools.MakeDbUpdate(Me, Nothing, sWhereFieldList, sNoUpDate, Nothing)
	End Function

	''' <summary>
	''' sWhere has no declared type; with Option Strict Off it is converted to a string where used.
	''' The table name is written out here rather than taken from TableName.
	''' </summary>
	Function DeleteString(ByVal sWhere) As String
		Dim sWhereOne As String
		' A condition starting with the text WHERE, in any case, is used as given. An empty
		' condition gives a delete with no filter, which removes every row of the table.
		If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
			sWhereOne = " Where " + sWhere
		Else
			sWhereOne = sWhere
		End If
		Return "Delete from XsState " + sWhereOne
	End Function
	''' <summary>
	''' The two overloads pick the branch in GetOne: a condition string, or a field list with a
	''' matching value list and Nothing for sWhere.
	''' </summary>
	Function GetOneString(ByVal sSelect As String, ByVal sWhere As String) As String
		Return GetOne(sSelect, sWhere, Nothing, Nothing)
	End Function
	Function GetOneString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
		Return GetOne(sSelect, Nothing, sFieldList, sValueList)
	End Function
	Function GetMoreString(ByVal sSelect As String, ByVal sWhere As String) As String
		Return GetMore(sSelect, sWhere, Nothing, Nothing)
	End Function
	Function GetMoreString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
		Return GetMore(sSelect, Nothing, sFieldList, sValueList)
	End Function
	Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
		Dim sWhereOne As String = ""
		Try
			' Nothing, unlike an empty string, switches to building the condition from the two
			' lists. An empty string adds no condition, so the query returns the first row of the
			' table.
			If sWhere Is Nothing Then
				sWhereOne = SharedTools.GetSelectWhere(sFieldList, sValueList)
			Else
				' Unlike DeleteString, WHERE anywhere in the text counts, not only at the start.
				' For example "sc='01'" becomes " Where sc='01'", while "where sc='01'" is used as
				' given.
				If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
					sWhereOne = " Where " + sWhere
				Else
					sWhereOne = sWhere
				End If
			End If
			Return "Select Top 1 " + sSelect + " from XsState " + sWhereOne
		Catch ex As Exception
			Throw New ApplicationException(ex.Message, ex)
		Finally
		End Try
	End Function
	''' <summary>
	''' Same condition rules as GetOne; the only difference is the missing Top 1, so every matching
	''' row is selected.
	''' </summary>
	Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
		Dim sWhereOne As String = ""
		Try
			If sWhere Is Nothing Then
				sWhereOne = SharedTools.GetSelectWhere(sFieldList, sValueList)
			Else
				If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
					sWhereOne = " Where " + sWhere
				Else
					sWhereOne = sWhere
				End If
			End If
			Return "Select  " + sSelect + " from XsState " + sWhereOne
		Catch ex As Exception
			Throw New ApplicationException(ex.Message, ex)
		Finally
		End Try
	End Function

	''' <summary>
	''' Fills this instance in place and returns it, not a new object. A column is used only when
	''' its lowercased name equals a property name; GetProperty matches case-sensitively, and every
	''' property name here is lowercase. Value and oldvalue are set equal and the change flag is
	''' cleared, so the record starts with no changes. A null column value is stored as
	''' DBNull.Value.
	''' </summary>
	Function Convert(ByVal dRow As System.Data.DataRow) As XsStateInfo
		Dim oCol As System.Data.DataColumn
		Dim bExist As Boolean
		Dim oTmp As InfoBase
		Dim Info As System.Reflection.PropertyInfo
		If dRow Is Nothing Then
			Convert = Nothing
			Exit Function
		End If
		bExist = False
		For Each oCol In dRow.Table.Columns
			Info = Me.GetType().GetProperty(LCase(oCol.ColumnName))
			If Not Info Is Nothing Then
				oTmp = Info.GetValue(Me, Nothing)
				' The row is read by the field's fieldName, not by the column that matched, so the
				' two must name the same column.
				oTmp.value = dRow(oTmp.fieldName)
				oTmp.oldvalue = dRow(oTmp.fieldName)
				oTmp.isChanged = False
				oTmp.visible = True
				bExist = True
			End If
		Next
		' Nothing means no column matched any property, which lets a caller tell an unrelated row
		' from a loaded record.
		If bExist Then
			Convert = Me
		Else
			Convert = Nothing
		End If
	End Function

	''' <summary>
	''' Each list item is read late-bound through .name and .value, which Option Strict Off permits;
	''' an item without them fails at run time.
	''' </summary>
	Function Convert(ByVal Reader As ArrayList) As XsStateInfo
		Dim bExist As Boolean
		Dim oTmp As InfoBase
		Dim Info As System.Reflection.PropertyInfo
		Dim I As Integer
		If Reader Is Nothing Then
			Convert = Nothing
			Exit Function
		End If
		bExist = False
		For I = 0 To Reader.Count - 1
			' Unlike the DataRow version, any non-empty list counts as found even if no name
			' matches, so only Nothing or an empty list gives Nothing.
			bExist = True
			Info = Me.GetType().GetProperty(LCase(Reader(I).name))
			If Not Info Is Nothing Then
				oTmp = Info.GetValue(Me, Nothing)
				oTmp.value = Reader(I).value
				oTmp.oldvalue = Reader(I).value
				oTmp.isChanged = False
				oTmp.visible = True
			End If
		Next
		If bExist Then
			Convert = Me
		Else
			Convert = Nothing
		End If
	End Function

	''' <summary>
	''' Copies the fields of the given record into the row; only columns whose lowercased name is a
	''' property are written, and every value passes through SharedTools.ReturnValue first.
	''' </summary>
	Sub Convert(ByVal _XsStateInfo As XsStateInfo, ByRef dRow As System.Data.DataRow)
		Dim oCol As System.Data.DataColumn
		Dim bExist As Boolean
		Dim oTmp As InfoBase
		Dim Info As System.Reflection.PropertyInfo
		If dRow Is Nothing Then
			Exit Sub
		End If
		bExist = False
		For Each oCol In dRow.Table.Columns
			Info = _XsStateInfo.GetType().GetProperty(LCase(oCol.ColumnName))
			If Not Info Is Nothing Then
				oTmp = Info.GetValue(_XsStateInfo, Nothing)
				dRow(oTmp.fieldName) = SharedTools.ReturnValue(oTmp.value)
			End If
		Next
	End Sub

	''' <summary>
	''' Case-insensitive like getValueS; the first matching property wins, and an unknown name is
	''' ignored without error.
	''' </summary>
	Sub SetValue(ByVal sName As String, ByVal value As Object)
		Dim oTmp As InfoBase
		Dim Info As System.Reflection.PropertyInfo
        For Each Info In Me.GetType().GetProperties
            If UCase(Info.Name) = UCase(sName) Then
                oTmp = Info.GetValue(Me, Nothing)
                oTmp.value = value
                Exit For
            End If
        Next

	End Sub

	''' <summary>
	''' Makes the current values the new baseline by copying value into oldvalue for every field.
	''' The change flags are left as they are.
	''' </summary>
	Sub AcceptChanges()
		Dim oTmp As InfoBase
		Dim Info As System.Reflection.PropertyInfo
        For Each Info In Me.GetType().GetProperties
            oTmp = Info.GetValue(Me, Nothing)
            oTmp.oldvalue = oTmp.value
        Next
	End Sub

	''' <summary>
	''' Builds the key condition from the GetOnlyId field list; CheckString and CheckHaveRun both
	''' use it.
	''' </summary>
	Function GetOnlyidAnd() As String
		Return SharedTools.MakeOnlyidString(Me, GetOnlyId())
	End Function
	''' <summary>
	''' True only for a non-null table with at least one row; the row contents are not inspected.
	''' </summary>
	Function iFExistInTab(ByVal oTab As Data.DataTable) As Boolean
		iFExistInTab = False
		If oTab Is Nothing Then
			Exit Function
		End If
		If oTab.Rows.Count <= 0 Then
			Exit Function
		End If
		Return True
	End Function
	Function CheckString() As String
		' The query selects the constant 'Y' for at most one row matching the key condition, so it
		' only shows whether the keyed record exists.
		Return "Select Top 1 'Y' from  " & Me.TableName() & " Where " & Me.GetOnlyidAnd()
	End Function
	Function CheckHaveRun() As String
		' Two string arguments select the short UpdateString overload, with the key condition as
		' the first argument and an empty no-update list.
		Return Me.UpdateString(Me.GetOnlyidAnd(), "")
	End Function
	Function CheckNoHaveRun() As String
		' Two strings select the first InsertString overload, with the key list as sOnlyidList and
		' an empty no-insert list.
		Return Me.InsertString(Me.GetOnlyId(), "")
	End Function
	''' <summary>
	''' oInfo may be any object: each of its InfoBase properties is copied here by name through
	''' SetValue, so names this class lacks are skipped and non-InfoBase properties are ignored.
	''' </summary>
	Sub CopyValuesToMe(ByVal oInfo)
		Dim oTmp As InfoBase
		Dim Info As System.Reflection.PropertyInfo
		If oInfo Is Nothing Then
			Exit Sub
		End If
        For Each Info In oInfo.GetType().GetProperties
            oTmp = TryCast(Info.GetValue(oInfo, Nothing), InfoBase)
            If Not oTmp Is Nothing Then
                SetValue(oTmp.name, oTmp.value)
            End If
        Next
	End Sub

	''' <summary>
	''' Comma-separated key field names, split by SetOnlyId and passed to SharedTools by
	''' GetOnlyidAnd and CheckNoHaveRun.
	''' </summary>
	Function GetOnlyId() As String
		Return "ny,onlyid"
	End Function

	''' <summary>
	''' Selects which part of a field getValueS returns; the numbers are explicit, so stored or
	''' passed values keep their meaning if members are reordered.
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
End Class
