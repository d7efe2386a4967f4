Imports System.Transactions
Imports GetWcfDataSet
Imports System.Data.SqlClient
Imports TableInfo
Imports WcfClientClass
Imports System.ServiceModel
Imports System.IO.Compression
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports MicrocodeShared.MicrocodeStrIoClass
Imports MicrocodeShared.DoCodeScalebase
Imports AccessShared.AccessApp
Imports Newtonsoft.Json
Imports KCService

Namespace MyWcf
Partial Class WcfCods
    Implements IService1, IDisposable

    ''' <summary>
    ''' Runs WinRAR.exe from the WinRar folder under the application base to add sPathFile to
    ''' sZipFile. Any existing archive is deleted first, so the "u" command starts from an empty
    ''' archive. Double quotes are stripped from both paths before they are quoted as arguments.
    ''' Returns "Y" once the process exits, whatever its exit code; returns "N" if WinRAR.exe is
    ''' missing or starting it throws, and writes the error text to a.ini through GetS.WIni.
    ''' </summary>
    Shared Function ZipFile(ByVal sZipFile As String, ByVal sPathFile As String) As String
        Dim oWinRar As New System.Diagnostics.ProcessStartInfo
        Dim oProcess As System.Diagnostics.Process
        oProcess = Nothing
        Dim sWinRarFile As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\WinRar\WinRAR.exe"
        Try
            If Not System.IO.File.Exists(sWinRarFile) Then Return "N"
            oWinRar.FileName = sWinRarFile
            If System.IO.File.Exists(sZipFile) Then Kill(sZipFile)
            oWinRar.Arguments = " u  -EP1 """ + Replace(sZipFile, """", "") + """ """ + Replace(sPathFile, """", "") + """"
            oWinRar.CreateNoWindow = False
            oWinRar.WindowStyle = ProcessWindowStyle.Hidden
            oProcess = System.Diagnostics.Process.Start(oWinRar)
            ' The request thread is blocked until WinRAR finishes.
            oProcess.WaitForExit()
            If Not IsNothing(oWinRar) Then oWinRar = Nothing
            If Not IsNothing(oProcess) Then
                oProcess.Close()
                oProcess.Dispose()
                oProcess = Nothing
            End If
            Return "Y"
        Catch ex As Exception
            GetS.WIni(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\a.ini", "a", "a", ex.Message)
            Return "N"
        Finally
            If Not IsNothing(oWinRar) Then oWinRar = Nothing
            If Not IsNothing(oProcess) Then
                oProcess.Close()
                oProcess.Dispose()
                oProcess = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Extracts sZipFile into sPath with the same WinRAR.exe, using x with -r and -y. Returns "N"
    ''' without starting anything if WinRAR.exe or the archive is missing. Otherwise returns "Y"
    ''' once the process exits, regardless of its exit code.
    ''' </summary>
    Shared Function UnZipFile(ByVal sZipFile As String, ByVal sPath As String) As String
        Dim oProcess As System.Diagnostics.Process
        Dim oWinRar As New System.Diagnostics.ProcessStartInfo
        oProcess = Nothing
        Try
            Dim sWinRarFile As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\WinRar\WinRAR.exe"
            If sWinRarFile = "" Then Return "N"
            If Not System.IO.File.Exists(sWinRarFile) Then Return "N"
            If Not System.IO.File.Exists(sZipFile) Then Return "N"
            oWinRar.FileName = sWinRarFile
            oWinRar.Arguments = " x """ + Replace(sZipFile, """", "") + """ """ + Replace(sPath, """", "") + """ -r -y"
            oWinRar.CreateNoWindow = False
            oWinRar.WindowStyle = ProcessWindowStyle.Hidden
            oProcess = System.Diagnostics.Process.Start(oWinRar)
            oProcess.WaitForExit()
            If Not IsNothing(oWinRar) Then oWinRar = Nothing
            If Not IsNothing(oProcess) Then
                oProcess.Close()
                oProcess.Dispose()
                oProcess = Nothing
            End If
            Return "Y"
        Catch ex As Exception
            GetS.WIni(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\a.ini", "a", "a", ex.Message)
            Return "N"
        Finally
            If Not IsNothing(oWinRar) Then oWinRar = Nothing
            If Not IsNothing(oProcess) Then
                oProcess.Close()
                oProcess.Dispose()
                oProcess = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs sSql through GetDataSet, serializes the DataSet with BinaryFormatter in binary remoting
    ''' format, gzips the bytes and returns them. Any failure, including GetDataSet returning
    ''' Nothing, is logged and gives Nothing.
    ''' </summary>
    Public Function GetZipDataSet(sSql As String, sTablenames() As String) As Byte()
        Dim ds As DataSet = Nothing
        Dim mStream As New MemoryStream
        Dim ZipBuffer As Byte() = Nothing
        Try
            ds = GetDataSet(sSql, sTablenames)
            ds.RemotingFormat = SerializationFormat.Binary
            Dim bf As BinaryFormatter = New BinaryFormatter
            bf.Serialize(mStream, ds)
            Dim bufferData As Byte() = mStream.ToArray
            Dim sourceDataLen As Integer = bufferData.Length
            Dim compStream As New MemoryStream
            ' leaveOpen True keeps compStream alive after zipStream closes. Closing zipStream is
            ' what writes the gzip trailer, so reading compStream before that would give an
            ' incomplete archive. ToArray still works on a closed MemoryStream.
            Dim zipStream As GZipStream = New GZipStream(compStream, CompressionMode.Compress, True)
            zipStream.Write(bufferData, 0, sourceDataLen)
            zipStream.Close()
            mStream.Close()
            compStream.Close()
            ZipBuffer = compStream.ToArray
            Return ZipBuffer
        Catch ex As Exception
            WriteFile("【GetZipDataSet】" + vbCrLf + ex.Message, "APP")
            If Not (ex.InnerException Is Nothing) Then WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Packs one DataTable the same way GetZipDataSet packs a DataSet, reading it on the given
    ''' connection. UnZipDataTable reads this format back.
    ''' </summary>
    Public Function GetZipDataTable(sSql As String, ByVal oSqlConnection As SqlConnection) As Byte()
        Dim dt As DataTable = Nothing
        Dim mStream As New MemoryStream
        Dim ZipBuffer As Byte() = Nothing
        Try
            dt = GetDataTable(sSql, oSqlConnection)
            dt.RemotingFormat = SerializationFormat.Binary
            Dim bf As BinaryFormatter = New BinaryFormatter
            bf.Serialize(mStream, dt)
            Dim bufferData As Byte() = mStream.ToArray
            Dim sourceDataLen As Integer = bufferData.Length
            Dim compStream As New MemoryStream
            Dim zipStream As GZipStream = New GZipStream(compStream, CompressionMode.Compress, True)
            zipStream.Write(bufferData, 0, sourceDataLen)
            zipStream.Close()
            mStream.Close()
            compStream.Close()
            ZipBuffer = compStream.ToArray
            Return ZipBuffer
        Catch ex As Exception
            WriteFile("【GetZipDataTable】" + vbCrLf + ex.Message, "APP")
            If Not (ex.InnerException Is Nothing) Then WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works the same as the overload above, except that it calls GetDataTable without a
    ''' connection.
    ''' </summary>
    Public Function GetZipDataTable(sSql As String) As Byte()
        Dim dt As DataTable = Nothing
        Dim mStream As New MemoryStream
        Dim ZipBuffer As Byte() = Nothing
        Try
            dt = GetDataTable(sSql)
            dt.RemotingFormat = SerializationFormat.Binary
            Dim bf As BinaryFormatter = New BinaryFormatter
            bf.Serialize(mStream, dt)
            Dim bufferData As Byte() = mStream.ToArray
            Dim sourceDataLen As Integer = bufferData.Length
            Dim compStream As New MemoryStream
            Dim zipStream As GZipStream = New GZipStream(compStream, CompressionMode.Compress, True)
            zipStream.Write(bufferData, 0, sourceDataLen)
            zipStream.Close()
            mStream.Close()
            compStream.Close()
            ZipBuffer = compStream.ToArray
            Return ZipBuffer
        Catch ex As Exception
            WriteFile("【GetZipDataTable】" + vbCrLf + ex.Message, "APP")
            If Not (ex.InnerException Is Nothing) Then WriteFile("【Inner】" + vbCrLf + ex.InnerException.Message, "APP")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 解压数据
    ''' </summary>
    Private Function UnZipBytes(Bytes As Byte()) As Byte()
        ' Gunzips Bytes into an array sized from the gzip trailer, whose last four bytes hold the
        ' uncompressed length modulo 2^32, read with BitConverter in the machine's byte order.
        ' Example: a trailer of 10 27 00 00 gives n = 10000 on a little-endian machine. Reading
        ' stops at n bytes or at the end of the stream, so a short stream leaves trailing zeros.
        ' Input shorter than four bytes, or any other error, is logged and returns Nothing.
        Dim ms, ms2 As MemoryStream
        ms = Nothing : ms2 = Nothing
        Dim ds As GZipStream
        ds = Nothing
        Dim buffer(3), buffer2() As Byte
        Try
            ms = New MemoryStream(Bytes)
            ds = New GZipStream(ms, CompressionMode.Decompress)
            '取出原始数组的大小，数组被放在数组的最后4个字节中，只要从倒数第4个获取4个字节即可。
            ms.Position = ms.Length - 4
            ms.Read(buffer, 0, 4)
            Dim n As Int32 = BitConverter.ToInt32(buffer, 0)
            ' Rewinding is needed because GZipStream reads from ms's current position; without it,
            ' decompression would start at the trailer.
            ms.Position = 0
            ReDim buffer2(n - 1)
            Dim nRead As Int32 = 0
            Do While nRead < n
                Dim r As Int32 = ds.Read(buffer2, nRead, n - nRead)
                If r = 0 Then Exit Do
                nRead += r
            Loop
            Return buffer2
        Catch ex As Exception
            WriteFile("解压压缩集错误!!" + ex.ToString, "APP")
            Return Nothing
        Finally
            If Not ms Is Nothing Then
                ms.Close()
                ms.Dispose()
                ms = Nothing
            End If
            If Not ds Is Nothing Then
                ds.Close()
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Function

End Class
End Namespace
