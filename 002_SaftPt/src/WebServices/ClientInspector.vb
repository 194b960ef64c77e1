Imports System.ServiceModel.Channels
Imports System.ServiceModel.Dispatcher
Imports System.ServiceModel

Namespace WebServices

''' <summary>
''' Represents an IClientMessageInspector implementation whose BeforeSendRequest
''' allows callers to add arbitrary headers to all outgoing requests.
''' </summary>
Public Class ClientInspector
    Implements IClientMessageInspector

    ''' <summary>
    ''' Headers to be added to every outgoing request.
    ''' </summary>
    Property Headers As MessageHeader()

    ''' <summary>
    ''' Create a ClientInspector that adds the given header values to
    ''' every outgoing request.
    ''' </summary>
    ''' <param name="headers">Headers to be added to every outgoing request.</param>
    Public Sub New(ByVal ParamArray headers() As MessageHeader)
        Me.Headers = headers
    End Sub

    ''' <summary>
    ''' Add the specified message headers to every outgoing request.
    ''' </summary>
    ''' <param name="request">Request message.</param>
    ''' <param name="channel">Client channel</param>
    ''' <returns>Correlation state object, ignored.</returns>
    Function BeforeSendRequest(ByRef request As Message,
            channel As IClientChannel) As Object _
            Implements IClientMessageInspector.BeforeSendRequest
        ' A Nothing array leaves the request untouched. An empty array, which is what the
        ' constructor gets with no arguments, still clears every header but the action.
        If Me.Headers IsNot Nothing Then
            ' Every header already on the request is removed but the action, which the service
            ' dispatches on, so only the action and the supplied headers are sent.
            Dim action As String = request.Headers.Action
            request.Headers.Clear()
            request.Headers.Action = action

            ' Walking backwards while always inserting at position 0 keeps the array order. For
            ' headers A and B, B is inserted first, then A, which gives A, B.
            For i As Integer = Headers.Length - 1 To 0 Step -1
                request.Headers.Insert(0, Headers(i))
            Next
        End If
        Return request
    End Function

    ''' <summary>
    ''' Do nothing.
    ''' </summary>
    ''' <param name="reply">Reply.</param>
    ''' <param name="correlationState">Correlation state object, ignored.</param>
    Sub AfterReceiveReply(ByRef reply As Message,
            correlationState As Object) _
            Implements IClientMessageInspector.AfterReceiveReply
    End Sub

End Class
End Namespace
