Imports System.IO
Imports System.Text

''' <summary>
''' Loads code=text translation files into per-language dictionaries and looks texts up by code,
''' falling back to the caller's default text.
''' </summary>
Public Class oIdioma

    ''' <summary>
    ''' Cache keyed by the base file path, so each language is read from disk once per instance.
    ''' </summary>
    Private idiomas As New Dictionary(Of String, Dictionary(Of String, String))

    Private idioma As Dictionary(Of String, String)

    Public Sub CargarIdioma(ByVal languageX As String, ByVal languageCustomX As String)
        ' On a cache hit the cached dictionary is only selected; the custom file is not read
        ' again, even when a different one is passed.
        If Not idiomas.TryGetValue(languageX, idioma) Then
            idioma = New Dictionary(Of String, String)
            idiomas.Add(languageX, idioma)

            ' A missing or unreadable file is ignored, keeping the entries read so far; the
            ' dictionary stays cached either way.
            Try

                Using objReader As New System.IO.StreamReader(languageX, Encoding.Default)
                    Dim sLine As String
                    Do
                        sLine = objReader.ReadLine()
                        ' A line without "=", such as a comment, is skipped.
                        If Not sLine Is Nothing AndAlso sLine.Contains("=") Then
                            Dim codigo As String = sLine.Split("=")(0)
                            ' Only the text between the first and second "=" is kept, so "12=a=b"
                            ' stores "a" under "12".
                            Dim texto As String = sLine.Split("=")(1)
                            If idioma.ContainsKey(codigo) Then
                                idioma.Item(codigo) = texto
                            Else
                                idioma.Add(codigo, texto)
                            End If

                        End If

                    Loop Until sLine Is Nothing
                    objReader.Close()
                End Using
            Catch ex As Exception

            End Try


            ' The custom file is read after the base file, so its entries replace base entries
            ' with the same code.
            Try
                Using objReader As New System.IO.StreamReader(languageCustomX, Encoding.Default)
                    Dim sLine As String
                    Do
                        sLine = objReader.ReadLine()
                        If Not sLine Is Nothing AndAlso sLine.Contains("=") Then
                            Dim codigo As String = sLine.Split("=")(0)
                            Dim texto As String = sLine.Split("=")(1)
                            If idioma.ContainsKey(codigo) Then
                                idioma.Item(codigo) = texto
                            Else
                                idioma.Add(codigo, texto)
                            End If

                        End If

                    Loop Until sLine Is Nothing
                    objReader.Close()
                End Using
            Catch ex As Exception

            End Try

        End If
    End Sub



    Public Function HasTraduccion(ByVal codi As Integer) As Boolean
        If idioma Is Nothing Then Return False
        Dim result As String = ""
        ' The integer is looked up by its string form, so 3034 matches key "3034".
        Return idioma.TryGetValue(codi, result)
    End Function


    Public Function Tradueix(ByVal codi As String, ByVal valorActual As String) As String
        ' Returns valorActual when no language has been loaded or the code is absent.
        If idioma Is Nothing Then Return valorActual
        Dim result As String = ""
        If idioma.TryGetValue(codi, result) Then
            Return result
        End If
        Return valorActual
    End Function

End Class
