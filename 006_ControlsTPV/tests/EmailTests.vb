''' <summary>
''' Mails go to the SMTP server of stubs/start.sh (127.0.0.1, ports 25 and 2525), which stores each
''' message in the maildir $MAILDIR; each test finds its message there by a unique subject.
''' </summary>
Public Class EmailTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own subject; Mensaje uses
    ''' it to pick that test's mail out of the shared maildir, even when other tests' mails are
    ''' there.
    ''' </summary>
    Private ReadOnly _asunto As String = "Prueba " & Guid.NewGuid().ToString("N")

    Private Function Mensaje() As String
        Dim dir = IO.Path.Combine(Environment.GetEnvironmentVariable("MAILDIR"), "new")
        ' Reads every file in the maildir's "new" folder and keeps those that contain this test's
        ' subject. Assert.Single then fails if the mail never arrived or arrived twice.
        Dim encontrados = IO.Directory.GetFiles(dir).Select(Function(f) IO.File.ReadAllText(f)).Where(Function(m) m.Contains(_asunto)).ToList()
        Assert.Single(encontrados)
        Return encontrados(0)
    End Function

    Private Shared Function Adjunto(contenido As String) As String
        Dim ruta = IO.Path.Combine(IO.Path.GetTempPath(), "adjunto-" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(ruta, contenido)
        Return ruta
    End Function

    <Fact>
    Public Sub SendEmail_envia_html_por_el_puerto_por_defecto()
        ' SendEmail takes no port argument. X-Peer, a header the receiving server adds, shows the
        ' mail came in from the local address.
        Call New Email().SendEmail("cliente@example.com", "tienda@example.com", "usuario", "clave", "127.0.0.1", _asunto, "<b>Hola</b>")
        Dim m = Mensaje()
        Assert.Contains("X-Peer: ('127.0.0.1'", m)
        ' The header must end right after the bare address, so no display name may be added to it
        ' here.
        Assert.Contains("From: tienda@example.com" & vbLf, m)
        Assert.Contains("To: cliente@example.com" & vbLf, m)
        Assert.Contains("Content-Type: text/html", m)
        Assert.Contains("<b>Hola</b>", m)
    End Sub

    <Fact>
    Public Sub SendEmailEx_con_puerto_nombre_y_texto_plano()
        Call New Email().SendEmailEx("cliente@example.com", "tienda@example.com", "Tienda Uno", "", "", "127.0.0.1", 2525, _asunto, "Texto plano", False, False, -1)
        Dim m = Mensaje()
        ' With a display name, the From header becomes the quoted name followed by the address in
        ' angle brackets.
        Assert.Contains("From: ""Tienda Uno"" <tienda@example.com>", m)
        Assert.Contains("Content-Type: text/plain", m)
        Assert.Contains(vbLf & "Texto plano", m)
    End Sub

    <Fact>
    Public Sub SetCredentials_y_SendEmailEx2_con_destinatarios_separados_por_punto_y_coma()
        Dim mail As New Email
        mail.SetCredentials(New EmailCredentials With {.Provider = "SMTP", .SMTPServer = "127.0.0.1", .SMTPPort = 2525, .SMTPProtocol = -1})
        mail.SendEmailEx2(New EmailMessage With {.FromAddress = "tienda@example.com", .FromName = "Tienda", .ToRecipients = "a@example.com;; b@example.com ;",
                                                 .Subject = _asunto, .Body = "<i>Dos</i>", .BodyIsHtml = True})
        Dim m = Mensaje()
        Assert.Contains("X-RcptTo: a@example.com, b@example.com" & vbLf, m)
        Assert.Contains("<i>Dos</i>", m)
    End Sub

    <Fact>
    Public Sub Los_adjuntos_viajan_y_se_vacian_tras_enviar_y_quedan_si_falla()
        Dim mail As New Email
        mail.AddAttachment(Adjunto("contenido del adjunto"))
        ' No server listens on port 1, so this send throws. The attachment added before it must
        ' still be there for the next send.
        Assert.ThrowsAny(Of Exception)(Sub() mail.SendEmailEx("c@example.com", "t@example.com", "T", "", "", "127.0.0.1", 1, _asunto, "x", False, False, -1))
        mail.SendEmailEx("c@example.com", "t@example.com", "T", "", "", "127.0.0.1", 2525, _asunto, "x", False, False, -1)
        ' This must run before the second send, because that mail's subject also contains _asunto
        ' and Assert.Single would then find two messages.
        Dim m = Mensaje()
        ' The disposition header shows the attachment travelled under its temporary file name, and
        ' the base64 check proves its content.
        Assert.Contains("content-disposition: attachment; filename=adjunto-", m)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("contenido del adjunto")), m)

        mail.SendEmailEx("c@example.com", "t@example.com", "T", "", "", "127.0.0.1", 2525, _asunto & " segundo", "x", False, False, -1)
        Dim segundo = IO.Directory.GetFiles(IO.Path.Combine(Environment.GetEnvironmentVariable("MAILDIR"), "new")).
            Select(Function(f) IO.File.ReadAllText(f)).Single(Function(t) t.Contains(_asunto & " segundo"))
        ' The second send on the same Email carries no attachment, so a successful send empties
        ' the list.
        Assert.DoesNotContain("attachment", segundo)
    End Sub

End Class
