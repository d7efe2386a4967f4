' Stand-in for Microsoft SQL Server (see Program.vb): the TDS 7.4 wire format (MS-TDS) that Mono's
' System.Data.SqlClient speaks: packets, the values of the data types it sends and the tokens it reads.
Imports System.IO
Imports System.Text

''' <summary>TYPE_INFO of a column or parameter.</summary>
Public Class TypeInfo
    Public Tds As Byte, MaxLen As Integer, Prec As Byte, Scale As Byte, Collation As Byte()

    Public Shared Function Make(tds As Byte, Optional maxLen As Integer = 0, Optional prec As Byte = 0, Optional scale As Byte = 0) As TypeInfo
        Return New TypeInfo With {.Tds = tds, .MaxLen = maxLen, .Prec = prec, .Scale = scale, .Collation = TdsWire.DefaultCollation}
    End Function
    Public ReadOnly Property IsChar As Boolean
        Get
            Return Tds = &HA7 OrElse Tds = &HAF OrElse Tds = &HE7 OrElse Tds = &HEF OrElse Tds = &H23 OrElse Tds = &H63
        End Get
    End Property
    Public ReadOnly Property IsUnicode As Boolean
        Get
            Return Tds = &HE7 OrElse Tds = &HEF OrElse Tds = &H63
        End Get
    End Property
    ''' <summary>USHORT-length types (varchar, nvarchar, varbinary and their fixed forms).</summary>
    Public ReadOnly Property IsUShortLen As Boolean
        Get
            Return Tds = &HA7 OrElse Tds = &HAF OrElse Tds = &HE7 OrElse Tds = &HEF OrElse Tds = &HA5 OrElse Tds = &HAD
        End Get
    End Property
    Public ReadOnly Property IsLongLen As Boolean
        Get
            Return Tds = &H23 OrElse Tds = &H63 OrElse Tds = &H22
        End Get
    End Property
    Public ReadOnly Property IsPlp As Boolean
        Get
            Return IsUShortLen AndAlso MaxLen = &HFFFF
        End Get
    End Property
    ''' <summary>Fixed-length types carry no length in TYPE_INFO nor in the value.</summary>
    Public Shared Function FixedLen(tds As Byte) As Integer
        Select Case tds
            Case &H1F : Return 0
            Case &H30, &H32 : Return 1
            Case &H34 : Return 2
            Case &H38, &H3B, &H3A, &H7A : Return 4
            Case &H7F, &H3E, &H3D, &H3C : Return 8
        End Select
        Return -1
    End Function
    Public Function TextEncoding() As Encoding
        If IsUnicode Then Return System.Text.Encoding.Unicode
        Try
            Dim lcid As Integer = BitConverter.ToInt32(Collation, 0) And &HFFFFF
            Return System.Text.Encoding.GetEncoding(Globalization.CultureInfo.GetCultureInfo(lcid).TextInfo.ANSICodePage)
        Catch
            Return System.Text.Encoding.GetEncoding(936)
        End Try
    End Function
End Class

''' <summary>Reads a request payload.</summary>
Public Class TdsReader
    Public B As Byte(), Pos As Integer
    Public Sub New(b As Byte(), Optional pos As Integer = 0)
        Me.B = b : Me.Pos = pos
    End Sub
    Public Function U8() As Integer
        Pos += 1 : Return B(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return B(Pos - 2) Or (CInt(B(Pos - 1)) << 8)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(B, Pos - 4)
    End Function
    Public Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(B, Pos - 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(B, Pos, r, 0, n) : Pos += n : Return r
    End Function
    Public Function BVarchar() As String
        Dim n = U8() : Return Encoding.Unicode.GetString(Bytes(n * 2))
    End Function
    Public Sub SkipAllHeaders()
        If B.Length >= 4 Then Pos += BitConverter.ToInt32(B, Pos)
    End Sub

    Public Function ReadTypeInfo() As TypeInfo
        Dim t As New TypeInfo With {.Tds = CByte(U8())}
        Select Case t.Tds
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : t.MaxLen = U8()
            Case &H6A, &H6C : t.MaxLen = U8() : t.Prec = CByte(U8()) : t.Scale = CByte(U8())
            Case &HA7, &HAF, &HE7, &HEF : t.MaxLen = U16() : t.Collation = Bytes(5)
            Case &HA5, &HAD : t.MaxLen = U16()
            Case &H23, &H63 : t.MaxLen = I32() : t.Collation = Bytes(5)
            Case &H22 : t.MaxLen = I32()
            Case &H29, &H2A : t.Scale = CByte(U8())
            Case &H28
            Case Else
                t.MaxLen = TypeInfo.FixedLen(t.Tds)
                ' Types that no case here handles, such as xml, sql_variant or table-valued
                ' parameters, end up here and are refused with error 8009 in this stub, whereas
                ' SQL Server accepts them from SqlClient.
                If t.MaxLen < 0 Then Throw New TdsError(8009, "The stand-in does not take TDS type 0x" & Hex(t.Tds) & ".")
        End Select
        Return t
    End Function

    Public Function ReadValue(t As TypeInfo) As Object
        Dim data As Byte()
        If t.IsPlp Then
            If I64() = -1 Then Return DBNull.Value
            Dim ms As New MemoryStream
            Do
                Dim n = I32()
                If n = 0 Then Exit Do
                ms.Write(Bytes(n), 0, n)
            Loop
            data = ms.ToArray()
        ElseIf t.IsUShortLen Then
            Dim n = U16()
            If n = &HFFFF Then Return DBNull.Value
            data = Bytes(n)
        ElseIf t.IsLongLen Then
            Dim n = I32()
            If n = -1 Then Return DBNull.Value
            data = Bytes(n)
        ElseIf TypeInfo.FixedLen(t.Tds) >= 0 Then
            data = Bytes(TypeInfo.FixedLen(t.Tds))
            If t.Tds = &H1F Then Return DBNull.Value
        Else
            Dim n = U8()
            If n = 0 Then Return DBNull.Value
            data = Bytes(n)
        End If
        Return Decode(t, data)
    End Function

    Private Shared Function Decode(t As TypeInfo, d As Byte()) As Object
        Select Case t.Tds
            Case &H26, &H30, &H34, &H38, &H7F
                Select Case d.Length
                    Case 1 : Return CLng(d(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(d, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(d, 0))
                    Case Else : Return BitConverter.ToInt64(d, 0)
                End Select
            Case &H68, &H32 : Return CLng(If(d(0) <> 0, 1, 0))
            Case &H6D, &H3B, &H3E : Return If(d.Length = 4, CDbl(BitConverter.ToSingle(d, 0)), BitConverter.ToDouble(d, 0))
            Case &H6E, &H3C, &H7A
                If d.Length = 4 Then Return BitConverter.ToInt32(d, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(d, 0)) << 32) Or BitConverter.ToUInt32(d, 4)) / 10000D
            Case &H6F, &H3D, &H3A
                If d.Length = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, 4) * 10 / 3.0))
            Case &H6A, &H6C
                Dim m(11) As Byte
                Array.Copy(d, 1, m, 0, Math.Min(12, d.Length - 1))
                Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), d(0) = 0, t.Scale)
            Case &H24 : Return New Guid(d).ToString()
            Case &H28 : Return New DateTime(1, 1, 1).AddDays(d(0) Or (CInt(d(1)) << 8) Or (CInt(d(2)) << 16))
            Case &H2A, &H29
                Dim tl = If(t.Tds = &H2A, d.Length - 3, d.Length), units As Long = 0
                For i = tl - 1 To 0 Step -1
                    units = (units << 8) Or d(i)
                Next
                Dim time = TimeSpan.FromTicks(units * CLng(10 ^ (7 - t.Scale)))
                If t.Tds = &H29 Then Return time.ToString()
                Return New DateTime(1, 1, 1).AddDays(d(tl) Or (CInt(d(tl + 1)) << 8) Or (CInt(d(tl + 2)) << 16)).Add(time)
            Case &HA5, &HAD, &H22 : Return d
        End Select
        Return t.TextEncoding().GetString(d)
    End Function
