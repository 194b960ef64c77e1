' Builds an ODBC connection from the shared PaymentSettings values, hands it to a PinPad and runs
' one pin pad operation per DoAction call. The row loaded by ReadVisaOper goes to Inicia, and only
' when that returns True is it dispatched by its OPERACION code. Para runs in Finally whether the
' steps succeed, fail or are skipped.
Imports System.Data.Odbc
Public Class Form1

    Dim _connection As Odbc.OdbcConnection
    Dim _pinpad As PinPad
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        configODBC()
        ' configODBC must run first: it assigns _connection, which would still be Nothing here
        ' otherwise.
        _pinpad = New PinPad(_connection)

    End Sub
    Private Sub WriteStatus(ByVal message As String)
        l_status.Text = message
    End Sub

    Private Sub configODBC()

        If PaymentSettings._trustedConnection Then
            _connection = New Odbc.OdbcConnection("DSN=" & PaymentSettings._dsn & ";Trusted_Connection=yes")
        Else
            _connection = New Odbc.OdbcConnection("DSN=" & PaymentSettings._dsn & ";uid=" & PaymentSettings._user & ";pwd=" & PaymentSettings._password)
        End If
    End Sub

    Public Sub DoAction()

        Dim rw As DataRow = Nothing
        Try

            _pinpad.ReadVisaOper(PaymentSettings._idOper, PaymentSettings._shop, PaymentSettings._cashbox, rw)

            If _pinpad.Inicia(rw) Then

                ' An OPERACION code not listed here runs nothing, but Para still runs in Finally.
                Select Case rw("OPERACION").ToString
                    Case "V"
                        _pinpad.Venta(rw)
                    Case "VD"
                        _pinpad.VentaDCC(rw)
                    Case "D"
                        _pinpad.Devolucion(rw)
                    Case "T"
                        _pinpad.ConsultaTotales(rw)
                    Case "TE"
                        _pinpad.Test(rw)
                End Select

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            _pinpad.Para()
        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        DoAction()

    End Sub

End Class
