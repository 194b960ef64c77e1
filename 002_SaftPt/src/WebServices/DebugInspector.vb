Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Dispatcher

Namespace WebServices
''' <summary>
''' Writes each outgoing request and each incoming reply to the console. A message can be read
''' only once, so it is buffered and a fresh copy goes on in its place.
''' </summary>
Public Class DebugInspector
    Implements IClientMessageInspector

    Function BeforeSendRequest(ByRef request As Message, channel As IClientChannel) As Object _
            Implements IClientMessageInspector.BeforeSendRequest
        request = WriteMessage("Request", request)
        Return Nothing
    End Function

    Sub AfterReceiveReply(ByRef reply As Message, correlationState As Object) _
            Implements IClientMessageInspector.AfterReceiveReply
        reply = WriteMessage("Reply", reply)
    End Sub

    Private Shared Function WriteMessage(title As String, message As Message) As Message
        Dim buffer As MessageBuffer = message.CreateBufferedCopy(Integer.MaxValue)
        Console.WriteLine(title & ":" & Environment.NewLine & buffer.CreateMessage().ToString())
        Return buffer.CreateMessage()
    End Function
End Class
End Namespace
