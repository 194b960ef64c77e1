''' <summary>
''' Runs as an invisible form that polls the folder given to the constructor on each timer tick.
''' Each tick takes that folder's .txt files oldest first, reads each file's text and deletes the
''' file. It then splits the text into words that respect quotes and hands them to
''' Impresion.PrintReport. The imprimiendo flag keeps two passes from overlapping.
''' </summary>
Public Class frmWatcher
    Private _path As String
    Private imprimiendo As Boolean = False



    Public Sub New(ByVal path As String)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        _path = path

    End Sub

    Private Sub frmWatcher_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        TextBox1.Text = _path
        Try
            ' Opacity 0 keeps the form hidden while its timer keeps running; a failure to set it
            ' is ignored.
            Me.Opacity = 0
        Catch ex As Exception

        End Try

        Timer1.Start()

    End Sub

    ''' <summary>
    ''' Splits on spaces, but text between double quotes stays one word, e.g. a "b c" d gives a, b
    ''' c, d; an empty pair "" adds an empty word.
    ''' </summary>
    Private Function SeparateWords(ByVal cadena As String) As String()

        Dim lista As New List(Of String)

        Dim comillas As Boolean
        Dim temp As String = ""
        For Each letra As Char In cadena
            If letra = " " Then
                If comillas Then
                    temp = temp + letra
                Else
                    If temp = "" Then
                    Else
                        lista.Add(temp.Trim)
                        temp = ""
                    End If
                End If
            ElseIf letra = """" Then

                If comillas Then
                    comillas = False
                    lista.Add(temp.Trim)
                    temp = ""
                Else
                    comillas = True
                End If
            Else
                temp = temp + letra
            End If
        Next

        If temp = "" Then
        Else
            lista.Add(temp.Trim)
        End If

        Return lista.ToArray

    End Function

    Private Sub PrintReport(ByVal filename As String)

        Try

            System.Threading.Thread.Sleep(100)

            Dim str As String = My.Computer.FileSystem.ReadAllText(filename, System.Text.Encoding.Default)

            ' The file is deleted before printing, so a print that fails is not retried on the
            ' next tick.
            My.Computer.FileSystem.DeleteFile(filename)

            Dim imp As New Impresion

            imp.PrintReport(SeparateWords(str))

        Catch ex As Exception
            ' The error is caught per file, so the loop goes on to the next file.
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub CerrarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CerrarToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' Skips the tick while an earlier pass is still running, for example when an error message
        ' box is open.
        If (imprimiendo = False) Then

            Try

                imprimiendo = True

                Dim DirInfo As New IO.DirectoryInfo(_path)
                Dim Infos() As IO.FileSystemInfo = DirInfo.GetFileSystemInfos("*.txt")

                Dim comparer As System.Collections.IComparer = New DateComparerInfo()

                Array.Sort(Infos, comparer)

                Dim obj As Object

                For Each obj In Infos
                    Dim oinfo As IO.FileInfo = CType(obj, IO.FileInfo)
                    PrintReport(oinfo.FullName)
                Next

            Finally
                ' Reset in Finally so that later ticks can poll again after an error.
                imprimiendo = False
            End Try

        End If


    End Sub

End Class
