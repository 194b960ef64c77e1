<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Rows of VISA_OPER on the PostgreSQL database of the start script, run through Form1.DoAction
''' as Main.Start does. Each test gets its own PIN-pad journal folder.
''' </summary>
Public Class VisaTests
    ''' <summary>
    ''' ODBC connection string the helpers below use to read and write visa_oper directly. Its DSN
    ''' and credentials match the ones the constructor puts into PaymentSettings, so the helpers and
    ''' the program use the same database.
    ''' </summary>
    Private Const Conexion As String = "DSN=TPV;uid=tpv;pwd=tpv"
    ''' <summary>
    ''' Seed for operation codes, shared by all tests in a run. Ticks counts 100-nanosecond units,
    ''' so dividing by 10,000,000 gives whole seconds, and Mod 100,000,000 keeps the value below
    ''' 10^8, well inside Integer. For example, a seconds count ending in 12,345,678 seeds 12345678,
    ''' and each NuevaOperacion adds one to it.
    ''' </summary>
    Private Shared _codigo As Integer = CInt(DateTime.Now.Ticks \ 10000000 Mod 100000000)

    Public Sub New()
        ' Only the folder name is set here; the folder itself is not created. The "N" format gives
        ' 32 hex digits with no hyphens.
        Environment.SetEnvironmentVariable("TPVPC_DIR", IO.Path.Combine(IO.Path.GetTempPath(), "tpvpc-" & Guid.NewGuid().ToString("N")))
        ' These PaymentSettings fields are shared rather than per instance. Setting all of them
        ' before each test undoes changes a test makes, such as the empty key in
        ' Errores_del_terminal_quedan_en_RERROR_y_RDESCERR. Because parallel runs are disabled, no
        ' two tests change them at once.
        PaymentSettings._dsn = "TPV" : PaymentSettings._user = "tpv" : PaymentSettings._password = "tpv"
        PaymentSettings._trustedConnection = False
        PaymentSettings._shop = "T1" : PaymentSettings._cashbox = "C1"
        PaymentSettings._pinpadComercio = "999008881" : PaymentSettings._pinpadTerminal = "1" : PaymentSettings._pinpadClave = "qwertyasdf0123456789"
        ' With the invariant culture, decimals are formatted with a point.
        ' Importes_con_coma_decimal switches to es-ES to check the comma case.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' ODBC binds positional ? markers, so the values must come in the order of the markers, and
    ''' the empty parameter name plays no part in matching. A Nothing value becomes DBNull, which
    ''' stores SQL NULL in optional columns.
    ''' </summary>
    Private Shared Sub Ejecutar(sql As String, ParamArray valores() As Object)
        Using con As New OdbcConnection(Conexion), cmd As New OdbcCommand(sql, con)
            For Each v In valores
                cmd.Parameters.AddWithValue("", If(v, DBNull.Value))
            Next
            ' The connection is opened only after all parameters are added. The Using block closes
            ' it, and the command, even if ExecuteNonQuery throws.
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Fila(codigo As Integer) As DataRow
        ' The key is codigo together with shop T1 and cashbox C1, the same shop and cashbox the
        ' constructor gives the program.
        Using con As New OdbcConnection(Conexion), da As New OdbcDataAdapter("select * from visa_oper where codigo = ? and bocodi = 'T1' and cacodi = 'C1'", con)
            da.SelectCommand.Parameters.AddWithValue("", codigo)
            Dim dt As New DataTable
            da.Fill(dt)
            ' If no row matches, Rows(0) throws, so a missing operation fails the test at this
            ' point.
            Return dt.Rows(0)
        End Using
    End Function

    Private Shared Function NuevaOperacion(operacion As String, ticket As Integer, importe As Decimal, Optional moneda As String = Nothing,
                                           Optional pedido As Object = Nothing, Optional rts As Object = Nothing) As Integer
        _codigo += 1
        ' Deletes any row an earlier run left under the same key, so the insert that follows
        ' cannot collide with it.
        Ejecutar("delete from visa_oper where codigo = ? and bocodi = 'T1' and cacodi = 'C1'", _codigo)
        ' Only the request columns are filled here. The result columns prefixed with r stay NULL
        ' until the program writes them.
        Ejecutar("insert into visa_oper (codigo, bocodi, cacodi, operacion, pticket, pimporte, pmonedacod, ppedido, prts, pfecha) values (?, 'T1', 'C1', ?, ?, ?, ?, ?, ?, ?)",
                 _codigo, operacion, ticket, importe, moneda, pedido, rts, DateTime.Now)
        Return _codigo
    End Function

    ''' <summary>What Main.Start does once the command line is read.</summary>
    Private Shared Function Ejecuta(codigo As Integer) As DataRow
        ' Must be set before DoAction, which works on the operation stored under this code.
        PaymentSettings._idOper = codigo
        Dim f As New Form1
        f.DoAction()
        ' Rereads the row so the assertions see what DoAction wrote back.
        Return Fila(codigo)
    End Function

    <Fact>
    Public Sub Venta_autorizada_rellena_la_tarjeta_y_guarda_el_xml()
        Dim codigo = NuevaOperacion("V", 2001, 25.4D)
        Dim r = Ejecuta(codigo)
        Assert.Equal("S", r("ROK"))
        Assert.Equal("Autorizada", r("RRESULT"))
        Assert.Equal(0, r("RERROR"))
        Assert.Equal(25.4D, CDec(r("RIMPORTE")))
        Assert.Equal(10, CStr(r("RPEDIDO")).Length)
        Assert.NotEqual("", r("RRTS"))
        Assert.Matches("^\*{12}[0-9]{4}$", CStr(r("RTARGCLI")))
        ' The journal is looked up under the parent of the assembly folder, in a folder for the
        ' current day, in a file named with the shop, the cashbox and the code. Its pedido element
        ' must match RPEDIDO.
        Dim log = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Form1).Assembly.Location), "..", "comunications", "visa_sevired",
                                  DateTime.Now.ToString("yyyyMMdd"), "T1_C1_" & codigo & "_Venta.xml")
        Assert.Contains("<pedido>" & CStr(r("RPEDIDO")) & "</pedido>", IO.File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub Venta_sobre_el_limite_se_deniega_con_los_datos_EMV()
        ' An amount of 1000.01 is expected to be denied with code 190. RTEXT should then hold EMV
        ' tag lines, starting with 5F20 and a client name built from the ticket.
        Dim r = Ejecuta(NuevaOperacion("V", 2002, 1000.01D))
        Assert.Equal("N", r("ROK"))
        Assert.Equal("Denegada", r("RRESULT"))
        Assert.Equal("190", r("RCODRESP"))
        Assert.Equal("Denegada por el banco emisor de la tarjeta, por diversos motivos", r("RDESRESP"))
        Assert.StartsWith("5F20: CLIENTE 2002" & vbCrLf & "5F25: ", CStr(r("RTEXT")))
        Assert.Matches("9F26: [0-9A-F]{16}" & vbCrLf, CStr(r("RTEXT")))
    End Sub

    <Fact>
    Public Sub VentaDCC_rellena_la_divisa_y_deja_ROK_en_N()
        ' For a DCC sale, ROK stays N even though the currency fields are filled. USD comes back
        ' as the numeric code 840.
        Dim r = Ejecuta(NuevaOperacion("VD", 2003, 100D, moneda:="USD"))
        Assert.Equal("N", r("ROK"))
        Assert.Equal("840", r("RMONEDADIVISA"))
        Assert.Equal(111.76D, CDec(r("RIMPORTEDIVISA")))
        Assert.Equal(1.085D, CDec(r("RTASADIVSINCOMISION")))
        Assert.Equal("S", r("RPORECB"))
    End Sub

    <Fact>
    Public Sub Devolucion_de_una_venta_y_de_una_venta_desconocida()
        Dim venta = Ejecuta(NuevaOperacion("V", 2004, 30D))
        ' The refund passes the sale's RPEDIDO and RRTS as pedido and rts. It should keep the same
        ' card mask but get a new order number.
        Dim dev = Ejecuta(NuevaOperacion("D", 2005, 30D, pedido:=venta("RPEDIDO"), rts:=venta("RRTS")))
        Assert.Equal("S", dev("ROK"))
        Assert.Equal(venta("RTARGCLI"), dev("RTARGCLI"))
        Assert.NotEqual(venta("RPEDIDO"), dev("RPEDIDO"))
        ' An order number that matches no sale yields NO_ORIGINAL and ROK set to N.
        Dim mala = Ejecuta(NuevaOperacion("D", 2006, 30D, pedido:="0000000000", rts:="X"))
        Assert.Equal("N", mala("ROK"))
        Assert.Equal("NO_ORIGINAL", mala("RCODRESP"))
        Assert.StartsWith("Operación original no encontrada", CStr(mala("RDESRESP")))
    End Sub

    <Fact>
    Public Sub Totales_del_dia_por_marca_con_devoluciones_y_neto()
        Dim v1 = Ejecuta(NuevaOperacion("V", 3000, 10D))
        Ejecuta(NuevaOperacion("V", 3003, 5D))
        Ejecuta(NuevaOperacion("D", 3006, 4D, pedido:=v1("RPEDIDO"), rts:=v1("RRTS")))
        Ejecuta(NuevaOperacion("V", 3002, 7D))
        ' Worked example: the sales of 10 and 5 fall under VisaMaster (15.00) and the sale of 7
        ' under AMEX. The refund of 4 against the 10 sale gives VisaMaster a net total of 15 - 4 =
        ' 11.00. The expected text counts only the four operations made in this test.
        Dim r = Ejecuta(NuevaOperacion("T", 0, 0D))
        Assert.Equal("S", r("ROK"))
        Assert.Equal("AMEX" & vbCrLf & "   1 autorizaciones: 7.00" & vbCrLf & "   0 devoluciones: 0.00" & vbCrLf & "   TOTAL: 7.00" & vbCrLf &
                     "VisaMaster" & vbCrLf & "   2 autorizaciones: 15.00" & vbCrLf & "   1 devoluciones: 4.00" & vbCrLf & "   TOTAL: 11.00" & vbCrLf,
                     r("RTEXT"))
    End Sub

    <Fact>
    Public Sub Test_del_terminal()
        Assert.Equal("S", Ejecuta(NuevaOperacion("TE", 0, 0D))("ROK"))
    End Sub

    <Fact>
    Public Sub Operacion_sin_fila()
        ' ReadVisaOper, given a code with no row, throws a plain Exception carrying the message
        ' checked below.
        Dim ex = Assert.Throws(Of Exception)(Sub() Call New PinPad(New OdbcConnection(Conexion)).ReadVisaOper(-1, "T1", "C1", Nothing))
        Assert.Equal("Número operación VISA no encontrada", ex.Message)
    End Sub

    <Fact>
    Public Sub Una_escritura_fallida_no_deja_abierta_la_conexion()
        Dim codigo = NuevaOperacion("TE", 0, 0D)
        Dim pinpad As New PinPad(New OdbcConnection(Conexion))
        Dim rVisa As DataRow = Nothing
        pinpad.ReadVisaOper(codigo, "T1", "C1", rVisa)
        ' A MaxLength of -1 turns off the DataTable's length check. The over-long value therefore
        ' reaches the database and makes the write inside Test fail there.
        rVisa.Table.Columns("CACODI").MaxLength = -1
        rVisa("CACODI") = "C1-demasiado-largo"
        Assert.Throws(Of Exception)(Sub() pinpad.Test(rVisa))
        ' Reading the row again and running Test on the same PinPad must succeed, which also shows
        ' that the failed write left no connection open.
        pinpad.ReadVisaOper(codigo, "T1", "C1", rVisa)
        pinpad.Test(rVisa)
        Assert.Equal("S", Fila(codigo)("ROK"))
    End Sub

    <Fact>
    Public Sub Devolucion_sin_original_y_comprobar_operacion_para_llamadores()
        Dim codigo = NuevaOperacion("D", 4001, 12D)
        ' Set the same way Ejecuta does, because these calls go to PinPad directly instead of
        ' through Form1.
        PaymentSettings._idOper = codigo
        Dim pinpad As New PinPad(New OdbcConnection(Conexion))
        Dim rVisa As DataRow = Nothing
        pinpad.ReadVisaOper(codigo, "T1", "C1", rVisa)
        ' The calls run in the order Inicia, DevolucionSinOriginal, Para, and Inicia must report
        ' True before the refund is made.
        Assert.True(pinpad.Inicia(rVisa))
        pinpad.DevolucionSinOriginal(rVisa)
        pinpad.Para()
        Assert.Equal("S", Fila(codigo)("ROK"))

        ' cod, desc and xml receive each call's results and are overwritten by the next call.
        Dim tpv As New TPVPC, cod As Integer, desc As String = "", xml As String = ""
        tpv.Inicia(cod, desc)
        tpv.Venta(4002, 8D, cod, desc, xml)
        tpv.ComprobarOperacion(4002, "PAGO", cod, desc, xml)
        Assert.Equal(0, cod)
        Assert.Contains("<factura>4002</factura>", xml)
        ' Ticket 4003 was never sold, so the check answers NO_ENCONTRADA.
        tpv.ComprobarOperacion(4003, "PAGO", cod, desc, xml)
        Assert.Contains("<codigo>NO_ENCONTRADA</codigo>", xml)
        tpv.Para()
    End Sub

    <Fact>
    Public Sub Errores_del_terminal_quedan_en_RERROR_y_RDESCERR()
        ' A negative amount is rejected with -13, and RDESCERR holds a text about a wrongly
        ' formatted parameter.
        Dim r = Ejecuta(NuevaOperacion("V", 5001, -5D))
        Assert.Equal(-13, r("RERROR"))
        Assert.StartsWith("El formato de algún parámetro es incorrecto", CStr(r("RDESCERR")))
        Assert.Equal("N", r("ROK"))
        ' An empty key fails with -5 before any result is produced, so RRESULT stays NULL.
        PaymentSettings._pinpadClave = ""
        r = Ejecuta(NuevaOperacion("V", 5002, 5D))
        Assert.Equal(-5, r("RERROR"))
        Assert.True(IsDBNull(r("RRESULT")))
    End Sub

    <Fact>
    Public Sub Importes_con_coma_decimal()
        ' es-ES writes decimals with a comma, yet the amount must still come back as 12.5.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Dim r = Ejecuta(NuevaOperacion("V", 5003, 12.5D))
        Assert.Equal("S", r("ROK"))
        Assert.Equal(12.5D, CDec(r("RIMPORTE")))
    End Sub

    <Fact>
    Public Sub Descripciones_de_denegacion()
        Dim t As New TPVPC
        ' Codes 107 and 167 share one description. An empty code or an unknown one (999) gives an
        ' empty string. Code -40 has a text only under fnDllIniTpvpcLatente, not under the Ext
        ' variant.
        Assert.Equal(t.GetDescError(TPVPC.functionName.denegacionVenta, "107"), t.GetDescError(TPVPC.functionName.denegacionVenta, "167"))
        Assert.Equal("Número de tarjeta inexistente", t.GetDescError(TPVPC.functionName.denegacionVenta, "9112"))
        Assert.Equal("", t.GetDescError(TPVPC.functionName.denegacionVenta, ""))
        Assert.Equal("", t.GetDescError(TPVPC.functionName.denegacionVenta, "999"))
        Assert.Equal("", t.GetDescError(TPVPC.functionName.fnDllIniTpvpcLatenteExt, "-40"))
        Assert.Equal("Versión de de la librería caducada.", t.GetDescError(TPVPC.functionName.fnDllIniTpvpcLatente, "-40"))
    End Sub

End Class
