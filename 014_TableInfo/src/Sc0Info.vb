' Holds one row of the Sc0 table as a set of InfoBase field objects, one per public property, and
' turns that row into SQL text and back. Almost every method works by reflection over the public
' properties. Some match them by name ignoring case (getValueS, SetValue), and Convert matches
' them by lowercased column name, so every public property must be an InfoBase that is not
' Nothing. The constructors create all fields with default values and then call AddEvent, which
' re-raises each field's change events as this object's ValueChanging and ValueChanged. Before an
' insert or update string is built, SetDateTime stamps chgdate and chgtime, and SetOnlyId rebuilds
' onlyid from the no1 and spno values that GetOnlyId names. SharedTools assembles the SQL itself,
' Convert loads from a DataRow or an ArrayList, and AcceptChanges makes the current values the new
' baseline.
Option Explicit On

''' <summary>
''' Marked Serializable because clone deep-copies through BinaryFormatter. Every InfoBase field, and
''' every value it holds, must also be serializable, or clone throws SerializationException.
''' </summary>
<Serializable()> Public Class Sc0Info
    ''' <summary>
    ''' Raised with a field's own name and value whenever any InfoBase field wired by AddEvent
    ''' raises ValueChanging. NonSerialized keeps subscribers out of the stream, so a copy made by
    ''' clone starts with no listeners on this event.
    ''' </summary>
    <NonSerialized()> Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
    ''' <summary>
    ''' Counterpart of ValueChanging for completed changes, forwarded from the fields in the same
    ''' way. It is also NonSerialized, so handlers are neither copied by clone nor required to be
    ''' serializable.
    ''' </summary>
    <NonSerialized()> Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)
    ''' <summary>
    ''' Walks every public property, and for each whose current value is an InfoBase, subscribes
    ''' VChanging and VChanged so the field's events surface on this object. It runs once, as the
    ''' last step of each constructor, after all fields exist. A field replaced later through its
    ''' property setter gets no subscription. Calling AddEvent a second time would attach the
    ''' handlers again and forward every event twice.
    ''' </summary>
    Private Sub AddEvent()
        Dim o As InfoBase = Nothing
        For Each p As System.Reflection.PropertyInfo In Me.GetType().GetProperties()
            ' TryCast rather than CType, so a property that is Nothing or holds another type is
            ' skipped instead of throwing.
            o = TryCast(p.GetValue(Me, Nothing), InfoBase)
            If Not (o Is Nothing) Then
                AddHandler o.ValueChanging, New InfoBase.ValueChangingEventHandler(AddressOf VChanging)
                AddHandler o.ValueChanged, New InfoBase.ValueChangedEventHandler(AddressOf VChanged)
            End If
        Next p
    End Sub
    ''' <summary>
    ''' Forwards a field's ValueChanging with the same field name and value. A listener then needs
    ''' one subscription on Sc0Info instead of one per InfoBase object.
    ''' </summary>
    Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanging(FieldName, value)
    End Sub
    ''' <summary>
    ''' Forwards a field's ValueChanged in the same way, after the field reports the change as done.
    ''' </summary>
    Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
        RaiseEvent ValueChanged(FieldName, value)
    End Sub
    ''' <summary>
    ''' Each property below is a plain pass-through to its backing InfoBase. The getter hands out
    ''' the live object, so edits made through the returned reference change this row directly. no1
    ''' is the first of the two key names listed by GetOnlyId.
    ''' </summary>
    Private _no1 As InfoBase
    Public Property no1() As InfoBase
        Get
            Return Me._no1
        End Get
        Set(ByVal Value As InfoBase)
            ' Assigning a new InfoBase replaces the field but does not subscribe to its events.
            ' Assigning Nothing makes AcceptChanges, and any getValueS or SetValue lookup of this
            ' name, fail with NullReferenceException.
            Me._no1 = Value
        End Set
    End Property
    ''' <summary>
    ''' spno is the second key name in GetOnlyId, so after SetOnlyId runs its value forms the tail
    ''' of onlyid.
    ''' </summary>
    Private _SPNO As InfoBase
    Public Property spno() As InfoBase
        Get
            Return Me._SPNO
        End Get
        Set(ByVal Value As InfoBase)
            Me._SPNO = Value
        End Set
    End Property
    Private _DM As InfoBase
    Public Property dm() As InfoBase
        Get
            Return Me._DM
        End Get
        Set(ByVal Value As InfoBase)
            Me._DM = Value
        End Set
    End Property
    Private _FLNO As InfoBase
    Public Property flno() As InfoBase
        Get
            Return Me._FLNO
        End Get
        Set(ByVal Value As InfoBase)
            Me._FLNO = Value
        End Set
    End Property
    Private _FLNO2 As InfoBase
    Public Property flno2() As InfoBase
        Get
            Return Me._FLNO2
        End Get
        Set(ByVal Value As InfoBase)
            Me._FLNO2 = Value
        End Set
    End Property
    Private _MC As InfoBase
    Public Property mc() As InfoBase
        Get
            Return Me._MC
        End Get
        Set(ByVal Value As InfoBase)
            Me._MC = Value
        End Set
    End Property
    Private _LongMc As InfoBase
    Public Property longmc() As InfoBase
        Get
            Return Me._LongMc
        End Get
        Set(ByVal Value As InfoBase)
            Me._LongMc = Value
        End Set
    End Property
    Private _SPGG As InfoBase
    Public Property spgg() As InfoBase
        Get
            Return Me._SPGG
        End Get
        Set(ByVal Value As InfoBase)
            Me._SPGG = Value
        End Set
    End Property
    Private _DW As InfoBase
    Public Property dw() As InfoBase
        Get
            Return Me._DW
        End Get
        Set(ByVal Value As InfoBase)
            Me._DW = Value
        End Set
    End Property
    Private _JHJ As InfoBase
    Public Property jhj() As InfoBase
        Get
            Return Me._JHJ
        End Get
        Set(ByVal Value As InfoBase)
            Me._JHJ = Value
        End Set
    End Property
    Private _DXJ As InfoBase
    Public Property dxj() As InfoBase
        Get
            Return Me._DXJ
        End Get
        Set(ByVal Value As InfoBase)
            Me._DXJ = Value
        End Set
    End Property
    Private _PFJ As InfoBase
    Public Property pfj() As InfoBase
        Get
            Return Me._PFJ
        End Get
        Set(ByVal Value As InfoBase)
            Me._PFJ = Value
        End Set
    End Property
    Private _LSJ As InfoBase
    Public Property lsj() As InfoBase
        Get
            Return Me._LSJ
        End Get
        Set(ByVal Value As InfoBase)
            Me._LSJ = Value
        End Set
    End Property
    Private _HYJ As InfoBase
    Public Property hyj() As InfoBase
        Get
            Return Me._HYJ
        End Get
        Set(ByVal Value As InfoBase)
            Me._HYJ = Value
        End Set
    End Property
    Private _HCJ As InfoBase
    Public Property hcj() As InfoBase
        Get
            Return Me._HCJ
        End Get
        Set(ByVal Value As InfoBase)
            Me._HCJ = Value
        End Set
    End Property
    Private _PSJ As InfoBase
    Public Property psj() As InfoBase
        Get
            Return Me._PSJ
        End Get
        Set(ByVal Value As InfoBase)
            Me._PSJ = Value
        End Set
    End Property
    Private _JS As InfoBase
    Public Property js() As InfoBase
        Get
            Return Me._JS
        End Get
        Set(ByVal Value As InfoBase)
            Me._JS = Value
        End Set
    End Property
    Private _BZDW As InfoBase
    Public Property bzdw() As InfoBase
        Get
            Return Me._BZDW
        End Get
        Set(ByVal Value As InfoBase)
            Me._BZDW = Value
        End Set
    End Property
    Private _BZQ As InfoBase
    Public Property bzq() As InfoBase
        Get
            Return Me._BZQ
        End Get
        Set(ByVal Value As InfoBase)
            Me._BZQ = Value
        End Set
    End Property
    Private _Mrcs As InfoBase
    Public Property mrcs() As InfoBase
        Get
            Return Me._Mrcs
        End Get
        Set(ByVal Value As InfoBase)
            Me._Mrcs = Value
        End Set
    End Property
    Private _JJLdq As InfoBase
    Public Property jjldq() As InfoBase
        Get
            Return Me._JJLdq
        End Get
        Set(ByVal Value As InfoBase)
            Me._JJLdq = Value
        End Set
    End Property
    Private _MLLdq As InfoBase
    Public Property mlldq() As InfoBase
        Get
            Return Me._MLLdq
        End Get
        Set(ByVal Value As InfoBase)
            Me._MLLdq = Value
        End Set
    End Property
    Private _JJLpj As InfoBase
    Public Property jjlpj() As InfoBase
        Get
            Return Me._JJLpj
        End Get
        Set(ByVal Value As InfoBase)
            Me._JJLpj = Value
        End Set
    End Property
    Private _MLLpj As InfoBase
    Public Property mllpj() As InfoBase
        Get
            Return Me._MLLpj
        End Get
        Set(ByVal Value As InfoBase)
            Me._MLLpj = Value
        End Set
    End Property
    Private _JJLtb As InfoBase
    Public Property jjltb() As InfoBase
        Get
            Return Me._JJLtb
        End Get
        Set(ByVal Value As InfoBase)
            Me._JJLtb = Value
        End Set
    End Property
    Private _MLLtb As InfoBase
    Public Property mlltb() As InfoBase
        Get
            Return Me._MLLtb
        End Get
        Set(ByVal Value As InfoBase)
            Me._MLLtb = Value
        End Set
    End Property
    Private _BZ As InfoBase
    Public Property bz() As InfoBase
        Get
            Return Me._BZ
        End Get
        Set(ByVal Value As InfoBase)
            Me._BZ = Value
        End Set
    End Property
    Private _MAXKC As InfoBase
    Public Property maxkc() As InfoBase
        Get
            Return Me._MAXKC
        End Get
        Set(ByVal Value As InfoBase)
            Me._MAXKC = Value
        End Set
    End Property
    Private _MINKC As InfoBase
    Public Property minkc() As InfoBase
        Get
            Return Me._MINKC
        End Get
        Set(ByVal Value As InfoBase)
            Me._MINKC = Value
        End Set
    End Property
    Private _MaxDssl As InfoBase
    Public Property maxdssl() As InfoBase
        Get
            Return Me._MaxDssl
        End Get
        Set(ByVal Value As InfoBase)
            Me._MaxDssl = Value
        End Set
    End Property
    Private _MinDssl As InfoBase
    Public Property mindssl() As InfoBase
        Get
            Return Me._MinDssl
        End Get
        Set(ByVal Value As InfoBase)
            Me._MinDssl = Value
        End Set
    End Property
    Private _MaxKcsl As InfoBase
    Public Property maxkcsl() As InfoBase
        Get
            Return Me._MaxKcsl
        End Get
        Set(ByVal Value As InfoBase)
            Me._MaxKcsl = Value
        End Set
    End Property
    Private _MinKcsl As InfoBase
    Public Property minkcsl() As InfoBase
        Get
            Return Me._MinKcsl
        End Get
        Set(ByVal Value As InfoBase)
            Me._MinKcsl = Value
        End Set
    End Property
    Private _SL As InfoBase
    Public Property sl() As InfoBase
        Get
            Return Me._SL
        End Get
        Set(ByVal Value As InfoBase)
            Me._SL = Value
        End Set
    End Property
    Private _KCSL As InfoBase
    Public Property kcsl() As InfoBase
        Get
            Return Me._KCSL
        End Get
        Set(ByVal Value As InfoBase)
            Me._KCSL = Value
        End Set
    End Property
    Private _DSSL As InfoBase
    Public Property dssl() As InfoBase
        Get
            Return Me._DSSL
        End Get
        Set(ByVal Value As InfoBase)
            Me._DSSL = Value
        End Set
    End Property
    Private _JXSL As InfoBase
    Public Property jxsl() As InfoBase
        Get
            Return Me._JXSL
        End Get
        Set(ByVal Value As InfoBase)
            Me._JXSL = Value
        End Set
    End Property
    Private _KCJX As InfoBase
    Public Property kcjx() As InfoBase
        Get
            Return Me._KCJX
        End Get
        Set(ByVal Value As InfoBase)
            Me._KCJX = Value
        End Set
    End Property
    Private _BF As InfoBase
    Public Property bf() As InfoBase
        Get
            Return Me._BF
        End Get
        Set(ByVal Value As InfoBase)
            Me._BF = Value
        End Set
    End Property
    Private _SL1 As InfoBase
    Public Property sl1() As InfoBase
        Get
            Return Me._SL1
        End Get
        Set(ByVal Value As InfoBase)
            Me._SL1 = Value
        End Set
    End Property
    Private _DJ1 As InfoBase
    Public Property dj1() As InfoBase
        Get
            Return Me._DJ1
        End Get
        Set(ByVal Value As InfoBase)
            Me._DJ1 = Value
        End Set
    End Property
    Private _SL2 As InfoBase
    Public Property sl2() As InfoBase
        Get
            Return Me._SL2
        End Get
        Set(ByVal Value As InfoBase)
            Me._SL2 = Value
        End Set
    End Property
    Private _DJ2 As InfoBase
    Public Property dj2() As InfoBase
        Get
            Return Me._DJ2
        End Get
        Set(ByVal Value As InfoBase)
            Me._DJ2 = Value
        End Set
    End Property
    Private _SL3 As InfoBase
    Public Property sl3() As InfoBase
        Get
            Return Me._SL3
        End Get
        Set(ByVal Value As InfoBase)
            Me._SL3 = Value
        End Set
    End Property
    Private _DJ3 As InfoBase
    Public Property dj3() As InfoBase
        Get
            Return Me._DJ3
        End Get
        Set(ByVal Value As InfoBase)
            Me._DJ3 = Value
        End Set
    End Property
    Private _JXXS As InfoBase
    Public Property jxxs() As InfoBase
        Get
            Return Me._JXXS
        End Get
        Set(ByVal Value As InfoBase)
            Me._JXXS = Value
        End Set
    End Property
    Private _JXTH As InfoBase
    Public Property jxth() As InfoBase
        Get
            Return Me._JXTH
        End Get
        Set(ByVal Value As InfoBase)
            Me._JXTH = Value
        End Set
    End Property
    Private _THZS As InfoBase
    Public Property thzs() As InfoBase
        Get
            Return Me._THZS
        End Get
        Set(ByVal Value As InfoBase)
            Me._THZS = Value
        End Set
    End Property
    Private _Lcid As InfoBase
    Public Property lcid() As InfoBase
        Get
            Return Me._Lcid
        End Get
        Set(ByVal Value As InfoBase)
            Me._Lcid = Value
        End Set
    End Property
    Private _Bmid As InfoBase
    Public Property bmid() As InfoBase
        Get
            Return Me._Bmid
        End Get
        Set(ByVal Value As InfoBase)
            Me._Bmid = Value
        End Set
    End Property
    Private _GZ As InfoBase
    Public Property gz() As InfoBase
        Get
            Return Me._GZ
        End Get
        Set(ByVal Value As InfoBase)
            Me._GZ = Value
        End Set
    End Property
    Private _PJJHJ As InfoBase
    Public Property pjjhj() As InfoBase
        Get
            Return Me._PJJHJ
        End Get
        Set(ByVal Value As InfoBase)
            Me._PJJHJ = Value
        End Set
    End Property
    Private _Tbcb As InfoBase
    Public Property tbcb() As InfoBase
        Get
            Return Me._Tbcb
        End Get
        Set(ByVal Value As InfoBase)
            Me._Tbcb = Value
        End Set
    End Property
    Private _Maxjhj As InfoBase
    Public Property maxjhj() As InfoBase
        Get
            Return Me._Maxjhj
        End Get
        Set(ByVal Value As InfoBase)
            Me._Maxjhj = Value
        End Set
    End Property
    Private _Minjhj As InfoBase
    Public Property minjhj() As InfoBase
        Get
            Return Me._Minjhj
        End Get
        Set(ByVal Value As InfoBase)
            Me._Minjhj = Value
        End Set
    End Property
    Private _MaxLsj As InfoBase
    Public Property maxlsj() As InfoBase
        Get
            Return Me._MaxLsj
        End Get
        Set(ByVal Value As InfoBase)
            Me._MaxLsj = Value
        End Set
    End Property
    Private _MinLsj As InfoBase
    Public Property minlsj() As InfoBase
        Get
            Return Me._MinLsj
        End Get
        Set(ByVal Value As InfoBase)
            Me._MinLsj = Value
        End Set
    End Property
    Private _Maxhyj As InfoBase
    Public Property maxhyj() As InfoBase
        Get
            Return Me._Maxhyj
        End Get
        Set(ByVal Value As InfoBase)
            Me._Maxhyj = Value
        End Set
    End Property
    Private _Minhyj As InfoBase
    Public Property minhyj() As InfoBase
        Get
            Return Me._Minhyj
        End Get
        Set(ByVal Value As InfoBase)
            Me._Minhyj = Value
        End Set
    End Property
    Private _FirstXs As InfoBase
    Public Property firstxs() As InfoBase
        Get
            Return Me._FirstXs
        End Get
        Set(ByVal Value As InfoBase)
            Me._FirstXs = Value
        End Set
    End Property
    Private _PrevXs As InfoBase
    Public Property prevxs() As InfoBase
        Get
            Return Me._PrevXs
        End Get
        Set(ByVal Value As InfoBase)
            Me._PrevXs = Value
        End Set
    End Property
    Private _LastXs As InfoBase
    Public Property lastxs() As InfoBase
        Get
            Return Me._LastXs
        End Get
        Set(ByVal Value As InfoBase)
            Me._LastXs = Value
        End Set
    End Property
    Private _FirstJh As InfoBase
    Public Property firstjh() As InfoBase
        Get
            Return Me._FirstJh
        End Get
        Set(ByVal Value As InfoBase)
            Me._FirstJh = Value
        End Set
    End Property
    Private _PrevJh As InfoBase
    Public Property prevjh() As InfoBase
        Get
            Return Me._PrevJh
        End Get
        Set(ByVal Value As InfoBase)
            Me._PrevJh = Value
        End Set
    End Property
    Private _LastJh As InfoBase
    Public Property lastjh() As InfoBase
        Get
            Return Me._LastJh
        End Get
        Set(ByVal Value As InfoBase)
            Me._LastJh = Value
        End Set
    End Property
    Private _Spzbj As InfoBase
    Public Property spzbj() As InfoBase
        Get
            Return Me._Spzbj
        End Get
        Set(ByVal Value As InfoBase)
            Me._Spzbj = Value
        End Set
    End Property
    Private _Spsx As InfoBase
    Public Property spsx() As InfoBase
        Get
            Return Me._Spsx
        End Get
        Set(ByVal Value As InfoBase)
            Me._Spsx = Value
        End Set
    End Property
    Private _Ifly As InfoBase
    Public Property ifly() As InfoBase
        Get
            Return Me._Ifly
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifly = Value
        End Set
    End Property
    Private _Iftj As InfoBase
    Public Property iftj() As InfoBase
        Get
            Return Me._Iftj
        End Get
        Set(ByVal Value As InfoBase)
            Me._Iftj = Value
        End Set
    End Property
    Private _Ifth As InfoBase
    Public Property ifth() As InfoBase
        Get
            Return Me._Ifth
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifth = Value
        End Set
    End Property
    Private _Ifcx As InfoBase
    Public Property ifcx() As InfoBase
        Get
            Return Me._Ifcx
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifcx = Value
        End Set
    End Property
    Private _Ifhzxs As InfoBase
    Public Property ifhzxs() As InfoBase
        Get
            Return Me._Ifhzxs
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifhzxs = Value
        End Set
    End Property
    Private _Ifkd As InfoBase
    Public Property ifkd() As InfoBase
        Get
            Return Me._Ifkd
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifkd = Value
        End Set
    End Property
    Private _Kdl As InfoBase
    Public Property kdl() As InfoBase
        Get
            Return Me._Kdl
        End Get
        Set(ByVal Value As InfoBase)
            Me._Kdl = Value
        End Set
    End Property
    Private _Ifdcdz As InfoBase
    Public Property ifdcdz() As InfoBase
        Get
            Return Me._Ifdcdz
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifdcdz = Value
        End Set
    End Property
    Private _Ifjczk As InfoBase
    Public Property ifjczk() As InfoBase
        Get
            Return Me._Ifjczk
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifjczk = Value
        End Set
    End Property
    Private _Zkc As InfoBase
    Public Property zkc() As InfoBase
        Get
            Return Me._Zkc
        End Get
        Set(ByVal Value As InfoBase)
            Me._Zkc = Value
        End Set
    End Property
    Private _Ifxs As InfoBase
    Public Property ifxs() As InfoBase
        Get
            Return Me._Ifxs
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifxs = Value
        End Set
    End Property
    Private _Ifzy As InfoBase
    Public Property ifzy() As InfoBase
        Get
            Return Me._Ifzy
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifzy = Value
        End Set
    End Property
    Private _Ifsx As InfoBase
    Public Property ifsx() As InfoBase
        Get
            Return Me._Ifsx
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifsx = Value
        End Set
    End Property
    Private _Ifzz As InfoBase
    Public Property ifzz() As InfoBase
        Get
            Return Me._Ifzz
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifzz = Value
        End Set
    End Property
    Private _Ifyc As InfoBase
    Public Property ifyc() As InfoBase
        Get
            Return Me._Ifyc
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifyc = Value
        End Set
    End Property
    Private _Ifxjkxs As InfoBase
    Public Property ifxjkxs() As InfoBase
        Get
            Return Me._Ifxjkxs
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifxjkxs = Value
        End Set
    End Property
    Private _Ifjf As InfoBase
    Public Property ifjf() As InfoBase
        Get
            Return Me._Ifjf
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifjf = Value
        End Set
    End Property
    Private _Ifcxjf As InfoBase
    Public Property ifcxjf() As InfoBase
        Get
            Return Me._Ifcxjf
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifcxjf = Value
        End Set
    End Property
    Private _Ifdb As InfoBase
    Public Property ifdb() As InfoBase
        Get
            Return Me._Ifdb
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifdb = Value
        End Set
    End Property
    Private _Bz1 As InfoBase
    Public Property bz1() As InfoBase
        Get
            Return Me._Bz1
        End Get
        Set(ByVal Value As InfoBase)
            Me._Bz1 = Value
        End Set
    End Property
    Private _Je1 As InfoBase
    Public Property je1() As InfoBase
        Get
            Return Me._Je1
        End Get
        Set(ByVal Value As InfoBase)
            Me._Je1 = Value
        End Set
    End Property
    Private _Bz2 As InfoBase
    Public Property bz2() As InfoBase
        Get
            Return Me._Bz2
        End Get
        Set(ByVal Value As InfoBase)
            Me._Bz2 = Value
        End Set
    End Property
    Private _Je2 As InfoBase
    Public Property je2() As InfoBase
        Get
            Return Me._Je2
        End Get
        Set(ByVal Value As InfoBase)
            Me._Je2 = Value
        End Set
    End Property
    Private _Ifdbcx As InfoBase
    Public Property ifdbcx() As InfoBase
        Get
            Return Me._Ifdbcx
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifdbcx = Value
        End Set
    End Property
    Private _Ifjjcx As InfoBase
    Public Property ifjjcx() As InfoBase
        Get
            Return Me._Ifjjcx
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifjjcx = Value
        End Set
    End Property
    Private _Bzbz1 As InfoBase
    Public Property bzbz1() As InfoBase
        Get
            Return Me._Bzbz1
        End Get
        Set(ByVal Value As InfoBase)
            Me._Bzbz1 = Value
        End Set
    End Property
    Private _Bzbz2 As InfoBase
    Public Property bzbz2() As InfoBase
        Get
            Return Me._Bzbz2
        End Get
        Set(ByVal Value As InfoBase)
            Me._Bzbz2 = Value
        End Set
    End Property
    Private _Ifdjw As InfoBase
    Public Property ifdjw() As InfoBase
        Get
            Return Me._Ifdjw
        End Get
        Set(ByVal Value As InfoBase)
            Me._Ifdjw = Value
        End Set
    End Property
    ''' <summary>
    ''' Derived field: SetOnlyId overwrites it with the no1 and spno values joined together.
    ''' InsertString and UpdateString call SetOnlyId by default, so a value set here directly is
    ''' lost unless dAutoOnlyid is False.
    ''' </summary>
    Private _OnlyId As InfoBase
    Public Property onlyid() As InfoBase
        Get
            Return Me._OnlyId
        End Get
        Set(ByVal Value As InfoBase)
            Me._OnlyId = Value
        End Set
    End Property
    Private _IFDEL As InfoBase
    Public Property ifdel() As InfoBase
        Get
            Return Me._IFDEL
        End Get
        Set(ByVal Value As InfoBase)
            Me._IFDEL = Value
        End Set
    End Property
    Private _ifdz As InfoBase
    Public Property ifdz() As InfoBase
        Get
            Return Me._ifdz
        End Get
        Set(ByVal Value As InfoBase)
            Me._ifdz = Value
        End Set
    End Property
    Private _zkccb As InfoBase
    Public Property zkccb() As InfoBase
        Get
            Return Me._zkccb
        End Get
        Set(ByVal Value As InfoBase)
            Me._zkccb = Value
        End Set
    End Property
    Private _ifzs As InfoBase
    Public Property ifzs() As InfoBase
        Get
            Return Me._ifzs
        End Get
        Set(ByVal Value As InfoBase)
            Me._ifzs = Value
        End Set
    End Property
    Private _ifglkc As InfoBase
    Public Property ifglkc() As InfoBase
        Get
            Return Me._ifglkc
        End Get
        Set(ByVal Value As InfoBase)
            Me._ifglkc = Value
        End Set
    End Property
    Private _ifdsljj As InfoBase
    Public Property ifdsljj() As InfoBase
        Get
            Return Me._ifdsljj
        End Get
        Set(ByVal Value As InfoBase)
            Me._ifdsljj = Value
        End Set
    End Property
    Private _ifjexs As InfoBase
    Public Property ifjexs() As InfoBase
        Get
            Return Me._ifjexs
        End Get
        Set(ByVal Value As InfoBase)
            Me._ifjexs = Value
        End Set
    End Property
    Private _ifzdje As InfoBase
    Public Property ifzdje() As InfoBase
        Get
            Return Me._ifzdje
        End Get
        Set(ByVal Value As InfoBase)
            Me._ifzdje = Value
        End Set
    End Property
    Private _ifzdjg As InfoBase
    Public Property ifzdjg() As InfoBase
        Get
            Return Me._ifzdjg
        End Get
        Set(ByVal Value As InfoBase)
            Me._ifzdjg = Value
        End Set
    End Property
    Private _cd As InfoBase
    Public Property cd() As InfoBase
        Get
            Return Me._cd
        End Get
        Set(ByVal Value As InfoBase)
            Me._cd = Value
        End Set
    End Property
    Private _pp As InfoBase
    Public Property pp() As InfoBase
        Get
            Return Me._pp
        End Get
        Set(ByVal Value As InfoBase)
            Me._pp = Value
        End Set
    End Property
    Private _fdl As InfoBase
    Public Property fdl() As InfoBase
        Get
            Return Me._fdl
        End Get
        Set(ByVal Value As InfoBase)
            Me._fdl = Value
        End Set
    End Property
    Private _fdje As InfoBase
    Public Property fdje() As InfoBase
        Get
            Return Me._fdje
        End Get
        Set(ByVal Value As InfoBase)
            Me._fdje = Value
        End Set
    End Property
    Private _tcl As InfoBase
    Public Property tcl() As InfoBase
        Get
            Return Me._tcl
        End Get
        Set(ByVal Value As InfoBase)
            Me._tcl = Value
        End Set
    End Property
    Private _ifycl As InfoBase
    Public Property ifycl() As InfoBase
        Get
            Return Me._ifycl
        End Get
        Set(ByVal Value As InfoBase)
            Me._ifycl = Value
        End Set
    End Property
    Private _IfTt As InfoBase
    Public Property iftt() As InfoBase
        Get
            Return Me._IfTt
        End Get
        Set(ByVal Value As InfoBase)
            Me._IfTt = Value
        End Set
    End Property
    Private _ChgMode As InfoBase
    Public Property chgmode() As InfoBase
        Get
            Return Me._ChgMode
        End Get
        Set(ByVal Value As InfoBase)
            Me._ChgMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Written by SetDateTime as HH:mm:ss text. It keeps the constructor's fixed default text until
    ''' that runs, either through New(True) or through the insert and update builders.
    ''' </summary>
    Private _ChgTime As InfoBase
    Public Property chgtime() As InfoBase
        Get
            Return Me._ChgTime
        End Get
        Set(ByVal Value As InfoBase)
            Me._ChgTime = Value
        End Set
    End Property
    ''' <summary>
    ''' Written by SetDateTime as yyyy-MM-dd text, at the same instant as chgtime. Until then it
    ''' holds the constructor's fixed default text.
    ''' </summary>
    Private _ChgDate As InfoBase
    Public Property chgdate() As InfoBase
        Get
            Return Me._ChgDate
        End Get
        Set(ByVal Value As InfoBase)
            Me._ChgDate = Value
        End Set
    End Property
    Public Sub SetDateTime()
        ' Date.Now is read once so the date and the time come from the same instant. Two separate
        ' reads could straddle midnight and pair one day's date with a time from the other side of
        ' it.
        Dim dNow As Date = Date.Now
        _ChgDate.value = Format(dNow, "yyyy-MM-dd")
        ' HH is the 24-hour clock, so 3:07:09 in the afternoon becomes "15:07:09". The date format
        ' gives zero-padded year-month-day text.
        _ChgTime.value = Format(dNow, "HH:mm:ss")
        ' isChanged is forced back to False after both assignments, so the stamp itself never
        ' marks these two fields as edited.
        _ChgDate.isChanged = False
        _ChgTime.isChanged = False
    End Sub
    ''' <summary>
    ''' Rebuilds onlyid by concatenating, with no separator, the current values of the fields
    ''' GetOnlyId names, in that order. With no1 = "A" and spno = "B7" the result is "AB7".
    ''' </summary>
    Public Sub SetOnlyId()
        Dim sOnlyId() As String
        Dim iOnly As String
        ' Split on comma does no trimming, and getValueS compares names only ignoring case. So a
        ' list written as "no1, spno" would look up " spno" and find no property for it.
        sOnlyId = (GetOnlyId().Split(","c))
        ' Cleared first so that each call starts fresh instead of appending to the onlyid of an
        ' earlier call.
        _OnlyId.value = ""
        For Each iOnly In sOnlyId
            _OnlyId.value += getValue(iOnly)
        Next

    End Sub
    ''' <summary>
    ''' Gives every field its InfoBase with a default value, then subscribes to all of them. The
    ''' field list here and in New(Boolean) must stay identical. A field left out of either stays
    ''' Nothing: AddEvent skips it, but AcceptChanges, and any lookup of that name, then fails with
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New()
        ' The lowercase property name is passed twice. Convert relies on this: it finds the
        ' property by LCase of the column name and then reads the row again through the InfoBase's
        ' fieldName.
        _no1 = New InfoBase("no1", "no1", "=", "no1", 0, 0)
        _SPNO = New InfoBase("spno", "spno", "=", "SPNO", 0, 0)
        _DM = New InfoBase("dm", "dm", "=", "DM", 0, 0)
        _FLNO = New InfoBase("flno", "flno", "", "FLNO", 0, 0)
        _FLNO2 = New InfoBase("flno2", "flno2", "", "FLNO2", 0, 0)
        _MC = New InfoBase("mc", "mc", "NO NAME", "MC", 0, 0)
        _LongMc = New InfoBase("longmc", "longmc", "NO NAME", "LongMc", 0, 0)
        _SPGG = New InfoBase("spgg", "spgg", "=", "SPGG", 0, 0)
        _DW = New InfoBase("dw", "dw", "=", "DW", 0, 0)
        ' Numeric-looking fields start from the Integer 0 and the others from a string. The
        ' default passed to InfoBase therefore differs in type from field to field.
        _JHJ = New InfoBase("jhj", "jhj", 0, "JHJ", 0, 0)
        _DXJ = New InfoBase("dxj", "dxj", 0, "DXJ", 0, 0)
        _PFJ = New InfoBase("pfj", "pfj", 0, "PFJ", 0, 0)
        _LSJ = New InfoBase("lsj", "lsj", 0, "LSJ", 0, 0)
        _HYJ = New InfoBase("hyj", "hyj", 0, "HYJ", 0, 0)
        _HCJ = New InfoBase("hcj", "hcj", 0, "HCJ", 0, 0)
        _PSJ = New InfoBase("psj", "psj", 0, "PSJ", 0, 0)
        _JS = New InfoBase("js", "js", 0, "JS", 0, 0)
        _BZDW = New InfoBase("bzdw", "bzdw", "=", "BZDW", 0, 0)
        _BZQ = New InfoBase("bzq", "bzq", 0, "BZQ", 0, 0)
        _Mrcs = New InfoBase("mrcs", "mrcs", "=", "Mrcs", 0, 0)
        _JJLdq = New InfoBase("jjldq", "jjldq", 0, "JJLdq", 0, 0)
        _MLLdq = New InfoBase("mlldq", "mlldq", 0, "MLLdq", 0, 0)
        _JJLpj = New InfoBase("jjlpj", "jjlpj", 0, "JJLpj", 0, 0)
        _MLLpj = New InfoBase("mllpj", "mllpj", 0, "MLLpj", 0, 0)
        _JJLtb = New InfoBase("jjltb", "jjltb", 0, "JJLtb", 0, 0)
        _MLLtb = New InfoBase("mlltb", "mlltb", 0, "MLLtb", 0, 0)
        _BZ = New InfoBase("bz", "bz", "无", "BZ", 0, 0)
        _MAXKC = New InfoBase("maxkc", "maxkc", 0, "MAXKC", 0, 0)
        _MINKC = New InfoBase("minkc", "minkc", 0, "MINKC", 0, 0)
        _MaxDssl = New InfoBase("maxdssl", "maxdssl", 0, "MaxDssl", 0, 0)
        _MinDssl = New InfoBase("mindssl", "mindssl", 0, "MinDssl", 0, 0)
        _MaxKcsl = New InfoBase("maxkcsl", "maxkcsl", 0, "MaxKcsl", 0, 0)
        _MinKcsl = New InfoBase("minkcsl", "minkcsl", 0, "MinKcsl", 0, 0)
        _SL = New InfoBase("sl", "sl", 0, "SL", 0, 0)
        _KCSL = New InfoBase("kcsl", "kcsl", 0, "KCSL", 0, 0)
        _DSSL = New InfoBase("dssl", "dssl", 0, "DSSL", 0, 0)
        _JXSL = New InfoBase("jxsl", "jxsl", 0, "JXSL", 0, 0)
        _KCJX = New InfoBase("kcjx", "kcjx", 0, "KCJX", 0, 0)
        _BF = New InfoBase("bf", "bf", "N", "BF", 0, 0)
        _SL1 = New InfoBase("sl1", "sl1", 0, "SL1", 0, 0)
        _DJ1 = New InfoBase("dj1", "dj1", 0, "DJ1", 0, 0)
        _SL2 = New InfoBase("sl2", "sl2", 0, "SL2", 0, 0)
        _DJ2 = New InfoBase("dj2", "dj2", 0, "DJ2", 0, 0)
        _SL3 = New InfoBase("sl3", "sl3", 0, "SL3", 0, 0)
        _DJ3 = New InfoBase("dj3", "dj3", 0, "DJ3", 0, 0)
        _JXXS = New InfoBase("jxxs", "jxxs", 0, "JXXS", 0, 0)
        _JXTH = New InfoBase("jxth", "jxth", 0, "JXTH", 0, 0)
        _THZS = New InfoBase("thzs", "thzs", 0, "THZS", 0, 0)
        ' These defaults are the text "01" rather than a number, so the leading zero is kept as
        ' written.
        _Lcid = New InfoBase("lcid", "lcid", "01", "Lcid", 0, 0)
        _Bmid = New InfoBase("bmid", "bmid", "01", "Bmid", 0, 0)
        _GZ = New InfoBase("gz", "gz", "", "GZ", 0, 0)
        _PJJHJ = New InfoBase("pjjhj", "pjjhj", 0, "PJJHJ", 0, 0)
        _Tbcb = New InfoBase("tbcb", "tbcb", 0, "Tbcb", 0, 0)
        _Maxjhj = New InfoBase("maxjhj", "maxjhj", 0, "Maxjhj", 0, 0)
        _Minjhj = New InfoBase("minjhj", "minjhj", 0, "Minjhj", 0, 0)
        _MaxLsj = New InfoBase("maxlsj", "maxlsj", 0, "MaxLsj", 0, 0)
        _MinLsj = New InfoBase("minlsj", "minlsj", 0, "MinLsj", 0, 0)
        _Maxhyj = New InfoBase("maxhyj", "maxhyj", 0, "Maxhyj", 0, 0)
        _Minhyj = New InfoBase("minhyj", "minhyj", 0, "Minhyj", 0, 0)
        ' These six fields start as the text "0000-00-00", not as a Date. That text has month 00
        ' and would not parse as a date if converted.
        _FirstXs = New InfoBase("firstxs", "firstxs", "0000-00-00", "FirstXs", 0, 0)
        _PrevXs = New InfoBase("prevxs", "prevxs", "0000-00-00", "PrevXs", 0, 0)
        _LastXs = New InfoBase("lastxs", "lastxs", "0000-00-00", "LastXs", 0, 0)
        _FirstJh = New InfoBase("firstjh", "firstjh", "0000-00-00", "FirstJh", 0, 0)
        _PrevJh = New InfoBase("prevjh", "prevjh", "0000-00-00", "PrevJh", 0, 0)
        _LastJh = New InfoBase("lastjh", "lastjh", "0000-00-00", "LastJh", 0, 0)
        _Spzbj = New InfoBase("spzbj", "spzbj", "01", "Spzbj", 0, 0)
        _Spsx = New InfoBase("spsx", "spsx", "1", "Spsx", 0, 0)
        ' Many of the if-named fields start from the one-letter text "N" or "Y", and others from
        ' empty text. Each default is passed to InfoBase as given.
        _Ifly = New InfoBase("ifly", "ifly", "N", "Ifly", 0, 0)
        _Iftj = New InfoBase("iftj", "iftj", "", "Iftj", 0, 0)
        _Ifth = New InfoBase("ifth", "ifth", "N", "Ifth", 0, 0)
        _Ifcx = New InfoBase("ifcx", "ifcx", "N", "Ifcx", 0, 0)
        _Ifhzxs = New InfoBase("ifhzxs", "ifhzxs", "N", "Ifhzxs", 0, 0)
        _Ifkd = New InfoBase("ifkd", "ifkd", "N", "Ifkd", 0, 0)
        _Kdl = New InfoBase("kdl", "kdl", 0, "Kdl", 0, 0)
        _Ifdcdz = New InfoBase("ifdcdz", "ifdcdz", "N", "Ifdcdz", 0, 0)
        _Ifjczk = New InfoBase("ifjczk", "ifjczk", "Y", "Ifjczk", 0, 0)
        _Zkc = New InfoBase("zkc", "zkc", 0, "Zkc", 0, 0)
        _Ifxs = New InfoBase("ifxs", "ifxs", "Y", "Ifxs", 0, 0)
        _Ifzy = New InfoBase("ifzy", "ifzy", "N", "Ifzy", 0, 0)
        _Ifsx = New InfoBase("ifsx", "ifsx", "", "Ifsx", 0, 0)
        _Ifzz = New InfoBase("ifzz", "ifzz", "N", "Ifzz", 0, 0)
        _Ifyc = New InfoBase("ifyc", "ifyc", "", "Ifyc", 0, 0)
        _Ifxjkxs = New InfoBase("ifxjkxs", "ifxjkxs", "", "Ifxjkxs", 0, 0)
        _Ifjf = New InfoBase("ifjf", "ifjf", "", "Ifjf", 0, 0)
        _Ifcxjf = New InfoBase("ifcxjf", "ifcxjf", "", "Ifcxjf", 0, 0)
        _Ifdb = New InfoBase("ifdb", "ifdb", "", "Ifdb", 0, 0)
        _Bz1 = New InfoBase("bz1", "bz1", 0, "Bz1", 0, 0)
        _Je1 = New InfoBase("je1", "je1", 0, "Je1", 0, 0)
        _Bz2 = New InfoBase("bz2", "bz2", 0, "Bz2", 0, 0)
        _Je2 = New InfoBase("je2", "je2", 0, "Je2", 0, 0)
        _Ifdbcx = New InfoBase("ifdbcx", "ifdbcx", "", "Ifdbcx", 0, 0)
        _Ifjjcx = New InfoBase("ifjjcx", "ifjjcx", "", "Ifjjcx", 0, 0)
        _Bzbz1 = New InfoBase("bzbz1", "bzbz1", "", "Bzbz1", 0, 0)
        _Bzbz2 = New InfoBase("bzbz2", "bzbz2", "", "Bzbz2", 0, 0)
        _Ifdjw = New InfoBase("ifdjw", "ifdjw", "", "Ifdjw", 0, 0)
        _OnlyId = New InfoBase("onlyid", "onlyid", "", "OnlyId", 0, 0)
        _IFDEL = New InfoBase("ifdel", "ifdel", "N", "IFDEL", 0, 0)
        _ifdz = New InfoBase("ifdz", "ifdz", "Y", "ifdz", 0, 0)
        _zkccb = New InfoBase("zkccb", "zkccb", "=", "zkccb", 0, 0)
        _ifzs = New InfoBase("ifzs", "ifzs", "N", "ifzs", 0, 0)
        _ifglkc = New InfoBase("ifglkc", "ifglkc", "Y", "ifglkc", 0, 0)
        _ifdsljj = New InfoBase("ifdsljj", "ifdsljj", "", "ifdsljj", 0, 0)
        _ifjexs = New InfoBase("ifjexs", "ifjexs", "", "ifjexs", 0, 0)
        _ifzdje = New InfoBase("ifzdje", "ifzdje", "", "ifzdje", 0, 0)
        _ifzdjg = New InfoBase("ifzdjg", "ifzdjg", "", "ifzdjg", 0, 0)
        _cd = New InfoBase("cd", "cd", "无", "cd", 0, 0)
        _pp = New InfoBase("pp", "pp", "无", "pp", 0, 0)
        _fdl = New InfoBase("fdl", "fdl", 0, "fdl", 0, 0)
        _fdje = New InfoBase("fdje", "fdje", 0, "fdje", 0, 0)
        _tcl = New InfoBase("tcl", "tcl", 0, "tcl", 0, 0)
        _ifycl = New InfoBase("ifycl", "ifycl", "N", "ifycl", 0, 0)
        ' For the last four fields the fourth argument is non-ASCII text rather than a copy of the
        ' name. It is passed through to InfoBase like the others.
        _IfTt = New InfoBase("iftt", "iftt", "N", "是否淘汰", 0, 0)
        _ChgMode = New InfoBase("chgmode", "chgmode", "N", "更新模式", 0, 0)
        _ChgTime = New InfoBase("chgtime", "chgtime", "00:00:00", "更新时间", 0, 0)
        _ChgDate = New InfoBase("chgdate", "chgdate", "2000-01-01", "更新日期", 0, 0)
        ' Called last, once every field exists, because AddEvent subscribes only to fields that
        ' are already set at the moment it runs.
        AddEvent()
    End Sub
    ''' <summary>
    ''' Same defaults as New(). Passing True also stamps chgdate and chgtime with the current
    ''' moment.
    ''' </summary>
    Public Sub New(ByVal dDate As Boolean)
        _no1 = New InfoBase("no1", "no1", "=", "no1", 0, 0)
        _SPNO = New InfoBase("spno", "spno", "=", "SPNO", 0, 0)
        _DM = New InfoBase("dm", "dm", "=", "DM", 0, 0)
        _FLNO = New InfoBase("flno", "flno", "", "FLNO", 0, 0)
        _FLNO2 = New InfoBase("flno2", "flno2", "", "FLNO2", 0, 0)
        _MC = New InfoBase("mc", "mc", "NO NAME", "MC", 0, 0)
        _LongMc = New InfoBase("longmc", "longmc", "NO NAME", "LongMc", 0, 0)
        _SPGG = New InfoBase("spgg", "spgg", "=", "SPGG", 0, 0)
        _DW = New InfoBase("dw", "dw", "=", "DW", 0, 0)
        _JHJ = New InfoBase("jhj", "jhj", 0, "JHJ", 0, 0)
        _DXJ = New InfoBase("dxj", "dxj", 0, "DXJ", 0, 0)
        _PFJ = New InfoBase("pfj", "pfj", 0, "PFJ", 0, 0)
        _LSJ = New InfoBase("lsj", "lsj", 0, "LSJ", 0, 0)
        _HYJ = New InfoBase("hyj", "hyj", 0, "HYJ", 0, 0)
        _HCJ = New InfoBase("hcj", "hcj", 0, "HCJ", 0, 0)
        _PSJ = New InfoBase("psj", "psj", 0, "PSJ", 0, 0)
        _JS = New InfoBase("js", "js", 0, "JS", 0, 0)
        _BZDW = New InfoBase("bzdw", "bzdw", "=", "BZDW", 0, 0)
        _BZQ = New InfoBase("bzq", "bzq", 0, "BZQ", 0, 0)
        _Mrcs = New InfoBase("mrcs", "mrcs", "=", "Mrcs", 0, 0)
        _JJLdq = New InfoBase("jjldq", "jjldq", 0, "JJLdq", 0, 0)
        _MLLdq = New InfoBase("mlldq", "mlldq", 0, "MLLdq", 0, 0)
        _JJLpj = New InfoBase("jjlpj", "jjlpj", 0, "JJLpj", 0, 0)
        _MLLpj = New InfoBase("mllpj", "mllpj", 0, "MLLpj", 0, 0)
        _JJLtb = New InfoBase("jjltb", "jjltb", 0, "JJLtb", 0, 0)
        _MLLtb = New InfoBase("mlltb", "mlltb", 0, "MLLtb", 0, 0)
        _BZ = New InfoBase("bz", "bz", "无", "BZ", 0, 0)
        _MAXKC = New InfoBase("maxkc", "maxkc", 0, "MAXKC", 0, 0)
        _MINKC = New InfoBase("minkc", "minkc", 0, "MINKC", 0, 0)
        _MaxDssl = New InfoBase("maxdssl", "maxdssl", 0, "MaxDssl", 0, 0)
        _MinDssl = New InfoBase("mindssl", "mindssl", 0, "MinDssl", 0, 0)
        _MaxKcsl = New InfoBase("maxkcsl", "maxkcsl", 0, "MaxKcsl", 0, 0)
        _MinKcsl = New InfoBase("minkcsl", "minkcsl", 0, "MinKcsl", 0, 0)
        _SL = New InfoBase("sl", "sl", 0, "SL", 0, 0)
        _KCSL = New InfoBase("kcsl", "kcsl", 0, "KCSL", 0, 0)
        _DSSL = New InfoBase("dssl", "dssl", 0, "DSSL", 0, 0)
        _JXSL = New InfoBase("jxsl", "jxsl", 0, "JXSL", 0, 0)
        _KCJX = New InfoBase("kcjx", "kcjx", 0, "KCJX", 0, 0)
        _BF = New InfoBase("bf", "bf", "N", "BF", 0, 0)
        _SL1 = New InfoBase("sl1", "sl1", 0, "SL1", 0, 0)
        _DJ1 = New InfoBase("dj1", "dj1", 0, "DJ1", 0, 0)
        _SL2 = New InfoBase("sl2", "sl2", 0, "SL2", 0, 0)
        _DJ2 = New InfoBase("dj2", "dj2", 0, "DJ2", 0, 0)
        _SL3 = New InfoBase("sl3", "sl3", 0, "SL3", 0, 0)
        _DJ3 = New InfoBase("dj3", "dj3", 0, "DJ3", 0, 0)
        _JXXS = New InfoBase("jxxs", "jxxs", 0, "JXXS", 0, 0)
        _JXTH = New InfoBase("jxth", "jxth", 0, "JXTH", 0, 0)
        _THZS = New InfoBase("thzs", "thzs", 0, "THZS", 0, 0)
        _Lcid = New InfoBase("lcid", "lcid", "01", "Lcid", 0, 0)
        _Bmid = New InfoBase("bmid", "bmid", "01", "Bmid", 0, 0)
        _GZ = New InfoBase("gz", "gz", "", "GZ", 0, 0)
        _PJJHJ = New InfoBase("pjjhj", "pjjhj", 0, "PJJHJ", 0, 0)
        _Tbcb = New InfoBase("tbcb", "tbcb", 0, "Tbcb", 0, 0)
        _Maxjhj = New InfoBase("maxjhj", "maxjhj", 0, "Maxjhj", 0, 0)
        _Minjhj = New InfoBase("minjhj", "minjhj", 0, "Minjhj", 0, 0)
        _MaxLsj = New InfoBase("maxlsj", "maxlsj", 0, "MaxLsj", 0, 0)
        _MinLsj = New InfoBase("minlsj", "minlsj", 0, "MinLsj", 0, 0)
        _Maxhyj = New InfoBase("maxhyj", "maxhyj", 0, "Maxhyj", 0, 0)
        _Minhyj = New InfoBase("minhyj", "minhyj", 0, "Minhyj", 0, 0)
        _FirstXs = New InfoBase("firstxs", "firstxs", "0000-00-00", "FirstXs", 0, 0)
        _PrevXs = New InfoBase("prevxs", "prevxs", "0000-00-00", "PrevXs", 0, 0)
        _LastXs = New InfoBase("lastxs", "lastxs", "0000-00-00", "LastXs", 0, 0)
        _FirstJh = New InfoBase("firstjh", "firstjh", "0000-00-00", "FirstJh", 0, 0)
        _PrevJh = New InfoBase("prevjh", "prevjh", "0000-00-00", "PrevJh", 0, 0)
        _LastJh = New InfoBase("lastjh", "lastjh", "0000-00-00", "LastJh", 0, 0)
        _Spzbj = New InfoBase("spzbj", "spzbj", "01", "Spzbj", 0, 0)
        _Spsx = New InfoBase("spsx", "spsx", "1", "Spsx", 0, 0)
        _Ifly = New InfoBase("ifly", "ifly", "N", "Ifly", 0, 0)
        _Iftj = New InfoBase("iftj", "iftj", "", "Iftj", 0, 0)
        _Ifth = New InfoBase("ifth", "ifth", "N", "Ifth", 0, 0)
        _Ifcx = New InfoBase("ifcx", "ifcx", "N", "Ifcx", 0, 0)
        _Ifhzxs = New InfoBase("ifhzxs", "ifhzxs", "N", "Ifhzxs", 0, 0)
        _Ifkd = New InfoBase("ifkd", "ifkd", "N", "Ifkd", 0, 0)
        _Kdl = New InfoBase("kdl", "kdl", 0, "Kdl", 0, 0)
        _Ifdcdz = New InfoBase("ifdcdz", "ifdcdz", "N", "Ifdcdz", 0, 0)
        _Ifjczk = New InfoBase("ifjczk", "ifjczk", "Y", "Ifjczk", 0, 0)
        _Zkc = New InfoBase("zkc", "zkc", 0, "Zkc", 0, 0)
        _Ifxs = New InfoBase("ifxs", "ifxs", "Y", "Ifxs", 0, 0)
        _Ifzy = New InfoBase("ifzy", "ifzy", "N", "Ifzy", 0, 0)
        _Ifsx = New InfoBase("ifsx", "ifsx", "", "Ifsx", 0, 0)
        _Ifzz = New InfoBase("ifzz", "ifzz", "N", "Ifzz", 0, 0)
        _Ifyc = New InfoBase("ifyc", "ifyc", "", "Ifyc", 0, 0)
        _Ifxjkxs = New InfoBase("ifxjkxs", "ifxjkxs", "", "Ifxjkxs", 0, 0)
        _Ifjf = New InfoBase("ifjf", "ifjf", "", "Ifjf", 0, 0)
        _Ifcxjf = New InfoBase("ifcxjf", "ifcxjf", "", "Ifcxjf", 0, 0)
        _Ifdb = New InfoBase("ifdb", "ifdb", "", "Ifdb", 0, 0)
        _Bz1 = New InfoBase("bz1", "bz1", 0, "Bz1", 0, 0)
        _Je1 = New InfoBase("je1", "je1", 0, "Je1", 0, 0)
        _Bz2 = New InfoBase("bz2", "bz2", 0, "Bz2", 0, 0)
        _Je2 = New InfoBase("je2", "je2", 0, "Je2", 0, 0)
        _Ifdbcx = New InfoBase("ifdbcx", "ifdbcx", "", "Ifdbcx", 0, 0)
        _Ifjjcx = New InfoBase("ifjjcx", "ifjjcx", "", "Ifjjcx", 0, 0)
        _Bzbz1 = New InfoBase("bzbz1", "bzbz1", "", "Bzbz1", 0, 0)
        _Bzbz2 = New InfoBase("bzbz2", "bzbz2", "", "Bzbz2", 0, 0)
        _Ifdjw = New InfoBase("ifdjw", "ifdjw", "", "Ifdjw", 0, 0)
        _OnlyId = New InfoBase("onlyid", "onlyid", "", "OnlyId", 0, 0)
        _IFDEL = New InfoBase("ifdel", "ifdel", "N", "IFDEL", 0, 0)
        _ifdz = New InfoBase("ifdz", "ifdz", "Y", "ifdz", 0, 0)
        _zkccb = New InfoBase("zkccb", "zkccb", "=", "zkccb", 0, 0)
        _ifzs = New InfoBase("ifzs", "ifzs", "N", "ifzs", 0, 0)
        _ifglkc = New InfoBase("ifglkc", "ifglkc", "Y", "ifglkc", 0, 0)
        _ifdsljj = New InfoBase("ifdsljj", "ifdsljj", "", "ifdsljj", 0, 0)
        _ifjexs = New InfoBase("ifjexs", "ifjexs", "", "ifjexs", 0, 0)
        _ifzdje = New InfoBase("ifzdje", "ifzdje", "", "ifzdje", 0, 0)
        _ifzdjg = New InfoBase("ifzdjg", "ifzdjg", "", "ifzdjg", 0, 0)
        _cd = New InfoBase("cd", "cd", "无", "cd", 0, 0)
        _pp = New InfoBase("pp", "pp", "无", "pp", 0, 0)
        _fdl = New InfoBase("fdl", "fdl", 0, "fdl", 0, 0)
        _fdje = New InfoBase("fdje", "fdje", 0, "fdje", 0, 0)
        _tcl = New InfoBase("tcl", "tcl", 0, "tcl", 0, 0)
        _ifycl = New InfoBase("ifycl", "ifycl", "N", "ifycl", 0, 0)
        _IfTt = New InfoBase("iftt", "iftt", "N", "是否淘汰", 0, 0)
        _ChgMode = New InfoBase("chgmode", "chgmode", "N", "更新模式", 0, 0)
        _ChgTime = New InfoBase("chgtime", "chgtime", "00:00:00", "更新时间", 0, 0)
        _ChgDate = New InfoBase("chgdate", "chgdate", "2000-01-01", "更新日期", 0, 0)
        ' The stamp happens before AddEvent, so any events the two fields raise while being set
        ' reach no handler on this object.
        If dDate Then
            SetDateTime()
        End If
        ' Wiring comes after all fields and the optional stamp, for the same reason as in New().
        AddEvent()
    End Sub
    ''' <summary>
    ''' Padded with spaces on both sides so it can be dropped between other SQL words. The query
    ''' builders below write Sc0 inline and do not call it.
    ''' </summary>
    Public Function TableName() As String
        TableName = " Sc0 "
    End Function
    ''' <summary>
    ''' Makes a deep copy by serializing this object into a MemoryStream and reading it back. The
    ''' copy owns separate InfoBase objects, so edits to one never reach the other. Deserialization
    ''' does not run New, and the two events are NonSerialized, so the copy's ValueChanging and
    ''' ValueChanged start with no subscribers.
    ''' </summary>
    Public Function clone() As Sc0Info
        Dim ms As New System.IO.MemoryStream()
        ' The Clone streaming context tells any serialization callbacks in the graph that the
        ' stream stays in this process and is being used for copying.
        Dim context As System.Runtime.Serialization.StreamingContext = New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Clone)
        ' Nothing as the surrogate selector means no surrogates, so each object is written by its
        ' own serialization rules.
        Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, context)
        bf.Serialize(ms, Me)

        ' The stream must be rewound after writing. Otherwise Deserialize would start reading at
        ' the end and fail.
        ms.Seek(0, System.IO.SeekOrigin.Begin)

        ' Deserialize returns Object. The cast cannot fail here, because the stream was just
        ' written from an Sc0Info.
        clone = CType(bf.Deserialize(ms), Sc0Info)
        ms.Close()
    End Function
    ''' <summary>
    ''' Each getValue-style wrapper fixes one ValueOne selector for getValueS. An unknown name
    ''' returns Nothing rather than throwing.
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
    ''' Selects which InfoBase member getValueS returns, one entry per member it can read.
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
    ''' Scans all public properties for one whose name equals sName ignoring case, so "SPNO", "Spno"
    ''' and "spno" all reach spno, then returns the selected member of its InfoBase. The scan
    ''' repeats on every call, so its cost grows with the number of properties. A name with no
    ''' property, or a selector outside 0 to 6, drops through the loop to Return Nothing.
    ''' </summary>
    Public Function getValueS(ByVal sName As String, ByVal GetValueOne As ValueOne) As Object
        Dim p As Reflection.PropertyInfo
        Dim Obase As InfoBase
        For Each p In Me.GetType().GetProperties()
            If UCase(p.Name) = UCase(sName) Then
                ' CType is used, not TryCast, so a matched field that is Nothing throws
                ' NullReferenceException at the member access below.
                Obase = CType(p.GetValue(Me, Nothing), InfoBase)
                Select Case GetValueOne

                    Case ValueOne.Value
                        Return Obase.value
                    Case ValueOne.OldValue
                        Return Obase.oldvalue
                    Case ValueOne.ValueType
                        Return Obase.valueType
                    Case ValueOne.Descriptor
                        Return Obase.Descriptor
                    Case ValueOne.FieldName
                        Return Obase.fieldName
                    Case ValueOne.Visible
                        Return Obase.visible
                    Case ValueOne.IsChanged
                        Return Obase.isChanged
                End Select
            End If
        Next p
        Return Nothing
    End Function
    ''' <summary>
    ''' Order matters. The date and time are stamped first, then onlyid is rebuilt from no1 and
    ''' spno, and only then is the object handed to SharedTools.MakeDbInsert, so the generated text
    ''' carries the fresh values. Passing False for a flag keeps what that field already holds. This
    ''' overload passes Nothing as sOnlyId.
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
    ''' Same steps and order as the other overload, but sOnlyId is passed through to MakeDbInsert,
    ''' which decides how it and the two list arguments are used.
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
    ''' Stamps the date and time and rebuilds onlyid in the same order as InsertString, then runs
    ''' MakeDbUpdate. With the default flags, every update therefore writes new chgdate and chgtime
    ''' values and an onlyid that follows any change to no1 or spno.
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
    ''' Shorter form that passes Nothing for both sUpdateString and sWhere, leaving MakeDbUpdate to
    ''' work from sWhereFieldList and sNoUpDate alone.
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
    ''' sWhere is declared without a type, so it is an Object and the string calls on it are
    ''' late-bound.
    ''' </summary>
    Public Function DeleteString(ByVal sWhere) As String
        Dim sFilter As String
        ' The test looks for the word WHERE at the start of the text, ignoring case and leading
        ' spaces. So a condition that merely contains it, for example "spno in (select spno from
        ' t where x=1)", still gets Where put in front. An empty sWhere gives "Delete from Sc0 " with
        ' no filter, which applies to every row of the table.
        If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
            ' The leading space in " Where " keeps the keyword apart from the table name. Text
            ' that already starts with WHERE is used as given, so "where spno='A'" yields "Delete
            ' from Sc0 where spno='A'".
            sFilter = " Where " + sWhere
        Else
            sFilter = sWhere
        End If
        ' The table name is written inline here rather than taken from TableName.
        DeleteString = "Delete from Sc0 " + sFilter
    End Function
    ''' <summary>
    ''' Builds a one-row query from ready filter text; GetOne decides whether Where is put in front.
    ''' </summary>
    Public Function GetOneString(ByVal sSelect As String, ByVal sWhere As String) As String
        Return GetOne(sSelect, sWhere, Nothing, Nothing)
    End Function
    ''' <summary>
    ''' Passing sWhere as Nothing makes GetOne build the filter from the paired field and value
    ''' lists through SharedTools.GetSelectWhere.
    ''' </summary>
    Public Function GetOneString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Return GetOne(sSelect, Nothing, sFieldList, sValueList)
    End Function
    ''' <summary>
    ''' Multi-row counterpart of GetOneString, taking a ready filter text.
    ''' </summary>
    Public Function GetMoreString(ByVal sSelect As String, ByVal sWhere As String) As String
        Return GetMore(sSelect, sWhere, Nothing, Nothing)
    End Function
    ''' <summary>
    ''' Multi-row counterpart that builds the filter from the paired field and value lists through
    ''' GetSelectWhere.
    ''' </summary>
    Public Function GetMoreString(ByVal sSelect As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Return GetMore(sSelect, Nothing, sFieldList, sValueList)
    End Function
    ''' <summary>
    ''' sWhere Nothing and sWhere "" behave differently. Nothing builds the filter from sFieldList
    ''' and sValueList through SharedTools.GetSelectWhere, while "" adds no filter at all. So
    ''' GetOneString(sSelect, Nothing) reaches GetSelectWhere with two Nothing lists. Non-empty text
    ''' goes through a WHERE substring test.
    ''' </summary>
    Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sFilter As String = ""
        Try
            If sWhere Is Nothing Then
                sFilter = SharedTools.GetSelectWhere(sFieldList, sValueList)
            ElseIf UCase(sWhere).Contains("WHERE") = False And sWhere <> "" Then
                sFilter = " Where " + sWhere
            Else
                sFilter = sWhere
            End If
            ' With sSelect "*" and sWhere "spno='A'" this returns "Select Top 1 * from Sc0  Where
            ' spno='A'", where the doubled space is harmless. Top 1 limits the result to one row
            ' in SQL dialects that support TOP.
            Return "Select Top 1 " + sSelect + " from Sc0 " + sFilter
        Catch ex As Exception
            ' Any failure, including one inside GetSelectWhere, is rethrown as
            ' ApplicationException with the same message and the original as InnerException, so
            ' callers only need to catch one type.
            Throw New ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Uses the same filter rules as GetOne but without Top, so every matching row comes back. An
    ''' sWhere of "" selects the whole table.
    ''' </summary>
    Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String, ByVal sFieldList As String, ByVal sValueList As String) As String
        Dim sFilter As String = ""
        Try
            If sWhere Is Nothing Then
                sFilter = SharedTools.GetSelectWhere(sFieldList, sValueList)
            ElseIf UCase(sWhere).Contains("WHERE") = False And sWhere <> "" Then
                sFilter = " Where " + sWhere
            Else
                sFilter = sWhere
            End If
            ' With sSelect "spno,mc" and sWhere "" this returns "Select  spno,mc from Sc0 ", with
            ' no filter at all.
            Return "Select  " + sSelect + " from Sc0 " + sFilter
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Loads this instance in place from a row and returns Me, not a new object, so two calls on
    ''' the same instance overwrite each other. Columns match properties by lowercased name, because
    ''' GetProperty is case-sensitive and all properties are lowercase; a column "SPNO" fills spno.
    ''' Columns without a property are ignored. The result is Nothing for a null row or when no
    ''' column matched.
    ''' </summary>
    Public Function Convert(ByVal dRow As DataRow) As Sc0Info
        Dim oColumn As DataColumn
        Dim dConvert As Boolean
        Dim oBase As InfoBase
        Dim prop As System.Reflection.PropertyInfo
        If dRow Is Nothing Then
            Return Nothing
        Else
            dConvert = False
            For Each oColumn In dRow.Table.Columns
                prop = Me.GetType.GetProperty(LCase(oColumn.ColumnName))
                If Not prop Is Nothing Then
                    oBase = CType(prop.GetValue(Me, Nothing), InfoBase)
                    ' The cell is read by the InfoBase's fieldName, not by the column name that
                    ' matched, so the row must also have a column of that name or Item throws
                    ' ArgumentException. A DBNull cell is stored as DBNull.Value.
                    oBase.value = dRow.Item(oBase.fieldName)
                    ' value and oldvalue are set equal and isChanged is cleared, so freshly loaded
                    ' data counts as unedited. visible is switched on for each field that was
                    ' loaded.
                    oBase.oldvalue = dRow.Item(oBase.fieldName)
                    oBase.isChanged = False
                    oBase.visible = True
                    dConvert = True

                End If
            Next oColumn
            ' dConvert is set only inside the match branch, so a row whose columns all lack
            ' properties gives Nothing even though the row itself exists.
            If dConvert Then
                Return Me
            Else
                Return Nothing
            End If
        End If
    End Function
    ''' <summary>
    ''' Elements are read late-bound through name() and value, so any class with those members works
    ''' and anything else throws at run time. Unlike the DataRow form, dConvert becomes True for
    ''' every element before the property check. Any non-empty list returns Me even if no name
    ''' matched, and only an empty list gives Nothing. A list holding one item named "xyz" returns
    ''' Me with no field changed.
    ''' </summary>
    Public Function Convert(ByVal Reader As ArrayList) As Sc0Info
        Dim iField As Integer
        Dim oBase As InfoBase
        Dim dConvert As Boolean
        Dim prop As System.Reflection.PropertyInfo
        If Reader Is Nothing Then
            Return Nothing
        Else
            dConvert = False
            For iField = 0 To Reader.Count - 1
                dConvert = True
                Dim Typ As Type = Me.GetType()
                ' LCase of the element name finds the lowercase property. The value comes from the
                ' element itself, so this form needs no fieldName lookup.
                prop = Typ.GetProperty(LCase(Reader(iField).name()))
                If Not prop Is Nothing Then
                    oBase = CType(prop.GetValue(Me, Nothing), InfoBase)
                    oBase.value = Reader(iField).value
                    oBase.oldvalue = Reader(iField).value
                    oBase.isChanged = False
                    oBase.visible = True
                End If
            Next iField
            If dConvert Then
                Return Me
            Else
                Return Nothing
            End If
        End If
    End Function
    ''' <summary>
    ''' Writes in the other direction: for each column of dRow that matches a property of _Sc0Info,
    ''' the InfoBase value goes through SharedTools.ReturnValue into the cell named by fieldName. It
    ''' reads _Sc0Info, not Me. A null row returns without doing anything.
    ''' </summary>
    Public Sub Convert(ByVal _Sc0Info As Sc0Info, ByRef dRow As DataRow)
        Dim oColumn As DataColumn
        Dim dConvert As Boolean
        Dim oBase As InfoBase
        Dim prop As System.Reflection.PropertyInfo
        If dRow Is Nothing Then
            Return
        Else
            dConvert = False
            For Each oColumn In dRow.Table.Columns
                prop = _Sc0Info.GetType.GetProperty(LCase(oColumn.ColumnName))
                If Not prop Is Nothing Then
                    oBase = CType(prop.GetValue(_Sc0Info, Nothing), InfoBase)
                    ' A fieldName with no matching column in the row throws ArgumentException.
                    ' Columns without a matching property keep their contents.
                    dRow.Item(oBase.fieldName) = SharedTools.ReturnValue(oBase.value)
                End If
            Next oColumn
        End If
    End Sub
    ''' <summary>
    ''' Sets only the value of the first property whose name matches sName ignoring case. oldvalue
    ''' is left alone, so the earlier value stays readable through getOldValue. A name with no
    ''' property is ignored without any error.
    ''' </summary>
    Public Sub SetValue(ByVal sName As String, ByVal value As Object)
        Dim p As System.Reflection.PropertyInfo
        Dim Obase As InfoBase
        For Each p In Me.GetType().GetProperties()
            If UCase(p.Name) = UCase(sName) Then
                Obase = CType(p.GetValue(Me, Nothing), InfoBase)
                Obase.value = value
                Return
            End If
        Next p
    End Sub
    ''' <summary>
    ''' Makes the current values the new baseline by copying value into oldvalue for every public
    ''' property. It uses CType, so every public property must hold a non-null InfoBase; a property
    ''' of another type would throw InvalidCastException. isChanged is not touched here.
    ''' </summary>
    Public Sub AcceptChanges()
        Dim Obase As InfoBase
        For Each p As System.Reflection.PropertyInfo In Me.GetType().GetProperties()
            Obase = CType(p.GetValue(Me, Nothing), InfoBase)
            Obase.oldvalue = Obase.value
        Next p
    End Sub
    ''' <summary>
    ''' Passes this object and the key list from GetOnlyId to SharedTools.MakeOnlyidString, which
    ''' builds the returned text from them.
    ''' </summary>
    Public Function GetOnlyidAnd() As String
        GetOnlyidAnd = SharedTools.MakeOnlyidString(Me, GetOnlyId())
    End Function
    ''' <summary>
    ''' Copies field values from any object with InfoBase properties, matching them by InfoBase.name
    ''' through SetValue, so another Sc0Info can serve as the source. TryCast skips properties that
    ''' are not InfoBase or are Nothing, and SetValue ignores names this class lacks. Only value
    ''' moves; oldvalue and isChanged here are not set by this copy.
    ''' </summary>
    Public Sub CopyValuesToMe(ByVal oInfo As Object)
        Dim Obase As InfoBase
        If oInfo Is Nothing Then
            Return
        Else
            For Each p As System.Reflection.PropertyInfo In oInfo.GetType().GetProperties()
                Obase = TryCast(p.GetValue(oInfo, Nothing), InfoBase)
                If Not (Obase Is Nothing) Then
                    SetValue(Obase.name, Obase.value)
                End If
            Next p
        End If
    End Sub

    ''' <summary>
    ''' Comma-separated key property names with no spaces, read by SetOnlyId and GetOnlyidAnd. Their
    ''' order sets the order of concatenation in onlyid, and each name must match a property
    ''' ignoring case.
    ''' </summary>
    Public Function GetOnlyId() As String
        Return "no1,spno"
    End Function

End Class
