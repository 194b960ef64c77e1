<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The WCF clients against the tax authority's stand-in of stubs/start.sh. CreateObject finds its
''' certificates in the working directory, $SAFTPT_DIR.
''' </summary>
Public Class SaftPtTests
    ''' <summary>
    ''' Credentials the service accepts. Senha_errada_da_un_fault keeps the user and changes only
    ''' the password.
    ''' </summary>
    Private Const Usuario As String = "599999993/0037"
    Private Const Clave As String = "testes1234"

    ''' <summary>
    ''' Mono reads no application settings inside the test runner's AppDomain, so My.Settings gets
    ''' the values of the program's own config file (SaftPt.exe.config) here, as the program does.
    ''' </summary>
    Shared Sub New()
        ' The settings class lives in the program assembly, so it is reached by name through
        ' reflection. Default is a shared property, hence GetValue(Nothing).
        Dim settings = CType(GetType(Form1).Assembly.GetType("SaftPt.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.SettingsBase)
        ' Given the assembly path, OpenExeConfiguration opens the config file beside it, named
        ' after the assembly plus ".config".
        Dim config = Configuration.ConfigurationManager.OpenExeConfiguration(GetType(Form1).Assembly.Location)
        For Each s As Configuration.SettingElement In CType(config.GetSection("applicationSettings/SaftPt.My.MySettings"), Configuration.ClientSettingsSection).Settings
            ' ValueXml is the value element of each setting, and its inner text is the raw string,
            ' stored through the SettingsBase indexer under the setting's name. A shared
            ' constructor runs once, before the class is first used.
            settings(s.Name) = s.Value.ValueXml.InnerText
        Next
    End Sub

    Public Sub New()
        ' Set again for every test, because Certificado_caducado_detiene_CreateObject moves the
        ' working directory elsewhere.
        Environment.CurrentDirectory = Environment.GetEnvironmentVariable("SAFTPT_DIR")
    End Sub

    Private Shared Function NuevaSerie() As String
        ' "T" plus 12 upper-case hex digits gives a 13-character series name that changes on each
        ' call, so a test does not register a series that already exists.
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 12).ToUpper()
    End Function

    ''' <summary>Clicks a button of the shown form and returns the text of the message box it opens.</summary>
    Private Shared Function Pulsa(boton As Button) As String
        Dim texto As String = Nothing
        ' A Forms timer raises Tick from the UI message loop, and that loop keeps running while
        ' PerformClick waits on the modal message box.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           ' The box is found by type name and its text is read
                                           ' from a private field through reflection, because the
                                           ' message box exposes its text in no other way.
                                           texto = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                           ' Stopping first keeps later ticks from searching
                                           ' again. Closing the box lets PerformClick return, and
                                           ' Exit For leaves the loop because closing changes
                                           ' OpenForms.
                                           t.Stop()
                                           f.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
            t.Start()
            boton.PerformClick()
        End Using
        ' Stays Nothing if the click opened no message box.
        Return texto
    End Function

    <Fact>
    Public Sub Registar_serie_en_JSON_y_serie_repetida()
        Dim ws = AT_ComunicacionSeries.CreateObject(True, Usuario, Clave, "")
        Dim serie = NuevaSerie()
        ' The start date also carries a time, 13:45.
        Dim json = "{""serie"":""" & serie & """,""tipoSerie"":""N"",""classeDoc"":""MG"",""tipoDoc"":""GT"",""numInicialSeq"":1," &
                   """dataInicioPrevUtiliz"":""2030-01-15T13:45:00"",""numCertSWFatur"":""0"",""meioProcessamento"":""PI""}"
        Dim r = JObject.Parse(ws.MyRegistarSerie(json))
        Assert.Equal("0", CStr(r("infoResultOper")("codResultOper")))
        Assert.Equal(serie, CStr(r("infoSerie")("serie")))
        Assert.Equal("A", CStr(r("infoSerie")("estado")))
        ' Only the date 2030-01-15 is expected back; the 13:45 from the input is gone.
        Assert.Equal(New Date(2030, 1, 15), CDate(r("infoSerie")("dataInicioPrevUtiliz")))
        Assert.Matches("^[A-Z2-7]{8}$", CStr(r("infoSerie")("codValidacaoSerie")))
        ' Registering the same series a second time returns 4001 instead of 0.
        r = JObject.Parse(ws.MyRegistarSerie(json))
        Assert.Equal("4001", CStr(r("infoResultOper")("codResultOper")))
    End Sub

    <Fact>
    Public Sub Finalizar_consultar_y_anular_series()
        Dim ws = AT_ComunicacionSeries.CreateObject(True, Usuario, Clave, "")
        Dim s1 = NuevaSerie(), s2 = NuevaSerie()
        ' One series goes through the plain call and one through the Async call. Their validation
        ' codes are needed later for finalizar and anular.
        Dim cod1 = ws.registarSerie(s1, "N", "MG", "GT", "1", Today, "0", "PI").infoSerie.codValidacaoSerie
        Dim cod2 = ws.registarSerieAsync(s2, "N", "MG", "GT", "1", Today, "0", "PI").Result.registarSerieResp.infoSerie.codValidacaoSerie

        ' A range from yesterday to tomorrow covers today's registration, and exactly one series
        ' matches s1.
        Dim consulta = ws.consultarSeries(s1, Nothing, Nothing, Nothing, Nothing, Today.AddDays(-1), Today.AddDays(1), Nothing, Nothing)
        Assert.Equal(cod1, Assert.Single(consulta.infoSerie).codValidacaoSerie)

        Assert.Equal("F", ws.finalizarSerie(s1, "MG", "GT", cod1, "25", "Fim do ano").infoSerie.estado)
        ' Finalizing an already finished series a second time gives 4003.
        Assert.Equal("4003", ws.finalizarSerieAsync(s1, "MG", "GT", cod1, "26", "").Result.finalizarSerieResp.infoResultOper.codResultOper)
        ' anular with declaracaoNaoEmissao False is refused with 4005. With True the series moves
        ' to state N. A wrong validation code gives 4002.
        Assert.Equal("4005", ws.anularSerie(s2, "MG", "GT", cod2, "Erro", False).infoResultOper.codResultOper)
        Assert.Equal("N", ws.anularSerieAsync(s2, "MG", "GT", cod2, "Erro", True).Result.anularSerieResp.infoSerie.estado)
        Assert.Equal("4002", ws.anularSerie(s2, "MG", "GT", "XXXXXXXX", "Erro", True).infoResultOper.codResultOper)

        ' Other series registered today can match these filters too, so the list is narrowed to s1
        ' and s2 and sorted before the comparison.
        Dim estados = ws.consultarSeriesAsync(Nothing, "N", "MG", "GT", Nothing, Today, Today, Nothing, "PI").Result.consultarSeriesResp.infoSerie.
            Where(Function(i) i.serie = s1 OrElse i.serie = s2).Select(Function(i) i.serie & "=" & i.estado).OrderBy(Function(x) x)
        Assert.Equal({s1 & "=F", s2 & "=N"}.OrderBy(Function(x) x), estados)
    End Sub

    <Fact>
    Public Sub Documento_de_transporte_en_JSON_y_campos_en_falta()
        Dim ws = AT_DocumentosTransporte.CreateObject(True, Usuario, Clave, "")
        Dim numero = "GT T/" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim doc As New JObject From {
            {"TaxRegistrationNumber", "599999993"}, {"CompanyName", "Empresa"}, {"DocumentNumber", numero},
            {"CompanyAddress", New JObject From {{"Addressdetail", "Rua 1"}, {"City", "Lisboa"}, {"PostalCode", "1000-001"}}},
            {"AddressFrom", New JObject From {{"Addressdetail", "Rua 1"}, {"City", "Lisboa"}, {"PostalCode", "1000-001"}}},
            {"MovementDate", "2030-01-15"}, {"MovementType", 1}, {"CustomerTaxID", "999999990"}, {"MovementStartTime", "2030-01-15T10:00:00"},
            {"Line", New JArray(New JObject From {{"ProductDescription", "Artigo"}, {"Quantity", 2}, {"UnitOfMeasure", "UN"}})}}
        Dim r = JObject.Parse(ws.MyEnvioDocumentoTransporte(doc.ToString()))
        Assert.Equal("0", CStr(r("ResponseStatus")(0)("ReturnCode")))
        Assert.Equal(numero, CStr(r("DocumentNumber")))
        Assert.Matches("^[0-9]{9}$", CStr(r("ATDocCodeID")))

        ' With CompanyName removed, and a new number so it is not a duplicate, the service answers
        ' -100, names the missing field and returns no ATDocCodeID.
        doc.Remove("CompanyName")
        doc("DocumentNumber") = numero & "B"
        r = JObject.Parse(ws.MyEnvioDocumentoTransporte(doc.ToString()))
        Assert.Equal("-100", CStr(r("ResponseStatus")(0)("ReturnCode")))
        Assert.Contains("CompanyName", CStr(r("ResponseStatus")(0)("ReturnMessage")))
        Assert.Null(r("ATDocCodeID").ToObject(Of String))
    End Sub

    <Fact>
    Public Sub Senha_errada_da_un_fault()
        ' A wrong password surfaces as a FaultException, not as a result code.
        Dim ws = AT_ComunicacionSeries.CreateObject(True, Usuario, "otra", "")
        Dim ex = Assert.Throws(Of ServiceModel.FaultException)(Sub() ws.consultarSeries(Nothing, Nothing, Nothing, Nothing, Nothing, Today, Today, Nothing, Nothing))
        Assert.Contains("Senha errada", ex.Message)
    End Sub

    <Fact>
    Public Sub Certificado_caducado_detiene_CreateObject()
        ' The sibling folder "expired" holds a certificate that CreateObject must refuse. The
        ' refusal also writes SaftPtCertificateTest.xml there with IsExpired set to true.
        Environment.CurrentDirectory = IO.Path.Combine(Environment.GetEnvironmentVariable("SAFTPT_DIR"), "..", "expired")
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() AT_DocumentosTransporte.CreateObject(True, Usuario, Clave, ""))
        Assert.StartsWith("The certificate file SaftPtCertificateTest.pfx is expired", ex.Message)
        Assert.Contains("<IsExpired>true</IsExpired>", IO.File.ReadAllText("SaftPtCertificateTest.xml"))
    End Sub

    <Fact>
    Public Sub Bandas_de_aviso_que_no_muestran_mensaje()
        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath(), "cert-" & Guid.NewGuid().ToString("N") & ".pfx")
        Dim estado = IO.Path.ChangeExtension(archivo, ".xml")
        ' The state file takes the certificate's path with .xml in place of .pfx. With 61 days
        ' left, no message is shown.
        Certificate.CheckExpirationDate(Today.AddDays(61), archivo, "certificate")
        Assert.Contains("<DaysToExpiration>61</DaysToExpiration>", IO.File.ReadAllText(estado))
        Assert.Contains("<IsMessageShown>false</IsMessageShown>", IO.File.ReadAllText(estado))

        Dim anterior = Today.AddDays(-4).ToString("yyyy-MM-dd")
        ' LastMessageDate is set back four days. With 46 days left, the check still shows nothing
        ' and leaves that date unchanged.
        IO.File.WriteAllText(estado, IO.File.ReadAllText(estado).Replace("<LastMessageDate>0001-01-01T00:00:00</LastMessageDate>", "<LastMessageDate>" & anterior & "T00:00:00</LastMessageDate>"))
        Certificate.CheckExpirationDate(Today.AddDays(46), archivo, "certificate")
        Assert.Contains("<IsMessageShown>false</IsMessageShown>", IO.File.ReadAllText(estado))
        Assert.Contains("<LastMessageDate>" & anterior, IO.File.ReadAllText(estado))

        ' With a message dated today, the check at 45 days left again shows nothing.
        IO.File.WriteAllText(estado, IO.File.ReadAllText(estado).Replace("<LastMessageDate>" & anterior, "<LastMessageDate>" & Today.ToString("yyyy-MM-dd")))
        Certificate.CheckExpirationDate(Today.AddDays(45), archivo, "certificate")
        Assert.Contains("<IsMessageShown>false</IsMessageShown>", IO.File.ReadAllText(estado))
    End Sub

    <Fact>
    Public Sub Botones_generar_y_enviar_documento_de_transporte()
        ' Deleted first so the comparison reads the file this click writes, not one left over from
        ' before.
        IO.File.Delete("DocumentoTransporte.json")
        Using f As New Form1
            f.Show()
            Dim json = Pulsa(f.Controls("btnGenerarJsonDocumentoTransporte"))
            Assert.Equal(IO.File.ReadAllText("DocumentoTransporte.json"), json)
            Dim numero = CStr(JObject.Parse(json)("DocumentNumber"))
            ' This button sends the document just generated, so the reply must carry that
            ' document's number.
            Dim r = JObject.Parse(Pulsa(f.Controls("btnDocumentoTransporte")))
            Assert.Equal("0", CStr(r("ResponseStatus")(0)("ReturnCode")))
            Assert.Equal(numero, CStr(r("DocumentNumber")))
        End Using
    End Sub

    <Fact>
    Public Sub Boton_envio_comunicacion_series()
        Using f As New Form1
            f.Show()
            Dim r = JObject.Parse(Pulsa(f.Controls("btnComunicacionSeries")))
            Assert.Equal("0", CStr(r("infoResultOper")("codResultOper")))
            ' The series this button registers must start with S followed by today's date.
            Assert.StartsWith("S" & Today.ToString("yyyyMMdd"), CStr(r("infoSerie")("serie")))
        End Using
    End Sub

End Class
