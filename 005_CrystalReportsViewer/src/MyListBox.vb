Imports System.ComponentModel

''' <summary>
''' Text box with a search button that picks one DataRow of DataSource; SelectedItem is that row and
''' the text shows its DisplayMember column.
''' </summary>
Public Class MyListBox

    ''' <summary>
    ''' Property initializers run before the constructor, so the table built there has columns named
    ''' by these values; changing them later needs a DataSource with matching columns.
    ''' </summary>
    Public Property ValueMember As String = "Code"
    Public Property DisplayMember As String = "Name"
    Public Property DataSource As DataTable

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        'Reducir el tamaño de la lupa
        Dim imagen As Image = My.Resources.Lupa32
        Dim srcWidth As Integer = imagen.Width()
        Dim srcHeight As Integer = imagen.Height()

        Dim dstWidth As Integer = bSearch.Width - 1
        Dim dstHeight As Integer = bSearch.Height - 1

        ' VB / on two Integers yields a Double, so the scale keeps its fraction. For a 32x32
        ' source and the 30x24 button: min(29/32, 23/32) = 0.71875, giving 23x23.
        Dim scaleWidth As Double = dstWidth / srcWidth
        Dim scaleHeight As Double = dstHeight / srcHeight
        Dim scale As Double = Math.Min(scaleWidth, scaleHeight)

        Dim nuevoWidth As Integer = CInt(srcWidth * scale)
        Dim nuevoHeight As Integer = CInt(srcHeight * scale)

        Dim nuevoImagen As Bitmap = New Bitmap(imagen, nuevoWidth, nuevoHeight)

        bSearch.Image = nuevoImagen
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.DataSource = New DataTable
        Me.DataSource.Columns.Add(ValueMember, GetType(String))
        Me.DataSource.Columns.Add(DisplayMember, GetType(String))

    End Sub

    Public Sub InsertRow(ByVal Code As String, ByVal Name As String)
        ' Values are positional: the first column is ValueMember, the second DisplayMember, in the
        ' order the constructor added them.
        Me.DataSource.Rows.Add(Code, Name)
    End Sub

    Private _SelectedItem As DataRow = Nothing
    Public Property SelectedItem As DataRow
        Get
            Return Me._SelectedItem
        End Get
        Set(ByVal Value As DataRow)
            Me._SelectedItem = Value
            ShowTextDisplayMember()
        End Set
    End Property

    Public Property SelectedValue() As Object
        Get
            If Me.SelectedItem Is Nothing Then
                Return Nothing
            Else
                Return Me.SelectedItem(ValueMember)
            End If
        End Get
        Set(ByVal Value As Object)
            SetSelectedValue(Value)
        End Set
    End Property

    Private _ShowingTextDisplayMember As Boolean = False
    Private Sub ShowTextDisplayMember()
        Me._ShowingTextDisplayMember = True 'Marcamos aqui, pq si ponemos me.TextBox1.Text = , dispara el evento de TextBox1_TextChanged
        Try
            If Me.SelectedItem IsNot Nothing Then
                If DisplayMember <> "" Then
                    Me.TextBox1.Text = Me.SelectedItem(DisplayMember)
                ElseIf ValueMember <> "" Then
                    Me.TextBox1.Text = Me.SelectedItem(ValueMember)

                End If
            Else
                Me.TextBox1.Text = ""
            End If
        Finally
            ' Reset in Finally so a missing column does not leave TextChanged ignoring later
            ' typing.
            Me._ShowingTextDisplayMember = False
        End Try
    End Sub

    Private Sub SetSelectedValue(ByVal Value As Object)
        ' Cleared first, so a value with no match leaves no selection and an empty text box.
        Me.SelectedItem = Nothing
        ' Under late binding an empty string also equals Nothing, so it clears the selection too.
        If DataSource Is Nothing OrElse Value = Nothing Then
            Exit Sub
        Else
            ' Case-insensitive text comparison; rows with a DBNull code are skipped and the first
            ' of any duplicates wins.
            Dim row As DataRow = (From DataRow In DataSource
                    Where (DataRow(ValueMember) IsNot DBNull.Value AndAlso String.Compare(CStr(DataRow(ValueMember)), CStr(Value), True) = 0)
                    Select DataRow).FirstOrDefault
            If row IsNot Nothing Then
                Me.SelectedItem = row
            End If
        End If
    End Sub


    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        If Not Me._ShowingTextDisplayMember Then
            ' Typing clears the backing field directly, so the text just typed is not overwritten.
            Me._SelectedItem = Nothing
        End If
    End Sub

    Private _TabPressed As Boolean = False
    Private Sub TextBox1_Validating(ByVal sender As Object,
                                     ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        Dim str As String = CType(sender, TextBox).Text
        ' Empty text lets focus leave with no selection, unless Tab was pressed, which runs the
        ' search over all rows.
        If str = "" And Not Me._TabPressed Then Exit Sub
        Me._TabPressed = False 'Si hemos pulsado antes tab, hacemos que se quede el focus en la siguiente linea
        If Me.SelectedItem Is Nothing Then
            Me.Search(str)
            If Me.TextBox1.CanFocus Then
                Me.TextBox1.SelectionStart = 0
                Me.TextBox1.Focus()
            End If
            'Mantiene el Focus si no tiene ItemSeleccionado y cancela la carga con datos anteriores sobre el combo
            If Me.SelectedItem Is Nothing Then
                ' Cancelling keeps focus in the box until a row is chosen.
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub Search(ByVal StrFilter As String)
        'Obtener la clausula WHERE del filtro
        Dim filtro As String = Me.GetSqlFilter(Me.DataSource, StrFilter)
        'Filtrar 
        'esto es un DataView, que es la vista de la cache de la tabla, para lo cual no es necesario dispose
        Dim vis As New DataView(Me.DataSource, filtro, Nothing, DataViewRowState.CurrentRows)

        ' Only an exact single match is taken silently; zero or several matches open the dialog.
        If vis.Count = 1 Then
            'Si solo tiene un elemento, se lo asignamos directamente a el valor Value
            Me.SelectedItem = vis(0).Row
        Else
            'Abrimos un form modal
            Using Form As New frmSearch
                Form.DataSource = vis
                If Form.ShowDialog(Me) = DialogResult.OK Then
                    Me.SelectedItem = Form.SelectedItem
                End If
            End Using
        End If
        vis = Nothing
    End Sub

    Private Function GetSqlFilter(ByVal DataTable As DataTable, ByVal StrFilter As String) As String
        If StrFilter = "" Then Return ""
        ' Quotes are doubled so the text stays one RowFilter literal: O'Brien gives [Name] LIKE
        ' '%O''Brien%'.
        StrFilter = StrFilter.Replace("'", "''")
        ' Brackets make [, ], * and % literal in LIKE: "50%" gives '%50[%]%'.
        StrFilter = System.Text.RegularExpressions.Regex.Replace(StrFilter, "[\[\]*%]", "[$0]")
        If DataTable.Columns(DisplayMember).DataType Is Type.GetType("System.String") Then
            Return "[" & DisplayMember & "] LIKE '%" & StrFilter & "%'"
        Else
            ' Non-string columns are converted so LIKE can compare them.
            Return "CONVERT([" & DisplayMember & "], 'System.String') " & " LIKE '%" & StrFilter & "%'"
        End If
    End Function

    Private Sub bSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bSearch.Click
        If Me.SelectedItem Is Nothing Then
            Me.Search(Me.TextBox1.Text)
        Else
            ' With a row already selected the button lists every row instead of filtering on its
            ' text.
            Me.Search("")
        End If

        If Me.TextBox1.CanFocus Then
            Me.TextBox1.SelectionStart = 0
            Me.TextBox1.Focus()
        End If

    End Sub

    Private Sub TextBox1_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles TextBox1.PreviewKeyDown
        ' Any key but Tab clears the flag.
        Me._TabPressed = e.KeyCode = Keys.Tab
    End Sub
End Class
