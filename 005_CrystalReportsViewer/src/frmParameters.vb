' Builds a dialog that collects values for the main-report parameters of a Crystal Reports report,
' taking any it can from the command-line arguments and creating input rows only for the rest. The
' constructor stores the parameter list, ODBC connection and arguments, fills parameters from
' argument pairs, then lays out one label-and-control row per remaining parameter, moving a shared
' vertical cursor down each time, and finally places the OK button and sizes the window from that
' cursor. Each row's controls are kept with their field in a ParameterControl collection. On OK,
' values are read back from those controls, checked and added to each field's CurrentValues, and
' any error is shown while the dialog stays open.
Imports CrystalDecisions.Shared

Public Class frmParameters
    ''' <summary>
    ''' Parameterless constructor kept private for the designer, so outside code must use the
    ''' overload that supplies the parameters, connection and arguments.
    ''' </summary>
    Private Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Connection is only used by list parameters whose default values carry a -SQL query, and
    ''' CmdArgs may be Nothing, in which case every main-report parameter gets an input row.
    ''' </summary>
    Public Sub New(ByVal ParameterFields As ParameterFields, ByVal Connection As Odbc.OdbcConnection, ByVal CmdArgs() As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        _ParameterFields = ParameterFields
        _Connection = Connection
        _CmdArgs = CmdArgs

        ' The collection must exist before CreateParameterControls runs, because each created row
        ' is added to it.
        _valores = New ParameterControlCollection

        Me.Text = Traduce(2755, "Parámetros necesarios")

        ' The order of these three calls matters: rows advance _PosicionY, the button is placed
        ' below the last row, and the window height is taken from the final cursor value.
        CreateParameterControls()

        AdjustbtnOkPosition()
        AdjustWindowSize()

    End Sub
    ''' <summary>
    ''' Walks the parameter list and, for each main-report field, either sets its value from the
    ''' arguments or creates an input row for it; no other method sets values from the arguments.
    ''' </summary>
    Private Sub CreateParameterControls()
        Dim ParameterField As ParameterField
        For Each ParameterField In _ParameterFields
            ' Fields with a non-empty ReportName are skipped entirely: their values are not
            ' cleared and no row is created for them.
            If ParameterField.ReportName = "" Then
                'ParámetroDe informe
                ParameterField.CurrentValues.Clear()
                'Mirar si en la tabla hay valores para este ParameterField
                Dim EncontradoValor As Boolean = False
                If _CmdArgs IsNot Nothing Then
                    ' Arguments are expected as a parameter name followed by its value, or by
                    ' start and end values for a range; for example {"Total", "100"} gives a
                    ' Number field named Total the discrete value 100, and {"Rango", "5", "9"}
                    ' gives a numeric range field the range 5 to 9.
                    For i As Integer = 0 To _CmdArgs.GetUpperBound(0)
                        ' Names are compared after trimming both sides, and any argument position
                        ' can match, including one that is meant as another parameter's value.
                        If ParameterField.ParameterFieldName.Trim = _CmdArgs(i).Trim Then
                            EncontradoValor = True
                            ' A field whose kind is neither discrete nor range is still marked as
                            ' found, so it gets no value and no input row.
                            Select Case ParameterField.DiscreteOrRangeKind
                                Case DiscreteOrRangeKind.DiscreteValue
                                    Dim NewDiscreteValue As New ParameterDiscreteValue
                                    Select Case ParameterField.ParameterValueType
                                        Case ParameterValueKind.NumberParameter
                                            ' CDbl parses with the current culture, so "2.5" stays
                                            ' 2.5. Non-numeric text throws InvalidCastException,
                                            ' and a name given as the last argument makes
                                            ' _CmdArgs(i + 1) throw IndexOutOfRangeException.
                                            NewDiscreteValue.Value = CDbl(_CmdArgs(i + 1))
                                        ' Currency values are converted exactly like numbers.
                                        Case ParameterValueKind.CurrencyParameter
                                            NewDiscreteValue.Value = CDbl(_CmdArgs(i + 1))
                                        Case ParameterValueKind.DateParameter, ParameterValueKind.DateTimeParameter
                                            ' CDate reads the text with the current culture's date
                                            ' format and throws on text it cannot read.
                                            NewDiscreteValue.Value = CDate(_CmdArgs(i + 1))
                                        Case Else
                                            ' Strings are passed on as the raw argument text.
                                            NewDiscreteValue.Value = _CmdArgs(i + 1)
                                    End Select
                                    ParameterField.CurrentValues.Add(NewDiscreteValue)
                                    i += 1
                                Case DiscreteOrRangeKind.RangeValue
                                    ' Start and end are read from the two arguments after the name
                                    ' and converted by the same type rules as a discrete value.
                                    Dim NewRangeValue As New ParameterRangeValue
                                    Select Case ParameterField.ParameterValueType
                                        Case ParameterValueKind.NumberParameter
                                            NewRangeValue.StartValue = CDbl(_CmdArgs(i + 1))
                                        Case ParameterValueKind.CurrencyParameter
                                            NewRangeValue.StartValue = CDbl(_CmdArgs(i + 1))
                                        Case ParameterValueKind.DateParameter, ParameterValueKind.DateTimeParameter
                                            NewRangeValue.StartValue = CDate(_CmdArgs(i + 1))
                                        Case Else
                                            NewRangeValue.StartValue = _CmdArgs(i + 1)
                                    End Select
                                    Select Case ParameterField.ParameterValueType
                                        Case ParameterValueKind.NumberParameter
                                            NewRangeValue.EndValue = CDbl(_CmdArgs(i + 2))
                                        Case ParameterValueKind.CurrencyParameter
                                            NewRangeValue.EndValue = CDbl(_CmdArgs(i + 2))
                                        Case ParameterValueKind.DateParameter, ParameterValueKind.DateTimeParameter
                                            NewRangeValue.EndValue = CDate(_CmdArgs(i + 2))
                                        Case Else
                                            NewRangeValue.EndValue = _CmdArgs(i + 2)
                                    End Select
                                    ParameterField.CurrentValues.Add(NewRangeValue)
                                    i += 2
                            End Select
                            ' Only the first argument that matches the name is used.
                            Exit For
                        End If
                    Next
                End If
                ' Only parameters not found in the arguments get an input row, which is also what
                ' NecessaryParameters counts.
                If Not EncontradoValor Then
                    CreateParameterControl(ParameterField)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Puts the OK button one margin below the last row, at the label column, and moves the cursor
    ''' past it so AdjustWindowSize can include it.
    ''' </summary>
    Private Sub AdjustbtnOkPosition()
        _PosicionY += MARGIN_UPDOWN

        btnOk.Text = Traduce(275, "Ok")
        btnOk.Location = New System.Drawing.Point(LABEL_LEFT, _PosicionY)
        _PosicionY += btnOk.Height
    End Sub
    Private Sub AdjustWindowSize()

        ' The width always reaches the right edge of the second column, even if no range parameter
        ' was shown: 415 + 200 + 15 = 630 pixels of client width.
        Dim NewWidth As Integer = CONTROL2_LEFT + CONTROL2_SIZE.Width + MARGIN_LEFTRIGHT

        ' With two rows the cursor runs 10, 42, 74, then 84 for the button top, so the client
        ' height is 84 plus the button height plus 10.
        Me.ClientSize = New System.Drawing.Size(NewWidth, _PosicionY + MARGIN_UPDOWN)
        ' Size is read after ClientSize is set, so it includes the borders, and fixing minimum and
        ' maximum to it stops the user resizing the window.
        Me.MinimumSize = Me.Size
        Me.MaximumSize = Me.Size

    End Sub
    ''' <summary>
    ''' Passes a text number and its default wording to idioma.Tradueix and returns what it gives
    ''' back.
    ''' </summary>
    Private Function Traduce(ByVal numero As Integer, ByVal valorDef As String) As String
        Return idioma.Tradueix(numero, valorDef)
    End Function
    ''' <summary>
    ''' Number of input rows created; zero means every main-report field was filled from the
    ''' arguments.
    ''' </summary>
    Public ReadOnly Property NecessaryParameters() As Integer
        Get
            Return _Parameters
        End Get
    End Property
    Private Sub frmParameters_Load(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles MyBase.Load

        ' Starting from the form itself, moves focus forward to the first focusable tab-stop
        ' control, looking inside nested containers and without wrapping around.
        Me.SelectNextControl(Me, True, True, True, False)

    End Sub

#Region " Parameter controls "
    ''' <summary>
    ''' These layout values are instance fields, not constants, and their initializers run in
    ''' declaration order, so each left position can be derived from the ones declared above it.
    ''' </summary>
    Private MARGIN_UPDOWN As Integer = 10
    Private MARGIN_LEFTRIGHT As Integer = 15
    Private CONTROL_HEIGHT As Integer = 30
    Private CONTROL_SEPARATION As Integer = 2

    Private LABEL_LEFT As Integer = MARGIN_LEFTRIGHT
    Private LABEL_SIZE As New System.Drawing.Size(150, CONTROL_HEIGHT)

    ''' <summary>
    ''' 15 + 150 + 10 gives 175 for the first input column.
    ''' </summary>
    Private CONTROL_LEFT As Integer = LABEL_LEFT + LABEL_SIZE.Width + 10
    Private CONTROL_SIZE As New System.Drawing.Size(200, CONTROL_HEIGHT)

    ''' <summary>
    ''' 175 + 200 + 10 gives 385 for the separator label of a range.
    ''' </summary>
    Private LABEL2_LEFT As Integer = CONTROL_LEFT + CONTROL_SIZE.Width + 10
    Private LABEL2_SIZE As New System.Drawing.Size(20, CONTROL_HEIGHT)

    ''' <summary>
    ''' 385 + 20 + 10 gives 415 for the second input column.
    ''' </summary>
    Private CONTROL2_LEFT As Integer = LABEL2_LEFT + LABEL2_SIZE.Width + 10
    Private CONTROL2_SIZE As New System.Drawing.Size(200, CONTROL_HEIGHT)

    ''' <summary>
    ''' Running vertical cursor shared by the row builder, the button placement and the window
    ''' sizing.
    ''' </summary>
    Private _PosicionY As Integer = MARGIN_UPDOWN
    Private _Parameters As Integer = 0

    Private _valores As ParameterControlCollection

    'Lista de parametros a mostrar
    Private _ParameterFields As ParameterFields
    Private _Connection As Odbc.OdbcConnection
    Private _CmdArgs() As String

    ''' <summary>
    ''' Adds one row for a field: a label, a first input control chosen by the value kind, and for
    ''' ranges a separator and a second control. It then records them with the field and moves the
    ''' cursor down one row.
    ''' </summary>
    Private Sub CreateParameterControl(ByVal ParameterFieldX As ParameterField)
        'Mostrar la etiqueta
        Dim lbl As New Label
        With lbl
            .Location = New System.Drawing.Point(LABEL_LEFT, _PosicionY)
            .Size = LABEL_SIZE
            .TextAlign = ContentAlignment.MiddleLeft
            ' The prompt text is shown when present, otherwise the parameter name.
            .Text = IIf(ParameterFieldX.PromptText <> "", ParameterFieldX.PromptText, ParameterFieldX.ParameterFieldName)
            ' The name kept in Tag lets label_MouseDown show it in place of the prompt.
            .Tag = ParameterFieldX.ParameterFieldName
        End With
        AddHandler lbl.MouseDown, AddressOf Me.label_MouseDown
        Me.Controls.Add(lbl)

        'Mostrar el control de entrada de datos principal
        Dim ctl As Control = Nothing
        If ParameterFieldX.ParameterValueKind = ParameterValueKind.BooleanParameter Then
            Dim txt As New CheckBox
            With txt
                .Location = New System.Drawing.Point(CONTROL_LEFT, _PosicionY)
                .Size = CONTROL_SIZE
            End With
            Me.Controls.Add(txt)
            ctl = txt

        ElseIf ParameterFieldX.ParameterValueKind = ParameterValueKind.NumberParameter Then
            Dim txt As New MyTextBox
            With txt
                .Location = New System.Drawing.Point(CONTROL_LEFT, _PosicionY)
                .Size = CONTROL_SIZE
                .DataType = MyTextBox.DataTypes.Numero
                ' Decimal places follow the current culture's number format, while currency fields
                ' below use its currency digits.
                .Decimals = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits
            End With
            Me.Controls.Add(txt)
            ctl = txt
        ElseIf ParameterFieldX.ParameterValueKind = ParameterValueKind.CurrencyParameter Then
            Dim txt As New MyTextBox
            With txt
                .Location = New System.Drawing.Point(CONTROL_LEFT, _PosicionY)
                .Size = CONTROL_SIZE
                .DataType = MyTextBox.DataTypes.Numero
                .Decimals = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalDigits
            End With
            Me.Controls.Add(txt)
            ctl = txt
        ElseIf ParameterFieldX.ParameterValueKind = ParameterValueKind.DateParameter Or ParameterFieldX.ParameterValueKind = ParameterValueKind.DateTimeParameter Then
            Dim txt As New MyTextBox
            With txt
                .Location = New System.Drawing.Point(CONTROL_LEFT, _PosicionY)
                .Size = CONTROL_SIZE
                .DataType = MyTextBox.DataTypes.Fecha
                ' Date boxes start at today's date, converted to text with the current culture.
                .Text = Today

            End With
            Me.Controls.Add(txt)
            ctl = txt
        Else
            ' Fields of other kinds with no default values get a free text box; fields with
            ' default values get a list fed from those defaults.
            If ParameterFieldX.DefaultValues.Count = 0 Then
                Dim txt As New MyTextBox
                With txt
                    .Location = New System.Drawing.Point(CONTROL_LEFT, _PosicionY)
                    .Size = CONTROL_SIZE
                    .DataType = MyTextBox.DataTypes.Cadena
                End With
                Me.Controls.Add(txt)
                ctl = txt
            Else
                Dim lst As New MyListBox
                With lst
                    .Location = New System.Drawing.Point(CONTROL_LEFT, _PosicionY)
                    .Size = CONTROL_SIZE
                End With
                Me.Controls.Add(lst)
                ctl = lst
                Dim Consulta As String = ""
                For Each Val As ParameterDiscreteValue In ParameterFieldX.DefaultValues
                    Dim valor As String = CStr(Val.Value)
                    valor = valor.Trim

                    ' Blank default values are ignored.
                    If valor <> "" And valor IsNot Nothing Then

                        ' Default values act as keywords, matched regardless of case: -DM and -VM
                        ' name the display and value columns, -SQL runs its description as a query
                        ' whose result table becomes the list source, and any other value becomes
                        ' a list row.
                        Select Case valor.ToUpper()
                            Case "-DM"
                                lst.DisplayMember = Val.Description
                            Case "-VM"
                                lst.ValueMember = Val.Description
                            Case "-SQL"
                                Consulta = Val.Description
                                Try
                                    Dim ds As New DataSet
                                    ' The adapter uses the shared connection and, as Fill does,
                                    ' opens it for the query and closes it again if it was closed.
                                    Dim da As New Odbc.OdbcDataAdapter(Consulta, _Connection)
                                    da.Fill(ds, "SQL")
                                    lst.DataSource = ds.Tables("SQL")
                                Catch ex As Exception
                                    ' The new message includes the query text and the original
                                    ' message, and the exception leaves the constructor, so the
                                    ' form is not created.
                                    Throw New Exception("Error en la consulta " & Consulta & vbCrLf & ex.Message)
                                End Try
                            Case Else
                                Dim descripcion As String = Val.Description
                                If descripcion = "" Then
                                    ' A row with no description is shown with its own value text.
                                    descripcion = CStr(Val.Value)
                                End If
                                lst.InsertRow(valor, descripcion)

                        End Select


                    End If
                Next
                ' After all defaults are applied, the chosen value and display columns must exist
                ' in the list's data source, otherwise construction stops with a message naming
                ' the column and the query.
                If lst.DataSource.Columns.IndexOf(lst.ValueMember) = -1 Then
                    Throw New Exception("La columna " & lst.ValueMember & " no existe en la consulta " & Consulta)
                ElseIf lst.DataSource.Columns.IndexOf(lst.DisplayMember) = -1 Then
                    Throw New Exception("La columna " & lst.DisplayMember & " no existe en la consulta " & Consulta)
                End If
            End If
        End If


        'Si está el campo final, lo añadimos
        Dim ctl2 As Control = Nothing
        ' Range fields get a second column holding a translated separator label and an end control
        ' built by the same kind rules as the first one.
        If ParameterFieldX.DiscreteOrRangeKind = DiscreteOrRangeKind.RangeValue Then
            'Guión separador
            Dim lbl2 As New Label
            With lbl2
                .Location = New System.Drawing.Point(LABEL2_LEFT, _PosicionY)
                .Size = LABEL2_SIZE
                .TextAlign = ContentAlignment.MiddleLeft
                .Text = Traduce(1108, "A")
            End With
            Me.Controls.Add(lbl2)
            'Texto final
            If ParameterFieldX.ParameterValueKind = ParameterValueKind.NumberParameter Then
                Dim txt As New MyTextBox
                With txt
                    .Location = New System.Drawing.Point(CONTROL2_LEFT, _PosicionY)
                    .Size = CONTROL2_SIZE
                    .DataType = MyTextBox.DataTypes.Numero
                    .Decimals = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalDigits
                End With
                Me.Controls.Add(txt)
                ctl2 = txt
            ElseIf ParameterFieldX.ParameterValueKind = ParameterValueKind.CurrencyParameter Then
                Dim txt As New MyTextBox
                With txt
                    .Location = New System.Drawing.Point(CONTROL2_LEFT, _PosicionY)
                    .Size = CONTROL2_SIZE
                    .DataType = MyTextBox.DataTypes.Numero
                    .Decimals = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalDigits
                End With
                Me.Controls.Add(txt)
                ctl2 = txt
            ElseIf ParameterFieldX.ParameterValueKind = ParameterValueKind.DateParameter Or ParameterFieldX.ParameterValueKind = ParameterValueKind.DateTimeParameter Then
                Dim txt As New MyTextBox
                With txt
                    .Location = New System.Drawing.Point(CONTROL2_LEFT, _PosicionY)
                    .Size = CONTROL2_SIZE
                    .DataType = MyTextBox.DataTypes.Fecha
                    .Text = Today
                End With
                Me.Controls.Add(txt)
                ctl2 = txt
            Else
                If ParameterFieldX.DefaultValues.Count = 0 Then
                    Dim txt As New MyTextBox
                    With txt
                        .Location = New System.Drawing.Point(CONTROL2_LEFT, _PosicionY)
                        .Size = CONTROL2_SIZE
                        .DataType = MyTextBox.DataTypes.Cadena
                    End With
                    Me.Controls.Add(txt)
                    ctl2 = txt

                Else
                    Dim lst As New MyListBox
                    With lst
                        .Location = New System.Drawing.Point(CONTROL2_LEFT, _PosicionY)
                        .Size = CONTROL2_SIZE
                    End With
                    Me.Controls.Add(lst)
                    ctl2 = lst

                    Dim Consulta As String = ""
                    For Each Val As ParameterDiscreteValue In ParameterFieldX.DefaultValues
                        Dim valor As String = CStr(Val.Value)
                        valor = valor.Trim

                        If valor <> "" And valor IsNot Nothing Then

                            Select Case valor.ToUpper()
                                Case "-DM"
                                    lst.DisplayMember = Val.Description
                                Case "-VM"
                                    lst.ValueMember = Val.Description
                                ' Here the query runs without the wrapper used for the first
                                ' control, so a failing query surfaces with the ODBC exception
                                ' unchanged, and no column check follows.
                                Case "-SQL"
                                    Consulta = Val.Description
                                    Dim ds As New DataSet
                                    Dim da As New Odbc.OdbcDataAdapter(Consulta, _Connection)
                                    da.Fill(ds, "SQL")
                                    lst.DataSource = ds.Tables("SQL")
                                Case Else
                                    Dim descripcion As String = Val.Description
                                    If descripcion = "" Then descripcion = CStr(Val.Value)
                                    lst.InsertRow(valor, descripcion)
                            End Select

                        End If
                    Next
                End If
            End If
        End If

        'Guardar los controles creados en la colección
        _valores.Add(New ParameterControl(ParameterFieldX, ctl, ctl2))
        _Parameters += 1

        'Incrementar la posición
        _PosicionY += (CONTROL_HEIGHT + CONTROL_SEPARATION)
    End Sub

    Private Sub label_MouseDown(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only a left double click with exactly Shift and Ctrl held, and no other modifier,
        ' reveals the parameter name in the label.
        If e.Button = Windows.Forms.MouseButtons.Left And _
        e.Clicks = 2 And Control.ModifierKeys = (Keys.Shift Or Keys.Control) Then

            sender.Text = sender.Tag

        End If
    End Sub

    ''' <summary>
    ''' Closes with an OK result only if every value could be read and stored; otherwise the error
    ''' is shown and the dialog stays open for correction.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles btnOk.Click
        Try

            'Completar los datos
            CompleteData()
            ' The result is set before closing so a caller of ShowDialog sees OK; closing the form
            ' any other way leaves a different result.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' frmDialog is shown modally over this form with the caught exception.
            Dim frm As New frmDialog(ex)
            frm.ShowDialog(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Reads each recorded row in the order it was created, checks required input and adds the
    ''' value or range to the field's CurrentValues. It throws on the first missing required value.
    ''' </summary>
    Private Sub CompleteData()
        For Each ParameterControl As ParameterControl In _valores

            Dim parameterfield As ParameterField = ParameterControl.ParameterField

            Dim dato1 As Object = Nothing
            Dim dato1_Selected As Boolean = False
            If parameterfield.ParameterValueKind = ParameterValueKind.BooleanParameter Then
                ' Each cast relies on CreateParameterControl having built the control by the same
                ' kind rules, so the two methods' branches must stay in step.
                dato1 = CType(ParameterControl.Control, CheckBox).Checked
                dato1_Selected = True
            ElseIf parameterfield.ParameterValueKind = ParameterValueKind.NumberParameter Then
                dato1 = CType(ParameterControl.Control, MyTextBox).Value
            ElseIf parameterfield.ParameterValueKind = ParameterValueKind.CurrencyParameter Then
                dato1 = CType(ParameterControl.Control, MyTextBox).Value
            ElseIf parameterfield.ParameterValueKind = ParameterValueKind.DateParameter Or parameterfield.ParameterValueKind = ParameterValueKind.DateTimeParameter Then
                dato1 = CType(ParameterControl.Control, MyTextBox).Value
            Else
                If parameterfield.DefaultValues.Count = 0 Then
                    dato1 = CType(ParameterControl.Control, MyTextBox).Value

                Else
                    ' Fields with default values were given a list, so the selected entry's value
                    ' is taken.
                    dato1 = CType(ParameterControl.Control, MyListBox).SelectedValue
                End If
            End If
            ' String.IsNullOrEmpty receives dato1 converted to text, so a check box, giving True
            ' or False, is never empty and always passes this test.
            If Not ParameterControl.ParameterField.IsOptionalPrompt And String.IsNullOrEmpty(dato1) Then
                ' The message uses PromptText, which may be empty for a field whose label shows
                ' its name instead.
                Throw New Exception(Traduce(18, "Falta informar un valor para") & " " & ParameterControl.ParameterField.PromptText)
            End If

            Dim dato2 As Object = Nothing
            Dim dato2_Selected As Boolean = False
            ' A second value is only read and checked for range fields, whose end control is
            ' Control2.
            If parameterfield.DiscreteOrRangeKind = DiscreteOrRangeKind.RangeValue Then
                If parameterfield.ParameterValueKind = ParameterValueKind.BooleanParameter Then

                    dato2 = CType(ParameterControl.Control2, CheckBox).Checked
                    dato2_Selected = True

                ElseIf parameterfield.ParameterValueKind = ParameterValueKind.NumberParameter Then
                    dato2 = CType(ParameterControl.Control2, MyTextBox).Value

                ElseIf parameterfield.ParameterValueKind = ParameterValueKind.CurrencyParameter Then
                    dato2 = CType(ParameterControl.Control2, MyTextBox).Value

                ElseIf parameterfield.ParameterValueKind = ParameterValueKind.DateParameter Or parameterfield.ParameterValueKind = ParameterValueKind.DateTimeParameter Then
                    dato2 = CType(ParameterControl.Control2, MyTextBox).Value

                Else
                    If parameterfield.DefaultValues.Count = 0 Then
                        dato2 = CType(ParameterControl.Control2, MyTextBox).Value

                    Else
                        dato2 = CType(ParameterControl.Control2, MyListBox).SelectedValue
                    End If
                End If
                If Not ParameterControl.ParameterField.IsOptionalPrompt And String.IsNullOrEmpty(dato2) Then
                    Throw New Exception(Traduce(18, "Falta informar el valor final para") & " " & ParameterControl.ParameterField.PromptText)
                End If
            End If
            ' Fields of any other kind reach neither case, so nothing is added for them.
            Select Case parameterfield.DiscreteOrRangeKind
                Case DiscreteOrRangeKind.DiscreteValue
                    ' Under late binding, False, 0 and an empty string all compare equal to
                    ' Nothing, so such values add nothing here. The dato1_Selected flag is what
                    ' keeps an unchecked box (False) from being dropped, and a number box with a
                    ' value gives a Double, so 0 is kept too.
                    If dato1 <> Nothing Or TypeOf dato1 Is Double Or dato1_Selected Then
                        Dim newValue As New ParameterDiscreteValue()
                        newValue.Value = dato1
                        parameterfield.CurrentValues.Add(newValue)
                    End If
                Case DiscreteOrRangeKind.RangeValue
                    Dim newValue As New ParameterRangeValue
                    ' An empty start is replaced by a low bound so the range stays open-ended:
                    ' 1800-01-01 for dates, Int32.MinValue for numbers, "-" for strings. Other
                    ' kinds leave StartValue unset. A number of 0 is a Double, so it is kept.
                    If dato1 = Nothing And TypeOf dato1 IsNot Double Then
                        Select Case parameterfield.ParameterValueKind
                            Case ParameterValueKind.DateParameter, ParameterValueKind.DateTimeParameter
                                newValue.StartValue = New Date(1800, 1, 1)
                            Case ParameterValueKind.NumberParameter
                                newValue.StartValue = Int32.MinValue
                            Case ParameterValueKind.StringParameter
                                newValue.StartValue = "-"
                        End Select
                    Else
                        newValue.StartValue = dato1
                    End If

                    ' An empty end gets a high bound (9000-12-31, Int32.MaxValue, or a run of
                    ' "z"). A check box never counts as empty, because dato2_Selected is set for
                    ' it, nor does a number of 0.
                    If dato2 = Nothing And Not dato2_Selected And TypeOf dato2 IsNot Double Then
                        Select Case parameterfield.ParameterValueKind
                            Case ParameterValueKind.DateParameter, ParameterValueKind.DateTimeParameter
                                newValue.EndValue = New Date(9000, 12, 31)
                            Case ParameterValueKind.NumberParameter
                                newValue.EndValue = Int32.MaxValue
                            Case ParameterValueKind.StringParameter
                                newValue.EndValue = "zzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzzz"
                        End Select
                    Else
                        newValue.EndValue = dato2
                    End If
                    ' The range is added with whatever start and end were set, including bounds
                    ' left unset for kinds not listed above.
                    parameterfield.CurrentValues.Add(newValue)
            End Select


        Next
    End Sub

#End Region

End Class
