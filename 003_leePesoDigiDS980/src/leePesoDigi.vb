' Reads a weight from a scale over a serial port and reports failures as negative numbers instead
' of exceptions. leePeso delegates to lee, which builds a fresh port in module state, opens it
' through abrePuerto and sends a one-byte query. If the first reply byte equals Presend, lee sends
' a second byte, checks the status byte of the longer reply and lets ObtenerPeso parse the digits.
' The codes are: -96 when the port could not be opened, and -95, -97, -98 or -99 for the other
' failures.
Imports System.IO.Ports

Public Module leePesoDigi
    ''' <summary>
    ''' Replaced by lee on every call; it is closed before lee returns on each path where it was
    ''' opened.
    ''' </summary>
    Private WithEvents Sp_Puerto As SerialPort
    Private components As System.ComponentModel.IContainer

    Public Function leePeso(ByVal puerto As String) As Single
        Return lee(puerto)
    End Function
    Private Function lee(ByVal puerto As String) As Single
        Try
            Dim escrituraPermanente As Byte() = New Byte() {&H5I}
            Dim proto As String = ""
            components = New System.ComponentModel.Container()
            Sp_Puerto = New SerialPort(components)
            Dim pes As String = ""
            Dim statusV As String = ""
            Dim status As String
            Dim Pnotinitialized As Integer = &H15
            Dim Pidle As Integer = &H0
            Dim Pstandby As Integer = &H2
            Dim Pbusy As Integer = &H3
            Dim Presend As Integer = &H6
            Dim escrituraPermanente00 As Byte() = New Byte() {&H11I}

            With Sp_Puerto
                .BaudRate = 9600
                .DataBits = 8
                .DtrEnable = True
                .Handshake = Handshake.None
                .Parity = Parity.None
                .ReadBufferSize = 4096
                .RtsEnable = True
                .WriteBufferSize = 2048
            End With
            If (Not abrePuerto(puerto)) Then
                Return -96
            End If
            Sp_Puerto.Write(escrituraPermanente, 0, escrituraPermanente.Length)
            ' ReadExisting returns only bytes that have already arrived and does not wait, so this
            ' pause gives the scale time to answer.
            Threading.Thread.Sleep(200)
            proto = Sp_Puerto.ReadExisting()
            Dim codigoProto As Integer
            ' Only the first character of a one- or two-character reply counts; any other length
            ' leaves codigoProto at 0, which leads to -98.
            If (proto.Length = 1) Then
                codigoProto = AscW(Convert.ToChar(proto))
            ElseIf (proto.Length = 2) Then
                codigoProto = AscW(Convert.ToChar(proto.Substring(0, 1)))
            End If
            If (codigoProto = Presend) Then
                Try
                    Sp_Puerto.Write(escrituraPermanente00, 0, escrituraPermanente00.Length)
                    Threading.Thread.Sleep(500)
                    pes = Sp_Puerto.ReadExisting()
                    ' AscW reads only the first character, so statusV holds that character's code
                    ' as text and is compared numerically below.
                    statusV = AscW(pes.Substring(0, 3))

                Catch ex As Exception
                    Sp_Puerto.Close() : Return -97
                End Try
                If (pes.Length <> 9) And (pes.Length <> 10) Then
                    Sp_Puerto.Close() : Return -99
                Else
                    ' Only status 0x02 or 0x06 leads to a parsed weight; the other values map to
                    ' -97, -98 or -99.
                    If statusV = Pnotinitialized Then
                        status = -97
                    ElseIf statusV = Pidle Then
                        status = -98
                    ElseIf (statusV = Pstandby) Or (statusV = Presend) Then
                        status = ObtenerPeso(pes).ToString()
                    Else
                        status = -99
                    End If
                End If
                Sp_Puerto.Close()
                ' status holds text, so a parsed "1234" becomes 1234 here.
                Return CSng(status)
            Else
                Sp_Puerto.Close() : Return -98
            End If
        Catch ex As TimeoutException
            Sp_Puerto.Close() : Return -97
        Catch ex As Exception
            ' An exception raised before the port opened is reported like a failed open.
            If Not Sp_Puerto.IsOpen Then Return -96
            Try
                Sp_Puerto.Close()
            Catch
            End Try
            Return -95
        End Try
    End Function
    ''' <summary>
    ''' Both accepted lengths take five characters: a 10-character reply uses positions 3 to 7 and a
    ''' 9-character reply uses positions 2 to 6. For example, "ab01234cd" yields 1234. Non-numeric
    ''' text returns -99.
    ''' </summary>
    Private Function ObtenerPeso(ByVal Msj As String)
        Dim res As Integer = 0
        Try
            If Msj.Length = 10 Then
                res = Convert.ToInt32(Msj.Substring(3, Msj.Length - 5))
            Else
                res = Convert.ToInt32(Msj.Substring(2, Msj.Length - 4))
            End If
        Catch ex As Exception
            Return -99
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Any exception, such as a missing or busy port, yields False.
    ''' </summary>
    Private Function abrePuerto(ByVal puerto As String) As Boolean
        Try
            With Sp_Puerto
                .BaudRate = 9600
                .DataBits = 8
                .Parity = Parity.None
                .StopBits = StopBits.One
                .PortName = puerto
                .Open()
                .WriteTimeout = 2000
                .ReadTimeout = 2000
                If .IsOpen Then
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Keeps digits, dots and commas in their original order, so "+12.5kg" gives "12.5" and empty
    ''' input gives an empty string.
    ''' </summary>
    Private Function validaMensaje(ByVal texto As String) As String
        Dim lista As New ArrayList
        Dim resultado As String = ""
        lista.Add("0")
        lista.Add("1")
        lista.Add("2")
        lista.Add("3")
        lista.Add("4")
        lista.Add("5")
        lista.Add("6")
        lista.Add("7")
        lista.Add("8")
        lista.Add("9")
        lista.Add(".")
        lista.Add(",")
        For Each caracter As Char In texto
            If lista.Contains(caracter.ToString) Then
                resultado += caracter.ToString
            End If
        Next
        Return resultado
    End Function
End Module
