' Endpoint behavior that hooks the given ClientInspector, and optionally a DebugInspector, into a
' client's message pipeline when the channel is built. Its other endpoint hooks do nothing.
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description

Namespace WebServices
Public Class InspectorBehavior
    Implements IEndpointBehavior
    ''' <summary>
    ''' When True, a DebugInspector is added after the header inspector.
    ''' </summary>
    Dim _debug As Boolean
    Property ClientInspector As ClientInspector

    Public Sub New(clientInspector As ClientInspector, debug As Boolean)
        Me.ClientInspector = clientInspector
        _debug = debug
    End Sub

    Public Sub Validate(endpoint As ServiceEndpoint) Implements IEndpointBehavior.Validate
    End Sub

    Public Sub AddBindingParameters(endpoint As ServiceEndpoint,
                                    bindingParameters As BindingParameterCollection) _
        Implements IEndpointBehavior.AddBindingParameters
    End Sub

    Public Sub ApplyDispatchBehavior(endpoint As ServiceEndpoint,
                                     endpointDispatcher As System.ServiceModel.Dispatcher.EndpointDispatcher) _
        Implements IEndpointBehavior.ApplyDispatchBehavior
    End Sub

    Public Sub ApplyClientBehavior(endpoint As ServiceEndpoint,
                                   clientRuntime As System.ServiceModel.Dispatcher.ClientRuntime) _
        Implements IEndpointBehavior.ApplyClientBehavior
        ' Checked here rather than in the constructor, so a Nothing inspector only fails once the
        ' client channel is built.
        If Me.ClientInspector Is Nothing Then
            Throw New InvalidOperationException _
                ("Caller must supply ClientInspector.")
        End If
        clientRuntime.MessageInspectors.Add(Me.ClientInspector)
        If _debug Then
            clientRuntime.MessageInspectors.Add(New DebugInspector())
        End If
    End Sub
End Class
End Namespace
