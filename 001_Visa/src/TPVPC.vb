' Wraps a TpvpImplantado component from the imported library to run card sales, refunds, totals
' queries and operation lookups on a pinpad terminal, and turns the component's numeric return
' codes into Spanish error texts. Inicia must run before any operation, because it creates the
' single instance in axImplantado that every operation method uses without a null check; Para
' stops that instance. Each operation formats its amount with toImport or its dates with toDate
' and calls one component method, which fills xmlResp through ByRef. The raw code goes back in
' codigoError, with a text from one of the per-function lookup tables in descError. An empty
' description means either success or an unlisted code, so callers must test codigoError itself.
Imports DLLTPVPCLATENTELib

Public Class TPVPC

#Region "Members"

    ''' <summary>
    ''' Holds the one live component instance shared by all operations. It stays Nothing until
    ''' Inicia runs, so calling Venta, Devolucion or the other operations first throws a
    ''' NullReferenceException.
    ''' </summary>
    Private WithEvents axImplantado As TpvpImplantado

#End Region

#Region "Properties"

    ''' <summary>
    ''' Selects which lookup table GetDescError uses, because the same numeric code means different
    ''' things for different component functions. For example, -2 is an XML configuration error at
    ''' initialisation but a timeout for OperPinPad.
    ''' </summary>
    Enum functionName
        fnDllIniTpvpcLatente
        fnDllIniTpvpcLatenteExt
        fnDllOperManualExt
        fnDllOperPinPad
        fnDllOperComContable
        fnDllOperConsulta
        fnDllOperTotales
        fnDllOperPinPadDCC
        denegacionVenta
    End Enum

#End Region

#Region "Private Methods"

