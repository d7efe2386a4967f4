Imports KCService
Imports WcfClientClass
Imports System.Transactions
Imports WcfClientClass.MicrocodeClass
Imports MicrocodeShared.DoCodeScalebase
Imports AccessShared.AccessApp

''' <summary>
''' Holds one reply from the card service after Tools.Json_To_Object fills it; every field is kept
''' as text.
''' </summary>
Public Class KargoCard_Return
    Public Property rchantTransactionID As String = ""
    Public Property kargoCardTransactionID As String = ""
    Public Property responseCode As String = ""
    Public Property reasonCode As String = ""
    Public Property responseMessage As String = ""
    Public Property prepaidBalance As String = ""
    Public Property pointsBalance As String = ""
    Public Property expirationDate As String = ""
    Public Property accountStatus As String = ""
    Public Property feeAmount As String = ""
    Public Property promotionalMessage As String = ""
    ''' <summary>
    ''' Returns True only when reasonCode is exactly "0000"; regCard treats anything else as a
    ''' failure.
    ''' </summary>
    Public Function is_Ok() As Boolean
        If Me.reasonCode = "0000" Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns True only when reasonCode is exactly "9051", which can_Active takes as permission to
    ''' activate the card.
    ''' </summary>
    Public Function is_Can_Active() As Boolean
        If Me.reasonCode = "9051" Then Return True
        Return False
    End Function
End Class

''' <summary>
''' Carries the request values for one card. The same values feed the security check, the status
''' check and the activation call.
''' </summary>
Public Class KargoCardInfo
    Public Property Kargo As IService = New Service
    Public Property MerchantId As String = ""
    Public Property TerminalID As String = ""
    Public Property CheckTransID As String = ""
    Public Property TransID As String = ""
    Public Property CardNo As String = ""
    Public Property TrackData As String = ""
    Public Property TransDate As String = ""
    Public Property UPC As String = ""
    ''' <summary>
    ''' Defaults to 100 when not set. regCard converts it to Double before sending it.
    ''' </summary>
    Public Property Amount As Decimal = 100
    ''' <summary>
    ''' Replaces only TransID. TransDate keeps its old value, unlike reSetData.
    ''' </summary>
    Public Sub makeTransID()
        TransID = Tools.getRndNumber(12, 0)
    End Sub
    Public Function getSecurityInfo() As Boolean
        Return Kargo.GetSecurityInfo(MerchantId, TerminalID)
    End Function
    ''' <summary>
    ''' 激活卡,会按条件自动检查是否需要激活
    ''' </summary>
    Public Function reg_Card_SafeMode() As String
        Dim ok As Boolean = False
        Dim sret As String = ""
        ' The loop runs from 0 to 2, so there are at most three attempts with 500 ms between them.
        ' No attempt calls reSetData, so every retry sends the same TransID and TransDate.
        Dim retry_Count As Integer = 2
        Dim Delay As Integer = 500
        Try
            For i As Integer = 0 To retry_Count
                ok = Me.getSecurityInfo
                If ok = False Then
                    ' A failed security check returns this message only on the last attempt.
                    ' Earlier attempts sleep and retry.
                    If i >= retry_Count Then Return "检测安全信息出错!!"
                    Call Threading.Thread.Sleep(Delay)
                    Continue For
                End If
                ' Activation is attempted only after the status check returns "OK". If either step
                ' still fails on the last attempt, the loop ends and its failure text is returned.
                sret = can_Active()
                If sret <> "OK" Then
                    Call Threading.Thread.Sleep(Delay)
                    Continue For
                End If
                sret = regCard()
                If sret <> "OK" Then
                    Call Threading.Thread.Sleep(Delay)
                    Continue For
                End If
                If UCase(sret) = "OK" Then Exit For
            Next
            Return sret
        Catch ex As Exception
            Dim sMsg As String = "ERR:激活卡错误->"
            sMsg = sMsg & "[错误源]" & ex.Source & vbCrLf
            sMsg = sMsg & "[堆栈跟踪]" & ex.StackTrace & vbCrLf
            sMsg = sMsg & "[1级错误描述]" & ex.Message & vbCrLf
            If (Not ex.InnerException Is Nothing) Then
                sMsg = sMsg & "[2级错误描述]" & ex.InnerException.Message.ToString & vbCrLf
                If Not ex.InnerException.Source Is Nothing Then sMsg = sMsg & "[2级Source]" & ex.InnerException.Source.ToString & vbCrLf
            End If
            Return sMsg
        End Try
    End Function
    Public Sub reSetData()
        ' Uses a sortable timestamp with milliseconds and the local UTC offset.
        Me.TransDate = Format(Date.Now, "yyyy-MM-ddTHH:mm:ss.fffzzz")
        Me.TransID = Tools.getRndNumber(12, 0)
    End Sub
    Public Function regCard() As String
        Dim ok As Boolean = False
        Dim sret As String = "服务器错误!!"

        ' Runs the security check again even when reg_Card_SafeMode has just done it. If the check
        ' fails, sret keeps the default error text instead of a service reply.
        ok = getSecurityInfo()
        If ok Then sret = Kargo.LoadActivate4Mall(Me.MerchantId, Me.TerminalID, Me.TransID, Me.CardNo, Me.UPC, "", CDbl(Me.Amount), Me.TransDate)
        If sret Is Nothing Then Return "访问服务器出现错误!!返回空值"
        Dim jo As KargoCard_Return = Tools.Json_To_Object(sret, GetType(KargoCard_Return))
        ' An unparsable reply becomes reasonCode "xxxx", so is_Ok is False and the failure path
        ' formats the message.
        If jo Is Nothing Then
            jo = New KargoCard_Return
            jo.reasonCode = "xxxx"
            jo.responseMessage = "服务器连接失败"
        End If
        If jo.is_Ok Then
            Return "OK"
        Else
            ' Failure text looks like "[reasonCode][responseCode]message".
            sret = ("[" & jo.reasonCode & "][" & jo.responseCode & "]" & jo.responseMessage)
            Return sret
        End If
    End Function
    Public Function can_Active() As String
        Dim sret As String = "服务器错误!!"
        ' Sends CheckTransID rather than TransID, and also sends TrackData, which the activation
        ' call does not use.
        sret = Kargo.CheckCardStatus4Mall(Me.MerchantId, Me.TerminalID, Me.CheckTransID, _
                                          Me.CardNo, Me.UPC, Me.TrackData, Me.TransDate)

        If sret Is Nothing Then Return "访问服务器出现错误!!返回空值"
        Dim jo As KargoCard_Return = Tools.Json_To_Object(sret, GetType(KargoCard_Return))
        If jo Is Nothing Then
            jo = New KargoCard_Return
            jo.reasonCode = "xxxx"
            jo.responseMessage = "服务器连接失败"
        End If
        If jo.is_Can_Active Then Return "OK"
        ' The text starts with the "cannot activate" prefix and adds the account status before the
        ' message.
        sret = ("不能激活[" & jo.reasonCode & "][" & jo.responseCode & "]" & jo.accountStatus & " " & jo.responseMessage)
        Return sret
    End Function
End Class
