' Stand-in for My.Computer.FileSystem's four copy and move calls with UI options, which fail in
' Mono's VB run-time (its CopyFile with UIOption ends in CopyDirectory). Each call is handed to
' Microsoft.VisualBasic.FileIO.FileSystem, which does the real work here.
Imports Microsoft.VisualBasic.FileIO

Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem As FileSystemStandIn
            Get
                Return New FileSystemStandIn()
            End Get
        End Property
    End Class

    Friend Class FileSystemStandIn
        Public Sub CopyFile(source As String, dest As String, ui As UIOption, cancel As UICancelOption)
            Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(source, dest, ui, cancel)
        End Sub
        Public Sub MoveFile(source As String, dest As String, ui As UIOption, cancel As UICancelOption)
            Microsoft.VisualBasic.FileIO.FileSystem.MoveFile(source, dest, ui, cancel)
        End Sub
        Public Sub CopyDirectory(source As String, dest As String, ui As UIOption, cancel As UICancelOption)
            Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(source, dest, ui, cancel)
        End Sub
        Public Sub MoveDirectory(source As String, dest As String, ui As UIOption, cancel As UICancelOption)
            Microsoft.VisualBasic.FileIO.FileSystem.MoveDirectory(source, dest, ui, cancel)
        End Sub
    End Class
End Namespace
