Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary  '一定要引入，Serialization
Imports System.IO.Compression

''' <summary>
''' Static helpers that turn objects and files into compressed bytes and back. Objects go through
''' BinaryFormatter into a raw Deflate stream in Serialize, and the GZipObject methods then wrap
''' that result in GZip. Reading reverses both layers: GZip is removed first, then DeSerialize
''' inflates the Deflate data. Plain files are compressed with GZip only. Most failures are caught,
''' shown with MsgBox, and reported as False or Nothing.
''' </summary>
Public Class DSClass
    ''' <summary>
    ''' Writes the object as BinaryFormatter data compressed with raw Deflate, with no GZip header,
    ''' into FileName; DeSerialize(FileStream) reads this format back. Any exception gives False.
    ''' </summary>
    Shared Function Serialize(ByRef objObject As Object, ByVal FileName As String) As Boolean
        Dim objfileStream As FileStream
        Dim objBinary As BinaryFormatter
        Dim objZip As DeflateStream

        Try
            ' FileMode.Create truncates an existing file to zero length before anything is
            ' written.
            objfileStream = New FileStream(FileName, FileMode.Create)
            objBinary = New BinaryFormatter
            ' No leaveOpen argument is passed, so closing the Deflate stream also closes the file
            ' stream underneath it.
            objZip = New DeflateStream(objfileStream, CompressionMode.Compress)
            objZip.BaseStream.Seek(0, SeekOrigin.Begin)
            objBinary.Serialize(objZip, objObject)
            objZip.Flush()       '把缓冲区数据清出到基本流中，确保都已经写入磁盘
            ' Close completes the Deflate output, so the file holds the full compressed data only
            ' after this line.
            objZip.Close()
            objfileStream.Close()
            Serialize = True
        Catch exError As Exception
            ' Disposal of the Deflate stream is wrapped separately, so an error while closing it
            ' still lets the file stream be disposed.
            Try
                If objZip IsNot Nothing Then objZip.Dispose()
            Catch
            End Try
            If objfileStream IsNot Nothing Then objfileStream.Dispose()
            Serialize = False
        End Try
    End Function
    ''' <summary>
    ''' In-memory variant that returns a MemoryStream holding the Deflate-compressed BinaryFormatter
    ''' bytes, or Nothing if serialization throws. After writing, the stream is positioned at its
    ''' end; callers use ToArray or DeSerialize(MemoryStream), and neither depends on that position.
    ''' </summary>
    Shared Function Serialize(ByRef objObject As Object) As MemoryStream
        Dim objfileStream As MemoryStream
        Dim objBinary As BinaryFormatter
        Dim objZip As DeflateStream

        Try
            objfileStream = New MemoryStream
            objBinary = New BinaryFormatter
            ' leaveOpen True keeps the MemoryStream usable after the Deflate stream is closed;
            ' otherwise the Seek inside DeSerialize would fail on a closed stream.
            objZip = New DeflateStream(objfileStream, CompressionMode.Compress, True)
            objZip.BaseStream.Seek(0, SeekOrigin.Begin)
            objBinary.Serialize(objZip, objObject)
            objZip.Flush()       '把缓冲区数据清出到基本流中，确保都已经写入磁盘
            ' Closing, not only flushing, writes the final Deflate block into the MemoryStream.
            objZip.Close()

            Serialize = objfileStream
        Catch exError As Exception
            Serialize = Nothing
        End Try
    End Function


