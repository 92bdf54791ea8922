''' <summary>
''' What Apply does with a paired file or directory.
''' </summary>
Public Enum ActionTypeEnum
    Same
    Refresh
    Revert
    Delete
    Create
End Enum

''' <summary>
''' One planned action on a file. The rows are copied here because GenerateMappingTable removes
''' them from their tables once paired. Source or Target is Nothing where its row was Nothing.
''' </summary>
Public Class ActionFile
    Public Class FileEntry
        Public Path As String
        Public Length As Long
        ''' <summary>
        ''' The row holds LastWriteTimeUtc.ToBinary, so this is a UTC time.
        ''' </summary>
        Public WriteTime As Date

        Public Sub New(ByVal Row As DataRow)
            Path = CStr(Row("Path"))
            Length = CLng(Row("Length"))
            WriteTime = Date.FromBinary(CLng(Row("WriteTime")))
        End Sub
    End Class

    Public Source As FileEntry
    Public Target As FileEntry
    Public ActionType As ActionTypeEnum

    Public Sub New(ByVal Source As DataRow, ByVal Target As DataRow, ByVal ActionType As ActionTypeEnum)
        If Not Source Is Nothing Then Me.Source = New FileEntry(Source)
        If Not Target Is Nothing Then Me.Target = New FileEntry(Target)
        Me.ActionType = ActionType
    End Sub
End Class

''' <summary>
''' One planned action on a directory, from the SourceDirs and TargetDirs rows.
''' </summary>
Public Class ActionDir
    Public Class DirEntry
        Public Path As String

        Public Sub New(ByVal Row As DataRow)
            Path = CStr(Row("Path"))
        End Sub
    End Class

    Public Source As DirEntry
    Public Target As DirEntry
    Public ActionType As ActionTypeEnum

    Public Sub New(ByVal Source As DataRow, ByVal Target As DataRow, ByVal ActionType As ActionTypeEnum)
        If Not Source Is Nothing Then Me.Source = New DirEntry(Source)
        If Not Target Is Nothing Then Me.Target = New DirEntry(Target)
        Me.ActionType = ActionType
    End Sub
End Class
