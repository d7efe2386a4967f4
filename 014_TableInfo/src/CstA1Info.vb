''' <summary>
''' Represents one CstA1 row as a set of InfoBase properties, one per column, each holding a value,
''' old value, field name, visibility and changed flag. The generic members work by reflection over
''' the public properties: getValueS and SetValue match names case-insensitively, while Convert
''' looks properties up by the lower-cased column name. SQL text for insert, update, delete and
''' select is built here or in SharedTools. Insert and update first stamp chgdate and chgtime and
''' rebuild onlyid from the key list in GetOnlyId. Change events from each InfoBase are re-raised by
''' the row once a constructor has run AddEvent.
''' </summary>
<System.Serializable()> _
Public Class CstA1Info

    ''' <summary>
    ''' Chooses which InfoBase member getValueS returns; each of the seven members has one Case
    ''' there, so a new member without a Case would fall through and make getValueS return Nothing.
    ''' </summary>
    Public Enum ValueOne
        [Value]
        OldValue
        ValueType
        IsChanged
        FieldName
        Visible
        Descriptor
    End Enum


    ''' <summary>
    ''' Row-level events carrying the field name and new value of whichever InfoBase raised them;
    ''' marked NonSerialized so subscribers are not written out when clone serializes the row.
    ''' </summary>
    <NonSerialized()> Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
    <NonSerialized()> Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)
    ''' <summary>
    ''' Subscribes to every public property whose value is an InfoBase, so a change in any column
    ''' reaches ValueChanging and ValueChanged through VChanging and VChanged. Only the objects
    ''' present when it runs are subscribed; an InfoBase assigned later through a property setter is
    ''' not.
    ''' </summary>
    Private Sub AddEvent()
        Dim prop As Reflection.PropertyInfo
        Dim oJeInfo As InfoBase = Nothing
        For Each prop In Me.GetType.GetProperties
            oJeInfo = TryCast(prop.GetValue(Me, Nothing), InfoBase)
            If Not oJeInfo Is Nothing Then
                AddHandler oJeInfo.ValueChanging, AddressOf VChanging
                AddHandler oJeInfo.ValueChanged, AddressOf VChanged
            End If
        Next
    End Sub
    Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanging(FieldName, value)
    End Sub
    Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanged(FieldName, value)
    End Sub

    ''' <summary>
    ''' Each column is a lower-case property backed by an InfoBase created when the row is
    ''' constructed; Convert uses GetProperty on the lower-cased column name, a case-sensitive
    ''' lookup, so a property name with capitals would never be filled from a DataRow.
    ''' </summary>
    Private _no1 As New InfoBase("no1", "no1", "0001", "no1", 0, 0)
    Public Property no1() As InfoBase
        Get
            Return _no1
        End Get
        Set(ByVal Value As InfoBase)
            _no1 = Value
        End Set
    End Property


    Private _ny1 As New InfoBase("ny1", "ny1", "replaceCONVERT[varchar]10,getdate,102,.,-", "ny1", 0, 0)
    Public Property ny1() As InfoBase
        Get
            Return _ny1
        End Get
        Set(ByVal Value As InfoBase)
            _ny1 = Value
        End Set
    End Property


    Private _ny2 As New InfoBase("ny2", "ny2", "replaceCONVERT[varchar]10,getdate,102,.,-", "ny2", 0, 0)
    Public Property ny2() As InfoBase
        Get
            Return _ny2
        End Get
        Set(ByVal Value As InfoBase)
            _ny2 = Value
        End Set
    End Property


    Private _time1 As New InfoBase("time1", "time1", "CONVERT[varchar]8,getdate,8", "time1", 0, 0)
    Public Property time1() As InfoBase
        Get
            Return _time1
        End Get
        Set(ByVal Value As InfoBase)
            _time1 = Value
        End Set
    End Property


    Private _time2 As New InfoBase("time2", "time2", "CONVERT[varchar]8,getdate,8", "time2", 0, 0)
    Public Property time2() As InfoBase
        Get
            Return _time2
        End Get
        Set(ByVal Value As InfoBase)
            _time2 = Value
        End Set
    End Property


    Private _id As New InfoBase("id", "id", "getdate", "id", 0, 0)
    Public Property id() As InfoBase
        Get
            Return _id
        End Get
        Set(ByVal Value As InfoBase)
            _id = Value
        End Set
    End Property


    Private _spz As New InfoBase("spz", "spz", "123456", "spz", 0, 0)
    Public Property spz() As InfoBase
        Get
            Return _spz
        End Get
        Set(ByVal Value As InfoBase)
            _spz = Value
        End Set
    End Property


    Private _idsp As New InfoBase("idsp", "idsp", "123456", "idsp", 0, 0)
    Public Property idsp() As InfoBase
        Get
            Return _idsp
        End Get
        Set(ByVal Value As InfoBase)
            _idsp = Value
        End Set
    End Property


    Private _sl As New InfoBase("sl", "sl", 0, "sl", 0, 0)
    Public Property sl() As InfoBase
        Get
            Return _sl
        End Get
        Set(ByVal Value As InfoBase)
            _sl = Value
        End Set
    End Property


    Private _je As New InfoBase("je", "je", 0, "je", 0, 0)
    Public Property je() As InfoBase
        Get
            Return _je
        End Get
        Set(ByVal Value As InfoBase)
            _je = Value
        End Set
    End Property


    Private _cb As New InfoBase("cb", "cb", "-1", "cb", 0, 0)
    Public Property cb() As InfoBase
        Get
            Return _cb
        End Get
        Set(ByVal Value As InfoBase)
            _cb = Value
        End Set
    End Property


    Private _typename As New InfoBase("typename", "typename", "赠送", "typename", 0, 0)
    Public Property typename() As InfoBase
        Get
            Return _typename
        End Get
        Set(ByVal Value As InfoBase)
            _typename = Value
        End Set
    End Property


    Private _lw As New InfoBase("lw", "lw", "lw:", "lw", 0, 0)
    Public Property lw() As InfoBase
        Get
            Return _lw
        End Get
        Set(ByVal Value As InfoBase)
            _lw = Value
        End Set
    End Property


    Private _xg As New InfoBase("xg", "xg", 0, "xg", 0, 0)
    Public Property xg() As InfoBase
        Get
            Return _xg
        End Get
        Set(ByVal Value As InfoBase)
            _xg = Value
        End Set
    End Property


    Private _selectnum As New InfoBase("selectnum", "selectnum", 1, "selectnum", 0, 0)
    Public Property selectnum() As InfoBase
        Get
            Return _selectnum
        End Get
        Set(ByVal Value As InfoBase)
            _selectnum = Value
        End Set
    End Property


    Private _isonce As New InfoBase("isonce", "isonce", "N", "isonce", 0, 0)
    Public Property isonce() As InfoBase
        Get
            Return _isonce
        End Get
        Set(ByVal Value As InfoBase)
            _isonce = Value
        End Set
    End Property


    Private _rowisonce As New InfoBase("rowisonce", "rowisonce", "N", "rowisonce", 0, 0)
    Public Property rowisonce() As InfoBase
        Get
            Return _rowisonce
        End Get
        Set(ByVal Value As InfoBase)
            _rowisonce = Value
        End Set
    End Property


    Private _ifbs As New InfoBase("ifbs", "ifbs", "Y", "ifbs", 0, 0)
    Public Property ifbs() As InfoBase
        Get
            Return _ifbs
        End Get
        Set(ByVal Value As InfoBase)
            _ifbs = Value
        End Set
    End Property


    ''' <summary>
    ''' The property is spelled otherje in lower case while its field is _otherJe; only the property
    ''' name matters to the reflection lookups in Convert, getValueS and SetValue.
    ''' </summary>
    Private _otherJe As New InfoBase("otherje", "otherje", 0, "otherJe", 0, 0)
    Public Property otherje() As InfoBase
        Get
            Return _otherJe
        End Get
        Set(ByVal Value As InfoBase)
            _otherJe = Value
        End Set
    End Property


    Private _ifmustselect As New InfoBase("ifmustselect", "ifmustselect", "N", "ifmustselect", 0, 0)
    Public Property ifmustselect() As InfoBase
        Get
            Return _ifmustselect
        End Get
        Set(ByVal Value As InfoBase)
            _ifmustselect = Value
        End Set
    End Property


    ''' <summary>
    ''' The chgdate and chgtime defaults last only until SetDateTime runs, which InsertString and
    ''' UpdateString do unless dAutoChgDate is False.
    ''' </summary>
    Private _chgdate As New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate", 0, 0)
    Public Property chgdate() As InfoBase
        Get
            Return _chgdate
        End Get
        Set(ByVal Value As InfoBase)
            _chgdate = Value
        End Set
    End Property


    Private _chgtime As New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime", 0, 0)
    Public Property chgtime() As InfoBase
        Get
            Return _chgtime
        End Get
        Set(ByVal Value As InfoBase)
            _chgtime = Value
        End Set
    End Property


    Private _chgmode As New InfoBase("chgmode", "chgmode", "N", "chgmode", 0, 0)
    Public Property chgmode() As InfoBase
        Get
            Return _chgmode
        End Get
        Set(ByVal Value As InfoBase)
            _chgmode = Value
        End Set
    End Property


    Private _onlyid As New InfoBase("onlyid", "onlyid", "getdate", "onlyid", 0, 0)
    Public Property onlyid() As InfoBase
        Get
            Return _onlyid
        End Get
        Set(ByVal Value As InfoBase)
            _onlyid = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the clock once so the date and time come from the same instant; two separate reads
    ''' just before midnight could pair one day's date with the next day's time. Both isChanged
    ''' flags are cleared afterwards, so the stamps read as unchanged whatever assigning value did
    ''' to them.
    ''' </summary>
    Public Sub SetDateTime()
        Dim dNow As Date = Date.Now
        _chgdate.value = Format(dNow, "yyyy-MM-dd")
        _chgtime.value = Format(dNow, "HH:mm:ss")
        _chgdate.isChanged = False
        _chgtime.isChanged = False
    End Sub
    ''' <summary>
    ''' Rebuilds onlyid by joining, with no separator, the values of the fields named in the
    ''' comma-separated list from GetOnlyId; with keys no1,spz and their default values it would
    ''' become 0001123456.
    ''' </summary>
    Public Sub SetOnlyId()
        Dim S As String = Me.GetOnlyId
        Dim [aS]() As String = S.Split(","c)
        Dim oS As String

        ' onlyid is one of its own keys here: it keeps the value it was given.
        If Array.IndexOf([aS], "onlyid") >= 0 Then Exit Sub
        ' Cleared first so each call starts from empty instead of appending to the previous key.
        _onlyid.value = ""
        For Each oS In [aS]
            _onlyid.value += getValue(oS)
        Next
    End Sub
    ''' <summary>
    ''' Hooks the InfoBase events after the field initialisers have run, so every column object
    ''' exists when AddEvent walks the properties.
    ''' </summary>
    Public Sub New()
        AddEvent()
    End Sub
    ''' <summary>
    ''' With dDate True the date and time are stamped before AddEvent runs, so the stamping raises
    ''' no row-level events.
    ''' </summary>
    Public Sub New(ByVal dDate As Boolean)
        If dDate Then Me.SetDateTime()
        AddEvent()
    End Sub
    ''' <summary>
    ''' Spaces on both sides let callers concatenate the name straight into SQL, as CheckString
    ''' does.
    ''' </summary>
    Public Function TableName() As String
        Return " CstA1 "
    End Function
    ''' <summary>
    ''' Makes an independent deep copy by binary-serializing the whole row, InfoBase objects
    ''' included, into memory and reading it back. Deserialization runs no constructor, so AddEvent
    ''' is not called for the copy and its row events start with no subscribers.
    ''' </summary>
    Public Function clone() As CstA1Info
        Dim mStream As System.IO.MemoryStream
        Dim formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim sc As New System.Runtime.Serialization.StreamingContext( _
                        System.Runtime.Serialization.StreamingContextStates.Clone)

        mStream = New System.IO.MemoryStream()
        formatter = _
            New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, sc)

        formatter.Serialize(mStream, Me)

        ' Rewinds the stream; Deserialize reads from the current position, which after Serialize
        ' is the end.
        mStream.Seek(0, IO.SeekOrigin.Begin)


        Dim newInfo As CstA1Info
        newInfo = CType(formatter.Deserialize(mStream), CstA1Info)
        mStream.Close()
        Return newInfo
    End Function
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
    ''' Scans all public properties and compares names after UCase, so getValueS("NO1",
    ''' ValueOne.Value) returns the no1 value 0001. A name matching no property returns Nothing,
    ''' which callers cannot tell apart from a stored Nothing.
    ''' </summary>
    Public Function getValueS(ByVal sName As String, ByVal GetValueOne As ValueOne) As Object
        Dim prop As Reflection.PropertyInfo
        For Each prop In Me.GetType.GetProperties
            If UCase(prop.Name) = UCase(sName) Then
                Dim oJeInfo As InfoBase
                oJeInfo = CType(prop.GetValue(Me, Nothing), InfoBase)
                Select Case GetValueOne
                    Case ValueOne.Value
                        Return oJeInfo.value
                    Case ValueOne.OldValue
                        Return oJeInfo.oldvalue
                    Case ValueOne.ValueType
                        Return oJeInfo.valueType
                    Case ValueOne.Descriptor
                        Return oJeInfo.Descriptor
                    Case ValueOne.FieldName
                        Return oJeInfo.fieldName
                    Case ValueOne.Visible
                        Return oJeInfo.visible
                    Case ValueOne.IsChanged
                        Return oJeInfo.isChanged
                End Select
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' SetDateTime runs before SetOnlyId so that a key list naming chgdate or chgtime would join
    ''' the fresh stamp. This overload passes Nothing as the explicit onlyid to MakeDbInsert; the
    ''' next overload passes sOnlyId instead.
    ''' </summary>
    Public Function InsertString(ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            Me.SetDateTime()
        End If
        If dAutoOnlyid Then Me.SetOnlyId()
        Return SharedTools.MakeDbInsert(Me, Nothing, sOnlyidList, sNoInsert)
    End Function
    Public Function InsertString(ByVal sOnlyId As String, ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            Me.SetDateTime()
        End If
        If dAutoOnlyid Then Me.SetOnlyId()
        Return SharedTools.MakeDbInsert(Me, sOnlyId, sOnlyidList, sNoInsert)
    End Function
    ''' <summary>
    ''' Same stamping order as InsertString; this overload forwards a caller-built update text and
    ''' where clause, while the shorter one below passes Nothing for both and leaves the condition
    ''' to sWhereFieldList.
    ''' </summary>
    Public Function UpdateString(ByVal sUpdateString As String, ByVal sWhereFieldList As String, ByVal sNoUpDate As String, ByVal sWhere As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            Me.SetDateTime()
        End If
        If dAutoOnlyid Then Me.SetOnlyId()
        Return SharedTools.MakeDbUpdate(Me, sUpdateString, sWhereFieldList, sNoUpDate, sWhere)
    End Function
    Public Function UpdateString(ByVal sWhereFieldList As String, ByVal sNoUpDate As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            Me.SetDateTime()
        End If
        If dAutoOnlyid Then Me.SetOnlyId()
        Return SharedTools.MakeDbUpdate(Me, Nothing, sWhereFieldList, sNoUpDate, Nothing)
    End Function
    ''' <summary>
    ''' sWhere has no declared type and is therefore Object, so UCase, Trim and the comparison work
    ''' through late binding on whatever is passed.
    ''' </summary>
    Public Function DeleteString(ByVal sWhere) As String
        Dim Wh As String
        ' Adds " Where " only when the text does not start with the word WHERE, in any case. An empty
        ' string yields a delete with no condition.
        If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
            Wh = " Where " + sWhere
        Else
            Wh = sWhere
        End If
        Return "Delete from CstA1 " + Wh
    End Function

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
    ''' When sWhere is Nothing the condition comes from SharedTools.GetSelectWhere on the field and
    ''' value lists. Otherwise " Where " is added unless the text contains WHERE anywhere, unlike
    ''' DeleteString, which checks only the start. For example GetOneString("*", "no1='0001'")
    ''' yields Select Top 1 * from CstA1  Where no1='0001', and an empty sWhere leaves no condition.
    ''' </summary>
    Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim SqlWhere As String = ""
        Try
            If sWhere Is Nothing Then
                SqlWhere = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
                    SqlWhere = " Where " + sWhere
                Else
                    SqlWhere = sWhere
                End If
            End If
            Return "Select Top 1 " + sSelect + " from CstA1 " + SqlWhere
        Catch ex As System.Exception
            ' Any failure, including one from GetSelectWhere, is rethrown as ApplicationException
            ' with the original kept as the inner exception.
            Throw New System.ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same where-clause rules as GetOne, without Top 1, so every matching row is selected.
    ''' </summary>
    Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim SqlWhere As String = ""
        Try
            If sWhere Is Nothing Then
                SqlWhere = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
                    SqlWhere = " Where " + sWhere
                Else
                    SqlWhere = sWhere
                End If
            End If
            Return "Select  " + sSelect + " from CstA1 " + SqlWhere
        Catch ex As System.Exception
            Throw New System.ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Fills this instance in place, not a new one. For each column whose lower-cased name matches
    ''' a property, both value and oldvalue are read from dRow using the InfoBase's fieldName, not
    ''' the column name, then isChanged is cleared and visible set. Returns Me if at least one
    ''' column matched, otherwise Nothing; unmatched columns are skipped.
    ''' </summary>
    Public Function Convert(ByVal dRow As DataRow) As CstA1Info
        If dRow Is Nothing Then
            Return Nothing
        End If
        Dim oCol As DataColumn
        Dim i As Boolean = False
        For Each oCol In dRow.Table.Columns
            Dim prop As Reflection.PropertyInfo
            prop = Me.GetType.GetProperty(LCase(oCol.ColumnName))
            If Not prop Is Nothing Then
                Dim InfoTemp As InfoBase
                InfoTemp = CType(prop.GetValue(Me, Nothing), InfoBase)
                InfoTemp.value = dRow(InfoTemp.fieldName)
                InfoTemp.oldvalue = dRow(InfoTemp.fieldName)
                InfoTemp.isChanged = False
                InfoTemp.visible = True
                i = True
            End If
        Next
        If i Then
            Return Me
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Each element is read through late binding as .name and .value. Unlike the DataRow overload,
    ''' i becomes True on the first element whether or not its name matches, so any non-empty list
    ''' returns Me and only an empty list returns Nothing.
    ''' </summary>
    Public Function Convert(ByVal Reader As ArrayList) As CstA1Info
        If Reader Is Nothing Then
            Return Nothing
        End If
        Dim i As Boolean = False
        Dim m As Integer
        For m = 0 To Reader.Count - 1
            i = True

            Dim prop As Reflection.PropertyInfo
            prop = Me.GetType.GetProperty(LCase(Reader(m).name))
            If Not prop Is Nothing Then
                Dim InfoTemp As InfoBase
                InfoTemp = CType(prop.GetValue(Me, Nothing), InfoBase)
                InfoTemp.value = Reader(m).value
                InfoTemp.oldvalue = Reader(m).value
                InfoTemp.isChanged = False
                InfoTemp.visible = True
            End If
        Next
        If i Then
            Return Me
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Works in the other direction: copies values from _CstA1Info, not from Me, into the row's
    ''' columns through SharedTools.ReturnValue. A Nothing row is left alone, and columns without a
    ''' matching lower-case property keep their contents.
    ''' </summary>
    Public Sub Convert(ByVal _CstA1Info As TableInfo.CstA1Info, ByRef dRow As DataRow)
        If dRow Is Nothing Then
            Exit Sub
        End If
        Dim oCol As DataColumn
        Dim i As Boolean = False
        For Each oCol In dRow.Table.Columns
            Dim prop As Reflection.PropertyInfo
            prop = _CstA1Info.GetType.GetProperty(LCase(oCol.ColumnName))
            If Not prop Is Nothing Then
                Dim InfoTemp As InfoBase
                InfoTemp = CType(prop.GetValue(_CstA1Info, Nothing), InfoBase)
                dRow(InfoTemp.fieldName) = SharedTools.ReturnValue(InfoTemp.value)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sets only value on the first property whose name matches case-insensitively; oldvalue is
    ''' untouched, and an unknown name is ignored without error.
    ''' </summary>
    Public Sub SetValue(ByVal sName As String, ByVal value As Object)
        Dim prop As Reflection.PropertyInfo
        For Each prop In Me.GetType.GetProperties
            If UCase(prop.Name) = UCase(sName) Then
                Dim oJeInfo As InfoBase
                oJeInfo = CType(prop.GetValue(Me, Nothing), InfoBase)
                oJeInfo.value = value
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Makes value the new baseline by copying it into oldvalue on every property; isChanged is not
    ''' reset here. The CType requires every public property to hold an InfoBase.
    ''' </summary>
    Public Sub AcceptChanges()
        Dim prop As Reflection.PropertyInfo
        For Each prop In Me.GetType.GetProperties
            Dim oJeInfo As InfoBase
            oJeInfo = CType(prop.GetValue(Me, Nothing), InfoBase)
            oJeInfo.oldvalue = oJeInfo.value
        Next
    End Sub
    Public Function GetOnlyidAnd() As String
        Return SharedTools.MakeOnlyidString(Me, Me.GetOnlyId)
    End Function
    ''' <summary>
    ''' True only for a table that is not Nothing and has at least one row; the row contents are not
    ''' examined, which suits the single 'Y' result of CheckString.
    ''' </summary>
    Public Function iFExistInTab(ByVal oTab As DataTable) As Boolean
        Dim i As Boolean = False
        If oTab Is Nothing Then
            Return i
        End If
        If oTab.Rows.Count <= 0 Then
            Return i
        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds an existence query on the key condition: Select Top 1 'Y' from the padded table name,
    ''' Where, then the text from GetOnlyidAnd.
    ''' </summary>
    Public Function CheckString() As String
        Return "Select Top 1 'Y' from  " + Me.TableName + " Where " + GetOnlyidAnd()
    End Function
    ''' <summary>
    ''' Update keyed on the onlyid condition, passed as the where field list with nothing excluded;
    ''' date stamping and SetOnlyId run first.
    ''' </summary>
    Public Function CheckHaveRun() As String
        Return Me.UpdateString(GetOnlyidAnd, "", True, True)
    End Function
    ''' <summary>
    ''' With four arguments the first InsertString overload is chosen, so the GetOnlyId key list
    ''' goes in as sOnlyidList and no explicit onlyid value is passed.
    ''' </summary>
    Public Function CheckNoHaveRun() As String
        Return Me.InsertString(GetOnlyId, "", True, True)
    End Function
    ''' <summary>
    ''' Accepts any object and copies the value of each InfoBase-valued property into the property
    ''' of Me whose name matches that InfoBase's name, compared case-insensitively by SetValue.
    ''' Non-InfoBase properties and names Me lacks are skipped; oldvalue and flags are not copied.
    ''' </summary>
    Public Sub CopyValuesToMe(ByVal oInfo As Object)
        If oInfo Is Nothing Then Exit Sub
        Dim prop As Reflection.PropertyInfo
        For Each prop In oInfo.GetType.GetProperties
            Dim oJeInfo As InfoBase = TryCast(prop.GetValue(oInfo, Nothing), InfoBase)
            If Not oJeInfo Is Nothing Then
                Me.SetValue(oJeInfo.name, oJeInfo.value)
            End If
        Next
    End Sub

    '--主键定义
    Public Function GetOnlyId() As String
        ' The comma-separated key list read by SetOnlyId, GetOnlyidAnd and CheckNoHaveRun; with
        ' only onlyid listed, SetOnlyId returns early and onlyid keeps its assigned value.
        Return "onlyid"
    End Function
End Class
