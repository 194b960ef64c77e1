''' <summary>
''' Checks that ReplaceAndJoin.exe joins the .sql files of a folder into diferencia.sql in that
''' folder. The test writes two scripts and an old diferencia.sql into a new temp folder. It then
''' runs the program under mono with a Windows-style "dir\*.sql" argument, and MONO_IOMAP=all lets
''' mono resolve the backslash path. Finally it checks the result. The output must start with a SET
''' DATEFORMAT ymd header and give each script under its own "-- Filename:" line. A midnight date
''' gets a T separator, while a date with a time keeps its space. The old content must be gone, and
''' diferencia.sql itself must not be joined in, hence exactly two headers.
''' </summary>
Public Class ReplaceAndJoinTests

    <Fact>
    Public Sub Une_los_sql_de_la_carpeta_en_diferencia_sql()
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "rj-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        IO.File.WriteAllText(IO.Path.Combine(dir, "a.sql"), "INSERT INTO T VALUES ('2024-01-31 00:00:00.000');" & vbCrLf)
        IO.File.WriteAllText(IO.Path.Combine(dir, "b.sql"), "UPDATE T SET D = '2024-02-01 10:30:00.000';" & vbCrLf)
        IO.File.WriteAllText(IO.Path.Combine(dir, "diferencia.sql"), "-- salida anterior" & vbCrLf)

        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReplaceAndJoin.exe") & """ """ & dir & "\*.sql""")
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            Assert.True(p.WaitForExit(30000))
            Assert.Equal(0, p.ExitCode)
        End Using

        Dim s = IO.File.ReadAllText(IO.Path.Combine(dir, "diferencia.sql"))
        Assert.StartsWith("SET DATEFORMAT ymd;" & vbCrLf & vbCrLf & "-- Filename: ", s)
        Assert.Matches("-- Filename: [^\r\n]*a\.sql\r\nINSERT INTO T VALUES \('2024-01-31T00:00:00\.000'\);\r\n", s)
        Assert.Matches("-- Filename: [^\r\n]*b\.sql\r\nUPDATE T SET D = '2024-02-01 10:30:00\.000';\r\n", s)
        Assert.DoesNotContain("salida anterior", s)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(s, "-- Filename: ").Count)
    End Sub

End Class
