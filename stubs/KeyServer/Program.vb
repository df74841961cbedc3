' Stand-in for the key server that GenerateETKey downloads from; not the real server.
' It listens on the HttpListener prefix given as its argument and answers each request
' with a new random key, which it also prints.
Public Module Program

    Sub Main(ByVal args() As String)
        Dim Listener As New Net.HttpListener()
        Listener.Prefixes.Add(args(0))
        Listener.Start()
        Do
            Console.WriteLine(Answer(Listener))
        Loop
    End Sub

    ' Answers one request with a key made for it and returns that key.
    Public Function Answer(ByVal Listener As Net.HttpListener) As String
        Dim Context As Net.HttpListenerContext = Listener.GetContext()
        Dim Key As String = Guid.NewGuid().ToString("N")
        Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes(Key)
        Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        Context.Response.Close()
        Return Key
    End Function

End Module
