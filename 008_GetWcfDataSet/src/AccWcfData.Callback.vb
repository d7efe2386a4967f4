Partial Public Class AccWcfData
    Implements WcfProxy.IService1Callback, IDisposable

    ''' <summary>
    ''' What the object is made for. The value also goes to Acc._mode (E_SetMode): Data and
    ''' FromServer open Data\AccData.Mdb (DATA), ToServer the sales file (XS), and the relays
    ''' (WcfSvc, HttpWeb, DTSet, and 002's literal 2) the shared sales file (XSShared).
    ''' </summary>
    Public Enum SendMode
        Data = 0
        FromServer = 0
        ToServer = 1
        WcfSvc = 2
        HttpWeb = 2
        DTSet = 2
    End Enum

    Public Delegate Sub ServerSayEventHandler(ByVal sMessage As String)
    Public Delegate Sub d_ShowXX(ByVal sString As String)

    ''' <summary>
    ''' Writes one line to the log file (mode "APP" appends, any other mode starts the file anew)
    ''' and tells ServerSay's listeners the same text.
    ''' </summary>
    Private Sub WriteFile(ByVal sFile As String, ByVal sString As String, Optional ByVal sMode As String = "APP")
        Dim oWrite As IO.StreamWriter = Nothing
        Try
            If sMode = "APP" Then
                oWrite = New IO.StreamWriter(sFile, True, System.Text.Encoding.Default)
            Else
                oWrite = New IO.StreamWriter(sFile, False, System.Text.Encoding.Default)
            End If
            oWrite.WriteLine(Date.Now.ToString & ":" & sString)
        Catch ex As Exception

        Finally
            If Not oWrite Is Nothing Then
                oWrite.Close()
                oWrite.Dispose()
                oWrite = Nothing
            End If
        End Try
        RaiseEvent ServerSay(sString)
    End Sub

    Private Function GetZipSDataSet(ByVal dZip As Byte()) As DataSet
        Return ZipDbClass.DSClass.UnZipDataSet(dZip)
    End Function

    ' The server's pushes go to the callback object the client is built with (MeCallBack).
    Private Sub IService1Callback_ReceiveMessage(ByVal request As WcfProxy.ReceiveMessage) Implements WcfProxy.IService1Callback.ReceiveMessage
        MeCallBack.ReceiveMessage(request)
    End Sub

    Private Sub IService1Callback_CodsGetMessage(ByVal request As WcfProxy.CodsGetMessage) Implements WcfProxy.IService1Callback.CodsGetMessage
        MeCallBack.CodsGetMessage(request)
    End Sub

    Private Sub IService1Callback_ClientItemAdded(ByVal request As WcfProxy.ClientItemAdded) Implements WcfProxy.IService1Callback.ClientItemAdded
        MeCallBack.ClientItemAdded(request)
    End Sub

    Private Function IService1Callback_GetCardId(ByVal request As WcfProxy.GetCardIdSolicit) As WcfProxy.GetCardIdResponse Implements WcfProxy.IService1Callback.GetCardId
        Return MeCallBack.GetCardId(request)
    End Function

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                CloseClient()
                If Not Acc Is Nothing Then Acc.Close()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
