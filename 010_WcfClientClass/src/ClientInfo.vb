Imports System.ServiceModel

''' <summary>
''' Tracks connected clients in two lists linked by UserId: Items holds each client's descriptive
''' record and CbIItems holds the callback proxy and channel used to reach it. AddClient and
''' RemoveClient keep the two lists in step, and the senders drop any client whose callback throws.
''' </summary>
<Serializable()> _
Public Class ClientInfo

    ''' <summary>
    ''' Records of connected clients. The public setter can swap in a new list, and after that every
    ''' method here works on the new list.
    ''' </summary>
    Private _Items As New List(Of ClientInfoBase)
    Public Property Items() As List(Of ClientInfoBase)
        Get
            Return _Items
        End Get
        Set(ByVal value As List(Of ClientInfoBase))
            _Items = value
        End Set
    End Property

    Private _CbIItems As New List(Of ClientCbiInfo)
    Public Property CbIItems() As List(Of ClientCbiInfo)
        Get
            Return _CbIItems
        End Get
        Set(ByVal value As List(Of ClientCbiInfo))
            _CbIItems = value
        End Set
    End Property

    ''' <summary>
    ''' Binds the three public delegate fields to the private senders, so callers can hold or invoke
    ''' a sender without reaching the private methods.
    ''' </summary>
    Sub New()
        SendToAllUser = New D_SendToAllUser(AddressOf SendMessageToAllUser)
        SendToOneUser = New D_SendToOneUser(AddressOf SendMessageToOneUser)
        SendToListUser = New D_SendToListUser(AddressOf SendMessageToListUser)
    End Sub

    '增加信息
    Public Sub AddClient(ByVal oAdd As ClientInfoBase, ByVal oCb As IServiceCallBack, ByVal oCC As IContextChannel)
        ' Any earlier entry for the same UserId is removed first, which aborts its channel. A
        ' re-login through here therefore leaves one record and one callback entry per id.
        Dim sId As String = oAdd.UserId
        RemoveClient(sId)
        oAdd.LoginTime = Date.Now
        oAdd.PrevTime = Date.Now
        oAdd.LastTime = Date.Now
        _Items.Add(oAdd)
        Dim oCBI As New ClientCbiInfo
        oCBI.UserId = oAdd.UserId
        oCBI.CallBackInstance = oCb
        oCBI.ClientChannel = oCC
        _CbIItems.Add(oCBI)
    End Sub
    ''' <summary>
    ''' sName must not be Nothing because Trim is called on it. A blank or all-space name is
    ''' replaced by a fixed anonymous label.
    ''' </summary>
    Public Sub AddClient(ByVal sId As String, ByVal sName As String, ByVal oMode As ClientInfoBase.ClientMode, ByVal oCb As IServiceCallBack, ByVal oCC As IContextChannel)
        Dim oAdd As New ClientInfoBase
        oAdd.UserId = sId
        If sName.Trim = "" Then
            oAdd.UserName = "匿名登陆"
        Else
            oAdd.UserName = sName
        End If
        oAdd.JoinMode = oMode
        AddClient(oAdd, oCb, oCC)
    End Sub
    Public Sub RemoveClient(sId As String)
        ' Matching is exact and case-sensitive. The query is deferred, so Count and the indexer
        ' each re-run it against the current list.
        Dim vRemove = From num In Items Where num.UserId = sId
        If vRemove.Count > 0 Then
            sId = vRemove(0).UserId
            _Items.RemoveAll(Function(o) o.UserId = sId)
        End If

        Dim vRemove2 = From num In CbIItems Where num.UserId = sId
        If vRemove2.Count > 0 Then
            Dim oCbi As ClientCbiInfo
            sId = vRemove2(0).UserId
            ' Every callback entry for the id has its channel aborted and closed before the
            ' entries are dropped.
            For Each oCbi In vRemove2
                Try
                    oCbi.ClientChannel.Abort()
                    oCbi.ClientChannel.Close()
                Catch ex As Exception
                    ' If either channel call throws, the original error is wrapped in an
                    ' ApplicationException. The callback entries for the id then stay in CbIItems,
                    ' while the Items record has already been removed.
                    Throw New ApplicationException(ex.Message, ex)
                End Try

            Next
            _CbIItems.RemoveAll(Function(o) o.UserId = sId)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first callback entry whose UserId matches exactly, or Nothing when the id is not
    ''' connected.
    ''' </summary>
    Public Function GetCallBackByUserId(sId As String) As ClientCbiInfo
        Dim vCbi = From num In CbIItems Where num.UserId = sId
        If vCbi.Count <= 0 Then
            Return Nothing
        Else
            Return vCbi(0)
        End If
    End Function
    Public Function GetInfoByUserId(sId As String) As ClientInfoBase
        Dim vCbi = From num In Items Where num.UserId = sId
        If vCbi.Count <= 0 Then
            Return Nothing
        Else
            Return vCbi(0)
        End If
    End Function
    Public Delegate Sub D_SendToAllUser(sId As String, sMessage As String, sMode As String)
    Public SendToAllUser As D_SendToAllUser = Nothing

    Public Delegate Sub D_SendToOneUser(sId As String, sMessage As String, sMode As String)
    Public SendToOneUser As D_SendToOneUser = Nothing

    Public Delegate Sub D_SendToListUser(sId As String, sMessage As String, sMode As String)
    Public SendToListUser As D_SendToListUser = Nothing
    ''' <summary>
    ''' Calls the sender synchronously, so it returns only after every callback has been tried.
    ''' </summary>
    Public Sub ChartToAllUser(sId As String, sMessage As String, sMode As String)
        SendMessageToAllUser(sId, sMessage, sMode)
    End Sub
    Public Sub ChartToOneUser(sId As String, sMessage As String, sMode As String)
        SendMessageToOneUser(sId, sMessage, sMode)
    End Sub
    Public Sub ChartToListUser(sId As String, sMessage As String, sMode As String)
        SendMessageToListUser(sId, sMessage, sMode)
    End Sub
    Private Sub MessageCallBackOk(ByVal ar As IAsyncResult)
    End Sub
   
    Private Sub SendMessageToAllUser(sId As String, sMessage As String, sMode As String)
        Dim oCbi As ClientCbiInfo = Nothing
        ' Walks from the end so that removing a failed client in the catch does not shift the
        ' indexes still to be visited.
        For i As Integer = CbIItems.Count - 1 To 0 Step -1
            Try
                oCbi = CbIItems(i)
                ' The sender is skipped by a case-insensitive match, so sender "a01" is not echoed
                ' to entry "A01". The lookups elsewhere compare exactly.
                If UCase(oCbi.UserId) <> UCase(sId) Then
                    ' Only the exact string "WCF" selects CodsGetMessage; any other mode,
                    ' including Nothing, goes to ReceiveMessage.
                    If sMode = "WCF" Then
                        oCbi.CallBackInstance.CodsGetMessage(sId, sMessage)
                    Else
                        oCbi.CallBackInstance.ReceiveMessage(sId, sMessage)
                    End If
                End If
            Catch ex As Exception
                ' A throwing callback is taken as a departed client and removed. If that removal
                ' itself throws, the exception leaves this method.
                RemoveClient(oCbi.UserId)
            End Try
        Next
    End Sub
    Private Sub SendMessageToOneUser(sId As String, sMessage As String, sMode As String)
        Dim oCbi As ClientCbiInfo = Nothing
        ' Here sId both selects the recipient and is passed as the first callback argument. An
        ' unknown id sends nothing.
        oCbi = GetCallBackByUserId(sId)
        If oCbi Is Nothing Then
            Exit Sub
        End If
        Try
            If sMode = "WCF" Then
                oCbi.CallBackInstance.CodsGetMessage(sId, sMessage)
            Else
                oCbi.CallBackInstance.ReceiveMessage(sId, sMessage)
            End If
        Catch ex As Exception
            RemoveClient(oCbi.UserId)
        End Try
    End Sub
    Private Sub SendMessageToListUser(sId As String, sMessage As String, sMode As String)
        ' Ids are split on commas without trimming, so "A,B" reaches A and B, while "A, B" looks
        ' up " B". Ids with no match are skipped silently by SendMessageToOneUser.
        Dim vId() As String = sId.Split(","c)
        For Each s In vId
            SendMessageToOneUser(s, sMessage, sMode)
        Next

    End Sub

