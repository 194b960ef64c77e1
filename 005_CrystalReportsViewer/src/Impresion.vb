' Loads a Crystal Reports file named on the command line, connects it to the given databases and
' then previews it, exports it to PDF or text, or prints it. PrintReport parses the options into a
' ParameterCmd, checks the report signature, and takes the ReportDocument from the reports cache
' or loads it through LoadMemoryReport. LoadMemoryReport in turn calls LoadContainerSubreport and
' ConnectarTaules, which reaches UpdateTable for each table. Before output, parameter prompts and
' formulas are translated, the continuous-paper formula is set, and frmParameters collects any
' missing parameter values. The reports and reportsHash collections are declared outside this
' class, so loaded documents and their file times persist between calls.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Returns 0 on success, on preload, or when the user cancels the parameter dialog, and -1 when
''' there are no arguments, the report is missing, or an error reaches a message box.
''' </summary>
Public Class Impresion
    'A4 size in hundredths of an inch
    Const PAGEA4_HEIGHT_ININCH As Integer = 1169
    Const PAGEA4_WIDTH_ININCH As Integer = 827

    ''' <summary>
    ''' The first argument must be the report path; the options after it may come in any order.
    ''' </summary>
    Public Function PrintReport(ByVal CmdArgs() As String) As Integer
        ' f and db are declared outside the Try so the Finally block can release them on every
        ' exit path.
        Dim f As frmViewer = Nothing
        Dim db As Odbc.OdbcConnection = Nothing
        Try
            'Create a new report document
            Dim rDoc As ReportDocument
            ' Crear ParameterCmd
            Dim paramCmd As New ParameterCmd

            log("PrintReport: inicio")
            Dim j As Integer = 0
            For Each arg As String In CmdArgs
                j += 1
                log("  Argumento[" & j.ToString & "]: " & arg)
            Next

            If CmdArgs.Length > 0 Then
                'Se obtiene el nombre del informe
                paramCmd.informe = CmdArgs(0)

                log("Comprobando que el informe exista: " & paramCmd.informe)
                'Comprobar informe
                If File.Exists(paramCmd.informe) Then
                    ' Each option that carries a value reads CmdArgs(i + 1) and then advances i
                    ' past it, so the value is never read as an option; the argRANG case reads two
                    ' values after the name.
                    log("Parseando argumentos..")
                    Dim i As Integer
                    ' An option missing its value raises an index error. The handler shows the
                    ' usage text, and execution continues with whatever options were parsed before
                    ' the error.
                    Try
                        For i = 1 To CmdArgs.GetUpperBound(0)
                            Select Case CmdArgs(i)
                                Case argSERVER
                                    paramCmd.server = CmdArgs(i + 1)
                                    i = i + 1
                                Case argODBC
                                    paramCmd.odbc = CmdArgs(i + 1)
                                    i = i + 1
                                Case argDATABASE
                                    paramCmd.database = CmdArgs(i + 1)
                                    i = i + 1
                                Case argUSER
                                    paramCmd.user = CmdArgs(i + 1)
                                    i = i + 1
                                Case argPASSWORD
                                    paramCmd.password = CmdArgs(i + 1)
                                    i = i + 1
                                Case argSERVERSAP
                                    paramCmd.serverSAP = CmdArgs(i + 1)
                                    i = i + 1
                                Case argODBCSAP
                                    paramCmd.odbcSAP = CmdArgs(i + 1)
                                    i = i + 1
                                Case argDATABASESAP
                                    paramCmd.databaseSAP = CmdArgs(i + 1)
                                    i = i + 1
                                Case argUSERSAP
                                    paramCmd.userSAP = CmdArgs(i + 1)
                                    i = i + 1
                                Case argPASSWORDSAP
                                    paramCmd.passwordSAP = CmdArgs(i + 1)
                                    i = i + 1
                                Case argTYPESAP
                                    ' The comparison is exact and case sensitive, so any value
                                    ' other than "HANA" selects SQL Server.
                                    If CmdArgs(i + 1) = "HANA" Then
                                        paramCmd.typeSAP = ParameterCmd.TypeDatabaseSAP.HANA
                                    Else
                                        paramCmd.typeSAP = ParameterCmd.TypeDatabaseSAP.SQLSERVER
                                    End If
                                    i = i + 1
                                Case argDriverSqlServer
                                    paramCmd.driverSqlServer = CmdArgs(i + 1)
                                    i = i + 1
                                Case argPRINTER
                                    paramCmd.printer = CmdArgs(i + 1)
                                    i = i + 1
                                    ' The printer list is written only when a log file is set; an
                                    ' entry is marked only when it matches the given name exactly.
                                    If archivoLog <> "" Then
                                        log("Parámetro impresora: [" & paramCmd.printer & "]")
                                        log("Lista impresoras disponibles:")
                                        For Each imp As String In Drawing.Printing.PrinterSettings.InstalledPrinters
                                            If imp.ToString = paramCmd.printer Then
                                                log("  [" & imp.ToString & "] **ENCONTRADA**")
                                            Else
                                                log("  [" & imp.ToString & "]")
                                            End If
                                        Next
                                    End If
                                Case argPAPER
                                    paramCmd.paper = CmdArgs(i + 1)
                                    i = i + 1
                                Case argNUMCOPIES
                                    paramCmd.ncopies = CmdArgs(i + 1)
                                    i = i + 1
                                Case argLANGUAGE
                                    paramCmd.language = CmdArgs(i + 1)
                                    i = i + 1
                                Case argLANGUAGECUSTOM
                                    paramCmd.languageCustom = CmdArgs(i + 1)
                                    i = i + 1
                                Case argPREVIEW
                                    ' Preview and direct print exclude each other. The exception
                                    ' thrown here is caught by the handler above, so parsing stops
                                    ' at this option.
                                    If paramCmd.directPrint Then
                                        Throw New Exception("Multiples valores de impresion [-w|-i]")
                                    End If
                                    paramCmd.preview = True
                                Case argDIRECTPRINT
                                    If paramCmd.preview Then
                                        Throw New Exception("Multiples valores de impresion [-w|-i]")
                                    End If
                                    paramCmd.directPrint = True
                                Case argSQL
                                    paramCmd.sql = CmdArgs(i + 1)
                                    i = i + 1
                                Case argPARAMETER
                                    ' Name and value are appended to one space-separated string.
                                    ' For example, two parameters A=1 and B=2 give "A 1 B 2 ", and
                                    ' the Split later turns that into A, 1, B, 2 plus a trailing
                                    ' empty element. Because of this, a value that contains a
                                    ' space splits into separate items.
                                    paramCmd.parametros += CmdArgs(i + 1) & " " & CmdArgs(i + 2) & " "
                                    i = i + 2
                                Case argRANG
                                    paramCmd.parametros += CmdArgs(i + 1) & " " & CmdArgs(i + 2) & " " & CmdArgs(i + 3) & " "
                                    i = i + 3
                                Case argToPDF
                                    paramCmd.toPdf = True
                                    paramCmd.pathPdf = CmdArgs(i + 1)
                                    i = i + 1
                                Case argToTXT
                                    paramCmd.toTXT = True
                                    paramCmd.pathTxt = CmdArgs(i + 1)
                                    i = i + 1
                                Case argWINAUT
                                    paramCmd.win = True
                                Case argDEFAULTDEMAND
                                    paramCmd.DefaultDemand = True
                                Case argHIDDEN
                                    paramCmd.hidden = True
                                Case argPRELOAD
                                    paramCmd.preload = True
                                Case argCONTENEDOR
                                    paramCmd.contenedor = True
                                    paramCmd.pathContenedor = CmdArgs(i + 1)
                                    i = i + 1
                                Case argFIRMA
                                    paramCmd.firma = True
                                Case argDEBUG
                                    paramCmd.ModeDebug = True
                            End Select
                        Next
                    Catch e As Exception
                        MsgBox("CystalViewer.exe nom_report.rpt [-s servidor] [-u usuari] [-c contrasenya] [-d bbdd] {[-p nom_parametre valor]...} {[-r nom_parametre valor1 valor2]...} [-w|-i]" & vbNewLine & e.ToString, MsgBoxStyle.Exclamation, "Error en la carga de parametros ")
                    End Try
                    log("Parseando argumentos.. ok")


                    ' With -container the loaded file is pathContenedor and paramCmd.informe is
                    ' imported into it; otherwise the loaded file is informe.
                    Dim LoadReport As String = GetReportToPrint(paramCmd)
                    Try
                        idioma.CargarIdioma(paramCmd.language, paramCmd.languageCustom)
                    Catch ex As Exception
                        log("Cargando idiomas.. " & ex.Message)
                    End Try

                    ' digital sign report 
                    If Not paramCmd.ModeDebug Then
                        ' The first check covers the loaded file (the container when one is used).
                        ' The block below repeats the check for the imported report. A check runs
                        ' when -firma was given or a signature file exists.
                        Dim rsigner As New ReportSigner(LoadReport)
                        If (paramCmd.firma Or rsigner.HasSignatureFile) Then
                            rsigner.ValidateSignatureFile()
                        End If
                        ' With -container the imported report is checked the same way.
                        If paramCmd.contenedor Then
                            rsigner = New ReportSigner(paramCmd.informe)
                            If (paramCmd.firma Or rsigner.HasSignatureFile) Then
                                rsigner.ValidateSignatureFile()
                            End If
                        End If
                    End If

                    'See if the report has already been loaded once
                    ' With -container the imported report is part of the key, since it changes the
                    ' loaded document.
                    Dim claveInforme As String = If(paramCmd.contenedor, LoadReport & "|" & paramCmd.informe, LoadReport)
                    ' On a cache miss the document is loaded and the file's last write time is
                    ' stored under the same key, to detect later changes.
                    If Not reports.TryGetValue(claveInforme, rDoc) Then
                        'This report isn't in memory, create it
                        rDoc = New ReportDocument
                        LoadMemoryReport(LoadReport, rDoc, paramCmd)
                        'Add report to memory
                        reports.Add(claveInforme, rDoc)
                        reportsHash.Add(claveInforme, File.GetLastWriteTime(LoadReport))
                    Else
                        log("Informe ya encontrado en memoria")
                        ' Only the write time of LoadReport is compared, so with -container a
                        ' change to the imported report alone does not trigger a reload.
                        Dim lastModif As Date = File.GetLastWriteTime(LoadReport)
                        If reportsHash.Item(claveInforme) <> lastModif Then
                            ' informe modificado, recargar
                            rDoc = New ReportDocument
                            ' The new document is loaded before the cached one is closed and
                            ' replaced, so the cache entry always holds an open document.
                            LoadMemoryReport(LoadReport, rDoc, paramCmd)
                            reports.Item(claveInforme).Close()
                            reports.Item(claveInforme) = rDoc
                            reportsHash.Item(claveInforme) = lastModif
                        End If
                    End If

                    ' Preload stops once the document is cached, with no database connection or
                    ' output.
                    If paramCmd.preload Then
                        ' solo precarga el informe
                        Return 0
                    End If

                    'Refresca el informe
                    rDoc.Refresh()

                    ' open database
                    db = New Odbc.OdbcConnection
                    ' The ODBC connection is built from the DSN, user, database and password
                    ' options. Nothing in this method queries it; it is only handed to
                    ' frmParameters.
                    db.ConnectionString = "DSN=" & paramCmd.odbc & ";UID=" & paramCmd.user & ";DATABASE=" & paramCmd.database & ";APP=Microsoft® Visual Studio.NET;PWD=" & paramCmd.password & ";Description=DSN creada automáticamente per BRITETIX"
                    log("Conectando a la base de datos..")
                    db.Open()
                    log("Conectando a la base de datos.. ok")

                    'Crea una nueva instancia de la ventana
                    f = New frmViewer

                    f.Text = GetReportToPrint(paramCmd)
                    'Add SelectionFormula
                    If paramCmd.sql <> Nothing Then
                        log("SelectionFormula = " & paramCmd.sql)
                        rDoc.RecordSelectionFormula = paramCmd.sql
                        ' The next request reloads the report, which brings back its own formula.
                        reportsHash.Item(claveInforme) = Date.MinValue
                    Else
                        log("SelectionFormula no informada")
                    End If
                    'Añade los parámetros
                    Dim param() As String
                    ' When no parameters were passed, param stays Nothing, and frmParameters
                    ' receives Nothing.
                    If paramCmd.parametros IsNot Nothing Then
                        param = paramCmd.parametros.Split(" "c)
                    End If

                    'Se asigna el informe
                    log("f.CrystalReportViewer1.ReportSource = rDoc..")
                    ' The viewer's ParameterFieldInfo read below is filled from this report
                    ' source.
                    f.CrystalReportViewer1.ReportSource = rDoc
                    log("f.CrystalReportViewer1.ReportSource = rDoc.. fin")

                    'Fit report to page
                    Dim printDoc As Boolean = False
                    ' The default paper of the chosen printer is compared with A4 in hundredths of
                    ' an inch. For example, 850 wide by 1100 high gives False, while 850 by 1400
                    ' gives True because it is taller than 1169. Any exception leaves printDoc
                    ' False.
                    Try
                        Using pdoc As New Drawing.Printing.PrintDocument
                            pdoc.PrinterSettings.PrinterName = paramCmd.printer
                            With pdoc.PrinterSettings.DefaultPageSettings.PaperSize
                                printDoc = (.Height > PAGEA4_HEIGHT_ININCH OrElse .Width < PAGEA4_WIDTH_ININCH)
                            End With
                        End Using
                    Catch ex As Exception
                    End Try

                    ' traduir paràmetres i fórmulas
                    Try
                        ' Translation failures are only logged, so the report still prints with
                        ' the original texts.
                        TraduceParametros(f.CrystalReportViewer1.ParameterFieldInfo)
                        TraduceFormulas(rDoc, False)
                    Catch ex As Exception
                        log("Traduciendo parámetros y fórmulas.. " & ex.Message)
                    End Try
                    ' This runs outside the translation Try, so a failure here goes to the outer
                    ' handler and returns -1.
                    AsignarFormulaImpresionPapelContinuo(rDoc, printDoc)

                    Dim fpr As frmParameters
                    log("New frmParameters..")
                    ' frmParameters gets the viewer's parameters, the open connection and the
                    ' command-line name/value items, and reports through NecessaryParameters how
                    ' many values still need to be supplied.
                    fpr = New frmParameters(f.CrystalReportViewer1.ParameterFieldInfo, db, param)
                    log("New frmParameters.. fin")
                    Dim showForm As Boolean = True
                    If fpr.NecessaryParameters > 0 Then
                        ' Se lanza pantalla para pedir parametros
                        log("Parametros.. se piden por pantalla")
                        ' With DefaultDemand the dialog is never shown and processing continues.
                        ' Otherwise, anything but OK disposes the form and returns 0; the Finally
                        ' block then releases f and db.
                        If paramCmd.DefaultDemand OrElse fpr.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            ' OK
                        Else
                            fpr.Dispose()
                            Return 0
                        End If
                    Else
                        log("Parametros.. todos informados")
                        showForm = False
                    End If
                    log("fpr.Dispose..")
                    fpr.Dispose()
                    log("fpr.Dispose..fin")

                    ' The viewer is shown with zero opacity only when parameters were missing,
                    ' DefaultDemand is set and there is no preview.
                    If showForm AndAlso paramCmd.DefaultDemand AndAlso Not paramCmd.preview Then
                        log("showform AndAlso DefaultDemand AndAlso Not preview")
                        f.Opacity = 0
                        f.Show()
                    End If

                    'Se muestra la previsualización del informe
                    log("Antes preview..")

                    If paramCmd.preview Then
                        ' A visible preview is modal, so the method waits for the user to close
                        ' it. A hidden preview is shown non-modal and invisible, and it is
                        ' disposed a few steps later.
                        If paramCmd.hidden = False Then
                            log("Preview and not hidden")
                            rDoc.PrintOptions.PrinterName = paramCmd.printer
                            f.ShowDialog()
                        Else
                            log("Preview and hidden")
                            f.Opacity = 0
                            f.Show()
                        End If
                    Else
                        ' Only the first current value of each viewer parameter is copied into the
                        ' document; a parameter with no value is marked IsNoValue, so the report
                        ' engine treats it as having no value.
                        log("Not Preview.. informando parametros")
                        ' Informe los parámetros
                        For Each par As ParameterField In f.CrystalReportViewer1.ParameterFieldInfo
                            If par.CurrentValues.Count > 0 Then
                                rDoc.ParameterFields(par.Name).CurrentValues.Clear()
                                rDoc.ParameterFields(par.Name).CurrentValues.Add(par.CurrentValues(0))
                            Else
                                rDoc.ParameterFields(par.Name).CurrentValues.Clear()
                                rDoc.ParameterFields(par.Name).CurrentValues.IsNoValue = True
                            End If
                        Next
                        ' Output priority is PDF, then text, then printer; only one of them runs.
                        If paramCmd.toPdf Then
                            log("Not Preview.. pdf")
                            rDoc.ExportToDisk(ExportFormatType.PortableDocFormat, paramCmd.pathPdf)
                        ElseIf paramCmd.toTXT Then
                            log("Not Preview.. Txt")
                            Dim CrExportOptions As ExportOptions
                            Dim CrDiskFileDestinationOptions As New DiskFileDestinationOptions()
                            Dim CrFormatTypeOptions As TextFormatOptions
                            CrExportOptions = New ExportOptions()
                            CrDiskFileDestinationOptions.DiskFileName = paramCmd.pathTxt
                            CrFormatTypeOptions = ExportOptions.CreateTextFormatOptions()
                            ' LinesPerPage 0 makes the text export continuous, with no page
                            ' breaks, and it uses 12 characters per inch.
                            CrFormatTypeOptions.LinesPerPage = 0
                            CrFormatTypeOptions.CharactersPerInch = 12
                            With CrExportOptions
                                .ExportDestinationType = ExportDestinationType.DiskFile
                                .ExportDestinationOptions = CrDiskFileDestinationOptions
                                .ExportFormatOptions = CrFormatTypeOptions
                                .ExportFormatType = ExportFormatType.Text
                            End With
                            rDoc.Export(CrExportOptions)
                        Else
                            ' Preview = False, DirectPrint = False
                            ' Se saca una copia a la impresora
                            Try
                                If Not paramCmd.directPrint Then
                                    log("Not Preview.. Not DirectPrint (se muestra diálogo impresión)")
                                    ' The dialog starts from the requested printer and copy count.
                                    ' The copies, collation and page range the user confirms are
                                    ' passed to PrintToPrinter, and Cancel prints nothing.
                                    Using pd As New System.Windows.Forms.PrintDialog
                                        pd.Document = New Drawing.Printing.PrintDocument
                                        pd.AllowPrintToFile = False
                                        pd.AllowSelection = False
                                        pd.AllowSomePages = False
                                        pd.PrinterSettings.PrinterName = paramCmd.printer
                                        pd.PrinterSettings.Copies = paramCmd.ncopies
                                        If pd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                            With pd.PrinterSettings
                                                rDoc.PrintOptions.PrinterName = .PrinterName
                                                rDoc.PrintToPrinter(.Copies, .Collate, .FromPage, .ToPage)
                                            End With
                                        End If
                                    End Using
                                Else
                                    log("Not Preview.. PrintToPrinter")
                                    rDoc.PrintOptions.PrinterName = paramCmd.printer
                                    ' Page bounds 0 and 0 print every page, without collation.
                                    rDoc.PrintToPrinter(paramCmd.ncopies, False, 0, 0)
                                End If
                            Catch ex As Exception
                                ' Print errors are shown, and the function returns -1.
                                MsgBox(ex.ToString)
                                Return -1
                            End Try
                        End If
                    End If

                    log("Antes dispose..")
                    ' After disposal f and db are set to Nothing, so the Finally block does not
                    ' dispose them a second time.
                    If f IsNot Nothing Then
                        f.Dispose()
                        f.CrystalReportViewer1 = Nothing
                        f = Nothing
                    End If
                    db.Dispose()
                    db = Nothing

                    log("Antes GC.Collect..")
                    ' The forced collection releases the viewer's resources before returning,
                    ' while the document itself stays in the cache.
                    System.GC.Collect()
                    Return 0
                Else
                    'El informe no existe, se libera la memoria
                    If f IsNot Nothing Then
                        f.Dispose()
                    End If

                    ' f is still Nothing on this path, so only the message and the -1 result
                    ' matter.
                    MsgBox("Informe """ & GetReportToPrint(paramCmd) & """ no encontrado", MsgBoxStyle.Critical)
                    Return -1
                End If
            Else
                Return -1
            End If

        Catch ex As Exception
            ' ArgumentException shows only its message; other errors show the full trace. Either
            ' way the function returns -1.
            If TypeOf ex Is ArgumentException Then
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            Else
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End If
            Return -1
        Finally
            ' Releases the viewer and the connection on every early return and error; the normal
            ' path has released them already and left both Nothing.
            If f IsNot Nothing Then f.Dispose()
            If db IsNot Nothing Then db.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' This runs only when a document is first loaded or reloaded, never on a cache hit. The path
    ''' it loads comes from GetReportToPrint, not from reportFileName.
    ''' </summary>
    Private Sub LoadMemoryReport(reportFileName As String, rDoc As ReportDocument, paramCmd As ParameterCmd)
        'Carga el informe en la variable
        log("Cargando informe: " & GetReportToPrint(paramCmd))
        rDoc.Load(GetReportToPrint(paramCmd))
        If paramCmd.contenedor Then
            ' The imported report is added before the tables are reconnected, so its tables are
            ' included when subreports are walked.
            LoadContainerSubreport(rDoc, paramCmd.informe)
        End If
        log("Cargando informe: ok")

        ' Tables are reconnected only when DSN, user and password are all non-empty, or with
        ' Windows authentication. Otherwise preview is forced on, even if direct print was
        ' requested.
        If (paramCmd.odbc <> "" And paramCmd.user <> "" And paramCmd.password <> "") Or paramCmd.win Then
            If paramCmd.win Then
                log("Conectando a BD (server, database): " & paramCmd.odbc & ", autentificación windows")
            Else
                log("Conectando a BD (server, database, user): " & paramCmd.odbc & ", " & paramCmd.database & ", " & paramCmd.user)
            End If
            ConnectarTaules(rDoc, paramCmd)
            log("Conectando a BD: ok")
        Else
            paramCmd.preview = True
        End If
    End Sub

    ''' <summary>
    ''' Hashes the given bytes with MD5 and turns each hash byte into one ASCII character.
    ''' </summary>
    Private Function GetReportHash(bytes() As Byte) As String
        Using md5 As New MD5CryptoServiceProvider
            Dim md5bytes() As Byte = md5.ComputeHash(bytes)
            Return Encoding.ASCII.GetString(md5bytes)
        End Using
    End Function

    ''' <summary>
    ''' Imports a report file as a subreport named "SubReport" into the first section of the
    ''' container's detail area, then links it to the container.
    ''' </summary>
    Private Sub LoadContainerSubreport(repContenedor As ReportDocument, informe As String)
        ' make a reference
        Dim crReportClientDoc As CrystalDecisions.ReportAppServer.ReportClientDocumentWrapper
        ' Subreport import and linking go through the client document of the report application
        ' server, not through the ReportDocument API.
        crReportClientDoc = repContenedor.ReportClientDocument

        'Get Sections from DetailArea
        Dim crSections As CrystalDecisions.ReportAppServer.ReportDefModel.Section
        ' Seek the first group

        crSections = crReportClientDoc.ReportDefController.ReportDefinition.DetailArea.Sections(0)

        crReportClientDoc.SubreportController.ImportSubreport("SubReport", informe, crSections)

        crReportClientDoc.SubreportController.GetSubreport("SubReport")

        Dim psrSubreportLinks As New CrystalDecisions.ReportAppServer.ReportDefModel.SubreportLinks
        ' Four links feed DOCUMENTS fields of the container rows into the subreport parameters of
        ' the same name. The last two links pass the container's own esCopia and numCopia
        ' parameters through.
        psrSubreportLinks.Add(New CrystalDecisions.ReportAppServer.ReportDefModel.SubreportLink With {.LinkedParameterName = "{?Tienda}", .MainReportFieldName = "{DOCUMENTS.BOCODI}", .SubreportFieldName = "{?Tienda}"})
        psrSubreportLinks.Add(New CrystalDecisions.ReportAppServer.ReportDefModel.SubreportLink With {.LinkedParameterName = "{?Caja}", .MainReportFieldName = "{DOCUMENTS.CACODI}", .SubreportFieldName = "{?Caja}"})
        psrSubreportLinks.Add(New CrystalDecisions.ReportAppServer.ReportDefModel.SubreportLink With {.LinkedParameterName = "{?Tipdoc}", .MainReportFieldName = "{DOCUMENTS.TIPDOC}", .SubreportFieldName = "{?Tipdoc}"})
        psrSubreportLinks.Add(New CrystalDecisions.ReportAppServer.ReportDefModel.SubreportLink With {.LinkedParameterName = "{?Codigo}", .MainReportFieldName = "{DOCUMENTS.TICODI}", .SubreportFieldName = "{?Codigo}"})
        psrSubreportLinks.Add(New CrystalDecisions.ReportAppServer.ReportDefModel.SubreportLink With {.LinkedParameterName = "{?esCopia}", .MainReportFieldName = "{?esCopia}", .SubreportFieldName = "{?esCopia}"})
        psrSubreportLinks.Add(New CrystalDecisions.ReportAppServer.ReportDefModel.SubreportLink With {.LinkedParameterName = "{?numCopia}", .MainReportFieldName = "{?numCopia}", .SubreportFieldName = "{?numCopia}"})
        crReportClientDoc.SubreportController.SetSubreportLinks("SubReport", psrSubreportLinks)
    End Sub

    ''' <summary>
    ''' With -container the loaded document is the container; otherwise it is the report given as
    ''' the first argument.
    ''' </summary>
    Private Function GetReportToPrint(paramCmd As ParameterCmd) As String
        If paramCmd.contenedor Then
            Return paramCmd.pathContenedor
        Else
            Return paramCmd.informe
        End If
    End Function

    ''' <summary>
    ''' Only prompts that contain '|' are translated. The text before the first '|' becomes the key,
    ''' and the whole prompt is the second argument. For example, "12|Tienda" passes "12".
    ''' </summary>
    Private Sub TraduceParametros(params As ParameterFields)
        ' Traduir parametres
        For Each par As ParameterField In params
            If par.PromptText <> "" Then
                Dim str() As String = par.PromptText.Split("|"c)
                If str.Length > 1 Then
                    par.PromptText = idioma.Tradueix(str(0), par.PromptText)
                End If
            End If
        Next
    End Sub

    Private Sub TraduceFormulas(doc As ReportDocument, isSubReport As Boolean)
        ' Traduir fórmules
        For Each par As FormulaFieldDefinition In doc.DataDefinition.FormulaFields
            ' The formula's id is the text between <idLanguage> and </idLanguage>; if there is no
            ' end tag, everything after the start tag is used.
            If Not String.IsNullOrEmpty(par.Text) Then
                Dim id As String = par.Text
                Dim startTag As String = "<idLanguage>"
                Dim endTag As String = "</idLanguage>"
                If id.IndexOf(startTag) >= 0 Then
                    ' For example, "// <idLanguage> 7 </idLanguage>" yields " 7 ", which the Trim
                    ' turns into "7".
                    id = id.Substring(id.IndexOf(startTag) + startTag.Length)
                    If id.IndexOf(endTag) >= 0 Then
                        ' formula amb parametre
                        id = id.Substring(0, id.IndexOf(endTag))
                    End If
                    id = id.Trim
                    ' A non-numeric id, or one with no translation, leaves the formula unchanged.
                    If IsNumeric(id) AndAlso idioma.HasTraduccion(CInt(id)) Then
                        Dim value As String = idioma.Tradueix(id, par.Text)
                        ' The new formula keeps the tag inside a comment line, so a later run
                        ' finds the same id again. Quotes in the translation are doubled: He said
                        ' "hi" becomes "He said ""hi""".
                        par.Text = "// " & startTag & id & endTag & vbCrLf & """" & value.Replace("""", """""") & """"
                    End If
                End If
            End If
        Next

        ' Recursion goes only one level, into the main report's subreports, and each subreport
        ' call passes True to stop there.
        If Not isSubReport Then
            For Each subDoc As ReportDocument In doc.Subreports
                TraduceFormulas(subDoc, True)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Only the main report's formulas are searched, and only the first formula matching the name
    ''' is changed.
    ''' </summary>
    Private Sub AsignarFormulaImpresionPapelContinuo(ByVal doc As ReportDocument, ByVal ImpresionEnPapelContinuo As Boolean)
        ' Indicamos si se imprime en papel continuo
        For Each par As FormulaFieldDefinition In doc.DataDefinition.FormulaFields
            ' The name comparison ignores case.
            If par.Name.ToUpper = "_EsPapelContinuo".ToUpper Then
                ' The Boolean is converted to the text True or False, which the formula then
                ' returns as its value.
                par.Text = ImpresionEnPapelContinuo

                Exit For
            End If
        Next

    End Sub


    ''' <summary>
    ''' Conecta las tablas indicadas en el rDoc con las propiedades de conexión del paramCmd
    ''' </summary>
    Public Function ConnectarTaules(ByVal cr As ReportDocument, paramCmd As ParameterCmd) As ReportDocument
        ' Returns the same document on success. It returns Nothing after showing the error dialog,
        ' although UpdateReports already handles its own errors with a dialog.
        ConnectarTaules = Nothing
        Try
            UpdateReports(cr, paramCmd, False)
            Return cr
        Catch ex As Exception
            Dim fd As New frmDialog("Error al conectar las tablas del informe: " & ex.Message, ex)
            fd.ShowDialog()
            Return Nothing
        End Try
    End Function

    Private Sub UpdateReports(ByRef report As ReportDocument, paramCmd As ParameterCmd, isSubreport As Boolean)
        Try
            ' An error stops the remaining tables of this report and its subreports. Each
            ' subreport runs its own Try, so a failure in one does not stop its siblings.
            For Each table As CrystalDecisions.CrystalReports.Engine.Table In report.Database.Tables
                UpdateTable(table, paramCmd)
            Next
            If Not isSubreport Then
                For Each subreport As ReportDocument In report.Subreports
                    UpdateReports(subreport, paramCmd, True)
                Next
            End If
        Catch ex As Exception
            Dim fd As New frmDialog(ex)
            fd.ShowDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Tables whose stored server name is "TPV_REMOTO" receive the SAP connection options; all
    ''' other tables receive the main ones.
    ''' </summary>
    Private Sub UpdateTable(ByRef Table As CrystalDecisions.CrystalReports.Engine.Table, paramCmd As ParameterCmd)
        Try
            ' The logon info is cloned, edited and then applied with ApplyLogOnInfo, so the change
            ' is passed to the table in one step.
            Dim tli As TableLogOnInfo = Table.LogOnInfo.Clone
            If tli.ConnectionInfo.ServerName = "TPV_REMOTO" Then
                tli.ConnectionInfo.DatabaseName = paramCmd.databaseSAP
                tli.ConnectionInfo.ServerName = paramCmd.odbcSAP
                ' With Windows authentication only IntegratedSecurity is set, and the user and
                ' password stored in the report are left as they are.
                If Not paramCmd.winSAP Then
                    tli.ConnectionInfo.UserID = paramCmd.userSAP
                    tli.ConnectionInfo.Password = paramCmd.passwordSAP
                    tli.ConnectionInfo.IntegratedSecurity = False
                Else
                    tli.ConnectionInfo.IntegratedSecurity = paramCmd.winSAP
                End If
                ' Se aplica el logon para que corrija el nombre de la tabla
                Table.ApplyLogOnInfo(tli)

                ' Locations containing "Command" or "Comando" are SQL commands and keep their
                ' location. Errors while renaming a location are ignored.
                If Not Table.Location.Contains("Command") And Not Table.Location.Contains("Comando") Then
                    Try
                        '' Si no es un comando, se asigna database.write("tabla") 
                        Dim newLoc As String = ""
                        If (paramCmd.typeSAP = ParameterCmd.TypeDatabaseSAP.HANA) Then
                            ' The text after the last dot is the table name. For example,
                            ' "OLD.dbo.ARTICLES" becomes DB."ARTICLES" for HANA.
                            newLoc = tli.ConnectionInfo.DatabaseName + ".""" + Table.Location.Substring(Table.Location.LastIndexOf(".") + 1) + """"
                        Else
                            ' SQL Server uses the dbo schema, so "OLD.dbo.ARTICLES" becomes
                            ' DB.dbo.ARTICLES.
                            newLoc = tli.ConnectionInfo.DatabaseName + ".dbo." + Table.Location.Substring(Table.Location.LastIndexOf(".") + 1)
                        End If

                        Table.Location = newLoc
                    Catch ex As Exception
                    End Try
                End If
            Else
                ' The main connection uses the same steps as the SAP branch, but always with the
                ' dbo schema.
                tli.ConnectionInfo.DatabaseName = paramCmd.database
                tli.ConnectionInfo.ServerName = paramCmd.odbc
                If Not paramCmd.win Then
                    tli.ConnectionInfo.UserID = paramCmd.user
                    tli.ConnectionInfo.Password = paramCmd.password
                    tli.ConnectionInfo.IntegratedSecurity = False
                Else
                    tli.ConnectionInfo.IntegratedSecurity = paramCmd.win
                End If
                ' Se aplica el logon para que corrija el nombre de la tabla
                Table.ApplyLogOnInfo(tli)

                If Not Table.Location.Contains("Command") And Not Table.Location.Contains("Comando") Then
                    Try
                        '' Si no es un comando, se asigna database.write("tabla") 
                        Table.Location = tli.ConnectionInfo.DatabaseName + ".dbo." + Table.Location.Substring(Table.Location.LastIndexOf(".") + 1)
                    Catch ex As Exception
                    End Try
                End If

            End If
        Catch ex As Exception
            ' Any failure is re-raised with the table name, and the original error is kept as its
            ' inner exception.
            Throw New Exception("La tabla [" & Table.Name & "] no encontrada.", ex)
        End Try
    End Sub

End Class
