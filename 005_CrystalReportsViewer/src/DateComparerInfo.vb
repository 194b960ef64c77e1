''' <summary>
''' Sorts FileInfo objects by last write time, oldest first, when passed to Array.Sort; each
''' argument must be a FileInfo, because any other type makes the CType cast throw.
''' </summary>
Public Class DateComparerInfo
    Implements IComparer

    Public Function Compare(ByVal info1 As Object, ByVal info2 As Object) As Integer Implements IComparer.Compare

        Dim fileInfo1 As IO.FileInfo = CType(info1, IO.FileInfo)
        Dim fileInfo2 As IO.FileInfo = CType(info2, IO.FileInfo)
        Dim dt1 As System.DateTime = fileInfo1.LastWriteTime
        Dim dt2 As System.DateTime = fileInfo2.LastWriteTime

        If dt1 > dt2 Then
            Return 1
        ElseIf dt1 < dt2 Then
            Return -1
        Else
            Return 0
        End If


    End Function


End Class
