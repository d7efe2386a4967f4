' Holds one row of the Xs table as a set of InfoBase items, one per column, each exposed through a
' lowercase property so that reflection can find it by column name. Both constructors create every
' item with its default value, then hook each item's ValueChanging and ValueChanged events so that
' this record raises them again under its own events. Values come in through Convert from a
' DataRow or a name/value list, through SetValue or through CopyValuesToMe. They go out through
' the getValue lookups, through the reverse Convert, or as SQL text built by the Insert, Update,
' Delete, GetOne, GetMore and Check methods. Insert and Update first stamp chgdate/chgtime and
' call SetOnlyId unless told not to, then pass the record to SharedTools to build the statement.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Runtime.Serialization
<Serializable()> _
Public Class XsInfo
''' <summary>
''' Every column follows the same pattern: a private InfoBase backing field and a lowercase property
''' that returns the item object itself. Code that holds the returned item and changes it therefore
''' changes this record. Convert looks properties up by the lowercased column name with a
''' case-sensitive GetProperty, so a renamed property stops being filled from rows.
''' </summary>
Dim _Sc As InfoBase
Public Property sc() As InfoBase
    Get
        Return _Sc
    End Get
    Set(ByVal Value As InfoBase)
        _Sc = Value
    End Set
End Property
Dim _Yy As InfoBase
Public Property yy() As InfoBase
    Get
        Return _Yy
    End Get
    Set(ByVal Value As InfoBase)
        _Yy = Value
    End Set
End Property
Dim _Ym As InfoBase
Public Property ym() As InfoBase
    Get
        Return _Ym
    End Get
    Set(ByVal Value As InfoBase)
        _Ym = Value
    End Set
End Property
Dim _Ny As InfoBase
Public Property ny() As InfoBase
    Get
        Return _Ny
    End Get
    Set(ByVal Value As InfoBase)
        _Ny = Value
    End Set
End Property
Dim _Bz As InfoBase
Public Property bz() As InfoBase
    Get
        Return _Bz
    End Get
    Set(ByVal Value As InfoBase)
        _Bz = Value
    End Set
End Property
Dim _Jqh As InfoBase
Public Property jqh() As InfoBase
    Get
        Return _Jqh
    End Get
    Set(ByVal Value As InfoBase)
        _Jqh = Value
    End Set
End Property
Dim _Sky As InfoBase
Public Property sky() As InfoBase
    Get
        Return _Sky
    End Get
    Set(ByVal Value As InfoBase)
        _Sky = Value
    End Set
End Property
Dim _Lsh As InfoBase
Public Property lsh() As InfoBase
    Get
        Return _Lsh
    End Get
    Set(ByVal Value As InfoBase)
        _Lsh = Value
    End Set
End Property
Dim _Ctime As InfoBase
Public Property ctime() As InfoBase
    Get
        Return _Ctime
    End Get
    Set(ByVal Value As InfoBase)
        _Ctime = Value
    End Set
End Property
Dim _Xh As InfoBase
Public Property xh() As InfoBase
    Get
        Return _Xh
    End Get
    Set(ByVal Value As InfoBase)
        _Xh = Value
    End Set
End Property
Dim _Yyy As InfoBase
Public Property yyy() As InfoBase
    Get
        Return _Yyy
    End Get
    Set(ByVal Value As InfoBase)
        _Yyy = Value
    End Set
End Property
Dim _Wl As InfoBase
Public Property wl() As InfoBase
    Get
        Return _Wl
    End Get
    Set(ByVal Value As InfoBase)
        _Wl = Value
    End Set
End Property
Dim _Ifcs As InfoBase
Public Property ifcs() As InfoBase
    Get
        Return _Ifcs
    End Get
    Set(ByVal Value As InfoBase)
        _Ifcs = Value
    End Set
End Property
Dim _Vip As InfoBase
Public Property vip() As InfoBase
    Get
        Return _Vip
    End Get
    Set(ByVal Value As InfoBase)
        _Vip = Value
    End Set
End Property
Dim _Vipsx As InfoBase
Public Property vipsx() As InfoBase
    Get
        Return _Vipsx
    End Get
    Set(ByVal Value As InfoBase)
        _Vipsx = Value
    End Set
End Property
Dim _Fph As InfoBase
Public Property fph() As InfoBase
    Get
        Return _Fph
    End Get
    Set(ByVal Value As InfoBase)
        _Fph = Value
    End Set
End Property
Dim _Zksm As InfoBase
Public Property zksm() As InfoBase
    Get
        Return _Zksm
    End Get
    Set(ByVal Value As InfoBase)
        _Zksm = Value
    End Set
End Property
Dim _Zkje As InfoBase
Public Property zkje() As InfoBase
    Get
        Return _Zkje
    End Get
    Set(ByVal Value As InfoBase)
        _Zkje = Value
    End Set
End Property
Dim _Dcsm1 As InfoBase
Public Property dcsm1() As InfoBase
    Get
        Return _Dcsm1
    End Get
    Set(ByVal Value As InfoBase)
        _Dcsm1 = Value
    End Set
End Property
Dim _Dcje1 As InfoBase
Public Property dcje1() As InfoBase
    Get
        Return _Dcje1
    End Get
    Set(ByVal Value As InfoBase)
        _Dcje1 = Value
    End Set
End Property
Dim _Dcsm2 As InfoBase
Public Property dcsm2() As InfoBase
    Get
        Return _Dcsm2
    End Get
    Set(ByVal Value As InfoBase)
        _Dcsm2 = Value
    End Set
End Property
Dim _Dcje2 As InfoBase
Public Property dcje2() As InfoBase
    Get
        Return _Dcje2
    End Get
    Set(ByVal Value As InfoBase)
        _Dcje2 = Value
    End Set
End Property
Dim _Qle As InfoBase
Public Property qle() As InfoBase
    Get
        Return _Qle
    End Get
    Set(ByVal Value As InfoBase)
        _Qle = Value
    End Set