End Class

''' <summary>
''' Pairs a user id with the duplex callback proxy and its channel, so senders can call the client
''' and RemoveClient can abort the connection.
''' </summary>
Public Class ClientCbiInfo
    Public Property ClientChannel As IContextChannel
    Public Property CallBackInstance As IServiceCallBack
    Public Property UserId As String = ""
End Class

<Serializable()> _
Public Class ClientInfoBase
    Public Enum ClientMode
        Cods = 0
        Pos = 1
        Ht = 2
        GetGx = 3
        SendXs = 4
        Monitor = 5
    End Enum
    ''' <summary>
    ''' Each new record gets a fresh GUID string, so two records for the same UserId still differ in
    ''' OnlyId.
    ''' </summary>
    Private _OnlyId As String = System.Guid.NewGuid.ToString
    Private _IpAddress As String = "LocalHost"
    ''' <summary>
    ''' Placeholder defaults. The second AddClient overload replaces UserId and UserName, but IP
    ''' address and host name keep these values unless set.
    ''' </summary>
    Private _UserId As String = "DefaultUser"
    Private _UserName As String = "DefaultUser"
    Private _HostName As String = "Web"
    Private _LoginTime As Date = Date.Now
    Private _PrevTime As Date = Date.Now
    Private _LastTime As Date = Date.Now

    Private _JoinMode As ClientMode = ClientMode.Cods
    Public Property JoinMode() As ClientMode
        Get
            Return _JoinMode
        End Get
        Set(ByVal value As ClientMode)
            _JoinMode = value
        End Set
    End Property

    Public Property OnlyId() As String
        Get
            Return _OnlyId
        End Get
        Set(ByVal value As String)
            _OnlyId = value
        End Set
    End Property

    Public Property LoginTime() As Date
        Get
            Return _LoginTime
        End Get
        Set(ByVal value As Date)
            _LoginTime = value
        End Set
    End Property

    Public Property PrevTime() As Date
        Get
            Return _PrevTime
        End Get
        Set(ByVal value As Date)
            _PrevTime = value
        End Set
    End Property

    Public Property Ipaddress() As String
        Get
            Return _IpAddress
        End Get
        Set(ByVal value As String)
            _IpAddress = value
        End Set
    End Property

    Public Property UserId() As String
        Get
            Return _UserId
        End Get
        Set(ByVal value As String)
            _UserId = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Public Property HostName() As String
        Get
            Return _HostName
        End Get
        Set(ByVal value As String)
            _HostName = value
        End Set
    End Property

    Public Property LastTime() As Date
        Get
            Return _LastTime
        End Get
        Set(ByVal value As Date)
            _LastTime = value
        End Set
    End Property

End Class
