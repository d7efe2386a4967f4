' Holds one editable data field as a value with a type mode, a display name, a database field name
' and length and precision limits, plus simple name/value rows. InfoBase normalizes whatever it
' stores by mode: "V" always reads as a string, any other mode reads as a Decimal. Writes go
' through the value setter, which raises ValueChanging, stores the value, raises ValueChanged and
' then PropertyChanged in that order, so listeners see the old value first. checkIsOk validates
' the current value and can message the user and focus the bound control. ItemRows keeps ItemRow
' objects in an ArrayList and finds them by position or by name.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System
<Serializable()>
<DefaultProperty("value")> Public Class InfoBase
    Implements System.ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' ValueChanging carries the raw stored value before the write, while ValueChanged carries the
    ''' incoming value before normalization.
    ''' </summary>
    Public Event ValueChanging(ByVal sFieldName As String, ByVal value As Object) ' 值改变之前产生事件，用来保存旧值
    Public Event ValueChanged(ByVal sFieldName As String, ByVal value As Object) ' 值改变之后产生事件，用来更新控件的绑定关系
    ''' <summary>
    ''' Holds the bound UI control, late-bound so that any control type fits; it is left out of
    ''' serialization.
    ''' </summary>
    <NonSerialized()>
    Public _bindingControl As Object

    Private _isMustInput As Boolean = False 'True:必须要输入数据
    Private _maxLength As Short = 0 '最大长度
    Private _dot As Short = 0 ' 小数字点精度
    Private _value As Object = Nothing ' 值
    Private _name As String = "" 'InfoBase 名称
    Private _oldValue As Object = Nothing
    Private _valueType As Type = Nothing 'InfoBase 类型
    ''' <summary>
    ''' "V" means text; any other string is treated as numeric by ReturnValue, toSqlString and
    ''' checkIsOk.
    ''' </summary>
    Private _mustType As String = "V" '"V""N"

    Private _isChanged As Boolean = False 'Field 是否更改
    '读取数据库值对象名称和字段名称
    Private _fieldName As String = ""

    Private _visible As Boolean = True
    Private _descriptor As String = ""

    Public Sub New()
    End Sub
    ''' <summary>
    ''' value must not be Nothing, because ToString is called on it. The stored value starts as its
    ''' string form, while oldvalue keeps the original object; the mode comes from the original's
    ''' type, e.g. an Integer 5 gives mode "N" with _value "5".
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal fieldname As String, ByVal value As Object, ByVal descriptor As String, Optional ByVal nLength As Short = 0, Optional ByVal nDot As Short = 0)
        _value = value.ToString
        _name = name
        _fieldName = fieldname
        _oldValue = value
        ' Taken from the string stored just above, so it reports String.
        _valueType = _value.GetType
        _descriptor = descriptor

        _visible = False
        _isChanged = False
        _maxLength = nLength
        _dot = nDot

        If value.GetType Is GetType(String) Then
            _mustType = "V"
        Else
            _mustType = "N"
        End If
    End Sub


    Public Property mustType() As String
        Get
            Return _mustType
        End Get
        Set(ByVal Value As String)
            _mustType = Value
        End Set
    End Property
    '是不是必需输入的字段
    Public Property isMustInput() As Boolean
        Get
            Return _isMustInput
        End Get
        Set(ByVal Value As Boolean)
            _isMustInput = Value
        End Set
    End Property
    '信息域的最大长度
    Public Property maxLength() As Short
        Get
            Return _maxLength
        End Get
        Set(ByVal Value As Short)
            _maxLength = Value
        End Set
    End Property
    '小数的位数
    Public Property dot() As Short
        Get
            Return _dot
        End Get
        Set(ByVal Value As Short)
            _dot = Value
        End Set
    End Property
    ReadOnly Property fieldName() As String
        Get
            Return _fieldName
        End Get
    End Property
    '版本值，当 oldvalue = value 时，说明没有发生改变
    Public Property oldvalue() As Object
        Get
            Return ReturnValue(_oldValue)
        End Get
        Set(ByVal Value As Object)
            _oldValue = ReturnValue(Value)
        End Set
    End Property
    Public ReadOnly Property valueType() As Type
        Get
            Return _valueType
        End Get
    End Property
    '信息域的名称(它要在界面上显示出来，使用户明白其意义)
    Public Property name() As String
        Get
            ' Reading the name also sets _visible and _isChanged to True as a side effect.
            _visible = True
            _isChanged = True
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property
    Public Property Descriptor() As String
        Get
            Return _descriptor
        End Get
        Set(ByVal Value As String)
            _descriptor = Value
        End Set
    End Property
    '标记数据是否改变过。
    Public Property isChanged() As Boolean
        Get
            ' Both sides pass through ReturnValue, so in mode "N" a stored "1.50" and an old 1.5
            ' both become Decimal 1.5 and count as unchanged; _isChanged is not consulted.
            Return value <> oldvalue
        End Get
        Set(ByVal Value As Boolean)
            _isChanged = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses Equals instead of &lt;&gt;. Both sides are already normalized to String or Decimal by
    ''' the getters.
    ''' </summary>
    Public Function isChangedCurrent() As Boolean
        Dim b As Boolean
        b = value.Equals(oldvalue)
        Return Not b
    End Function
    '是否显示在界面上
    Public Property visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal Value As Boolean)
            _visible = Value
        End Set
    End Property
    ' 设定数据字段的实际值
    Public Property value() As Object
        Get
            Return ReturnValue(_value)
        End Get
        Set(ByVal Value As Object)
            RaiseEvent ValueChanging(fieldName, _value) '直接引发事件改变之前保存旧值
            ' In text mode the value is stored already converted to a string; in numeric mode the
            ' raw object is kept and converted on each read.
            _value = IIf(_mustType = "V", ReturnValue(Value), Value)
            RaiseEvent ValueChanged(fieldName, Value) '更新数值及绑定
            BindingChanged("value")
        End Set
    End Property
    ''' <summary>
    ''' Renders the value as a SQL literal. Text is quoted with embedded single quotes doubled, e.g.
    ''' it's becomes 'it''s', and empty gives ''. Numbers go through Val and ToString, e.g. Decimal
    ''' 3.50 becomes "3.50", then 3.5, then "3.5"; non-numeric text gives "0".
    ''' </summary>
    Public Function toSqlString() As String
        Dim st As String
        Dim dValue As Double
        st = ReturnValue()
        Select Case _mustType
            Case "V"
                If IsDBNull(st) Or st Is Nothing Then
                    Return "''"
                Else
                    Return IIf(IsDBNull(st), "''", "'" + st.Replace("'", "''") + "'")
                End If
            Case Else
                If st Is Nothing Then
                    Return "0"
                End If
                If IsDBNull(st) Then
                    Return "0"
                End If
                If Not IsNumeric(st) Then
                    Return "0"
                Else
                    dValue = Val(st)
                    Return dValue.ToString
                End If
        End Select
    End Function
    ''' <summary>
    ''' Normalizes by mode. Text: Nothing or DBNull gives "", anything else goes through CStr.
    ''' Numeric: Nothing, DBNull and non-numeric input all end as 0, and a numeric string such as
    ''' "12.5" becomes 12.5D.
    ''' </summary>
    Private Function ReturnValue(ByVal sValue As Object) As Object
        Select Case _mustType
            Case "V"
                If IsDBNull(sValue) Or sValue Is Nothing Then
                    ReturnValue = ""
                Else
                    ReturnValue = IIf(IsDBNull(sValue), "", CStr(sValue))
                End If
            Case Else
                ' These checks do not return early; a Nothing input still falls through to the
                ' IsNumeric test, which also yields 0.
                If sValue Is Nothing Then
                    ReturnValue = 0
                End If
                If IsDBNull(sValue) Then
                    ReturnValue = 0
                End If
                If Not IsNumeric(sValue) Then
                    ReturnValue = 0
                Else
                    ReturnValue = CDec(sValue)
                End If
        End Select
    End Function
    '返回所在的列表，单数据返回Nothing
    'disShowMessageBox =True为显示提示对话框
    'disFocus =True为显示Focus
    Public Function checkIsOk(Optional ByVal disShowMessageBox As Boolean = True, Optional ByVal disFocus As Boolean = True) As InfoBase
        If _mustType <> "V" Then
            ' Checks the raw stored value, since the value getter would already have turned bad
            ' input into 0. Blank, Nothing or DBNull pass as a valid number.
            If Not IsNumeric(_value) AndAlso Not (_value Is Nothing OrElse IsDBNull(_value) OrElse _value.ToString.Trim = "") Then
                setToControl("[" & _name & "]" & "不是有效的数字", disShowMessageBox, disFocus)
                Return Me
            End If
        End If
        If _mustType = "V" Then
            If _isMustInput Then
                If HzLen(value.ToString.Trim) = 0 Then
                    setToControl("[" & _name & "]" & "必须输入!!", disShowMessageBox, disFocus)
                    Return Me
                End If
            End If
            If _maxLength > 0 Then
                ' Length is counted in GB2312 bytes, so with maxLength 4, four ASCII letters pass,
                ' but three Chinese characters (6 bytes) fail.
                If HzLen(value) > _maxLength Then
                    setToControl("[" & _name & "]" & "输入太长,输入长度必须小于等于(" & _maxLength.ToString & ")", disShowMessageBox, disFocus)
                    Return Me
                End If
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Counts bytes, not characters: each Chinese character encodes to 2 bytes in GB2312 and each
    ''' ASCII character to 1.
    ''' </summary>
    Public Function HzLen(ByVal sText As String) As Integer
        Dim byteArray As Byte()
        byteArray = System.Text.Encoding.GetEncoding("GB2312").GetBytes(sText)
        Return byteArray.Length
    End Function
    Private Sub setToControl(ByVal sMessage As String, Optional ByVal disShowMessageBox As Boolean = True, Optional ByVal disFocus As Boolean = True)
        Dim sName As String
        If disShowMessageBox Then MsgBox(sMessage)
        If disFocus Then
            If _bindingControl Is Nothing Then Exit Sub
            ' Focus and select-all are attempted only when the control's type name contains
            ' TEXTBOX, compared in upper case.
            sName = UCase(_bindingControl.GetType.ToString)
            If sName.Contains("TEXTBOX") Then
                _bindingControl.Focus()
                _bindingControl.SelectAll()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the normalized value, so in numeric mode a non-numeric entry prints as "0".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return value.ToString()
    End Function
    Private Function ReturnValue() As String
        Return ReturnValue(value)
    End Function
    Private Sub BindingChanged(pName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pName))
    End Sub

    ''' <summary>
    ''' The event is excluded from serialization, so subscribers are not carried with a serialized
    ''' InfoBase.
    ''' </summary>
    <NonSerialized()> Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
