' ETKeyExists is shared: every ETKey test stays in this class, so none runs beside another.
Public Class ETKeyTests

    ''' <summary>
    ''' Used both as the listener's prefix and as GenerateETKey's address, so any download in these
    ''' tests reaches this listener.
    ''' </summary>
    Private Const Server As String = "http://127.0.0.1:8765/"

    ' Fresh homepath and basepath folders, each with an etmain and no key.
    Private Function NewFolders() As String()
        ' A GUID-named temp root gives each call folders no earlier call has used, so no stray
        ' etkey can be found.
        Dim Root As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim Folders() As String = {Root & "\home", Root & "\base"}
        For Each Folder As String In Folders
            IO.Directory.CreateDirectory(Folder & "\etmain")
        Next
        Return Folders
    End Function

    <Fact>
    Public Sub CheckETKeyFindsKeyInEitherFolder()
        Dim Key As New ETKey()
        Dim Folders() As String = NewFolders()
        Key.CheckETKey(Folders(0), Folders(1))
        Assert.False(ETKey.ETKeyExists)
        ' With i = 0 the key goes in homepath and with i = 1 in basepath, each in fresh folders,
        ' so each pass checks one folder alone.
        For i As Integer = 0 To 1
            Folders = NewFolders()
            IO.File.WriteAllText(Folders(i) & "\etmain\etkey", "key")
            Key.CheckETKey(Folders(0), Folders(1))
            Assert.True(ETKey.ETKeyExists)
        Next
    End Sub

    <Fact>
    Public Sub GenerateETKeyDownloadsOnlyWhenNoKeyWasFound()
        Dim Listener As New Net.HttpListener()
        Listener.Prefixes.Add(Server)
        Listener.Start()
        Try
            Dim Key As New ETKey()
            Dim Folders() As String = NewFolders()
            ' Answer blocks in GetContext, so it must be waiting on another task before
            ' GenerateETKey requests; Sent.Result is the key it served.
            Dim Sent = Task.Run(Function() KeyServer.Answer(Listener))
            Key.CheckETKey(Folders(0), Folders(1))
            Key.GenerateETKey(Server, Folders(1))
            Dim File As String = Folders(1) & "\etmain\etkey"
            Assert.Equal(Sent.Result, IO.File.ReadAllText(File))
            Assert.True(IO.File.GetAttributes(File).HasFlag(IO.FileAttributes.ReadOnly))

            ' A key in homepath: nothing is downloaded into basepath.
            Folders = NewFolders()
            ' The listener stands ready, so the empty basepath asserted below shows no download
            ' was made, not that one failed.
            Task.Run(Function() KeyServer.Answer(Listener))
            IO.File.WriteAllText(Folders(0) & "\etmain\etkey", "key")
            Key.CheckETKey(Folders(0), Folders(1))
            Key.GenerateETKey(Server, Folders(1))
            Assert.False(IO.File.Exists(Folders(1) & "\etmain\etkey"))
        Finally
            ' Stopping the listener releases the prefix for later runs.
            Listener.Stop()
        End Try
    End Sub

End Class
