''' <summary>
''' Prints whatever leePeso returns for the port path given as the first command-line argument.
''' </summary>
Module Program
    Sub Main(args As String())
        Console.WriteLine(leePeso(args(0)))
    End Sub
End Module
