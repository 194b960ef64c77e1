' Turns a plain TextBox into a typed input box whose DataType decides how text is checked when
' focus leaves it. On Validating, shorthand dates go through FormatIfIsAddingORSubtract for
' relative offsets, then ConvertStringToValidDate splits them into up to three parts, then
' GetDateBySchema orders those parts by the culture's short date pattern and builds the date.
' Times and numbers are normalized in the same handler, and bad input opens frmDialog and cancels
' validation. The DataType setter sizes MaxLength, which the Text setter uses to truncate, and
' Value converts the stored text back to a date, double or string.
Imports System.ComponentModel
Imports System.Resources
Imports System.Threading

Public Class MyTextBox
    Inherits System.Windows.Forms.TextBox
    'Este control sera un control de cadena normal
    'dateTimePicker esta restringido el valor a ciertas cadenas, por lo que sigue siendo un editbox normal
    ''' <summary>
    ''' Enumeracion de tipos de datos
    ''' </summary>
    Public Enum DataTypes As Short
        Fecha = 0
        Hora = 1
        Numero = 2
        Cadena = 3
        Memo = 4
    End Enum

    Friend WithEvents MyListBox1 As MyListBox
    ''' <summary>
    ''' Starts as Cadena, which matches the DefaultValue attribute, so the designer only serializes
    ''' other types.
    ''' </summary>
    Dim _type As DataTypes = DataTypes.Cadena
    <DefaultValue(GetType(DataTypes), "Cadena")> _
    Public Property DataType() As DataTypes
        Get
            Return _type
        End Get
        Set(ByVal value As DataTypes)
            'Si dejamos el tipo memo, quitamos la propiedad multiline
            If _type = DataTypes.Memo Then Me.Multiline = False
            ' Multiline is cleared before _type is overwritten, because afterwards the previous
            ' type can no longer be checked.
            _type = value

            ' A MaxLength of 0 lifts the length limit for Numero, Memo and Cadena. Hora's 5 fits
            ' exactly HH:mm.
            Select Case value
                Case DataTypes.Fecha
                    ' Limited to the length of a date with two-digit day and month in the
                    ' culture's short date pattern, e.g. dd/MM/yyyy and M/d/yyyy allow 10 characters.
                    Me.MaxLength = New Date(2000, 12, 31).ToString(Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern).Length
                Case DataTypes.Hora
                    Me.MaxLength = 5
                Case DataTypes.Numero
                    Me.MaxLength = 0
                Case DataTypes.Memo
                    Me.Multiline = True
                    Me.MaxLength = 0
                Case Else
                    Me.MaxLength = 0
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to the base, and the Text setter reads it to truncate assigned text.
    ''' </summary>
    Public Overrides Property MaxLength() As Integer
        Get
            Return MyBase.MaxLength
        End Get
        Set(ByVal value As Integer)
            MyBase.MaxLength = value
        End Set
    End Property

    Private _decimals As Short = 0

    <DefaultValue(GetType(Short), "0")> _
    Public Property Decimals() As Short
        Get
            Return _decimals
        End Get
        Set(ByVal value As Short)
            _decimals = value
        End Set
    End Property

    ''' <summary>
    ''' Whitespace-only text counts as empty, since VB compares a String to Nothing as to "".
    ''' </summary>
    Public Overridable ReadOnly Property HasValue() As Boolean
        Get
            Return Me.Text <> Nothing AndAlso Me.Text.Trim <> Nothing
        End Get
    End Property

    ''' <summary>
    ''' "12d" cut at "d" gives "12". If the marker is absent the result is empty, not the whole
    ''' string.
    ''' </summary>
    Private Function SubstringTo(ByVal str As String, ByVal value As String) As String
        Dim index As Integer = str.IndexOf(value)
        If index >= 0 Then
            Return str.Substring(0, index)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' An empty string passes, because the loop never runs. Signs and decimal points fail.
    ''' </summary>
    Private Function IsNumericText(ByVal text As String) As Boolean
        For Each c As Char In text
            If Not Char.IsDigit(c) Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Function GetDateBySchema(ByVal r1 As String, ByVal r2 As String, ByVal r3 As String, ByVal mask As String) As Date
        Dim d, m, y As Integer
        Dim v1, v2, v3 As String


        ' A lone part below 100 is taken as the day. Otherwise the mask decides each part's role,
        ' e.g. with dd/MM/yyyy, "6-1-07" gives D=6, M=1, Y=07.
        If CInt(r1) >= 100 OrElse r2 <> "" OrElse r3 <> "" Then
            'Si año de 4 digitos, miramos donde se coloca
            'Pueden ser solo 2 de los 3 valores.
            If mask.IndexOf("d") < mask.IndexOf("M") AndAlso mask.IndexOf("M") < mask.IndexOf("y") Then
                v1 = "D"
                v2 = "M"
                v3 = "Y"
            ElseIf mask.IndexOf("M") < mask.IndexOf("d") AndAlso mask.IndexOf("d") < mask.IndexOf("y") Then
                v1 = "M"
                v2 = "D"
                v3 = "Y"
            ElseIf mask.IndexOf("y") < mask.IndexOf("M") AndAlso mask.IndexOf("M") < mask.IndexOf("d") Then
                v1 = "Y"
                v2 = "M"
                v3 = "D"
            ElseIf mask.IndexOf("d") < mask.IndexOf("y") AndAlso mask.IndexOf("y") < mask.IndexOf("M") Then
                v1 = "D"
                v2 = "Y"
                v3 = "M"
            ElseIf mask.IndexOf("M") < mask.IndexOf("y") AndAlso mask.IndexOf("y") < mask.IndexOf("d") Then
                v1 = "M"
                v2 = "Y"
                v3 = "D"
            ElseIf mask.IndexOf("y") < mask.IndexOf("d") AndAlso mask.IndexOf("d") < mask.IndexOf("M") Then
                v1 = "Y"
                v2 = "D"
                v3 = "M"
            End If

            'v1= param1(m2d,m2m,m2y)
            If v1 = "D" Then
                d = r1
            ElseIf v1 = "M" Then
                m = r1
            Else
                y = r1
            End If

            'v2= param2(m2d,m2m,m2y)
            If v2 = "D" Then
                d = r2
            ElseIf v2 = "M" Then
                m = r2
            Else
                y = r2
            End If

            'v3= param3(m2d,m2m,m2y)
            If v3 = "D" Then
                d = r3
            ElseIf v3 = "M" Then
                m = r3
            Else
                y = r3
            End If
        Else
            d = r1
        End If

        ' A zero or absent part reads as 0 here, and today's day or month replaces it.
        If d = Nothing Then d = Today.Day
        If m = Nothing Then m = Today.Month

        ' Two-digit years 51–99 fall in the 1900s and 0–50 in the 2000s, e.g. 07 gives 2007 and 85
        ' gives 1985. A year of 00 reads as 0, so it becomes the current year.
        If y = Nothing Then
            y = Today.Year
        ElseIf y < 100 Then
            If y > 50 Then
                y = 1900 + y
            Else
                y = 2000 + y
            End If
        End If

        ' Out-of-range parts make the Date constructor throw, and the Try in MyTextBox_Validating
        ' turns that into the error dialog.
        Return New Date(y, m, d)

    End Function

    ''' <summary>
    ''' Handles offsets from today. "+7" or "+7d" adds days, "-2m" subtracts months and "+1y" adds a
    ''' year, and the result is formatted with the mask so normal parsing follows. Text without a
    ''' leading sign, such as "6-7", is returned unchanged.
    ''' </summary>
    Private Function FormatIfIsAddingORSubtract(ByVal text As String, ByVal mask As String) As String
        Dim fecha As Date = Today

        Select Case text
            Case ""
            Case Else
                If text.StartsWith("+") OrElse text.StartsWith("-") Then
                    Dim oper As Integer = If(text.StartsWith("+"), 1, -1)

                    text = text.Substring(1)
                    If IsNumericText(text) Then
                        ' A sign with no number gives CInt(""), which throws. The caller's empty
                        ' Catch then keeps the original text.
                        fecha = fecha.AddDays(CInt(text) * oper)
                    ElseIf text.EndsWith("d") Then
                        text = SubstringTo(text, "d")
                        If IsNumericText(text) Then fecha = fecha.AddDays(CInt(text) * oper)
                    ElseIf text.EndsWith("m") Then
                        text = SubstringTo(text, "m")
                        If IsNumericText(text) Then fecha = fecha.AddMonths(CInt(text) * oper)
                    ElseIf text.EndsWith("y") Then
                        text = SubstringTo(text, "y")
                        If IsNumericText(text) Then fecha = fecha.AddYears(CInt(text) * oper)
                    End If
                    Return fecha.ToString(mask)
                End If
        End Select
        Return text

    End Function

    Private Function ConvertStringToValidDate(ByVal text As String, ByVal Mask As String) As Date
        'Text puede ser de diversos tipos
        ' * = dia de hoy
        ' 2007 = 1/1/2007
        ' 107 = 1-enero-2007
        ' 1107 = 11-jul-2007
        ' 06012007 = 06-01-2007
        ' 6012007 = 6-1-2007
        '15 = 15 del mes actual y año actual
        '615 = 6 del mes 1 del año actual
        '0615 = 06 del mes 01 del año actual
        '06012007 = 06,01,2007
        '120107 = 12-01-2007
        '6-7
        '06-7
        '-7
        '+7d

        'Codigo fecha +7,-7,+2m
        Try
            ' Failures of the relative-date step are ignored so the raw text still goes on to be
            ' parsed.
            text = FormatIfIsAddingORSubtract(text, Mask)
        Catch ex As Exception
        End Try

        Dim r1, r2, r3 As String
        ' Each non-digit becomes a "-" separator, and parts are split on it. "6.7" gives 6 and 7,
        ' which with dd/MM/yyyy means 6 July of the current year.
        If Not IsNumericText(text) Then
            'Quitamos los separadores y lo dejamos como si fuera numerico
            Dim str As String = ""
            For Each x As Char In text
                If Char.IsDigit(x) Then
                    str &= x
                Else
                    ' A leading separator, or a second one in a row, inserts a 0 part that later
                    ' means "today's value", e.g. "/7" gives "0-7": today's day in month 7.
                    If str = "" OrElse str.EndsWith("-") Then
                        str &= "0"
                    End If
                    str &= "-"
                End If
            Next

            ' With four or more parts none of r1–r3 is assigned, and GetDateBySchema then yields
            ' today's date.
            Dim Array() As String = str.Split(New Char() {"-"c}, StringSplitOptions.RemoveEmptyEntries)
            If Array.Length = 1 Then
                r1 = Array(0)
            ElseIf Array.Length = 2 Then
                r1 = Array(0)
                r2 = Array(1)
            ElseIf Array.Length = 3 Then
                r1 = Array(0)
                r2 = Array(1)
                r3 = Array(2)
            End If
        Else
            ' Digits only are split by length, e.g. 06012007 gives 06, 01, 2007; 6012007 gives 6,
            ' 01, 2007; 120107 gives 12, 01, 07; 107 gives 1, 07.
            Select Case text.Length
                Case Is <= 2  'dd or d
                    r1 = text
                Case Is <= 4 '0107 or 107
                    r1 = text.Substring(0, text.Length - 2)
                    r2 = text.Substring(text.Length - 2)
                ' Five digits split as 1+2+2, e.g. "61207" gives 6, 12, 07.
                Case Is <= 5 ' 1107
                    r1 = text.Substring(0, 1)
                    r2 = text.Substring(1, 2)
                    r3 = text.Substring(3)
                Case Is <= 6 '301006
                    r1 = text.Substring(0, 2)
                    r2 = text.Substring(2, 2)
                    r3 = text.Substring(4)
                Case Is <= 7 '30/01/06,30/01/2006,4/12/07
                    r1 = text.Substring(0, 1)
                    r2 = text.Substring(1, 2)
                    r3 = text.Substring(3)
                ' Eight or more digits split as 2+2+rest, so extra digits all go to the last part.
                Case Else
                    r1 = text.Substring(0, 2)
                    r2 = text.Substring(2, 2)
                    r3 = text.Substring(4)
            End Select
        End If

        Return GetDateBySchema(r1, r2, r3, Mask)


    End Function

    ''' <summary>
    ''' Empty text is never checked. Cadena and Memo have no case, so any text is accepted.
    ''' </summary>
    Private Sub MyTextBox_Validating(ByVal sender As Object,
                                     ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating

        Dim str As String = Me.Text
        If str = "" Then Exit Sub

        Select Case _type
            Case DataTypes.Fecha
                Try
                    ' The culture's short date pattern orders the parts. The result is written
                    ' back in short date form, which fits the MaxLength sized from the same
                    ' pattern.
                    Dim fecha As Date = ConvertStringToValidDate(Me.Text, Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern)
                    Me.Text = fecha.ToShortDateString
                Catch ex As Exception
                    Dim frm As frmDialog
                    frm = New frmDialog("La fecha no es correcta", Nothing)
                    frm.ShowDialog(Me)
                    ' Cancelling keeps focus in the box until the text is corrected or cleared.
                    e.Cancel = True
                End Try
            Case DataTypes.Hora
                Dim strHora As String
                'Si es el caracter terminal *, ponemos la hora sistema
                If Me.Text = "*" Then
                    strHora = DateTime.Now.ToString("HH:mm")
                Else
                    ' "." and "-" are also accepted as hour separators, e.g. "9.30" becomes
                    ' "9:30".
                    strHora = Me.Text.Replace(".", ":").Replace("-", ":")
                End If
                'Si solo nos ponen hora sin minuto, le añadimos los minutos actuales
                If strHora.Split(New Char() {":"c}).GetUpperBound(0) = 0 Then
                    strHora = strHora & ":" & Now.Minute
                End If
                If IsDate(strHora) Then
                    'No hace falta el CurrentCulture
                    Me.Text = Convert.ToDateTime(strHora).ToString("HH:mm")
                Else  'No es una hora válida
                    Dim frm As frmDialog
                    frm = New frmDialog("La hora no es correcta", Nothing)
                    frm.ShowDialog(Me)
                    e.Cancel = True
                End If
            Case DataTypes.Numero
                Dim strNumero As String = Me.Text
                If IsNumeric(strNumero) Then
                    ' Rounds half away from zero to Decimals places, e.g. with Decimals 0, 2.5
                    ' gives 3 and -2.5 gives -3. Parsing and output use the current culture.
                    Me.Text = Math.Round(CDbl(strNumero), Me.Decimals, MidpointRounding.AwayFromZero).ToString
                Else
                    Dim frm As frmDialog
                    frm = New frmDialog("Valor numérico no valido", Nothing)
                    frm.ShowDialog(Me)
                    e.Cancel = True
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Devuelve el valor del texto convertido a su tipo
    ''' </summary>
    ''' <value>Devuelve el valor del texto convertido a su tipo de dato</value>
    ''' <remarks>Devuelve cadena de texto si el tipo de dato es de texto
    ''' Devuelve Numérico redondeado si el tipo de dato es numérico
    ''' Si se quiere el texto tal y como lo hay que devolver el .text
    '''Fecha minima si es vacío y el tipo es fecha
    ''' Nothing si esta vacio 
    ''' </remarks>
    Public ReadOnly Property Value() As Object
        Get
            ' Convert throws on text that does not parse, so this relies on Validating having
            ' normalized the text first.
            If HasValue Then
                Select Case Me._type
                    Case MyTextBox.DataTypes.Fecha
                        Return Convert.ToDateTime(Text)
                    Case MyTextBox.DataTypes.Numero
                        Return Math.Round(Convert.ToDouble(Text), Decimals, MidpointRounding.AwayFromZero)
                    Case Else
                        Return Text
                End Select
            Else
                If Me._type = MyTextBox.DataTypes.Fecha Then
                    Return Date.MinValue
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)


            Try
                ' Nothing and "" are stored as given, skipping the truncation below.
                If value = Nothing Then
                    MyBase.Text = value
                Else
                    Dim val As String
                    If Me._type = DataTypes.Memo AndAlso value <> Nothing Then
                        val = value
                    ElseIf (Me.DataType = DataTypes.Fecha AndAlso value = Date.MinValue) Then
                        val = String.Empty
                    Else
                        val = value
                    End If

                    ' Truncation applies only with a positive MaxLength, e.g. a Hora box given
                    ' "12:345" keeps "12:34".
                    If val.Length > Me.MaxLength AndAlso Me.MaxLength > 0 Then
                        val = val.Substring(0, Me.MaxLength)
                    End If

                    MyBase.Text = val
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
                MyBase.Text = value

            End Try
        End Set
    End Property

    Private Sub InitializeComponent()
        Dim ressources As ComponentResourceManager = New ComponentResourceManager(GetType(MyTextBox))
        Me.MyListBox1 = New MyListBox
        Me.SuspendLayout()
        '
        'MyListBox1
        '
        Me.MyListBox1.DisplayMember = "Name"
        Me.MyListBox1.Location = New System.Drawing.Point(0, 0)
        Me.MyListBox1.Name = "MyListBox1"
        Me.MyListBox1.SelectedItem = Nothing
        Me.MyListBox1.SelectedValue = Nothing
        Me.MyListBox1.Size = New System.Drawing.Size(253, 24)
        Me.MyListBox1.TabIndex = 0
        Me.MyListBox1.ValueMember = "Code"
        Me.ResumeLayout(False)

    End Sub
End Class
