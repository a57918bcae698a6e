' Checks each line of the text file named on the command line as one record, and prints the line
' number, the return value and the messages.
Module Program
    Sub Main(args As String())
        Dim checker As New Chk_2ndmedia()
        Dim lines() As String = IO.File.ReadAllLines(args(0))
        For i As Integer = 0 To lines.Length - 1
            Dim err_str As String = ""
            Dim rc As Integer = checker.chk_2ndmedia(lines(i), err_str)
            Console.WriteLine("{0}: {1} {2}", i + 1, rc, err_str)
        Next
    End Sub
End Module