End Property
Dim _FLNO As InfoBase
Public Property flno() As InfoBase
    Get
        Return _FLNO
    End Get
    Set(ByVal Value As InfoBase)
        _FLNO = Value
    End Set
End Property
Dim _SPNO As InfoBase
Public Property spno() As InfoBase
    Get
        Return _SPNO
    End Get
    Set(ByVal Value As InfoBase)
        _SPNO = Value
    End Set
End Property
Dim _MC As InfoBase
Public Property mc() As InfoBase
    Get
        Return _MC
    End Get
    Set(ByVal Value As InfoBase)
        _MC = Value
    End Set
End Property
Dim _LongMc As InfoBase
Public Property longmc() As InfoBase
    Get
        Return _LongMc
    End Get
    Set(ByVal Value As InfoBase)
        _LongMc = Value
    End Set
End Property
Dim _SPGG As InfoBase
Public Property spgg() As InfoBase
    Get
        Return _SPGG
    End Get
    Set(ByVal Value As InfoBase)
        _SPGG = Value
    End Set
End Property
Dim _DW As InfoBase
Public Property dw() As InfoBase
    Get
        Return _DW
    End Get
    Set(ByVal Value As InfoBase)
        _DW = Value
    End Set
End Property
Dim _JHJ As InfoBase
Public Property jhj() As InfoBase
    Get
        Return _JHJ
    End Get
    Set(ByVal Value As InfoBase)
        _JHJ = Value
    End Set
End Property
Dim _DXJ As InfoBase
Public Property dxj() As InfoBase
    Get
        Return _DXJ
    End Get
    Set(ByVal Value As InfoBase)
        _DXJ = Value
    End Set
End Property
Dim _PFJ As InfoBase
Public Property pfj() As InfoBase
    Get
        Return _PFJ
    End Get
    Set(ByVal Value As InfoBase)
        _PFJ = Value
    End Set
End Property
Dim _LSJ As InfoBase
Public Property lsj() As InfoBase
    Get
        Return _LSJ
    End Get
    Set(ByVal Value As InfoBase)
        _LSJ = Value
    End Set
End Property
Dim _HYJ As InfoBase
Public Property hyj() As InfoBase
    Get
        Return _HYJ
    End Get
    Set(ByVal Value As InfoBase)
        _HYJ = Value
    End Set
End Property
Dim _HCJ As InfoBase
Public Property hcj() As InfoBase
    Get
        Return _HCJ
    End Get
    Set(ByVal Value As InfoBase)
        _HCJ = Value
    End Set
End Property
Dim _Mrcs As InfoBase
Public Property mrcs() As InfoBase
    Get
        Return _Mrcs
    End Get
    Set(ByVal Value As InfoBase)
        _Mrcs = Value
    End Set
End Property
Dim _Tm As InfoBase
Public Property tm() As InfoBase
    Get
        Return _Tm
    End Get
    Set(ByVal Value As InfoBase)
        _Tm = Value
    End Set
End Property
Dim _SL As InfoBase
Public Property sl() As InfoBase
    Get
        Return _SL
    End Get
    Set(ByVal Value As InfoBase)
        _SL = Value
    End Set
End Property
Dim _KCSL As InfoBase
Public Property kcsl() As InfoBase
    Get
        Return _KCSL
    End Get
    Set(ByVal Value As InfoBase)
        _KCSL = Value
    End Set
End Property
Dim _DSSL As InfoBase
Public Property dssl() As InfoBase
    Get
        Return _DSSL
    End Get
    Set(ByVal Value As InfoBase)
        _DSSL = Value
    End Set
End Property
Dim _BF As InfoBase
Public Property bf() As InfoBase
    Get
        Return _BF
    End Get
    Set(ByVal Value As InfoBase)
        _BF = Value
    End Set
End Property
Dim _Lcid As InfoBase
Public Property lcid() As InfoBase
    Get
        Return _Lcid
    End Get
    Set(ByVal Value As InfoBase)
        _Lcid = Value
    End Set
End Property
Dim _Bmid As InfoBase
Public Property bmid() As InfoBase
    Get
        Return _Bmid
    End Get
    Set(ByVal Value As InfoBase)
        _Bmid = Value
    End Set
End Property
Dim _GZ As InfoBase
Public Property gz() As InfoBase
    Get
        Return _GZ
    End Get
    Set(ByVal Value As InfoBase)
        _GZ = Value
    End Set
End Property
Dim _PJJHJ As InfoBase
Public Property pjjhj() As InfoBase
    Get
        Return _PJJHJ
    End Get
    Set(ByVal Value As InfoBase)
        _PJJHJ = Value
    End Set
End Property
Dim _Tbcb As InfoBase
Public Property tbcb() As InfoBase
    Get
        Return _Tbcb
    End Get
    Set(ByVal Value As InfoBase)
        _Tbcb = Value
    End Set
End Property
Dim _Xjxc As InfoBase
Public Property xjxc() As InfoBase
    Get
        Return _Xjxc
    End Get
    Set(ByVal Value As InfoBase)
        _Xjxc = Value
    End Set
End Property
Dim _Spzbj As InfoBase
Public Property spzbj() As InfoBase
    Get
        Return _Spzbj
    End Get
    Set(ByVal Value As InfoBase)
        _Spzbj = Value
    End Set
End Property
Dim _Spsx As InfoBase
Public Property spsx() As InfoBase
    Get
        Return _Spsx
    End Get
    Set(ByVal Value As InfoBase)
        _Spsx = Value
    End Set
End Property
Dim _Ifkd As InfoBase
Public Property ifkd() As InfoBase
    Get
        Return _Ifkd
    End Get
    Set(ByVal Value As InfoBase)
        _Ifkd = Value
    End Set
End Property
Dim _Kdl As InfoBase
Public Property kdl() As InfoBase
    Get
        Return _Kdl
    End Get
    Set(ByVal Value As InfoBase)
        _Kdl = Value
    End Set
End Property
Dim _Ifzy As InfoBase
Public Property ifzy() As InfoBase
    Get
        Return _Ifzy
    End Get
    Set(ByVal Value As InfoBase)
        _Ifzy = Value
    End Set
