''' <summary>
''' Writes a one-line ticket file to the temp folder, attaches it to a ControlsTPV.Email, sends it
''' with SendEmailEx to a local server and prints a confirmation.
''' </summary>
Module Program
    Sub Main()
        Dim adjunto = IO.Path.Combine(IO.Path.GetTempPath(), "ticket.txt")
        IO.File.WriteAllText(adjunto, "Ticket 1001: 12,50 EUR")
        Dim mail As New ControlsTPV.Email
        mail.AddAttachment(adjunto)
        mail.SendEmailEx("cliente@example.com", "tienda@example.com", "Tienda 1", "", "", "127.0.0.1", 2525,
                         "Su ticket", "<p>Gracias por su compra.</p>", True, False, -1)
        Console.WriteLine("Enviado")
    End Sub
End Module
