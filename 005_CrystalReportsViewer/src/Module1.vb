Imports System.IO
Imports System.Threading

Module Module1

    'Argumentos para la password de conexion
    Public Const argSERVER = "-s"
    Public Const argODBC = "-o"
    Public Const argUSER = "-u"
    Public Const argDATABASE = "-d"
    Public Const argPASSWORD = "-c"

    'Para las cadenas de conexion Sap
    Public Const argSERVERSAP = "-sSAP"
    Public Const argODBCSAP = "-oSAP"
    Public Const argUSERSAP = "-uSAP"
    Public Const argDATABASESAP = "-dSAP"
    Public Const argPASSWORDSAP = "-cSAP"
    Public Const argTYPESAP = "-typeSAP"      'definido DEC,MAR,etc

    Public Const argDriverSqlServer = "-dr"

    'Parametro de paso parametros al informe
    Public Const argPARAMETER = "-p"

    Public Const argLANGUAGE = "-l"
    Public Const argLANGUAGECUSTOM = "-lc"
    Public Const argRANG = "-r"
    Public Const argPREVIEW = "-w"
    Public Const argDIRECTPRINT = "-i"
    Public Const argSQL = "-sql"
    Public Const argNUMCOPIES = "-ncopies"
    Public Const argPRINTER = "-printer"
    Public Const argPAPER = "-paper"
    Public Const argToPDF = "-pdf"
    Public Const argToTXT = "-txt"        'argumento -txt precisa parámetro -p
    Public Const argWINAUT = "-win"
    Public Const argDEFAULTDEMAND = "-dd"
    Public Const argHIDDEN = "-hidden"   'si esta instruccion no se le pasan parametros, se requieren
    Public Const argPRELOAD = "-preload" 'precarga el informe para acelerar la presentacion
    Public Const argWATCHER = "-watcher" 'solo para vigilar los PDFs creados y buscar firmas
    Public Const argCONTENEDOR = "-container" '-container s:1 --> solo lo utiliza el visualizador de PDFs aplica a -pdf -watcher y -win
    Public Const argFIRMA = "-sign"          '-sign s:1 --> potencialmente para solicitar firmas o marcar que firma con huella esta aplicada 
    Public Const argDEBUG = "-debug"


    Public reports As New Generic.Dictionary(Of String, CrystalDecisions.CrystalReports.Engine.ReportDocument)
    Public reportsHash As New Generic.Dictionary(Of String, DateTime)
    Public idioma As New oIdioma

    ''' <summary>
    ''' The log file name comes from the assembly name and has no folder, so it lands in the current
    ''' working directory.
    ''' </summary>
    Public archivoLog As String = Reflection.Assembly.GetExecutingAssembly().GetName().Name & ".log"
    ''' <summary>
    ''' Logging is on only while this file exists at startup; otherwise archivoLog is blanked and
    ''' log writes nothing.
    ''' </summary>
    Public archivoDebug As String = Reflection.Assembly.GetExecutingAssembly().GetName().Name & ".debug"
    Private bloqueoWatcher As IO.FileStream
    ' Held for the life of the process, so the collector never closes the watcher's mutex.
    Private mutexWatcher As Mutex

    <STAThread()> _
    Public Function Main(ByVal CmdArgs() As String) As Int32
        Try

            ' Modulo: CrystalReportsViewer.exe
            ' Función: Vizualizar, Imprimir e enviar a pdf informes

            ' Argumentos:
            '-s: Servidor Sql Server
            '-o: ODBC
            '-u: Usuario Sql Server
            '-d: Base de datos Sql Server
            '-c: Constraseña Sql Server
            '-w: Previsualizar informe
            '-l: Selección de lenguaje
            '-lc: Selección de lenguaje Custom
            '-r: selección de Rangos
            '-i: Impresión directa
            '-sql: Configuración impresora sql
            '-ncopies: Configuración n Copias
            '-printer: Impresora
            '-paper: Tipo de papel
            '-pdf: a pdf
            '-txt: a txt  --> Este argumento siempre requiere parámetro -p

            If Not System.IO.File.Exists(archivoDebug) Then archivoLog = ""

            ' With no arguments, or after an exception shown in a message box, Main falls through
            ' and returns 0.
            If CmdArgs.Length > 0 Then

                ' Watcher mode is recognised only as the first argument; anything else goes to
                ' report printing.
                If CmdArgs(0) = Module1.argWATCHER Then
                    'si ya estuviera en marcha salir
                    If watcherEnMarcha(True) Then
                        ' Another process already holds the named mutex, so this instance exits
                        ' with 0 without showing a form.
                        Return 0
                    End If
                    If CmdArgs.Length > 1 Then
                        ' The second argument is the folder handed to the watcher form; later
                        ' arguments are ignored.
                        Dim pathFILES As String = CmdArgs(1)
                        Dim formWatcher As New frmWatcher(pathFILES)
                        formWatcher.ShowDialog()
                    Else
                        MsgBox("CrystalReportsViewer.v12.exe " + argWATCHER & " " & "<ruta archivos>")
                    End If

                Else

                    Dim parametros As New Impresion
                    ' The value returned by PrintReport becomes the process exit code.
                    Dim ReturnError As Integer = parametros.PrintReport(CmdArgs)
                    Return ReturnError

                End If

            End If

        Catch ex As Exception
            'Enviar al usuario el mensaje
            MsgBox(ex.Message)

        End Try
    End Function

    Friend Sub log(ByVal cadena As String)
        'FECHA  IP    CodErr   Accion    Texto
        Dim strLog As IO.StreamWriter
        If archivoLog = "" Then Exit Sub
        ' Opened in append mode and closed on every call, so each line is written out before
        ' returning.
        strLog = New IO.StreamWriter(archivoLog, True)

        strLog.WriteLine(cadena)
        strLog.Close()
    End Sub

    ''' <summary>
    ''' Returns True when a mutex of this name already existed, or another process holds its lock
    ''' file, False when this call created both.
    ''' </summary>
    Private Function watcherEnMarcha(ByVal comprobarEnGlobal As Boolean) As Boolean
        'para asegurarse de que no haya más de uno watcher ejecutándose en un entorno Terminal Server.
        Dim pathEjecutable As String = Application.ExecutablePath
        'queremos que el watcher sólo pueda estar corriendo una vez en total y éso sólo se puede asegurar con un mutex GLOBAL que obliga a usar un prefijo "Global\"
        Dim prefijoGlobalONo As String = If(comprobarEnGlobal, "Global\", "Local\")
        ' The executable path is part of the name, so copies run from different folders do not
        ' block each other.
        Dim nombreMutex As String = prefijoGlobalONo & "CrystalReportsViewer_" & pathEjecutable
        ' The prefix keeps its backslash, which makes the name global; the path's become slashes.
        nombreMutex = prefijoGlobalONo & nombreMutex.Substring(prefijoGlobalONo.Length).Replace("\", "/")
        Try
            Dim creado As Boolean
            Dim nuevoMutex As New Mutex(False, nombreMutex, creado)
            If creado Then
                mutexWatcher = nuevoMutex
                'se ha creado el mutex y no había previamente lo cual quiere decir que NO hay watcher en marcha (en éste o cualquier otro usuario Terminal Server)
                ' Under Mono a named mutex does not reach other processes, so a lock on a file named
                ' after it, held while this process runs, tells a second watcher that one is running.
                Try
                    bloqueoWatcher = New IO.FileStream(IO.Path.Combine(IO.Path.GetTempPath(), nombreMutex.Replace("/", "_").Replace("\", "_") & ".lock"), IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
                    bloqueoWatcher.Lock(0, 1)
                Catch exBloqueo As IO.IOException
                    Return True
                End Try
                Return False
            Else
                ' Only this process's handle is closed; the mutex stays alive in the process that
                ' created it.
                nuevoMutex.Close()      'se cierra el mutex para no generar problemas en el sistema
                Return True
            End If
        Catch exmutex As Exception
            ' Any failure to open the mutex counts as no watcher running, so startup goes on.
            Return False
        End Try
    End Function

End Module