End Property
Dim _Ifsx As InfoBase
Public Property ifsx() As InfoBase
    Get
        Return _Ifsx
    End Get
    Set(ByVal Value As InfoBase)
        _Ifsx = Value
    End Set
End Property
Dim _ifzz As InfoBase
Public Property ifzz() As InfoBase
    Get
        Return _ifzz
    End Get
    Set(ByVal Value As InfoBase)
        _ifzz = Value
    End Set
End Property
Dim _Ifyc As InfoBase
Public Property ifyc() As InfoBase
    Get
        Return _Ifyc
    End Get
    Set(ByVal Value As InfoBase)
        _Ifyc = Value
    End Set
End Property
Dim _Bzbz1 As InfoBase
Public Property bzbz1() As InfoBase
    Get
        Return _Bzbz1
    End Get
    Set(ByVal Value As InfoBase)
        _Bzbz1 = Value
    End Set
End Property
Dim _Bzbz2 As InfoBase
Public Property bzbz2() As InfoBase
    Get
        Return _Bzbz2
    End Get
    Set(ByVal Value As InfoBase)
        _Bzbz2 = Value
    End Set
End Property
''' <summary>
''' SetOnlyId rebuilds this from the key list only when onlyid is not itself one of the keys. With
''' the key list GetOnlyId returns, SetOnlyId leaves it as it is, and its value comes from Convert,
''' SetValue or CopyValuesToMe.
''' </summary>
Dim _OnlyId As InfoBase
Public Property onlyid() As InfoBase
    Get
        Return _OnlyId
    End Get
    Set(ByVal Value As InfoBase)
        _OnlyId = Value
    End Set
End Property
Dim _IFDEL As InfoBase
Public Property ifdel() As InfoBase
    Get
        Return _IFDEL
    End Get
    Set(ByVal Value As InfoBase)
        _IFDEL = Value
    End Set
End Property
Dim _xssl As InfoBase
Public Property xssl() As InfoBase
    Get
        Return _xssl
    End Get
    Set(ByVal Value As InfoBase)
        _xssl = Value
    End Set
End Property
Dim _xsdj As InfoBase
Public Property xsdj() As InfoBase
    Get
        Return _xsdj
    End Get
    Set(ByVal Value As InfoBase)
        _xsdj = Value
    End Set
End Property
Dim _xsje As InfoBase
Public Property xsje() As InfoBase
    Get
        Return _xsje
    End Get
    Set(ByVal Value As InfoBase)
        _xsje = Value
    End Set
End Property
Dim _jgms As InfoBase
Public Property jgms() As InfoBase
    Get
        Return _jgms
    End Get
    Set(ByVal Value As InfoBase)
        _jgms = Value
    End Set
End Property
Dim _dj As InfoBase
Public Property dj() As InfoBase
    Get
        Return _dj
    End Get
    Set(ByVal Value As InfoBase)
        _dj = Value
    End Set
End Property
Dim _xjxccb As InfoBase
Public Property xjxccb() As InfoBase
    Get
        Return _xjxccb
    End Get
    Set(ByVal Value As InfoBase)
        _xjxccb = Value
    End Set
End Property
Dim _cd As InfoBase
Public Property cd() As InfoBase
    Get
        Return _cd
    End Get
    Set(ByVal Value As InfoBase)
        _cd = Value
    End Set
End Property
Dim _pp As InfoBase
Public Property pp() As InfoBase
    Get
        Return _pp
    End Get
    Set(ByVal Value As InfoBase)
        _pp = Value
    End Set
End Property
Dim _fdl As InfoBase
Public Property fdl() As InfoBase
    Get
        Return _fdl
    End Get
    Set(ByVal Value As InfoBase)
        _fdl = Value
    End Set
End Property
Dim _fdje As InfoBase
Public Property fdje() As InfoBase
    Get
        Return _fdje
    End Get
    Set(ByVal Value As InfoBase)
        _fdje = Value
    End Set
End Property
Dim _tcl As InfoBase
Public Property tcl() As InfoBase
    Get
        Return _tcl
    End Get
    Set(ByVal Value As InfoBase)
        _tcl = Value
    End Set
End Property
''' <summary>
''' chgdate and chgtime are written by SetDateTime, which also clears their isChanged flags.
''' </summary>
Dim _chgdate As InfoBase
Public Property chgdate() As InfoBase
    Get
        Return _chgdate
    End Get
    Set(ByVal Value As InfoBase)
        _chgdate = Value
    End Set
End Property
Dim _chgtime As InfoBase
Public Property chgtime() As InfoBase
    Get
        Return _chgtime
    End Get
    Set(ByVal Value As InfoBase)
        _chgtime = Value
    End Set
End Property
Dim _chgmode As InfoBase
Public Property chgmode() As InfoBase
    Get
        Return _chgmode
    End Get
    Set(ByVal Value As InfoBase)
        _chgmode = Value
    End Set
End Property
''' <summary>
''' Marked NonSerialized so that clone's binary serialization does not write out the handler lists;
''' subscribers of this record are not carried over to a copy.
''' </summary>
<NonSerialized()> _
Public Event ValueChanging(ByVal FieldName As String, ByVal value As Object)
<NonSerialized()> _
Public Event ValueChanged(ByVal FieldName As String, ByVal value As Object)
''' <summary>
''' Walks every public property by reflection and subscribes this record to the two events of each
''' InfoBase item. TryCast skips any property whose value is not an InfoBase, and Nothing as well.
''' It must run after all items exist, which is why both constructors call it last. An item assigned
''' later through a property setter is not hooked.
''' </summary>
Private Sub AddEvent()
Dim oProp As System.Reflection.PropertyInfo
Dim To_InfoBase As InfoBase = Nothing

        For Each oProp In Me.GetType.GetProperties
            To_InfoBase = TryCast(oProp.GetValue(Me, Nothing), InfoBase)
            If Not To_InfoBase Is Nothing Then
                AddHandler To_InfoBase.ValueChanging, AddressOf VChanging
                AddHandler To_InfoBase.ValueChanged, AddressOf VChanged
            End If
        Next
