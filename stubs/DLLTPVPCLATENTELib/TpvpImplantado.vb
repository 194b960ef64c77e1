' STAND-IN, not the bank's library. The real TPV-PC library drives a PIN pad and talks to the
' bank's host; neither can be had here. This plain replacement keeps the members that
' 001_Visa/src/TPVPC.vb calls, answers with 0 or one of the negative codes that TPVPC.vb's tables
' list, and fills the XML replies that PinPad.vb parses. A simulated card is derived from the
' ticket number; sales are authorised up to LIMITE and denied above it. Authorised operations
' are kept in a journal file (folder TPVPC_DIR, or the temp folder) so that refunds, totals and
' lookups see the operations of earlier runs.

Public Interface TpvpImplantado
    Function IniTpvpcLatente(comercio As String, terminal As String, clave As String, usuario As String, claveUsuario As String) As Integer
    Sub ParaTpvpcLatente()
    Function OperPinPad(importe As String, ticket As String, operacion As String, ByRef respuesta As String) As Integer
    Function OperPinPadDCC(importe As String, ticket As String, operacion As String, divisa As String, ByRef respuesta As String) As Integer
    Function TrataPetComContableTrj(importe As String, ticket As String, pedido As String, rts As String, ByRef respuesta As String) As Integer
    Function TrataPetDevSinOrigTrj(importe As String, ticket As String, ByRef respuesta As String) As Integer
    Function OperTotales(fecha As String, desgloseVisaMaster As String, desglosePorMarca As String, ByRef respuesta As String) As Integer
    Function OperConsulta(tarjeta As String, pedido As String, ticket As String, desde As String, hasta As String, operacion As String, importe As String, pagina As String, ByRef respuesta As String) As Integer
End Interface

