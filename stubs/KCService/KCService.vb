' Stand-in for KCService, the gift-card provider's ("Kargo") web-service proxy that 002's CardClass.vb
' calls (IService/Service: GetSecurityInfo, CheckCardStatus4Mall, LoadActivate4Mall). The real service
' is a third party's and can't be reached here. This one keeps its own small state in memory: the
' terminals that asked for security info and the cards activated so far, and answers in the
' provider's JSON (reasonCode "9051" = can be activated, "0000" = done).
Public Interface IService
    Function GetSecurityInfo(merchantId As String, terminalId As String) As Boolean
    Function CheckCardStatus4Mall(merchantId As String, terminalId As String, transId As String, cardNo As String, upc As String, trackData As String, transDate As String) As String
    Function LoadActivate4Mall(merchantId As String, terminalId As String, transId As String, cardNo As String, upc As String, trackData As String, amount As Double, transDate As String) As String
End Interface

Public Class Service
    Implements IService

    Private Shared ReadOnly Terminals As New HashSet(Of String)
    Private Shared ReadOnly Activated As New Dictionary(Of String, Double)

    Public Function GetSecurityInfo(merchantId As String, terminalId As String) As Boolean Implements IService.GetSecurityInfo
        If String.IsNullOrEmpty(merchantId) OrElse String.IsNullOrEmpty(terminalId) Then Return False
        SyncLock Terminals
            Terminals.Add(merchantId & "/" & terminalId)
        End SyncLock
        Return True
    End Function

    Public Function CheckCardStatus4Mall(merchantId As String, terminalId As String, transId As String, cardNo As String, upc As String, trackData As String, transDate As String) As String Implements IService.CheckCardStatus4Mall
        If Not Known(merchantId, terminalId) Then Return Reply(transId, "9999", "1", "terminal not signed in", "")
        SyncLock Activated
            If Activated.ContainsKey(upc & "/" & cardNo) Then Return Reply(transId, "9052", "1", "card already active", "ACTIVE")
        End SyncLock
        Return Reply(transId, "9051", "0", "card can be activated", "INACTIVE")
    End Function

    Public Function LoadActivate4Mall(merchantId As String, terminalId As String, transId As String, cardNo As String, upc As String, trackData As String, amount As Double, transDate As String) As String Implements IService.LoadActivate4Mall
        If Not Known(merchantId, terminalId) Then Return Reply(transId, "9999", "1", "terminal not signed in", "")
        If amount <= 0 Then Return Reply(transId, "9013", "1", "invalid amount", "INACTIVE")
        SyncLock Activated
            If Activated.ContainsKey(upc & "/" & cardNo) Then Return Reply(transId, "9052", "1", "card already active", "ACTIVE")
            Activated(upc & "/" & cardNo) = amount
        End SyncLock
        Return Reply(transId, "0000", "0", "activated", "ACTIVE")
    End Function

    Private Shared Function Known(merchantId As String, terminalId As String) As Boolean
        SyncLock Terminals
            Return Terminals.Contains(merchantId & "/" & terminalId)
        End SyncLock
    End Function

    Private Shared Function Reply(transId As String, reason As String, response As String, message As String, status As String) As String
        Return "{""rchantTransactionID"":""" & transId & """,""responseCode"":""" & response & """,""reasonCode"":""" & reason &
               """,""responseMessage"":""" & message & """,""accountStatus"":""" & status & """}"
    End Function
End Class
