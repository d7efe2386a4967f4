' Pushes the PLU lines of a sync file to every scale in BarCodeList and records which scales have
' received it. For each scale it connects, rereads the file from the top, sends each data line
' through DLLCall.SendLabelPLU, then disconnects. A scale that took the whole file gets a
' "[number]=OK" marker prepended to the file, and reruns use that marker to skip it. Once every
' scale has connected and succeeded, the file is moved into a dated backup folder.
Imports System.IO

Public Class SyncBarCodeClass

    ''' <summary>
    ''' Scales to update; each entry supplies its connection, the number used in its marker line and
    ''' the conversion of a file line into PLU data.
    ''' </summary>
    Dim BarCodeList As New List(Of BarCode)
    ''' <summary>
    ''' Section key searched for as "[0001]" by GetIniBz.
    ''' </summary>
    Private _Sc As String = "0001"
    Private _SendResult As Integer = 0

    Sub New()
        LoadIni()
    End Sub
    Private Function GetIniBz(ByVal sIniPath As String) As String
        Dim sr As New System.IO.StreamReader(sIniPath, System.Text.Encoding.Default)
        Dim sRval As String = sr.ReadToEnd
        sr.Close()
        If sRval.Contains("[" + _Sc + "]") Then

        End If
        Return "GM"
    End Function
    Private Sub LoadIni()

    End Sub
    Function SendPLUFormFile(ByVal sSyncFilePath As String) As Integer
        Dim sErrLine As String = ""
        Dim SendResult As Integer = 0
        Try


            Dim BkedSendOK As Boolean = True
            For i As Integer = 0 To BarCodeList.Count - 1
                BarCodeList(i).Conn()
                ' A positive ConnResultValue counts as connected and is also passed to
                ' SendLabelPLU as the link value.
                If BarCodeList(i).ConnResultValue > 0 Then
                    Dim SendOK As Boolean = True

                    ' Reopened for every scale, so each scale reads the file from its first line.
                    Dim sr As New System.IO.StreamReader(sSyncFilePath, System.Text.Encoding.Default)
                    Try

                    Dim sLine As String = sr.ReadLine
                    While Not sLine Is Nothing
                        ' Markers sit at the top of the file, so this is hit before any data;
                        ' SendOK is cleared so no second marker is written.
                        If sLine = "[" + BarCodeList(i).BarCodeNo + "]=OK" Then
                            SendOK = False
                            Exit While
                        End If

                        sErrLine = sLine

                        ' Other scales' markers start with "[" and are skipped, so in a file
                        ' beginning "[01]=OK" scale 01 stops at once while scale 02 still gets
                        ' every data line.
                        If Me.IfSendText(sLine) Then
                            _SendResult = DLLCall.SendLabelPLU(CInt(BarCodeList(i).ConnResultValue), BarCodeList(i).MakePLUInfoFormString(sLine))
                            ' Only 6 counts as success; any other code ends this scale's send, so
                            ' it gets no marker and the file is not backed up.
                            If Not _SendResult = 6 Then
                                MsgBox("发送数据失败，SendResult：" + _SendResult.ToString, MsgBoxStyle.Critical, "发送失败")
                                BkedSendOK = False
                                SendOK = False
                                Exit While

                            End If
                        End If

                        sLine = sr.ReadLine
                    End While
                    Finally
                        ' Closing the reader before WriteSendOKBz reopens the file keeps its read
                        ' handle from blocking that write; Disconnect runs even if reading throws.
                        sr.Close()
                        BarCodeList(i).Disconnect()
                    End Try

                    '写入sBarCodeNo
                    If SendOK Then
                        WriteSendOKBz(sSyncFilePath, BarCodeList(i).BarCodeNo)
                    End If
                Else
                    BkedSendOK = False
                End If
            Next
            ' A scale that fails to connect clears this flag, so the file is not backed up
            ' without reaching it.
            If BkedSendOK Then
                BuckUpSendOK(sSyncFilePath)

            End If
        Catch ex As Exception
            ' Any exception is shown and swallowed; thrown before the backup, it leaves the file
            ' in place for a later run.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "传输错误")
        End Try

        Return SendResult
    End Function
    Private Function IfSendText(ByVal sLine As String) As Boolean
        ' Checked first so Substring(0, 1) never runs on an empty line.
        If sLine = "" Then
            Return False
        End If
        If sLine.Substring(0, 1) = "[" Then
            Return False
        End If
        Return True
    End Function

    Private Sub BuckUpSendOK(ByVal sPath As String)
        Dim Auto As Integer = 0
        ' Example: for plu.txt the target is BarCodeBuck\<today>\plu.txt under the current
        ' directory; if taken, (1)plu.txt, then (2)plu.txt, until a free name turns up.
        Dim sBuckFilePath As String = System.IO.Directory.GetCurrentDirectory + "\BarCodeBuck\" + Format(Now, "yyyy-MM-dd") + "\" + My.Computer.FileSystem.GetName(sPath)
        While System.IO.File.Exists(sBuckFilePath)
            Auto += 1
            sBuckFilePath = System.IO.Directory.GetCurrentDirectory + "\BarCodeBuck\" + Format(Now, "yyyy-MM-dd") + "\" + "(" + Auto.ToString + ")" + My.Computer.FileSystem.GetName(sPath)
        End While
        If Not IO.Directory.Exists(My.Computer.FileSystem.GetParentPath(sBuckFilePath)) Then
            My.Computer.FileSystem.CreateDirectory(My.Computer.FileSystem.GetParentPath(sBuckFilePath))
        End If
        ' Copy followed by Kill moves the file out of its sync location.
        IO.File.Copy(sPath, sBuckFilePath)
        Kill(sPath)
    End Sub
    Private Sub WriteSendOKBz(ByVal sFilePath As String, ByVal sBz As String)
        '文件下标
        Dim Fs As New FileStream(sFilePath, FileMode.Open)

        Dim rs As New StreamReader(Fs, System.Text.Encoding.Default)
        ' Reading to the end leaves the stream positioned past the last byte.
        Dim sAll As String = rs.ReadToEnd
        ' Put first so later runs meet it before any data line.
        sAll = "[" + sBz + "]=OK" + vbCrLf + sAll
        Dim Sr As New StreamWriter(Fs, System.Text.Encoding.Default)
        ' Rewinding lets the writer overwrite from the start; the new text is longer than the old,
        ' so no old bytes remain after it.
        Fs.Seek(0, SeekOrigin.Begin)
        Sr.WriteLine(sAll)
        ' Flushed before Close because only the stream is closed, which would drop the writer's
        ' buffered text.
        Sr.Flush()
        Fs.Close()

    End Sub
End Class