#Region "ErrorCodes Handler"

    ''' <summary>
    ''' Routes a code to the table for the given function. Callers pass Integer codes, which are
    ''' implicitly converted to their decimal string form, so -1 arrives as "-1". All nine enum
    ''' members have a case. An out-of-range enum value matches none of them and returns the empty
    ''' string assigned first.
    ''' </summary>
    Public Function GetDescError(ByVal functionName As functionName, ByVal errorCode As String) As String
        GetDescError = ""

        Select Case functionName
            Case functionName.fnDllIniTpvpcLatente : GetDescError = getDescError_fnDllIniTpvpcLatente(errorCode)
            Case functionName.fnDllIniTpvpcLatenteExt : GetDescError = getDescError_fnDllIniTpvpcLatenteExt(errorCode)
            Case functionName.fnDllOperComContable : GetDescError = getDescError_fnDllOperComContable(errorCode)
            Case functionName.fnDllOperConsulta : GetDescError = getDescError_fnDllOperConsulta(errorCode)
            Case functionName.fnDllOperManualExt : GetDescError = getDescError_fnDllOperManualExt(errorCode)
            Case functionName.fnDllOperPinPad : GetDescError = getDescError_fnDllOperPinPad(errorCode)
            Case functionName.fnDllOperPinPadDCC : GetDescError = getDescError_fnDllOperPinPadDCC(errorCode)
            Case functionName.fnDllOperTotales : GetDescError = getDescError_fnDllOperTotales(errorCode)
            Case functionName.denegacionVenta : GetDescError = getDescError_denegacionVenta(errorCode)
        End Select
    End Function

    ''' <summary>
    ''' Maps initialisation codes. Its table also covers -16, -18 to -21 and -40. A gap such as -15
    ''' or -17 falls to Case Else and returns an empty string, the same result as success ("0").
    ''' </summary>
    Private Function getDescError_fnDllIniTpvpcLatente(ByVal errorCode As String) As String
        getDescError_fnDllIniTpvpcLatente = ""

        Select Case errorCode
            Case "0" : Return ""
            Case "-1" : Return "Error Interno del Sistema. Será necesario reiniciar la carga de la librería dinámica. Si el problema persiste, notificar problema a entidad."
            Case "-2" : Return "Error al cargar el XML con los datos de configuración"
            Case "-3" : Return "No se ha especificado ningún valor en el elemento datosConf/datosComercio/comercio."
            Case "-4" : Return "No se ha especificado ningún valor en el elemento datosConf/datosComercio/terminal"
            Case "-5" : Return "No se ha especificado ningún valor en el elemento datosConf/datosComercio/clave"
            Case "-6" : Return "No se ha especificado ningún valor en el elemento datosConf/accesoUsuario/usuario"
            Case "-7" : Return "No se ha especificado ningún valor en el elemento datosConf/accesoUsuario/clave"
            Case "-8" : Return "No se ha especificado ningún valor en el elemento datosConf/modo fnDllIniTpvpcLatente"
            Case "-9" : Return "No se ha especificado ni acceso con datos de comercio ni usuario. Es obligatorio especificar uno de los dos accesos."
            Case "-10" : Return "No se ha especificado ningún valor en el elemento datosConf/confDispositivo/puerto. Si no se quiere usar un pinpad, no es necesario incluir el elemento confDispositivo. Si se incluye se deben configurar todos los elementos."
            Case "-11" : Return "No se ha especificado ningún valor en el elemento datosConf/confDispositivo/version."
            Case "-12" : Return "Error Interno del sistema."
            Case "-13" : Return "Error al realizar el descubrimiento del PinPad. Se supero el TimeOut máximo de espera."
            Case "-14" : Return "No se pudo iniciar la interfaz grafica del TPV-PC Latente."
            Case "-16" : Return "Problema en la comunicación con el Servicio Web del TPV-PC. Revisar conexión a Internet, e intentar una nueva inicialización cuando el servicio este reestablecido."
            Case "-18" : Return "Se envía correctamente la petición al TPV-PC, pero alguno de los datos establecidos no es correcto. Revise código de comercio, terminal y la clave de firma."
            Case "-19" : Return "El Pinpad no está configurado correctamente, es necesario contactar con la entidad."
            Case "-20" : Return "El Puerto de comunicación especificado no es correcto."
            Case "-21" : Return "Se ha especificado una versión que es incompatible con el PinPad instalado. Consultar con la entidad el valor correcto."
            Case "-40" : Return "Versión de de la librería caducada."
            ' Unknown codes give the same empty result as "0", so an empty description alone does
            ' not show that initialisation succeeded.
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Used by both refund methods, Devolucion and DevolucionSinOriginal. It knows only -1 to -3,
    ''' and any other code returns an empty string.
    ''' </summary>
    Private Function getDescError_fnDllOperComContable(ByVal errorCode As String) As String
        getDescError_fnDllOperComContable = ""

        Select Case errorCode
            Case "0" : Return ""
            Case "-1" : Return "No se han establecido correctamente los datos de configuración. Es necesario volver a llamar a la función e. Si el problema persiste contactar con la entidad."
            Case "-2" : Return "Se produjo un error interno del sistema al realizar la operación. Si el problema persiste contacte con su entidad."
            Case "-3" : Return "Error en los parámetros de entrada. Si el problema persiste contactar con la entidad."
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Table for OperConsulta, which ComprobarOperacion uses. Codes other than 0 to -3 return an
    ''' empty string.
    ''' </summary>
    Private Function getDescError_fnDllOperConsulta(ByVal errorCode As String) As String
        getDescError_fnDllOperConsulta = ""

        Select Case errorCode
            Case "0" : Return ""
            Case "-1" : Return "No se han establecido correctamente los datos de configuración. Es necesario volver a llamar a la función fnDllIniTpvpcLatente. Si el problema persiste contactar con la entidad."
            Case "-2" : Return "Se produjo un error interno del sistema al realizar la operación. Si el problema persiste contacte con su entidad."
            Case "-3" : Return "Error en los parámetros de entrada."
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Table for the fnDllOperManualExt enum member. It is reachable only through the public
    ''' GetDescError, because no operation in this class calls a manual-entry method.
    ''' </summary>
    Private Function getDescError_fnDllOperManualExt(ByVal errorCode As String) As String
        getDescError_fnDllOperManualExt = ""

        Select Case errorCode
            Case "0" : Return ""
            Case "-1" : Return "No se han establecido correctamente los datos de configuración. Es necesario volver a llamar a la función fnDllIniTpvpcLatente. Si el problema persiste contactar con la entidad."
            Case "-2" : Return "Se ha sobrepasado el TimeOut especificado por la aplicación."
            Case "-3" : Return "Error del Sistema. Es necesario reiniciar aplicación."
            Case "-4" : Return "Los datos de entrada no tienen un formato correcto. Revisar lista de parámetros."
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Has the common -1 to -4 codes plus -13 for amount format and -17 for response buffer size.
    ''' Venta and VentaDCC call this table directly instead of going through GetDescError.
    ''' </summary>
    Private Function getDescError_fnDllOperPinPad(ByVal errorCode As String) As String
        getDescError_fnDllOperPinPad = ""

        Select Case errorCode
            Case "0" : Return ""
            Case "-1" : Return "No se han establecido correctamente los datos de configuración. Es necesario volver a llamar a la función fnDllIniTpvpcLatente. Si el problema persiste contactar con la entidad."
            Case "-2" : Return "Se ha sobrepasado el TimeOut especificado por la aplicación."
            Case "-3" : Return "Error del Sistema. Es necesario reiniciar aplicación."
            Case "-4" : Return "Los datos de entrada no tienen un formato correcto. Revisar lista de parámetros."
            ' The expected amount shape, a dot and two decimals, is the string toImport produces.
            ' For example, 3000 becomes "3000.00".
            Case "-13" : Return "El formato de algún parámetro es incorrecto. Revise que el parámetro cImporte tiene formato #000.00. Ejemplo: 3000 euros cImporte = 3000.00"
            Case "-17" : Return "El Tamaño del buffer de respuesta no es suficiente. Se recomienda utilizar el valor indicado en la documentación."
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Has the same four codes and texts as the first four cases of the OperPinPad table. It is
    ''' reached only through GetDescError with fnDllOperPinPadDCC.
    ''' </summary>
    Private Function getDescError_fnDllOperPinPadDCC(ByVal errorCode As String) As String
        getDescError_fnDllOperPinPadDCC = ""

        Select Case errorCode
            Case "0" : Return ""
            Case "-1" : Return "No se han establecido correctamente los datos de configuración. Es necesario volver a llamar a la función fnDllIniTpvpcLatente. Si el problema persiste contactar con la entidad."
            Case "-2" : Return "Se ha sobrepasado el TimeOut especificado por la aplicación."
            Case "-3" : Return "Error del Sistema. Es necesario reiniciar aplicación."
            Case "-4" : Return "Los datos de entrada no tienen un formato correcto. Revisar lista de parámetros."
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Covers -1 to -14 like the non-Ext initialisation table, but without the -16 to -40 entries.
    ''' A code such as -20 therefore returns an empty string here.
    ''' </summary>
    Private Function getDescError_fnDllIniTpvpcLatenteExt(ByVal errorCode As String) As String
        getDescError_fnDllIniTpvpcLatenteExt = ""

        Select Case errorCode
            Case "0" : Return ""
            Case "-1" : Return "Error Interno del Sistema. Será necesario reiniciar la carga de la librería dinámica. Si el problema persiste, notificar problema a entidad."
            Case "-2" : Return "Error al cargar el XML con los datos de configuración. Revisar que se han instalado todas las librerías."
            Case "-3" : Return "No se ha especificado ningún valor en el elemento datosConf/datosComercio/comercio."
            Case "-4" : Return "No se ha especificado ningún valor en el elemento datosConf/datosComercio/terminal"
            Case "-5" : Return "No se ha especificado ningún valor en el elemento datosConf/datosComercio/clave"
            Case "-6" : Return "No se ha especificado ningún valor en el elemento datosConf/accesoUsuario/usuario"
            Case "-7" : Return "No se ha especificado ningún valor en el elemento datosConf/accesoUsuario/clave"
            Case "-8" : Return "No se ha especificado ningún valor en el elemento datosConf/modo"
            Case "-9" : Return "No se ha especificado ni acceso con datos de comercio ni usuario. Es obligatorio especificar uno de los dos accesos."
            Case "-10" : Return "No se ha especificado ningún valor en el elemento datosConf/confDispositivo/puerto. Si no se quiere usar un pinpad, no es necesario incluir el elemento confDispositivo. Si se incluye se deben configurar todos los elementos."
            Case "-11" : Return "No se ha especificado ningún valor en el elemento datosConf/confDispositivo/version."
            Case "-12" : Return "Error Interno del sistema."
            Case "-13" : Return "Error al realizar el descubrimiento del PinPad. Se supero el TimeOut máximo de espera."
            Case "-14" : Return "No se pudo iniciar la interfaz grafica del TPV-PC Latente."
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Used by ConsultaTotales. Codes other than 0 to -3 return an empty string.
    ''' </summary>
    Private Function getDescError_fnDllOperTotales(ByVal errorCode As String) As String
        getDescError_fnDllOperTotales = ""

        Select Case errorCode
            Case "0" : Return ""
            Case "-1" : Return "No se han establecido correctamente los datos de configuración. Es necesario volver a llamar a la función fnDllIniTpvpcLatente. Si el problema persiste contactar con la entidad."
            Case "-2" : Return "Se produjo un error interno del sistema al realizar la operación. Si el problema persiste contacte con su entidad."
            Case "-3" : Return "Error en los parámetros de entrada."
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Unlike the other tables, this one handles positive denial codes and also maps an empty code
    ''' to an empty text, so a missing code is treated the same as "0". It is reachable only through
    ''' GetDescError with denegacionVenta.
    ''' </summary>
    Private Function getDescError_denegacionVenta(ByVal errorCode As String) As String
        getDescError_denegacionVenta = ""

        Select Case errorCode
            Case "0", ""
                Return ""
            Case "101"
                Return "La targeta está caducada"
            Case "102"
                Return "Tarjeta bloqueada por el banco emisor"
            ' Several codes share one message by listing them in a single Case, as the later cases
            ' for 202, 208 and 209 do too.
            Case "107", "167"
                Return "Por favor, contacte con el banco emisor de la tarjeta"
            Case "129"
                Return "Tarjeta no operativa (error en CVC2)"
            Case "180"
                Return "Tarjeta no soportada por el sistema"
            Case "190"
                Return "Denegada por el banco emisor de la tarjeta, por diversos motivos"
            Case "191"
                Return "Fecha de caducidad errónea"
            Case "201"
                Return "Targeta caducada. Orden de retirar la terjeta"
            Case "202", "208", "209"
                Return "Tarjeta bloqueada por el banco emisor. Orden de retirar la tarjeta"
            Case "290"
                Return "Denegada por diversos motivos. Orden de retirar la tarjeta"
            Case "9112"
                Return "Número de tarjeta inexistente"
            Case Else
                Return ""
        End Select
    End Function

