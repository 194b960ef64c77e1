' Runs card-terminal operations through a TPVPC object and records each outcome in the matching
' VISA_OPER row over one shared ODBC connection. Each public operation reads its inputs from a
' VISA_OPER DataRow and calls the device. It then appends the raw XML reply to a daily log file
' and stamps the error code with writeDBResultado. Only when that code is zero does it parse the
' reply and write the result columns through a writer chosen for the operation. Every update finds
' its row by CODIGO, BOCODI and CACODI, and ReadVisaOper loads such a row to pass in. The
' connection must be closed between calls, because every statement opens and closes it.
Imports System.Globalization
Imports System.Data.Odbc
Imports System.Xml

Public Class PinPad
	''' <summary>
	''' Shared by all queries and updates; it is stored unopened and only held open for the length
	''' of a single statement.
	''' </summary>
	Private _connection As OdbcConnection
	''' <summary>
	''' Device wrapper created once per PinPad; every operation, error-text lookup (GetDescError)
	''' and Para goes through this one instance.
	''' </summary>
	Private _tpvpc As TPVPC

	Sub New(ByVal connection As OdbcConnection)
		_connection = connection
		_tpvpc = New TPVPC
	End Sub

	''' <summary>
	''' Runs a SELECT and returns its rows fully loaded into a new DataTable, so callers can read
	''' the results after the connection is closed again.
	''' </summary>
	Private Function doQueryODBC(ByVal str As String, ByVal con As OdbcConnection) As DataTable
		Dim dt As New DataTable
		Dim cmd As New OdbcCommand(str, con)
		Dim dr As OdbcDataReader

		cmd.Connection = con
		con.Open()
		' CloseConnection together with DataTable.Load, which closes the reader when done, leaves
		' the shared connection closed again on return; Finally closes it when either throws.
		Try
			dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
			dt.Load(dr)
		Finally
			con.Close()
		End Try

		Return dt
	End Function

	''' <summary>
	''' Runs one UPDATE with no transaction; each writer issues a single statement, so a failure
	''' leaves earlier updates for the same row in place.
	''' </summary>
	Private Sub doExecODBC(ByVal str As String, ByVal con As OdbcConnection)
		Dim cmd As New OdbcCommand(str, con)

		cmd.Connection = con
		' Opens and closes the shared connection around each statement, so it must be closed when
		' this is called. Finally closes it when the statement fails.
		con.Open()
		Try
			cmd.ExecuteNonQuery()
		Finally
			con.Close()
		End Try
	End Sub

	''' <summary>
	''' Appends the raw device reply to a per-day folder beside the assembly's parent directory, one
	''' file per shop, cashbox, operation id and operation name; for example operacion "Venta" gives
	''' a file ending in "_Venta.xml". Repeated calls for the same operation add lines to the same
	''' file.
	''' </summary>
	Private Sub WriteLog(ByVal operacion As String, ByVal xml As String)
		' Any I/O failure is swallowed, so logging can never stop a payment from being recorded.
		Try
			Dim path As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\..\comunications\visa_sevired\" + DateTime.Now.ToString("yyyyMMdd") + "\"
			System.IO.Directory.CreateDirectory(path)
			Dim file As String = path + PaymentSettings._shop + "_" + PaymentSettings._cashbox + "_" + CStr(PaymentSettings._idOper) + "_" + operacion + ".xml"
			Dim sw As New System.IO.StreamWriter(file, True)
			sw.WriteLine(xml)
			sw.Close()
		Catch ex As Exception
		End Try
	End Sub


	''' <summary>
	''' Starts the device and returns True when the reported code is 0; the VISA_OPER row is only
	''' touched on failure, when RERROR, RDESCERR and ROK='N' are written.
	''' </summary>
	Public Function Inicia(ByVal rVisa As DataRow) As Boolean
		Dim codError As Integer = 0
		Dim descError As String = ""

		_tpvpc.Inicia(codError, descError)
		If codError <> 0 Then writeDBResultado(rVisa, codError, descError)

		Return codError = 0
	End Function

	''' <summary>
	''' Stops the device; _tpvpc is set in the constructor, so the check only matters if that
	''' construction threw.
	''' </summary>
	Public Sub Para()
		If _tpvpc IsNot Nothing Then
			_tpvpc.Para()
		End If
	End Sub

	''' <summary>
	''' Converts with CInt and maps any failure, including non-numeric text or an empty string, to
	''' 0.
	''' </summary>
	Private Function toNum(ByVal valor As String) As Integer
		Dim res As Integer
		Try
			res = CInt(valor)
		Catch ex As Exception
			res = 0
		End Try
		Return res
	End Function

	''' <summary>
	''' Device replies use "." as the decimal point, so it is swapped for the current culture's
	''' separator before CDbl; with a comma culture "12.50" becomes "12,50" and parses as 12.5.
	''' Unparseable text gives 0.
	''' </summary>
	Private Function toDbl(ByVal valor As String) As Double
		Dim res As Double
		Try
			res = CDbl(valor.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))
		Catch ex As Exception
			res = 0
		End Try
		Return res
	End Function

	''' <summary>
	''' Mid is 1-based and clips to the string's length, so short or empty input never throws. The
	''' "#N#" marker becomes CRLF only after the cut, so a marker split by the length limit stays as
	''' literal text.
	''' </summary>
	Private Function toStr(ByVal valor As String, ByVal inicio As Integer, ByVal longitud As Integer) As String
		Return Mid(valor, inicio, longitud).Replace("#N#", vbCrLf)
	End Function

	''' <summary>
	''' Object values, such as the results of IIf, are written as quoted strings through the String
	''' overload.
	''' </summary>
	Private Function toSQL(ByVal valor As Object) As String
		Return toSQL(valor.ToString)
	End Function

	''' <summary>
	''' Quotes a value as an SQL string literal and doubles embedded apostrophes, so O'Brien becomes
	''' 'O''Brien'.
	''' </summary>
	Private Function toSQL(ByVal valor As String) As String
		Return "'" & valor.Replace("'", "''") & "'"
	End Function

	''' <summary>
	''' Writes numbers unquoted with "." as the decimal point whatever the culture: 12.5 formatted
	''' as "12,5" becomes "12.5". Integer literals such as toSQL(1) also resolve here, because
	''' Double is more specific than Object.
	''' </summary>
	Private Function toSQL(ByVal valor As Double) As String
		Return valor.ToString.Replace(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
	End Function

	''' <summary>
	''' Called after every device operation, on success as well, so a zero code also resets RERROR
	''' to 0 and ROK to 'N' before any result writer runs. Any failure is rethrown with the method's
	''' tag prefixed to the message.
	''' </summary>
	Private Sub writeDBResultado(ByVal rVisa As DataRow, ByVal codigoError As Integer, ByVal descError As String)
		Try
			Dim strSQL As String

			' CODIGO is compared unquoted, while BOCODI and CACODI go in as quoted strings;
			' descError is cut to 200 characters.
			strSQL = _
				"UPDATE VISA_OPER " & _
				"   SET RERROR=" & toNum(codigoError.ToString) & ", " & _
				"       RDESCERR=" & toSQL(Mid(descError, 1, 200)) & ", " & _
				"       ROK=" & toSQL("N") & ", " & _
				"       UPDATEDATE = GetUtcDate(), " & _
				"       UPDATECACODI=" & toSQL(rVisa("CACODI").ToString) & _
				" WHERE CODIGO=" & rVisa("CODIGO").ToString & _
				"   AND BOCODI=" & toSQL(rVisa("BOCODI").ToString) & _
				"   AND CACODI=" & toSQL(rVisa("CACODI").ToString)
			doExecODBC(strSQL, _connection)
		Catch ex As Exception
			Throw New Exception("Visa (writeBDError): " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Returns the trimmed text of a child found by XPath. A missing child or a Nothing parent
	''' raises NullReferenceException, which is caught, so absent elements read as "" and numeric
	''' fields built from them become 0.
	''' </summary>
	Private Function getNodeText(ByVal nodeP As XmlNode, ByVal nomNode As String) As String
		Dim res As String
		Try
			res = nodeP.SelectSingleNode(nomNode).InnerText.Trim
		Catch ex As Exception
			res = ""
		End Try
		Return res
	End Function

	''' <summary>
	''' Records the device's error code and message when the reply has an Operaciones/Error element;
	''' ROK is left as writeDBResultado set it.
	''' </summary>
	Private Sub writeBDIfError(ByVal rVisa As DataRow, ByVal xmlResp As String)
		Dim strSQL As String
		Dim doc As New XmlDocument
		Dim nodeError As XmlNode

		Try
			doc.LoadXml(xmlResp)
			' The path is relative to the document, so it only matches replies whose root element
			' is Operaciones; a reply with another root writes nothing here.
			nodeError = doc.SelectSingleNode("Operaciones/Error")
			If nodeError IsNot Nothing Then
				strSQL = _
					"UPDATE VISA_OPER " & _
					"   SET RCODRESP=" & toSQL(Mid(getNodeText(nodeError, "codigo"), 1, 50)) & ", " & _
					"       RDESRESP=" & toSQL(Mid(getNodeText(nodeError, "mensaje"), 1, 200)) & ", " & _
					"       UPDATEDATE = GetUtcDate(), " & _
					"       UPDATECACODI=" & toSQL(rVisa("CACODI").ToString) & _
					" WHERE CODIGO=" & rVisa("CODIGO").ToString & _
					"   AND BOCODI=" & toSQL(rVisa("BOCODI").ToString) & _
					"   AND CACODI=" & toSQL(rVisa("CACODI").ToString)
				doExecODBC(strSQL, _connection)
			End If
		Catch ex As Exception
			Throw New Exception("Visa (writeBDifError): " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Chooses the writer by reply shape: a divisas element under resultadoConsulta means a
	''' currency-choice reply, and anything else goes to the plain sale writer. Malformed XML throws
	''' from LoadXml, and the exception is rewrapped.
	''' </summary>
	Private Sub writeBDVenta(ByVal rVisa As DataRow, ByVal xmlResp As String)
		Dim doc As New XmlDocument()

		Try
			doc.LoadXml(xmlResp)
			If doc.SelectSingleNode("Operaciones/resultadoConsulta/divisas") IsNot Nothing Then
				'Anexo II VisaDCC
				writeDBVentaDCC(rVisa, doc)
			Else
				writeBDVentaNormal(rVisa, doc)
			End If
		Catch ex As Exception
			Throw New Exception("Visa (writeBDVenta): " & ex.Message)
		End Try

	End Sub

	'Anexo II VisaDCC
	Private Sub writeDBVentaDCC(ByVal rVisa As DataRow, ByVal doc As XmlDocument)
		' Stores the currency-conversion offer: amounts and rates come from divisas, the signature
		' from resultadoConsulta and card details from InfoAuxiliar. A missing InfoAuxiliar leaves
		' those columns empty, because getNodeText returns "".
		Dim strSQL As String
		Dim nodeVentaOr As XmlNode
		Dim nodeVentaDcc As XmlNode
		Dim nodeInfoAuxiliar As XmlNode

		Try
			nodeVentaOr = doc.SelectSingleNode("Operaciones/resultadoConsulta")
			If nodeVentaOr Is Nothing Then Return
			nodeVentaDcc = doc.SelectSingleNode("Operaciones/resultadoConsulta/divisas")
			nodeInfoAuxiliar = doc.SelectSingleNode("Operaciones/resultadoConsulta/InfoAuxiliar")

			' ROK is always 'N' on this path. porcentajeECB is compared after ToUpper, but
			' operContactLess must be exactly "TRUE", so "true" stores N. formatoDivisa passes
			' through toNum, so it is written as a whole number (for example "2" gives 2), and
			' RFECHAVALCAMBIO is stored without a length cut.
			strSQL = _
				"UPDATE VISA_OPER " & _
				"   SET RIMPORTE=" & toSQL(toDbl(getNodeText(nodeVentaDcc, "importeOriginal"))) & ", " & _
				"       RMONEDA=" & toSQL(Mid(getNodeText(nodeVentaDcc, "monedaOriginal"), 1, 3)) & ", " & _
				"       RIMPORTEDIVISA=" & toSQL(toDbl(getNodeText(nodeVentaDcc, "importeDivisa"))) & ", " & _
				"       RMONEDADIVISA=" & toSQL(Mid(getNodeText(nodeVentaDcc, "codigoDivisa"), 1, 3)) & ", " & _
				"       RNOMBREDIVISA=" & toSQL(Mid(getNodeText(nodeVentaDcc, "nombreDivisa"), 1, 50)) & ", " & _
				"       RSIMBOLODIVISA=" & toSQL(Mid(getNodeText(nodeVentaDcc, "simboloDivisa"), 1, 10)) & ", " & _
				"       RFORMATODIVISA=" & toSQL(CDbl(toNum(getNodeText(nodeVentaDcc, "formatoDivisa")))) & ", " & _
				"       RPORCCOMISION=" & toSQL(toDbl(getNodeText(nodeVentaDcc, "porcentajeComision"))) & ", " & _
				"       RPORECB=" & toSQL(IIf(getNodeText(nodeVentaDcc, "porcentajeECB").ToUpper = "TRUE", "S", "N")) & ", " & _
				"       RTASADIVCONCOMISION=" & toSQL(toDbl(getNodeText(nodeVentaDcc, "tasaDivisaConComision"))) & ", " & _
				"       RTASADIVSINCOMISION=" & toSQL(toDbl(getNodeText(nodeVentaDcc, "tasaDivisaSinComision"))) & ", " & _
				"       RCOMERCIO=" & toSQL(Mid(getNodeText(nodeVentaDcc, "comercio"), 1, 30)) & ", " & _
				"       RTERMINAL=" & toSQL(Mid(getNodeText(nodeVentaDcc, "terminal"), 1, 30)) & ", " & _
				"       RCONTACTLESS=" & toSQL(IIf(getNodeText(nodeVentaDcc, "operContactLess") = "TRUE", "S", "N")) & ", " & _
				"       RCSB=" & toSQL(Mid(getNodeText(nodeVentaDcc, "csb"), 1, 10)) & ", " & _
				"       RNOMENTTERMACT=" & toSQL(Mid(getNodeText(nodeVentaDcc, "nombreEntTermAct"), 1, 20)) & ", " & _
				"       RFECHAVALCAMBIO=" & toSQL(getNodeText(nodeVentaDcc, "fechaValidezCambio")) & ", " & _
				"       RFIRMA=" & toSQL(Mid(getNodeText(nodeVentaOr, "firma"), 1, 100)) & ", " & _
				"       RAUXPAISTARJETA=" & toSQL(Mid(getNodeText(nodeInfoAuxiliar, "aux.PaisTarjeta"), 1, 3)) & ", " & _
				"       RMARCATARJ=" & toSQL(Mid(getNodeText(nodeInfoAuxiliar, "aux.MarcaTarjeta"), 1, 10)) & ", " & _
				"       RTIPOTARJETA=" & toSQL(Mid(getNodeText(nodeInfoAuxiliar, "aux.TipoTarjeta"), 1, 3)) & ", " & _
				"       RTARGCLI=" & toSQL(Mid(getNodeText(nodeInfoAuxiliar, "aux.NumeroTarjeta"), 1, 100)) & ", " & _
				"       RMARCATARJNOMBRE=" & toSQL(Mid(getNodeText(nodeInfoAuxiliar, "aux.NombreMarcaTarjeta"), 1, 50)) & ", " & _
				"       ROK='N', " & _
				"       UPDATEDATE = GetUtcDate(), " & _
				"       UPDATECACODI=" & toSQL(rVisa("CACODI").ToString) & _
				" WHERE CODIGO=" & rVisa("CODIGO").ToString & _
				"   AND BOCODI=" & toSQL(rVisa("BOCODI").ToString) & _
				"   AND CACODI=" & toSQL(rVisa("CACODI").ToString)
			doExecODBC(strSQL, _connection)
		Catch ex As Exception
			Throw New Exception("Visa (writeDBVentaDCC): " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Writes the full sale result; if resultadoOperacion is absent it returns without writing,
	''' leaving only the error columns set earlier.
	''' </summary>
	Private Sub writeBDVentaNormal(ByVal rVisa As DataRow, ByVal doc As XmlDocument)
		Dim strSQL As String
		Dim nodeMain As XmlNode
		Dim venta As Boolean
		Dim textEMV As String = ""

		Try

			nodeMain = doc.SelectSingleNode("Operaciones/resultadoOperacion")
			If nodeMain Is Nothing Then Return
			' A sale counts as approved only when estado is "F" and resultado is exactly
			' "Autorizada"; any other pair stores ROK='N'.
			venta = getNodeText(nodeMain, "estado") = "F" And getNodeText(nodeMain, "resultado") = "Autorizada"
			' Only a final denial builds the text of EMV tag values, one "tag: value" line each;
			' in all other cases textEMV stays "" and RTEXT is cleared.
			If getNodeText(nodeMain, "estado") = "F" And getNodeText(nodeMain, "resultado") = "Denegada" Then textEMV = _
				"5F20: " & getNodeText(nodeMain, "Val5F20") & vbCrLf & _
				"5F25: " & getNodeText(nodeMain, "Val5F25") & vbCrLf & _
				"5F2A: " & getNodeText(nodeMain, "Val5F2A") & vbCrLf & _
				"82: " & getNodeText(nodeMain, "Val82") & vbCrLf & _
				"9A: " & getNodeText(nodeMain, "Val9A") & vbCrLf & _
				"9C: " & getNodeText(nodeMain, "Val9C") & vbCrLf & _
				"9F10: " & getNodeText(nodeMain, "Val9F10") & vbCrLf & _
				"9F1A: " & getNodeText(nodeMain, "Val9F1A") & vbCrLf & _
				"9F17: " & getNodeText(nodeMain, "Val9F17") & vbCrLf & _
				"9F26: " & getNodeText(nodeMain, "Val9F26") & vbCrLf & _
				"9F27: " & getNodeText(nodeMain, "Val9F27") & vbCrLf & _
				"9F33: " & getNodeText(nodeMain, "Val9F33") & vbCrLf & _
				"9F40: " & getNodeText(nodeMain, "Val9F40") & vbCrLf & _
				"9F34: " & getNodeText(nodeMain, "Val9F34") & vbCrLf & _
				"9F37: " & getNodeText(nodeMain, "Val9F37")

			' Column widths are enforced with Mid before quoting. The boolean flags compare
			' exactly, with operacionemv against lowercase "true" and the rest against "TRUE".
			' RAUTORIZACION repeats codigoRespuesta with a 100-character limit, RDESRESP takes the
			' device library's text for that code, and RCUOTAS is always 1.
			strSQL = _
				"UPDATE VISA_OPER " & _
				"   SET RIMPORTE=" & toSQL(toDbl(getNodeText(nodeMain, "importe"))) & ", " & _
				"       RMONEDA=" & toSQL(Mid(getNodeText(nodeMain, "moneda"), 1, 3)) & ", " & _
				"       RTARGCOM=" & toSQL(Mid(getNodeText(nodeMain, "tarjetaComercioRecibo"), 1, 100)) & ", " & _
				"       RTARGCLI=" & toSQL(Mid(getNodeText(nodeMain, "tarjetaClienteRecibo"), 1, 100)) & ", " & _
				"       RMARCATARJ=" & toSQL(Mid(getNodeText(nodeMain, "marcaTarjeta"), 1, 10)) & ", " & _
				"       RCADUCIDAD=" & toSQL(Mid(getNodeText(nodeMain, "caducidad"), 1, 4)) & ", " & _
				"       RCOMERCIO=" & toSQL(Mid(getNodeText(nodeMain, "comercio"), 1, 30)) & ", " & _
				"       RTERMINAL=" & toSQL(Mid(getNodeText(nodeMain, "terminal"), 1, 30)) & ", " & _
				"       RPEDIDO=" & toSQL(Mid(getNodeText(nodeMain, "pedido"), 1, 10)) & ", " & _
				"       RTIPOTASA=" & toSQL(Mid(getNodeText(nodeMain, "tipoTasaAplicada"), 1, 10)) & ", " & _
				"       RRTS=" & toSQL(Mid(getNodeText(nodeMain, "identificadorRTS"), 1, 30)) & ", " & _
				"       RFECHAOPER=" & toSQL(Mid(getNodeText(nodeMain, "fechaOperacion"), 1, 50)) & ", " & _
				"       RFACTURA=" & toSQL(Mid(getNodeText(nodeMain, "factura"), 1, 20)) & ", " & _
				"       RTITULAR=" & toSQL(Mid(getNodeText(nodeMain, "titularTarjeta"), 1, 100)) & ", " & _
				"       RESTADO=" & toSQL(Mid(getNodeText(nodeMain, "estado"), 1, 2)) & ", " & _
				"       RRESULT=" & toSQL(Mid(getNodeText(nodeMain, "resultado"), 1, 20)) & ", " & _
				"       RCODRESP=" & toSQL(Mid(getNodeText(nodeMain, "codigoRespuesta"), 1, 50)) & ", " & _
				"       RDESRESP=" & toSQL(Mid(_tpvpc.GetDescError(TPVPC.functionName.denegacionVenta, getNodeText(nodeMain, "codigoRespuesta")), 1, 200)) & ", " & _
				"       RLITERALES=" & toSQL(Mid(getNodeText(nodeMain, "Literales/literal"), 1, 500)) & ", " & _
				"       RLITERALESPIN=" & toSQL(Mid(getNodeText(nodeMain, "Literales/autenticadoPorPin"), 1, 500)) & ", " & _
				"       RFIRMA=" & toSQL(Mid(getNodeText(nodeMain, "firma"), 1, 100)) & ", " & _
				"       ROPEREMV=" & toSQL(IIf(getNodeText(nodeMain, "operacionemv") = "true", "S", "N")) & ", " & _
				"       RCONTTRANS=" & toSQL(Mid(getNodeText(nodeMain, "conttrans"), 1, 10)) & ", " & _
				"       RSECTARJETA=" & toSQL(Mid(getNodeText(nodeMain, "sectarjeta"), 1, 2)) & ", " & _
				"       RIDAPP=" & toSQL(Mid(getNodeText(nodeMain, "idapp"), 1, 20)) & ", " & _
				"       RCODRESPAUTO=" & toSQL(Mid(getNodeText(nodeMain, "codrespauto"), 1, 2)) & ", " & _
				"       RRESVERIF=" & toSQL(Mid(getNodeText(nodeMain, "resverificacion"), 1, 20)) & ", " & _
				"       ROK=" & toSQL(IIf(venta, "S", "N")) & ", " & _
				"       RRECSOLOCLIENTE=" & toSQL(IIf(getNodeText(nodeMain, "ReciboSoloCliente") = "TRUE", "S", "N")) & ", " & _
				"       RAUTPIN=" & toSQL(IIf(getNodeText(nodeMain, "autenticadoPorPin") = "TRUE", "S", "N")) & ", " & _
				"       RCONTACTLESS=" & toSQL(IIf(getNodeText(nodeMain, "operContactLess") = "TRUE", "S", "N")) & ", " & _
				"       RETIQUETAAPP=" & toSQL(Mid(getNodeText(nodeMain, "etiquetaApp"), 1, 50)) & ", " & _
				"       RTEXT=" & toSQL(Mid(textEMV, 1, 8000)) & ", " & _
				"       RMONEDADIVISA=" & toSQL(Mid(getNodeText(nodeMain, "codigoDivisa"), 1, 50)) & ", " & _
				"       RIMPORTEDIVISA=" & toSQL(toDbl(getNodeText(nodeMain, "importeDivisa"))) & ", " & _
				"       RTASADIVCONCOMISION=" & toSQL(toDbl(getNodeText(nodeMain, "tasaCambio"))) & ", " & _
				"       RTASADIVSINCOMISION=" & toSQL(toDbl(getNodeText(nodeMain, "tasaDivisaSinComision"))) & ", " & _
				"       RPORCCOMISION=" & toSQL(toDbl(getNodeText(nodeMain, "porcentajeComision"))) & ", " & _
				"       RDCCLITTRANS=" & toSQL(toStr(getNodeText(nodeMain, "Literales/datosDCC/linLitTrans"), 1, 100)) & ", " & _
				"       RSIMBOLODIVISA=" & toSQL(toStr(getNodeText(nodeMain, "Literales/datosDCC/linLitDivisa"), 1, 3)) & ", " & _
				"       RDCCMARCA=" & toSQL(toStr(getNodeText(nodeMain, "Literales/datosDCC/linMarca"), 1, 100)) & ", " & _
				"       RDCCMARKUP=" & toSQL(toStr(getNodeText(nodeMain, "Literales/datosDCC/linMarkUp"), 1, 100)) & ", " & _
				"       RDCCLITCOMISION=" & toSQL(toStr(getNodeText(nodeMain, "Literales/datosDCC/linLitComision"), 1, 100)) & ", " & _
				"       RDCCLITENTIDAD=" & toSQL(toStr(getNodeText(nodeMain, "Literales/datosDCC/linLitEntidad"), 1, 100)) & ", " & _
				"       RDCCCAMBIO=" & toSQL(toStr(getNodeText(nodeMain, "Literales/datosDCC/linCambio"), 1, 100)) & ", " & _
				"       RDCCLITINF=" & toSQL(toStr(getNodeText(nodeMain, "Literales/datosDCC/linLitInf"), 1, 100)) & ", " & _
				"       RCUOTAS=" & toSQL(1) & ", " & _
				"       RAUTORIZACION=" & toSQL(Mid(getNodeText(nodeMain, "codigoRespuesta"), 1, 100)) & ", " & _
				"       UPDATEDATE = GetUtcDate(), " & _
				"       UPDATECACODI=" & toSQL(rVisa("CACODI").ToString) & _
				" WHERE CODIGO=" & rVisa("CODIGO").ToString & _
				"   AND BOCODI=" & toSQL(rVisa("BOCODI").ToString) & _
				"   AND CACODI=" & toSQL(rVisa("CACODI").ToString)
			doExecODBC(strSQL, _connection)
		Catch ex As Exception
			Throw New Exception("Visa (writeBDVentaNormal): " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Refund writer shared by both refund operations. When resultadoComunicacion is missing
	''' nothing is written; otherwise it stores the same card and result columns as a sale, without
	''' DCC data.
	''' </summary>
	Private Sub writeBDDevolucio(ByVal rVisa As DataRow, ByVal xmlResp As String)
		Dim strSQL As String
		Dim doc As New XmlDocument()
		Dim nodeComCont As XmlNode

		Try
			doc.LoadXml(xmlResp)
			nodeComCont = doc.SelectSingleNode("Operaciones/comunicacionContable/resultadoComunicacion")
			If nodeComCont IsNot Nothing Then
				' Approved by the same rule as a sale: estado "F" with resultado "Autorizada".
				Dim devolucio As Boolean = getNodeText(nodeComCont, "estado") = "F" And getNodeText(nodeComCont, "resultado") = "Autorizada"

				' RTEXT is cleared to an empty string and RCUOTAS fixed at 1. The response text is
				' looked up with the sale-denial function, the same call the sale writer makes.
				strSQL = _
				"UPDATE VISA_OPER " & _
				"   SET RIMPORTE=" & toSQL(toDbl(getNodeText(nodeComCont, "importe"))) & ", " & _
				"       RMONEDA=" & toSQL(Mid(getNodeText(nodeComCont, "moneda"), 1, 3)) & ", " & _
				"       RCOMERCIO=" & toSQL(Mid(getNodeText(nodeComCont, "comercio"), 1, 30)) & ", " & _
				"       RTERMINAL=" & toSQL(Mid(getNodeText(nodeComCont, "terminal"), 1, 30)) & ", " & _
				"       RTARGCOM=" & toSQL(Mid(getNodeText(nodeComCont, "tarjetaComercioRecibo"), 1, 100)) & ", " & _
				"       RTARGCLI=" & toSQL(Mid(getNodeText(nodeComCont, "tarjetaClienteRecibo"), 1, 100)) & ", " & _
				"       RMARCATARJ=" & toSQL(Mid(getNodeText(nodeComCont, "marcaTarjeta"), 1, 10)) & ", " & _
				"       RCADUCIDAD=" & toSQL(Mid(getNodeText(nodeComCont, "caducidad"), 1, 4)) & ", " & _
				"       RPEDIDO=" & toSQL(Mid(getNodeText(nodeComCont, "pedido"), 1, 10)) & ", " & _
				"       RTIPOTASA=" & toSQL(Mid(getNodeText(nodeComCont, "tipoTasaAplicada"), 1, 10)) & ", " & _
				"       RRTS=" & toSQL(Mid(getNodeText(nodeComCont, "identificadorRTS"), 1, 30)) & ", " & _
				"       RFECHAOPER=" & toSQL(Mid(getNodeText(nodeComCont, "fechaOperacion"), 1, 50)) & ", " & _
				"       RFACTURA=" & toSQL(Mid(getNodeText(nodeComCont, "factura"), 1, 20)) & ", " & _
				"       RTITULAR=" & toSQL(Mid(getNodeText(nodeComCont, "titularTarjeta"), 1, 100)) & ", " & _
				"       RESTADO=" & toSQL(Mid(getNodeText(nodeComCont, "estado"), 1, 2)) & ", " & _
				"       RRESULT=" & toSQL(Mid(getNodeText(nodeComCont, "resultado"), 1, 20)) & ", " & _
				"       RCODRESP=" & toSQL(Mid(getNodeText(nodeComCont, "codigoRespuesta"), 1, 50)) & ", " & _
				"       RDESRESP=" & toSQL(Mid(_tpvpc.GetDescError(TPVPC.functionName.denegacionVenta, getNodeText(nodeComCont, "codigoRespuesta")), 1, 200)) & ", " & _
				"       RLITERALES=" & toSQL(Mid(getNodeText(nodeComCont, "Literales/literal"), 1, 500)) & ", " & _
				"       RLITERALESPIN=" & toSQL(Mid(getNodeText(nodeComCont, "Literales/autenticadoPorPin"), 1, 500)) & ", " & _
				"       RCONTACTLESS=" & toSQL(IIf(getNodeText(nodeComCont, "operContactLess") = "TRUE", "S", "N")) & ", " & _
				"       RFIRMA=" & toSQL(Mid(getNodeText(nodeComCont, "firma"), 1, 100)) & ", " & _
				"       ROPEREMV=" & toSQL(IIf(getNodeText(nodeComCont, "operacionemv") = "true", "S", "N")) & ", " & _
				"       RCONTTRANS=" & toSQL(Mid(getNodeText(nodeComCont, "conttrans"), 1, 10)) & ", " & _
				"       RSECTARJETA=" & toSQL(Mid(getNodeText(nodeComCont, "sectarjeta"), 1, 2)) & ", " & _
				"       RIDAPP=" & toSQL(Mid(getNodeText(nodeComCont, "idapp"), 1, 20)) & ", " & _
				"       RCODRESPAUTO=" & toSQL(Mid(getNodeText(nodeComCont, "codrespauto"), 1, 2)) & ", " & _
				"       RRESVERIF=" & toSQL(Mid(getNodeText(nodeComCont, "resverificacion"), 1, 20)) & ", " & _
				"       ROK=" & toSQL(IIf(devolucio, "S", "N")) & ", " & _
				"       RRECSOLOCLIENTE=" & toSQL(IIf(getNodeText(nodeComCont, "ReciboSoloCliente") = "TRUE", "S", "N")) & ", " & _
				"       RAUTPIN=" & toSQL(IIf(getNodeText(nodeComCont, "autenticadoPorPin") = "TRUE", "S", "N")) & ", " & _
				"       RETIQUETAAPP=" & toSQL(Mid(getNodeText(nodeComCont, "etiquetaApp"), 1, 50)) & " ," & _
				"       RTEXT=" & toSQL("") & ", " & _
				"       RCUOTAS=" & toSQL(1) & ", " & _
				"       RAUTORIZACION=" & toSQL(Mid(getNodeText(nodeComCont, "codigoRespuesta"), 1, 100)) & ", " & _
				"       UPDATEDATE = GetUtcDate(), " & _
				"       UPDATECACODI=" & toSQL(rVisa("CACODI").ToString) & _
				" WHERE CODIGO=" & rVisa("CODIGO").ToString & _
				"   AND BOCODI=" & toSQL(rVisa("BOCODI").ToString) & _
				"   AND CACODI=" & toSQL(rVisa("CACODI").ToString)
				doExecODBC(strSQL, _connection)

			End If
		Catch ex As Exception
			Throw New Exception("Visa (writeBDDevolucio): " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Builds a per-brand summary of authorised and refunded counts and amounts plus the net total,
	''' stores it in RTEXT and always marks ROK='S'.
	''' </summary>
	Private Sub writeBDTotales(ByVal rVisa As DataRow, ByVal xmlResp As String)
		Dim strSQL As String
		Dim doc As New XmlDocument()
		Dim nodeCloseTot As XmlNode
		Dim nodeCloseTotMarca As XmlNode
		Dim node As XmlNode
		Dim text As String = ""


		Try
			doc.LoadXml(xmlResp)
			' If the reply lacks this Marcas node, the loop below dereferences Nothing and the
			' NullReferenceException is rethrown with the method's tag.
			nodeCloseTot = doc.SelectSingleNode("consultas/resultadoConsultaTotales/Totales/Autorizaciones/Marcas")
			' Each child element is one brand; its element name is used both as the heading and to
			' find the matching refund node.
			For Each node In nodeCloseTot.ChildNodes
				text = text & node.Name & vbCrLf
				text = text & "   " & getNodeText(node, "autorizadas") & " autorizaciones: " & getNodeText(node, "importe_autorizadas") & vbCrLf
				' A brand with no refund entry gets Nothing here, so its refund line prints empty
				' count and amount.
				nodeCloseTotMarca = doc.SelectSingleNode("consultas/resultadoConsultaTotales/Totales/Devoluciones/Marcas/" & node.Name)
				text = text & "   " & getNodeText(nodeCloseTotMarca, "autorizadas") & " devoluciones: " & getNodeText(nodeCloseTotMarca, "importe_autorizadas") & vbCrLf
				' The variable is reused for the Totales node, which holds the net total for every
				' brand.
				nodeCloseTotMarca = doc.SelectSingleNode("consultas/resultadoConsultaTotales/Totales")
				Dim total As String
				' Only VisaMaster, AMEX, DINERS and JCB have a net-total field; other brand names
				' print an empty TOTAL. Example: VisaMaster with 3 authorisations for 120.00 and 1
				' refund for 20.00 adds those two lines plus "TOTAL:" and the
				' total_neto_visa_master value.
				Select Case node.Name
					Case "VisaMaster"
						total = getNodeText(nodeCloseTotMarca, "total_neto_visa_master")
					Case "AMEX"
						total = getNodeText(nodeCloseTotMarca, "total_neto_amex")
					Case "DINERS"
						total = getNodeText(nodeCloseTotMarca, "total_neto_diners")
					Case "JCB"
						total = getNodeText(nodeCloseTotMarca, "total_neto_jcb")
					Case Else
						total = ""
				End Select
				' Totales is the grandparent of the Marcas node already found, so the TOTAL line
				' is added for every brand.
				If nodeCloseTotMarca IsNot Nothing Then text = text & "   TOTAL: " & total & vbCrLf
			Next node
			' RTEXT is cut to 8000 characters; brands beyond that point are lost from the stored
			' summary.
			strSQL = _
				"UPDATE VISA_OPER " & _
				"   SET RTEXT=" & toSQL(Mid(text, 1, 8000)) & ", " & _
				"       ROK=" & toSQL("S") & ", " & _
				"       UPDATEDATE = GetUtcDate(), " & _
				"       UPDATECACODI=" & toSQL(rVisa("CACODI").ToString) & _
				" WHERE CODIGO=" & rVisa("CODIGO").ToString & _
				"   AND BOCODI=" & toSQL(rVisa("BOCODI").ToString) & _
				"   AND CACODI=" & toSQL(rVisa("CACODI").ToString)
			doExecODBC(strSQL, _connection)

		Catch ex As Exception
			Throw New Exception("Visa (writeBDTotales): " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Marks the row successful without reading any device reply.
	''' </summary>
	Private Sub writeBDTest(ByVal rVisa As DataRow)
		Dim strSQL As String

		Try
			strSQL = _
				"UPDATE VISA_OPER " & _
				"   SET ROK=" & toSQL("S") & ", " & _
				"       UPDATEDATE = GetUtcDate(), " & _
				"       UPDATECACODI=" & toSQL(rVisa("CACODI").ToString) & _
				" WHERE CODIGO=" & rVisa("CODIGO").ToString & _
				"   AND BOCODI=" & toSQL(rVisa("BOCODI").ToString) & _
				"   AND CACODI=" & toSQL(rVisa("CACODI").ToString)
			doExecODBC(strSQL, _connection)
		Catch ex As Exception
			Throw New Exception("Visa (writeBDTest): " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Realitza un test per comprovar que el dispositiu TPV-PC respon
	''' 
	''' @pre: l'objecte PinPad ha d'estar correctament iniciat (Inicia)
	''' Si el dispositiu respon correctament s'inserta al camp "ROK" de VISA_OPER: S
	''' </summary>
	''' <param name="rVisa"></param>
	''' <remarks></remarks>
	Public Sub Test(ByVal rVisa As DataRow)
		' codError stays 0 and no device call is made here, so the row always ends with RERROR 0,
		' an empty RDESCERR and ROK 'S' unless an update throws.
		Dim codError As Integer = 0
		Dim descError As String = ""

		writeDBResultado(rVisa, codError, descError)
		If codError = 0 Then writeBDTest(rVisa)
	End Sub

	''' <summary>
	''' Inicia una operació de venda
	''' </summary>
	''' <param name="rVisa">Registre amb les dades de la operació ha realitzar. Ha d'estar en memòria al inici de la crida</param>
	''' <remarks>
	''' @pre: l'objecte PinPad ha d'estar correctament iniciat (Inicia)
	''' 
	''' Si un error es detecta, s'actualitzen les variables d'error del registre de la taula VISA_oper, en concret: 
	''' RERROR, RDESCERR, ROK, UPDATEDATE, UPDATECACODI
	''' @post: A l'acabar la rutina s'han actualitzat les variables d'error de la taula segons l'estat de la comunicació
	''' 
	''' Si la operació és AUTORITZADA, s'actualitzen on appart les variables del resgistre omplint totes les variables
	''' </remarks>
	Public Sub Venta(ByVal rVisa As DataRow)
		Dim codError As Integer = 0
		Dim descError As String = ""
		Dim xmlResp As String = ""

		' PTICKET and PIMPORTE are converted before the device is reached, so a DBNull or
		' non-numeric value throws here and no database row is updated.
		_tpvpc.Venta(CInt(rVisa("PTICKET")), CDbl(rVisa("PIMPORTE")), codError, descError, xmlResp)
		' The reply is logged before any database write, so it is kept even if a later update
		' fails.
		WriteLog("Venta", xmlResp)
		' Must precede the result writers: it sets ROK='N', and the sale writer may then raise it
		' to 'S'. Reversing the order would overwrite an approval.
		writeDBResultado(rVisa, codError, descError)
		' writeBDIfError runs first, so when the reply has both an Error node and a sale result,
		' the sale's RCODRESP and RDESRESP are the ones kept. An empty reply with code 0 makes
		' LoadXml throw inside writeBDIfError.
		If codError = 0 Then
			writeBDIfError(rVisa, xmlResp)
			writeBDVenta(rVisa, xmlResp)
		End If
	End Sub


	' /////////////////////////////////////////////////
	' Pla Pilot Euro-Turisme
	Public Sub VentaDCC(ByVal rVisa As DataRow)
		Dim codError As Integer = 0
		Dim descError As String = ""
		Dim xmlResp As String = ""

		' Also passes the row's currency code, which CStr requires to be non-null.
		_tpvpc.VentaDCC(CInt(rVisa("PTICKET")), CDbl(rVisa("PIMPORTE")), CStr(rVisa("PMONEDACOD")), codError, descError, xmlResp)
		WriteLog("VentaDCC", xmlResp)
		writeDBResultado(rVisa, codError, descError)
		' Unlike Venta, an empty reply skips parsing, so a zero code with no XML leaves only the
		' columns writeDBResultado set.
		If codError = 0 And xmlResp <> "" Then
			writeBDIfError(rVisa, xmlResp)
			writeBDVenta(rVisa, xmlResp)
		End If
	End Sub
	' /////////////////////////////////////////////////

	''' <summary>
	''' Inicia una operació de devolució
	''' </summary>
	''' <param name="rVisa">Registre amb les dades de la operació ha realitzar. Ha d'estar en memòria al inici de la crida</param>
	''' <remarks>
	''' @pre: l'objecte PinPad ha d'estar correctament iniciat (Inicia)
	''' 
	''' Part dels camps del registre rVisa són actualitzats a mesura que es produeixen fets o resultats del TPV-PC
	''' Aquests camps són:
	''' ROK, RERROR, RDESCERR, RCODRESP, RDESRESP, UPDATEDATE, UPDATECACODI
	''' 
	''' </remarks>
	Public Sub Devolucion(ByVal rVisa As DataRow)
		Dim codError As Integer = 0
		Dim descError As String = ""
		Dim xmlResp As String = ""

		' Needs PPEDIDO, PRTS, PTICKET and PIMPORTE all present; the first two are passed to the
		' device as strings.
		_tpvpc.Devolucion(CStr(rVisa("PPEDIDO")), CStr(rVisa("PRTS")), CInt(rVisa("PTICKET")), CDbl(rVisa("PIMPORTE")), codError, descError, xmlResp)
		WriteLog("Devolucion", xmlResp)
		writeDBResultado(rVisa, codError, descError)
		' Same order as Venta: error stamp first, then the Error node, then the refund result,
		' which may set ROK='S'.
		If codError = 0 Then
			writeBDIfError(rVisa, xmlResp)
			writeBDDevolucio(rVisa, xmlResp)
		End If
	End Sub

	''' <summary>
	''' Inicia una operació de devolució sense original
	''' </summary>
	''' <param name="rVisa">Registre amb les dades de la operació ha realitzar. Ha d'estar en memòria al inici de la crida</param>
	''' <remarks>
	''' @pre: l'objecte PinPad ha d'estar correctament iniciat (Inicia)
	''' 
	''' Part dels camps del registre rVisa són actualitzats a mesura que es produeixen fets o resultats del TPV-PC
	''' Aquests camps són:
	''' ROK, RERROR, RDESCERR, RCODRESP, RDESRESP, UPDATEDATE, UPDATECACODI
	''' 
	''' </remarks>
	Public Sub DevolucionSinOriginal(ByVal rVisa As DataRow)
		Dim codError As Integer = 0
		Dim descError As String = ""
		Dim xmlResp As String = ""

		' Refund without an original reference: it only sends ticket and amount, but records its
		' result through the same refund writer.
		_tpvpc.DevolucionSinOriginal(CInt(rVisa("PTICKET")), CDbl(rVisa("PIMPORTE")), codError, descError, xmlResp)
		WriteLog("DevolucionSinOriginal", xmlResp)
		writeDBResultado(rVisa, codError, descError)
		If codError = 0 Then
			writeBDIfError(rVisa, xmlResp)
			writeBDDevolucio(rVisa, xmlResp)
		End If
	End Sub


	''' <summary>
	''' Consulta els imports totals de transaccions autoritzades i denegades per tipus de targeta
	''' </summary>
	''' <param name="rVisa">Registre amb les dades de la consulta ha realitzar. Ha d'estar en memòria al inici de la crida</param>
	''' <remarks>
	''' @pre: l'objecte PinPad ha d'estar correctament iniciat (Inicia)
	''' 
	''' Part dels camps del registre rVisa són actualitzats a mesura que es produeixen fets o resultats del TPV-PC
	''' Aquests camps són:
	''' ROK, RERROR, RDESCERR, RCODRESP, RDESRESP, UPDATEDATE, UPDATECACODI
	''' 
	''' </remarks>
	Public Sub ConsultaTotales(ByVal rVisa As DataRow)
		Dim codError As Integer = 0
		Dim descError As String = ""
		Dim xmlResp As String = ""

		' PFECHA must convert with CDate; the two True flags are passed to the device unchanged.
		_tpvpc.ConsultaTotales(CDate(rVisa("PFECHA")), True, True, codError, descError, xmlResp)
		' Logged under "Totales" rather than the method name, which decides the log file's suffix.
		WriteLog("Totales", xmlResp)
		writeDBResultado(rVisa, codError, descError)
		' writeBDIfError only matches replies rooted at Operaciones, while the totals writer reads
		' a reply rooted at consultas.
		If codError = 0 Then
			writeBDIfError(rVisa, xmlResp)
			writeBDTotales(rVisa, xmlResp)
		End If
	End Sub

	''' <summary>
	''' Loads one VISA_OPER row by operation id, shop and cashbox and hands it back through rVisa
	''' for the operation methods.
	''' </summary>
	Public Sub ReadVisaOper(ByVal idOper As Integer, ByVal tienda As String, ByVal caja As String, ByRef rVisa As DataRow)
		Dim dt As DataTable


		' The id is an Integer, so it is concatenated unquoted; shop and cashbox are quoted
		' through toSQL.
		dt = doQueryODBC("select * from VISA_OPER where codigo = " & idOper.ToString & " and bocodi=" & toSQL(tienda) & " and cacodi=" & toSQL(caja), _connection)
		' A missing operation raises an exception with a Spanish message instead of returning
		' Nothing.
		If dt.Rows.Count = 0 Then
			Throw New Exception("Número operación VISA no encontrada")
		End If
		' Only the first row is used if several match. The row belongs to a detached DataTable,
		' and later updates go straight to the database, so its in-memory result columns do not
		' change.
		rVisa = dt.Rows(0)
	End Sub

End Class
