''' <summary>
''' Declares two parameterless entry points in DhScalePluNet.dll that return an Integer status, and
''' getErr_Msg turns such a status into a display message. Matching is by exact text, so the status
''' must be passed in its string form. "0" yields a bare success banner. Each listed negative code
''' yields the code followed by its description. Any other text, such as "-8" or "-10", falls to
''' Case Else and gets the code plus a note that the status is unclear.
''' </summary>
Public Class DH_DLL_Call
    Declare Function dhSendPluDefault Lib "DhScalePluNet.dll" Alias "dhSendPluDefault" () As Integer
    Declare Function dhRcvRdDefault Lib "DhScalePluNet.dll" Alias "dhRcvRdDefault" () As Integer

    Public Shared Function getErr_Msg(ByVal nErr_Id As String) As String
        Select Case nErr_Id
            Case "0"
                Return "★★★下传成功★★★"
            Case "-1"
                Return nErr_Id.ToString & " 连接失败!"
            Case "-2"
                Return nErr_Id.ToString & " 通讯失败(服务器无响应，或服务器返回数据错误)!"
            Case "-3"
                Return nErr_Id.ToString & " 发送失败(写发送缓冲失败)!"
            Case "-4"
                Return nErr_Id.ToString & " 连接断开!"
            Case "-5"
                Return nErr_Id.ToString & " 待发送数据为空!"
            Case "-6"
                Return nErr_Id.ToString & " 用户手动退出!"
            Case "-7"
                Return nErr_Id.ToString & " 目标IP为空!"
            Case "-9"
                Return nErr_Id.ToString & " 通讯未全部成功，某IP出错，具体信息保存在return.txt中!"
            Case "-12"
                Return nErr_Id.ToString & " dhpluversion.int为空或设置错误!"
            Case "-13"
                Return nErr_Id.ToString & " dhplupathname.ini为空或设置错误!"
            Case "-14"
                Return nErr_Id.ToString & " dhplupathname.ini中读取的Plu路径不对,所指向的Plu文件不存在!"
            Case "-15"
                Return nErr_Id.ToString & " Plu文本为空或者设置错误(如:Plu版本与Plu文本内容不一致等)!"
            Case Else
                Return nErr_Id.ToString & " 错误状态不明确"
        End Select
    End Function
End Class
