Imports System.Collections.ObjectModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description

''' <summary>
''' ServiceThrottling(calls, sessions, instances) on a service class: sets WCF's throttling
''' (MaxConcurrentCalls, MaxConcurrentSessions, MaxConcurrentInstances) for every host of it.
''' </summary>
<AttributeUsage(AttributeTargets.Class)>
Public NotInheritable Class ServiceThrottlingAttribute
    Inherits Attribute
    Implements IServiceBehavior

    ''' <summary>
    ''' One ServiceThrottlingBehavior per attribute instance holds the three limits. Each
    ''' IServiceBehavior method below forwards to it through a cast to the interface, because
    ''' ServiceThrottlingBehavior exposes those methods only as interface implementations.
    ''' </summary>
    Private ReadOnly _Throttle As New ServiceThrottlingBehavior

    ''' <summary>
    ''' Values go straight into the behavior, whose setters reject zero or negative numbers with
    ''' ArgumentOutOfRangeException when the attribute is constructed.
    ''' </summary>
    Public Sub New(ByVal maxConcurrentCalls As Integer, ByVal maxConcurrentSessions As Integer, ByVal maxConcurrentInstances As Integer)
        _Throttle.MaxConcurrentCalls = maxConcurrentCalls
        _Throttle.MaxConcurrentSessions = maxConcurrentSessions
        _Throttle.MaxConcurrentInstances = maxConcurrentInstances
    End Sub

    Public Sub AddBindingParameters(ByVal serviceDescription As ServiceDescription, ByVal serviceHostBase As ServiceHostBase, ByVal endpoints As Collection(Of ServiceEndpoint), ByVal bindingParameters As BindingParameterCollection) Implements IServiceBehavior.AddBindingParameters
        CType(_Throttle, IServiceBehavior).AddBindingParameters(serviceDescription, serviceHostBase, endpoints, bindingParameters)
    End Sub

    Public Sub ApplyDispatchBehavior(ByVal serviceDescription As ServiceDescription, ByVal serviceHostBase As ServiceHostBase) Implements IServiceBehavior.ApplyDispatchBehavior
        ' This forwarded call is the step where the behavior writes the limits onto the host's
        ' channel dispatchers.
        CType(_Throttle, IServiceBehavior).ApplyDispatchBehavior(serviceDescription, serviceHostBase)
    End Sub

    Public Sub Validate(ByVal serviceDescription As ServiceDescription, ByVal serviceHostBase As ServiceHostBase) Implements IServiceBehavior.Validate
        CType(_Throttle, IServiceBehavior).Validate(serviceDescription, serviceHostBase)
    End Sub
End Class
