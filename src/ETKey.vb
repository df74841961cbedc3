Imports System.Net
Public Class ETKey

    ''' <summary>
    ''' Shared flag that CheckETKey sets and GenerateETKey reads, so CheckETKey should run first;
    ''' left at False, a download is attempted.
    ''' </summary>
    Public Shared ETKeyExists As Boolean = False

    Public Sub CheckETKey(ByVal fs_homepath As String, ByVal fs_basepath As String)
        ' Both paths are checked, so the key counts as missing only when it is absent under both
        ' the home and the base path.
        If My.Computer.FileSystem.FileExists(fs_homepath.ToString & "\etmain\etkey") = False And My.Computer.FileSystem.FileExists(fs_basepath.ToString & "\etmain\etkey") = False Then
            ETKeyExists = False
        Else
            ETKeyExists = True
        End If
    End Sub

    Public Sub GenerateETKey(ByVal GenerateETKeyServer As String, ByVal fs_basepath As String)
        If ETKeyExists = False Then
            Using WebClient As New WebClient()
                ' Always written under the base path, even when only the home path was checked; a
                ' failed download throws out of this method.
                WebClient.DownloadFile(GenerateETKeyServer.ToString, fs_basepath.ToString & "\etmain\etkey")
            End Using
            If My.Computer.FileSystem.FileExists(fs_basepath.ToString & "\etmain\etkey") Then
                ' Marked read-only only if the file now exists.
                SetAttr(fs_basepath.ToString & "\etmain\etkey", vbReadOnly)
            End If
        End If
    End Sub

End Class
