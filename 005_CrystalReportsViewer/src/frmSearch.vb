' A search dialog that shows a copy of the caller's DataView in a grid, narrows it as the user
' types, and returns the picked row in SelectedItem. Each keystroke restarts tmrSearch, and its
' tick turns the search text into a RowFilter over every column. OK, Enter or a double-click reads
' the current grid row back through the filtered view. DataSource must be set before the form
' loads.
Option Explicit On
Option Strict On

Imports System.Data


Public Class frmSearch
    Public DataSource As DataView
    Public SelectedItem As DataRow = Nothing

    Private _DataView As DataView

    Private Sub frmSearch_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' ToTable makes a new table, so SelectedItem is a row of this copy rather than of the
        ' caller's table.
        _DataView = New DataView(DataSource.ToTable())
        DataGridView1.DataSource = _DataView

        ' Expects at least two columns in the source.
        DataGridView1.Columns(0).HeaderText = "Código"
        DataGridView1.Columns(1).HeaderText = "Descripción"

    End Sub

    Private Sub frmSearch_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        txtBuscar.Focus()
    End Sub

    Private Sub bOk_Click(sender As Object, e As EventArgs) Handles bOk.Click

        ' A search is still pending, so apply it now and stay open, letting the user see the
        ' filtered rows before confirming.
        If tmrSearch.Enabled = True Then
            tmrSearch_Tick(Nothing, Nothing)
            Return
        End If

        If DataGridView1.CurrentRow IsNot Nothing Then
            Dim Index As Integer

            Index = DataGridView1.CurrentRow.Index
            ' The grid is bound to _DataView, so the grid row index is also the index into the
            ' filtered view.
            SelectedItem = _DataView.Item(Index).Row
        Else
            SelectedItem = Nothing
        End If
        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub bCancel_Click(sender As Object, e As EventArgs) Handles bCancel.Click
        Me.DialogResult = DialogResult.Cancel

    End Sub

    Private Sub frmSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            bOk.PerformClick()
        End If

        If e.KeyCode = Keys.Escape Then
            bCancel.PerformClick()
        End If

        ' Arrow keys move the grid selection only while focus is elsewhere, such as in the search
        ' box, so the grid's own arrow handling is not doubled.
        If e.KeyCode = Keys.Up Then
            If Not DataGridView1.Focused Then
                If DataGridView1.CurrentRow IsNot Nothing Then
                    If DataGridView1.CurrentRow.Index > 0 Then
                        Dim Index As Integer

                        Index = DataGridView1.CurrentRow.Index - 1
                        DataGridView1.CurrentCell = DataGridView1.Rows(Index).Cells(DataGridView1.CurrentCell.ColumnIndex)
                    End If
                End If
            End If
        End If

        If e.KeyCode = Keys.Down Then
            If Not DataGridView1.Focused Then
                If DataGridView1.CurrentRow IsNot Nothing Then
                    If DataGridView1.CurrentRow.Index < DataGridView1.Rows.Count - 1 Then
                        Dim Index As Integer

                        Index = DataGridView1.CurrentRow.Index + 1
                        DataGridView1.CurrentCell = DataGridView1.Rows(Index).Cells(DataGridView1.CurrentCell.ColumnIndex)

                    End If
                End If
            End If
        End If

    End Sub

    Private Sub txtBuscar_TextChanged(sender As Object, e As EventArgs) Handles txtBuscar.TextChanged
        ' Turning the timer off and on restarts its interval, so the filter runs once typing
        ' pauses.
        tmrSearch.Enabled = False
        tmrSearch.Enabled = True

    End Sub

    Private Function GetSqlFilter(DataTable As System.Data.DataTable, StrFilter As String) As String
        Dim StrSqlFilter As System.Text.StringBuilder
        Dim Column As DataColumn

        If StrFilter = "" Then Return ""

        ' Doubles quotes so the text stays inside the quoted filter literal.
        StrFilter = StrFilter.Replace("'", "''")

        Dim EscapedFilter As New System.Text.StringBuilder
        For Each Ch As Char In StrFilter
            ' Brackets make LIKE treat wildcards literally, e.g. "50%" becomes "50[%]".
            If Ch = "["c OrElse Ch = "]"c OrElse Ch = "*"c OrElse Ch = "%"c Then
                EscapedFilter.Append("[").Append(Ch).Append("]")
            Else
                EscapedFilter.Append(Ch)
            End If
        Next
        StrFilter = EscapedFilter.ToString

        StrSqlFilter = New System.Text.StringBuilder

        ' String columns are matched directly and other columns after CONVERT to string. For "ab"
        ' over Id (Int32) and Name (String), this gives "CONVERT([Id], 'System.String')  LIKE
        ' '%ab%' OR [Name] LIKE '%ab%'".
        For Each Column In DataTable.Columns
            If Column.DataType Is System.Type.GetType("System.String") Then
                StrSqlFilter.Append(" OR [" & Column.ColumnName & "] LIKE '%" & StrFilter & "%'")
            Else
                StrSqlFilter.Append(" OR CONVERT([" & Column.ColumnName & "], 'System.String') " & " LIKE '%" & StrFilter & "%'")
            End If
        Next

        ' Drops the leading " OR " added by the first column.
        Return StrSqlFilter.ToString.Substring(4)
    End Function

    Private Sub tmrSearch_Tick(sender As Object, e As EventArgs) Handles tmrSearch.Tick
        Dim DataTable As DataTable

        tmrSearch.Enabled = False

        DataTable = _DataView.ToTable

        _DataView.RowFilter = GetSqlFilter(DataTable, txtBuscar.Text)

        ' OK is disabled when no rows match.
        bOk.Enabled = _DataView.Count > 0

    End Sub

    Private Sub DataGridView1_Click(sender As Object, e As EventArgs) Handles DataGridView1.Click
        ' Returns focus to the search box so typing keeps filtering.
        txtBuscar.Focus()
    End Sub

    Private Sub DataGridView1_DoubleClick(sender As Object, e As EventArgs) Handles DataGridView1.DoubleClick
        bOk.PerformClick()
    End Sub

End Class
