' The library's example, doing the launcher's part.
' Arguments: homepath, basepath and the key server's address.
Module Program

    Sub Main(ByVal args() As String)
        Dim Key As New ETKey()
        Key.CheckETKey(args(0), args(1))
        Console.WriteLine(ETKey.ETKeyExists)
        Key.GenerateETKey(args(2), args(1))
        Key.CheckETKey(args(0), args(1))
        Console.WriteLine(ETKey.ETKeyExists)
    End Sub

End Module
