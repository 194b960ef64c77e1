<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Report files in the Crystal Reports stand-in's format, and the program run on them: as a
''' process, the way it is started, or in this process where it opens a modal window.
''' </summary>
Friend Module Informes
    Friend ReadOnly Dsn As String() = {"-o", "TPV", "-u", "tpv", "-c", "tpv", "-d", "tpv"}

    Friend Function Carpeta() As String
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "crv-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Return dir
    End Function

    Friend Function Informe(dir As String, nombre As String, xml As String) As String
        Dim ruta = IO.Path.Combine(dir, nombre)
        IO.File.WriteAllText(ruta, xml)
        Return ruta
    End Function

    ''' <summary>Runs CrystalReportsViewer.exe in dir and returns its exit code.</summary>
    Friend Function Ejecuta(dir As String, ParamArray args() As String) As Integer
        Dim exe = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrystalReportsViewer.exe")
        Dim psi As New Diagnostics.ProcessStartInfo("mono", String.Join(" ", {exe}.Concat(args).Select(Function(a) """" & a.Replace("""", "\""") & """")))
        psi.UseShellExecute = False
        psi.WorkingDirectory = dir
        Using p = Diagnostics.Process.Start(psi)
            If Not p.WaitForExit(60000) Then
                p.Kill()
                Throw New TimeoutException("CrystalReportsViewer.exe " & String.Join(" ", args))
            End If
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Runs accion here; when a window of type tipo opens, reads it with lee and closes it.
    ''' Returns what was read, or Nothing when no such window opened.
    ''' </summary>
    Friend Function Cierra(tipo As String, lee As Func(Of Form, String), accion As Action) As String
        Dim leido As String = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType().Name = tipo AndAlso x.Visible)
                                   If f Is Nothing Then Return
                                   t.Stop()
                                   leido = lee(f)
                                   If f.DialogResult = DialogResult.None Then f.Close()
                               End Sub
            t.Start()
            accion()
        End Using
        Return leido
    End Function

    ''' <summary>The text of the message box that accion opens.</summary>
    Friend Function Mensaje(accion As Action) As String
        Return Cierra("MessageBoxForm", Function(f) CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)), accion)
    End Function

    ''' <summary>The PDF's text lines, as the stand-in writes them (uncompressed, Latin-1).</summary>
    Friend Function LineasPdf(ruta As String) As String()
        Dim pdf = Text.Encoding.GetEncoding(1252).GetString(IO.File.ReadAllBytes(ruta))
        Assert.StartsWith("%PDF-1.4", pdf)
        Assert.EndsWith("%%EOF" & vbLf, pdf)
        Return Text.RegularExpressions.Regex.Matches(pdf, "^\((.*)\) '$", Text.RegularExpressions.RegexOptions.Multiline).
            Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value.Replace("\(", "(").Replace("\)", ")").Replace("\\", "\")).ToArray()
    End Function

    ''' <summary>Number of the last job of the CUPS queue PDF.</summary>
    Friend Function UltimoTrabajo() As Integer
        Dim psi As New Diagnostics.ProcessStartInfo("lpstat", "-W all -o PDF") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Diagnostics.Process.Start(psi)
            Return Text.RegularExpressions.Regex.Matches(p.StandardOutput.ReadToEnd(), "^PDF-([0-9]+) ", Text.RegularExpressions.RegexOptions.Multiline).
                Cast(Of Text.RegularExpressions.Match).Select(Function(m) CInt(m.Groups(1).Value)).DefaultIfEmpty(0).Max()
        End Using
    End Function

    ''' <summary>The copies asked for in a CUPS job: the "copies" attribute of its control file.</summary>
    Friend Function Copias(trabajo As Integer) As Integer
        Dim archivo = "/var/spool/cups/c" & trabajo.ToString("00000"), hasta = Now.AddSeconds(30)
        Do Until IO.File.Exists(archivo)
            Assert.True(Now < hasta, "no control file for CUPS job " & trabajo)
            Threading.Thread.Sleep(250)
        Loop
        Dim datos = IO.File.ReadAllBytes(archivo)
        Dim i = Text.Encoding.ASCII.GetString(datos).IndexOf(ChrW(6) & "copies" & ChrW(0) & ChrW(4)) + 9
        Return datos(i) << 24 Or datos(i + 1) << 16 Or datos(i + 2) << 8 Or datos(i + 3)
    End Function

    ''' <summary>The text of the PDF that cups-pdf writes for a job in $PRINTOUTS.</summary>
    Friend Function Impreso(trabajo As Integer) As String
        Dim hasta = Now.AddSeconds(60)
        Do
            Dim pdf = IO.Directory.GetFiles(Environment.GetEnvironmentVariable("PRINTOUTS"), "*job_" & trabajo & ".pdf").FirstOrDefault()
            If pdf IsNot Nothing AndAlso New IO.FileInfo(pdf).Length > 0 Then
                Threading.Thread.Sleep(500)
                Dim psi As New Diagnostics.ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
                Using p = Diagnostics.Process.Start(psi)
                    Return p.StandardOutput.ReadToEnd()
                End Using
            End If
            Assert.True(Now < hasta, "no printout of CUPS job " & trabajo)
            Threading.Thread.Sleep(250)
        Loop
    End Function
End Module
