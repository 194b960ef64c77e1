Option Explicit On
Option Strict On

Public Class frmTest

    ''' <summary>
    ''' Button2 fills the list that Button1 and Button3 act on, so it has to be clicked before they
    ''' can find or show a row.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        MyListBox1.InsertRow("1", "Primero")
        MyListBox1.InsertRow("2", "Segundo")
        MyListBox1.InsertRow("3", "Tercero")

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The value "2" exists only after Button2 has inserted its rows.
        MyListBox1.SelectedValue = "2"

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Shows whatever SelectedValue currently holds, including the value set by Button1, so
        ' this checks the select-by-value path.
        MsgBox(MyListBox1.SelectedValue)

    End Sub

End Class
