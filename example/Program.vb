''' <summary>
''' example 485 &lt;hex bytes&gt; | example send &lt;hex bytes&gt; | example recv &lt;hex bytes&gt;
''' Decodes one captured frame and prints each line of the result.
''' </summary>
Module Program
    Function Main(args As String()) As Integer
        If args.Length < 2 OrElse Not {"485", "send", "recv"}.Contains(args(0)) Then
            Console.Error.WriteLine("usage: example 485|send|recv <hex bytes>")
            Return 2
        End If
        Dim bytes As Byte() = String.Join(" ", args.Skip(1)).Split({" "c, "-"c}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(h) Convert.ToByte(h, 16)).ToArray()
        Dim lines As New List(Of String)
        If args(0) = "485" Then
            DataTypes.Parsing_485Data_type(bytes, lines)
        Else
            DataTypes.Check_Network_Data(bytes, lines, args(0) = "recv")
        End If
        For Each line In lines
            Console.WriteLine(line)
        Next
        Return 0
    End Function
End Module