''' <summary>
''' A plain name/value pair; the value may be any object and starts as Nothing when only a name is
''' given.
''' </summary>
<Serializable()>
Public Class ItemRow
    Inherits System.Xml.Serialization.XmlSerializer
    Private _Value As Object
    Private _Name As String
    Public Sub New()
    End Sub
    Public Sub New(ByVal sName As String)
        _Value = Nothing
        _Name = sName
    End Sub
    Public Sub New(ByVal sName As String, ByVal Value As Object)
        _Value = Value
        _Name = sName
    End Sub
    Public Property Value() As Object
        Get
            Return _Value
        End Get
        Set(ByVal Value As Object)
            _Value = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

End Class
''' <summary>
''' Wraps an ArrayList whose elements the indexers expect to be ItemRow objects.
''' </summary>
<Serializable()>
Public Class ItemRows
    Private _ItemRow As New ArrayList
    Public Property ItemRow() As ArrayList
        Get
            Return _ItemRow
        End Get
        Set(ByVal Value As ArrayList)
            _ItemRow = Value
        End Set
    End Property
    ''' <summary>
    ''' Looks up by position; an element that is not an ItemRow fails the CType cast, and an index
    ''' outside the list raises an out-of-range error.
    ''' </summary>
    Default Public Property valueI(ByVal Index As Short) As Object
        Get
            Dim i As ItemRow
            i = CType(ItemRow(Index), ItemRow)
            Return i.Value
        End Get
        Set(ByVal Value As Object)
            Dim i As ItemRow
            i = CType(ItemRow(Index), ItemRow)
            i.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Matches names case-insensitively through UCase, and the first match wins. The getter returns
    ''' Nothing when no name matches.
    ''' </summary>
    Public Property value(ByVal sName As String) As Object
        Get
            For Each i As ItemRow In ItemRow
                If UCase(i.Name) = UCase(sName) Then
                    Return i.Value
                End If
            Next i
            Return Nothing
        End Get
        Set(ByVal value As Object)
            For Each i As ItemRow In ItemRow
                If UCase(i.Name) = UCase(sName) Then
                    i.Value = value
                    Exit Property
                End If
            Next i
        End Set
    End Property
End Class
