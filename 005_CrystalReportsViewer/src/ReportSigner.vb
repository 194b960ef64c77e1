Imports System.Security.Cryptography

''' <summary>
''' Detects changes to a report file with a salted MD5 digest kept beside it: SignReportFile writes
''' the digest, HasSignatureFile checks that the sidecar exists, and ValidateSignatureFile
''' recomputes the digest and compares.
''' </summary>
Public Class ReportSigner
    Private _filename As String
    Private _md5 As MD5
    ''' <summary>
    ''' Cached lowercase hex digest; once set, later calls return it without reading the file again.
    ''' </summary>
    Private _hashString As String
    Private Const PROP_VALUE_TPV As String = "TPVHash"

    Public Sub New(ByVal filename As String)
        If String.IsNullOrEmpty(filename) Then Throw New ArgumentException(idioma.Tradueix("3034", "No se ha informado un archivo"))
        If Not System.IO.File.Exists(filename) Then Throw New ArgumentException(idioma.Tradueix("2538", "No existe") & " " & filename)
        _filename = filename
        _md5 = MD5.Create()
    End Sub

    Public Function GetHashString() As String
        If Not String.IsNullOrEmpty(_hashString) Then Return _hashString
        If String.IsNullOrEmpty(_filename) Then Throw New ArgumentException(idioma.Tradueix("3034", "No se ha informado un archivo"))
        ' The MD5 instance is disposed when this block ends, so the digest is computed once per
        ' instance and then served from _hashString.
        Using _md5
            Using stream As IO.FileStream = IO.File.OpenRead(_filename)
                _hashString = GetStandardStringHash(_md5.ComputeHash(stream)) '' primer hash ''

                ' The first hex digest is wrapped in fixed text and hashed again, so the stored
                ' value differs from the plain MD5 of the file.
                _hashString = "BRASANO" & _hashString & "TPV" '' segundo hash salt''

                _hashString = GetStandardStringHash(_md5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(_hashString))) '' segundo hash ''

                Return _hashString
            End Using
        End Using
    End Function

    Public Sub SignReportFile()
        Dim hash = GetHashString()
        Dim file As New IO.FileInfo(_filename)
        IO.File.WriteAllText(file.FullName.Replace(file.Extension, ".hash"), hash)
    End Sub

    ''' <summary>
    ''' Swaps the extension for .hash, e.g. C:\rep\sales.rpt gives C:\rep\sales.hash; SignReportFile
    ''' builds the same name inline.
    ''' </summary>
    Private Function GetHashFilename() As String
        Dim file As New IO.FileInfo(_filename)
        Return file.FullName.Replace(file.Extension, ".hash")
    End Function

    Public Function HasSignatureFile() As Boolean
        Return IO.File.Exists(GetHashFilename())
    End Function

    Public Sub ValidateSignatureFile()
        Dim hash = GetHashString()
        Dim hashFilename = GetHashFilename()
        If Not IO.File.Exists(hashFilename) Then Throw New ArgumentException(idioma.Tradueix("3032", "No se puede imprimir porque este informe requiere estar firmado digitalmente y no se ha encontrado su firma") & " " & _filename)
        Dim expected = IO.File.ReadAllText(hashFilename)
        ' Compares the text exactly, so any change to the report, or extra whitespace in the .hash
        ' file, fails validation.
        If hash <> expected Then Throw New ArgumentException(idioma.Tradueix("3033", "No se puede imprimir porque se ha modificado este informe firmado digitalmente") & " " & _filename)

    End Sub

    ''' <summary>
    ''' BitConverter yields pairs like "0A-1F"; removing dashes and lowering gives "0a1f", 32
    ''' characters for an MD5 digest.
    ''' </summary>
    Private Function GetStandardStringHash(ByVal hash() As Byte) As String
        Return BitConverter.ToString(hash).Replace("-", String.Empty).ToLowerInvariant
    End Function

End Class
