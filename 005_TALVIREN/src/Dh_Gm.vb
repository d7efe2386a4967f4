' Turns a DataTable of products into a text file for a scale, writing one line per row in one of
' three layouts chosen by Dh_Type, which the constructor sets from a mode number. MakeTmcTextFile
' recreates the target folder and then handles each row in turn. It copies column values into this
' object's properties by name through setMeValue, applies the fixed overrides in supdateConfig,
' and numbers the row into Plu. MakeOnePluFileLine or MakeOnePluFileLine_07 then formats the
' current property values. The properties are shared state between rows, so a property that no
' mapping touches keeps the previous row's value or its initialiser.
Imports System.IO
'广明电子秤支持
''' <summary>
''' Builds one fixed-width product line per table row. Each row's values are written into this
''' object's properties, and the line format is chosen by Dh_Type.
''' </summary>
Public Class DH_Gm : Implements IDisposable, ITmc_Interface

    ''' <summary>
    ''' Picks the layout in MakeTmcTextFile. TMBZ_5 and TMBZ_6 use MakeOnePluFileLine with a price
    ''' width of 5 or 6, and TMA_07 uses MakeOnePluFileLine_07. The constructor always overwrites
    ''' this default.
    ''' </summary>
    Public Property Dh_Type As E_DH_Type = E_DH_Type.TMA_07
    Enum E_DH_Type
        TMBZ_5 = 0
        TMBZ_6 = 1
        TMA_07 = 2
    End Enum

#Region "属性定义"
    ''' <summary>
    ''' The initial values below are what reaches the output line for any field that neither the
    ''' column mapping nor supdateConfig sets. All of them are strings, so setMeValue stores mapped
    ''' text unchanged.
    ''' </summary>
    Public Property Xy As String = "1P"
    Public Property Split_bz As String = "A"
    Public Property Plu As String = "0"
    Public Property Spno As String = "0"
    Public Property Lsj As String = "0"
    Public Property spgg As String = "0"
    Public Property Yxq As String = "0"
    Public Property tmbz As String = "24"
    Public Property PiZhong As String = "0"
    Public Property Ts_Ext1 As String = "0"
    Public Property Ts_Ext2 As String = "0"
    Public Property Ts_Ext3 As String = "0"
    Private _longmc1 As String = ""
    Private _longmc2 As String = ""
    Private _longmc3 As String = ""
    Private _PeiLiao As String = ""
    Private _Md As String = ""
    Private _code13 As String = "0000000000000"
    Private _Bm As String = ""
    Private _label_no As String = "00"
    Private _is_discount As String = "00"

    ''' <summary>
    ''' Reads return at most the first 9 characters while the full text is kept. Mid counts
    ''' characters, not bytes, so a Chinese name keeps 9 characters. Because of this, the
    ''' 12-character Mid in MakeOnePluFileLine_07 never reaches its limit.
    ''' </summary>
    Public Property longmc1 As String
        Get
            Return Mid(_longmc1, 1, 9)
        End Get
        Set(ByVal value As String)
            _longmc1 = value
        End Set
    End Property
    Public Property longmc2 As String
        Get
            Return Mid(_longmc2, 1, 9)
        End Get
        Set(ByVal value As String)
            _longmc2 = value
        End Set
    End Property
    Public Property longmc3 As String
        Get
            Return Mid(_longmc3, 1, 9)
        End Get
        Set(ByVal value As String)
            _longmc3 = value
        End Set
    End Property

    ''' <summary>
    ''' 辅料
    ''' </summary>
    Public Property PeiLiao As String
        Get
            ' The getter already cuts the text to 13 characters, the same limit MakeOnePluFileLine
            ' applies when it writes it.
            Return Mid(_PeiLiao, 1, 13)
        End Get
        Set(ByVal value As String)
            _PeiLiao = value
        End Set
    End Property

    ''' <summary>
    ''' 秤码
    ''' </summary>
    Public Property Md As String
        Get
            Return _Md
        End Get
        Set(ByVal value As String)
            _Md = value
        End Set
    End Property

    ''' <summary>
    ''' 13位数字码
    ''' </summary>
    Public Property code13 As String
        Get
            Return _code13
        End Get
        Set(ByVal value As String)
            _code13 = value
        End Set
    End Property

    ''' <summary>
    ''' 部门
    ''' </summary>
    Public Property BM As String
        Get
            Return _Bm
        End Get
        Set(ByVal value As String)
            _Bm = value
        End Set
    End Property

    ''' <summary>
    ''' 标签序列号
    ''' </summary>
    Public Property label_no As String
        Get
            Return _label_no
        End Get
        Set(ByVal value As String)
            _label_no = value
        End Set
    End Property

    ''' <summary>
    ''' is_discount and the twelve Time_n values after it are written only by MakeOnePluFileLine_07,
    ''' each with width 2. The order is is_discount, then start, end and OK for periods 1 to 4.
    ''' </summary>
    Public Property is_discount As String
        Get
            Return _is_discount
        End Get
        Set(ByVal value As String)
            _is_discount = value
        End Set
    End Property

    ''' <summary>
    ''' 优惠时段1 起始时间 止时间 
    ''' </summary>
    Public Property Time_1_start As String = "01"
    Public Property Time_1_end As String = "06"
    Public Property Time_1_OK As String = "10"
    ''' <summary>
    ''' 优惠时段2 起始时间 止时间 
    ''' </summary>
    Public Property Time_2_start As String = "07"
    Public Property Time_2_end As String = "12"
    Public Property Time_2_OK As String = "20"
    ''' <summary>
    ''' 优惠时段3 起始时间 止时间 
    ''' </summary>
    Public Property Time_3_start As String = "13"
    Public Property Time_3_end As String = "18"
    Public Property Time_3_OK As String = "30"
    ''' <summary>
    ''' 优惠时段4 起始时间 止时间 
    ''' </summary>
    Public Property Time_4_start As String = "19"
    Public Property Time_4_end As String = "24"
    Public Property Time_4_OK As String = "40"