End Class

''' <summary>A TDS error that the stand-in sends as an ERROR token.</summary>
Public Class TdsError
    Inherits Exception
    Public Number As Integer
    Public Sub New(number As Integer, msg As String)
        MyBase.New(msg) : Me.Number = number
    End Sub
End Class

''' <summary>Builds a response token stream.</summary>
Public Class TdsOut
    Public Ms As New MemoryStream
    Public Sub B(v As Integer)
        Ms.WriteByte(CByte(v And &HFF))
    End Sub
    Public Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub
    Public Sub I32(v As Integer)
        Raw(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        Raw(BitConverter.GetBytes(v))
    End Sub
    Public Sub Raw(b As Byte())
        Ms.Write(b, 0, b.Length)
    End Sub
    Public Sub BVarchar(s As String)
        B(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub
    ''' <summary>A token whose body starts with its USHORT length.</summary>
    Public Sub Token(tok As Integer, body As Action(Of TdsOut))
        Dim o As New TdsOut
        body(o)
        B(tok) : U16(CInt(o.Ms.Length)) : Raw(o.Ms.ToArray())
    End Sub
    Public Sub EnvString(type As Integer, newV As String, oldV As String)
        Token(&HE3, Sub(o)
                        o.B(type) : o.BVarchar(newV) : o.BVarchar(oldV)
                    End Sub)
    End Sub
    Public Sub EnvBytes(type As Integer, newV As Byte(), oldV As Byte())
        Token(&HE3, Sub(o)
                        o.B(type) : o.B(newV.Length) : o.Raw(newV) : o.B(oldV.Length) : o.Raw(oldV)
                    End Sub)
    End Sub
    Public Sub Done(tok As Integer, status As Integer, curCmd As Integer, count As Long)
        B(tok) : U16(status) : U16(curCmd) : I64(count)
    End Sub
    Public Sub [Error](number As Integer, msg As String)
        Token(&HAA, Sub(o)
                        o.I32(number) : o.B(1) : o.B(16)
                        o.U16(msg.Length) : o.Raw(Encoding.Unicode.GetBytes(msg))
                        ' The server name is always "SQLSTANDIN", the procedure name is always
                        ' empty and the line number is always 1, and every error is sent as class
                        ' 16, state 1. SQL Server instead reports its own name, the procedure, the
                        ' failing line and the real severity.
                        o.BVarchar("SQLSTANDIN") : o.BVarchar("") : o.I32(1)
                    End Sub)
    End Sub
    Public Sub ColMetadata(names As IList(Of String), types As IList(Of TypeInfo))
        B(&H81) : U16(names.Count)
        For i = 0 To names.Count - 1
            ' Every column gets user type 0 and the same flags, 0x9, so each is reported as
            ' nullable. SQL Server sets these flags from each column's own definition.
            I32(0) : U16(&H9) : WriteTypeInfo(types(i)) : BVarchar(If(names(i).Length > 128, names(i).Substring(0, 128), names(i)))
        Next
    End Sub
    Public Sub Row(types As IList(Of TypeInfo), values As Object())
        B(&HD1)
        For i = 0 To types.Count - 1
            Dim o As New TdsOut
            Try
                o.WriteValue(types(i), values(i))
            Catch
                o = New TdsOut : o.WriteValue(types(i), DBNull.Value)   ' a value SQLite holds that the column's type cannot carry
            End Try
            Raw(o.Ms.ToArray())
        Next
    End Sub
    Public Sub ReturnValue(ordinal As Integer, name As String, t As TypeInfo, v As Object)
        B(&HAC) : U16(ordinal) : BVarchar(name) : B(1) : I32(0) : U16(&H9) : WriteTypeInfo(t) : WriteValue(t, v)
    End Sub

    Public Sub WriteTypeInfo(t As TypeInfo)
        B(t.Tds)
        If t.IsUShortLen Then
            U16(t.MaxLen)
            If t.IsChar Then Raw(If(t.Collation, TdsWire.DefaultCollation))
        ElseIf t.IsLongLen Then
            I32(t.MaxLen)
            If t.IsChar Then Raw(If(t.Collation, TdsWire.DefaultCollation))
        ElseIf t.Tds = &H6A OrElse t.Tds = &H6C Then
            B(t.MaxLen) : B(t.Prec) : B(t.Scale)
        ElseIf t.Tds = &H29 OrElse t.Tds = &H2A Then
            B(t.Scale)
        ElseIf t.Tds <> &H28 AndAlso TypeInfo.FixedLen(t.Tds) < 0 Then
            B(t.MaxLen)
        End If
    End Sub

    Public Sub WriteValue(t As TypeInfo, v As Object)
        Dim isNull = v Is Nothing OrElse IsDBNull(v)
        If t.IsChar OrElse t.IsUShortLen OrElse t.IsLongLen Then
            Dim d As Byte() = Nothing
            If Not isNull Then d = If(TypeOf v Is Byte(), DirectCast(v, Byte()), t.TextEncoding().GetBytes(Conv.ToStr(v)))
            If t.IsPlp Then
                If isNull Then I64(-1) : Return
                I64(d.Length)
                If d.Length > 0 Then I32(d.Length) : Raw(d)
                I32(0)
            ElseIf t.IsLongLen Then
                If isNull Then I32(-1) : Return
                I32(d.Length) : Raw(d)
            Else
                If isNull Then U16(&HFFFF) : Return
                If d.Length > t.MaxLen Then ReDim Preserve d(t.MaxLen - 1)
                U16(d.Length) : Raw(d)
            End If
            Return
        End If
        If isNull Then B(0) : Return
        Select Case t.Tds
            Case &H26
                B(t.MaxLen)
                Dim n = Conv.ToLng(v)
                Select Case t.MaxLen
                    Case 1 : B(CInt(n))
                    Case 2 : U16(CInt(n))
                    Case 4 : I32(CInt(n))
                    Case Else : I64(n)
                End Select
            Case &H68 : B(1) : B(If(Conv.ToLng(v) <> 0, 1, 0))
            Case &H6D
                B(t.MaxLen)
                If t.MaxLen = 4 Then Raw(BitConverter.GetBytes(CSng(Conv.ToDbl(v)))) Else Raw(BitConverter.GetBytes(Conv.ToDbl(v)))
            Case &H6E
                Dim m = CLng(Decimal.Round(Conv.ToDec(v) * 10000D))
                B(t.MaxLen)
                If t.MaxLen = 4 Then I32(CInt(m)) Else I32(CInt(m >> 32)) : Raw(BitConverter.GetBytes(CUInt(m And &HFFFFFFFFL)))
            Case &H6F
                Dim d = Conv.ToDate(v), days = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                B(t.MaxLen)
                If t.MaxLen = 4 Then
                    U16(days) : U16(CInt(d.TimeOfDay.TotalMinutes))
                Else
                    I32(days) : I32(CInt(Math.Min(25919999, Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))))
                End If
            Case &H6A, &H6C
                Dim d = Decimal.Round(Conv.ToDec(v), t.Scale, MidpointRounding.AwayFromZero)
                Dim bits = Decimal.GetBits(Decimal.Truncate(Math.Abs(d) * CDec(10 ^ t.Scale)))
                Dim len = If(t.Prec <= 9, 5, If(t.Prec <= 19, 9, If(t.Prec <= 28, 13, 17)))
                B(len) : B(If(d < 0, 0, 1))
                Dim mag(15) As Byte
                For i = 0 To 2
                    Array.Copy(BitConverter.GetBytes(bits(i)), 0, mag, i * 4, 4)
                Next
                Ms.Write(mag, 0, len - 1)
            Case &H24 : B(16) : Raw(New Guid(Conv.ToStr(v)).ToByteArray())
            ' The date, time, datetime2 and datetimeoffset types can be read from requests by
            ' ReadValue but fall here when sent. This stub raises error 8009 for them, whereas SQL
            ' Server returns such values in rows and output parameters.
            Case Else : Throw New TdsError(8009, "The stand-in cannot send TDS type 0x" & Hex(t.Tds) & ".")
        End Select
    End Sub
End Class

''' <summary>Packets: a message is one or more packets with an 8-byte header.</summary>
Public Module TdsWire
    ''' <summary>Chinese_PRC_CI_AS: LCID 0x0804 (code page 936), case/kana/width insensitive.</summary>
    Public ReadOnly DefaultCollation As Byte() = {&H4, &H8, &HD0, &H0, &H0}

    Public Function ReadMessage(s As Stream, ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim ms As New MemoryStream, hdr(7) As Byte
        Do
            If Not ReadFull(s, hdr, 8) Then Return Nothing
            type = hdr(0) : status = status Or hdr(1)
            Dim len = (CInt(hdr(2)) << 8) Or hdr(3)
            Dim body(len - 9) As Byte
            If Not ReadFull(s, body, len - 8) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (hdr(1) And 1) = 1 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadFull(s As Stream, buf As Byte(), n As Integer) As Boolean
        Dim got = 0
        While got < n
            Dim r = s.Read(buf, got, n - got)
            If r <= 0 Then Return False
            got += r
        End While
        Return True
    End Function

    Public Sub SendMessage(s As Stream, payload As Byte(), packetSize As Integer)
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(packetSize - 8, payload.Length - pos)
            Dim last = pos + n >= payload.Length
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = CByte(If(last, 1, 0)) : p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And &HFF)
            ' Bytes 4 and 5 carry the SPID big-endian, so every connection in this stub reports
            ' SPID 51. SQL Server gives each session its own SPID.
            p(4) = 0 : p(5) = 51 : p(6) = CByte(id And &HFF) : p(7) = 0
            Array.Copy(payload, pos, p, 8, n)
            s.Write(p, 0, p.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub

    ''' <summary>PRELOGIN answer: version 15.0.2000, encryption not supported, no instance, no MARS.</summary>
    Public Function PreloginReply() As Byte()
        Dim o As New TdsOut
        Dim opts = {New Byte() {0, &HF, 0, 7, &HD0, 0, 0}, New Byte() {1, 2}, New Byte() {2, 0}, New Byte() {3}, New Byte() {4, 0}}
        Dim offset = opts.Length * 5 + 1
        For Each op In opts
            o.B(op(0)) : o.B(offset >> 8) : o.B(offset) : o.B(0) : o.B(op.Length - 1)
            offset += op.Length - 1
        Next
        o.B(&HFF)
        For Each op In opts
            o.Ms.Write(op, 1, op.Length - 1)
        Next
        Return o.Ms.ToArray()
    End Function

    ''' <summary>LOGIN7: returns the database named (or "") and the packet size asked for.</summary>
    Public Function ParseLogin(p As Byte(), ByRef packetSize As Integer) As String
        ' Only the packet size and the database name are read from LOGIN7, and every login
        ' succeeds. SQL Server also checks the user name and password and can reject the login.
        packetSize = BitConverter.ToInt32(p, 8)
        If packetSize < 512 OrElse packetSize > 32767 Then packetSize = 4096
        Dim off = BitConverter.ToUInt16(p, 68), len = BitConverter.ToUInt16(p, 70)
        Return Encoding.Unicode.GetString(p, off, len * 2)
    End Function

    Public Sub LoginReply(o As TdsOut, db As String, packetSize As Integer)
        o.EnvString(1, db, "master")
        o.EnvBytes(7, DefaultCollation, New Byte() {})
        ' The LOGINACK sends fixed values: interface 1, TDS version 7.4, the program name
        ' "Microsoft SQL Server" and version 15.0.2000, the same one PreloginReply sends. SQL
        ' Server reports its actual build.
        o.Token(&HAD, Sub(t)
                          t.B(1) : t.B(&H74) : t.B(0) : t.B(0) : t.B(4)
                          t.BVarchar("Microsoft SQL Server") : t.B(15) : t.B(0) : t.B(7) : t.B(&HD0)
                      End Sub)
        ' The old value in this ENVCHANGE is always "4096", whatever size the client had before.
        o.EnvString(4, packetSize.ToString(), "4096")
        o.Done(&HFD, 0, 0, 0)
    End Sub
End Module