End Sub
''' <summary>
''' Forwards an item's event unchanged, so a listener on this record sees the item's field name and
''' new value.
''' </summary>
Private Sub VChanging(ByVal FieldName As String, ByVal value As Object)
    RaiseEvent ValueChanging(FieldName, value)
End Sub
Private Sub VChanged(ByVal FieldName As String, ByVal value As Object)
    RaiseEvent ValueChanged(FieldName,value)
End Sub
''' <summary>
''' Writes the current local time into chgdate and chgtime; for example, a clock at 2:05:09 PM gives
''' chgtime "14:05:09", since HH is the 24-hour form.
''' </summary>
Public Sub SetDateTime()
    Dim dNow As Date = Date.Now
    _chgdate.value = Format(dNow, "yyyy-MM-dd")
    _chgtime.value = Format(dNow, "HH:mm:ss")
    ' The flags are cleared after the values are written, so reading isChanged on these two
    ' afterwards gives False.
    _chgdate.isChanged = False
    _chgtime.isChanged = False
End Sub
''' <summary>
''' With GetOnlyId returning "ny,onlyid", onlyid is a key of its own and is left as it is, so the
''' insert writes the onlyid that CheckString looked for. A key list without onlyid rebuilds it by
''' concatenating the values in list order.
''' </summary>
Public Sub SetOnlyId()
' With the key list "ny,onlyid", the split gives the two names "ny" and "onlyid", so the check
' below ends the method.
Dim s = GetOnlyId()
Dim ss() As String = s.Split(",")
Dim oneitem As String
        ' onlyid is one of its own keys here: it keeps the value it was given.
        If Array.IndexOf(ss, "onlyid") >= 0 Then Exit Sub
        ' The value is reset first because += appends. For example, with keys "ny,lsh", ny holding
        ' "A" and lsh holding "7", the result is "A7". The key order decides the order of the
        ' pieces.
        _OnlyId.value = ""
        For Each oneitem In ss
            _OnlyId.value += getValue(oneitem)
        Next
End Sub
''' <summary>
''' Defaults are empty strings for text items, 0 for numeric ones (0.0 for xjxccb), "-" for cd and
''' pp, and "N" for chgmode. chgdate and chgtime get fixed placeholder values and are not stamped by
''' this overload.
''' </summary>
Public Sub New()
_Sc = New InfoBase("sc","sc","","Sc")
_Yy = New InfoBase("yy","yy","","Yy")
_Ym = New InfoBase("ym","ym","","Ym")
_Ny = New InfoBase("ny","ny","","Ny")
_Bz = New InfoBase("bz","bz","","Bz")
_Jqh = New InfoBase("jqh","jqh","","Jqh")
_Sky = New InfoBase("sky","sky","","Sky")
_Lsh = New InfoBase("lsh","lsh","","Lsh")
_Ctime = New InfoBase("ctime","ctime","","Ctime")
_Xh = New InfoBase("xh","xh","","Xh")
_Yyy = New InfoBase("yyy","yyy","","Yyy")
_Wl = New InfoBase("wl","wl","","Wl")
_Ifcs = New InfoBase("ifcs","ifcs","","Ifcs")
_Vip = New InfoBase("vip","vip","","Vip")
_Vipsx = New InfoBase("vipsx","vipsx","","Vipsx")
_Fph = New InfoBase("fph","fph","","Fph")
_Zksm = New InfoBase("zksm","zksm","","Zksm")
_Zkje = New InfoBase("zkje","zkje",0,"Zkje")
_Dcsm1 = New InfoBase("dcsm1","dcsm1","","Dcsm1")
_Dcje1 = New InfoBase("dcje1","dcje1",0,"Dcje1")
_Dcsm2 = New InfoBase("dcsm2","dcsm2","","Dcsm2")
_Dcje2 = New InfoBase("dcje2","dcje2",0,"Dcje2")
_Qle = New InfoBase("qle","qle",0,"Qle")
_FLNO = New InfoBase("flno","flno","","FLNO")
_SPNO = New InfoBase("spno","spno","","SPNO")
_MC = New InfoBase("mc","mc","","MC")
_LongMc = New InfoBase("longmc","longmc","","LongMc")
_SPGG = New InfoBase("spgg","spgg","","SPGG")
_DW = New InfoBase("dw","dw","","DW")
_JHJ = New InfoBase("jhj","jhj",0,"JHJ")
_DXJ = New InfoBase("dxj","dxj",0,"DXJ")
_PFJ = New InfoBase("pfj","pfj",0,"PFJ")
_LSJ = New InfoBase("lsj","lsj",0,"LSJ")
_HYJ = New InfoBase("hyj","hyj",0,"HYJ")
_HCJ = New InfoBase("hcj","hcj",0,"HCJ")
_Mrcs = New InfoBase("mrcs","mrcs","","Mrcs")
_Tm = New InfoBase("tm","tm","","Tm")
_SL = New InfoBase("sl","sl",0,"SL")
_KCSL = New InfoBase("kcsl","kcsl",0,"KCSL")
_DSSL = New InfoBase("dssl","dssl",0,"DSSL")
_BF = New InfoBase("bf","bf","","BF")
_Lcid = New InfoBase("lcid","lcid","","Lcid")
_Bmid = New InfoBase("bmid","bmid","","Bmid")
_GZ = New InfoBase("gz","gz","","GZ")
_PJJHJ = New InfoBase("pjjhj","pjjhj",0,"PJJHJ")
_Tbcb = New InfoBase("tbcb","tbcb",0,"Tbcb")
_Xjxc = New InfoBase("xjxc","xjxc",0,"Xjxc")
_Spzbj = New InfoBase("spzbj","spzbj","","Spzbj")
_Spsx = New InfoBase("spsx","spsx","","Spsx")
_Ifkd = New InfoBase("ifkd","ifkd","","Ifkd")
_Kdl = New InfoBase("kdl","kdl",0,"Kdl")
_Ifzy = New InfoBase("ifzy","ifzy","","Ifzy")
_Ifsx = New InfoBase("ifsx","ifsx","","Ifsx")
_ifzz = New InfoBase("ifzz","ifzz","","ifzz")
_Ifyc = New InfoBase("ifyc","ifyc","","Ifyc")
_Bzbz1 = New InfoBase("bzbz1","bzbz1","","Bzbz1")
_Bzbz2 = New InfoBase("bzbz2","bzbz2","","Bzbz2")
_OnlyId = New InfoBase("onlyid","onlyid","","OnlyId")
_IFDEL = New InfoBase("ifdel","ifdel","","IFDEL")
_xssl = New InfoBase("xssl","xssl",0,"xssl")
_xsdj = New InfoBase("xsdj","xsdj",0,"xsdj")
_xsje = New InfoBase("xsje","xsje",0,"xsje")
_jgms = New InfoBase("jgms","jgms","","jgms")
_dj = New InfoBase("dj","dj",0,"dj")
_xjxccb = New InfoBase("xjxccb","xjxccb",0.0,"xjxccb")
_cd = New InfoBase("cd","cd","-","cd")
_pp = New InfoBase("pp","pp","-","pp")
_fdl = New InfoBase("fdl","fdl",0,"fdl")
_fdje = New InfoBase("fdje","fdje",0,"fdje")
_tcl = New InfoBase("tcl","tcl",0,"tcl")
_chgdate = New InfoBase("chgdate","chgdate","2000-01-01","chgdate")
_chgtime = New InfoBase("chgtime","chgtime","00:00:00","chgtime")
_chgmode = New InfoBase("chgmode","chgmode","N","chgmode")
    ' Called last so that every item already exists when AddEvent reads the properties.
    AddEvent()
