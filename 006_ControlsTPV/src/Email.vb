' Sends one email over SMTP, built from plain connection settings and message fields. The public
' send methods first store an EmailCredentials record, then build an EmailMessage and pass it to
' SendEmail_int. SendEmail_int opens the SMTP client, fills a MailMessage, attaches the queued
' files and sends it. The queued attachment paths and the stored credentials are shared state kept
' between calls on the same Email instance, and the attachment list is emptied after each
' successful send.
Imports System.Net.Mail


Public Class EmailCredentials
    Public Provider As String
    Public SMTPServer As String
    Public SMTPPort As Integer
    Public SMTPUser As String
    Public SMTPPassword As String
    Public SMTPProtocol As Integer
    Public SMTPUseSSL As Boolean
    Public Param1 As String
    Public Param2 As String
    Public Param3 As String
    Public Param4 As String
End Class
Public Class EmailMessage
    Public FromAddress As String
    Public FromName As String
    Public ToRecipients As String
    Public Subject As String
    Public Body As String
    Public BodyIsHtml As Boolean
End Class


Public Class Email
    ''' <summary>
    ''' Set by SetCredentials or by either parameterised send method; SendEmailEx2 reads whatever
    ''' was stored by an earlier call.
    ''' </summary>
    Private _Credentials As EmailCredentials
    ''' <summary>
    ''' File paths only; each file is opened from disk at send time, not when it is added.
    ''' </summary>
    Private _attachments As New List(Of String)

    Sub SetCredentials(ByVal params As EmailCredentials)
        _Credentials = params
    End Sub
    Public Sub AddAttachment(filename As String)
        _attachments.Add(filename)
    End Sub
    Public Sub ClearAttachments()
        _attachments.Clear()
    End Sub


    ''' <summary>
    ''' Sends with port 0 and protocol 0, so SmtpClient picks its default port, and the 0 is still
    ''' applied as a protocol because only -1 skips that step. The body is always HTML and the
    ''' sender's display name is the address itself.
    ''' </summary>
    Public Sub SendEmail(ToEmail As String, FromEmail As String, UserSMTP As String, PasswordSMTP As String, ServerSMTP As String, Subject As String, Body As String)
        SetCredentials(New EmailCredentials With {
            .Provider = "" _
        , .SMTPServer = ServerSMTP _
        , .SMTPPort = 0 _
        , .SMTPUser = UserSMTP _
        , .SMTPPassword = PasswordSMTP _
        , .SMTPProtocol = 0 _
        , .SMTPUseSSL = False _
        , .Param1 = "" _
        , .Param2 = "" _
        , .Param3 = "" _
        , .Param4 = ""
        })
        SendEmail_int(New EmailMessage With {
            .FromName = FromEmail _
        , .FromAddress = FromEmail _
        , .ToRecipients = ToEmail _
        , .Subject = Subject _
        , .Body = Body _
        , .BodyIsHtml = True
        })
        ' Reached only when sending did not throw, so after a failure the queued attachments
        ' remain for the next call.
        ClearAttachments()
    End Sub
    Public Sub SendEmailEx(ToEmail As String, FromEmail As String, FromName As String, UserSMTP As String, PasswordSMTP As String, ServerSMTP As String, ServerPort As Integer, Subject As String, Body As String, esHTML As Boolean, usaSSL As Boolean, protocolVersion As Integer)
        SetCredentials(New EmailCredentials With {
            .Provider = "" _
        , .SMTPServer = ServerSMTP _
        , .SMTPPort = ServerPort _
        , .SMTPUser = UserSMTP _
        , .SMTPPassword = PasswordSMTP _
        , .SMTPProtocol = protocolVersion _
        , .SMTPUseSSL = usaSSL _
        , .Param1 = "" _
        , .Param2 = "" _
        , .Param3 = "" _
        , .Param4 = ""
        })
        SendEmail_int(New EmailMessage With {
            .FromName = FromName _
        , .FromAddress = FromEmail _
        , .ToRecipients = ToEmail _
        , .Subject = Subject _
        , .Body = Body _
        , .BodyIsHtml = esHTML
        })
        ClearAttachments()
    End Sub
    Public Sub SendEmailEx2(Message As EmailMessage)
        ' Both branches make the same call, so the provider text only needs to be non-null here.
        Select Case _Credentials.Provider.ToUpper()
            Case "SMTP"
                SendEmail_int(Message)

            Case Else
                SendEmail_int(Message)
        End Select
        ClearAttachments()
    End Sub

    Private Sub SendEmail_int(TPVMessage As EmailMessage)
        Dim Client As System.Net.Mail.SmtpClient = Nothing
        Dim attachment As String

        ' A port of 0 means "not given" and falls back to the host-only constructor.
        If _Credentials.SMTPPort <> 0 Then
            Client = New System.Net.Mail.SmtpClient(_Credentials.SMTPServer, _Credentials.SMTPPort)
        Else
            Client = New System.Net.Mail.SmtpClient(_Credentials.SMTPServer)
        End If

        Client.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network
        Client.UseDefaultCredentials = False
        Client.Credentials = New Net.NetworkCredential(_Credentials.SMTPUser, _Credentials.SMTPPassword)

        Client.EnableSsl = _Credentials.SMTPUseSSL
        ' ServicePointManager is process-wide, so any value other than -1 changes the protocol for
        ' every later connection in the process, not just this client.
        If _Credentials.SMTPProtocol <> -1 Then
            Net.ServicePointManager.SecurityProtocol = CType(_Credentials.SMTPProtocol, Net.SecurityProtocolType)
        End If

        Dim message = New System.Net.Mail.MailMessage()
        message.From = New MailAddress(TPVMessage.FromAddress, TPVMessage.FromName)
        If TPVMessage.ToRecipients.Contains(";") Then
            Dim tos() As String = TPVMessage.ToRecipients.Split(";"c)
            For i As Integer = 0 To tos.Length - 1
                If Not String.IsNullOrEmpty(tos(i).Trim) Then
                    message.To.Add(tos(i).Trim)
                End If
            Next
        Else
            message.To.Add(TPVMessage.ToRecipients)
        End If

        message.Subject = TPVMessage.Subject
        message.Body = TPVMessage.Body
        message.IsBodyHtml = TPVMessage.BodyIsHtml
        message.Priority = MailPriority.Normal

        Try
            ' A missing or unreadable file throws here, before Send, and the exception propagates
            ' to the caller.
            For Each attachment In _attachments
                message.Attachments.Add(New System.Net.Mail.Attachment(attachment))
            Next

            Client.Send(message)

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether or not sending failed, releasing the message, its attachment file
            ' handles and the client.
            message.Dispose()
            Client.Dispose()
        End Try


    End Sub


End Class
