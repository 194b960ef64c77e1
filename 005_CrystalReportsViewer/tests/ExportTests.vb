Imports CrystalDecisions.CrystalReports.Engine

''' <summary>The export jobs of Impresion.PrintReport, on the database and DSN of the start script.</summary>
Public Class ExportTests

    ''' <summary>
    ''' A report that covers every parameter kind and a prompt with a "12|" prefix. It has formulas
    ''' holding idLanguage markers and a subreport with its own formula. Its tables are one on the
    ''' main server, one on the remote server, and one whose location is Command. VentanasTests
    ''' reuses it.
    ''' </summary>
    Friend Const Ventas As String =
        "<report title='Ventas'><text>Listado</text><section name='Detalle'/>" &
        "<parameter name='Tienda' kind='String' prompt='12|Tienda'/><parameter name='Cantidad' kind='Number'/>" &
        "<parameter name='Importe' kind='Currency'/><parameter name='Fechas' kind='Date' range='true'/>" &
        "<formula name='Titulo'>&lt;idLanguage&gt;100&lt;/idLanguage&gt;</formula><formula name='Pie'>&lt;idLanguage&gt;101&lt;/idLanguage&gt;</formula>" &
        "<formula name='_EsPapelContinuo'>True</formula>" &
        "<table name='DOCUMENTS' server='TPV' database='VIEJA' location='VIEJA.dbo.DOCUMENTS'/>" &
        "<table name='ORDR' server='TPV_REMOTO' database='SAP' location='SAP.dbo.ORDR'/>" &
        "<table name='Consulta' server='TPV' database='VIEJA' location='Command'/>" &
        "<subreport name='Lineas'><formula name='Cabecera'>&lt;idLanguage&gt;100&lt;/idLanguage&gt;</formula></subreport></report>"
    ''' <summary>
    ''' Each "-p" is followed by a name and one value, and each "-r" by a name and two range ends;
    ''' numbers use a dot and dates are written as yyyy-MM-dd.
    ''' </summary>
    Friend Shared ReadOnly Valores As String() = {"-p", "Tienda", "T1", "-p", "Cantidad", "2.5", "-p", "Importe", "12.5", "-r", "Fechas", "2024-01-01", "2024-01-31"}

    Private Shared Function Exporta(dir As String, informe As String, ParamArray args() As String) As String()
        Dim txt = IO.Path.Combine(dir, Guid.NewGuid().ToString("N") & ".txt")
        ' Each export goes to a new GUID-named .txt in dir, so the lines returned belong to this
        ' run only.
        Assert.Equal(0, Ejecuta(dir, {informe}.Concat(args).Concat({"-txt", txt}).ToArray()))
        Return IO.File.ReadAllLines(txt)
    End Function

    <Fact>
    Public Sub Exporta_a_pdf_con_los_parametros_dados()
        Dim dir = Carpeta(), pdf = IO.Path.Combine(dir, "ventas.pdf")
        ' The PDF must show the prompt text in parentheses after the parameter name, and the range
        ' as "from .. to".
        Assert.Equal(0, Ejecuta(dir, {Informe(dir, "ventas.rpt", Ventas)}.Concat(Dsn).Concat(Valores).Concat({"-pdf", pdf}).ToArray()))
        Dim l = LineasPdf(pdf)
        Assert.Equal("Ventas", l(0))
        Assert.Contains("Parámetro Tienda (12|Tienda): T1", l)
        Assert.Contains("Parámetro Cantidad: 2.5", l)
        Assert.Contains("Parámetro Importe: 12.5", l)
        Assert.Contains("Parámetro Fechas: 2024-01-01 .. 2024-01-31", l)
    End Sub

    <Fact>
    Public Sub Exporta_a_texto_con_la_formula_de_seleccion()
        Dim dir = Carpeta()
        Dim l = Exporta(dir, Informe(dir, "ventas.rpt", Ventas), Dsn.Concat(Valores).Concat({"-sql", "{DOCUMENTS.TIPDOC} = 'F'"}).ToArray())
        ' The text export starts with the title and the report's text, followed by the parameters
        ' in declaration order.
        Assert.Equal({"Ventas", "Listado", "Parámetro Tienda (12|Tienda): T1"}, l.Take(3))
        Assert.Contains("Parámetro Fechas: 2024-01-01 .. 2024-01-31", l)
        Assert.Contains("Selección: {DOCUMENTS.TIPDOC} = 'F'", l)

        ' In one process the report stays cached; a later run without -sql is not filtered.
        Dim rpt = Informe(dir, "cache.rpt", Ventas), txt = IO.Path.Combine(dir, "cache.txt")
        Dim args = {rpt}.Concat(Dsn).Concat(Valores).Concat({"-txt", txt})
        Assert.Equal(0, New Impresion().PrintReport(args.Concat({"-sql", "{DOCUMENTS.TIPDOC} = 'F'"}).ToArray()))
        Assert.Contains("Selección: {DOCUMENTS.TIPDOC} = 'F'", IO.File.ReadAllLines(txt))
        ' Same .txt path as the run before, so the lines read next come only from this run without
        ' -sql.
        Assert.Equal(0, New Impresion().PrintReport(args.ToArray()))
        Assert.DoesNotContain("Selección: {DOCUMENTS.TIPDOC} = 'F'", IO.File.ReadAllLines(txt))
    End Sub

    <Fact>
    Public Sub Las_tablas_se_conectan_a_la_base_y_las_remotas_al_ERP()
        Dim dir = Carpeta(), rpt = Informe(dir, "ventas.rpt", Ventas)
        ' The -…SAP options give the DSN, database, user and password for the table on the remote
        ' server; the other tables keep the main Dsn values.
        Dim sap = {"-oSAP", "SAPDSN", "-dSAP", "SBO", "-uSAP", "sa", "-cSAP", "x"}
        ' With -typeSAP HANA the remote table's location becomes SBO."ORDR" with quotes, while the
        ' Command table keeps Command as its location.
        Dim l = Exporta(dir, rpt, Dsn.Concat(Valores).Concat(sap).Concat({"-typeSAP", "HANA"}).ToArray())
        Assert.Contains("Tabla DOCUMENTS: servidor=TPV base=tpv ubicación=tpv.dbo.DOCUMENTS usuario=tpv", l)
        Assert.Contains("Tabla ORDR: servidor=SAPDSN base=SBO ubicación=SBO.""ORDR"" usuario=sa", l)
        Assert.Contains("Tabla Consulta: servidor=TPV base=tpv ubicación=Command usuario=tpv", l)

        ' The report file gets a later write time, so the second run sees it as changed.
        IO.File.SetLastWriteTime(rpt, Now.AddMinutes(1))
        ' With -win the main tables switch to integrated security. ORDR keeps the sa login, and
        ' without -typeSAP its location returns to SBO.dbo.ORDR.
        l = Exporta(dir, rpt, Dsn.Concat(Valores).Concat(sap).Concat({"-win"}).ToArray())
        Assert.Contains("Tabla DOCUMENTS: servidor=TPV base=tpv ubicación=tpv.dbo.DOCUMENTS seguridad integrada", l)
        Assert.Contains("Tabla ORDR: servidor=SAPDSN base=SBO ubicación=SBO.dbo.ORDR usuario=sa", l)
    End Sub

    <Fact>
    Public Sub Traduce_indicaciones_y_formulas_con_el_idioma_y_el_propio()
        Dim dir = Carpeta()
        ' Both files define entry 12, and 194 expects the -lc file's text to take precedence over
        ' the -l file's.
        IO.File.WriteAllText(IO.Path.Combine(dir, "es.lng"), "12=Tienda general" & vbCrLf & "100=Ventas ""hoy""" & vbCrLf)
        IO.File.WriteAllText(IO.Path.Combine(dir, "propio.lng"), "12=Tienda de venta" & vbCrLf)
        Dim l = Exporta(dir, Informe(dir, "ventas.rpt", Ventas), Dsn.Concat(Valores).Concat({"-l", "es.lng", "-lc", "propio.lng"}).ToArray())
        Assert.Contains("Parámetro Tienda (Tienda de venta): T1", l)
        Dim titulo = Array.IndexOf(l, "Fórmula Titulo: // <idLanguage>100</idLanguage>")
        ' The formula is rewritten in two lines: the header line keeps the original marker as a //
        ' comment, and the next line is the translation as a quoted string. Inner quotes are
        ' doubled, so Ventas "hoy" becomes "Ventas ""hoy""".
        Assert.Equal("""Ventas """"hoy""""""", l(titulo + 1))
        ' Entry 101 is in neither language file, so the Pie formula is left as it was.
        Assert.Contains("Fórmula Pie: <idLanguage>101</idLanguage>", l)
        ' The subreport's formula is listed indented four spaces and is translated like the main
        ' report's.
        Assert.Contains("    Fórmula Cabecera: // <idLanguage>100</idLanguage>", l)
        ' The formula is True in the report XML and is expected as False in this export.
        Assert.Contains("Fórmula _EsPapelContinuo: False", l)
    End Sub

    <Fact>
    Public Sub Informe_firmado_se_exporta_y_modificado_o_sin_firma_se_rechaza()
        Dim dir = Carpeta(), rpt = Informe(dir, "firmado.rpt", "<report title='Firmado'/>")
        IO.File.WriteAllText(IO.Path.Combine(dir, "firma.lng"), "3033=Informe firmado modificado:" & vbCrLf)
        ' Signs the report file in place; the signed file then exports normally.
        Call New ReportSigner(rpt).SignReportFile()
        Assert.Equal("Firmado", Exporta(dir, rpt, Dsn)(0))

        ' One appended space is enough to make the signed file count as modified.
        IO.File.AppendAllText(rpt, " ")
        Dim txt = IO.Path.Combine(dir, "rechazado.txt")
        ' Entry 3033 of firma.lng becomes the start of the rejection message, which is followed by
        ' the report path; no export file may be written.
        Dim msg = Mensaje(Sub() Call New Impresion().PrintReport({rpt}.Concat(Dsn).Concat({"-l", IO.Path.Combine(dir, "firma.lng"), "-txt", txt}).ToArray()))
        Assert.Equal("Informe firmado modificado: " & rpt, msg)
        Assert.False(IO.File.Exists(txt))
        ' With -debug the same modified file exports anyway.
        Assert.Equal("Firmado", Exporta(dir, rpt, Dsn.Concat({"-debug"}).ToArray())(0))

        Dim sinFirma = Informe(dir, "sinfirma.rpt", "<report title='Sin firma'/>")
        ' -sign demands a signature, and a report that was never signed is refused before anything
        ' is exported.
        msg = Mensaje(Sub() Call New Impresion().PrintReport({sinFirma}.Concat(Dsn).Concat({"-sign", "-txt", txt}).ToArray()))
        Assert.StartsWith("No se puede imprimir porque este informe requiere estar firmado digitalmente", msg)
        Assert.False(IO.File.Exists(txt))

        Dim contenedor = Informe(dir, "contenedor.rpt", "<report title='Contenedor'><section name='Detalle'/></report>")
        Call New ReportSigner(contenedor).SignReportFile()
        ' A signed container does not satisfy -sign: the message names the unsigned inner report.
        msg = Mensaje(Sub() Call New Impresion().PrintReport({sinFirma}.Concat(Dsn).Concat({"-container", contenedor, "-sign", "-txt", txt}).ToArray()))
        Assert.Equal("No se puede imprimir porque este informe requiere estar firmado digitalmente y no se ha encontrado su firma " & sinFirma, msg)
        Assert.False(IO.File.Exists(txt))
    End Sub

    <Fact>
    Public Sub Contenedor_con_el_informe_como_subinforme_vinculado()
        Dim dir = Carpeta()
        Dim contenedor = Informe(dir, "contenedor.rpt", "<report title='Contenedor'><section name='Detalle'/></report>")
        Dim l = Exporta(dir, Informe(dir, "factura.rpt", "<report title='Factura'><text>Factura simplificada</text></report>"),
                        Dsn.Concat({"-container", contenedor}).ToArray())
        ' The inner report is placed as subinforme SubReport in the container's Detalle section,
        ' and its lines are indented four spaces. The six links always come out in this order,
        ' whatever the inner report holds.
        Assert.Equal({"Contenedor", "Subinforme SubReport en Detalle:", "    Factura", "    Factura simplificada",
                      "    Vínculo {DOCUMENTS.BOCODI} -> {?Tienda} ({?Tienda})", "    Vínculo {DOCUMENTS.CACODI} -> {?Caja} ({?Caja})",
                      "    Vínculo {DOCUMENTS.TIPDOC} -> {?Tipdoc} ({?Tipdoc})", "    Vínculo {DOCUMENTS.TICODI} -> {?Codigo} ({?Codigo})",
                      "    Vínculo {?esCopia} -> {?esCopia} ({?esCopia})", "    Vínculo {?numCopia} -> {?numCopia} ({?numCopia})"}, l)

        ' In one process: another report in the same container, then the same after the container changed.
        Dim txt = IO.Path.Combine(dir, "contenedor.txt")
        ' Three runs in this process share one container and output file. "Dos cambiado" writes
        ' Dos.rpt again with a new title, because Split keeps only the first word. Before that
        ' run, the container's write time is moved forward.
        For Each nombre In {"Uno", "Dos", "Dos cambiado"}
            If nombre = "Dos cambiado" Then IO.File.SetLastWriteTime(contenedor, Now.AddMinutes(1))
            Dim rpt = Informe(dir, nombre.Split(" "c)(0) & ".rpt", "<report title='" & nombre & "'/>")
            Assert.Equal(0, New Impresion().PrintReport({rpt}.Concat(Dsn).Concat({"-container", contenedor, "-txt", txt}).ToArray()))
            ' The third line must carry the current report's title, so the container never shows
            ' the inner report of an earlier run.
            Assert.Equal({"Contenedor", "Subinforme SubReport en Detalle:", "    " & nombre}, IO.File.ReadAllLines(txt).Take(3))
        Next
    End Sub

    <Fact>
    Public Sub Precarga_y_informe_inexistente()
        Dim dir = Carpeta(), txt = IO.Path.Combine(dir, "precarga.txt")
        ' -preload returns 0 but writes no export, even though -txt was given.
        Assert.Equal(0, Ejecuta(dir, Informe(dir, "ventas.rpt", Ventas), "-preload", "-txt", txt))
        Assert.False(IO.File.Exists(txt))

        Dim falta = IO.Path.Combine(dir, "no-existe.rpt"), resultado As Integer
        ' A missing report makes PrintReport return -1 and show a message box with the path in
        ' quotes.
        Dim msg = Mensaje(Sub() resultado = New Impresion().PrintReport({falta, "-txt", txt}))
        Assert.Equal(-1, resultado)
        Assert.Equal("Informe """ & falta & """ no encontrado", msg)
    End Sub

    <Fact>
    Public Sub Con_el_archivo_debug_cada_paso_va_al_log()
        Dim dir = Carpeta(), rpt = Informe(dir, "simple.rpt", "<report title='Simple'/>")
        Exporta(dir, rpt, Dsn)
        ' Logging depends only on a CrystalReportsViewer.debug file in the working directory; the
        ' second run creates CrystalReportsViewer.log once that file exists, even though it is
        ' empty.
        Assert.False(IO.File.Exists(IO.Path.Combine(dir, "CrystalReportsViewer.log")))
        IO.File.WriteAllText(IO.Path.Combine(dir, "CrystalReportsViewer.debug"), "")
        Exporta(dir, rpt, Dsn)
        Dim log = IO.File.ReadAllLines(IO.Path.Combine(dir, "CrystalReportsViewer.log"))
        Assert.Equal("PrintReport: inicio", log(0))
        Assert.Contains("Conectando a la base de datos.. ok", log)
        Assert.Contains("Not Preview.. Txt", log)
    End Sub

End Class
