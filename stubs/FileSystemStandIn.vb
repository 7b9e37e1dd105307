' Stand-in for My.Computer.FileSystem.DeleteFile, compiled into the program. Mono's Visual Basic
' runtime calls DeleteDirectory on the file and throws, so this one member deletes the file
' itself. There is no recycle bin here: the file is removed at once.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem As New FileSystemStandIn
    End Class

    Friend Class FileSystemStandIn
        Public Sub DeleteFile(ByVal file As String, ByVal showUI As FileIO.UIOption, ByVal recycle As FileIO.RecycleOption)
            System.IO.File.Delete(file)
        End Sub
    End Class
End Namespace
