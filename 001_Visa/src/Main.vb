''' <summary>
''' Reads command-line switches into the shared PaymentSettings fields, checks that the required
''' ones are present, then creates Form1 and calls DoAction once without showing the form. getParam
''' returns the token that follows a switch, and existParam only tests whether the switch is
''' present. Any missing value or conversion error raises an exception, which Start shows in a
''' message box before returning.
''' </summary>
Public Class Main


    Private Shared Function getParam(ByVal name As String) As String

        Dim args() As String = Environment.GetCommandLineArgs
        Dim param As String = ""
        Try
            ' Index 0 is the executable path, so a match there is ignored. Example: for "app.exe
            ' -s MyDsn" this returns "MyDsn". If the switch is the last token, args(i + 1) is out
            ' of range, the exception is swallowed and "" is returned.
            If Array.IndexOf(args, name) > 0 Then
                param = args(Array.IndexOf(args, name) + 1)
            End If
        Catch ex As Exception
        End Try
        Return param

    End Function
    Private Shared Function existParam(ByVal name As String) As Boolean

        Dim args() As String = Environment.GetCommandLineArgs
        Dim exist As Boolean = False
        Try
            exist = Array.IndexOf(args, name) > 0
        Catch ex As Exception
        End Try
        Return exist

    End Function

    Public Shared Sub Main()
        Start()
    End Sub

    <STAThread()> _
    Public Shared Sub Start()
        Try
            PaymentSettings._dsn = getParam("-s")
            PaymentSettings._user = getParam("-u")
            PaymentSettings._password = getParam("-p")
            PaymentSettings._trustedConnection = existParam("-win")

            ' When -o is missing, CInt("") throws and the Catch below reports it; an explicit 0 is
            ' rejected further down.
            PaymentSettings._idOper = CInt(getParam("-o"))
            ' '#' stands for a space so that a value containing spaces can be passed as one token,
            ' e.g. "T#01" becomes "T 01".
            PaymentSettings._shop = getParam("-t").Replace("#", " ")
            PaymentSettings._cashbox = getParam("-c").Replace("#", " ")

            PaymentSettings._pinpadComercio = getParam("-dc")
            PaymentSettings._pinpadTerminal = getParam("-dt")
            PaymentSettings._pinpadClave = getParam("-dp")

            If PaymentSettings._dsn = "" Then Throw New Exception("Falta informar el DSN")

            ' User and password are required only when -win is absent.
            If Not PaymentSettings._trustedConnection And (PaymentSettings._user = "" Or PaymentSettings._password = "") Then
                Throw New Exception("Falta informar el usuario o password")
            End If

            If PaymentSettings._pinpadComercio = "" Then Throw New Exception("Código comercio no informado")

            If PaymentSettings._pinpadTerminal = "" Then Throw New Exception("Código terminal no informado")

            If PaymentSettings._pinpadClave = "" Then Throw New Exception("Clave no informada")

            If PaymentSettings._idOper = 0 Then Throw New Exception("Falta informar el número operación visa")

            ' The form is constructed but never shown; DoAction runs straight away.
            Dim f As New Form1
            f.DoAction()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
