Option Strict On
Option Explicit On

''' <summary>
''' The callback object a Service1Client is created with (New InstanceContext(New CallBack)).
''' The server's pushes are taken and dropped; GetCardId is the one callback the server waits
''' for, and this client has no card to give.
''' </summary>
Public Class CallBack
    Implements WcfProxy.IService1Callback

    Public Sub ReceiveMessage(ByVal request As WcfProxy.ReceiveMessage) Implements WcfProxy.IService1Callback.ReceiveMessage
    End Sub

    Public Sub CodsGetMessage(ByVal request As WcfProxy.CodsGetMessage) Implements WcfProxy.IService1Callback.CodsGetMessage
    End Sub

    Public Sub ClientItemAdded(ByVal request As WcfProxy.ClientItemAdded) Implements WcfProxy.IService1Callback.ClientItemAdded
    End Sub

    Public Function GetCardId(ByVal request As WcfProxy.GetCardIdSolicit) As WcfProxy.GetCardIdResponse Implements WcfProxy.IService1Callback.GetCardId
        Return New WcfProxy.GetCardIdResponse("")
    End Function
End Class
