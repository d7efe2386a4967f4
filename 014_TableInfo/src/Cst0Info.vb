' Represents one row of the Cst0 table as seventeen InfoBase column holders, each exposed through
' a public property, and builds SQL text for that table. The value accessors, the Convert methods,
' AcceptChanges and the event wiring all use reflection: they walk the class's public properties,
' match a name, and read or write the InfoBase behind it. Values enter through Convert or
' SetValue. Before Insert or Update text is built, the chgdate and chgtime stamps and the onlyid
' key are refreshed, and the statement itself is then assembled by SharedTools. Change events from
' each column are re-raised as this object's own events.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System

''' <summary>
''' Serializable so that clone can copy the whole object, including every InfoBase field, through
''' BinaryFormatter.
''' </summary>
<Serializable()> _
Public Class Cst0Info
    ''' <summary>
    ''' NonSerialized means the subscribers to these two events are not carried into the copy that
    ''' clone produces.
    ''' </summary>
    <NonSerialized()> Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
    <NonSerialized()> Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)
    ''' <summary>
    ''' Each holder gets its column name in three of its four constructor arguments. Property names
    ''' must equal the lower-cased column names, because getValueS, SetValue and Convert all find a
    ''' column by property name.
    ''' </summary>
    Dim _no1 As InfoBase = New InfoBase("no1", "no1", "", "no1")
    Dim _ny1 As InfoBase = New InfoBase("ny1", "ny1", "", "ny1")
    Dim _ny2 As InfoBase = New InfoBase("ny2", "ny2", "", "ny2")
    Dim _time1 As InfoBase = New InfoBase("time1", "time1", "", "time1")
    Dim _time2 As InfoBase = New InfoBase("time2", "time2", "", "time2")
    Dim _id As InfoBase = New InfoBase("id", "id", "", "id")
    Dim _spz As InfoBase = New InfoBase("spz", "spz", "", "spz")
    Dim _cxmode As InfoBase = New InfoBase("cxmode", "cxmode", "", "cxmode")
    Dim _selectspz As InfoBase = New InfoBase("selectspz", "selectspz", "", "selectspz")
    Dim _selectrow As InfoBase = New InfoBase("selectrow", "selectrow", "", "selectrow")
    Dim _tabletype As InfoBase = New InfoBase("tabletype", "tabletype", "", "tabletype")
    Dim _isonce As InfoBase = New InfoBase("isonce", "isonce", "", "isonce")
    Dim _repeat As InfoBase = New InfoBase("repeat", "repeat", "", "repeat")
    ''' <summary>
    ''' chgdate and chgtime are the only holders given a non-empty third argument. SetDateTime
    ''' overwrites their values whenever stamping is requested.
    ''' </summary>
    Dim _chgdate As InfoBase = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate")
    Dim _chgtime As InfoBase = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime")
    Dim _chgmode As InfoBase = New InfoBase("chgmode", "chgmode", "", "chgmode")
    Dim _onlyid As InfoBase = New InfoBase("onlyid", "onlyid", "", "onlyid")


    ''' <summary>
    ''' Selects which attribute of an InfoBase getValueS returns. Each getValue wrapper below passes
    ''' exactly one member.
    ''' </summary>
    Public Enum ValueOne
        Value
        OldValue
        ValueType
        IsChanged
        FieldName
        Visible
        Descriptor
    End Enum

    ''' <summary>
    ''' Subscribes to both events of whichever InfoBase each public property holds when this runs,
    ''' and re-raises them through VChanging and VChanged, so a listener on this object hears about
    ''' every column. TryCast skips any property that is not an InfoBase. A holder assigned later
    ''' through a property setter is not wired by this call.
    ''' </summary>
    Private Sub AddEvent()
        Dim oo As InfoBase = Nothing
        Dim FF As PropertyInfo
        Dim FFs() As PropertyInfo
        FFs = Me.GetType.GetProperties
        For Each FF In FFs
            oo = TryCast(FF.GetValue(Me, Nothing), InfoBase)
            If oo IsNot Nothing Then
                AddHandler oo.ValueChanging, AddressOf VChanging
                AddHandler oo.ValueChanged, AddressOf VChanged
            End If
        Next
    End Sub
    ''' <summary>
    ''' Passes the column's field name and value on unchanged.
    ''' </summary>
    Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanging(FieldName, value)
    End Sub
    Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanged(FieldName, value)
    End Sub

    ''' <summary>
    ''' Getters return the held InfoBase object itself, so changes made through it act on this row's
    ''' column. The setter swaps the holder without calling AddEvent.
    ''' </summary>
    Public Property no1() As InfoBase
        Get
            Return _no1
        End Get
        Set(ByVal value As InfoBase)
            _no1 = value
        End Set
    End Property
    Public Property ny1() As InfoBase
        Get
            Return _ny1
        End Get
        Set(ByVal value As InfoBase)
            _ny1 = value
        End Set
    End Property
    Public Property ny2() As InfoBase
        Get
            Return _ny2
        End Get
        Set(ByVal value As InfoBase)
            _ny2 = value
        End Set
    End Property
    Public Property time1() As InfoBase
        Get
            Return _time1
        End Get
        Set(ByVal value As InfoBase)
            _time1 = value
        End Set
    End Property
    Public Property time2() As InfoBase
        Get
            Return _time2
        End Get
        Set(ByVal value As InfoBase)
            _time2 = value
        End Set
    End Property
    Public Property id() As InfoBase
        Get
            Return _id
        End Get
        Set(ByVal value As InfoBase)
            _id = value
        End Set
    End Property
    Public Property spz() As InfoBase
        Get
            Return _spz
        End Get
        Set(ByVal value As InfoBase)
            _spz = value
        End Set
    End Property
    Public Property cxmode() As InfoBase
        Get
            Return _cxmode
        End Get
        Set(ByVal value As InfoBase)
            _cxmode = value
        End Set
    End Property
    Public Property selectspz() As InfoBase
        Get
            Return _selectspz
        End Get
        Set(ByVal value As InfoBase)
            _selectspz = value
        End Set
    End Property
    Public Property selectrow() As InfoBase
        Get
            Return _selectrow
        End Get
        Set(ByVal value As InfoBase)
            _selectrow = value
        End Set
    End Property
    Public Property tabletype() As InfoBase
        Get
            Return _tabletype
        End Get
        Set(ByVal value As InfoBase)
            _tabletype = value
        End Set
    End Property
    Public Property isonce() As InfoBase
        Get
            Return _isonce
        End Get
        Set(ByVal value As InfoBase)
            _isonce = value
        End Set
    End Property
    Public Property repeat() As InfoBase
        Get
            Return _repeat
        End Get
        Set(ByVal value As InfoBase)
            _repeat = value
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
    Public Property chgmode() As InfoBase
        Get
            Return _chgmode
        End Get
        Set(ByVal value As InfoBase)
            _chgmode = value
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
    ''' Both stamps come from a single Date.Now reading, so the date part and the time part always
    ''' describe the same instant. They are stored as text in yyyy-MM-dd and 24-hour HH:mm:ss form.
    ''' </summary>
    Public Sub SetDateTime()
        Dim dNow As Date = Date.Now
        Me._chgdate.value = Format(dNow, "yyyy-MM-dd")
        Me._chgtime.value = Format(dNow, "HH:mm:ss")

        ' Clearing the flag after the assignments leaves both stamps with isChanged False,
        ' whatever the value setter did to it.
        Me._chgdate.isChanged = False
        Me._chgtime.isChanged = False

    End Sub
    ''' <summary>
    ''' Rebuilds onlyid by concatenating the values of the key columns in GetOnlyId order, with no
    ''' separator. For example, no1 'A', id '7' and spz 'X' give 'A7X'. The field is reset to an
    ''' empty string first, so repeated calls do not append to the previous result.
    ''' </summary>
    Public Sub SetOnlyId()
        Dim a() As String = GetOnlyId.Split(New Char() {","c})
        Dim b As String
        Me._onlyid.value = ""
        For Each b In a
            Me._onlyid.value += getValue(b)
        Next
    End Sub
    ''' <summary>
    ''' Only wires the column events; chgdate and chgtime keep their initial values.
    ''' </summary>
    Public Sub New()
        AddEvent()
    End Sub
    ''' <summary>
    ''' Passing True stamps chgdate and chgtime before AddEvent runs, so any change events caused by
    ''' the stamping are not forwarded by this object.
    ''' </summary>
    Public Sub New(ByVal dDate As Boolean)
        If dDate Then
            SetDateTime()
        End If
        AddEvent()
    End Sub
    ''' <summary>
    ''' Returns the table name padded with one space on each side, ' Cst0 ', ready to sit between
    ''' SQL keywords as CheckString uses it.
    ''' </summary>
    Public Function TableName() As String
        TableName = " " & "Cst0" & " "
    End Function
    ''' <summary>
    ''' Makes a deep copy by serializing to a memory stream and reading it back with a Clone
    ''' streaming context. BinaryFormatter does not run a constructor for the copy, so AddEvent is
    ''' never called on it, and the NonSerialized events leave it with no subscribers.
    ''' </summary>
    Public Function clone() As Cst0Info
        Dim m As MemoryStream
        Dim b As BinaryFormatter
        Dim c As Cst0Info
        Dim s As StreamingContext
        m = New MemoryStream
        s = New StreamingContext(StreamingContextStates.Clone)
        b = New BinaryFormatter(Nothing, s)
        b.Serialize(m, Me)

        'Reset the stream
        m.Seek(0, SeekOrigin.Begin)

        'Deserialization
        c = CType(b.Deserialize(m), Cst0Info)
        m.Close()
        clone = c
    End Function
    ''' <summary>
    ''' Each thin wrapper names one ValueOne member and lets getValueS find the column.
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
    ''' Scans all public properties and compares names in upper case, so 'ID', 'Id' and 'id' all
    ''' reach the id column; the first match returns the chosen attribute of its InfoBase. An
    ''' unknown name falls through the loop and returns Nothing, which a caller cannot tell apart
    ''' from a column whose value is Nothing.
    ''' </summary>
    Public Function getValueS(ByVal sName As String, ByVal GetValueOne As ValueOne) As Object
        Dim FF As PropertyInfo
        Dim FFs() As PropertyInfo
        Dim oo As InfoBase
        FFs = Me.GetType.GetProperties
        For Each FF In FFs
            If UCase(FF.Name) = UCase(sName) Then
                oo = FF.GetValue(Me, Nothing)
                Select Case GetValueOne
                    Case ValueOne.Value
                        Return oo.value
                    Case ValueOne.OldValue
                        Return oo.oldvalue
                    Case ValueOne.ValueType
                        Return oo.valueType
                    Case ValueOne.Descriptor
                        Return oo.Descriptor
                    Case ValueOne.FieldName
                        Return oo.fieldName
                    Case ValueOne.Visible
                        Return oo.visible
                    Case ValueOne.IsChanged
                        Return oo.isChanged
                End Select
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Optionally refreshes the chg stamps and rebuilds onlyid before handing off to
    ''' SharedTools.MakeDbInsert, so the generated text carries the current values; both flags
    ''' default to True. This overload passes Nothing where the other overload passes an explicit
    ''' sOnlyId.
    ''' </summary>
    Public Function InsertString(ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            Me.SetDateTime()
        End If
        If dAutoOnlyid Then
            Me.SetOnlyId()
        End If
        Return SharedTools.MakeDbInsert(Me, Nothing, sOnlyidList, sNoInsert)
    End Function
    ''' <summary>
    ''' Same steps as the overload above, but forwards the caller's sOnlyId to MakeDbInsert.
    ''' </summary>
    Public Function InsertString(ByVal sOnlyId As String, ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            Me.SetDateTime()
        End If
        If dAutoOnlyid Then
            Me.SetOnlyId()
        End If
        Return SharedTools.MakeDbInsert(Me, sOnlyId, sOnlyidList, sNoInsert)
    End Function
    ''' <summary>
    ''' Refreshes the stamps and onlyid first, as for inserts. SharedTools.MakeDbUpdate then builds
    ''' the text from the caller's update string, key field list, excluded fields and where clause.
    ''' </summary>
    Public Function UpdateString(ByVal sUpdateString As String, ByVal sWhereFieldList As String, ByVal sNoUpDate As String, ByVal sWhere As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            Me.SetDateTime()
        End If
        If dAutoOnlyid Then
            Me.SetOnlyId()
        End If

        Return SharedTools.MakeDbUpdate(Me, sUpdateString, sWhereFieldList, sNoUpDate, sWhere)
    End Function
    ''' <summary>
    ''' Passes Nothing for both the update string and the where clause, so MakeDbUpdate works from
    ''' sWhereFieldList and sNoUpDate alone.
    ''' </summary>
    Public Function UpdateString(ByVal sWhereFieldList As String, ByVal sNoUpDate As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            Me.SetDateTime()
        End If
        If dAutoOnlyid Then
            Me.SetOnlyId()
        End If

        Return SharedTools.MakeDbUpdate(Me, Nothing, sWhereFieldList, sNoUpDate, Nothing)
    End Function
    ''' <summary>
    ''' sWhere is untyped, so it is late-bound into the string operations. ' Where ' is prepended
    ''' unless the trimmed text already begins with WHERE in any letter case, or the text is empty.
    ''' For example, "id='1'" gives "Delete from Cst0  Where id='1'", while an empty string gives a
    ''' statement with no condition.
    ''' </summary>
    Public Function DeleteString(ByVal sWhere) As String
        Dim sWhere_temp As String
        If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
            sWhere_temp = " Where " + sWhere
        Else
            sWhere_temp = sWhere
        End If

        Return "Delete from " & "Cst0" & " " & sWhere_temp
    End Function
    ''' <summary>
    ''' One overload takes a ready-made condition and the other takes field and value lists. Each
    ''' passes Nothing for the inputs it does not use, and GetOne uses that Nothing to choose its
    ''' branch.
    ''' </summary>
    Public Function GetOneString(ByVal sSelect As String, ByVal sWhere As String) As String
        Return GetOne(sSelect, sWhere, Nothing, Nothing)
    End Function
    Public Function GetOneString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Return GetOne(sSelect, Nothing, sFieldList, sValueList)
    End Function

    ''' <summary>
    ''' Same pair of overloads as GetOneString, but the result selects every matching row rather
    ''' than only the first.
    ''' </summary>
    Public Function GetMoreString(ByVal sSelect As String, ByVal sWhere As String) As String
        Return GetMore(sSelect, sWhere, Nothing, Nothing)
    End Function

    Public Function GetMoreString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Return GetMore(sSelect, Nothing, sFieldList, sValueList)
    End Function
    ''' <summary>
    ''' When sWhere is Nothing, SharedTools.GetSelectWhere builds the condition from the two lists.
    ''' Otherwise ' Where ' is added unless WHERE appears anywhere in the text (in any letter case)
    ''' or the text is empty; this test uses Contains, whereas DeleteString uses StartsWith. For
    ''' example, sSelect '*' with sWhere "id='1'" gives "Select Top 1 * from Cst0  Where id='1'".
    ''' Any exception is rethrown as an ApplicationException with the same message and the original
    ''' as its inner exception.
    ''' </summary>
    Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sWhere_temp As String = ""
        Try
            If sWhere Is Nothing Then
                sWhere_temp = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
                    sWhere_temp = " Where " + sWhere
                Else
                    sWhere_temp = sWhere
                End If
            End If
            Return "Select Top 1 " & sSelect & " from " & "Cst0" & " " & sWhere_temp
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Handles the condition exactly as GetOne does; only the leading 'Select ' differs, since it
    ''' has no Top limit.
    ''' </summary>
    Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sWhere_temp As String = ""
        Try
            If sWhere Is Nothing Then
                sWhere_temp = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
                    sWhere_temp = " Where " + sWhere
                Else
                    sWhere_temp = sWhere
                End If
            End If
            Return "Select  " & sSelect & " from " & "Cst0" & " " & sWhere_temp
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' 给对象赋值 另一个对象必须包含本对象的所有字段
    ''' </summary>
    ''' <param name="dRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Convert(ByVal dRow As DataRow) As Cst0Info
        ' Fills this object in place. Each column name is lower-cased to find a property, because
        ' GetProperty matches case-sensitively, but the cell is then read by the holder's
        ' fieldName. value and oldvalue both receive the cell, isChanged is cleared and visible is
        ' set True. Returns Me if at least one column matched, and Nothing for a null row or a row
        ' with no matching columns.
        If dRow Is Nothing Then
            Return Nothing
        Else
            Dim xCol As DataColumn
            Dim dRet As Boolean = False
            Dim oo As InfoBase
            Dim o As PropertyInfo
            For Each xCol In dRow.Table.Columns
                o = Me.GetType.GetProperty(LCase(xCol.ColumnName))
                If Not o Is Nothing Then
                    oo = o.GetValue(Me, Nothing)
                    oo.value = dRow.Item(oo.fieldName)
                    oo.oldvalue = dRow.Item(oo.fieldName)
                    oo.isChanged = False
                    oo.visible = True
                    dRet = True
                End If
            Next
            If dRet Then
                Return Me
            Else
                Return Nothing
            End If
        End If
    End Function
    ''' <summary>
    ''' 给对象赋值 另一个对象必须包含本对象的所有字段
    ''' </summary>
    ''' <param name="Reader"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Convert(ByVal Reader As ArrayList) As Cst0Info
        ' Works like the DataRow form, for a list whose items expose name and value, which are
        ' read late-bound under Option Strict Off. Here dRet is set for every item, matched or
        ' not, so any non-empty list returns Me and only an empty or null list returns Nothing.
        If Reader Is Nothing Then
            Return Nothing
        Else
            Dim dRet As Boolean = False
            Dim oo As InfoBase
            Dim o As PropertyInfo
            For i As Integer = 0 To Reader.Count - 1
                dRet = True
                o = Me.GetType.GetProperty(LCase(Reader.Item(i).name))
                If Not o Is Nothing Then
                    oo = o.GetValue(Me, Nothing)
                    oo.value = Reader(i).value
                    oo.oldvalue = Reader(i).value
                    oo.isChanged = False
                    oo.visible = True
                End If
            Next
            If dRet Then
                Return Me
            Else
                Return Nothing
            End If
        End If
    End Function
    ''' <summary>
    ''' 要求目标对象包含对象的所有字段 目标对象不动
    ''' </summary>
    ''' <param name="_Cst0Info"></param>
    ''' <param name="dRow"></param>
    ''' <remarks></remarks>
    Public Sub Convert(ByVal _Cst0Info As Cst0Info, ByRef dRow As DataRow)
        ' Copies in the other direction, from _Cst0Info into the given row, for each row column
        ' that names a property. Each value passes through SharedTools.ReturnValue and the cell is
        ' addressed by fieldName. The row object is changed in place; a null row does nothing.
        Dim xCol As DataColumn
        Dim dRet As Boolean = False
        Dim oo As InfoBase
        Dim o As PropertyInfo
        If dRow Is Nothing Then
            Exit Sub
        Else
            For Each xCol In dRow.Table.Columns
                o = _Cst0Info.GetType.GetProperty(LCase(xCol.ColumnName))
                If Not o Is Nothing Then
                    oo = o.GetValue(_Cst0Info, Nothing)
                    dRow.Item(oo.fieldName) = SharedTools.ReturnValue(oo.value)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' 设置值
    ''' </summary>
    ''' <param name="sName">字段名</param>
    ''' <param name="value">对象</param>
    ''' <remarks></remarks>
    Public Sub SetValue(ByVal sName As String, ByVal value As Object)
        ' Uses the same case-insensitive lookup as getValueS. The first matching column receives
        ' the value through its value setter, and the loop stops. A name with no matching property
        ' is ignored without error.
        Dim FF As PropertyInfo
        Dim FFs() As PropertyInfo
        Dim oo As InfoBase
        FFs = Me.GetType.GetProperties
        For Each FF In FFs
            If UCase(FF.Name) = UCase(sName) Then
                oo = FF.GetValue(Me, Nothing)
                oo.value = value
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' 将所有的oldValue赋成值
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AcceptChanges()
        ' Copies every column's value into oldvalue; isChanged is left as it is. The CType call
        ' requires every public property to return an InfoBase.
        Dim FF As PropertyInfo
        Dim FFs() As PropertyInfo
        Dim oo As InfoBase
        FFs = Me.GetType.GetProperties
        For Each FF In FFs
            oo = CType(FF.GetValue(Me, Nothing), InfoBase)
            oo.oldvalue = oo.value
        Next
    End Sub

    ''' <summary>
    ''' 生成主键过滤的条件
    ''' </summary>
    ''' <returns>Where id='dd' and type=2 …………</returns>
    ''' <remarks></remarks>
    Public Function GetOnlyidAnd() As String
        ' Hands the key list from GetOnlyId to SharedTools.MakeOnlyidString, which builds the key
        ' condition from this row's values.
        Return SharedTools.MakeOnlyidString(Me, GetOnlyId)
    End Function
    ''' <summary>
    ''' 是否存在表 
    ''' </summary>
    ''' <param name="oTab">表对象</param>
    ''' <returns>是否存在</returns>
    ''' <remarks></remarks>
    Public Function iFExistInTab(ByVal oTab As DataTable) As Boolean
        ' Looks only at the table: returns True when it is non-null and has at least one row,
        ' regardless of this object's values.
        iFExistInTab = False
        If oTab Is Nothing Then
            Exit Function
        Else
            If oTab.Rows.Count <= 0 Then
                Exit Function
            End If
        End If
        iFExistInTab = True
    End Function

    ''' <summary>
    ''' 用主键和条件 生成Select语句
    ''' </summary>
    ''' <returns>select</returns>
    ''' <remarks></remarks>
    Public Function CheckString() As String
        ' Builds a probe query that returns 'Y' for the first row whose key columns match this
        ' object, so a result with a row means the key already exists.
        Return "Select Top 1 '" & "Y" & "' from  " & TableName() & " Where " & GetOnlyidAnd()
    End Function
    ''' <summary>
    ''' 用主键和条件 生成Update语句
    ''' </summary>
    ''' <returns>Update 语句</returns>
    ''' <remarks></remarks>
    Public Function CheckHaveRun() As String
        ' Calls the four-argument UpdateString with the key condition as sWhereFieldList and no
        ' excluded fields. Its default flags also refresh the stamps and onlyid.
        Return UpdateString(GetOnlyidAnd, "")
    End Function
    ''' <summary>
    ''' 用主键和条件 生成Insert语句
    ''' </summary>
    ''' <returns>Insert语句</returns>
    ''' <remarks></remarks>
    Public Function CheckNoHaveRun() As String
        ' With two string arguments this resolves to the first InsertString overload, so GetOnlyId
        ' becomes sOnlyidList and sNoInsert is empty. The default flags refresh the stamps and
        ' onlyid.
        Return InsertString(GetOnlyId, "")
    End Function
    ''' <summary>
    ''' 将另一个对象中的value值付给本对象
    ''' </summary>
    ''' <param name="oInfo">另一个对象</param>
    ''' <remarks></remarks>
    Public Sub CopyValuesToMe(ByVal oInfo As Object)
        ' Accepts an object of any type. Each of its public properties that holds an InfoBase is
        ' copied through SetValue by the holder's own name, not by the property name, so names
        ' with no column here are skipped. Only value is passed across.
        Dim oo As InfoBase
        Dim oS As PropertyInfo()
        Dim oPro As PropertyInfo
        If oInfo Is Nothing Then Exit Sub
        oS = oInfo.GetType.GetProperties
        For Each oPro In oS
            oo = TryCast(oPro.GetValue(oInfo, Nothing), InfoBase)
            If Not oo Is Nothing Then
                SetValue(oo.name, oo.value)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Lists the key columns, comma-separated with no spaces, because SetOnlyId splits on the comma
    ''' alone. SetOnlyId, GetOnlyidAnd and CheckNoHaveRun all read this list.
    ''' </summary>
    Public Function GetOnlyId() As String
        Return "no1,id,spz"
    End Function
End Class
