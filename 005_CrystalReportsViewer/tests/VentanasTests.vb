Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' The interactive jobs: parameter prompt, preview, printing on the CUPS queue PDF, the watcher,
''' and the rules of MyTextBox, MyListBox and frmSearch. Modal windows are driven from a timer.
''' </summary>
Public Class VentanasTests

    ''' <summary>
    ''' Loads the XML through ReportDocument in a new folder and returns its parameter fields, so
    ''' frmParameters can be built directly without going through PrintReport.
    ''' </summary>
    Private Shared Function Campos(xml As String) As ParameterFields
        Dim doc As New ReportDocument
        doc.Load(Informe(Carpeta(), "p.rpt", xml))
        Return doc.ParameterFields
    End Function

    <Fact>
    Public Sub Los_valores_de_la_linea_de_ordenes_se_convierten_por_tipo()
        Dim p = Campos(ExportTests.Ventas)
        ' Values come as name followed by value or range ends, without -p/-r, and the trailing
        ' space leaves an empty last element. Three of the four Ventas parameters get values, so
        ' only Tienda still needs input, giving 1.
        Using f As New frmParameters(p, Nothing, "Cantidad 2.5 Importe 12.5 Fechas 2024-01-01 2024-01-31 ".Split(" "c))
            Assert.Equal(1, f.NecessaryParameters)
            ' Values are converted by parameter kind: the Number text "2.5" becomes the Double
            ' 2.5, and the range ends become Dates.
            Assert.Equal(Of Object)(2.5, CType(p("Cantidad").CurrentValues(0), ParameterDiscreteValue).Value)
            Assert.Equal(Of Object)(12.5, CType(p("Importe").CurrentValues(0), ParameterDiscreteValue).Value)
            Assert.Equal(Of Object)(New Date(2024, 1, 31), CType(p("Fechas").CurrentValues(0), ParameterRangeValue).EndValue)
        End Using
    End Sub

    <Fact>
    Public Sub Un_cero_tecleado_es_un_valor_de_numero_y_de_rango()
        Dim p = Campos("<report><parameter name='Cantidad' kind='Number'/><parameter name='Numero' kind='Number' range='true'/></report>")
        Using f As New frmParameters(p, Nothing, Nothing)
            f.Show()
            ' The discrete parameter gets one box and the range gets two, so all three receive
            ' "0".
            For Each caja In f.Controls.OfType(Of MyTextBox)()
                caja.Text = "0"
            Next
            CType(f.Controls("btnOk"), Button).PerformClick()
            ' A typed 0 counts as a value and not as empty, both for a discrete number and for
            ' each end of a range.
            Assert.Equal(Of Object)(0.0, CType(p("Cantidad").CurrentValues(0), ParameterDiscreteValue).Value)
            Dim rango = CType(p("Numero").CurrentValues(0), ParameterRangeValue)
            Assert.Equal(Of Object)({0.0, 0.0}, {rango.StartValue, rango.EndValue})
        End Using
    End Sub

    <Fact>
    Public Sub La_ventana_de_parametros_pone_un_control_por_tipo_y_listas_de_filas_o_de_consulta()
        Dim p = Campos("<report><parameter name='Activo' kind='Boolean'/><parameter name='Cantidad' kind='Number'/>" &
                       "<parameter name='Importe' kind='Currency'/><parameter name='Dia' kind='Date' range='true'/><parameter name='Nombre' kind='String'/>" &
                       "<parameter name='Estado' kind='String'><default value='A' description='Activa'/><default value='B'/></parameter>" &
                       "<parameter name='Caja' kind='String'><default value='-VM' description='codigo'/><default value='-DM' description='nombre'/>" &
                       "<default value='-SQL' description=""select 'C1' as codigo, 'Caja uno' as nombre union all select 'C2', 'Caja dos'""/></parameter></report>")
        ' No command-line values are given, so all seven parameters need input; the ODBC
        ' connection lets the SQL default be run.
        Using db As New Odbc.OdbcConnection("DSN=TPV;UID=tpv;PWD=tpv"), f As New frmParameters(p, db, Nothing)
            Assert.Equal(7, f.NecessaryParameters)
            Dim entradas = f.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is Label AndAlso Not TypeOf c Is Button).ToList()
            ' Each kind gets its own input control: Boolean gets a CheckBox, and Dia, a range,
            ' gets two text boxes. Both parameters with defaults get a MyListBox, so the order is
            ' exactly these eight.
            Assert.Equal({"CheckBox", "MyTextBox", "MyTextBox", "MyTextBox", "MyTextBox", "MyTextBox", "MyListBox", "MyListBox"}, entradas.Select(Function(c) c.GetType().Name))
            Dim estado = CType(entradas(6), MyListBox), caja = CType(entradas(7), MyListBox)
            ' Each row pairs a value with its description, and a default without a description
            ' shows its value twice.
            Assert.Equal({"A Activa", "B B"}, estado.DataSource.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)))
            ' For Caja the -VM and -DM defaults name the value and display columns of the -SQL
            ' query. Setting "c2" in lower case still finds C2 and shows its name.
            caja.SelectedValue = "c2"
            Assert.Equal("Caja dos", caja.Controls("TextBox1").Text)
        End Using
    End Sub

    <Fact>
    Public Sub Aceptar_sin_un_valor_obligatorio_avisa_y_con_todos_sigue_con_ellos()
        Dim dir = Carpeta(), txt = IO.Path.Combine(dir, "pedido.txt")
        Dim rpt = Informe(dir, "pedido.rpt", "<report><parameter name='Tienda' kind='String' prompt='Tienda'/><parameter name='Numero' kind='Number' range='true' optional='true'/></report>")
        Dim aviso As String = Nothing, paso = 0
        ' Mono does not fire a timer again while its Tick runs, so clicks that open a modal
        ' window are posted to run after the Tick.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim abiertas = Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
                                   ' The dialog branch is checked first, so the parameter window
                                   ' behind the warning is not clicked while the warning is open.
                                   Dim dialogo = abiertas.FirstOrDefault(Function(x) TypeOf x Is frmDialog)
                                   Dim pide = abiertas.FirstOrDefault(Function(x) TypeOf x Is frmParameters)
                                   If dialogo IsNot Nothing Then
                                       aviso = dialogo.Controls("lblMensaje").Text
                                       dialogo.Close()
                                   ElseIf pide IsNot Nothing AndAlso paso = 0 Then
                                       paso = 1
                                       pide.BeginInvoke(Sub() CType(pide.Controls("btnOk"), Button).PerformClick())
                                   ElseIf pide IsNot Nothing AndAlso paso = 1 Then
                                       paso = 2
                                       pide.Controls.OfType(Of MyTextBox).First().Text = "T7"
                                       pide.BeginInvoke(Sub() CType(pide.Controls("btnOk"), Button).PerformClick())
                                   End If
                               End Sub
            t.Start()
            ' PrintReport blocks in the modal parameter window until the timer's clicks close it.
            Assert.Equal(0, New Impresion().PrintReport({rpt}.Concat(Dsn).Concat({"-txt", txt}).ToArray()))
        End Using
        Assert.Equal("Falta informar un valor para Tienda", aviso)
        ' The optional range left empty is exported as Int32.MinValue .. Int32.MaxValue.
        Assert.Equal({"Parámetro Tienda (Tienda): T7", "Parámetro Numero: -2147483648 .. 2147483647"}, IO.File.ReadAllLines(txt))
    End Sub

    <Fact>
    Public Sub Con_dd_no_se_piden_los_parametros()
        Dim dir = Carpeta(), txt = IO.Path.Combine(dir, "dd.txt")
        ' With -dd no window is opened, so the separate process can finish on its own, and the
        ' parameter is exported as "(sin valor)".
        Assert.Equal(0, Ejecuta(dir, {Informe(dir, "dd.rpt", "<report><parameter name='Tienda' kind='String'/></report>")}.Concat(Dsn).Concat({"-dd", "-txt", txt}).ToArray()))
        Assert.Equal({"Parámetro Tienda: (sin valor)"}, IO.File.ReadAllLines(txt))
    End Sub

    <Fact>
    Public Sub Vista_previa_con_los_valores_y_oculta()
        Dim dir = Carpeta(), rpt = Informe(dir, "ventas.rpt", ExportTests.Ventas)
        ' Cierra only matches visible forms, so vista returns Nothing when no visible frmViewer
        ' appeared.
        Dim vista = Function(args As String()) Cierra("frmViewer", Function(f) f.Controls("CrystalReportViewer1").Controls(0).Text,
                                                       Sub() Assert.Equal(0, New Impresion().PrintReport({rpt}.Concat(Dsn).Concat(ExportTests.Valores).Concat(args).ToArray())))
        Dim texto = vista({"-w"})
        Assert.StartsWith("Ventas" & vbCrLf & "Listado" & vbCrLf, texto)
        Assert.Contains(vbCrLf & "Parámetro Cantidad: 2.5" & vbCrLf, texto)
        ' With -hidden the viewer never becomes visible.
        Assert.Null(vista({"-w", "-hidden"}))
    End Sub

    <Fact>
    Public Sub Impresion_directa_en_la_cola_con_las_copias()
        ' The GUID title makes the printout identifiable; the job count taken before the run lets
        ' the test expect exactly one new job.
        Dim dir = Carpeta(), antes = UltimoTrabajo()
        Dim titulo = "Directa " & Guid.NewGuid().ToString("N")
        Assert.Equal(0, Ejecuta(dir, {Informe(dir, "d.rpt", "<report title='" & titulo & "'/>")}.Concat(Dsn).Concat({"-i", "-printer", "PDF", "-ncopies", "2"}).ToArray()))
        Dim trabajo = UltimoTrabajo()
        Assert.Equal(antes + 1, trabajo)
        ' The copy count is read from the CUPS control file of the job, not from the printout.
        Assert.Equal(2, Copias(trabajo))
        Assert.Contains(titulo, Impreso(trabajo))
    End Sub

    <Fact>
    Public Sub El_dialogo_de_impresion_imprime_con_Aceptar_y_nada_con_Cancelar()
        Dim dir = Carpeta(), titulo = "Dialogo " & Guid.NewGuid().ToString("N")
        Dim rpt = Informe(dir, "d.rpt", "<report title='" & titulo & "'/>")
        ' Without -i, PrintReport opens a print dialog, and boton chooses which of its buttons
        ' gets clicked.
        Dim imprime = Sub(boton As Func(Of Form, IButtonControl))
                          Cierra("DialogForm", Function(f)
                                                   boton(f).PerformClick()
                                                   Return Nothing
                                               End Function, Sub() Call New Impresion().PrintReport({rpt}.Concat(Dsn).Concat({"-printer", "PDF", "-ncopies", "1"}).ToArray()))
                      End Sub
        Dim antes = UltimoTrabajo()
        imprime(Function(f) f.CancelButton)
        ' Cancel must leave the queue with no new job.
        Assert.Equal(antes, UltimoTrabajo())
        imprime(Function(f) f.AcceptButton)
        Assert.Equal(antes + 1, UltimoTrabajo())
        Assert.Contains(titulo, Impreso(antes + 1))
    End Sub

    <Fact>
    Public Sub El_vigilante_ejecuta_las_ordenes_por_antiguedad_y_Cerrar_lo_termina()
        ' The reports sit in a folder whose name has a space, so the paths inside the command
        ' files must be quoted.
        Dim dir = Carpeta(), informes = IO.Path.Combine(dir, "con espacio")
        IO.Directory.CreateDirectory(informes)
        Dim salida = IO.Path.Combine(informes, "salida.txt")
        For Each nombre In {"primero", "segundo"}
            Dim rpt = Informe(informes, nombre & ".rpt", "<report title='" & nombre & "'/>")
            Dim orden = IO.Path.Combine(dir, nombre & ".txt")
            IO.File.WriteAllText(orden, """" & rpt & """ " & String.Join(" ", Dsn) & " -txt """ & salida & """")
            ' Both commands write to the same output file; primero is the older one, so if the
            ' oldest runs first the file ends with segundo.
            IO.File.SetLastWriteTime(orden, If(nombre = "primero", Now.AddMinutes(-2), Now.AddMinutes(-1)))
        Next
        Using t As New Timer With {.Interval = 200}, w As New frmWatcher(dir)
            AddHandler t.Tick, Sub()
                                   ' Only the command files match *.txt in dir, because salida.txt
                                   ' is in the subfolder. Once they are all gone and the output
                                   ' exists, the Cerrar menu item is clicked through reflection,
                                   ' and that must end ShowDialog.
                                   If IO.Directory.GetFiles(dir, "*.txt").Length = 0 AndAlso IO.File.Exists(salida) Then
                                       t.Stop()
                                       CType(w.GetType().GetProperty("CerrarToolStripMenuItem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(w), ToolStripMenuItem).PerformClick()
                                   End If
                               End Sub
            t.Start()
            w.ShowDialog()
        End Using
        Assert.Empty(IO.Directory.GetFiles(dir, "*.txt"))
        ' The file holds a single line from the second command only, because each run overwrites
        ' it.
        Assert.Equal({"segundo"}, IO.File.ReadAllLines(salida))
    End Sub

    <Fact>
    Public Sub El_vigilante_exporta_una_orden_y_no_arranca_dos_veces()
        Dim dir = Carpeta(), pdf = IO.Path.Combine(dir, "vigilado.pdf")
        Dim exe = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrystalReportsViewer.exe")
        Using primero = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", """" & exe & """ -watcher """ & dir & """") With {.UseShellExecute = False})
            Try
                IO.File.WriteAllText(IO.Path.Combine(dir, "orden.txt"), """" & Informe(dir, "v.rpt", "<report title='Vigilado'/>") & """ " & String.Join(" ", Dsn) & " -pdf """ & pdf & """")
                Dim hasta = Now.AddSeconds(60)
                ' The watcher counts as done when the PDF exists and the command file has been
                ' removed.
                Do Until IO.File.Exists(pdf) AndAlso Not IO.File.Exists(IO.Path.Combine(dir, "orden.txt"))
                    Assert.True(Now < hasta, "the watcher did not run the command file")
                    Threading.Thread.Sleep(200)
                Loop
                Assert.Equal("Vigilado", LineasPdf(pdf)(0))
                ' A second watcher on the same folder returns 0 at once, while the first one is
                ' still running.
                Assert.Equal(0, Ejecuta(dir, "-watcher", dir))
                Assert.False(primero.HasExited)
            Finally
                primero.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MyTextBox_reescribe_fechas_redondea_numeros_y_rechaza_lo_invalido()
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' es-ES makes dates dd/MM/yyyy and the comma the decimal separator; Finally restores the
        ' previous culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
        Using f As New Form, fecha As New MyTextBox With {.DataType = MyTextBox.DataTypes.Fecha}, numero As New MyTextBox With {.DataType = MyTextBox.DataTypes.Numero, .Decimals = 2}
            f.Controls.AddRange({fecha, numero})
            f.Show()
            ' Typed text goes into the box without its Text property.
            Dim valida = Function(caja As MyTextBox, texto As String)
                             caja.Clear()
                             caja.SelectedText = texto
                             f.ValidateChildren()
                             Return caja.Text
                         End Function
            ' "+7" means today plus seven days.
            Assert.Equal(Today.AddDays(7).ToString("dd/MM/yyyy"), valida(fecha, "+7"))
            ' Four digits are read as day and month; with three digits the day is one digit, so
            ' "107" is 1 July of the current year.
            Assert.Equal(New Date(Today.Year, 7, 11).ToString("dd/MM/yyyy"), valida(fecha, "1107"))
            Assert.Equal(New Date(Today.Year, 7, 1).ToString("dd/MM/yyyy"), valida(fecha, "107"))
            Assert.Equal("06/01/2007", valida(fecha, "6/1/2007"))
            Assert.Equal(New Date(2007, 1, 6), fecha.Value)
            ' The midpoint 2,125 rounds up to 2,13, not to the even 2,12.
            Assert.Equal("2,13", valida(numero, "2,125"))

            Dim valido As Boolean = True
            fecha.Clear()
            fecha.SelectedText = "31/02/2024"
            ' An impossible date shows frmDialog. ValidateChildren then returns False, and the
            ' text is left as it was typed.
            Assert.Equal("La fecha no es correcta", Cierra("frmDialog", Function(d) d.Controls("lblMensaje").Text, Sub() valido = f.ValidateChildren()))
            Assert.False(valido)
            Assert.Equal("31/02/2024", fecha.Text)

            ' A pattern with single-letter day and month still takes a full date.
            fecha.Clear()
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim usa As New MyTextBox With {.DataType = MyTextBox.DataTypes.Fecha}
            f.Controls.Add(usa)
            ' en-US's short pattern has one-letter day and month, and a full date typed in it is
            ' kept unchanged.
            Assert.Equal("12/25/2024", valida(usa, "12/25/2024"))
        End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Sub

    <Fact>
    Public Sub MyListBox_toma_la_unica_coincidencia_o_abre_la_busqueda()
        Using f As New Form, lista As New MyListBox
            f.Controls.Add(lista)
            f.Show()
            lista.InsertRow("1", "Primero") : lista.InsertRow("2", "Segundo") : lista.InsertRow("3", "Tercero") : lista.InsertRow("4", "Caja [A]")
            Dim texto = lista.Controls("TextBox1")
            ' "gund" matches only Segundo, so validation selects it and replaces the typed text
            ' with its description.
            texto.Text = "gund"
            f.ValidateChildren()
            Assert.Equal("2", lista.SelectedValue)
            Assert.Equal("Segundo", texto.Text)

            ' "er" matches Primero and Tercero, so frmSearch opens with just those two; the second
            ' row, Tercero, is chosen.
            texto.Text = "er"
            Cierra("frmSearch", Function(s)
                                    Dim grid = CType(s.Controls("DataGridView1"), DataGridView)
                                    Assert.Equal(2, grid.Rows.Count)
                                    grid.CurrentCell = grid.Rows(1).Cells(0)
                                    CType(s.Controls("bOk"), Button).PerformClick()
                                    Return Nothing
                                End Function, Sub() f.ValidateChildren())
            Assert.Equal("3", lista.SelectedValue)
            Assert.Equal("Tercero", texto.Text)

            ' The previous selection is cleared, so the match below must come from the text alone.
            lista.SelectedItem = Nothing
            ' Brackets are matched as plain text, not as pattern syntax.
            texto.Text = "[A"
            f.ValidateChildren()
            Assert.Equal("4", lista.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub FrmSearch_filtra_en_todas_las_columnas_con_los_comodines_como_texto()
        Dim tabla As New DataTable
        tabla.Columns.Add("Code") : tabla.Columns.Add("Name")
        tabla.Rows.Add("1", "Descuento 50%") : tabla.Rows.Add("2", "Descuento 50 euros") : tabla.Rows.Add("3", "Otro")
        Using f As New frmSearch With {.DataSource = New DataView(tabla)}
            f.Show()
            Dim grid = CType(f.Controls("DataGridView1"), DataGridView), ok = CType(f.Controls("bOk"), Button)
            ' Only "Descuento 50%" matches, so % is plain text and not a wildcard.
            f.Controls("txtBuscar").Text = "50%"
            ok.PerformClick()
            Assert.Equal({"Descuento 50%"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value))
            ' "3" appears only in the Code column of the Otro row, which shows that every column
            ' is searched.
            f.Controls("txtBuscar").Text = "3"
            ' After two clicks with this text, Otro is the selected item.
            ok.PerformClick()
            ok.PerformClick()
            Assert.Equal("Otro", f.SelectedItem("Name"))
        End Using
    End Sub

End Class