End Sub

''' <summary>
''' Builds the same item list as the parameterless constructor; any change to the items must be made
''' in both. When dDate is True, chgdate and chgtime are then set to the current time.
''' </summary>
Public Sub New(ByVal dDate as boolean)
_Sc = New InfoBase("sc","sc","","Sc")
_Yy = New InfoBase("yy","yy","","Yy")
_Ym = New InfoBase("ym","ym","","Ym")
_Ny = New InfoBase("ny","ny","","Ny")
_Bz = New InfoBase("bz","bz","","Bz")
_Jqh = New InfoBase("jqh","jqh","","Jqh")
_Sky = New InfoBase("sky","sky","","Sky")
_Lsh = New InfoBase("lsh","lsh","","Lsh")
_Ctime = New InfoBase("ctime","ctime","","Ctime")
_Xh = New InfoBase("xh","xh","","Xh")
_Yyy = New InfoBase("yyy","yyy","","Yyy")
_Wl = New InfoBase("wl","wl","","Wl")
_Ifcs = New InfoBase("ifcs","ifcs","","Ifcs")
_Vip = New InfoBase("vip","vip","","Vip")
_Vipsx = New InfoBase("vipsx","vipsx","","Vipsx")
_Fph = New InfoBase("fph","fph","","Fph")
_Zksm = New InfoBase("zksm","zksm","","Zksm")
_Zkje = New InfoBase("zkje","zkje",0,"Zkje")
_Dcsm1 = New InfoBase("dcsm1","dcsm1","","Dcsm1")
_Dcje1 = New InfoBase("dcje1","dcje1",0,"Dcje1")
_Dcsm2 = New InfoBase("dcsm2","dcsm2","","Dcsm2")
_Dcje2 = New InfoBase("dcje2","dcje2",0,"Dcje2")
_Qle = New InfoBase("qle","qle",0,"Qle")
_FLNO = New InfoBase("flno","flno","","FLNO")
_SPNO = New InfoBase("spno","spno","","SPNO")
_MC = New InfoBase("mc","mc","","MC")
_LongMc = New InfoBase("longmc","longmc","","LongMc")
_SPGG = New InfoBase("spgg","spgg","","SPGG")
_DW = New InfoBase("dw","dw","","DW")
_JHJ = New InfoBase("jhj","jhj",0,"JHJ")
_DXJ = New InfoBase("dxj","dxj",0,"DXJ")
_PFJ = New InfoBase("pfj","pfj",0,"PFJ")
_LSJ = New InfoBase("lsj","lsj",0,"LSJ")
_HYJ = New InfoBase("hyj","hyj",0,"HYJ")
_HCJ = New InfoBase("hcj","hcj",0,"HCJ")
_Mrcs = New InfoBase("mrcs","mrcs","","Mrcs")
_Tm = New InfoBase("tm","tm","","Tm")
_SL = New InfoBase("sl","sl",0,"SL")
_KCSL = New InfoBase("kcsl","kcsl",0,"KCSL")
_DSSL = New InfoBase("dssl","dssl",0,"DSSL")
_BF = New InfoBase("bf","bf","","BF")
_Lcid = New InfoBase("lcid","lcid","","Lcid")
_Bmid = New InfoBase("bmid","bmid","","Bmid")
_GZ = New InfoBase("gz","gz","","GZ")
_PJJHJ = New InfoBase("pjjhj","pjjhj",0,"PJJHJ")
_Tbcb = New InfoBase("tbcb","tbcb",0,"Tbcb")
_Xjxc = New InfoBase("xjxc","xjxc",0,"Xjxc")
_Spzbj = New InfoBase("spzbj","spzbj","","Spzbj")
_Spsx = New InfoBase("spsx","spsx","","Spsx")
_Ifkd = New InfoBase("ifkd","ifkd","","Ifkd")
_Kdl = New InfoBase("kdl","kdl",0,"Kdl")
_Ifzy = New InfoBase("ifzy","ifzy","","Ifzy")
_Ifsx = New InfoBase("ifsx","ifsx","","Ifsx")
_ifzz = New InfoBase("ifzz","ifzz","","ifzz")
_Ifyc = New InfoBase("ifyc","ifyc","","Ifyc")
_Bzbz1 = New InfoBase("bzbz1","bzbz1","","Bzbz1")
_Bzbz2 = New InfoBase("bzbz2","bzbz2","","Bzbz2")
_OnlyId = New InfoBase("onlyid","onlyid","","OnlyId")
_IFDEL = New InfoBase("ifdel","ifdel","","IFDEL")
_xssl = New InfoBase("xssl","xssl",0,"xssl")
_xsdj = New InfoBase("xsdj","xsdj",0,"xsdj")
_xsje = New InfoBase("xsje","xsje",0,"xsje")
_jgms = New InfoBase("jgms","jgms","","jgms")
_dj = New InfoBase("dj","dj",0,"dj")
_xjxccb = New InfoBase("xjxccb","xjxccb",0.0,"xjxccb")
_cd = New InfoBase("cd","cd","-","cd")
_pp = New InfoBase("pp","pp","-","pp")
_fdl = New InfoBase("fdl","fdl",0,"fdl")
_fdje = New InfoBase("fdje","fdje",0,"fdje")
_tcl = New InfoBase("tcl","tcl",0,"tcl")
_chgdate = New InfoBase("chgdate","chgdate","2000-01-01","chgdate")
_chgtime = New InfoBase("chgtime","chgtime","00:00:00","chgtime")
_chgmode = New InfoBase("chgmode","chgmode","N","chgmode")
    ' Stamping happens before AddEvent, so no handlers are attached to this record yet when the
    ' two values are written.
    If dDate = True Then SetDateTime()
    AddEvent()
