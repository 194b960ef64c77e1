''' <summary>
''' Joins every file in one folder that matches a single "folder\pattern" argument into
''' diferencia.sql in that folder, after a SET DATEFORMAT ymd line. Each file's text is headed by a
''' comment with its path and has " 00:00:00.000" rewritten. Any error shows a message box and
''' returns exit code 1.
''' </summary>
Module Module1

   Public Const ARCHIVO_DIF = "diferencia.sql"

   Private Sub TrataArchivo(ByVal archivoDif As String, ByVal archivo As String)
      Dim s As String
      s = IO.File.ReadAllText(archivo)
      ' Only midnight times are rewritten, e.g. "2020-01-05 00:00:00.000" becomes
      ' "2020-01-05T00:00:00.000".
      s = s.Replace(" 00:00:00.000", "T00:00:00.000")
      IO.File.AppendAllText(archivoDif, "-- Filename: " & archivo & ControlChars.CrLf)
      IO.File.AppendAllText(archivoDif, s)
   End Sub

	Function Main(ByVal CmdArgs() As String) As Integer

      Try
         Dim ErrFlg As Boolean = False
         Dim CurrentDirectory As String = ""
         Dim filtro As String = ""

         If CmdArgs.Length <> 1 Then
            ErrFlg = True
         Else
            Dim rutaArchivos As String = CmdArgs(0)
            ' "c:\temp\*.sql" splits into "c:\temp\", keeping the backslash so ARCHIVO_DIF can be
            ' appended, and "*.sql"; ind 0 or -1 is rejected.
            Dim ind = rutaArchivos.LastIndexOf("\")
            If ind > 0 Then
               CurrentDirectory = rutaArchivos.Substring(0, ind + 1)
               filtro = rutaArchivos.Substring(ind + 1)
               If CurrentDirectory = "" Or filtro = "" Then
                  ErrFlg = True
               End If
            Else
               ErrFlg = True
            End If
         End If

         If ErrFlg Then
            Throw New Exception("Faltan parámetros." & ControlChars.CrLf & "Sintaxis: " & IO.Path.GetFileName(Reflection.Assembly.GetExecutingAssembly.Location) & " c:\temp\*.sql")
         End If

         Dim archivoDif = CurrentDirectory & ARCHIVO_DIF

         ' Removed first because every write below appends.
         If IO.File.Exists(archivoDif) Then
            IO.File.Delete(archivoDif)
         End If

         ' Listed before the output file is recreated, so "*.sql" does not pick up diferencia.sql;
         ' with no match, no output file is written.
         Dim archivos = IO.Directory.GetFiles(CurrentDirectory, filtro)
         If archivos.Length > 0 Then
            IO.File.AppendAllText(archivoDif, "SET DATEFORMAT ymd;" & ControlChars.CrLf)
            IO.File.AppendAllText(archivoDif, ControlChars.CrLf)
            For Each a In archivos
               TrataArchivo(archivoDif, a)
            Next
         End If
      Catch ex As Exception
         MsgBox(ex.Message)
         Return 1
      End Try

		Return 0
	End Function

End Module