#Region "返回二进制流方式2 2015年6月17日"
    ''' <summary>
    ''' 压缩字节数组
    ''' </summary>
    ''' <param name="oMemStrem"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function M_GZipObject(ByVal oMemStrem As MemoryStream) As Byte()
        ' ToArray takes every byte of the stream regardless of its current position. The bytes are
        ' gzipped into a new buffer, and the source stream is closed afterwards, so callers must
        ' not read from it again.
        Dim sourceBytes As Byte() = Nothing
        '获取数据

        sourceBytes = oMemStrem.ToArray()
        Dim originalLength As Integer = sourceBytes.Length

        Dim outStream As MemoryStream = New MemoryStream()

        ' leaveOpen True lets gzipStream be closed first, which writes the GZip trailer into
        ' outStream; ToArray still works on the closed MemoryStream.
        Dim gzipStream As GZipStream = New GZipStream(outStream, CompressionMode.Compress, True)

        gzipStream.Write(sourceBytes, 0, originalLength)
        '' 释放资源
        gzipStream.Close()
        oMemStrem.Close()
        outStream.Close()
        M_GZipObject = outStream.ToArray()
    End Function
    ''' <summary>
    ''' 压缩字节流并存文件
    ''' </summary>
    ''' <param name="oMemStrem"></param>
    ''' <param name="sFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function M_GZipObject(ByVal oMemStrem As MemoryStream, ByVal sFileName As String) As Boolean
        ' Compression happens before the file is opened. Opening at the next line is outside the
        ' Try, so an open failure reaches the caller rather than the message box.
        Dim s As Byte() = M_GZipObject(oMemStrem)
        Dim svrWriteFile As FileStream = New FileStream(sFileName, FileMode.Create)
        Try
            svrWriteFile.Write(s, 0, s.Length)
            svrWriteFile.Close()
            svrWriteFile.Dispose()
            M_GZipObject = True
        Catch ex As Exception
            svrWriteFile.Close()
            MsgBox(ex.Message)
            M_GZipObject = False
        End Try


    End Function
    ''' <summary>
    ''' 压缩方法一
    ''' </summary>
    ''' <param name="oObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GZipObject(ByVal oObj As Object) As Byte()
        ' Two layers are applied: Serialize yields Deflate-compressed BinaryFormatter bytes, and
        ' M_GZipObject wraps them in GZip. UnGzipObject(Byte()) undoes both.
        Dim oMemStrem As MemoryStream = Serialize(oObj)
        GZipObject = M_GZipObject(oMemStrem)
        oMemStrem.Dispose()
    End Function
    ''' <summary>
    ''' 压缩文件
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GZipFile(ByVal sFileName) As Byte()
        Dim filepath As String

        Dim filedata As Byte()
        Dim compressedData As Byte() = Nothing
        filepath = System.IO.Path.GetFileName(sFileName)
        ' ReadAllBytes sits outside the Try, so a missing or unreadable file throws to the caller;
        ' only compression errors become a message box and Nothing.
        filedata = File.ReadAllBytes(sFileName)
        compressedData = Nothing
        Try
            compressedData = ConvertToByteArray(filedata)
            GZipFile = compressedData
        Catch ex As Exception
            MsgBox(ex.Message)
            GZipFile = Nothing
        Finally
            If Not filedata Is Nothing Then
                filedata = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' 压缩文件
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ConvertToByteArray(ByVal source As Byte()) As Byte()
        Dim bytes As Byte() = Nothing
        ' GZip-compresses an in-memory byte array, for both GZipFile and CompressFile. The
        ' GZipStream is disposed before reading so its trailer lands in memoryStream, and
        ' leaveOpen True keeps memoryStream readable after that.
        Dim memoryStream As New MemoryStream()
        Dim gzipStream As GZipStream = Nothing

        gzipStream = New GZipStream(memoryStream, CompressionMode.Compress, True)
        gzipStream.Write(source, 0, source.Length)

        gzipStream.Dispose()
        ' This MemoryStream with compressed stream will 
        ' be written to the database.
        memoryStream.Position = 0
        bytes = New [Byte](memoryStream.Length) {}
        memoryStream.Read(bytes, 0, bytes.Length)
        memoryStream.Dispose()
        Return bytes
    End Function
    ''' <summary>
    ''' 压缩文件至文件
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="sToFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GZipFileToFile(ByVal sFileName As String, ByVal sToFileName As String) As Boolean
        Dim arrData As Byte() = Nothing
        Try
            ' A file that cannot be read makes GZipFile throw, and this handler turns that into a
            ' message box and False.
            arrData = GZipFile(sFileName)
            File.WriteAllBytes(sToFileName, arrData)
            GZipFileToFile = True
        Catch ex As Exception
            MsgBox(ex.Message)
            GZipFileToFile = False
        Finally
            If Not arrData Is Nothing Then
                arrData = Nothing
            End If
        End Try


    End Function
    ''' <summary>
    ''' 解压缩文件
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UnZipFile(ByVal sFileName As String) As Byte()
        ' Decompresses a GZip file, such as one written by GZipFileToFile or CompressFile, into a
        ' byte array. On any error it shows a message and returns Nothing. The output size is
        ' taken from bytes inside the file rather than by reading until the stream ends.
        Dim inStream As System.IO.MemoryStream = Nothing
        Dim gzipStream As GZipStream = Nothing
        Dim size As Byte() = Nothing

        size = New [Byte](3) {}

        Dim filedata As Byte()

        Try
            filedata = File.ReadAllBytes(sFileName)
            inStream = New MemoryStream(filedata)
            gzipStream = New GZipStream(inStream, CompressionMode.Decompress)

            ' Reads the four bytes starting five bytes before the end of the file and converts
            ' them with BitConverter.ToInt32, in the platform's byte order, into the expected
            ' decompressed length. The buffer is sized from this value alone.
            inStream.Position = inStream.Length - 5
            inStream.Read(size, 0, 4)

            Dim pullSize = BitConverter.ToInt32(size, 0)
            ' Rewinds before the first decompressing read, because GZipStream reads from
            ' inStream's current position and the size lookup moved it near the end.
            inStream.Position = 0
            Dim decompressBuffer As Byte() = New Byte(((pullSize) - 1)) {}
            Dim readTotal As Integer = 0
            Dim readCount As Integer = -1
            ' The loop stops once pullSize bytes are filled or a Read returns 0. A single Read may
            ' return fewer bytes than asked, so readTotal serves as the write offset: for example,
            ' 10 expected bytes might arrive as 6 and then 4. If the data ends early, the rest of
            ' the buffer stays zero.
            While readTotal < pullSize AndAlso readCount <> 0
                readCount = gzipStream.Read(decompressBuffer, readTotal, pullSize - readTotal)
                readTotal += readCount
            End While
            Return decompressBuffer
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        Finally
            ' Finally runs after Return as well, so both streams are released on success and on
            ' failure.
            If Not inStream Is Nothing Then
                inStream.Close()
                inStream.Dispose()
                inStream = Nothing
            End If
            If Not gzipStream Is Nothing Then
                gzipStream.Close()
                gzipStream.Dispose()
                gzipStream = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' 解压缩文件到文件
    ''' </summary>
    ''' <param name="sZipFileName"></param>
    ''' <param name="sFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UnZipFileToFile(ByVal sZipFileName As String, ByVal sFileName As String) As Boolean
        ' A Nothing result means UnZipFile has already shown its message, so this branch only
        ' reports False.
        Dim arrData As Byte() = UnZipFile(sZipFileName)
        If arrData Is Nothing Then
            UnZipFileToFile = False
        Else
            Try
                File.WriteAllBytes(sFileName, arrData)
                UnZipFileToFile = True
            Catch ex As Exception
                MsgBox(ex.Message)
                UnZipFileToFile = False
            End Try
        End If
    End Function
    ''' <summary>
    ''' 压缩对象至文件
    ''' </summary>
    ''' <param name="oObj"></param>
    ''' <param name="sFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GZipObject(ByVal oObj As Object, ByVal sFileName As String) As Boolean

        Dim bln As Boolean = False
        Try
            ' An existing file is deleted up front; M_GZipObject's FileMode.Create would replace
            ' it anyway.
            If File.Exists(sFileName) Then
                Kill(sFileName)
            End If
            ' The file gets the same layout as the bytes from GZipObject(Object), so
            ' UnGzipObject(String) can read it back.
            Dim oMemStrem As MemoryStream = Serialize(oObj) '先序列化
            bln = M_GZipObject(oMemStrem, sFileName) '再压缩
            oMemStrem.Dispose()
            GZipObject = bln
        Catch ex As Exception
            MsgBox(ex.Message)
            GZipObject = False
        End Try
    End Function

    ''' <summary>
    ''' Reverses GZipObject(Object): the GZip layer is stripped, then DeSerialize inflates and
    ''' deserializes the result. Nothing signals failure.
    ''' </summary>
    Public Shared Function UnGzipObject(ByVal Gzd As Byte()) As Object
        UnGzipObject = M_UnGzipObject(Gzd)
    End Function
    Public Shared Function UnGzipObject(ByVal sFileName As String) As Object
        ' A missing file returns Nothing silently, without the message box that other failures
        ' show.
        If File.Exists(sFileName) = False Then
            UnGzipObject = Nothing
        Else
            UnGzipObject = M_UnGzipObject(sFileName)
        End If
    End Function
    ''' <summary>
    ''' 从字节码解压缩并反序列化
    ''' </summary>
    ''' <param name="Gzd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function M_UnGzipObject(ByVal Gzd As Byte()) As Object

        Dim oRect As Object = Nothing
      
        Try
            Dim oMemStrem As MemoryStream = New MemoryStream()
            ' The input is copied into a MemoryStream and then rewound, because GZipStream reads
            ' from the current position and Write left it at the end.
            oMemStrem.Write(Gzd, 0, Gzd.Length)
            '''先解压缩
            oMemStrem.Position = 0

            Dim gZipped As GZipStream = New GZipStream(oMemStrem, CompressionMode.Decompress, True)

            Dim outBuffer As MemoryStream = New MemoryStream()
            ' The decompressed size is not known in advance, so data is read in chunks of 4097
            ' bytes (VB's bound is the upper index) until Read returns 0.
            Dim block As Byte() = New Byte(4096) {}

            Dim itemsize As Integer = -1
            itemsize = gZipped.Read(block, 0, block.Length)
            While itemsize > 0
                outBuffer.Write(block, 0, itemsize)
                itemsize = gZipped.Read(block, 0, block.Length)
            End While
            gZipped.Close()

            ' oArr still holds Deflate-compressed BinaryFormatter data. DeSerialize catches its
            ' own errors and returns Nothing, so a bad payload at that stage shows no message box.
            Dim oArr As Byte() = outBuffer.ToArray()
            outBuffer.Close()
            oMemStrem.Close()
            '下为反序列化
            Dim mStream As MemoryStream = New MemoryStream(oArr)
            Dim _formatter As BinaryFormatter = New BinaryFormatter()
            Dim oTemp As Object = DeSerialize(mStream)

            oRect = oTemp
            M_UnGzipObject = oRect
        Catch ex As Exception
            MsgBox(ex.Message)
            M_UnGzipObject = Nothing
        Finally

        End Try
    End Function
    Private Shared Function M_UnGzipObject(ByVal sFileName As String) As Object
        Dim oRect As Object = Nothing
        ' The file is opened before the Try, so an open failure throws to the caller instead of
        ' producing a message box and Nothing.
        Dim inStream As System.IO.FileStream = New System.IO.FileStream(sFileName, IO.FileMode.Open)

        Dim Gzd As Byte() = Nothing
        Try
            ReDim Gzd(inStream.Length)
            ' The whole file is read into Gzd, then processed with the same GZip-then-Deflate
            ' steps as the Byte() overload.
            inStream.Read(Gzd, 0, inStream.Length)
            inStream.Close()
            inStream.Dispose()
            Dim oMemStrem As MemoryStream = New MemoryStream()
            oMemStrem.Write(Gzd, 0, Gzd.Length)
            '''先解压缩
            oMemStrem.Position = 0

            Dim gZipped As GZipStream = New GZipStream(oMemStrem, CompressionMode.Decompress, True)

            Dim outBuffer As MemoryStream = New MemoryStream()
            Dim block As Byte() = New Byte(4096) {}

            Dim itemsize As Integer = -1
            itemsize = gZipped.Read(block, 0, block.Length)
            While itemsize > 0
                outBuffer.Write(block, 0, itemsize)
                itemsize = gZipped.Read(block, 0, block.Length)
            End While
            gZipped.Close()

            Dim oArr As Byte() = outBuffer.ToArray()
            outBuffer.Close()
            oMemStrem.Close()
            '下为反序列化
            Dim mStream As MemoryStream = New MemoryStream(oArr)

            Dim oTemp As Object = DeSerialize(mStream)
            oRect = oTemp
            M_UnGzipObject = oRect
        Catch ex As Exception
            MsgBox(ex.Message)
            M_UnGzipObject = Nothing
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Inverse of the file-based Serialize: it rewinds the stream, inflates the raw Deflate data
    ''' and runs BinaryFormatter on the result. Any exception, including data in another format,
    ''' gives Nothing with no message.
    ''' </summary>
    Shared Function DeSerialize(ByRef cSerialized As FileStream) As Object
        Dim dszip As DeflateStream
        Dim fso As BinaryFormatter

        Try
            fso = New BinaryFormatter()
            cSerialized.Seek(0, SeekOrigin.Begin)
            dszip = New DeflateStream(cSerialized, CompressionMode.Decompress)
            DeSerialize = fso.Deserialize(dszip)
        Catch ex As Exception
            DeSerialize = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as the FileStream overload. It accepts the stream returned by
    ''' Serialize(Object) or one built from decompressed GZip output.
    ''' </summary>
    Shared Function DeSerialize(ByRef cSerialized As MemoryStream) As Object
        Dim dszip As DeflateStream
        Dim fso As BinaryFormatter

        Try
            fso = New BinaryFormatter()
            cSerialized.Seek(0, SeekOrigin.Begin)
            dszip = New DeflateStream(cSerialized, CompressionMode.Decompress)
            DeSerialize = fso.Deserialize(dszip)
        Catch ex As Exception
            DeSerialize = Nothing
        End Try
    End Function