#End Region


#Region "函数定义"
    ''' <summary>
    ''' Converts the price text to hundredths. Val reads only the leading number, so "12.5" and
    ''' "12.5元" both give 1250 and "abc" gives 0. CInt rounds halves to even, so "0.125" gives 12.
    ''' </summary>
    Private Function getLsj() As String
        Return CInt(Val(Lsj) * 100).ToString
    End Function
#End Region

#Region "生成文档"
    ''' <summary>
    ''' sTmcField is a comma list of property:column pairs such as "Lsj:price,longmc1:name". The
    ''' return type is String, so the Boolean results arrive as "True" or "False". A missing or
    ''' empty table returns "True" without touching the disk.
    ''' </summary>
    Public Function MakeTmcTextFile(ByVal dTmcTab As DataTable, ByVal sSendfile As String, ByVal sTmcField As String, ByVal d_SendShow As TMC_Tools.dd_SendShow) As String Implements ITmc_Interface.MakeTmcTextFile
        Dim sKeyWord As String

        If dTmcTab Is Nothing Then MakeTmcTextFile = True : Exit Function
        If dTmcTab.Rows.Count <= 0 Then MakeTmcTextFile = True : Exit Function
        Dim i As Integer = 1
        Dim str As String = ""
        ' Everything inside the folder that holds sSendfile is deleted before writing, so that
        ' folder must not hold other files that are needed. It is then recreated empty.
        Dim sPath As String = My.Computer.FileSystem.GetParentPath(sSendfile)

        ' Failures in this clean-up are only reported through d_SendShow. The method carries on
        ' and still tries to open the file.
        Try
            If My.Computer.FileSystem.DirectoryExists(sPath) Then
                My.Computer.FileSystem.DeleteDirectory(sPath, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            My.Computer.FileSystem.CreateDirectory(sPath)

            If My.Computer.FileSystem.FileExists(sSendfile) Then
                My.Computer.FileSystem.DeleteFile(sSendfile)
            End If
        Catch ex As Exception
            If Not d_SendShow Is Nothing Then
                d_SendShow.Invoke("ERROR", ex.Message)
                If Not ex.InnerException Is Nothing Then
                    d_SendShow.Invoke("ERROR", ex.InnerException.Message)
                End If
            End If
        End Try

        With dTmcTab
            Dim sr As StreamWriter = Nothing
            Dim sIn As String = ""
            Dim sParam As String = ""
            Dim SendData As String = ""

            Dim sTmcFieldArr() As String
            sTmcFieldArr = sTmcField.Split(",")

            ' The writer is created outside the Try, so an error while opening the file reaches
            ' the caller as an exception instead of being reported through d_SendShow.
            ' Encoding.Default is the system ANSI code page.
            sr = New StreamWriter(sSendfile, False, System.Text.Encoding.Default)
            Try
                For Each sRow As DataRow In .Rows
                    sIn = ""
                    ' For a pair like "Yxq:days", the row's days column is read, and a DBNull cell
                    ' becomes an empty string. When the right-hand name is not a column, that text
                    ' itself becomes the value, so "Yxq:7" sets Yxq to "7" on every row. A pair
                    ' without ':' throws IndexOutOfRangeException, and the outer Catch turns it
                    ' into "False".
                    For Each sTmp As String In sTmcFieldArr
                        sParam = sTmp.Split(":")(0)
                        sKeyWord = sTmp.Split(":")(1)
                        ' The spgg conversion runs only for real column values. A literal value is
                        ' passed on unchanged.
                        If dTmcTab.Columns.Contains(sKeyWord) Then
                            sKeyWord = getParaValue(sParam, sRow.Item(sKeyWord).ToString)
                        End If
                        setMeValue(sParam, sKeyWord)
                        ' sIn gathers the mapped pairs only so the Catch can show them. It is
                        ' replaced by the formatted line before anything is written.
                        sIn = sIn & sParam & ":" & sKeyWord & ","
                    Next
                    If sIn.Trim.Length > 0 Then
                        sIn = Mid(sIn, 1, sIn.Length - 1)
                    End If
                    ' Applied after the row mapping, so its name:value pairs override column
                    ' values on every row.
                    setValueForStrRow(supdateConfig)

                    ' Set after both mappings, so Plu is always the 1-based row position whatever
                    ' any mapping assigned to it.
                    Plu = i.ToString
                    i = i + 1
                    '在此处写输出文件的工作
                    Select Case Dh_Type
                        Case E_DH_Type.TMBZ_5
                            sIn = MakeOnePluFileLine(5)
                        Case E_DH_Type.TMBZ_6
                            sIn = MakeOnePluFileLine(6)
                        Case E_DH_Type.TMA_07
                            sIn = MakeOnePluFileLine_07()
                    End Select

                    sr.WriteLine(sIn)
                Next
                MakeTmcTextFile = True
            Catch ex As Exception
                If Not d_SendShow Is Nothing Then
                    d_SendShow.Invoke("ERROR", ex.Message)
                    If Not ex.InnerException Is Nothing Then
                        d_SendShow.Invoke("ERROR", ex.InnerException.Message & vbCrLf & sIn)
                    End If
                End If
                MakeTmcTextFile = False
            Finally
                ' The writer is closed even when a row fails, so the lines written before the
                ' failure stay in the file.
                If Not sr Is Nothing Then
                    sr.Close()
                    sr.Dispose()
                End If
            End Try
        End With
    End Function
    ''' <summary>
    ''' 根据Mdbc不同的格式要求，生成不同的内容
    ''' </summary>
    Public Function MakeOnePluFileLine(ByVal nPriceVer As Integer) As String
        ' Field order is: Plu with width 4, Spno with width 6, price in hundredths with width
        ' nPriceVer, spgg 1, Yxq 3, tmbz 2, PiZhong 5, and Ts_Ext1 1 followed by a literal A. Then
        ' come the name followed by B, and the ingredient text. The name has no fixed width, so a
        ' name shorter than 9 characters shifts the B and everything after it.
        Dim sOut As String = ""
        sOut = sOut & TMC_Tools.autoBh(Plu, 4, "0", "Q")
        ' Right keeps the last 6 characters, so "1234567" becomes "234567". A shorter Spno is kept
        ' whole.
        sOut = sOut & TMC_Tools.autoBh(Right(Spno, 6), 6, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(getLsj, nPriceVer, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(spgg, 1, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Yxq, 3, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(tmbz, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(PiZhong, 5, "0", "Q")

        sOut = sOut & TMC_Tools.autoBh(Ts_Ext1, 1, "0", "Q") & "A"  '特殊处理标志1

        sOut = sOut & Mid(longmc1, 1, 9) & "B"

        sOut = sOut & Mid(PeiLiao, 1, 13)
        Return sOut
    End Function

    ''' <summary>
    ''' The line starts with Xy ("1P" unless mapped), then Plu 4, A, the last 7 characters of Spno,
    ''' price 6 and spgg 1. Three 2-wide Ts_Ext fields follow, each ending in A, then Yxq 3, Md 2,
    ''' BM 2, code13 13, PiZhong 5 and the discount block. The three names come last, each after
    ''' "##" and without padding.
    ''' </summary>
    Public Function MakeOnePluFileLine_07() As String
        Dim sOut As String = ""
        sOut = sOut & Xy
        sOut = sOut & TMC_Tools.autoBh(Plu, 4, "0", "Q")
        sOut = sOut & "A"
        sOut = sOut & TMC_Tools.autoBh(Right(Spno, 7), 7, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(getLsj, 6, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(spgg, 1, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Ts_Ext1, 2, "0", "Q") & "A"  '特殊处理1
        sOut = sOut & TMC_Tools.autoBh(Ts_Ext2, 2, "0", "Q") & "A"  '特殊处理2
        sOut = sOut & TMC_Tools.autoBh(Ts_Ext3, 2, "0", "Q") & "A"  '特殊处理3
        sOut = sOut & TMC_Tools.autoBh(Yxq, 3, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Md, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(BM, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(code13, 13, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(PiZhong, 5, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(is_discount, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_1_start, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_1_end, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_1_OK, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_2_start, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_2_end, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_2_OK, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_3_start, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_3_end, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_3_OK, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_4_start, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_4_end, 2, "0", "Q")
        sOut = sOut & TMC_Tools.autoBh(Time_4_OK, 2, "0", "Q")
        sOut = sOut & "##"
        sOut = sOut & Mid(longmc1, 1, 12)
        sOut = sOut & "##"
        sOut = sOut & Mid(longmc2, 1, 12)
        sOut = sOut & "##"
        sOut = sOut & Mid(longmc3, 1, 12)
        Return sOut
    End Function

    ''' <summary>
    ''' Parses "name:value,name:value", for example "Xy:2P,tmbz:13", and assigns each pair through
    ''' setMeValue. Nothing or "" returns at once, since VB compares Nothing equal to "". A value
    ''' containing ':' keeps only the part before the second colon. An item without ':', including
    ''' the empty item left by a trailing comma, throws IndexOutOfRangeException.
    ''' </summary>
    Private Sub setValueForStrRow(ByVal sStrRow As String)
        If sStrRow = "" Then Exit Sub

        Dim sArray() As String = sStrRow.Split(",")

        For nR = 0 To sArray.Count - 1
            Dim sParam() As String = sArray(nR).Split(":")
            setMeValue(sParam(0), sParam(1))
        Next
    End Sub

    ''' <summary>
    ''' Looks up a public instance property by name, ignoring case, so "plu" sets Plu, and names
    ''' matching no property are ignored. String properties get the text unchanged. Integer ones go
    ''' through Val, so spno_len given "12ab" becomes 12. A Double is first set with the CInt value
    ''' and then replaced by CDbl. Dh_Type is an enum and matches no branch, so it cannot be set
    ''' this way.
    ''' </summary>
    Private Sub setMeValue(ByVal sName As String, ByVal sValue As String)
        '动态修改属性
        Dim prop As System.Reflection.PropertyInfo
        Dim propT As Type
        prop = Me.GetType.GetProperty(sName, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.SetProperty Or System.Reflection.BindingFlags.IgnoreCase)
        If prop Is Nothing Then Exit Sub
        propT = prop.PropertyType
        If (propT Is GetType(Integer) Or propT Is GetType(Double) Or propT Is GetType(Byte) Or propT Is GetType(SByte)) Then prop.SetValue(Me, CInt(Val(sValue)), Nothing)
        If (propT Is GetType(Double)) Then prop.SetValue(Me, CDbl(Val(sValue)), Nothing)
        If (propT Is GetType(Byte)) Then prop.SetValue(Me, CByte(Val(sValue)), Nothing)
        If (propT Is GetType(SByte)) Then prop.SetValue(Me, CSByte(Val(sValue)), Nothing)
        If (propT Is GetType(String)) Then prop.SetValue(Me, sValue, Nothing)
    End Sub

    ''' <summary>
    ''' Only spgg is converted. Text containing ".计件", ".个" or ".件" gives "1", so "500g.件" gives "1"
    ''' and "500g" gives "0". Any other id, compared without regard to case, returns its value
    ''' unchanged.
    ''' </summary>
    Private Function getParaValue(ByVal sId As String, ByVal sValue As String) As String
        If UCase(sId) = UCase("spgg") Then
            If sValue.Contains(".计件") Or sValue.Contains(".个") Or sValue.Contains(".件") Then
                Return "1"
            Else
                Return "0"
            End If
        Else
            Return sValue
        End If
    End Function


#End Region

#Region "排序规则"
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements ITmc_Interface.Compare
    End Function
#End Region

#Region "生成热键文件"
    Public Function MakeHotKeyTextFile(ByVal dHotKeyTab As DataTable, ByVal sSendfile As String, ByVal sTmcField As String, ByVal d_SendShow As TMC_Tools.dd_SendShow) As String Implements ITmc_Interface.MakeHotKeyTextFile
        Return ""
    End Function
#End Region

#Region "下发热键文件到TMC"
    Public Sub sendHotKeyToTmc(ByVal dHotKeyFile As String, ByVal nKeyCount As Integer, ByVal sTmcIp As String, ByVal sTmcPort As String, ByVal d_SendShow As TMC_Tools.dd_SendShow) Implements ITmc_Interface.sendHotKeyToTmc
    End Sub
#End Region

#Region " 下发广告信息到TMC"
    Public Sub sendMessageToTmc(ByVal sMessageFile As String, ByVal sTmcIp As String, ByVal sTmcPort As String, ByVal d_SendShow As TMC_Tools.dd_SendShow) Implements ITmc_Interface.sendMessageToTmc
    End Sub
#End Region

#Region "发送到TMC"
    Public Sub sendToTmc(Optional ByVal dShowBox As Boolean = False, Optional ByVal dDelFile As Boolean = True) Implements ITmc_Interface.sendToTmc
    End Sub

    Public Sub sendToTmcOneFile(ByVal sFile As String, ByVal sTmcIp As String, ByVal sTmcPort As String, ByVal d_SendShow As TMC_Tools.dd_SendShow, Optional ByVal dShowPBar As Boolean = True) Implements ITmc_Interface.sendToTmcOneFile
    End Sub
#End Region

#Region "属性"
    Public Property sIpConfig As String Implements ITmc_Interface.sIpConfig
    Public Property spno_len As Integer Implements ITmc_Interface.spno_len
    Public Property sTmcPath As String Implements ITmc_Interface.sTmcPath
    ''' <summary>
    ''' Must be set before MakeTmcTextFile to take effect. It uses the name:value format parsed by
    ''' setValueForStrRow.
    ''' </summary>
    Public Property supdateConfig As String Implements ITmc_Interface.supdateConfig
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Plu is cleared only on the first call. Later calls just set the flag again.
        If Not Me.disposedValue Then
            If disposing Then
            End If

            Plu = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose, ITmc_Interface.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "构造函数"
    ''' <summary>
    ''' nMode 1 selects TMBZ_5 and 2 selects TMBZ_6. Both 3 and any other value select TMA_07.
    ''' </summary>
    Public Sub New(ByVal nMode As Integer)
        disposedValue = False
        Select Case nMode
            Case 1
                Dh_Type = E_DH_Type.TMBZ_5
            Case 2
                Dh_Type = E_DH_Type.TMBZ_6
            Case 3
                Dh_Type = E_DH_Type.TMA_07
            Case Else
                Dh_Type = E_DH_Type.TMA_07
        End Select
    End Sub
#End Region

End Class
