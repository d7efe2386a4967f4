' Represents one Cst1 row as a set of InfoBase fields, one per column, each holding a current
' value and an old value plus metadata, and turns that row into SQL text for insert, update,
' delete and select. Fields are reached through typed properties or by name through reflection
' (getValueS, SetValue, the Convert overloads), so every public property must be an InfoBase whose
' property name matches its column. The constructors build all fields and then call AddEvent,
' which relays each field's change events through this object's own ValueChanging and
' ValueChanged. By default the insert and update builders stamp chgdate and chgtime and rebuild
' onlyid before handing the object to SharedTools. Loading from a DataRow or a list sets oldvalue
' equal to value, and AcceptChanges does the same after edits.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
<Serializable()> _
Public Class Cst1Info
    ''' <summary>
    ''' Each column of the row is one InfoBase, exposing value, oldvalue, valueType, Descriptor,
    ''' fieldName, visible and isChanged as read by getValueS; both constructors create every one of
    ''' them, so none starts as Nothing.
    ''' </summary>
    Private _no1 As InfoBase
    Private _ny1 As InfoBase
    Private _ny2 As InfoBase
    Private _time1 As InfoBase
    Private _time2 As InfoBase
    Private _id As InfoBase
    Private _spz As InfoBase
    Private _idsp As InfoBase
    Private _sl As InfoBase
    Private _je As InfoBase
    Private _otherje As InfoBase
    Private _cb As InfoBase
    Private _typename As InfoBase
    Private _lw As InfoBase
    Private _xg As InfoBase
    Private _selectnum As InfoBase
    Private _isonce As InfoBase
    Private _rowisonce As InfoBase
    Private _ifbs As InfoBase
    Private _chgdate As InfoBase
    Private _chgtime As InfoBase
    Private _chgmode As InfoBase
    Private _onlyid As InfoBase
    ''' <summary>
    ''' Raised with the field name and value whenever a relayed InfoBase field raises its own event;
    ''' NonSerialized keeps subscribers out of the copy made by clone, and deserialization runs no
    ''' constructor, so the copy never calls AddEvent either.
    ''' </summary>
    <NonSerialized()> Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
    <NonSerialized()> Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)
    ''' <summary>
    ''' Walks every public property by reflection and subscribes to the InfoBase it currently holds,
    ''' so it must run after all fields are assigned; a property still Nothing is skipped by
    ''' TryCast. A field replaced later through its property setter gets no handler, so its changes
    ''' are not relayed.
    ''' </summary>
    Private Sub AddEvent()
        Dim oInfo As InfoBase = Nothing
        For Each oPi As System.Reflection.PropertyInfo In Me.GetType.GetProperties
            oInfo = TryCast(oPi.GetValue(Me, Nothing), InfoBase)
            If Not oInfo Is Nothing Then
                AddHandler oInfo.ValueChanging, AddressOf VChanging
                AddHandler oInfo.ValueChanged, AddressOf VChanged
            End If
        Next
    End Sub
    ''' <summary>
    ''' Forwards a field's arguments unchanged, letting listeners subscribe once here instead of to
    ''' each field.
    ''' </summary>
    Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanging(FieldName, value)
    End Sub
    Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanged(FieldName, value)
    End Sub
    ''' <summary>
    ''' The properties below are plain get/set wrappers; their names are what getValueS, SetValue
    ''' and the Convert overloads match against, so renaming one changes the name callers and column
    ''' mapping must use.
    ''' </summary>
    Public Property no1() As InfoBase
        Get
            Return _no1
        End Get
        Set(ByVal Value As InfoBase)
            _no1 = Value
        End Set
    End Property
    Public Property ny1() As InfoBase
        Get
            Return _ny1
        End Get
        Set(ByVal Value As InfoBase)
            _ny1 = Value
        End Set
    End Property
    Public Property ny2() As InfoBase
        Get
            Return _ny2
        End Get
        Set(ByVal Value As InfoBase)
            _ny2 = Value
        End Set
    End Property
    Public Property time1() As InfoBase
        Get
            Return _time1
        End Get
        Set(ByVal Value As InfoBase)
            _time1 = Value
        End Set
    End Property
    Public Property time2() As InfoBase
        Get
            Return _time2
        End Get
        Set(ByVal Value As InfoBase)
            _time2 = Value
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
    Public Property spz() As InfoBase
        Get
            Return _spz
        End Get
        Set(ByVal Value As InfoBase)
            _spz = Value
        End Set
    End Property
    Public Property idsp() As InfoBase
        Get
            Return _idsp
        End Get
        Set(ByVal Value As InfoBase)
            _idsp = Value
        End Set
    End Property
    Public Property sl() As InfoBase
        Get
            Return _sl
        End Get
        Set(ByVal Value As InfoBase)
            _sl = Value
        End Set
    End Property
    Public Property je() As InfoBase
        Get
            Return _je
        End Get
        Set(ByVal Value As InfoBase)
            _je = Value
        End Set
    End Property
    Public Property otherje() As InfoBase
        Get
            Return _otherje
        End Get
        Set(ByVal Value As InfoBase)
            _otherje = Value
        End Set
    End Property
    Public Property cb() As InfoBase
        Get
            Return _cb
        End Get
        Set(ByVal Value As InfoBase)
            _cb = Value
        End Set
    End Property
    Public Property typename() As InfoBase
        Get
            Return _typename
        End Get
        Set(ByVal Value As InfoBase)
            _typename = Value
        End Set
    End Property
    Public Property lw() As InfoBase
        Get
            Return _lw
        End Get
        Set(ByVal Value As InfoBase)
            _lw = Value
        End Set
    End Property
    Public Property xg() As InfoBase
        Get
            Return _xg
        End Get
        Set(ByVal Value As InfoBase)
            _xg = Value
        End Set
    End Property
    Public Property selectnum() As InfoBase
        Get
            Return _selectnum
        End Get
        Set(ByVal Value As InfoBase)
            _selectnum = Value
        End Set
    End Property
    Public Property isonce() As InfoBase
        Get
            Return _isonce
        End Get
        Set(ByVal Value As InfoBase)
            _isonce = Value
        End Set
    End Property
    Public Property rowisonce() As InfoBase
        Get
            Return _rowisonce
        End Get
        Set(ByVal Value As InfoBase)
            _rowisonce = Value
        End Set
    End Property
    Public Property ifbs() As InfoBase
        Get
            Return _ifbs
        End Get
        Set(ByVal Value As InfoBase)
            _ifbs = Value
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
    Public Property onlyid() As InfoBase
        Get
            Return _onlyid
        End Get
        Set(ByVal Value As InfoBase)
            _onlyid = Value
        End Set
    End Property
    Public Sub SetDateTime()
        ' Date.Now is read once so the date and time stamps come from the same instant; they are
        ' formatted as year-month-day text and 24-hour hours:minutes:seconds text.
        Dim dNow As Date = Date.Now
        _chgdate.value = Format(dNow, "yyyy-MM-dd")
        _chgtime.value = Format(dNow, "HH:mm:ss")
        ' Resets isChanged after writing, so the stamps end up unmarked whatever the value setter
        ' does with that flag.
        _chgdate.isChanged = False
        _chgtime.isChanged = False
    End Sub
    ''' <summary>
    ''' Builds onlyid from the comma-separated names returned by GetOnlyId, concatenated in list
    ''' order with no separator; e.g. a list id,spz with text values A1 and X would give A1X.
    ''' </summary>
    Public Sub SetOnlyId()
        Dim sNames As String = GetOnlyId()
        Dim aItem() As String = sNames.Split(","c)
        Dim sName As String
        ' Cleared before the loop so that repeated calls rebuild the key instead of appending to
        ' the previous one.
        ' onlyid is one of its own keys here: it keeps the value it was given.
        If Array.IndexOf(aItem, "onlyid") >= 0 Then Exit Sub
        _onlyid.value = ""
        For Each sName In aItem
            ' Each name goes through getValue, so the lookup ignores case and an unknown name
            ' yields Nothing.
            _onlyid.value += getValue(sName)
        Next
    End Sub
    ''' <summary>
    ''' Creates every field with its name and a default of empty text, or 0 for sl, je, otherje, xg
    ''' and selectnum; chgdate and chgtime start at the fixed values shown. AddEvent comes last
    ''' because it needs all fields to exist.
    ''' </summary>
    Public Sub New()
        _no1 = New InfoBase("no1", "no1", "", "no1", 0, 0)
        _ny1 = New InfoBase("ny1", "ny1", "", "ny1", 0, 0)
        _ny2 = New InfoBase("ny2", "ny2", "", "ny2", 0, 0)
        _time1 = New InfoBase("time1", "time1", "", "time1", 0, 0)
        _time2 = New InfoBase("time2", "time2", "", "time2", 0, 0)
        _id = New InfoBase("id", "id", "", "id", 0, 0)
        _spz = New InfoBase("spz", "spz", "", "spz", 0, 0)
        _idsp = New InfoBase("idsp", "idsp", "", "idsp", 0, 0)
        _sl = New InfoBase("sl", "sl", 0, "sl", 0, 0)
        _je = New InfoBase("je", "je", 0, "je", 0, 0)
        _otherje = New InfoBase("otherje", "otherje", 0, "otherje", 0, 0)
        _cb = New InfoBase("cb", "cb", "", "cb", 0, 0)
        _typename = New InfoBase("typename", "typename", "", "typename", 0, 0)
        _lw = New InfoBase("lw", "lw", "", "lw", 0, 0)
        _xg = New InfoBase("xg", "xg", 0, "xg", 0, 0)
        _selectnum = New InfoBase("selectnum", "selectnum", 0, "selectnum", 0, 0)
        _isonce = New InfoBase("isonce", "isonce", "", "isonce", 0, 0)
        _rowisonce = New InfoBase("rowisonce", "rowisonce", "", "rowisonce", 0, 0)
        _ifbs = New InfoBase("ifbs", "ifbs", "", "ifbs", 0, 0)
        _chgdate = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate", 0, 0)
        _chgtime = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime", 0, 0)
        _chgmode = New InfoBase("chgmode", "chgmode", "", "chgmode", 0, 0)
        _onlyid = New InfoBase("onlyid", "onlyid", "", "onlyid", 0, 0)
        AddEvent()
    End Sub
    ''' <summary>
    ''' Same field setup as the parameterless constructor; when dDate is True the row is stamped
    ''' with the current date and time.
    ''' </summary>
    Public Sub New(ByVal dDate As Boolean)
        _no1 = New InfoBase("no1", "no1", "", "no1", 0, 0)
        _ny1 = New InfoBase("ny1", "ny1", "", "ny1", 0, 0)
        _ny2 = New InfoBase("ny2", "ny2", "", "ny2", 0, 0)
        _time1 = New InfoBase("time1", "time1", "", "time1", 0, 0)
        _time2 = New InfoBase("time2", "time2", "", "time2", 0, 0)
        _id = New InfoBase("id", "id", "", "id", 0, 0)
        _spz = New InfoBase("spz", "spz", "", "spz", 0, 0)
        _idsp = New InfoBase("idsp", "idsp", "", "idsp", 0, 0)
        _sl = New InfoBase("sl", "sl", 0, "sl", 0, 0)
        _je = New InfoBase("je", "je", 0, "je", 0, 0)
        _otherje = New InfoBase("otherje", "otherje", 0, "otherje", 0, 0)
        _cb = New InfoBase("cb", "cb", "", "cb", 0, 0)
        _typename = New InfoBase("typename", "typename", "", "typename", 0, 0)
        _lw = New InfoBase("lw", "lw", "", "lw", 0, 0)
        _xg = New InfoBase("xg", "xg", 0, "xg", 0, 0)
        _selectnum = New InfoBase("selectnum", "selectnum", 0, "selectnum", 0, 0)
        _isonce = New InfoBase("isonce", "isonce", "", "isonce", 0, 0)
        _rowisonce = New InfoBase("rowisonce", "rowisonce", "", "rowisonce", 0, 0)
        _ifbs = New InfoBase("ifbs", "ifbs", "", "ifbs", 0, 0)
        _chgdate = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate", 0, 0)
        _chgtime = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime", 0, 0)
        _chgmode = New InfoBase("chgmode", "chgmode", "", "chgmode", 0, 0)
        _onlyid = New InfoBase("onlyid", "onlyid", "", "onlyid", 0, 0)
        ' Stamping happens before AddEvent, so no relayed event reaches this object's subscribers
        ' for it.
        If dDate Then
            SetDateTime()
        End If
        AddEvent()
    End Sub
    ''' <summary>
    ''' Padded with spaces because CheckString concatenates it directly between from and Where.
    ''' </summary>
    Public Function TableName() As String
        Return " Cst1 "
    End Function
    ''' <summary>
    ''' Deep copy made by serializing the whole object graph into memory and reading it back, so the
    ''' copy gets its own InfoBase instances rather than sharing them; InfoBase must be serializable
    ''' or Serialize throws.
    ''' </summary>
    Public Function clone() As Cst1Info
        Dim stream As MemoryStream = New MemoryStream
        Dim formatter As New BinaryFormatter(Nothing, _
         New StreamingContext(StreamingContextStates.Clone))
        formatter.Serialize(stream, Me)
        ' Rewinds to the start, since Serialize leaves the position at the end and Deserialize
        ' reads from the current position.
        stream.Seek(0, SeekOrigin.Begin)
        clone = CType(formatter.Deserialize(stream), Cst1Info)
        stream.Close()
    End Function
    ''' <summary>
    ''' The getValue family all delegate to getValueS with a different selector; e.g. getValue("JE")
    ''' on a new object returns je's value 0, and an unknown name returns Nothing.
    ''' </summary>
    Public Overloads Function getValue(ByVal sName As String) As Object
        getValue = getValueS(sName, ValueOne.Value)
    End Function
    Public Overloads Function getOldValue(ByVal sName As String) As Object
        getOldValue = getValueS(sName, ValueOne.OldValue)
    End Function
    Public Overloads Function getValueDescriptor(ByVal sName As String) As Object
        getValueDescriptor = getValueS(sName, ValueOne.Descriptor)
    End Function
    Public Overloads Function getValueVisible(ByVal sName As String) As Object
        getValueVisible = getValueS(sName, ValueOne.Visible)
    End Function
    Public Overloads Function getValueFieldName(ByVal sName As String) As Object
        getValueFieldName = getValueS(sName, ValueOne.FieldName)
    End Function
    Public Overloads Function getValueIsChanged(ByVal sName As String) As Object
        getValueIsChanged = getValueS(sName, ValueOne.IsChanged)
    End Function
    Public Overloads Function getValueType(ByVal sName As String) As Object
        getValueType = getValueS(sName, ValueOne.ValueType)
    End Function
    ''' <summary>
    ''' Scans the public properties by reflection and compares names case-insensitively; the first
    ''' match returns the selected member of its InfoBase. No match falls through to Nothing, which
    ''' callers cannot tell apart from a stored Nothing.
    ''' </summary>
    Public Function getValueS(ByVal sName As String, ByVal GetValueOne As ValueOne) As Object
        Dim oInfo As InfoBase
        For Each oPi As System.Reflection.PropertyInfo In Me.GetType.GetProperties
            If UCase(oPi.Name) = UCase(sName) Then
                oInfo = CType(oPi.GetValue(Me, Nothing), InfoBase)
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
    ''' <summary>
    ''' Stamps the change date first and rebuilds onlyid second, so a key built from chgdate or
    ''' chgtime would see the fresh stamp; either step can be switched off. This overload passes
    ''' Nothing as the explicit key to SharedTools.MakeDbInsert.
    ''' </summary>
    Public Function InsertString(ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            SetDateTime()
        End If
        If dAutoOnlyid Then
            SetOnlyId()
        End If
        InsertString = SharedTools.MakeDbInsert(Me, Nothing, sOnlyidList, sNoInsert)
    End Function
    ''' <summary>
    ''' Same as the other overload, but forwards sOnlyId to MakeDbInsert.
    ''' </summary>
    Public Function InsertString(ByVal sOnlyId As String, ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            SetDateTime()
        End If
        If dAutoOnlyid Then
            SetOnlyId()
        End If
        InsertString = SharedTools.MakeDbInsert(Me, sOnlyId, sOnlyidList, sNoInsert)
    End Function
    ''' <summary>
    ''' Same stamping order as InsertString; the caller's update text and where clause go to
    ''' SharedTools.MakeDbUpdate together with the field list and the excluded fields.
    ''' </summary>
    Public Function UpdateString(ByVal sUpdateString As String, ByVal sWhereFieldList As String, ByVal sNoUpDate As String, ByVal sWhere As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            SetDateTime()
        End If
        If dAutoOnlyid Then
            SetOnlyId()
        End If
        UpdateString = SharedTools.MakeDbUpdate(Me, sUpdateString, sWhereFieldList, sNoUpDate, sWhere)
    End Function
    ''' <summary>
    ''' Short form: passes Nothing for both the update text and the where clause, so only
    ''' sWhereFieldList and sNoUpDate carry caller input.
    ''' </summary>
    Public Function UpdateString(ByVal sWhereFieldList As String, ByVal sNoUpDate As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            SetDateTime()
        End If
        If dAutoOnlyid Then
            SetOnlyId()
        End If
        UpdateString = SharedTools.MakeDbUpdate(Me, Nothing, sWhereFieldList, sNoUpDate, Nothing)
    End Function

    ''' <summary>
    ''' Prefixes Where unless the trimmed text already starts with WHERE in any case: id='A1' gives
    ''' Delete from Cst1  Where id='A1', while where id='A1' is used as given. An empty string adds
    ''' no filter, so the statement covers every row of Cst1.
    ''' </summary>
    Public Function DeleteString(ByVal sWhere) As String
        Dim sWheres As String
        If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
            sWheres = " Where " + sWhere
        Else
            sWheres = sWhere
        End If
        DeleteString = "Delete from Cst1 " + sWheres
    End Function
    ''' <summary>
    ''' The GetOne and GetMore overloads differ in how the filter is supplied: either as where text,
    ''' or as field and value lists, with Nothing passed as the where text so the private builder
    ''' takes the list path.
    ''' </summary>
    Public Function GetOneString(ByVal sSelect As String, ByVal sWhere As String) As String
        GetOneString = GetOne(sSelect, sWhere, Nothing, Nothing)
    End Function
    Public Function GetOneString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        GetOneString = GetOne(sSelect, Nothing, sFieldList, sValueList)
    End Function
    Public Function GetMoreString(ByVal sSelect As String, ByVal sWhere As String) As String
        GetMoreString = GetMore(sSelect, sWhere, Nothing, Nothing)
    End Function
    Public Function GetMoreString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        GetMoreString = GetMore(sSelect, Nothing, sFieldList, sValueList)
    End Function
    ''' <summary>
    ''' Nothing and empty differ here: a Nothing sWhere builds the filter from the lists via
    ''' SharedTools.GetSelectWhere, while an empty sWhere adds no filter. Where is prefixed unless
    ''' WHERE appears anywhere in the text, not only at its start as in DeleteString; e.g. * and
    ''' id='A1' give Select Top 1 * from Cst1  Where id='A1'.
    ''' </summary>
    Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sWheres As String = ""
        Try
            If sWhere Is Nothing Then
                sWheres = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
                    sWheres = " Where " + sWhere
                Else
                    sWheres = sWhere
                End If
            End If
            GetOne = "Select Top 1 " + sSelect + " from Cst1 " + sWheres
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same filter rules as GetOne, without the Top 1 row limit.
    ''' </summary>
    Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sWheres As String = ""
        Try
            If sWhere Is Nothing Then
                sWheres = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
                    sWheres = " Where " + sWhere
                Else
                    sWheres = sWhere
                End If
            End If
            GetMore = "Select  " + sSelect + " from Cst1 " + sWheres
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Loads this object in place from a row and returns Me, not a new instance. Column names are
    ''' lowercased to find the property, since GetProperty here is case-sensitive, but the value is
    ''' read through the field's fieldName, which must name a column of the row. Returns Nothing
    ''' when no column matched, e.g. a row whose only column is foo.
    ''' </summary>
    Public Function Convert(ByVal dRow As DataRow) As Cst1Info
        Dim oInfo As InfoBase
        Dim oPi As System.Reflection.PropertyInfo
        Dim dYouConvert As Boolean

        If dRow Is Nothing Then
            Return Nothing
        End If
        dYouConvert = False
        For Each oColumn As DataColumn In dRow.Table.Columns
            oPi = Me.GetType.GetProperty(LCase(oColumn.ColumnName))
            If Not oPi Is Nothing Then
                oInfo = oPi.GetValue(Me, Nothing)
                oInfo.value = dRow(oInfo.fieldName)
                ' oldvalue equals value and isChanged is cleared, so the loaded row starts with no
                ' pending edits; each matched field is also made visible.
                oInfo.oldvalue = dRow(oInfo.fieldName)
                oInfo.isChanged = False
                oInfo.visible = True
                dYouConvert = True
            End If
        Next

        If dYouConvert Then
            Return Me
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Same in-place load, this time from a list of items whose name and value are read late-bound,
    ''' so an item lacking either fails at run time. Unlike the DataRow form, any non-empty list
    ''' returns Me even if no item name matches; only an empty list returns Nothing.
    ''' </summary>
    Public Function Convert(ByVal Reader As ArrayList) As Cst1Info
        Dim oInfo As InfoBase
        Dim oPi As System.Reflection.PropertyInfo
        Dim dYouConvert As Boolean
        If Reader Is Nothing Then
            Return Nothing
        End If
        dYouConvert = False
        For i As Integer = 0 To Reader.Count - 1
            dYouConvert = True
            oPi = Me.GetType.GetProperty(LCase(Reader.Item(i).name))
            If Not oPi Is Nothing Then
                oInfo = oPi.GetValue(Me, Nothing)
                oInfo.value = Reader.Item(i).value
                oInfo.oldvalue = Reader.Item(i).value
                oInfo.isChanged = False
                oInfo.visible = True
            End If
        Next
        If dYouConvert Then
            Return Me
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Works in the reverse direction, writing the fields of the given object (not of Me) into
    ''' matching columns of dRow, each value passed through SharedTools.ReturnValue; a Nothing row
    ''' does nothing.
    ''' </summary>
    Public Sub Convert(ByVal _Cst1Info As Cst1Info, ByRef dRow As DataRow)
        Dim oInfo As InfoBase
        Dim oPi As System.Reflection.PropertyInfo

        If dRow Is Nothing Then
            Exit Sub
        End If
        For Each oColumn As DataColumn In dRow.Table.Columns
            oPi = _Cst1Info.GetType.GetProperty(LCase(oColumn.ColumnName))
            If Not oPi Is Nothing Then
                oInfo = oPi.GetValue(_Cst1Info, Nothing)
                dRow(oInfo.fieldName) = SharedTools.ReturnValue(oInfo.value)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Ignores case like getValueS; the first matching property gets the new value and the search
    ''' stops. An unknown name is ignored without error, and oldvalue stays as it was until
    ''' AcceptChanges.
    ''' </summary>
    Public Sub SetValue(ByVal sName As String, ByVal value As Object)
        Dim oInfo As InfoBase
        For Each oPi As System.Reflection.PropertyInfo In Me.GetType.GetProperties
            If UCase(oPi.Name) = UCase(sName) Then
                oInfo = CType(oPi.GetValue(Me, Nothing), InfoBase)
                oInfo.value = value
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Makes every field's oldvalue equal its current value; isChanged is not touched here. Each
    ''' public property is cast to InfoBase without a check, so a non-InfoBase public property would
    ''' make this throw.
    ''' </summary>
    Public Sub AcceptChanges()
        Dim oInfo As InfoBase
        For Each oPi As System.Reflection.PropertyInfo In Me.GetType.GetProperties
            oInfo = CType(oPi.GetValue(Me, Nothing), InfoBase)
            oInfo.oldvalue = oInfo.value
        Next
    End Sub
    ''' <summary>
    ''' Hands the key name list from GetOnlyId to SharedTools.MakeOnlyidString; CheckString uses the
    ''' result as its where condition and CheckHaveRun as its field list.
    ''' </summary>
    Public Function GetOnlyidAnd() As String
        GetOnlyidAnd = SharedTools.MakeOnlyidString(Me, GetOnlyId())
    End Function
    ''' <summary>
    ''' True only for a non-null table with at least one row; the contents of the rows are not
    ''' examined.
    ''' </summary>
    Public Function iFExistInTab(ByVal oTab As DataTable) As Boolean
        iFExistInTab = False
        If oTab Is Nothing Then
            Exit Function
        End If
        If oTab.Rows.Count <= 0 Then
            Exit Function
        End If
        iFExistInTab = True
    End Function
    ''' <summary>
    ''' Relies on the padding in TableName to separate from, the table name and Where.
    ''' </summary>
    Public Function CheckString() As String
        Return "Select Top 1 'Y' from  " + TableName() + " Where " + GetOnlyidAnd()
    End Function
    ''' <summary>
    ''' Uses the short UpdateString overload, with the key condition as the field list and no
    ''' excluded fields, and stamps the date and onlyid by default.
    ''' </summary>
    Public Function CheckHaveRun() As String
        Return UpdateString(GetOnlyidAnd(), "")
    End Function
    ''' <summary>
    ''' Resolves to the first InsertString overload, with onlyid as the key list and no excluded
    ''' fields.
    ''' </summary>
    Public Function CheckNoHaveRun() As String
        Return InsertString(GetOnlyId(), "")
    End Function
    ''' <summary>
    ''' Accepts any object and copies from each of its public properties that holds an InfoBase,
    ''' matched by that field's name into this object through SetValue; properties of other types
    ''' and names not found here are skipped. Only value is copied, not oldvalue or the flags.
    ''' </summary>
    Public Sub CopyValuesToMe(ByVal oInfo As Object)
        Dim pInfo As InfoBase
        If oInfo Is Nothing Then
            Exit Sub
        End If
        For Each oPi As System.Reflection.PropertyInfo In oInfo.GetType.GetProperties
            pInfo = TryCast(oPi.GetValue(oInfo, Nothing), InfoBase)
            If Not pInfo Is Nothing Then
                SetValue(pInfo.name, pInfo.value)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Comma-separated list of the property names that form the unique key; SetOnlyId splits it on
    ''' commas and GetOnlyidAnd passes it to SharedTools. Here it names only onlyid.
    ''' </summary>
    Public Function GetOnlyId() As String
        Return "onlyid"
    End Function

    ''' <summary>
    ''' Selects which InfoBase member getValueS returns; the numbers themselves are not used
    ''' elsewhere in this class.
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