Public Class TpvpImplantadoClass
    Implements TpvpImplantado

    Public Const LIMITE As Decimal = 1000D
    Private Const FORMATO_FECHA As String = "yyyyMMdd HHmmss"
    Private Const MONEDA As String = "978"
    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Private Shared ReadOnly Marcas() As String = {"VISA", "MASTERCARD", "AMEX"}
    ' Conversion table: numeric code, alphabetic code, name, symbol, decimals, rate per euro.
    Private Shared ReadOnly Divisas()() As String = {
        New String() {"840", "USD", "Dolar estadounidense", "$", "2", "1.0850"},
        New String() {"826", "GBP", "Libra esterlina", "£", "2", "0.8550"},
        New String() {"392", "JPY", "Yen", "¥", "0", "162.30"},
        New String() {"756", "CHF", "Franco suizo", "CHF", "2", "0.9450"}}
    Private Const COMISION_DCC As Decimal = 3D

    Private _comercio As String
    Private _terminal As String
    Private _iniciado As Boolean

    ''' <summary>One authorised operation as the journal keeps it.</summary>
    Private Class Operacion
        Public Fecha As DateTime
        Public Tipo As String
        Public Ticket As String
        Public Importe As Decimal
        Public Marca As String
        Public Tarjeta As String
        Public Caducidad As String
        Public Titular As String
        Public Pedido As String
        Public Rts As String
        Public Autorizacion As String
    End Class

    Private Shared Function JournalPath() As String
        Dim dir As String = Environment.GetEnvironmentVariable("TPVPC_DIR")
        If String.IsNullOrEmpty(dir) Then dir = IO.Path.GetTempPath()
        IO.Directory.CreateDirectory(dir)
        Return IO.Path.Combine(dir, "tpvpc_journal.txt")
    End Function

    Private Shared Function LeerJournal() As List(Of Operacion)
        Dim lista As New List(Of Operacion)
        If Not IO.File.Exists(JournalPath()) Then Return lista
        For Each linea In IO.File.ReadAllLines(JournalPath())
            Dim c = linea.Split(ControlChars.Tab)
            If c.Length < 11 Then Continue For
            lista.Add(New Operacion With {.Fecha = DateTime.ParseExact(c(0), FORMATO_FECHA, Inv), .Tipo = c(1), .Ticket = c(2),
                      .Importe = Decimal.Parse(c(3), Inv), .Marca = c(4), .Tarjeta = c(5), .Caducidad = c(6), .Titular = c(7),
                      .Pedido = c(8), .Rts = c(9), .Autorizacion = c(10)})
        Next
        Return lista
    End Function

    ''' <summary>Numbers the new operation from the journal and appends it.</summary>
    Private Function Registrar(tipo As String, ticket As String, importe As Decimal, tarjeta As Operacion) As Operacion
        Dim secuencia As Integer = LeerJournal().Count + 1
        Dim ahora As DateTime = DateTime.Now
        Dim op As New Operacion With {.Fecha = ahora, .Tipo = tipo, .Ticket = ticket, .Importe = importe, .Marca = tarjeta.Marca,
            .Tarjeta = tarjeta.Tarjeta, .Caducidad = tarjeta.Caducidad, .Titular = tarjeta.Titular,
            .Pedido = ahora.ToString("yyMMdd") & (secuencia Mod 10000).ToString("0000"),
            .Rts = ahora.ToString("yyyyMMddHHmmss") & secuencia.ToString("000000"),
            .Autorizacion = ((secuencia * 7919L + importe * 100) Mod 1000000).ToString("000000")}
        IO.File.AppendAllText(JournalPath(), String.Join(ControlChars.Tab, {op.Fecha.ToString(FORMATO_FECHA, Inv), op.Tipo, op.Ticket,
            op.Importe.ToString(Inv), op.Marca, op.Tarjeta, op.Caducidad, op.Titular, op.Pedido, op.Rts, op.Autorizacion}) & vbLf)
        Return op
    End Function

    ''' <summary>The card the customer presents: brand and digits follow from the ticket number.</summary>
    Private Shared Function Tarjeta(ticket As String) As Operacion
        Dim n As Long = 0
        Long.TryParse(ticket, n)
        Dim marca As String = Marcas(CInt(Math.Abs(n) Mod Marcas.Length))
        Dim digitos As Integer = If(marca = "AMEX", 15, 16)
        Return New Operacion With {.Marca = marca,
            .Tarjeta = New String("*"c, digitos - 4) & (Math.Abs(n) * 7919 Mod 10000).ToString("0000"),
            .Caducidad = DateTime.Today.AddYears(3).ToString("MMyy"), .Titular = "CLIENTE " & ticket}
    End Function

    Private Shared Function LeerImporte(importe As String, ByRef valor As Decimal) As Boolean
        Return importe IsNot Nothing AndAlso Text.RegularExpressions.Regex.IsMatch(importe, "^[0-9]+\.[0-9]{2}$") AndAlso
            Decimal.TryParse(importe, Globalization.NumberStyles.AllowDecimalPoint, Inv, valor)
    End Function

    Private Shared Function Dinero(valor As Decimal) As String
        Return valor.ToString("0.00", Inv)
    End Function

    Private Function DatosOperacion(nombre As String, op As Operacion) As XElement
        Return New XElement(nombre,
            New XElement("importe", Dinero(op.Importe)), New XElement("moneda", MONEDA),
            New XElement("tarjetaClienteRecibo", op.Tarjeta), New XElement("tarjetaComercioRecibo", op.Tarjeta),
            New XElement("marcaTarjeta", op.Marca), New XElement("caducidad", op.Caducidad),
            New XElement("comercio", _comercio), New XElement("terminal", _terminal),
            New XElement("pedido", op.Pedido), New XElement("identificadorRTS", op.Rts),
            New XElement("fechaOperacion", op.Fecha.ToString("yyyy-MM-dd HH:mm:ss", Inv)),
            New XElement("factura", op.Ticket), New XElement("titularTarjeta", op.Titular),
            New XElement("estado", "F"), New XElement("resultado", "Autorizada"),
            New XElement("codigoRespuesta", op.Autorizacion), New XElement("operacionemv", "true"),
            New XElement("autenticadoPorPin", "TRUE"),
            New XElement("Literales", New XElement("literal", op.Tipo & " " & Dinero(op.Importe) & " EUR"),
                         New XElement("autenticadoPorPin", "Autenticado por PIN")))
    End Function

    Private Shared Function ErrorXml(codigo As String, mensaje As String) As String
        Return New XElement("Operaciones", New XElement("Error", New XElement("codigo", codigo), New XElement("mensaje", mensaje))).ToString()
    End Function

    Private Shared Function Hex(texto As String, longitud As Integer) As String
        Using sha = Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(texto))).Replace("-", "").Substring(0, longitud)
        End Using
    End Function

    Public Function IniTpvpcLatente(comercio As String, terminal As String, clave As String, usuario As String, claveUsuario As String) As Integer Implements TpvpImplantado.IniTpvpcLatente
        If String.IsNullOrEmpty(comercio) Then Return -3
        If String.IsNullOrEmpty(terminal) Then Return -4
        If String.IsNullOrEmpty(clave) Then Return -5
        _comercio = comercio
        _terminal = terminal
        _iniciado = True
        Return 0
    End Function

    Public Sub ParaTpvpcLatente() Implements TpvpImplantado.ParaTpvpcLatente
        _iniciado = False
    End Sub

    Public Function OperPinPad(importe As String, ticket As String, operacion As String, ByRef respuesta As String) As Integer Implements TpvpImplantado.OperPinPad
        Dim valor As Decimal
        If Not _iniciado Then Return -1
        If Not LeerImporte(importe, valor) Then Return -13
        Dim tarj As Operacion = Tarjeta(ticket)
        If valor > LIMITE Then
            ' Denied by the issuer (code 190): the terminal reports the EMV data of the attempt.
            Dim ahora As DateTime = DateTime.Now
            Dim semilla As String = ticket & "|" & importe & "|" & ahora.ToString("o")
            respuesta = New XElement("Operaciones", New XElement("resultadoOperacion",
                New XElement("importe", Dinero(valor)), New XElement("moneda", MONEDA),
                New XElement("tarjetaClienteRecibo", tarj.Tarjeta), New XElement("marcaTarjeta", tarj.Marca),
                New XElement("caducidad", tarj.Caducidad), New XElement("comercio", _comercio), New XElement("terminal", _terminal),
                New XElement("fechaOperacion", ahora.ToString("yyyy-MM-dd HH:mm:ss", Inv)), New XElement("factura", ticket),
                New XElement("estado", "F"), New XElement("resultado", "Denegada"), New XElement("codigoRespuesta", "190"),
                New XElement("Val5F20", tarj.Titular), New XElement("Val5F25", DateTime.Today.AddYears(-2).ToString("yyMM01")),
                New XElement("Val5F2A", "0" & MONEDA), New XElement("Val82", "1C00"), New XElement("Val9A", ahora.ToString("yyMMdd")),
                New XElement("Val9C", "00"), New XElement("Val9F10", Hex("IAD" & semilla, 14)), New XElement("Val9F1A", "0724"),
                New XElement("Val9F17", "03"), New XElement("Val9F26", Hex("AC" & semilla, 16)), New XElement("Val9F27", "00"),
                New XElement("Val9F33", "E0F8C8"), New XElement("Val9F40", "6000F0A001"), New XElement("Val9F34", "420300"),
                New XElement("Val9F37", Hex("UN" & semilla, 8)))).ToString()
            Return 0
        End If
        respuesta = New XElement("Operaciones", DatosOperacion("resultadoOperacion", Registrar("V", ticket, valor, tarj))).ToString()
        Return 0
    End Function

    Public Function OperPinPadDCC(importe As String, ticket As String, operacion As String, divisa As String, ByRef respuesta As String) As Integer Implements TpvpImplantado.OperPinPadDCC
        Dim valor As Decimal
        If Not _iniciado Then Return -1
        If Not LeerImporte(importe, valor) Then Return -13
        Dim d = Divisas.FirstOrDefault(Function(x) String.Equals(x(0), divisa, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(x(1), divisa, StringComparison.OrdinalIgnoreCase))
        If d Is Nothing Then Return -4
        Dim tarj As Operacion = Tarjeta(ticket)
        Dim tasa As Decimal = Decimal.Parse(d(5), Inv)
        Dim tasaComision As Decimal = Math.Round(tasa * (1 + COMISION_DCC / 100), 6)
        respuesta = New XElement("Operaciones", New XElement("resultadoConsulta",
            New XElement("divisas",
                New XElement("importeOriginal", Dinero(valor)), New XElement("monedaOriginal", MONEDA),
                New XElement("importeDivisa", Math.Round(valor * tasaComision, CInt(d(4))).ToString(Inv)),
                New XElement("codigoDivisa", d(0)), New XElement("nombreDivisa", d(2)), New XElement("simboloDivisa", d(3)),
                New XElement("formatoDivisa", d(4)), New XElement("porcentajeComision", Dinero(COMISION_DCC)),
                New XElement("porcentajeECB", "TRUE"), New XElement("tasaDivisaConComision", tasaComision.ToString(Inv)),
                New XElement("tasaDivisaSinComision", tasa.ToString(Inv)), New XElement("comercio", _comercio),
                New XElement("terminal", _terminal), New XElement("operContactLess", "FALSE"),
                New XElement("csb", "0000"), New XElement("nombreEntTermAct", "ENTIDAD SIMULADA"),
                New XElement("fechaValidezCambio", DateTime.Today.AddDays(1).ToString("yyyy-MM-dd"))),
            New XElement("firma", "N"),
            New XElement("InfoAuxiliar",
                New XElement("aux.PaisTarjeta", d(0)), New XElement("aux.MarcaTarjeta", tarj.Marca),
                New XElement("aux.TipoTarjeta", "CRE"), New XElement("aux.NumeroTarjeta", tarj.Tarjeta),
                New XElement("aux.NombreMarcaTarjeta", tarj.Marca)))).ToString()
        Return 0
    End Function

    Public Function TrataPetComContableTrj(importe As String, ticket As String, pedido As String, rts As String, ByRef respuesta As String) As Integer Implements TpvpImplantado.TrataPetComContableTrj
        Dim valor As Decimal
        If Not _iniciado Then Return -1
        If Not LeerImporte(importe, valor) OrElse String.IsNullOrEmpty(pedido) OrElse String.IsNullOrEmpty(rts) Then Return -3
        Dim original = LeerJournal().FirstOrDefault(Function(o) o.Tipo = "V" AndAlso o.Pedido = pedido AndAlso o.Rts = rts)
        If original Is Nothing Then
            respuesta = ErrorXml("NO_ORIGINAL", "Operación original no encontrada: pedido " & pedido & ", RTS " & rts)
            Return 0
        End If
        respuesta = New XElement("Operaciones", New XElement("comunicacionContable",
            DatosOperacion("resultadoComunicacion", Registrar("D", ticket, valor, original)))).ToString()
        Return 0
    End Function

    Public Function TrataPetDevSinOrigTrj(importe As String, ticket As String, ByRef respuesta As String) As Integer Implements TpvpImplantado.TrataPetDevSinOrigTrj
        Dim valor As Decimal
        If Not _iniciado Then Return -1
        If Not LeerImporte(importe, valor) Then Return -3
        respuesta = New XElement("Operaciones", New XElement("comunicacionContable",
            DatosOperacion("resultadoComunicacion", Registrar("D", ticket, valor, Tarjeta(ticket))))).ToString()
        Return 0
    End Function

    Private Shared Function Grupo(marca As String) As String
        Return If(marca = "VISA" OrElse marca = "MASTERCARD", "VisaMaster", marca)
    End Function

    Public Function OperTotales(fecha As String, desgloseVisaMaster As String, desglosePorMarca As String, ByRef respuesta As String) As Integer Implements TpvpImplantado.OperTotales
        Dim dia As DateTime
        If Not _iniciado Then Return -1
        If Not DateTime.TryParseExact(fecha, FORMATO_FECHA, Inv, Globalization.DateTimeStyles.None, dia) Then Return -3
        If Not {"S", "N"}.Contains(desgloseVisaMaster) OrElse Not {"S", "N"}.Contains(desglosePorMarca) Then Return -3
        Dim ops = LeerJournal().Where(Function(o) o.Fecha.Date = dia.Date).ToList()
        Dim grupos = ops.Select(Function(o) Grupo(o.Marca)).Distinct().OrderBy(Function(g) g).ToList()
        Dim marcasDe = Function(tipo As String) New XElement("Marcas", grupos.Select(Function(g)
                           Dim sel = ops.Where(Function(o) o.Tipo = tipo AndAlso Grupo(o.Marca) = g)
                           Return New XElement(g, New XElement("autorizadas", sel.Count()), New XElement("importe_autorizadas", Dinero(sel.Sum(Function(o) o.Importe))))
                       End Function))
        Dim neto = Function(g As String) Dinero(ops.Where(Function(o) Grupo(o.Marca) = g).Sum(Function(o) If(o.Tipo = "V", o.Importe, -o.Importe)))
        respuesta = New XElement("consultas", New XElement("resultadoConsultaTotales", New XElement("Totales",
            New XElement("fecha", dia.ToString("yyyy-MM-dd")),
            New XElement("Autorizaciones", marcasDe("V")), New XElement("Devoluciones", marcasDe("D")),
            New XElement("total_neto_visa_master", neto("VisaMaster")), New XElement("total_neto_amex", neto("AMEX")),
            New XElement("total_neto_diners", neto("DINERS")), New XElement("total_neto_jcb", neto("JCB"))))).ToString()
        Return 0
    End Function

    Public Function OperConsulta(tarjeta As String, pedido As String, ticket As String, desde As String, hasta As String, operacion As String, importe As String, pagina As String, ByRef respuesta As String) As Integer Implements TpvpImplantado.OperConsulta
        Dim ini, fin As DateTime
        If Not _iniciado Then Return -1
        If Not DateTime.TryParseExact(desde, FORMATO_FECHA, Inv, Globalization.DateTimeStyles.None, ini) OrElse
           Not DateTime.TryParseExact(hasta, FORMATO_FECHA, Inv, Globalization.DateTimeStyles.None, fin) Then Return -3
        Dim op = LeerJournal().LastOrDefault(Function(o) o.Ticket = ticket AndAlso o.Fecha >= ini AndAlso o.Fecha <= fin AndAlso
                                                 (String.IsNullOrEmpty(pedido) OrElse o.Pedido = pedido))
        If op Is Nothing Then
            respuesta = ErrorXml("NO_ENCONTRADA", "Ninguna operación del ticket " & ticket & " entre " & desde & " y " & hasta)
        Else
            respuesta = New XElement("Operaciones", DatosOperacion("resultadoOperacion", op)).ToString()
        End If
        Return 0
    End Function

End Class