#End Region

    ''' <summary>
    ''' Builds the amount string the component expects. The pattern has no group separators, so the
    ''' only comma that can appear is a culture decimal separator, and Replace turns it into a dot.
    ''' Under a comma-decimal culture, 3000 formats as "3000,00" and becomes "3000.00". Values above
    ''' six integer digits still show every digit, and negative amounts keep their minus sign.
    ''' </summary>
    Private Function toImport(ByVal num As Double) As String
        Return num.ToString("#####0.00").Replace(",", ".")
    End Function

    ''' <summary>
    ''' Produces eight date digits, a space and six 24-hour time digits. ConsultaTotales and
    ''' ComprobarOperacion pass this form to the component.
    ''' </summary>
    Private Function toDate(ByVal dateX As DateTime) As String
        Return dateX.ToString("yyyyMMdd HHmmss")
    End Function
#End Region

#Region "PosVirtualComunication - Comandos"

#Region "Establecimiento conexión"

    ''' <summary>
    ''' Credentials come from PaymentSettings. Each call stops any previous instance with Para
    ''' and builds a new one.
    ''' </summary>
    Public Sub Inicia(ByRef codigoError As Integer, ByRef descError As String)
        Para()
        axImplantado = New TpvpImplantadoClass()
        ' The component's return code goes straight into codigoError. The two trailing arguments
        ' are passed as empty strings.
        codigoError = axImplantado.IniTpvpcLatente(PaymentSettings._pinpadComercio, PaymentSettings._pinpadTerminal, PaymentSettings._pinpadClave, "", "")
        descError = GetDescError(functionName.fnDllIniTpvpcLatente, codigoError)
    End Sub

    ''' <summary>
    ''' Does nothing when no instance exists yet. The field is not cleared, so it keeps the stopped
    ''' instance until Inicia assigns a new one.
    ''' </summary>
    Public Sub Para()
        If axImplantado IsNot Nothing Then
            axImplantado.ParaTpvpcLatente()
        End If
    End Sub

