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
                                   f.Close()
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
End Module