End Sub

''' <summary>
''' The leading and trailing spaces let CheckString concatenate the name without adding its own; the
''' other SQL builders write "Xs" directly.
''' </summary>
Public Function TableName() As String
    Return " Xs "
End Function
''' <summary>
''' Makes an independent copy by serializing the whole object graph into memory and reading it back,
''' so the copy shares no InfoBase items with this record.
''' </summary>
Public Function clone() As XsInfo
    Dim buffer As New System.IO.MemoryStream()

    Dim formatter As New _
            BinaryFormatter(Nothing, _
            New StreamingContext(StreamingContextStates.Clone))
    formatter.Serialize(buffer, Me)
    ' The stream must be rewound to the start, or Deserialize would begin reading at the end of
    ' the written bytes.
    buffer.Seek(0, SeekOrigin.Begin)

    ' Deserialization runs no constructor, so AddEvent is not called for the copy.
    clone = CType(formatter.Deserialize(buffer), XsInfo)
    buffer.Close()
End Function
''' <summary>
''' This and the next six functions are thin wrappers that choose which facet of the named item
''' getValueS returns.
''' </summary>
Public Function getValue(ByVal sName As String) As Object
Return getValueS(sName,ValueOne.Value)
End Function
Public Function getOldValue(ByVal sName As String) As Object
Return getValueS(sName,ValueOne.OldValue)
End Function
Public Function getValueDescriptor(ByVal sName As String) As Object
Return getValueS(sName,ValueOne.Descriptor)
End Function
Public Function getValueVisible(ByVal sName As String) As Object
Return getValueS(sName,ValueOne.Visible)
End Function
Public Function getValueFieldName(ByVal sName As String) As Object
Return getValueS(sName,ValueOne.FieldName)
End Function
Public Function getValueIsChanged(ByVal sName As String) As Object
Return getValueS(sName,ValueOne.IsChanged)
End Function
Public Function getValueType(ByVal sName As String) As Object
Return getValueS(sName,ValueOne.ValueType)
End Function
''' <summary>
''' Selects the InfoBase facet that getValueS returns. The numbers only identify the cases and are
''' not used in any calculation.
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
''' <summary>
''' Scans all public properties and compares names without regard to case, so getValue("NY") finds
''' ny. It returns the chosen facet of the first match. A name that matches no property returns
''' Nothing instead of raising an error, so a misspelled field reads as Nothing.
''' </summary>
Public Function getValueS(ByVal sName As String, ByVal GetValueOne As XsInfo.ValueOne) As Object
Dim oProp As System.Reflection.PropertyInfo
Dim oItem As InfoBase

        For Each oProp In Me.GetType.GetProperties
            If Ucase(oProp.Name) = Ucase(sName) Then
                oItem = oProp.GetValue(Me, Nothing)
            Select Case GetValueOne
                  Case ValueOne.Value : Return oItem.value
                  Case ValueOne.OldValue : Return oItem.oldvalue
                  Case ValueOne.ValueType : Return oItem.valueType
                  Case ValueOne.Descriptor : Return oItem.Descriptor
                  Case ValueOne.FieldName : Return oItem.fieldName
                  Case ValueOne.Visible : Return oItem.visible
                  Case ValueOne.IsChanged : Return oItem.isChanged
                End Select

            End If
        Next
        Return Nothing
End Function
''' <summary>
''' Passes Nothing as sOnlyId to MakeDbInsert. The time stamp comes before SetOnlyId, so a key list
''' containing chgdate or chgtime would use the new values. Pass False for either flag to keep the
''' current values.
''' </summary>
Public Function InsertString(ByVal sOnlyidList As String,ByVal sNoInsert As String,Optional ByVal dAutoOnlyid As Boolean = True,Optional ByVal dAutoChgDate As Boolean = True) As String
    if dAutoChgDate = True Then SetDateTime()
    if dAutoOnlyid = True Then SetOnlyId()
        Return SharedTools.MakeDbInsert(Me, Nothing, sOnlyidList, sNoInsert)
End Function
''' <summary>
''' Same as the overload above, except that the caller's sOnlyId reaches MakeDbInsert.
''' </summary>
Public Function InsertString(ByVal sOnlyId As String,ByVal sOnlyidList As String,ByVal sNoInsert As String,Optional ByVal dAutoOnlyid As Boolean = True,Optional ByVal dAutoChgDate As Boolean = True) As String
    if dAutoChgDate = True Then SetDateTime()
    if dAutoOnlyid = True Then SetOnlyId()
        Return SharedTools.MakeDbInsert(Me,sOnlyId,sOnlyidList,sNoInsert)
