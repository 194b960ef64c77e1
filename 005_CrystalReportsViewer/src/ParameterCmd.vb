''' <summary>
''' Carries the settings for one run as public, mutable fields with defaults set at declaration: a
''' main connection, a second SAP-side connection, output choices such as printer, paper, copy
''' count, preview, direct print and PDF or TXT export paths, the two language file paths, and mode
''' flags. It has no behaviour of its own.
''' </summary>
Public Class ParameterCmd

    Public server As String = ""
    Public odbc As String = ""
    Public database As String = ""
    Public user As String = ""
    Public password As String = ""
    Public win As Boolean = False
    Public serverSAP As String = ""
    Public odbcSAP As String = ""
    Public databaseSAP As String = ""
    Public userSAP As String = ""
    Public passwordSAP As String = ""
    Public winSAP As Boolean = False
    Public typeSAP As TypeDatabaseSAP = TypeDatabaseSAP.SQLSERVER
    Public driverSqlServer As String = "SQL Native Client"
    Public printer As String = ""
    Public paper As Integer = 1
    Public ncopies As String = ""
    Public language As String = ""
    Public languageCustom As String = ""
    Public directPrint As Boolean = False
    Public preview As Boolean = False
    Public sql As String = ""
    Public parametros As String = ""
    Public toPdf As Boolean = False
    Public pathPdf As String = ""
    Public toTXT As Boolean = False
    Public pathTxt As String = ""
    Public DefaultDemand As Boolean = False
    Public hidden As Boolean = False
    Public preload As Boolean = False
    Public contenedor As Boolean = False
    Public pathContenedor As String = ""
    Public informe As String = ""
    Public firma As Boolean = False
    Public ModeDebug As Boolean = False

    ''' <summary>
    ''' Values are fixed explicitly, so HANA is 0 and SQLSERVER is 1 when stored or compared as
    ''' integers; typeSAP defaults to SQLSERVER.
    ''' </summary>
    Public Enum TypeDatabaseSAP As Integer
        HANA = 0
        SQLSERVER = 1
    End Enum

End Class
