''' <summary>
''' leePeso against the scale simulator of stubs/scale on a pseudo-terminal; the test run needs
''' LD_PRELOAD set to the helper that start.sh builds (test.sh does it).
''' </summary>
Public Class LeePesoTests

    ''' <summary>
    ''' Starts the simulator script with python3 and reads one line of its standard output before
    ''' returning, so the caller does not get the process until the simulator has printed that first
    ''' line.
    ''' </summary>
    Private Shared Function Bascula(ParamArray args() As String) As Diagnostics.Process
        ' The relative path climbs five directories from the test binaries to the stubs folder, so
        ' it depends on where the build puts its output.
        Dim sim = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/scale/digi_sim.py"))
        Dim psi As New Diagnostics.ProcessStartInfo("/usr/bin/python3", """" & sim & """ " & String.Join(" ", args))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Dim p = Diagnostics.Process.Start(psi)
        p.StandardOutput.ReadLine()
        Return p
    End Function

    Private Shared Function Lee(ParamArray args() As String) As Single
        ' A random name under /tmp for each call keeps separate runs from sharing one link.
        Dim port = "/tmp/ttyDIGI-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using sim = Bascula({"--link", port}.Concat(args).ToArray())
            Try
                Return leePeso(port)
            Finally
                ' This runs even when leePeso throws, so no simulator is left running after a
                ' test.
                sim.Kill()
                sim.WaitForExit()
            End Try
        End Using
    End Function

    <Fact>
    Public Sub Devuelve_el_peso_de_la_bascula()
        Assert.Equal(1234.0F, Lee("--weight", "1234"))
    End Sub

    <Fact>
    Public Sub Puerto_inexistente()
        ' The port path was never created, and leePeso is expected to return -96 for it.
        Assert.Equal(-96.0F, leePeso("/tmp/no-existe-" & Guid.NewGuid().ToString("N")))
    End Sub

    <Fact>
    Public Sub Sin_acuse_de_recibo()
        Assert.Equal(-98.0F, Lee("--state", "noack"))
    End Sub

    <Fact>
    Public Sub Bascula_en_reposo_o_sin_inicializar()
        ' An idle scale gives the same -98 as a missing acknowledgement, while an uninitialised
        ' one gives -97.
        Assert.Equal(-98.0F, Lee("--state", "idle"))
        Assert.Equal(-97.0F, Lee("--state", "uninit"))
    End Sub

    <Fact>
    Public Sub Respuesta_de_longitud_erronea()
        ' The simulator's "short" state sends a reply of the wrong length, which should give -99.
        Assert.Equal(-99.0F, Lee("--state", "short"))
    End Sub

End Class
