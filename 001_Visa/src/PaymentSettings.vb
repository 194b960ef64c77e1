''' <summary>
''' Holds shared public fields that any code can read or set, with no initial values assigned here.
''' </summary>
Public Module PaymentSettings
    ''' <summary>
    ''' The single As String clause types all three names as String.
    ''' </summary>
    Public _dsn, _user, _password As String
    Public _trustedConnection As Boolean
    Public _idOper As Integer
    Public _shop, _cashbox As String
    Public _pinpadClave, _pinpadComercio, _pinpadTerminal As String
End Module