#End Region
#Region "解/压缩文件,返回二进制流方式 2015年6月17日"
    ''' <summary>
    ''' 压缩文件
    ''' </summary>
    ''' <param name="file"></param>
    ''' <param name="destination"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function CompressFile(ByRef file As String, ByRef destination As String) As String
        ' Validation failures and success come back as the returned status strings rather than as
        ' exceptions, so callers must compare the text.
        If Not (System.IO.File.Exists(file)) Then
            Return "文件指定错误"
        End If
        If Not (System.IO.Directory.Exists(destination)) Then
            Return "请输入有效路径"
        End If
        Try
            Dim filename As String = System.IO.Path.GetFileName(file)

            Dim filedata As Byte() = System.IO.File.ReadAllBytes(file)
            Dim compressedData As Byte() = ConvertToByteArray(filedata)
            ' The compressed file
            System.IO.File.WriteAllBytes((destination + ("\" + (filename + ".zip"))), compressedData)
            Return "成功"
        Catch ex As Exception
            Return "压缩错误:" + ex.ToString
        End Try
    End Function
    ''' <summary>
    ''' 解压缩文件
    ''' </summary>
    ''' <param name="inputFileName"></param>
    ''' <param name="destFileName"></param>
    ''' <param name="destDirectory"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function DecompressFile(ByRef inputFileName As String, ByRef destFileName As String, ByRef destDirectory As String) As Boolean
        ' Uses the same size lookup and read loop as UnZipFile, then writes the result to
        ' destDirectory\destFileName. Any error shows the full exception text and returns False.
        Try
            Dim zippedFileData As Byte() = System.IO.File.ReadAllBytes(inputFileName)
            Dim inStream As System.IO.MemoryStream = New System.IO.MemoryStream(zippedFileData)

            Dim gzipStream As GZipStream = New GZipStream(inStream, CompressionMode.Decompress)
            Dim size As Byte() = New Byte(3) {}
            ' Takes the same four bytes that UnZipFile uses, starting five bytes before the end,
            ' and converts them in platform byte order into the buffer length.
            inStream.Position = (inStream.Length - 5)
            inStream.Read(size, 0, 4)
            Dim originalLength As Integer = BitConverter.ToInt32(size, 0)
            inStream.Position = 0
            Dim buffer As Byte() = New Byte((originalLength - 1)) {}
            Dim readTotal As Integer = 0
            Dim readCount As Integer = -1
            While readTotal < originalLength AndAlso readCount <> 0
                readCount = gzipStream.Read(buffer, readTotal, originalLength - readTotal)
                readTotal += readCount
            End While
            gzipStream.Dispose()
            inStream.Dispose()
            System.IO.File.WriteAllBytes(destDirectory + "\" + destFileName, buffer)
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

#End Region

End Class
