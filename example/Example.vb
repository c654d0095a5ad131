''' <summary>
''' The library's example: a host program's licence check at start-up.
''' Usage: Example.exe host port "key;iv" (the activation server and the key shared with it).
''' </summary>
Module Example
    Sub Main(ByVal args() As String)
        [Global].PublicKey = args(2)
        [Global].serverList.Add(New ConnectionInfo(args(0), CInt(args(1))))

        If Activation.checkActivation("CoreClassesExample", 1001, 1002, "https://www.example.com/buy", Nothing) Then
            Console.WriteLine("The product is activated.")
        Else
            Console.WriteLine("The product is not activated.")
        End If
    End Sub
End Module
