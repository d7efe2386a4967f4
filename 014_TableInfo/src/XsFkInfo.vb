''' <summary>
''' Holds one row of the XsFk table as a set of InfoBase objects, one per column, each carrying a
''' current value, an old value, a change flag and display data. Reflection ties the class together:
''' getValueS, SetValue, AcceptChanges and the Convert methods find a column's InfoBase by matching
''' a public property name against a column or field name. Construction hooks every InfoBase's
''' change events and re-raises them from this object. The SQL builders first stamp chgdate/chgtime
''' and, when allowed, the onlyid key. They then hand the object to SharedTools, using the key list
''' from GetOnlyId.
''' </summary>
<Serializable()> _
Public Class XsFkInfo
#Region "字段定义"
    ''' <summary>
    ''' Re-raised from any InfoBase hooked by AddEvent. NonSerialized keeps subscribers out of the
    ''' stream, so clone produces an object with no listeners.
    ''' </summary>
    <NonSerialized()> Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
    <NonSerialized()> Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)

    ''' <summary>
    ''' Walks every public property and subscribes to the two change events of each one holding an
    ''' InfoBase. Only the instances present when this runs are hooked, so an InfoBase assigned
    ''' later through a property setter does not forward its events.
    ''' </summary>
    Private Sub AddEvent()
        Dim pInfoBase As InfoBase = Nothing
        For Each pInfo As Reflection.PropertyInfo In Me.GetType().GetProperties
            ' TryCast skips properties that are not InfoBase, and also those currently holding
            ' Nothing.
            pInfoBase = TryCast(pInfo.GetValue(Me, Nothing), InfoBase)
            If pInfoBase Is Nothing = False Then
                AddHandler pInfoBase.ValueChanging, AddressOf VChanging
                AddHandler pInfoBase.ValueChanged, AddressOf VChanged
            End If
        Next
    End Sub
    ''' <summary>
    ''' Passes on the FieldName supplied by the InfoBase, so one listener on this object can tell
    ''' which column is changing.
    ''' </summary>
    Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanging(FieldName, value)
    End Sub
    Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanged(FieldName, value)
    End Sub

    Private _Sc As InfoBase = New InfoBase("sc", "sc", "", "Sc", 0, EnThInfo.NoChange)
    Public Property sc() As InfoBase
        Get
            Return _Sc
        End Get
        Set(ByVal value As InfoBase)
            _Sc = value
        End Set
    End Property
    Private _Yy As InfoBase = New InfoBase("yy", "yy", "", "Yy", 0, EnThInfo.NoChange)
    Public Property yy() As InfoBase
        Get
            Return _Yy
        End Get
        Set(ByVal value As InfoBase)
            _Yy = value
        End Set
    End Property
    Private _Ym As InfoBase = New InfoBase("ym", "ym", "", "Ym", 0, EnThInfo.NoChange)
    Public Property ym() As InfoBase
        Get
            Return _Ym
        End Get
        Set(ByVal value As InfoBase)
            _Ym = value
        End Set
    End Property
    Private _Ny As InfoBase = New InfoBase("ny", "ny", "", "Ny", 0, EnThInfo.NoChange)
    Public Property ny() As InfoBase
        Get
            Return _Ny
        End Get
        Set(ByVal value As InfoBase)
            _Ny = value
        End Set
    End Property
    Private _Jqh As InfoBase = New InfoBase("jqh", "jqh", "", "Jqh", 0, EnThInfo.NoChange)
    Public Property jqh() As InfoBase
        Get
            Return _Jqh
        End Get
        Set(ByVal value As InfoBase)
            _Jqh = value
        End Set
    End Property
    Private _Sky As InfoBase = New InfoBase("sky", "sky", "", "Sky", 0, EnThInfo.NoChange)
    Public Property sky() As InfoBase
        Get
            Return _Sky
        End Get
        Set(ByVal value As InfoBase)
            _Sky = value
        End Set
    End Property
    Private _Lsh As InfoBase = New InfoBase("lsh", "lsh", "", "Lsh", 0, EnThInfo.NoChange)
    Public Property lsh() As InfoBase
        Get
            Return _Lsh
        End Get
        Set(ByVal value As InfoBase)
            _Lsh = value
        End Set
    End Property
    Private _Ctime As InfoBase = New InfoBase("ctime", "ctime", "", "Ctime", 0, EnThInfo.NoChange)
    Public Property ctime() As InfoBase
        Get
            Return _Ctime
        End Get
        Set(ByVal value As InfoBase)
            _Ctime = value
        End Set
    End Property
    Private _Fkid As InfoBase = New InfoBase("fkid", "fkid", "", "Fkid", 0, EnThInfo.NoChange)
    Public Property fkid() As InfoBase
        Get
            Return _Fkid
        End Get
        Set(ByVal value As InfoBase)
            _Fkid = value
        End Set
    End Property
    Private _Fkfs As InfoBase = New InfoBase("fkfs", "fkfs", "", "Fkfs", 0, EnThInfo.NoChange)
    Public Property fkfs() As InfoBase
        Get
            Return _Fkfs
        End Get
        Set(ByVal value As InfoBase)
            _Fkfs = value
        End Set
    End Property
    Private _Fkxx As InfoBase = New InfoBase("fkxx", "fkxx", "", "Fkxx", 0, EnThInfo.NoChange)
    Public Property fkxx() As InfoBase
        Get
            Return _Fkxx
        End Get
        Set(ByVal value As InfoBase)
            _Fkxx = value
        End Set
    End Property
    ''' <summary>
    ''' fkje and zqje start from numeric 0 rather than "", unlike the text columns around them.
    ''' </summary>
    Private _Fkje As InfoBase = New InfoBase("fkje", "fkje", 0, "Fkje", 0, EnThInfo.NoChange)
    Public Property fkje() As InfoBase
        Get
            Return _Fkje
        End Get
        Set(ByVal value As InfoBase)
            _Fkje = value
        End Set
    End Property
    Private _Zqje As InfoBase = New InfoBase("zqje", "zqje", 0, "Zqje", 0, EnThInfo.NoChange)
    Public Property zqje() As InfoBase
        Get
            Return _Zqje
        End Get
        Set(ByVal value As InfoBase)
            _Zqje = value
        End Set
    End Property
    Private _Wl As InfoBase = New InfoBase("wl", "wl", "", "Wl", 0, EnThInfo.NoChange)
    Public Property wl() As InfoBase
        Get
            Return _Wl
        End Get
        Set(ByVal value As InfoBase)
            _Wl = value
        End Set
    End Property
    Private _Ifcs As InfoBase = New InfoBase("ifcs", "ifcs", "", "Ifcs", 0, EnThInfo.NoChange)
    Public Property ifcs() As InfoBase
        Get
            Return _Ifcs
        End Get
        Set(ByVal value As InfoBase)
            _Ifcs = value
        End Set
    End Property
    Private _Vipsx As InfoBase = New InfoBase("vipsx", "vipsx", "", "Vipsx", 0, EnThInfo.NoChange)
    Public Property vipsx() As InfoBase
        Get
            Return _Vipsx
        End Get
        Set(ByVal value As InfoBase)
            _Vipsx = value
        End Set
    End Property
    Private _Vip As InfoBase = New InfoBase("vip", "vip", "", "Vip", 0, EnThInfo.NoChange)
    Public Property vip() As InfoBase
        Get
            Return _Vip
        End Get
        Set(ByVal value As InfoBase)
            _Vip = value
        End Set
    End Property
    Private _Ifyc As InfoBase = New InfoBase("ifyc", "ifyc", "", "Ifyc", 0, EnThInfo.NoChange)
    Public Property ifyc() As InfoBase
        Get
            Return _Ifyc
        End Get
        Set(ByVal value As InfoBase)
            _Ifyc = value
        End Set
    End Property
    Private _Ifdel As InfoBase = New InfoBase("ifdel", "ifdel", "", "Ifdel", 0, EnThInfo.NoChange)
    Public Property ifdel() As InfoBase
        Get
            Return _Ifdel
        End Get
        Set(ByVal value As InfoBase)
            _Ifdel = value
        End Set
    End Property
    Private _Onlyid As InfoBase = New InfoBase("onlyid", "onlyid", "", "Onlyid", 0, EnThInfo.NoChange)
    Public Property onlyid() As InfoBase
        Get
            Return _Onlyid
        End Get
        Set(ByVal value As InfoBase)
            _Onlyid = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps this default until SetDateTime overwrites it, which New(True) and, by default, every
    ''' Insert/Update builder do.
    ''' </summary>
    Private _chgdate As InfoBase = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate", 0, EnThInfo.NoChange)
    Public Property chgdate() As InfoBase
        Get
            Return _chgdate
        End Get
        Set(ByVal value As InfoBase)
            _chgdate = value
        End Set
    End Property
    Private _chgtime As InfoBase = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime", 0, EnThInfo.NoChange)
    Public Property chgtime() As InfoBase
        Get
            Return _chgtime
        End Get
        Set(ByVal value As InfoBase)
            _chgtime = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as "N", and nothing in this class assigns it afterwards.
    ''' </summary>
    Private _chgmode As InfoBase = New InfoBase("chgmode", "chgmode", "N", "chgmode", 0, EnThInfo.NoChange)
    Public Property chgmode() As InfoBase
        Get
            Return _chgmode
        End Get
        Set(ByVal value As InfoBase)
            _chgmode = value
        End Set
    End Property
    ''' <summary>
    ''' Writes the current local date as yyyy-MM-dd and time as HH:mm:ss into chgdate/chgtime.
    ''' </summary>
    Public Sub SetDateTime()
        ' Reads the clock once, so both fields come from the same instant even when the call
        ' straddles midnight.
        Dim dNow As Date = Date.Now
        _chgdate.value = Format(dNow, "yyyy-MM-dd")
        _chgtime.value = Format(dNow, "HH:mm:ss")
        ' Both flags end up False whatever the value assignment did, so the stamps are not
        ' reported as edits.
        _chgdate.isChanged = False
        _chgtime.isChanged = False
    End Sub
    Public Sub SetOnlyId()

        ' GetOnlyId gives "ny,onlyid", which splits into two keys.
        Dim sOnlyidList As String = GetOnlyId()
        Dim sOnlyId As String() = sOnlyidList.Split(","c)
        ' onlyid is reset before the loop, so each call builds it again from the current field
        ' values.
        ' onlyid is one of its own keys here: it keeps the value it was given.
        If Array.IndexOf(sOnlyId, "onlyid") >= 0 Then Exit Sub
        _Onlyid.value = ""
        For Each sValue As String In sOnlyId
            _Onlyid.value += getValue(sValue)
        Next

    End Sub

#End Region
#Region "定义方法"
    '构造函数
    Public Sub New()
        AddEvent()
    End Sub
    ''' <summary>
    ''' With True, stamps the date and time before AddEvent runs, so that stamping raises no events
    ''' from this object.
    ''' </summary>
    Public Sub New(ByVal dDate As Boolean)
        If dDate Then SetDateTime()
        AddEvent()
    End Sub
    '获取表名的方法
    Public Function TableName() As String
        ' The padding spaces let callers such as CheckString concatenate the name directly into
        ' SQL.
        Return " XsFk "
    End Function
    Public Function clone() As XsFkInfo

        Dim mStream As New System.IO.MemoryStream()
        ' The Clone streaming state tells serialization callbacks that the stream is an in-memory
        ' copy.
        Dim fmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Clone))

        fmt.Serialize(mStream, Me)
        ' Rewinds to the start; without it Deserialize would read from the end of the written
        ' data.
        mStream.Seek(0, IO.SeekOrigin.Begin)

        ' Deserialize does not run New, so AddEvent is not called on the copy and its events have
        ' no subscribers until someone adds them.
        Dim cloneTo As XsFkInfo = fmt.Deserialize(mStream)
        mStream.Close()

        Return cloneTo

    End Function

    ''' <summary>
    ''' Selects which InfoBase member getValueS returns; the numbers are used only as labels in the
    ''' Select Case.
    ''' </summary>
    Public Enum ValueOne
        Value = 0
        OldValue = 1
        ValueType = 2
        IsChanged = 3
        FieldName = 4
        Visible = 5
        Descriptor = 6
    End Enum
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
    ''' Scans public properties by reflection and, on the first name match, returns the requested
    ''' member of that InfoBase.
    ''' </summary>
    Public Function getValueS(ByVal sName As String, ByVal GetValueOne As ValueOne) As Object
        Dim pInfo As InfoBase
        For Each value As Reflection.PropertyInfo In Me.GetType().GetProperties
            ' Comparison is case-insensitive: "NY", "Ny" and "ny" all reach the ny property.
            If UCase(value.Name) = UCase(sName) Then
                ' Implicit cast from Object; every public property of this class is an InfoBase,
                ' so it holds here.
                pInfo = value.GetValue(Me, Nothing)
                Select Case GetValueOne
                    Case ValueOne.Value
                        Return pInfo.value
                    Case ValueOne.OldValue
                        Return pInfo.oldvalue
                    Case ValueOne.ValueType
                        Return pInfo.valueType
                    Case ValueOne.Descriptor
                        Return pInfo.Descriptor
                    Case ValueOne.FieldName
                        Return pInfo.fieldName
                    Case ValueOne.Visible
                        Return pInfo.visible
                    Case ValueOne.IsChanged
                        Return pInfo.isChanged
                End Select
            End If
        Next
        ' Returned when no property matches, which callers cannot tell apart from a stored
        ' Nothing.
        Return Nothing
    End Function
