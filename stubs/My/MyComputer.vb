' Stand-in for one member of the VB runtime: Mono's My.Computer.FileSystem.DeleteFile fails with
' RecycleOption.SendToRecycleBin, so this FileSystem shadows the runtime's and sends the file to
' the Shell32 stand-in's bin. Compiled into NonRccDel as a linked file.
Imports Microsoft.VisualBasic.FileIO

Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem As RecycleBinFileSystem
            Get
                Return New RecycleBinFileSystem
            End Get
        End Property
    End Class

    Friend Class RecycleBinFileSystem
        Public Sub DeleteFile(ByVal file As String, ByVal showUI As UIOption, ByVal recycle As RecycleOption)
            If recycle = RecycleOption.SendToRecycleBin Then
                Call New Shell32.ShellClass().NameSpace(10).MoveHere(file)
            Else
                Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(file, showUI, recycle)
            End If
        End Sub
    End Class
End Namespace
