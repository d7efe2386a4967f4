Imports System
Imports System.IO
Imports System.Data
Imports System.IO.Ports
Imports System.Runtime.Serialization.Formatters.Binary
''' <summary>
''' The attribute lets clone() copy the whole instance, with every InfoBase field, through a
''' BinaryFormatter round trip.
''' </summary>
<Serializable()> _
 Public Class CardInfo
	''' <summary>
	''' Raised when any InfoBase field wired up by AddEvent raises its own ValueChanging. The
	''' field's FieldName and value are passed through unchanged, so one handler here can watch
	''' every column.
	''' </summary>
	Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
	Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)

	''' <summary>
	''' Every field is created when the object is built, so a getter returns Nothing only after a
	''' setter has stored Nothing. The name-based helpers below (getValueS, SetValue, AcceptChanges,
	''' Convert, AddEvent) reach these fields only through their public properties, never through
	''' the fields themselves.
	''' </summary>
	Private _No1 As InfoBase = New InfoBase("no1", "no1", "ALL_", "No1", 0, 0)
	Private _id As InfoBase = New InfoBase("id", "id", "", "id", 0, 0)
	Private _mc As InfoBase = New InfoBase("mc", "mc", "", "mc", 0, 0)
	Private _xb As InfoBase = New InfoBase("xb", "xb", "", "xb", 0, 0)
	Private _nl As InfoBase = New InfoBase("nl", "nl", "0.00", "nl", 0, 0)
	Private _sr As InfoBase = New InfoBase("sr", "sr", "", "sr", 0, 0)
	Private _dz As InfoBase = New InfoBase("dz", "dz", "", "dz", 0, 0)
	Private _dh As InfoBase = New InfoBase("dh", "dh", "", "dh", 0, 0)
	Private _sfz As InfoBase = New InfoBase("sfz", "sfz", "", "sfz", 0, 0)
	Private _kl As InfoBase = New InfoBase("kl", "kl", "", "kl", 0, 0)
	Private _gs As InfoBase = New InfoBase("gs", "gs", "0", "gs", 0, 0)
	Private _zf As InfoBase = New InfoBase("zf", "zf", "0", "zf", 0, 0)
	Private _bzje As InfoBase = New InfoBase("bzje", "bzje", 0.0, "bzje", 0, 0)
	Private _syje As InfoBase = New InfoBase("syje", "syje", 0.0, "syje", 0, 0)
	Private _yxrq1 As InfoBase = New InfoBase("yxrq1", "yxrq1", "", "yxrq1", 0, 0)
	Private _yxrq2 As InfoBase = New InfoBase("yxrq2", "yxrq2", "", "yxrq2", 0, 0)
	Private _rq As InfoBase = New InfoBase("rq", "rq", "", "rq", 0, 0)
	Private _xz As InfoBase = New InfoBase("xz", "xz", "", "xz", 0, 0)
	Private _zkl As InfoBase = New InfoBase("zkl", "zkl", 0.0, "zkl", 0, 0)
	Private _xfje As InfoBase = New InfoBase("xfje", "xfje", 0.0, "xfje", 0, 0)
	Private _jffs As InfoBase = New InfoBase("jffs", "jffs", "0", "jffs", 0, 0)
	Private _jfje As InfoBase = New InfoBase("jfje", "jfje", 0, "jfje", 0, 0)
	Private _jfds As InfoBase = New InfoBase("jfds", "jfds", 0, "jfds", 0, 0)
	Private _ljjeql As InfoBase = New InfoBase("ljjeql", "ljjeql", 0, "ljjeql", 0, 0)
	Private _ljje As InfoBase = New InfoBase("ljje", "ljje", 0, "ljje", 0, 0)
	Private _ljjfql As InfoBase = New InfoBase("ljjfql", "ljjfql", 0, "ljjfql", 0, 0)
	Private _ljjf As InfoBase = New InfoBase("ljjf", "ljjf", 0, "ljjf", 0, 0)
	Private _iffh As InfoBase = New InfoBase("iffh", "iffh", "N", "iffh", 0, 0)
	Private _fhje As InfoBase = New InfoBase("fhje", "fhje", 0, "fhje", 0, 0)
	Private _tje As InfoBase = New InfoBase("tje", "tje", 0, "tje", 0, 0)
	Private _tjf As InfoBase = New InfoBase("tjf", "tjf", 0, "tjf", 0, 0)
	Private _qccs As InfoBase = New InfoBase("qccs", "qccs", 0, "qccs", 0, 0)
	Private _mark As InfoBase = New InfoBase("mark", "mark", "0", "mark", 0, 0)
	Private _ifyc As InfoBase = New InfoBase("ifyc", "ifyc", "N", "ifyc", 0, 0)
	Private _ifdel As InfoBase = New InfoBase("ifdel", "ifdel", "N", "ifdel", 0, 0)
	Private _onlyid As InfoBase = New InfoBase("onlyid", "onlyid", "", "onlyid", 0, 0)
	Private _chgdate As InfoBase = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate", 0, 0)
	Private _chgtime As InfoBase = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime", 0, 0)
	Private _chgmode As InfoBase = New InfoBase("chgmode", "chgmode", "N", "chgmode", 0, 0)

	''' <summary>
	''' Uses reflection to read every public property, and TryCast skips any property that is not an
	''' InfoBase. Handlers are attached only to the objects present at this moment. An InfoBase
	''' assigned later through a property setter is not wired and will not forward its events.
	''' BinaryFormatter does not run constructors, so this is not called for an object that clone()
	''' produces.
	''' </summary>
	Private Sub AddEvent()
		Dim fInfo As InfoBase = Nothing
		For Each fld As System.Reflection.PropertyInfo In Me.GetType().GetProperties()
			fInfo = TryCast(fld.GetValue(Me, Nothing), InfoBase)
			If Not fInfo Is Nothing Then
				AddHandler fInfo.ValueChanging, AddressOf VChanging
				AddHandler fInfo.ValueChanged, AddressOf VChanged
			End If
		Next
	End Sub

	''' <summary>
	''' Re-raises a field's event as this object's event, so subscribers need one handler per
	''' CardInfo rather than one per field.
	''' </summary>
	Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
		RaiseEvent ValueChanging(FieldName, value)
	End Sub

	Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
		RaiseEvent ValueChanged(FieldName, value)
	End Sub

	''' <summary>
	''' Property names are all lower case on purpose to suit the Convert methods. They call
	''' GetProperty(LCase(columnName)), which matches case-sensitively, so a property with any
	''' upper-case letter would never be filled from a row.
	''' </summary>
	Public Property no1() As InfoBase
		Get
			Return _No1
		End Get
		Set(ByVal Value As InfoBase)
			_No1 = Value
		End Set
	End Property

	Public Property id() As InfoBase
		Get
			Return _id
		End Get
		Set(ByVal Value As InfoBase)
			_id = Value
		End Set
	End Property

	Public Property mc() As InfoBase
		Get
			Return _mc
		End Get
		Set(ByVal Value As InfoBase)
			_mc = Value
		End Set
	End Property

	Public Property xb() As InfoBase
		Get
			Return _xb
		End Get
		Set(ByVal Value As InfoBase)
			_xb = Value
		End Set
	End Property

	Public Property nl() As InfoBase
		Get
			Return _nl
		End Get
		Set(ByVal Value As InfoBase)
			_nl = Value
		End Set
	End Property

	Public Property sr() As InfoBase
		Get
			Return _sr
		End Get
		Set(ByVal Value As InfoBase)
			_sr = Value
		End Set
	End Property

	Public Property dz() As InfoBase
		Get
			Return _dz
		End Get
		Set(ByVal Value As InfoBase)
			_dz = Value
		End Set
	End Property

	Public Property dh() As InfoBase
		Get
			Return _dh
		End Get
		Set(ByVal Value As InfoBase)
			_dh = Value
		End Set
	End Property

	Public Property sfz() As InfoBase
		Get
			Return _sfz
		End Get
		Set(ByVal Value As InfoBase)
			_sfz = Value
		End Set
	End Property

	Public Property kl() As InfoBase
		Get
			Return _kl
		End Get
		Set(ByVal Value As InfoBase)
			_kl = Value
		End Set
	End Property

	Public Property gs() As InfoBase
		Get
			Return _gs
		End Get
		Set(ByVal Value As InfoBase)
			_gs = Value
		End Set
	End Property

	Public Property zf() As InfoBase
		Get
			Return _zf
		End Get
		Set(ByVal Value As InfoBase)
			_zf = Value
		End Set
	End Property

	Public Property bzje() As InfoBase
		Get
			Return _bzje
		End Get
		Set(ByVal Value As InfoBase)
			_bzje = Value
		End Set
	End Property

	Public Property syje() As InfoBase
		Get
			Return _syje
		End Get
		Set(ByVal Value As InfoBase)
			_syje = Value
		End Set
	End Property

	Public Property yxrq1() As InfoBase
		Get
			Return _yxrq1
		End Get
		Set(ByVal Value As InfoBase)
			_yxrq1 = Value
		End Set
	End Property

	Public Property yxrq2() As InfoBase
		Get
			Return _yxrq2
		End Get
		Set(ByVal Value As InfoBase)
			_yxrq2 = Value
		End Set
	End Property

	Public Property rq() As InfoBase
		Get
			Return _rq
		End Get
		Set(ByVal Value As InfoBase)
			_rq = Value
		End Set
	End Property

	Public Property xz() As InfoBase
		Get
			Return _xz
		End Get
		Set(ByVal Value As InfoBase)
			_xz = Value
		End Set
	End Property

	Public Property zkl() As InfoBase
		Get
			Return _zkl
		End Get
		Set(ByVal Value As InfoBase)
			_zkl = Value
		End Set
	End Property

	Public Property xfje() As InfoBase
		Get
			Return _xfje
		End Get
		Set(ByVal Value As InfoBase)
			_xfje = Value
		End Set
	End Property

	Public Property jffs() As InfoBase
		Get
			Return _jffs
		End Get
		Set(ByVal Value As InfoBase)
			_jffs = Value
		End Set
	End Property

	Public Property jfje() As InfoBase
		Get
			Return _jfje
		End Get
		Set(ByVal Value As InfoBase)
			_jfje = Value
		End Set
	End Property

	Public Property jfds() As InfoBase
		Get
			Return _jfds
		End Get
		Set(ByVal Value As InfoBase)
			_jfds = Value
		End Set
	End Property

	Public Property ljjeql() As InfoBase
		Get
			Return _ljjeql
		End Get
		Set(ByVal Value As InfoBase)
			_ljjeql = Value
		End Set
	End Property

	Public Property ljje() As InfoBase
		Get
			Return _ljje
		End Get
		Set(ByVal Value As InfoBase)
			_ljje = Value
		End Set
	End Property

	Public Property ljjfql() As InfoBase
		Get
			Return _ljjfql
		End Get
		Set(ByVal Value As InfoBase)
			_ljjfql = Value
		End Set
	End Property

	Public Property ljjf() As InfoBase
		Get
			Return _ljjf
		End Get
		Set(ByVal Value As InfoBase)
			_ljjf = Value
		End Set
	End Property

	Public Property iffh() As InfoBase
		Get
			Return _iffh
		End Get
		Set(ByVal Value As InfoBase)
			_iffh = Value
		End Set
	End Property

	Public Property fhje() As InfoBase
		Get
			Return _fhje
		End Get
		Set(ByVal Value As InfoBase)
			_fhje = Value
		End Set
	End Property

	Public Property tje() As InfoBase
		Get
			Return _tje
		End Get
		Set(ByVal Value As InfoBase)
			_tje = Value
		End Set
	End Property

	Public Property tjf() As InfoBase
		Get
			Return _tjf
		End Get
		Set(ByVal Value As InfoBase)
			_tjf = Value
		End Set
	End Property

	Public Property qccs() As InfoBase
		Get
			Return _qccs
		End Get
		Set(ByVal Value As InfoBase)
			_qccs = Value
		End Set
	End Property

	Public Property mark() As InfoBase
		Get
			Return _mark
		End Get
		Set(ByVal Value As InfoBase)
			_mark = Value
		End Set
	End Property

	Public Property ifyc() As InfoBase
		Get
			Return _ifyc
		End Get
		Set(ByVal Value As InfoBase)
			_ifyc = Value
		End Set
	End Property

	Public Property ifdel() As InfoBase
		Get
			Return _ifdel
		End Get
		Set(ByVal Value As InfoBase)
			_ifdel = Value
		End Set
	End Property

	Public Property onlyid() As InfoBase
		Get
			Return _onlyid
		End Get
		Set(ByVal Value As InfoBase)
			_onlyid = Value
		End Set
	End Property

	Public Property chgdate() As InfoBase
		Get
			Return _chgdate
		End Get
		Set(ByVal Value As InfoBase)
			_chgdate = Value
		End Set
	End Property

	Public Property chgtime() As InfoBase
		Get
			Return _chgtime
		End Get
		Set(ByVal Value As InfoBase)
			_chgtime = Value
		End Set
	End Property

	Public Property chgmode() As InfoBase
		Get
			Return _chgmode
		End Get
		Set(ByVal Value As InfoBase)
			_chgmode = Value
		End Set
	End Property

	''' <summary>
	''' Date and time are both taken from one Date.Now reading, so the pair cannot straddle
	''' midnight. Both fields are then marked unchanged, so stamping them does not itself count as
	''' an edit.
	''' </summary>
	Public Sub SetDateTime()
		Dim dNow As Date = Date.Now
		_chgdate.value = Format(dNow, "yyyy-MM-dd")
		_chgtime.value = Format(dNow, "HH:mm:ss")
		_chgdate.isChanged = False
		_chgtime.isChanged = False
	End Sub

	''' <summary>
	''' Builds onlyid by concatenating, with no separator, the values of the property names listed
	''' by GetOnlyId. With the list "id" it becomes id's value. With "id,mc" it would become id's
	''' value followed by mc's. The field is cleared first so that repeated calls do not pile values
	''' onto the old result. A name that matches no property contributes whatever getValue returns
	''' for it, which is Nothing.
	''' </summary>
	Public Sub SetOnlyId()
		Dim tempInfo() As String = GetOnlyId.Split(",")
		Dim sValue As String
		_onlyid.value = ""
		For Each sValue In tempInfo
			_onlyid.value += getValue(sValue)
		Next
	End Sub

	''' <summary>
	''' Does not stamp the change date or time, so chgdate and chgtime keep their constructor values
	''' until SetDateTime runs.
	''' </summary>
	Public Sub New()
		MyBase.New()
		AddEvent()
	End Sub

	''' <summary>
	''' SetDateTime runs before AddEvent, so this object raises no ValueChanging or ValueChanged for
	''' the initial stamping.
	''' </summary>
	Public Sub New(ByVal dDate As Boolean)
		MyBase.New()
		If dDate Then
			SetDateTime()
		End If
		AddEvent()
	End Sub

	''' <summary>
	''' Padded with spaces on both sides so it can be concatenated straight into SQL text. The
	''' statement builders below write the table name Card out literally instead of calling this.
	''' </summary>
	Public Function TableName() As String
		Return " " + "Card" + " "
	End Function

	''' <summary>
	''' Deep copy by serializing into memory and reading back. The two event delegates are detached
	''' first, so outside subscribers are not pulled into the serialized graph. They are restored in
	''' Finally, so this object keeps its subscribers even if Serialize throws. The copy therefore
	''' starts with no outside subscribers to its own events.
	''' </summary>
	Public Function clone() As CardInfo
		Dim mstream As New MemoryStream
		Dim formatter As New BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Clone))
		Dim hChanging As ValueChangingEventHandler = ValueChangingEvent
		Dim hChanged As ValueChangedEventHandler = ValueChangedEvent
		ValueChangingEvent = Nothing
		ValueChangedEvent = Nothing
		Try
			formatter.Serialize(mstream, Me)
		Finally
			ValueChangingEvent = hChanging
			ValueChangedEvent = hChanged
		End Try
		' The stream position sits at the end after Serialize, so it must be rewound before
		' Deserialize can read anything.
		mstream.Seek(0, SeekOrigin.Begin)
		clone = CType(formatter.Deserialize(mstream), CardInfo)
		mstream.Close()
	End Function

	''' <summary>
	''' getValueS matches these numbers as literals 0 to 6 in its Select Case. Renumbering a member
	''' here would silently return a different InfoBase member.
	''' </summary>
	Enum ValueOne
		Value = 0
		OldValue = 1
		ValueType = 2
		IsChanged = 3
		FieldName = 4
		Visible = 5
		Descriptor = 6
	End Enum

	''' <summary>
	''' Property names match without regard to case, so getValue("ID") and getValue("id") both
	''' return the id field's value.
	''' </summary>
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
	''' Scans every public property on each call and compares upper-cased names, returning at the
	''' first match. An unknown name returns Nothing, and so does a GetValueOne value outside 0 to
	''' 6, because the Select falls through and the loop goes on. Callers therefore cannot tell a
	''' missing field from a field whose member is Nothing. CType expects every matching property to
	''' be an InfoBase.
	''' </summary>
	Public Function getValueS(ByVal sName As String, ByVal GetValueOne As ValueOne) As Object
		Dim fInfo As InfoBase
		For Each fld As System.Reflection.PropertyInfo In Me.GetType().GetProperties()
			If UCase(fld.Name) = UCase(sName) Then
				fInfo = CType(fld.GetValue(Me, Nothing), InfoBase)
				Select Case GetValueOne
					Case 0
						Return fInfo.value
					Case 1
						Return fInfo.oldvalue
					Case 2
						Return fInfo.valueType
					Case 3
						Return fInfo.isChanged
					Case 4
						Return fInfo.fieldName
					Case 5
						Return fInfo.visible
					Case 6
						Return fInfo.Descriptor
				End Select
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' The order matters. The timestamps and onlyid are refreshed first, so the statement
	''' MakeDbInsert builds from Me carries the new values. Passing False for either flag keeps
	''' whatever values are already set. This overload passes Nothing where the next one passes the
	''' caller's sOnlyId.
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
	''' Identical preparation to the overload above. The only difference is that the caller's
	''' sOnlyId goes to MakeDbInsert instead of Nothing.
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
	''' Stamps the time and rebuilds onlyid, in that order, before MakeDbUpdate reads the instance.
	''' The caller's update text and where clause are passed through untouched.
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
	''' Short form: MakeDbUpdate receives Nothing for both the update text and the where clause,
	''' leaving only the field lists.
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

	''' <summary>
	''' sWhere is untyped. " Where " is added only when the text is non-empty and, after
	''' upper-casing and trimming, does not already start with WHERE. For example, "id='7'" gives
	''' "Delete from Card  Where id='7'", while "where id='7'" is used as given. An empty string
	''' yields "Delete from Card " with no condition at all.
	''' </summary>
	Public Function DeleteString(ByVal sWhere) As String
		If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
			sWhere = " Where " + sWhere
		Else
		End If
		Return "Delete from Card " + sWhere
	End Function

	''' <summary>
	''' Raw where-text form. GetOne treats a sWhere that is not Nothing as hand-written text and
	''' never calls GetSelectWhere.
	''' </summary>
	Public Function GetOneString(ByVal sSelect As String, ByVal sWhere As String) As String
		Return GetOne(sSelect, sWhere, Nothing, Nothing)
	End Function

	''' <summary>
	''' Passing Nothing for sWhere sends GetOne down the GetSelectWhere path, which builds the
	''' condition from the field and value lists.
	''' </summary>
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
	''' The prefix test uses Contains, not the StartsWith test that DeleteString uses. Any text
	''' holding WHERE anywhere, such as a subquery like "id in (select id from T where x=1)", is
	''' therefore used with no " Where " added in front. An empty sWhere produces no condition, so
	''' the query returns the first row of the table. Any failure is rethrown as
	''' ApplicationException, with the original exception kept as the inner exception.
	''' </summary>
	Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
		Dim strGet As String = ""
		Try
			If sWhere Is Nothing Then
				strGet = SharedTools.GetSelectWhere(sFieldList, sValueList)
			Else
				If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
					strGet = " Where " + sWhere
				Else
					strGet = sWhere
				End If
			End If
			GetOne = "Select Top 1 " + sSelect + " from Card " + strGet
		Catch ex As Exception
			Throw New System.ApplicationException(ex.Message, ex)
		Finally
		End Try
	End Function

	''' <summary>
	''' Same where-clause rules as GetOne, but with no Top 1 limit, so every matching row is
	''' returned.
	''' </summary>
	Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
		Dim strGet As String = ""
		Try
			If sWhere Is Nothing Then
				strGet = SharedTools.GetSelectWhere(sFieldList, sValueList)
			Else
				If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
					strGet = " Where " + sWhere
				Else
					strGet = sWhere
				End If
			End If
			GetMore = "Select  " + sSelect + " from Card " + strGet
		Catch ex As Exception
			Throw New System.ApplicationException(ex.Message, ex)
		Finally
		End Try
	End Function

	''' <summary>
	''' Fills this same instance rather than a new one, and returns Me. Each column whose
	''' lower-cased name matches a property is loaded, but the cell is read by the InfoBase's
	''' fieldName, not by the column name. value and oldvalue become equal, and isChanged is
	''' cleared, so the row counts as unmodified. Columns with no matching property are skipped, and
	''' fields with no column keep their earlier values. Database nulls arrive as DBNull.Value. For
	''' columns "ID", "mc" and "extra", id and mc are loaded and Me is returned. Nothing is returned
	''' only when no column matched.
	''' </summary>
	Public Function Convert(ByVal dRow As DataRow) As CardInfo
		If dRow Is Nothing Then
			Return Nothing
		Else
			Dim dC As DataColumn
			Dim fInfo As InfoBase
			Dim fldx As System.Reflection.PropertyInfo
			Dim dFind As Boolean = False
			For Each dC In dRow.Table.Columns
				fldx = Me.GetType().GetProperty(LCase(dC.ColumnName))
				If Not fldx Is Nothing Then
					fInfo = CType(fldx.GetValue(Me, Nothing), InfoBase)
					fInfo.value = dRow.Item(fInfo.fieldName)
					fInfo.oldvalue = dRow.Item(fInfo.fieldName)
					fInfo.isChanged = False
					fInfo.visible = True
					dFind = True
				End If
			Next
			If dFind Then
				Return Me
			Else
				Return Nothing
			End If
		End If
	End Function

	''' <summary>
	''' Each item is read late-bound through .name and .value. Unlike the DataRow overload, dFind
	''' becomes True for any non-empty list, even when no name matches a property. Only an empty
	''' list returns Nothing.
	''' </summary>
	Public Function Convert(ByVal Reader As ArrayList) As CardInfo
		If Reader Is Nothing Then
			Return Nothing
		Else
			Dim dFind As Boolean = False
			Dim fInfo As InfoBase
			Dim fldx As System.Reflection.PropertyInfo
			For iIndex As Integer = 0 To Reader.Count - 1
				dFind = True
				fldx = Me.GetType().GetProperty(LCase(Reader.Item(iIndex).name))
				If Not fldx Is Nothing Then
					fInfo = CType(fldx.GetValue(Me, Nothing), InfoBase)
					fInfo.value = Reader.Item(iIndex).value
					fInfo.oldvalue = Reader.Item(iIndex).value
					fInfo.isChanged = False
					fInfo.visible = True
				Else
				End If
			Next
			If dFind Then
				Return Me
			Else
				Return Nothing
			End If
		End If
	End Function

	''' <summary>
	''' Works in the opposite direction: it copies the given instance's values into a row and never
	''' touches Me. Each value passes through SharedTools.ReturnValue before it is stored. A Nothing
	''' row is ignored.
	''' </summary>
	Public Sub Convert(ByVal _CardInfo As CardInfo, ByRef dRow As DataRow)
		If dRow Is Nothing Then
		Else
			Dim dC As DataColumn
			Dim fInfo As InfoBase
			Dim fldx As System.Reflection.PropertyInfo
			For Each dC In dRow.Table.Columns
				fldx = _CardInfo.GetType().GetProperty(LCase(dC.ColumnName))
				If Not fldx Is Nothing Then
					fInfo = CType(fldx.GetValue(_CardInfo, Nothing), InfoBase)
                       dRow.Item(fInfo.fieldName) = SharedTools.ReturnValue(fInfo.value)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Sets only value, stopping at the first property that matches without regard to case.
	''' oldvalue is left alone, so getOldValue still reports the loaded value. An unknown name is
	''' ignored without any error.
	''' </summary>
	Public Sub SetValue(ByVal sName As String, ByVal value As Object)
		Dim fInfo As InfoBase
		For Each fld As System.Reflection.PropertyInfo In Me.GetType().GetProperties()
			If UCase(fld.Name) = UCase(sName) Then
				fInfo = CType(fld.GetValue(Me, Nothing), InfoBase)
				fInfo.value = value
				Exit For
			End If
		Next
	End Sub

	''' <summary>
	''' Makes every field's current value its new baseline by copying value into oldvalue. isChanged
	''' is not reset here. The CType requires every public property to be an InfoBase.
	''' </summary>
	Public Sub AcceptChanges()
		Dim fInfo As InfoBase
		For Each fld As System.Reflection.PropertyInfo In Me.GetType().GetProperties()
			fInfo = CType(fld.GetValue(Me, Nothing), InfoBase)
			fInfo.oldvalue = fInfo.value
		Next
	End Sub

	''' <summary>
	''' Passes the same key list that SetOnlyId uses, so both derive from the names returned by
	''' GetOnlyId.
	''' </summary>
	Public Function GetOnlyidAnd() As String
		Return SharedTools.MakeOnlyidString(Me, GetOnlyId)
	End Function

	''' <summary>
	''' Accepts any object. Each of its public properties that holds an InfoBase is copied by that
	''' InfoBase's name, not its property name, through SetValue. Names with no property here are
	''' dropped, and oldvalue here stays unchanged.
	''' </summary>
	Public Sub CopyValuesToMe(ByVal oInfo As Object)
		If oInfo Is Nothing Then
			Return
		Else
			Dim tInfo As InfoBase
			For Each fld As System.Reflection.PropertyInfo In oInfo.GetType().GetProperties()
				tInfo = TryCast(fld.GetValue(oInfo, Nothing), InfoBase)
				If Not tInfo Is Nothing Then
					SetValue(tInfo.name, tInfo.value)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Comma-separated property names that form the record key, read by SetOnlyId and GetOnlyidAnd.
	''' Adding a name changes both the onlyid value and the key string built from this list.
	''' </summary>
	Public Function GetOnlyId() As String
		Return "id"
	End Function

End Class