End Function
''' <summary>
''' Passes the caller's update text and raw condition, together with the where-field list and the
''' names to skip, to MakeDbUpdate after the same stamping and key rebuild.
''' </summary>
Public Function UpdateString(ByVal sUpdateString As String,ByVal sWhereFieldList As String,ByVal sNoUpDate As String, ByVal sWhere As String, Optional ByVal dAutoOnlyid As Boolean = True,Optional ByVal dAutoChgDate as Boolean = True) As String
    if dAutoChgDate = True Then SetDateTime()
    if dAutoOnlyid = True Then SetOnlyId()
        Return SharedTools.MakeDbUpdate(Me,sUpdateString, sWhereFieldList, sNoUpDate, sWhere)
End Function
''' <summary>
''' Update with only a where-field list and the skip list; the update text and raw condition go to
''' MakeDbUpdate as Nothing. CheckHaveRun uses this overload.
''' </summary>
Public Function UpdateString(ByVal sWhereFieldList As String,ByVal sNoUpDate As String,Optional ByVal dAutoOnlyid As Boolean = True,Optional ByVal dAutoChgDate as Boolean = True) As String
    if dAutoChgDate = True Then SetDateTime()
    if dAutoOnlyid = True Then SetOnlyId()
        Return SharedTools.MakeDbUpdate(Me, Nothing, sWhereFieldList, sNoUpDate, Nothing)
End Function
''' <summary>
''' sWhere has no type, so it is received as Object. "lsh='7'" becomes "Delete from Xs  Where
''' lsh='7'". Text whose trimmed uppercase form starts with WHERE is appended as given. An empty
''' sWhere yields the statement with no condition at all.
''' </summary>
Public Function DeleteString(ByVal sWhere) As String
Dim sSql As String
If Not UCase(sWhere).Trim().StartsWith("WHERE") And sWhere <> "" Then
   sSql = " Where " & sWhere
Else
    sSql = sWhere
End If
    Return "Delete from Xs " & sSql
End Function
''' <summary>
''' Builds the query from a raw condition, which GetOne wraps in a Where clause when needed.
''' </summary>
Public Function GetOneString(ByVal sSelect As String,ByVal sWhere As String) As String
    Return GetOne(sSelect, sWhere)
End Function
''' <summary>
''' Builds the query from parallel field and value lists. The Nothing condition sends GetOne down
''' the SharedTools.GetSelectWhere path.
''' </summary>
Public Function GetOneString(ByVal sSelect As String,ByVal sFieldList As String,ByVal sValueList As String) As String
    Return GetOne(sSelect, Nothing, sFieldList, sValueList)
End Function


Public Function GetMoreString(ByVal sSelect As String, ByVal sWhere As String) As String
Return GetMore(sSelect,sWhere)
End Function

Public Function GetMoreString(ByVal sSelect As String,ByVal sFieldList As String, ByVal sValueList As String) As String
    Return GetMore(sSelect, Nothing, sFieldList, sValueList)
End Function
''' <summary>
''' A Nothing sWhere selects the field/value-list path, while an empty string is used as is and
''' gives no condition. Unlike DeleteString, the test here is Contains, so text holding "where"
''' anywhere, in any case, is taken as a complete clause. For example, GetOneString("*","lsh='7'")
''' gives "Select Top 1 * from Xs  Where lsh='7'".
''' </summary>
Private Function GetOne(ByVal sSelect As String, ByVal sWhere As String,Optional ByVal sFieldList As String = Nothing,Optional ByVal sValueList As String = Nothing) As String
Dim sSql As String
Dim sWhereClause As String = ""
Try
    If sWhere Is Nothing Then
        sWhereClause = SharedTools.GetSelectWhere (sFieldList, sValueList)
    Else
        If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
            sWhereClause = " Where " & sWhere
        Else
            sWhereClause = sWhere
        End If
    End If
    sSql = "Select Top 1 " & sSelect & " from Xs " & sWhereClause
    Return sSql
Catch ex As Exception
    ' Wraps any failure, such as one from GetSelectWhere, in an ApplicationException that keeps
    ' the original exception as its inner exception.
    Throw New ApplicationException(ex.Message, ex)
Finally
End Try

End Function

''' <summary>
''' Same clause handling as GetOne, but with no Top 1, so the query returns every matching row.
''' </summary>
Private Function GetMore(ByVal sSelect As String, ByVal sWhere As String,Optional ByVal sFieldList As String = Nothing,Optional ByVal sValueList As String = Nothing) As String
Dim sSql As String
Dim sWhereClause As String = ""
Try
    If sWhere Is Nothing Then
        sWhereClause = SharedTools.GetSelectWhere (sFieldList, sValueList)
    Else
        If Not UCase(sWhere).Contains("WHERE") And sWhere <> "" Then
            sWhereClause = " Where " & sWhere
        Else
            sWhereClause = sWhere
        End If
    End If
    sSql = "Select  " & sSelect & " from Xs " & sWhereClause
    return sSql
Catch ex As Exception
    Throw New ApplicationException(ex.Message, ex)
Finally
End Try

End Function

''' <summary>
''' Fills this instance in place from a row and returns Me, not a new object. Only columns whose
''' lowercased name matches a property are read. The result is Nothing when no column matches, and
''' also when dRow is Nothing.
''' </summary>
Public Function Convert(ByVal dRow As DataRow) As XsInfo
    if dRow is nothing then return nothing
    Dim dcolumn As DataColumn
    Dim bHaveOne As Boolean = False
    For Each dcolumn In dRow.Table.Columns
        Dim oProp As System.Reflection.PropertyInfo
        Dim oItem As InfoBase

        oProp = Me.GetType.GetProperty(Lcase(dcolumn.ColumnName))
        If Not oProp Is Nothing Then
            oItem = oProp.GetValue(Me, Nothing)
            ' The value is read by the item's fieldName, not by the column name that was matched.
            ' Setting oldvalue to the same value and clearing isChanged makes a freshly loaded
            ' record count as unchanged.
            oItem.value = dRow.Item(oItem.fieldName)
            oItem.oldvalue= dRow.Item(oItem.fieldName)
            oItem.isChanged = False
            oItem.visible = True
            bHaveOne = True
        End If
    Next
    If bHaveOne = True Then
        Return Me
    Else
        Return Nothing
    End If

