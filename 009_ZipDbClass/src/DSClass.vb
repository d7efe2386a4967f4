Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography


''' <summary>
''' Groups shared helpers that turn strings into keyed digit-letter codes and hashes, objects and
''' files into compressed or XML bytes, and any failure into a dated log entry via WriteError.
''' Object serialization comes in three layerings: plain BinaryFormatter bytes (the _NoZip methods),
''' BinaryFormatter inside a raw Deflate stream (ZipSerialize, ObjectToBytes, objectToFile and their
''' readers), and that Deflate output wrapped again in GZip (GZipObject and the UnGzip readers).
''' Each reader expects the layering of its matching writer.
''' </summary>
Public Class DSClass

    ''' <summary>
    ''' Encodes sStr under key oS in two passes. First, each character whose code is above 30, or
    ''' negative, is replaced by its decimal code text and added to a running sum, while lower codes
    ''' pass through; a check character Chr(65 + sum Mod 26) is appended. Then each digit is
    ''' replaced by a character from GetLetV2, chosen by the check character, its position and the
    ''' key's seek value. The check character is kept last so ReCdkeyV2 can rebuild the same
    ''' per-position keys.
    ''' </summary>
    Public Shared Function CdkeyV2(ByVal sStr As String, ByVal oS As String) As String
        '加密版本4
        Dim iLen As Long
        Dim iLoop As Long
        Dim Seek As Long
        Dim iNum As Long
        Dim sTmp As String
        Dim sChar As String
        Dim sReTmp As String
        Dim sAll As String
        Dim Okey As Long
        sReTmp = ""
        iNum = 0

        iLen = Len(sStr)



        Seek = DSClass.GetSeekV2(oS)   '由密钥得到
        For iLoop = 1 To iLen

            sTmp = Mid(sStr, iLoop, 1)
            ' Asc can return a negative number for a double-byte character under the system code
            ' page; such codes are spelled out as text like the others, their leading minus sign
            ' included.
            If Asc(sTmp) > 30 Or Asc(sTmp) < 0 Then
                iNum = iNum + Asc(sTmp)

                ' Trim turns the code into its decimal text; for "A" this appends "65" and adds 65
                ' to the sum.
                sReTmp = sReTmp & Trim(Asc(sTmp))

            Else
                sReTmp = sReTmp & sTmp
            End If
        Next


        ' Example: for sStr = "A" the sum is 65, and 65 Mod 26 = 13, so the check character is
        ' Chr(78) = "N" and sAll becomes "65N". A negative sum gives a negative remainder in VB,
        ' so the check character then lies below "A".
        iNum = iNum Mod 26

        sAll = sReTmp & Chr(65 + iNum)

        sChar = Mid(sAll, Len(sAll), 1)

        ' From here iNum is the check character's code, not the sum; ReCdkeyV2 reads the same
        ' value from the last character of the code, which is why both sides derive their
        ' per-position keys from it.
        iNum = Asc(sChar)

        ' iLen counts the check character too, which matches the Len of the finished code that
        ' ReCdkeyV2 uses in the same formula; the loop below stops one short, so the check
        ' character itself is not transformed.
        iLen = Len(sAll)

        sReTmp = ""

        For iLoop = 1 To iLen - 1
            sTmp = Mid(sAll, iLoop, 1)
            ' Characters at or below Chr(30) came through the first pass untouched and are copied
            ' unchanged, as is the minus sign, so only digits are mapped.
            If sTmp > Chr(30) Then

                If sTmp = "-" Then
                    sTmp = "-"
                Else
                    ' Okey only decides the direction, through its parity in GetLetV2. Example for
                    ' "65N" (iNum 78, iLen 3): position 1 gives (0 * 3) - 1 = -1, and -1 Mod 26
                    ' stays -1 in VB, so it is odd and steps backward; position 2 gives (0 * 3) -
                    ' 2 = -2, which is even and steps forward.
                    Okey = ((iNum Mod iLoop) * iLen) - (iLoop Mod 3)

                    Okey = Okey Mod 26

                    ' Replacing zero by the position makes the direction follow the position's
                    ' parity in that case; ReCdkeyV2 repeats the rule so both sides agree.
                    If Okey = 0 Then Okey = iLoop

                    ' The step count is Seek plus the digit's value: 0 to 408, since Seek is below
                    ' 400 and Val of a single digit character is that digit. GetLetV2 starts from
                    ' the check character's place in its ring.
                    sTmp = DSClass.GetLetV2(iNum - 65, Seek + Val(sTmp), Okey)

                End If
            End If
            sReTmp = sReTmp & sTmp


        Next

        ' The check character is appended in clear as the last character; ReCdkeyV2 depends on
        ' finding it there.
        sReTmp = sReTmp & sChar


        Return sReTmp


    End Function

    ''' <summary>
    ''' Walks a ring of 35 characters, "1" to "9" then "A" to "Z" (codes 49-57 and 65-90, skipping
    ''' "0" and 58-64). It starts at Chr(65 + |iNum|), moves iChar + 1 places, forward when Io is
    ''' even and backward when odd, and returns the character reached. Example: GetLetV2(13, 2, 2)
    ''' starts at "N" and steps forward three times to "Q"; GetLetV2(25, 1, 4) goes from "Z" to "1"
    ''' and then to "2".
    ''' </summary>
    Public Shared Function GetLetV2(ByVal iNum As Long, ByVal iChar As Long, ByVal Io As Long) As String
        Dim sTmp As String
        Dim LoopV, Loop2 As Long
        Dim iNumM65 As Long
        sTmp = ""

        ' IIf takes the absolute value; CdkeyV2 passes the check character's code less 65, which
        ' is 0 to 25 for a letter, so the walk starts on that letter.
        iNumM65 = 65 + IIf(iNum < 0, -iNum, iNum)
        Loop2 = iNumM65
        If Io Mod 2 = 0 Then

            Dim isign As String

            isign = "Y"
            LoopV = -1
            Do While isign = "Y"

                LoopV = LoopV + 1
                ' The exit flag is set during the step where LoopV equals iChar, and that step
                ' still moves, so the body runs iChar + 1 times.
                If LoopV = iChar Then isign = "N"

                Loop2 = Loop2 + 1
                ' Stepping past "Z" wraps to "1", and the first code after "9" jumps to "A", which
                ' keeps each step inside the ring.
                If Loop2 > 90 Then
                    Loop2 = 49
                    iNumM65 = 49
                Else
                    If Loop2 > 57 And Loop2 < 65 Then
                        Loop2 = 65
                        iNumM65 = 65
                    End If
                End If

                sTmp = Chr(Loop2)

            Loop
        Else


            Dim isign As String

            isign = "Y"
            LoopV = -1
            Do While isign = "Y"

                LoopV = LoopV + 1
                If LoopV = iChar Then isign = "N"

                Loop2 = Loop2 - 1
                ' This mirrors the forward wrap: stepping below "1" goes to "Z", and stepping just
                ' under "A" goes to "9".
                If Loop2 < 49 Then
                    Loop2 = 90
                    iNumM65 = 90
                Else
                    If Loop2 > 57 And Loop2 < 65 Then
                        Loop2 = 57
                        iNumM65 = 57
                    End If
                End If

                sTmp = Chr(Loop2)

            Loop

        End If


        Return sTmp

    End Function

    ''' <summary>
    ''' Inverse of GetLetV2 for one character. It walks the same ring from the same start, in the
    ''' direction given by Io's parity, and counts steps from 0. It stops at the first step whose
    ''' character equals sChar with the count at least Okey, then returns that count minus Okey as
    ''' text. ReCdkeyV2 passes the seek value as Okey, and because a character recurs every 35
    ''' steps, the first match at or after Seek is Seek plus the original digit. Example:
    ''' GetLetV2(13, 5, 2) gives "T", and ReGetLetV2(13, "T", 2, 3) matches at count 5 and returns
    ''' "2".
    ''' </summary>
    Public Shared Function ReGetLetV2(ByVal iNum As Long, ByVal sChar As String, ByVal Io As Long, ByVal Okey As Long) As String
        Dim sTmp As String
        Dim LoopV, Loop2 As Long
        Dim iNumM65 As Long
        Dim Oi As Long
        Dim iSignV As Long
        sTmp = ""
        iNumM65 = 65 + IIf(iNum < 0, -iNum, iNum)
        Loop2 = iNumM65
        iSignV = 1

        If Io Mod 2 = 0 Then

            Dim isign As String

            isign = "Y"
            LoopV = -1
            Do While isign = "Y"

                LoopV = LoopV + 1
                Loop2 = Loop2 + 1
                If LoopV = Okey Then
                    Oi = LoopV

                End If

                If Loop2 > 90 Then
                    Loop2 = 49
                    iNumM65 = 49
                    iSignV = iSignV + 1
                Else
                    If Loop2 > 57 And Loop2 < 65 Then
                        Loop2 = 65
                        iNumM65 = 65
                        iSignV = iSignV + 1
                    End If
                End If
                sTmp = Chr(Loop2)
                If sTmp = sChar Then
                    If LoopV >= Okey Then
                        isign = "N"
                    End If
                End If
                ' Hard stop after 100000 steps when sChar never appears in the ring, such as "0";
                ' the result is then 100001 minus Okey.
                If LoopV > 100000 Then
                    isign = "N"
                End If
            Loop

        Else

            Dim isign As String
            isign = "Y"
            LoopV = -1
            Do While isign = "Y"

                LoopV = LoopV + 1
                If LoopV = Okey Then
                    Oi = LoopV

                End If

                Loop2 = Loop2 - 1
                If Loop2 < 49 Then
                    Loop2 = 90
                    iNumM65 = 90
                Else
                    If Loop2 > 57 And Loop2 < 65 Then
                        Loop2 = 57
                        iNumM65 = 57
                    End If
                End If


                sTmp = Chr(Loop2)
                If sTmp = sChar Then
                    If LoopV >= Okey Then
                        isign = "N"
                    End If
                End If
                If LoopV > 100000 Then
                    isign = "N"
                End If

            Loop


        End If



        ' Str puts a leading space before a non-negative number, which Trim removes; the caller
        ' concatenates the result as digit text.
        Return Trim(Str(LoopV - Okey))


    End Function


    ''' <summary>
    ''' Decodes a CdkeyV2 result with the same key. The last character is the check character. Each
    ''' earlier character is turned back into its digit by ReGetLetV2, using the same per-position
    ''' direction rule. The resulting digit string is then split back into character codes.
    ''' </summary>
    Public Shared Function ReCdkeyV2(ByVal sStr As String, ByVal oS As String) As String
        Dim iLen As Long
        Dim iLoop As Long
        Dim iPos As Long
        Dim Seek As Long
        Dim iNum As Long
        Dim sTmp As String
        Dim sChar As String
        Dim sReTmp As String
        Dim sAll As String
        Dim Okey As Long
        sReTmp = ""
        Seek = DSClass.GetSeekV2(oS)   '由密钥得到

        sChar = Mid(sStr, Len(sStr), 1)

        iNum = Asc(sChar)

        ' Len of the whole code equals the iLen that CdkeyV2 used (its digit text plus the check
        ' character), so the Okey formula below gives the same value at each position.
        iLen = Len(sStr)
        For iLoop = 1 To iLen - 1

            sTmp = Mid(sStr, iLoop, 1)
            If sTmp > Chr(30) Then

                If sTmp = "-" Then
                    sTmp = "-"
                Else
                    Okey = ((iNum Mod iLoop) * iLen) - (iLoop Mod 3)

                    Okey = Okey Mod 26


                    If Okey = 0 Then Okey = iLoop

                    ' Here the position key lands in Io, which sets the direction, and Seek lands
                    ' in ReGetLetV2's threshold parameter, so the count returned is Seek + digit -
                    ' Seek, which is the original digit.
                    sTmp = DSClass.ReGetLetV2(iNum - 65, sTmp, Okey, Seek)

                End If
            End If
            sReTmp = sReTmp & sTmp


        Next

        sAll = ""
        sChar = ""
        iPos = 1
        iLen = Len(sReTmp)
        iLoop = 0
        Do While iPos <= iLen
            sTmp = Mid(sReTmp, iPos, 1)
            ' Control characters below Chr(30) were copied raw by CdkeyV2 and are taken one at a
            ' time.
            If sTmp < Chr(30) Then
                sAll = sAll & sTmp
                iPos = iPos + 1
            Else

                sTmp = Mid(sReTmp, iPos, 2)
                ' Code lengths are recovered from the first two digits. Above 30 means a two-digit
                ' code from 31 to 99 ("65" gives "A"). From 1 to 30 means a three-digit code from
                ' 100 to 255 ("123" gives "{"). Zero or less, as with a leading minus sign, means
                ' a six-character negative code.
                If Val(sTmp) <= 30 Then

                    If Val(sTmp) > 0 Then
                        sTmp = Mid(sReTmp, iPos, 3)
                        sAll = sAll & Chr(Val(sTmp))
                        iPos = iPos + 3
                    Else
                        sTmp = Mid(sReTmp, iPos, 6)
                        sAll = sAll & Chr(Val(sTmp))
                        iPos = iPos + 6
                    End If
                Else
                    sTmp = Mid(sReTmp, iPos, 2)
                    sAll = sAll & Chr(Val(sTmp))
                    iPos = iPos + 2
                End If

            End If
        Loop

        Return sAll


    End Function

    ''' <summary>
    ''' Folds the key into a value from 0 to 399. For each character it adds the digit value (0 for
    ''' non-digits), the character code, the key length and the 1-based index. Example: "AB" gives
    ''' (0+65+2+1) + (0+66+2+2) = 138, and "12" gives (1+49+2+1) + (2+50+2+2) = 109. An empty key
    ''' gives 0.
    ''' </summary>
    Public Shared Function GetSeekV2(ByVal oS As String) As Long  'Version 4
        Dim iList As Integer
        Dim i As Integer
        Dim Seek As Long
        Dim sTmp As String
        Seek = 0

        iList = Len(oS)

        For i = 1 To iList
            sTmp = Mid(oS, i, 1)

            Seek = (Seek + Val(sTmp) + Asc(sTmp) + iList + i)  'i is index

        Next


        ' A negative total, which is possible when Asc returns negative codes, is flipped before
        ' the Mod so the result stays in 0 to 399.
        If Seek < 0 Then
            Seek = -Seek
        End If
        Seek = Seek Mod 400
        Return Seek

    End Function

    ''' <summary>
    ''' Returns the lowercase hexadecimal MD5 of the string's ASCII bytes, 32 characters long;
    ''' characters outside ASCII become "?" before hashing.
    ''' </summary>
    Public Shared Function getMD5Hash(ByVal strToHash As String) As String
        'version 2.1
        Dim md5Obj As New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim bytesToHash() As Byte = System.Text.Encoding.ASCII.GetBytes(strToHash)

        bytesToHash = md5Obj.ComputeHash(bytesToHash)

        Dim strResult As String = ""

        For Each b As Byte In bytesToHash
            strResult = strResult & b.ToString("x2")
        Next

        Return strResult
    End Function
    Public Shared Function getMD5HashEay(ByVal strToHash As String) As String
        '使用易语言的结果  Version 3

        Dim md5Obj As New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim bytesToHash() As Byte = System.Text.Encoding.ASCII.GetBytes(strToHash)

        bytesToHash = md5Obj.ComputeHash(bytesToHash)

        Dim strResult As String = ""

        For Each b As Byte In bytesToHash
            ' Each byte is formatted with five lowercase hex digits, so a byte 0x3F becomes
            ' "0003f" and the whole result is 80 characters long.
            strResult = strResult & b.ToString("x5")
        Next

        Return strResult
    End Function
    ''' <summary>
    ''' Starting from 0, multiplies the running value by 33 and adds each UTF-16 code unit; an empty
    ''' string gives 0. Example: "ab" gives 0*33+97 = 97, then 97*33+98 = 3299. The UInt64 value is
    ''' converted to Integer on return.
    ''' </summary>
    Public Shared Function getStringHash(ByVal s As String) As Integer
        'Version 1 使用的密码获得函数

        Dim hash As UInt64 = 0

        Dim str As String = s
        For i As Integer = 0 To Len(str) - 1
            hash = hash * 33 + AscW(str(i))
        Next
        Return hash
    End Function
    ''' <summary>
    ''' Adds 73737 times each character code to 7373789, shifts right by 10 bits and returns the
    ''' decimal text. The sum ignores order, so anagrams give the same result. Example: "A" gives
    ''' 7373789 + 65*73737 = 12166694, and 12166694 &gt;&gt; 10 = 11881.
    ''' </summary>
    Public Shared Function getMeHash(ByVal sString As String) As String
        Dim sResult As String = ""
        Dim AllCode() As Char = sString.ToCharArray
        Dim iReCode As UInt64 = 7373789
        ' Blank or whitespace-only input returns this fixed text before any arithmetic.
        If sString.Trim = "" Then Return "2235186"


        For Each c In AllCode
            iReCode = iReCode + AscW(c) * 73737
        Next

        iReCode = iReCode >> 10
        sResult = iReCode.ToString

        Return sResult

    End Function

    ''' <summary>
    ''' Returns the uppercase hex MD5 of the file contents, or an empty string when the file does
    ''' not exist. The stream is opened read-only with read sharing and closed in Finally, and any
    ''' error is rethrown to the caller.
    ''' </summary>
    Public Shared Function getMd5FromFile(ByVal file As String) As String
        If Not My.Computer.FileSystem.FileExists(file) Then Return ""
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim fs As New System.IO.FileStream(file, IO.FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
        Try
            Dim hash() As Byte
            Dim hex As Text.StringBuilder
            Dim c As Byte
            'create the hash value from the file
            md5.ComputeHash(fs)
            'get the hash value
            hash = md5.Hash
            'loop through each byte in the hash and format each one as a hexadecimal string
            hex = New Text.StringBuilder
            For Each c In hash
                hex.Append(String.Format("{0:X2}", c))
            Next
            'return the hexadecimal string
            Return hex.ToString
        Catch ex As Exception
            'throw the caught exception
            Throw ex
        Finally
            'cleanup
            fs.Close()
            fs.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the whole file as a byte array, or Nothing when it is missing; other errors are
    ''' rethrown. A zero-length file gives an empty array, because ReDim with upper bound -1 makes
    ''' no elements.
    ''' </summary>
    Public Shared Function FileToByte(ByVal sFile As String) As Byte()
        Dim IOStream As System.IO.FileStream
        Dim ByteResult() As Byte

        If Not My.Computer.FileSystem.FileExists(sFile) Then Return Nothing


        IOStream = Nothing
        Try
            ' FileMode.Open without an access argument opens the file for reading and writing, so
            ' a file the process may not write raises an error here.
            IOStream = New System.IO.FileStream(sFile, System.IO.FileMode.Open)

            ReDim ByteResult(IOStream.Length - 1)

            IOStream.Read(ByteResult, 0, IOStream.Length)
            Return ByteResult

        Catch ex As Exception
            Throw ex

        Finally
            If Not IOStream Is Nothing Then
                IOStream.Close()
                IOStream.Dispose()
                IOStream = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Appends the bytes to sFile, creating the file if it is missing, and returns True; an error
    ''' is rethrown rather than turned into False.
    ''' </summary>
    Public Shared Function ByteToFile(ByVal oByte As Byte(), ByVal sFile As String) As Boolean
        Dim IOStream As System.IO.FileStream
        ByteToFile = False
        IOStream = Nothing
        Try
            IOStream = New System.IO.FileStream(sFile, System.IO.FileMode.Append)

            IOStream.Write(oByte, 0, oByte.Length)
            ByteToFile = True

        Catch ex As Exception
            Throw ex

        Finally
            If Not IOStream Is Nothing Then
                IOStream.Close()
                IOStream.Dispose()
                IOStream = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the archiver executable from the WinRar folder under the application base and returns
    ''' "N" when it is absent. Otherwise it waits for the process to end and returns "Y" without
    ''' checking the exit code, so "Y" only means the archiver ran.
    ''' </summary>
    Public Shared Function RarFile(ByVal sZipFile As String, ByVal sPathFile As String) As String '如 RarFile("c:\1.zip","c:\*.*") 或者 RarFile("c:\1.zip","c:\1.txt")
        Dim p As Process = Nothing
        Dim psi As New ProcessStartInfo
        Dim sRAR As String

        sRAR = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\WinRar\WinRAR.exe"
        If Not File.Exists(sRAR) Then
            Return "N"
        End If

        psi.FileName = sRAR
        ' Any existing archive is deleted first, so the update command builds a new archive
        ' instead of adding to the old one.
        If File.Exists(sZipFile) Then Kill(sZipFile)
        psi.Arguments = " u -r -EP1 """ & sZipFile & """ """ & sPathFile & """"
        psi.CreateNoWindow = False
        psi.WindowStyle = ProcessWindowStyle.Hidden
        p = Process.Start(psi)
        ' WaitForExit blocks the caller until the archiver finishes, with no timeout.
        p.WaitForExit()
        If Not psi Is Nothing Then psi = Nothing
        If Not p Is Nothing Then
            p.Close()
            p.Dispose()
            p = Nothing
        End If
        If Not psi Is Nothing Then psi = Nothing
        If Not p Is Nothing Then
            p.Close()
            p.Dispose()
            p = Nothing
        End If
        Return "Y"

    End Function

    ''' <summary>
    ''' Extracts sZipFile into sPath with the same archiver. "N" means the executable or the archive
    ''' is missing, and "Y" only means that the process ran to its end.
    ''' </summary>
    Public Shared Function UnRarFile(ByVal sZipFile As String, ByVal sPath As String) As String
        Dim p As Process = Nothing
        Dim psi As New ProcessStartInfo
        Dim sRAR As String
        sRAR = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\WinRar\WinRAR.exe"
        If sRAR = "" Then Return "N"  '没有输入Rar的路径，返回N

        '=====不存在可执行的Rar文件，返回 "N"
        If Not File.Exists(sRAR) Then Return "N"

        '=====不存在压缩文件，返回 "N"
        If Not File.Exists(sZipFile) Then Return "N"

        psi.FileName = sRAR
        ' Both paths are wrapped in quotes, so names with spaces reach the archiver as single
        ' arguments.
        psi.Arguments = " x """ & sZipFile & """ """ & sPath & """ -r -y"
        psi.CreateNoWindow = False
        psi.WindowStyle = ProcessWindowStyle.Hidden
        p = Process.Start(psi)
        p.WaitForExit()

        If Not psi Is Nothing Then psi = Nothing
        If Not p Is Nothing Then
            p.Close()
            p.Dispose()
            p = Nothing
        End If
        If Not psi Is Nothing Then psi = Nothing
        If Not p Is Nothing Then
            p.Close()
            p.Dispose()
            p = Nothing
        End If
        Return "Y"
    End Function

#Region "记录系统错误日志"
    ''' <summary>
    ''' Writes one line to a per-day log file in a folder named yyyyMMdd on drive C, creating the
    ''' folder first. Mode "APP" appends, and any other mode replaces that day's file. Failures go
    ''' to WriteError, which logs under the application folder instead, so a broken log path here
    ''' cannot recurse.
    ''' </summary>
    Public Shared Sub WriteFile(ByVal sString As String, Optional ByVal sMode As String = "APP")
        Dim spath As String
        Dim sw As System.IO.StreamWriter = Nothing
        spath = ""
        Try
            spath = "c:\Microcode\ErrLog\" & Format(Date.Now, "yyyyMMdd") & "\" & Format(Date.Now, "yyyyMMdd") & ".Log"
            If Not Directory.Exists("c:\Microcode\ErrLog\" & Format(Date.Now, "yyyyMMdd")) Then Directory.CreateDirectory("c:\Microcode\ErrLog\" & Format(Date.Now, "yyyyMMdd"))

            If sMode = "APP" Then
                sw = New System.IO.StreamWriter(spath, True, System.Text.Encoding.Default)
            Else
                sw = New System.IO.StreamWriter(spath, False, System.Text.Encoding.Default)

            End If

            sw.WriteLine(sString)
        Catch ex As Exception
            Call DSClass.WriteError(ex, "【WriteFile】" & spath)


        Finally

            If Not sw Is Nothing Then
                sw.Close()
                sw.Dispose()
                sw = Nothing
            End If

        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Produces plain BinaryFormatter bytes with no compression, so the object graph must be
    ''' serializable. Errors are logged and give Nothing, and BytesToObject_NoZip reverses the
    ''' result.
    ''' </summary>
    Public Shared Function objectToBytes_NoZip(ByVal objObject As Object) As Byte()
        Dim BinSer As BinaryFormatter = New BinaryFormatter()
        Dim DZipBM As MemoryStream = New MemoryStream()
        Dim Bigaing As Byte()

        Try
            BinSer.Serialize(DZipBM, objObject)

            Bigaing = DZipBM.ToArray()
            objectToBytes_NoZip = Bigaing
        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
            DZipBM.Close()
        End Try

    End Function

    ''' <summary>
    ''' Deserializes bytes from objectToBytes_NoZip; bad data is logged and returns Nothing. A
    ''' Nothing array fails in the MemoryStream constructor before the Try and reaches the caller.
    ''' </summary>
    Public Shared Function BytesToObject_NoZip(ByVal Gzd As Byte()) As Object
        Dim A_O_mstream As MemoryStream
        A_O_mstream = New MemoryStream(Gzd)

        Try

            Dim r_BinFormat As New BinaryFormatter
            Return r_BinFormat.Deserialize(A_O_mstream)

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
            If Not A_O_mstream Is Nothing Then A_O_mstream.Close()
        End Try


    End Function

    ''' <summary>
    ''' Writes uncompressed BinaryFormatter output to FileName, replacing any existing file;
    ''' FileToObject_NoZip reads it back. The file is opened before the Try, so an open failure
    ''' propagates instead of returning False.
    ''' </summary>
    Public Shared Function objectToFile_NoZip(ByVal objObject As Object, ByVal FileName As String) As Boolean
        Dim mstream As New FileStream(FileName, FileMode.Create)
        Dim BinSer As BinaryFormatter

        Try
            BinSer = New BinaryFormatter()

            BinSer.Serialize(mstream, objObject)


            mstream.Close()
            Return True

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return False
        Finally
            mstream.Close()
        End Try

    End Function

    ''' <summary>
    ''' Reads an object written by objectToFile_NoZip, opening the file read-only with read sharing;
    ''' a missing file or a deserialization error gives Nothing.
    ''' </summary>
    Public Shared Function FileToObject_NoZip(ByVal sFileName As String) As Object


        If Not My.Computer.FileSystem.FileExists(sFileName) Then Return Nothing

        Dim ioStream As FileStream = New FileStream(sFileName, FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)

        Dim memStream As MemoryStream = Nothing
        Try

            Dim r_BinFormat As New BinaryFormatter

            Return r_BinFormat.Deserialize(ioStream)

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
            If Not memStream Is Nothing Then
                memStream.Close()
                memStream.Dispose()
            End If
            If Not ioStream Is Nothing Then
                ioStream.Close()
                ioStream.Dispose()
            End If

        End Try
    End Function

    ''' <summary>Serializes an object to a file. Compresses the object.</summary>
    ''' <param name="objObject">Object to serialize.</param>
    ''' <param name="FileName">File the object will be serialized to.</param>
    Public Shared Function ZipSerialize(ByRef objObject As Object, ByVal FileName As String) As Boolean

        Dim Filestr As FileStream = Nothing
        Dim BinSer As BinaryFormatter
        Dim DefCompStrem As DeflateStream

        ' Writes BinaryFormatter output through a raw Deflate stream, with no GZip header, into
        ' FileName and replaces any existing file; DeSerialize(FileStream) and FileToObject read
        ' this format.
        Try
            Filestr = New FileStream(FileName, FileMode.Create)
            BinSer = New BinaryFormatter()
            DefCompStrem = New DeflateStream(Filestr, CompressionMode.Compress)
            DefCompStrem.BaseStream.Seek(0, SeekOrigin.Begin)
            BinSer.Serialize(DefCompStrem, objObject)
            DefCompStrem.Flush()
            ' Closing the Deflate stream writes its final block and, since it owns the file
            ' stream, also closes the file.
            DefCompStrem.Close()
            Filestr.Close()
            Return True
        Catch ex As Exception
            If Filestr IsNot Nothing Then Filestr.Close()
            Call DSClass.WriteError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' In-memory version: returns a MemoryStream holding the Deflate-compressed BinaryFormatter
    ''' bytes, positioned at its end, so readers use ToArray or seek to 0 first. Errors are shown in
    ''' message boxes, logged, and return Nothing.
    ''' </summary>
    Public Shared Function ZipSerialize(ByRef objObject As Object) As MemoryStream

        Dim MemStrem As MemoryStream
        Dim BinSer As BinaryFormatter
        Dim DefCompStrem As DeflateStream

        Try

            MemStrem = New MemoryStream
            BinSer = New BinaryFormatter()
            ' leaveOpen True keeps MemStrem usable after the Deflate stream is closed; closing the
            ' Deflate stream is what flushes the last compressed block into it.
            DefCompStrem = New DeflateStream(MemStrem, CompressionMode.Compress, True)
            DefCompStrem.BaseStream.Seek(0, SeekOrigin.Begin)
            BinSer.Serialize(DefCompStrem, objObject)
            DefCompStrem.Flush()
            DefCompStrem.Close()
            Return MemStrem
        Catch ex As Exception
            MsgBox(ex.Message)
            If Not ex.InnerException Is Nothing Then MsgBox(ex.InnerException.Message)
            Call DSClass.WriteError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' GZip-compresses the contents of oMemStrem into a new MemoryStream and closes the input. The
    ''' result is left at its end position; M_UnGzipObjectFromStream reads it through ToArray, so
    ''' the position does not matter there.
    ''' </summary>
    Private Shared Function M_GZipObjectToStream(ByVal oMemStrem As MemoryStream) As Stream
        '将 MemoryStream 对象转换为一字节数组
        Dim b1 As Byte() = oMemStrem.ToArray
        ' 获取字节数组的长度
        Dim length As Integer = b1.Length

        Dim oRMemStrem As New MemoryStream
        Dim gzWritter As New System.IO.Compression.GZipStream(oRMemStrem, IO.Compression.CompressionMode.Compress, True)
        ' 将字节数组写入 GZipStream （这个过程中自动被压缩）
        gzWritter.Write(b1, 0, length)
        ' 必须先关闭此对象，否则有些数据流不会被写入
        gzWritter.Close()
        oMemStrem.Close()
        Return oRMemStrem
    End Function
    ''' <summary>
    ''' Byte-array version of the GZip step: compresses the contents of oMemStrem and returns the
    ''' GZip bytes.
    ''' </summary>
    Private Shared Function M_GZipObject(ByVal oMemStrem As MemoryStream) As Byte()
        Dim b1 As Byte() = Nothing
        Dim length As Integer
        Dim result As Byte() = Nothing
        b1 = oMemStrem.ToArray
        ' 获取字节数组的长度
        length = b1.Length


        Dim oRMemStrem As New MemoryStream
        Dim gzWritter As New System.IO.Compression.GZipStream(oRMemStrem, IO.Compression.CompressionMode.Compress, True)
        ' 将字节数组写入 GZipStream （这个过程中自动被压缩）
        gzWritter.Write(b1, 0, length)
        ' 必须先关闭此对象，否则有些数据流不会被写入
        gzWritter.Close()
        oMemStrem.Close()
        ' MemoryStream.ToArray still returns the data after Close, so reading the output after
        ' closing it works.
        oRMemStrem.Close()
        result = oRMemStrem.ToArray
        Return result

    End Function
    ''' <summary>
    ''' Writes the GZip bytes of oMemStrem to sFileName, replacing the file, and returns True; write
    ''' errors are logged and give False.
    ''' </summary>
    Private Shared Function M_GZipObject(ByVal oMemStrem As MemoryStream, ByVal sFileName As String) As Boolean
        Dim FileStr As FileStream
        Dim result As Byte()
        result = M_GZipObject(oMemStrem)
        FileStr = New FileStream(sFileName, FileMode.Create)
        Try
            FileStr.Write(result, 0, result.Length)
            FileStr.Close()
            FileStr.Dispose()
            M_GZipObject = True
        Catch ex As Exception
            FileStr.Close()
            FileStr.Dispose()
            Call DSClass.WriteError(ex)
            Return False
        End Try
    End Function

    ''' <summary>Serializes an object to a stream. Compresses the object.</summary>
    ''' <param name="oObj">Object to serialize.</param>
    Public Shared Function GZipObjectToStream(ByVal oObj As Object) As Stream

        Dim memStream As MemoryStream

        ' The data passes through BinaryFormatter into Deflate (ZipSerialize) and is then wrapped
        ' in GZip (M_GZipObjectToStream). UnGzipObjectFromStream undoes both layers. The stream
        ' returned is positioned at its end.
        memStream = ZipSerialize(oObj)
        GZipObjectToStream = M_GZipObjectToStream(memStream)

        memStream.Dispose()

    End Function

    ''' <summary>
    ''' Applies the same two layers as GZipObjectToStream but returns bytes, which UnGzipObject
    ''' reads back.
    ''' </summary>
    Public Shared Function GZipObject(ByVal oObj As Object) As Byte()

        Dim memStream As MemoryStream

        memStream = ZipSerialize(oObj)
        GZipObject = M_GZipObject(memStream)

        memStream.Dispose()

    End Function

    ''' <summary>
    ''' GZip-compresses a file's raw bytes with no serialization. The read happens before the Try,
    ''' so a missing file throws to the caller, while compression errors give Nothing.
    ''' </summary>
    Public Shared Function GZipFile(ByVal sFileName) As Byte()
        Dim sAllFile As String
        Dim bData As Byte()
        sAllFile = Path.GetFileName(sFileName)
        bData = File.ReadAllBytes(sFileName)
        GZipFile = Nothing
        Try
            GZipFile = ConvertToByteArray(bData)
            Return GZipFile
        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing

        Finally
            If Not bData Is Nothing Then bData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' GZips source into memory and copies the result out. Disposing the GZip stream before reading
    ''' writes its trailer, and leaveOpen True keeps buff readable afterwards.
    ''' </summary>
    Private Shared Function ConvertToByteArray(ByVal source As Byte()) As Byte()

        Dim destination As Byte()

        ' Write the GZipStream
        Dim buff As New MemoryStream
        Dim gzip As New GZipStream(buff, _
                           CompressionMode.Compress, True)

        gzip.Write(source, 0, source.Length)

        gzip.Dispose()

        buff.Position = 0

        ' ReDim with upper bound buff.Length makes buff.Length + 1 elements, so the result is the
        ' GZip data plus one trailing zero byte. UnZipFile and DecompressFile rely on this: the
        ' four bytes they read at Length - 5 are then the last four of the GZip data, the
        ' uncompressed length stored in its trailer.
        ReDim destination(buff.Length)
        buff.Read(destination, 0, destination.Length)

        buff.Dispose()

        Return destination
    End Function

    ''' <summary>
    ''' Compresses sFileName into sToFileName through GZipFile; any failure, a missing source
    ''' included, is logged and returns False.
    ''' </summary>
    Public Shared Function GZipFileToFile(ByVal sFileName As String, ByVal sToFileName As String) As Boolean

        Dim bData As Byte() = Nothing
        Try
            bData = GZipFile(sFileName)
            File.WriteAllBytes(sToFileName, bData)
            Return True

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return False
        Finally
            If Not bData Is Nothing Then bData = Nothing
        End Try

    End Function

    ''' <summary>Unzips a file that was zipped by GZipFile</summary>
    Public Shared Function UnZipFile(ByVal sFileName As String) As Byte()

        ' Turns output from GZipFile or CompressFile back into the original bytes, or returns
        ' Nothing on any error.
        Dim memStream As MemoryStream = Nothing
        Dim gzStream As GZipStream = Nothing
        Dim destination As Byte() = Nothing
        Dim buffer As Byte() = New Byte(3) {}

        Try
            memStream = New MemoryStream(File.ReadAllBytes(sFileName))
            gzStream = New GZipStream(memStream, CompressionMode.Decompress)
            ' Reads the expected output size from four bytes starting five from the end, which
            ' matches the one-byte tail that ConvertToByteArray leaves. The position is then reset
            ' to 0 before the GZip stream reads. Example: a 100-byte file gives the size from
            ' bytes 95 to 98.
            memStream.Position = memStream.Length - 5

            memStream.Read(buffer, 0, 4)

            Dim sizeData As Integer = BitConverter.ToInt32(buffer, 0)

            memStream.Position = 0

            ReDim destination(0 To sizeData - 1)

            Dim iRead As Integer = 0
            ' GZipStream.Read can return fewer bytes than asked for, so reads repeat until the
            ' expected size is filled or the stream ends.
            Do While iRead < sizeData
                Dim n As Integer = gzStream.Read(destination, iRead, sizeData - iRead)
                If n <= 0 Then Exit Do
                iRead += n
            Loop

            Return destination
        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
            If memStream IsNot Nothing Then
                memStream.Close()
                memStream.Dispose()
                memStream = Nothing
            End If
            If gzStream IsNot Nothing Then
                gzStream.Close()
                gzStream.Dispose()
                gzStream = Nothing
            End If
        End Try

    End Function

    ''' <summary>Extracts GZip to file from a file</summary>
    Public Shared Function DecompressFile(ByRef inputFileName As String, ByRef destFileName As String, ByRef destDirectory As String) As Boolean

        ' Decodes exactly as UnZipFile does, then writes the bytes to destDirectory\destFileName
        ' and returns True, or logs and returns False; the ByRef arguments are not changed.
        Try

            Dim buffer As Byte()
            Dim destination As Byte()

            Dim memStream As New MemoryStream(File.ReadAllBytes(inputFileName))
            Dim gzStream As New GZipStream(memStream, CompressionMode.Decompress)

            buffer = New Byte(3) {}

            memStream.Position = memStream.Length - 5

            memStream.Read(buffer, 0, 4)

            Dim sizeData As Integer = BitConverter.ToInt32(buffer, 0)

            memStream.Position = 0

            ReDim destination(0 To sizeData - 1)

            Dim iRead As Integer = 0
            Do While iRead < sizeData
                Dim n As Integer = gzStream.Read(destination, iRead, sizeData - iRead)
                If n <= 0 Then Exit Do
                iRead += n
            Loop

            gzStream.Dispose()
            memStream.Dispose()

            File.WriteAllBytes(destDirectory & "\" & destFileName, destination)
            Return True
        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return False
        End Try
    End Function

    ''' <summary>解压压缩文件 (使用UnZip解压缩)</summary>
    ''' <param name="sZipFileName">压缩后文件名</param>
    ''' <param name="sFileName">要输出的解压后文件名</param>
    Public Shared Function UnZipFileToFile(ByVal sZipFileName As String, ByVal sFileName As String) As Boolean


        ' A Nothing result from UnZipFile covers every decode error and becomes False here without
        ' a second log entry.
        Dim bData As Byte() = UnZipFile(sZipFileName)
        If bData Is Nothing Then Return False
        Try


            File.WriteAllBytes(sFileName, bData)
            Return True

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return False

        End Try

    End Function



    ''' <summary>Serializes an object to file. Compresses the object.</summary>
    ''' <param name="oObj">Object to serialize.</param>
    ''' <param name="sFileName">File the object will be serialized to.</param>
    Public Shared Function GZipObjectToFile(ByVal oObj As Object, ByVal sFileName As String) As Boolean
        Dim memStream As MemoryStream = Nothing
        Dim bRes As Boolean = False
        Try
            ' Deletes any existing file, then writes Deflate-inside-GZip bytes through
            ' M_GZipObject; UnGzipObjectFromFile reads the result. If serialization fails, the
            ' Nothing stream raises inside M_GZipObject and ends up here as False.
            If File.Exists(sFileName) Then Kill(sFileName)
            memStream = ZipSerialize(oObj)

            bRes = M_GZipObject(memStream, sFileName)

            memStream.Dispose()
            Return bRes
        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return False
        End Try
    End Function

    ''' <summary>Deserializes an object from bytes made by GZipObject. Uncompresses the object.</summary>
    ''' <param name="Gzd">Compressed bytes.</param>
    ''' <returns>Deserialized Object</returns>
    Public Shared Function UnGzipObject(ByVal Gzd As Byte()) As Object
        Return M_UnGzipObject(Gzd)
    End Function
    Public Shared Function UnGzipObjectFromStream(ByVal oStream As Stream) As Object
        Return M_UnGzipObjectFromStream(oStream)
    End Function

    ''' <summary>
    ''' A missing file gives Nothing; otherwise the file must hold Deflate-inside-GZip bytes such as
    ''' GZipObjectToFile writes.
    ''' </summary>
    Public Shared Function UnGzipObjectFromFile(ByVal sFileName As String) As Object

        If Not File.Exists(sFileName) Then Return Nothing

        Return M_UnGzipObject(sFileName)

    End Function

    ''' <summary>
    ''' Accepts only a MemoryStream; DirectCast fails otherwise and the error path returns Nothing.
    ''' It copies the bytes, GZip-decompresses them in 4097-byte chunks until Read returns 0, and
    ''' hands the result to DeSerialize for the inner Deflate and BinaryFormatter layers. On success
    ''' it disposes the caller's stream, so the caller must not reuse it.
    ''' </summary>
    Private Shared Function M_UnGzipObjectFromStream(ByVal oStream As Stream) As Object
        ' Decompress
        Try
            Dim buffer As Byte()
            Dim size As Integer

            Dim r_memStream As New MemoryStream
            r_memStream.Write(DirectCast(oStream, MemoryStream).ToArray, 0, oStream.Length)
            r_memStream.Position = 0
            Dim r_gzStream As New GZipStream(r_memStream, CompressionMode.Decompress, False)
            Dim tempMs As System.IO.MemoryStream
            Dim tempMs2 As System.IO.MemoryStream
            Dim tempB As Byte()
            tempMs = New System.IO.MemoryStream
            buffer = New Byte(4097 - 1) {}
            size = (-1)
            size = r_gzStream.Read(buffer, 0, buffer.Length)
            Do While (size > 0)
                tempMs.Write(buffer, 0, size)
                size = r_gzStream.Read(buffer, 0, buffer.Length)
            Loop
            r_gzStream.Close()
            tempB = tempMs.ToArray
            tempMs.Close()
            tempMs2 = New System.IO.MemoryStream(tempB)

            Dim t1 As Object = DeSerialize(tempMs2)

            oStream.Dispose()
            tempMs.Dispose()
            r_gzStream.Dispose()

            Return t1

        Catch ex As Exception
            MsgBox(ex.Message)
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Byte-array twin of M_UnGzipObjectFromStream; errors show a message box, are logged and
    ''' return Nothing.
    ''' </summary>
    Private Shared Function M_UnGzipObject(ByVal Gzd As Byte()) As Object
        ' Decompress
        Try
            Dim buffer As Byte()
            Dim size As Integer

            Dim r_memStream As New MemoryStream
            r_memStream.Write(Gzd, 0, Gzd.Length)
            r_memStream.Position = 0
            Dim r_gzStream As New GZipStream(r_memStream, CompressionMode.Decompress, True)
            Dim tempMs As System.IO.MemoryStream
            Dim tempMs2 As System.IO.MemoryStream
            Dim tempB As Byte()
            tempMs = New System.IO.MemoryStream
            buffer = New Byte(4097 - 1) {}
            size = (-1)
            size = r_gzStream.Read(buffer, 0, buffer.Length)
            Do While (size > 0)
                tempMs.Write(buffer, 0, size)
                size = r_gzStream.Read(buffer, 0, buffer.Length)
            Loop
            r_gzStream.Close()
            tempB = tempMs.ToArray
            tempMs.Close()
            r_memStream.Close()
            tempMs2 = New System.IO.MemoryStream(tempB)

            Dim t1 As Object = DeSerialize(tempMs2)

            r_memStream.Dispose()
            tempMs.Dispose()

            r_gzStream.Dispose()

            Return t1

        Catch ex As Exception
            MsgBox(ex.Message)
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
        End Try
    End Function
    ''' <summary>
    ''' File twin: loads the whole file, closes it, then decodes as the byte-array version does,
    ''' logging errors without a message box. The file is opened before the Try, and
    ''' UnGzipObjectFromFile checks that it exists first.
    ''' </summary>
    Private Shared Function M_UnGzipObject(ByVal sFileName As String) As Object
        Dim mstream As FileStream
        Dim buffer As Byte()
        Dim size As Integer
        Dim oRes As Object = Nothing

        mstream = New FileStream(sFileName, FileMode.Open)
        buffer = Nothing
        Try
            buffer = New Byte(mstream.Length) {}
            mstream.Read(buffer, 0, mstream.Length)

            mstream.Close()

            mstream.Dispose()
            Dim r_memStream As New MemoryStream
            r_memStream.Write(buffer, 0, buffer.Length)
            r_memStream.Position = 0
            Dim r_gzStream As New GZipStream(r_memStream, CompressionMode.Decompress, True)
            Dim tempMs As System.IO.MemoryStream
            Dim tempMs2 As System.IO.MemoryStream
            Dim tempB As Byte()
            tempMs = New System.IO.MemoryStream
            buffer = New Byte(4097 - 1) {}
            size = (-1)
            size = r_gzStream.Read(buffer, 0, buffer.Length)
            Do While (size > 0)
                tempMs.Write(buffer, 0, size)
                size = r_gzStream.Read(buffer, 0, buffer.Length)
            Loop
            r_gzStream.Close()
            tempB = tempMs.ToArray
            tempMs.Close()
            r_memStream.Close()
            tempMs2 = New System.IO.MemoryStream(tempB)

            Dim t1 As Object = DeSerialize(tempMs2)
            oRes = t1

            Return oRes

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Inflates a raw Deflate stream from the start of the file and deserializes it, leaving the
    ''' file stream open for the caller to close. Errors are logged and return Nothing.
    ''' </summary>
    Public Shared Function DeSerialize(ByRef cSerialized As FileStream) As Object
        Dim BinSer As BinaryFormatter
        Dim DefCompStrem As DeflateStream

        Try

            BinSer = New BinaryFormatter()
            cSerialized.Seek(0, SeekOrigin.Begin)
            DefCompStrem = New DeflateStream(cSerialized, CompressionMode.Decompress)
            DeSerialize = BinSer.Deserialize(DefCompStrem)

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>Deserializes a serialized object from a different stream. Decompresses the object</summary>
    ''' <param name="cSerialized">Object to deserialize.</param>
    Public Shared Function DeSerialize(ByRef cSerialized As MemoryStream) As Object
        ' MemoryStream overload, used by the M_UnGzip methods once the GZip layer is removed: it
        ' seeks to 0, inflates and deserializes. Return evaluates the deserialization before
        ' Finally runs, and Finally then closes the caller's stream, so that stream cannot be
        ' reused afterwards.
        Dim BinSer As BinaryFormatter
        Dim DefCompStrem As DeflateStream

        Try
            BinSer = New BinaryFormatter()
            cSerialized.Seek(0, SeekOrigin.Begin)

            DefCompStrem = New DeflateStream(cSerialized, CompressionMode.Decompress)
            Return BinSer.Deserialize(DefCompStrem)
        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
            If cSerialized IsNot Nothing Then
                cSerialized.Close()
            End If
        End Try
    End Function

    '====文件压缩====
    '====file是要压缩的文件，destination是输出路径
    '====如果压缩不成功，返回值中有错误信息
    '====在destination路径下生成一个.zip文件
    Public Shared Function CompressFile(ByRef file As String, ByRef destination As String) As String

        ' Returns a text status instead of throwing. The two early messages report a missing file
        ' or a missing output folder, the success text means destination\name.zip was written with
        ' GZip bytes from ConvertToByteArray, and other failures return a prefix plus the
        ' exception text. UnZipFile and DecompressFile read this output.
        If Not System.IO.File.Exists(file) Then Return "文件指定错误"
        If Not System.IO.Directory.Exists(destination) Then Return "请输入有效路径"
        Dim bData() As Byte
        Dim sAllFile As String
        Dim bFileData As Byte()

        Try

            sAllFile = Path.GetFileName(file)

            bFileData = System.IO.File.ReadAllBytes(file)

            bData = ConvertToByteArray(bFileData)
            System.IO.File.WriteAllBytes(destination & "\" & sAllFile & ".zip", bData)
            Return "成功"

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return "压缩错误:" & ex.ToString

        End Try
    End Function

    ''' <summary>
    ''' Serializes a DataSet with BinaryFormatter and wraps the bytes in GZip only, with no Deflate
    ''' layer; UnZipDataSet reads the result. Errors are logged and give Nothing.
    ''' </summary>
    Public Shared Function ZipDataSet(ByVal dSet As DataSet) As Byte()
        Dim memStream As New MemoryStream()
        Dim Bigaing As Byte()
        Bigaing = Nothing

        Try

            ' Setting RemotingFormat to Binary makes the DataSet serialize its contents in binary
            ' form rather than XML, and leaves the caller's DataSet set that way.
            dSet.RemotingFormat = SerializationFormat.Binary
            Dim binFormat As New BinaryFormatter
            binFormat.Serialize(memStream, dSet)

            Dim b1 As Byte() = Nothing

            b1 = memStream.ToArray()
            Dim length As Integer = b1.Length

            Dim msASM As New MemoryStream
            Dim gzoutpur As New GZipStream(msASM, CompressionMode.Compress, True)
            gzoutpur.Write(b1, 0, length)
            ' Closing the GZip stream writes its trailer. msASM stays open because of leaveOpen
            ' True, and its ToArray still works after msASM is closed.
            gzoutpur.Close()
            memStream.Close()

            msASM.Close()
            Bigaing = msASM.ToArray

            Return Bigaing

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reverses ZipDataTable: it GZip-decompresses in 4097-byte chunks and deserializes directly,
    ''' because there is no Deflate layer. Data with another layering, or an object that is not a
    ''' DataTable, fails the deserialization or the cast and returns Nothing after logging.
    ''' </summary>
    Public Shared Function UnZipDataTable(ByVal Gzd As Byte()) As DataTable
        Dim gzBuffer As Byte()
        Dim memStream As MemoryStream

        Dim mdataTable As DataTable = Nothing
        Try

            memStream = New MemoryStream()
            memStream.Write(Gzd, 0, Gzd.Length)
            memStream.Position = 0

            Dim gzStream As New GZipStream(memStream, CompressionMode.Decompress, True)
            Dim tempMs As System.IO.MemoryStream
            Dim tempMs2 As System.IO.MemoryStream
            Dim tempB As Byte()
            tempMs = New System.IO.MemoryStream
            gzBuffer = New Byte(4097 - 1) {}
            Dim rSize As Integer = -1
            rSize = gzStream.Read(gzBuffer, 0, gzBuffer.Length)
            Do While (rSize > 0)
                tempMs.Write(gzBuffer, 0, rSize)
                rSize = gzStream.Read(gzBuffer, 0, gzBuffer.Length)
            Loop
            gzStream.Close()
            tempB = tempMs.ToArray
            tempMs.Close()
            memStream.Close()
            tempMs2 = New System.IO.MemoryStream(tempB)

            Dim bFormatter As New BinaryFormatter
            Dim oParoObjct As Object = bFormatter.Deserialize(tempMs2)
            mdataTable = DirectCast(oParoObjct, DataTable)

            Return mdataTable

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Works like UnZipDataTable, but takes ZipDataSet output and returns a DataSet.
    ''' </summary>
    Public Shared Function UnZipDataSet(ByVal Gzd As Byte()) As DataSet
        Dim gzBuffer As Byte()
        Dim memStream As MemoryStream

        Dim mdataSet As DataSet = Nothing
        Try

            memStream = New MemoryStream()
            memStream.Write(Gzd, 0, Gzd.Length)
            memStream.Position = 0

            Dim gzStream As New GZipStream(memStream, CompressionMode.Decompress, True)
            Dim tempMs As System.IO.MemoryStream
            Dim tempMs2 As System.IO.MemoryStream
            Dim tempB As Byte()
            tempMs = New System.IO.MemoryStream
            gzBuffer = New Byte(4097 - 1) {}
            Dim rSize As Integer = -1
            rSize = gzStream.Read(gzBuffer, 0, gzBuffer.Length)
            Do While (rSize > 0)
                tempMs.Write(gzBuffer, 0, rSize)
                rSize = gzStream.Read(gzBuffer, 0, gzBuffer.Length)
            Loop
            gzStream.Close()
            tempB = tempMs.ToArray
            tempMs.Close()
            memStream.Close()
            tempMs2 = New System.IO.MemoryStream(tempB)

            Dim bFormatter As New BinaryFormatter
            Dim oParoObjct As Object = bFormatter.Deserialize(tempMs2)
            mdataSet = DirectCast(oParoObjct, DataSet)

            Return mdataSet

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
        End Try

    End Function

    ''' <summary>
    ''' DataTable twin of ZipDataSet, with the same RemotingFormat side effect on the caller's
    ''' table.
    ''' </summary>
    Public Shared Function ZipDataTable(ByVal dTab As DataTable) As Byte()

        Dim memStream As New MemoryStream()
        Dim Bigaing As Byte()
        Bigaing = Nothing

        Try
            dTab.RemotingFormat = SerializationFormat.Binary
            Dim binFormat As New BinaryFormatter
            binFormat.Serialize(memStream, dTab)

            Dim b1 As Byte() = Nothing

            b1 = memStream.ToArray()
            Dim length As Integer = b1.Length

            Dim msASM As New MemoryStream
            Dim gzoutpur As New GZipStream(msASM, CompressionMode.Compress, True)
            gzoutpur.Write(b1, 0, length)
            gzoutpur.Close()
            memStream.Close()


            msASM.Close()
            Bigaing = msASM.ToArray

            Return Bigaing

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        End Try


    End Function


    ''' <summary>Serializes an object to file. Compresses the object.</summary>
    ''' <param name="oObj">Object to serialize.</param>
    ''' <param name="sFileName">File the object will be serialized to.</param>
    Public Shared Function objectToFile(ByVal oObj As Object, ByVal sFileName As String) As Boolean
        Dim memStream As MemoryStream = Nothing
        Dim ioStream As FileStream
        Dim bRes As Boolean = False
        ' Deletes any existing file and writes ZipSerialize's Deflate bytes without GZip;
        ' FileToObject reads the result. A failed ZipSerialize returns Nothing, which fails at
        ' ToArray and turns into False after cleanup.
        If File.Exists(sFileName) Then Kill(sFileName)
        ioStream = New FileStream(sFileName, FileMode.OpenOrCreate)

        Try

            memStream = ZipSerialize(oObj)

            ' ToArray returns all the bytes, even though ZipSerialize leaves the stream at its end
            ' position.
            ioStream.Write(memStream.ToArray, 0, memStream.Length)

            ioStream.Close()
            ioStream.Dispose()

            memStream.Close()
            memStream.Dispose()
            Return True
        Catch ex As Exception
            If Not ioStream Is Nothing Then
                ioStream.Close()
                ioStream.Dispose()
            End If
            If Not memStream Is Nothing Then
                memStream.Close()
                memStream.Dispose()
            End If
            Call DSClass.WriteError(ex)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Returns Deflate-compressed BinaryFormatter output in a MemoryStream left at its end
    ''' position; ZipStreamToObject seeks back to 0 before reading, so the pair works without
    ''' rewinding.
    ''' </summary>
    Public Shared Function ZipObjectToStream(ByVal obj As Object) As Stream

        Dim BinSer As BinaryFormatter
        Dim DefCompStrem As DeflateStream
        Dim MemStrem As MemoryStream

        Try

            MemStrem = New MemoryStream
            BinSer = New BinaryFormatter
            DefCompStrem = New DeflateStream(MemStrem, CompressionMode.Compress, True)
            DefCompStrem.BaseStream.Seek(0, SeekOrigin.Begin)
            BinSer.Serialize(DefCompStrem, obj)
            DefCompStrem.Flush()
            DefCompStrem.Close()
            ZipObjectToStream = MemStrem

        Catch ex As Exception
            MsgBox(ex.Message)
            If Not ex.InnerException Is Nothing Then MsgBox(ex.InnerException.Message)
            Call DSClass.WriteError(ex)
            ZipObjectToStream = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Byte-array form of the same Deflate encoding; BytesToObject reverses it.
    ''' </summary>
    Public Shared Function ObjectToBytes(ByVal obj As Object) As Byte()

        Dim BinSer As BinaryFormatter
        Dim DefCompStrem As DeflateStream
        Dim MemStrem As MemoryStream

        Try

            MemStrem = New MemoryStream
            BinSer = New BinaryFormatter
            DefCompStrem = New DeflateStream(MemStrem, CompressionMode.Compress, True)
            DefCompStrem.BaseStream.Seek(0, SeekOrigin.Begin)
            BinSer.Serialize(DefCompStrem, obj)
            DefCompStrem.Flush()
            DefCompStrem.Close()
            ObjectToBytes = MemStrem.ToArray
        Catch ex As Exception
            MsgBox(ex.Message)
            If Not ex.InnerException Is Nothing Then MsgBox(ex.InnerException.Message)
            Call DSClass.WriteError(ex)
            ObjectToBytes = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Needs a seekable stream holding raw Deflate data, and closes the stream passed in on success
    ''' or failure.
    ''' </summary>
    Public Shared Function ZipStreamToObject(ByVal cSerialized As Stream) As Object
        Dim BinSer As BinaryFormatter
        Dim DefCompStrem As DeflateStream

        Try

            BinSer = New BinaryFormatter()
            cSerialized.Seek(0, SeekOrigin.Begin)
            DefCompStrem = New DeflateStream(cSerialized, CompressionMode.Decompress)
            Return BinSer.Deserialize(DefCompStrem)

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
            If cSerialized IsNot Nothing Then
                cSerialized.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads a file written by objectToFile or ZipSerialize(obj, file) into memory, closes the
    ''' file, then inflates and deserializes; a missing file or an error gives Nothing.
    ''' </summary>
    Public Shared Function FileToObject(ByVal sFileName As String) As Object
        Dim memStream As System.IO.MemoryStream
        Dim ioStream As System.IO.FileStream
        Dim gzBuffer As Byte()
        Dim BinSer As BinaryFormatter
        Dim DefCompStrem As DeflateStream

        If Not My.Computer.FileSystem.FileExists(sFileName) Then Return Nothing


        ioStream = New FileStream(sFileName, FileMode.Open)
        gzBuffer = Nothing
        gzBuffer = New Byte(ioStream.Length) {}


        memStream = Nothing
        Try

            gzBuffer = New Byte(ioStream.Length) {}
            ioStream.Read(gzBuffer, 0, ioStream.Length)


            memStream = New System.IO.MemoryStream(gzBuffer)

            BinSer = New BinaryFormatter()
            memStream.Seek(0, SeekOrigin.Begin)
            DefCompStrem = New DeflateStream(memStream, CompressionMode.Decompress)
            ioStream.Close()
            ioStream.Dispose()
            ' Deserialization finishes while the Return is evaluated, before Finally closes
            ' memStream.
            Return BinSer.Deserialize(DefCompStrem)


        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
            If Not memStream Is Nothing Then
                memStream.Close()
                memStream.Dispose()
            End If
            If Not ioStream Is Nothing Then
                ioStream.Close()
                ioStream.Dispose()
            End If

        End Try
    End Function

    ''' <summary>
    ''' Reverses ObjectToBytes: inflates the Deflate bytes, deserializes, then closes the
    ''' MemoryStream; errors give Nothing.
    ''' </summary>
    Public Shared Function BytesToObject(ByVal Gzd As Byte()) As Object

        Dim mstream As New MemoryStream(Gzd)
        Dim BinSer As BinaryFormatter
        Dim DefCompStrem As DeflateStream

        Try

            BinSer = New BinaryFormatter()
            mstream.Seek(0, SeekOrigin.Begin)
            DefCompStrem = New DeflateStream(mstream, CompressionMode.Decompress)
            Return BinSer.Deserialize(DefCompStrem)

        Catch ex As Exception
            Call DSClass.WriteError(ex)
            Return Nothing
        Finally
            If Not mstream Is Nothing Then mstream.Close()

        End Try
    End Function


    '以下为使用XmlSerializer序列化成XML文件的方法
    'Empty constructor is needed.
    Public Shared Function objectToXmlFile(ByVal oObj As Object, ByVal sFile As String) As Boolean
        ' Writes oObj as XML using its runtime type and overwrites sFile; XmlFileToObject reads it
        ' back when given that same type. Errors show a message box and return False without
        ' logging.
        Dim formDoc As XmlSerializer = Nothing
        Dim file As StreamWriter = Nothing
        Try
            formDoc = New XmlSerializer(oObj.GetType)
            file = New System.IO.StreamWriter(sFile)
            formDoc.Serialize(file, oObj)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False

        Finally
            If Not file Is Nothing Then
                file.Close()
            End If
            If Not formDoc Is Nothing Then

                formDoc = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Reads an object of oType from an XML file. A missing file returns Nothing. Any other failure
    ''' is rethrown as an ApplicationException that carries the original as its inner exception and
    ''' repeats its message after a prefix line.
    ''' </summary>
    Public Shared Function XmlFileToObject(ByVal sFile As String, ByVal oType As Type) As Object
        Dim fs As FileStream
        Dim oFileObject As Object
        Dim sXmlReader As XmlTextReader
        Dim xs As System.Xml.Serialization.XmlSerializer

        If Not My.Computer.FileSystem.FileExists(sFile) Then Return Nothing

        xs = Nothing
        fs = Nothing
        sXmlReader = Nothing
        Try
            xs = New XmlSerializer(oType)


            fs = New System.IO.FileStream(sFile, System.IO.FileMode.Open)
            sXmlReader = New System.Xml.XmlTextReader(fs)
            ' With no resolver set, the reader does not fetch external DTDs or entities named in
            ' the file.
            sXmlReader.XmlResolver = Nothing


            oFileObject = xs.Deserialize(sXmlReader)

            Return oFileObject

        Catch ex As Exception
            Throw New ApplicationException("XmlFileToObject:" & vbCrLf & ex.Message, ex)
        Finally
            If Not fs Is Nothing Then
                fs.Close()
                fs.Dispose()
            End If

            If Not xs Is Nothing Then xs = Nothing
            If Not sXmlReader Is Nothing Then sXmlReader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Appends an entry to a per-day log file in a Log\yyyyMMdd folder below the application
    ''' folder. The entry has a separator line, sText if it is not blank, the time, source, stack
    ''' trace and message of oEx, the message and source of one inner exception, and a closing
    ''' separator. sWriteMode is fixed to "APP", so entries are appended.
    ''' </summary>
    Public Shared Sub WriteError(ByVal oEx As Exception, Optional ByVal sText As String = "")
        Dim spath As String
        Dim sw As System.IO.StreamWriter = Nothing
        Dim sMsg As String
        Dim sWriteMode As String
        spath = ""
        sMsg = ""
        sWriteMode = "APP"
        Try
            spath = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd") & "\" & Format(Date.Now, "yyyyMMdd") & ".Log"
            If Not Directory.Exists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd")) Then Directory.CreateDirectory(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log\" & Format(Date.Now, "yyyyMMdd"))
            If sWriteMode = "APP" Then
                sw = New System.IO.StreamWriter(spath, True, System.Text.Encoding.Default)
            Else
                sw = New System.IO.StreamWriter(spath, False, System.Text.Encoding.Default)

            End If


            sMsg = "xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx" & vbCrLf

            If Not sText.Trim = "" Then

                sMsg += sText & vbCrLf

            End If
            ' When oEx is Nothing, only the separators and sText are written.
            If Not oEx Is Nothing Then
                sMsg += "[Error:]" & Date.Now.ToString & vbCrLf
                sMsg += "[错误源]" & oEx.Source & vbCrLf
                sMsg += "[堆栈跟踪]" & oEx.StackTrace & vbCrLf
                sMsg += "[1级错误描述]" & oEx.Message & vbCrLf

                If Not oEx.InnerException Is Nothing Then
                    sMsg += "[2级错误描述]" & oEx.InnerException.Message & vbCrLf
                    If Not oEx.InnerException.Source Is Nothing Then sMsg += "[2级Source]" & oEx.InnerException.Source.ToString & vbCrLf

                End If

            End If
            sMsg += "xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx" & vbCrLf

            sw.WriteLine(sMsg)


        Catch ex As Exception
            ' A failure while logging is reported in a message box instead of being thrown, so
            ' callers' Catch blocks go on to their return values.
            MsgBox("由记录日志发出:" & vbCrLf & ex.Message)

        Finally


            If Not sw Is Nothing Then
                sw.Close()
                sw.Dispose()
                sw = Nothing
            End If

        End Try
    End Sub


End Class
