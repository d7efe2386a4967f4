' Holds one row of the XsCard table as fifteen InfoBase field objects, each exposed through a
' lower-case property whose name is the key that the reflection-based helpers (getValueS,
' SetValue, Convert, AcceptChanges, CopyValuesToMe) match against. Each field's ValueChanging and
' ValueChanged events are wired to this class's events by the constructors, so a listener can
' subscribe once here. Select and delete text is built locally. Insert, update and key-match text
' is delegated to SharedTools. The Insert and Update builders first stamp chgdate/chgtime and run
' SetOnlyId, so calling them changes the object itself. clone makes a deep copy through binary
' serialization.
Imports System.Data.SqlClient
Imports System.Xml.Serialization
''' <summary>
''' The attribute lets clone push the whole object through BinaryFormatter; every InfoBase it holds
''' must also be serializable, or Serialize throws.
''' </summary>
<Serializable()> _
Public Class XsCardInfo

    ''' <summary>
    ''' Each column gets its own InfoBase instance, created when the object is built; AddEvent and
    ''' the reflection helpers reach these objects only through the public properties, never through
    ''' the fields directly.
    ''' </summary>
    Dim _VipSx As InfoBase = New InfoBase("vipsx", "vipsx", "1", "VipSx")

    Dim _Vip As InfoBase = New InfoBase("vip", "vip", "=", "Vip")

    Dim _Bz As InfoBase = New InfoBase("bz", "bz", "销售", "Bz")

    Dim _Sc As InfoBase = New InfoBase("sc", "sc", "ALL_", "Sc")

    Dim _Ny As InfoBase = New InfoBase("ny", "ny", "replaceconvertvarchar10,getdate,102,.,-", "Ny")

    Dim _ctime As InfoBase = New InfoBase("ctime", "ctime", "convertvarchar8,getdate,8", "ctime")

    Dim _Lsh As InfoBase = New InfoBase("lsh", "lsh", "=", "Lsh")

    Dim _jqh As InfoBase = New InfoBase("jqh", "jqh", "0001", "jqh")

    Dim _sky As InfoBase = New InfoBase("sky", "sky", "0001", "sky")

    Dim _xfje As InfoBase = New InfoBase("xfje", "xfje", 0, "xfje")

    Dim _onlyid As InfoBase = New InfoBase("onlyid", "onlyid", "=", "onlyid")

    Dim _chgdate As InfoBase = New InfoBase("chgdate", "chgdate", "2000-01-01", "chgdate")

    Dim _chgtime As InfoBase = New InfoBase("chgtime", "chgtime", "00:00:00", "chgtime")

    Dim _chgmode As InfoBase = New InfoBase("chgmode", "chgmode", "N", "chgmode")

    Dim _Jfje As InfoBase = New InfoBase("jfje", "jfje", 0.0, "Jfje")

#Region "---发生修改事件---"
    ''' <summary>
    ''' NonSerialized keeps the event's subscribers out of the graph that clone serializes.
    ''' </summary>
    <NonSerialized()> Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
    <NonSerialized()> Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)
    ''' <summary>
    ''' Subscribes to the InfoBase held by each public property at the moment this runs; an InfoBase
    ''' assigned later through a property setter is not wired, and the one it replaced keeps its
    ''' handlers.
    ''' </summary>
    Private Sub AddEvent()
        Dim pInfo As System.Reflection.PropertyInfo
        Dim object1 As InfoBase = Nothing
        For Each pInfo In Me.GetType().GetProperties()
            object1 = TryCast(pInfo.GetValue(Me, Nothing), InfoBase)
            If object1 IsNot Nothing Then
                AddHandler object1.ValueChanging, AddressOf Me.VChanging
                AddHandler object1.ValueChanged, AddressOf Me.VChanged
            End If
        Next
    End Sub
    Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanging(FieldName, value)
    End Sub
    Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanged(FieldName, value)
    End Sub
#End Region


    ''' <summary>
    ''' All fifteen public properties are InfoBase and lower-case; Convert lower-cases column names
    ''' before a case-sensitive GetProperty, so those lookups only work while property names stay
    ''' lower-case.
    ''' </summary>
    Public Property vipsx() As InfoBase
        Get
            Return _VipSx
        End Get
        Set(ByVal Value As InfoBase)
            _VipSx = Value
        End Set
    End Property

    Public Property vip() As InfoBase
        Get
            Return _Vip
        End Get
        Set(ByVal Value As InfoBase)
            _Vip = Value
        End Set
    End Property

    Public Property bz() As InfoBase
        Get
            Return _Bz
        End Get
        Set(ByVal Value As InfoBase)
            _Bz = Value
        End Set
    End Property

    Public Property sc() As InfoBase
        Get
            Return _Sc
        End Get
        Set(ByVal Value As InfoBase)
            _Sc = Value
        End Set
    End Property

    Public Property ny() As InfoBase
        Get
            Return _Ny
        End Get
        Set(ByVal Value As InfoBase)
            _Ny = Value
        End Set
    End Property

    Public Property ctime() As InfoBase
        Get
            Return _ctime
        End Get
        Set(ByVal Value As InfoBase)
            _ctime = Value
        End Set
    End Property

    Public Property lsh() As InfoBase
        Get
            Return _Lsh
        End Get
        Set(ByVal Value As InfoBase)
            _Lsh = Value
        End Set
    End Property

    Public Property jqh() As InfoBase
        Get
            Return _jqh
        End Get
        Set(ByVal Value As InfoBase)
            _jqh = Value
        End Set
    End Property

    Public Property sky() As InfoBase
        Get
            Return _sky
        End Get
        Set(ByVal Value As InfoBase)
            _sky = Value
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

    Public Property jfje() As InfoBase
        Get
            Return _Jfje
        End Get
        Set(ByVal Value As InfoBase)
            _Jfje = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes one reading of the clock so the date and time parts agree, then clears isChanged on
    ''' both fields so the stamp is not itself flagged as a change.
    ''' </summary>
    Public Sub SetDateTime()
        Dim dNow As Date = Date.Now
        _chgdate.value = Format(dNow, "yyyy-MM-dd")
        _chgtime.value = Format(dNow, "HH:mm:ss")
        _chgdate.isChanged = False
        _chgtime.isChanged = False

    End Sub
    ''' <summary>
    ''' Rebuilds onlyid by concatenating the values of the key columns named by GetOnlyId, in list
    ''' order. With the current list "ny,onlyid" the check below always exits first, so onlyid is
    ''' never rewritten here.
    ''' </summary>
    Public Sub SetOnlyId()
        Dim sOnlyidList As String = GetOnlyId()
        Dim sAoidList() As String
        Dim sAoid As String
        sAoidList = sOnlyidList.Split(",")
        ' onlyid is one of its own keys here: it keeps the value it was given.
        If Array.IndexOf(sAoidList, "onlyid") >= 0 Then Exit Sub
        ' The reset is needed because the loop appends with +=; without it the old onlyid would be
        ' prefixed to the new one.
        _onlyid.value = ""
        For Each sAoid In sAoidList

            _onlyid.value += getValue(sAoid)

        Next

    End Sub

    ''' <summary>
    ''' AddEvent must run in every constructor; deserialization in clone runs no constructor, so it
    ''' is not called for a copy.
    ''' </summary>
    Public Sub New()
        AddEvent()
    End Sub
    Public Sub New(ByVal dDate As Boolean)
        ' SetDateTime runs before AddEvent, so any events raised while stamping the date and time
        ' are not forwarded to this class's listeners.
        If dDate = True Then
            SetDateTime()
        End If
        AddEvent()
    End Sub
    ''' <summary>
    ''' The surrounding spaces let callers such as CheckString concatenate the name without adding
    ''' their own separators.
    ''' </summary>
    Public Function TableName() As String
        Return " XsCard "
    End Function
    Public Function clone() As XsCardInfo

        ' Serialize, then rewind to position 0, then Deserialize; without the Seek the reader
        ' would start at the end of the stream and fail.
        Dim ms As New System.IO.MemoryStream()
        Dim sc As New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Clone)
        Dim rb As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, sc)

        rb.Serialize(ms, Me)

        ms.Seek(0, System.IO.SeekOrigin.Begin)

        clone = rb.Deserialize(ms)
        ms.Close()
    End Function
    ''' <summary>
    ''' These seven wrappers return Object, not a typed value, and differ only in which ValueOne
    ''' selector they pass to getValueS.
    ''' </summary>
    Public Function getValue(ByVal sName As String)
        Return getValueS(sName, ValueOne.Value)
    End Function
    Public Function getOldValue(ByVal sName As String)
        Return getValueS(sName, ValueOne.OldValue)
    End Function
    Public Function getValueDescriptor(ByVal sName As String)
        Return getValueS(sName, ValueOne.Descriptor)
    End Function
    Public Function getValueVisible(ByVal sName As String)
        Return getValueS(sName, ValueOne.Visible)
    End Function
    Public Function getValueFieldName(ByVal sName As String)
        Return getValueS(sName, ValueOne.FieldName)
    End Function
    Public Function getValueIsChanged(ByVal sName As String)
        Return getValueS(sName, ValueOne.IsChanged)
    End Function
    Public Function getValueType(ByVal sName As String)
        Return getValueS(sName, ValueOne.ValueType)
    End Function
    ''' <summary>
    ''' Scans all public properties and compares names case-insensitively, so "LSH", "Lsh" and "lsh"
    ''' all find the lsh field. An unknown name falls through the loop and returns Nothing, which
    ''' callers cannot tell apart from a stored Nothing.
    ''' </summary>
    Public Function getValueS(ByVal sName As String, ByVal GetValueOne As ValueOne)
        Dim pInfo As System.Reflection.PropertyInfo
        For Each pInfo In Me.GetType().GetProperties()
            If UCase(pInfo.Name) = UCase(sName) Then
                Dim oInfo As InfoBase
                oInfo = CType(pInfo.GetValue(Me, Nothing), InfoBase)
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
    ''' With dAutoChgDate and dAutoOnlyid left True, chgdate and chgtime are overwritten with the
    ''' current time before the text is built; pass False to insert the values already held.
    ''' </summary>
    Public Function InsertString(ByVal sOnlyidList As String, ByVal sNoInsert As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            SetDateTime()
        End If
        If dAutoOnlyid Then
            SetOnlyId()
        End If

        ' This overload passes Nothing where the other passes sOnlyId; with only two string
        ' arguments, as in CheckNoHaveRun, calls bind here.
        Return SharedTools.MakeDbInsert(Me, Nothing, sOnlyidList, sNoInsert)
    End Function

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
    ''' Same stamping side effects as InsertString; sUpdateString and sWhere are passed through to
    ''' SharedTools.MakeDbUpdate, which builds the statement.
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
    Public Function UpdateString(ByVal sWhereFieldList As String, ByVal sNoUpDate As String, Optional ByVal dAutoOnlyid As Boolean = True, Optional ByVal dAutoChgDate As Boolean = True) As String
        If dAutoChgDate Then
            SetDateTime()
        End If
        If dAutoOnlyid Then
            SetOnlyId()
        End If

        ' The two-argument form, used by CheckHaveRun, passes Nothing for both the update text and
        ' the explicit where text.
        Return SharedTools.MakeDbUpdate(Me, Nothing, sWhereFieldList, sNoUpDate, Nothing)

    End Function
    ''' <summary>
    ''' The " Where " prefix is added only when the text does not already start with WHERE, in
    ''' any case, after leading spaces. An empty condition produces a delete with no
    ''' condition.
    ''' </summary>
    Public Function DeleteString(ByVal sWhere) As String
        Dim sReturn As String
        If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
            sReturn = " Where " + sWhere
        Else
            sReturn = sWhere
        End If

        ' For sWhere = "lsh='7'" the result is "Delete from XsCard  Where lsh='7'", with two
        ' spaces before Where; "where lsh='7'" is appended unchanged.
        Return "Delete from XsCard " + sReturn
    End Function

    ''' <summary>
    ''' A Nothing condition in the first overload takes the field-list branch of GetOne, calling
    ''' GetSelectWhere with Nothing for both lists.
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
    ''' Selects the WHERE text in one of two ways: from the field/value lists through SharedTools
    ''' when sWhere is Nothing, or from sWhere itself with the prefix rule below.
    ''' </summary>
    Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sSql As String
        Dim sNewWhere As String = ""
        Try
            If sWhere Is Nothing Then
                sNewWhere = SharedTools.GetSelectWhere(sFieldList, sValueList)
            Else
                ' Unlike DeleteString this tests Contains, not StartsWith, so a condition with
                ' WHERE anywhere inside it, such as a subquery, gets no prefix. An empty string
                ' yields no filter at all.
                If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
                    sNewWhere = " Where " + sWhere
                Else
                    sNewWhere = sWhere
                End If
            End If
            ' Example: sSelect "*" and sWhere "lsh='7'" give "Select Top 1 * from XsCard  Where
            ' lsh='7'".
            sSql = "Select Top 1 " + sSelect + " from XsCard " + sNewWhere

            Return sSql

        Catch ex As Exception
            ' Any failure, including one from GetSelectWhere, is rethrown as ApplicationException
            ' with the original kept as the inner exception.
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Same WHERE handling as GetOne; only the select prefix differs, with no row limit.
    ''' </summary>
    Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sSql As String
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
            sSql = "Select  " + sSelect + " from XsCard " + sNewWhere

            Return sSql

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Loads the row into this same instance and returns Me, not a new object. Value and oldvalue
    ''' get the same cell, which may be DBNull, and isChanged is cleared. Nothing is returned when
    ''' no column matched any property.
    ''' </summary>
    Public Function Convert(ByVal dRow As DataRow) As XsCardInfo
        If dRow Is Nothing Then
            Return Nothing
        End If

        Dim iReturn As Boolean = False
        Dim column As DataColumn
        For Each column In dRow.Table.Columns
            Dim pInfo As System.Reflection.PropertyInfo
            ' Columns without a matching property are skipped; the cell itself is read by the
            ' InfoBase's fieldName, not by the column name.
            pInfo = Me.GetType().GetProperty(LCase(column.ColumnName))
            If Not pInfo Is Nothing Then
                Dim oInfo As InfoBase

                oInfo = CType(pInfo.GetValue(Me, Nothing), InfoBase)
                oInfo.value = dRow(oInfo.fieldName)
                oInfo.oldvalue = dRow(oInfo.fieldName)
                oInfo.isChanged = False
                oInfo.visible = True
                iReturn = True
            End If
        Next

        If iReturn Then
            Return Me
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Each element is read late-bound through its name and value members. Unlike the DataRow
    ''' version, any non-empty list returns Me even if no name matched; only an empty list returns
    ''' Nothing.
    ''' </summary>
    Public Function Convert(ByVal Reader As ArrayList) As XsCardInfo
        If Reader Is Nothing Then
            Return Nothing
        End If
        Dim iReturn As Boolean = False
        For i As Integer = 0 To Reader.Count - 1
            iReturn = True
            Dim pInfo As System.Reflection.PropertyInfo
            pInfo = Me.GetType().GetProperty(LCase(Reader(i).name))
            If Not pInfo Is Nothing Then
                Dim oInfo As InfoBase

                oInfo = CType(pInfo.GetValue(Me, Nothing), InfoBase)
                oInfo.value = Reader(i).value
                oInfo.oldvalue = Reader(i).value
                oInfo.isChanged = False
                oInfo.visible = True

            End If
        Next

        If iReturn Then
            Return Me
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Copies the other way, from the given object into the row, and reads from _XsCardInfo rather
    ''' than Me. Each value passes through SharedTools.ReturnValue before being stored under the
    ''' field's fieldName.
    ''' </summary>
    Public Sub Convert(ByVal _XsCardInfo As XsCardInfo, ByRef dRow As DataRow)
        If dRow Is Nothing Then
            Exit Sub
        End If
        Dim iReturn As Boolean = False
        Dim column As DataColumn
        For Each column In dRow.Table.Columns
            Dim pInfo As System.Reflection.PropertyInfo
            pInfo = _XsCardInfo.GetType().GetProperty(LCase(column.ColumnName))

            If Not pInfo Is Nothing Then
                Dim oInfo As InfoBase

                oInfo = CType(pInfo.GetValue(_XsCardInfo, Nothing), InfoBase)
                dRow(oInfo.fieldName) = SharedTools.ReturnValue(oInfo.value)

            End If
        Next


    End Sub
    ''' <summary>
    ''' Selects which InfoBase member getValueS returns.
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
    ''' Stops at the first case-insensitive name match. An unknown name is silently ignored;
    ''' oldvalue and isChanged are not set here.
    ''' </summary>
    Public Sub SetValue(ByVal sName As String, ByVal value As Object)
        Dim pInfo As System.Reflection.PropertyInfo
        For Each pInfo In Me.GetType().GetProperties()
            If UCase(pInfo.Name) = UCase(sName) Then
                Dim oInfo As InfoBase

                oInfo = CType(pInfo.GetValue(Me, Nothing), InfoBase)
                oInfo.value = value

                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Makes the current values the baseline by copying value into oldvalue for every field;
    ''' isChanged is left as it is. Each property is cast without a check, so every public property
    ''' must hold a non-Nothing InfoBase.
    ''' </summary>
    Public Sub AcceptChanges()
        Dim pInfo As System.Reflection.PropertyInfo
        For Each pInfo In Me.GetType().GetProperties()
            Dim oInfo As InfoBase
            oInfo = CType(pInfo.GetValue(Me, Nothing), InfoBase)
            oInfo.oldvalue = oInfo.value
        Next
    End Sub

    ''' <summary>
    ''' The text built from the ny and onlyid keys serves as the WHERE condition in CheckString and
    ''' as the where-field argument in CheckHaveRun.
    ''' </summary>
    Public Function GetOnlyidAnd() As String
        Return SharedTools.MakeOnlyidString(Me, Me.GetOnlyId())
    End Function

    ''' <summary>
    ''' Answers only whether the table exists and has at least one row; the row contents are not
    ''' compared with this object.
    ''' </summary>
    Public Function iFExistInTab(ByVal oTab As DataTable) As Boolean
        Dim iReturn As Boolean = False
        If oTab Is Nothing Then
            Return iReturn
        End If
        If oTab.Rows.Count <= 0 Then
            Return iReturn
        End If

        Return True

    End Function

    Public Function CheckString() As String
        ' Gives "Select Top 1 'Y' from  XsCard  Where " followed by the key condition, so a
        ' returned row means a record with these keys exists.
        Return "Select Top 1 'Y' from  " + TableName() + " Where " + GetOnlyidAnd()
    End Function
    Public Function CheckHaveRun() As String

        ' The key condition is evaluated before UpdateString stamps chgdate/chgtime; that stamp
        ' does not alter the ny and onlyid values it reads.
        Return UpdateString(GetOnlyidAnd(), "")
    End Function
    Public Function CheckNoHaveRun() As String
        ' Binds to the first InsertString overload, with "ny,onlyid" as the key list and an empty
        ' exclusion list.
        Return InsertString(GetOnlyId(), "")
    End Function

    ''' <summary>
    ''' Accepts any object; only its InfoBase-valued properties are used, matched to this class by
    ''' each InfoBase's name through SetValue, so names with no counterpart here are dropped. Only
    ''' value is copied, not oldvalue or isChanged.
    ''' </summary>
    Public Sub CopyValuesToMe(ByVal oInfo As Object)
        If oInfo Is Nothing Then
            Exit Sub
        End If
        For Each pInfo In oInfo.GetType().GetProperties()
            Dim oBase As InfoBase
            oBase = TryCast(pInfo.GetValue(oInfo, Nothing), InfoBase)
            If oBase IsNot Nothing Then
                Me.SetValue(oBase.name, oBase.value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The key list shared by SetOnlyId, GetOnlyidAnd and CheckNoHaveRun; changing it changes all
    ''' three.
    ''' </summary>
    Public Function GetOnlyId() As String
        Return "ny,onlyid"
    End Function

End Class