End Function
''' <summary>
''' Each list element is read late-bound through its name and value members. bHaveOne becomes True
''' for any non-empty list, whether or not a name matches a property, so only an empty list returns
''' Nothing.
''' </summary>
Public Function Convert(ByVal Reader As ArrayList) As XsInfo
    if Reader is nothing then return nothing
    dim bHaveOne as Boolean = false
    For I As Integer = 0 To Reader.Count - 1
            bHaveOne = true
            Dim oProp As System.Reflection.PropertyInfo
            Dim oItem As InfoBase
            oProp = Me.GetType.GetProperty(LCase(Reader(i).name))
            if not oProp is nothing then
                    oItem = oProp.GetValue(Me, Nothing)
                    oItem.value = Reader(i).value
                    oItem.oldvalue= Reader(i).value
                    oItem.isChanged = False
                    oItem.visible = True
                End If
    Next
    If bHaveOne = True Then
        Return Me
    Else
        Return Nothing
    End If

End Function

''' <summary>
''' Reads from the argument, not from Me, and writes each matched item's value, passed through
''' SharedTools.ReturnValue, into the row column named by the item's fieldName. Columns without a
''' matching property are left untouched.
''' </summary>
Public Sub Convert(ByVal _XsInfo As XsInfo,ByRef dRow As DataRow)
    if dRow is nothing then exit sub
    Dim dcolumn As DataColumn
    Dim bHaveOne As Boolean = False
    For Each dcolumn In dRow.Table.Columns
        Dim oProp As System.Reflection.PropertyInfo
        Dim oItem As InfoBase

        oProp = _XsInfo.GetType.GetProperty(Lcase(dcolumn.ColumnName))
        If Not oProp Is Nothing Then
            oItem = oProp.GetValue(_XsInfo, Nothing)
            dRow.Item(oItem.fieldName ) = SharedTools.ReturnValue(oItem.value)
        End If
    Next

End Sub
''' <summary>
''' Sets only the value. oldvalue keeps its earlier content, so the difference between the two stays
''' visible. A name that matches no property, compared without regard to case, is ignored.
''' </summary>
Public Sub SetValue(ByVal sName As String, ByVal value As Object)
Dim oProp As System.Reflection.PropertyInfo
Dim oItem As InfoBase
        For Each oProp In Me.GetType.GetProperties()
            If Ucase(oProp.Name) = Ucase(sName) Then
                oItem = oProp.GetValue(Me, Nothing)
                oItem.value = value
                Exit Sub
            End If
        Next
End Sub

''' <summary>
''' Copies value into oldvalue for every property, which makes the current values the new baseline;
''' isChanged is left as it is.
''' </summary>
Public Sub AcceptChanges()
Dim oProp As System.Reflection.PropertyInfo
Dim oItem As InfoBase
        For Each oProp In Me.GetType.GetProperties()
            oItem = oProp.GetValue(Me, Nothing)
            oitem.oldvalue = oitem.value
        Next
End Sub
''' <summary>
''' The key list from GetOnlyId goes to SharedTools.MakeOnlyidString. The result is the condition
''' text for CheckString and the where-field list for CheckHaveRun.
''' </summary>
Public Function GetOnlyidAnd() As String
    Return SharedTools.MakeOnlyidString(Me,GetOnlyId())
End Function

''' <summary>
''' Returns True only when the table is not Nothing and has at least one row. The contents of the
''' rows are not inspected.
''' </summary>
Public Function iFExistInTab(ByVal oTab as DataTable) As Boolean
Dim bRet As Boolean = False
If oTab is nothing then Return bRet
If oTab.Rows.Count <= 0 then Return bRet
Return True
End Function
''' <summary>
''' Produces "Select Top 1 'Y' from  Xs  Where " followed by the GetOnlyidAnd text, a query that
''' returns at most one row.
''' </summary>
Public Function CheckString() As String
    Return "Select Top 1 'Y' from " & " " & TableName & " Where " &  GetOnlyidAnd
End Function
''' <summary>
''' Calls the two-argument UpdateString with the default flags, so it stamps the time and calls
''' SetOnlyId before building the statement.
''' </summary>
Public Function CheckHaveRun() As String
    return UpdateString(GetOnlyidAnd(),"")
End Function
''' <summary>
''' Calls the first InsertString overload with the key list "ny,onlyid" and an empty skip list, with
''' the same automatic stamping.
''' </summary>
Public Function CheckNoHaveRun() As String
    return InsertString(GetOnlyid(),"")
End Function
''' <summary>
''' Accepts any object. For each of its InfoBase properties, the value is copied through SetValue
''' under the source item's name, not the source property name. Names unknown here are ignored, and
''' only value is copied, not oldvalue or the flags.
''' </summary>
Public Sub CopyValuesToMe(ByVal oInfo As Object)
Dim oProp As System.Reflection.PropertyInfo
Dim To_InfoBase As InfoBase

        If oInfo Is Nothing Then Exit Sub
        For Each oProp In oInfo.GetType.GetProperties
            To_InfoBase = TryCast(oProp.GetValue(oInfo, Nothing), InfoBase)
            If Not To_InfoBase Is Nothing Then
                SetValue(To_InfoBase.name,To_InfoBase.value)
            End If
        Next

End Sub
''' <summary>
''' The key list that SetOnlyId, GetOnlyidAnd and CheckNoHaveRun all read. Its order decides the
''' order in which SetOnlyId concatenates key values.
''' </summary>
Public Function GetOnlyId() As String
    Return "ny,onlyid"
End Function
End Class