#End Region

#Region "定义数据库操作语句"
    ''' <summary>
    ''' Same as the next overload but passes Nothing as the explicit onlyid to MakeDbInsert.
    ''' </summary>
    Public Function InsertString(ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        ' The stamps and key are filled before SharedTools reads the object, so the generated SQL
        ' carries them; pass False to keep the values already set.
        If dAutoChgDate Then SetDateTime()
        If dAutoOnlyid Then SetOnlyId()
        Return SharedTools.MakeDbInsert(Me, Nothing, sOnlyidList, sNoInsert)

    End Function
    Public Function InsertString(ByVal sOnlyId As String, ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then SetDateTime()
        If dAutoOnlyid Then SetOnlyId()
        Return SharedTools.MakeDbInsert(Me, sOnlyId, sOnlyidList, sNoInsert)

    End Function

    ''' <summary>
    ''' Passes an explicit update text and WHERE through to MakeDbUpdate; the overload below passes
    ''' Nothing for both.
    ''' </summary>
    Public Function UpdateString(ByVal sUpdateString As String, ByVal sWhereFieldList As String, ByVal sNoUpDate As String, ByVal sWhere As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then SetDateTime()
        If dAutoOnlyid Then SetOnlyId()
        Return SharedTools.MakeDbUpdate(Me, sUpdateString, sWhereFieldList, sNoUpDate, sWhere)
    End Function
    Public Function UpdateString(ByVal sWhereFieldList As String, ByVal sNoUpDate As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then SetDateTime()
        If dAutoOnlyid Then SetOnlyId()
        Return SharedTools.MakeDbUpdate(Me, Nothing, sWhereFieldList, sNoUpDate, Nothing)
    End Function

    ''' <summary>
    ''' For sWhere "fkid='1'" the result is "Delete from XsFk  Where fkid='1'". Text already
    ''' starting with WHERE (any case, after trimming) is used as given. An empty string yields a
    ''' DELETE with no filter.
    ''' </summary>
    Public Function DeleteString(ByVal sWhere) As String
        Dim sRetrunWhere As String
        If Not UCase(sWhere).Trim().StartsWith("WHERE") And Not sWhere = "" Then
            sRetrunWhere = " Where " + sWhere
        Else
            sRetrunWhere = sWhere
        End If
        Return "Delete from XsFk " + sRetrunWhere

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
    ''' Builds "Select Top 1 &lt;sSelect&gt; from XsFk &lt;filter&gt;". The filter is built from the
    ''' field/value lists by SharedTools.GetSelectWhere only when sWhere is Nothing.
    ''' </summary>
    Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sR As String = ""
        Try
            ' Nothing and "" differ here: Nothing switches to the field/value lists, while ""
            ' takes the Else path and adds no filter.
            If sWhere Is Nothing Then
                sR = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                ' Unlike DeleteString, this tests whether WHERE appears anywhere in the text
                ' (case-insensitive), not just at the start; any such text is used unchanged.
                If Not UCase(sWhere).Contains("WHERE") And Not sWhere = "" Then
                    sR = " Where " + sWhere
                Else
                    sR = sWhere
                End If
            End If
            Return "Select Top 1 " + sSelect + " from XsFk " + sR
        Catch ex As Exception
            ' Rewraps any failure as ApplicationException, keeping the message and the original as
            ' the inner exception.
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try
    End Function
    Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sR As String = ""
        Try
            If sWhere Is Nothing Then
                sR = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                If Not UCase(sWhere).Contains("WHERE") And Not sWhere = "" Then
                    sR = " Where " + sWhere
                Else
                    sR = sWhere
                End If
            End If

            ' Identical to GetOne except that the row count is not limited by Top 1.
            Return "Select  " + sSelect + " from XsFk " + sR
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
#End Region
#Region "转换数据行到整个类"
    ''' <summary>
    ''' Fills this instance in place and returns Me, or Nothing when no column of the row matched a
    ''' property.
    ''' </summary>
    Public Function Convert(ByVal dRow As DataRow) As XsFkInfo
        If dRow Is Nothing Then
            Return Nothing
        End If
        Dim bRet As Boolean = False
        For Each dColumn As DataColumn In dRow.Table.Columns
            ' GetProperty is case-sensitive here, so the column name is lowercased to meet the
            ' all-lowercase property names; a column "FKID" finds fkid.
            Dim value As Reflection.PropertyInfo = Me.GetType().GetProperty(LCase(dColumn.ColumnName))
            If value Is Nothing = False Then
                Dim pInfo As InfoBase = value.GetValue(Me, Nothing)
                ' Reads the row by the InfoBase's fieldName rather than the column name that
                ' located the property.
                pInfo.value = dRow.Item(pInfo.fieldName)
                pInfo.oldvalue = dRow.Item(pInfo.fieldName)
                ' With value equal to oldvalue and isChanged False, the object starts out in an
                ' unedited, loaded state.
                pInfo.isChanged = False
                pInfo.visible = True
                bRet = True
            End If
        Next
        If bRet Then
            Return Me
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Each item is accessed late-bound and must expose name and value members; matching by name
    ''' follows the DataRow overload.
    ''' </summary>
    Public Function Convert(ByVal Reader As ArrayList) As XsFkInfo
        If Reader Is Nothing Then
            Return Nothing
        End If
        Dim bRet As Boolean = False
        For i As Integer = 0 To Reader.Count - 1
            ' Set for every item, so any non-empty list returns Me even if no name matched; only
            ' an empty list yields Nothing.
            bRet = True
            Dim value As Reflection.PropertyInfo = Me.GetType().GetProperty(LCase(Reader.Item(i).name))
            If value Is Nothing = False Then
                Dim pInfo As InfoBase = value.GetValue(Me, Nothing)
                pInfo.value = Reader.Item(i).value
                pInfo.oldvalue = Reader.Item(i).value
                pInfo.isChanged = False
                pInfo.visible = True
            End If
        Next
        If bRet Then
            Return Me
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies from the passed object, not from Me, into each row column that has a matching
    ''' lowercase property. Values go through SharedTools.ReturnValue before being stored.
    ''' </summary>
    Public Sub Convert(ByVal _XsFkInfo As XsFkInfo, ByRef dRow As DataRow)
        If dRow Is Nothing Then
            Exit Sub
        End If
        For Each dColumn As DataColumn In dRow.Table.Columns
            Dim value As Reflection.PropertyInfo = _XsFkInfo.GetType().GetProperty(LCase(dColumn.ColumnName))
            If value Is Nothing = False Then
                Dim pInfo As InfoBase = value.GetValue(_XsFkInfo, Nothing)
                dRow.Item(pInfo.fieldName) = SharedTools.ReturnValue(pInfo.value)
            End If
        Next
    End Sub
#End Region
#Region "写入类的值"
    ''' <summary>
    ''' Changes only the value of the first property whose name matches case-insensitively; oldvalue
    ''' is kept, so the difference from the loaded value remains. An unknown name is silently
    ''' ignored.
    ''' </summary>
    Public Sub SetValue(ByVal sName As String, ByVal value As Object)

        For Each tvalue As Reflection.PropertyInfo In Me.GetType().GetProperties
            If UCase(tvalue.Name) = UCase(sName) Then
                Dim pInfo As InfoBase = tvalue.GetValue(Me, Nothing)
                pInfo.value = value
                Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' Makes each oldvalue equal its current value; isChanged is left as it is.
    ''' </summary>
    Public Sub AcceptChanges()
        Dim pInfo As InfoBase
        For Each value As Reflection.PropertyInfo In Me.GetType().GetProperties
            pInfo = value.GetValue(Me, Nothing)
            pInfo.oldvalue = pInfo.value
        Next
    End Sub

    ''' <summary>
    ''' Asks SharedTools to build the key condition from this object's values for the fields listed
    ''' by GetOnlyId.
    ''' </summary>
    Public Function GetOnlyidAnd() As String
        Return SharedTools.MakeOnlyidString(Me, GetOnlyId())
    End Function
    ''' <summary>
    ''' Returns True when the table is non-null and has at least one row; the rows' contents are not
    ''' examined.
    ''' </summary>
    Public Function iFExistInTab(ByVal oTab As DataTable) As Boolean
        Dim bRet As Boolean = False
        If oTab Is Nothing Then Return bRet
        If oTab.Rows.Count <= 0 Then Return bRet
        Return True
    End Function

    ''' <summary>
    ''' Existence query on the onlyid key fields; yields a single 'Y' when a matching row exists.
    ''' </summary>
    Public Function CheckString() As String
        Return "Select Top 1 'Y' from  " + TableName() + " Where " + GetOnlyidAnd()
    End Function
    ''' <summary>
    ''' Binds to the four-parameter UpdateString overload, passing the key condition text as
    ''' sWhereFieldList, with stamping and onlyid left on.
    ''' </summary>
    Public Function CheckHaveRun() As String
        Return UpdateString(GetOnlyidAnd(), "")
    End Function
    ''' <summary>
    ''' Binds to the four-parameter InsertString overload, with the key list as sOnlyidList and
    ''' nothing excluded.
    ''' </summary>
    Public Function CheckNoHaveRun() As String
        Return InsertString(GetOnlyId(), "")
    End Function
    ''' <summary>
    ''' Accepts any object and copies the value of each InfoBase property it holds. Matching uses
    ''' the InfoBase's name member, not the source property name, through SetValue's
    ''' case-insensitive lookup, so names with no counterpart here are skipped.
    ''' </summary>
    Public Sub CopyValuesToMe(ByVal oInfo As Object)
        If oInfo Is Nothing Then
            Exit Sub
        End If
        Dim pInfo As InfoBase
        For Each pi As Reflection.PropertyInfo In oInfo.GetType().GetProperties
            pInfo = TryCast(pi.GetValue(oInfo, Nothing), InfoBase)
            If pInfo Is Nothing = False Then
                Me.SetValue(pInfo.name, pInfo.value)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Key field list shared by SetOnlyId, GetOnlyidAnd and CheckNoHaveRun.
    ''' </summary>
    Public Function GetOnlyId() As String
        Return "ny,onlyid"
    End Function
#End Region

End Class
