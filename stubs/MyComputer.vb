' Stand-in for one member of Mono's Microsoft.VisualBasic that fails here: under Mono
' My.Computer.FileSystem.DeleteFile(file, showUI, recycle) calls DeleteDirectory and throws for
' a file. Built into FileCopier off Windows only, it hands both members that the project calls
' on to Microsoft.VisualBasic.FileIO.FileSystem, whose DeleteFile works there.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem As FileSystemStandIn
            Get
                Return New FileSystemStandIn
            End Get
        End Property
    End Class

    Friend Class FileSystemStandIn
        Public Property CurrentDirectory As String
            Get
                Return FileIO.FileSystem.CurrentDirectory
            End Get
            Set(ByVal value As String)
                FileIO.FileSystem.CurrentDirectory = value
            End Set
        End Property

        Public Sub DeleteFile(ByVal file As String, ByVal showUI As FileIO.UIOption, ByVal recycle As FileIO.RecycleOption)
            FileIO.FileSystem.DeleteFile(file, showUI, recycle)
        End Sub
    End Class
End Namespace