#End Region

#Region "Operaciones"

    ''' <summary>
    ''' Sends the formatted amount, the ticket number as text and the literal "PAGO". The component
    ''' writes its response XML into xmlResp, which the caller reads after checking codigoError.
    ''' </summary>
    Public Sub Venta(ByVal ticket As Integer, ByVal importe As Double, ByRef codigoError As Integer, ByRef descError As String, ByRef xmlResp As String)
        codigoError = axImplantado.OperPinPad(toImport(importe), ticket.ToString(), "PAGO", xmlResp)
        descError = getDescError_fnDllOperPinPad(codigoError)
    End Sub

    ''' <summary>
    ''' Works like Venta but also passes the currency string to OperPinPadDCC. It maps the result
    ''' through the same OperPinPad table as Venta.
    ''' </summary>
    Public Sub VentaDCC(ByVal ticket As Integer, ByVal importe As Double, ByVal moneda As String, ByRef codigoError As Integer, ByRef descError As String, ByRef xmlResp As String)
        codigoError = axImplantado.OperPinPadDCC(toImport(importe), ticket.ToString(), "PAGO", moneda, xmlResp)
        descError = getDescError_fnDllOperPinPad(codigoError)
    End Sub

    ''' <summary>
    ''' Refund tied to an earlier operation. The order reference and rts strings are passed through
    ''' unchanged after the amount and ticket, and the result uses the ComContable table.
    ''' </summary>
    Public Sub Devolucion(ByVal pedido As String, ByVal rts As String, ByVal ticket As Integer, ByVal importe As Double, ByRef codigoError As Integer, ByRef descError As String, ByRef xmlResp As String)
        codigoError = axImplantado.TrataPetComContableTrj(toImport(importe), ticket.ToString(), pedido, rts, xmlResp)
        descError = GetDescError(functionName.fnDllOperComContable, codigoError)
    End Sub

    ''' <summary>
    ''' Refund that needs only an amount and a ticket, without an order reference. It shares the
    ''' ComContable error table with Devolucion.
    ''' </summary>
    Public Sub DevolucionSinOriginal(ticket As Integer, ByVal importe As Double, ByRef codigoError As Integer, ByRef descError As String, ByRef xmlResp As String)
        codigoError = axImplantado.TrataPetDevSinOrigTrj(toImport(importe), ticket.ToString(), xmlResp)
        descError = GetDescError(functionName.fnDllOperComContable, codigoError)
    End Sub

    Public Sub ConsultaTotales(ByVal fecha As DateTime, ByVal desgloseVisaMaster As Boolean, ByVal desglosePorMarca As Boolean, ByRef codigoError As Integer, ByRef descError As String, ByRef xmlResp As String)
        ' Each Boolean flag becomes "S" or "N". IIf returns Object, which is converted implicitly
        ' to String for the call. For example, True and False send "S" and "N".
        codigoError = axImplantado.OperTotales(toDate(fecha), IIf(desgloseVisaMaster, "S", "N"), IIf(desglosePorMarca, "S", "N"), xmlResp)
        descError = GetDescError(functionName.fnDllOperTotales, codigoError)
    End Sub

    'Ticket se utiliza para verificar que la operación se ha realizado, pero podría no ser el único busqueda (tarjeta + importe)
    Public Sub ComprobarOperacion(ByVal ticket As Integer, ByVal operDesc As String, ByRef codigoError As Integer, ByRef descError As String, ByRef xmlResp As String)
        ' The lookup window runs from ten minutes before to ten minutes after the current local
        ' time. An operation recorded outside that twenty-minute span is not searched, even if the
        ' ticket matches.
        Dim from As String = toDate(Now.AddMinutes(-10))
        Dim [to] As String = toDate(Now.AddMinutes(10))
        ' The ticket text is the third argument, the two window bounds come next, and operDesc is
        ' the sixth. The other positions get empty strings, except the eighth, which is "0".
        codigoError = axImplantado.OperConsulta("", "", ticket.ToString(), from, [to], operDesc, "", "0", xmlResp)
        descError = GetDescError(functionName.fnDllOperConsulta, codigoError)
    End Sub

#End Region

#End Region

End Class
