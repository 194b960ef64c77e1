''' <summary>
''' Each Handles clause needs the matching WithEvents button name from the designer.
''' </summary>
Public Class Form1

    ' The example transport document is saved here, in the working directory, and sent from here.
    Private Const ArchivoDocumentoTransporte As String = "DocumentoTransporte.json"

    Private Sub btnDocumentoTransporte_Click(sender As Object, e As EventArgs) Handles btnDocumentoTransporte.Click
        Try
            ' If the saved file exists it is sent as is, so any edits made to it by hand are kept;
            ' otherwise a fresh example is built in memory and sent without being saved.
            Dim json As String = If(IO.File.Exists(ArchivoDocumentoTransporte), IO.File.ReadAllText(ArchivoDocumentoTransporte), DocumentoTransporteEjemplo())
            ' The user name and password come from application settings, and the other arguments
            ' are passed through unchanged.
            Dim ws = WebServices.AT_DocumentosTransporte.CreateObject(True, My.Settings.TestUserName, My.Settings.TestPassword, "")
            ' The service's reply is shown as text, and any exception from reading, connecting or
            ' sending is caught below and its message shown.
            MsgBox(ws.MyEnvioDocumentoTransporte(json))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnGenerarJsonDocumentoTransporte_Click(sender As Object, e As EventArgs) Handles btnGenerarJsonDocumentoTransporte.Click
        Try
            Dim json As String = DocumentoTransporteEjemplo()
            ' WriteAllText replaces any earlier file, so the next send uses this newest example.
            IO.File.WriteAllText(ArchivoDocumentoTransporte, json)
            MsgBox(json)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnComunicacionSeries_Click(sender As Object, e As EventArgs) Handles btnComunicacionSeries.Click
        Try
            ' The series name is "S" followed by the time in yyyyMMddHHmmss form, so two clicks
            ' within the same second give the same name.
            Dim serie As New WebServices.AT_ComunicacionSeries.MyRegistarSerieRequest With {
                .serie = "S" & Now.ToString("yyyyMMddHHmmss"), .tipoSerie = "N", .classeDoc = "MG", .tipoDoc = "GT",
                .numInicialSeq = 1, .dataInicioPrevUtiliz = Today, .numCertSWFatur = "0", .meioProcessamento = "PI"}
            Dim ws = WebServices.AT_ComunicacionSeries.CreateObject(True, My.Settings.TestUserName, My.Settings.TestPassword, "")
            ' The request goes to the service as a Json.NET string, just as the transport document
            ' does.
            MsgBox(ws.MyRegistarSerie(JsonConvert.SerializeObject(serie)))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An example transport document (a transport guide of one line) as JSON. The document number
    ''' carries the time, so each example is a new document.
    ''' </summary>
    Private Function DocumentoTransporteEjemplo() As String
        ' This lambda builds an address from street, city and postal code, so the company,
        ' customer, origin and destination addresses share one shape.
        Dim direccion = Function(calle As String, ciudad As String, cp As String) New wsAT_DocumentosTransporte.AddressStructurePT With {
            .Addressdetail = calle, .City = ciudad, .PostalCode = cp}
        ' The document number is "GT GT", the year, a slash, then MMddHHmmss, so it repeats only
        ' within the same second; the movement starts one hour from now.
        Dim documento As New wsAT_DocumentosTransporte.StockMovement With {
            .TaxRegistrationNumber = "599999993", .CompanyName = "Empresa de Exemplo, Lda",
            .CompanyAddress = direccion("Rua do Exemplo, 1", "Lisboa", "1000-001"),
            .DocumentNumber = "GT GT" & Now.ToString("yyyy") & "/" & Now.ToString("MMddHHmmss"),
            .MovementStatus = wsAT_DocumentosTransporte.MovementStatus.N, .MovementDate = Today,
            .MovementType = wsAT_DocumentosTransporte.MovementType.GT,
            .CustomerTaxID = "999999990", .CustomerName = "Cliente de Exemplo",
            .CustomerAddress = direccion("Avenida Central, 10", "Porto", "4000-001"),
            .AddressTo = direccion("Avenida Central, 10", "Porto", "4000-001"),
            .AddressFrom = direccion("Rua do Exemplo, 1", "Lisboa", "1000-001"),
            .MovementStartTime = Now.AddHours(1), .VehicleID = "00-AA-00",
            .Line = {New wsAT_DocumentosTransporte.Line With {.ProductDescription = "Artigo de exemplo", .Quantity = 2D, .UnitOfMeasure = "UN", .UnitPrice = 10.5D}}}
        ' Indented output keeps the saved file easy to read and edit before it is sent.
        Return JsonConvert.SerializeObject(documento, Formatting.Indented)
    End Function
End Class
