' Stand-in for the Windows shell's Shell32 COM types (ShellClass, Folder, FolderItems, FolderItem),
' with only the members NonRccDel calls. The recycle bin is the freedesktop Trash:
' $XDG_DATA_HOME/Trash (default ~/.local/share/Trash), files/NAME with info/NAME.trashinfo.
Imports System.Collections
Imports System.Globalization
Imports System.IO
Imports System.Text

Public Class ShellClass
    Private Const BitBucket As Integer = 10

    ''' <summary>10 is the recycle bin; a folder path is that plain folder.</summary>
    Public Function [NameSpace](ByVal vDir As Object) As Folder
        If TypeOf vDir Is Integer AndAlso CInt(vDir) = BitBucket Then
            Dim dataHome As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
            If String.IsNullOrEmpty(dataHome) Then
                dataHome = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".local/share")
            End If
            Return New Folder(Path.Combine(dataHome, "Trash", "files"), Path.Combine(dataHome, "Trash", "info"))
        End If
        Return New Folder(CStr(vDir), Nothing)
    End Function
End Class

Public Class Folder
    Private ReadOnly filesDir As String
    Private ReadOnly infoDir As String

    ''' <summary>infoDir is Nothing for a plain folder.</summary>
    Friend Sub New(ByVal filesDir As String, ByVal infoDir As String)
        Me.filesDir = filesDir
        Me.infoDir = infoDir
    End Sub

    Private ReadOnly Property IsBin As Boolean
        Get
            Return infoDir IsNot Nothing
        End Get
    End Property

    Private Function InfoPath(ByVal name As String) As String
        Return Path.Combine(infoDir, name & ".trashinfo")
    End Function

    ''' <summary>The bin's items: each entry of files/ that has its info file, by name.</summary>
    Public Function Items() As FolderItems
        Dim list As New ArrayList
        If Directory.Exists(filesDir) Then
            Dim names As New List(Of String)
            For Each entry As String In Directory.GetFileSystemEntries(filesDir)
                names.Add(Path.GetFileName(entry))
            Next
            names.Sort(StringComparer.Ordinal)
            For Each name As String In names
                If Not IsBin Then
                    list.Add(New FolderItem(Path.Combine(filesDir, name), Nothing))
                ElseIf File.Exists(InfoPath(name)) Then
                    list.Add(New FolderItem(Path.Combine(filesDir, name), InfoPath(name)))
                End If
            Next
        End If
        Return New FolderItems(list)
    End Function

    ''' <summary>0 the original name, 1 the original folder, 2 the deletion date.</summary>
    Public Function GetDetailsOf(ByVal vItem As Object, ByVal iColumn As Integer) As String
        Dim item As FolderItem = CType(vItem, FolderItem)
        Select Case iColumn
            Case 0
                Return item.Name
            Case 1
                Return Path.GetDirectoryName(Uri.UnescapeDataString(item.ReadInfo("Path")))
            Case 2
                Return DateTime.ParseExact(item.ReadInfo("DeletionDate"), "yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) _
                    .ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Moves a path or a FolderItem here: into the bin with its info file written, or out of the
    ''' bin into a plain folder under its original name, its info file dropped.
    ''' </summary>
    Public Sub MoveHere(ByVal vItem As Object)
        Dim item As FolderItem = TryCast(vItem, FolderItem)
        If item Is Nothing Then item = New FolderItem(Path.GetFullPath(CStr(vItem)), Nothing)
        Dim name As String = item.Name
        Directory.CreateDirectory(filesDir)
        If IsBin Then
            ' The info file is created first, so a name already taken in the bin is never reused.
            Directory.CreateDirectory(infoDir)
            Dim stem As String = Path.GetFileNameWithoutExtension(name)
            Dim ext As String = Path.GetExtension(name)
            Dim n As Integer = 1
            Dim info As FileStream = Nothing
            Do
                Try
                    info = New FileStream(InfoPath(name), FileMode.CreateNew)
                Catch ex As IOException When File.Exists(InfoPath(name))
                    n += 1
                    name = stem & "." & n & ext
                End Try
            Loop While info Is Nothing
            Dim encoded As New List(Of String)
            For Each part As String In item.Path.Split("/"c)
                encoded.Add(Uri.EscapeDataString(part))
            Next
            Dim bytes As Byte() = Encoding.UTF8.GetBytes("[Trash Info]" & vbLf & "Path=" & String.Join("/", encoded) & vbLf & _
                "DeletionDate=" & Now.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) & vbLf)
            info.Write(bytes, 0, bytes.Length)
            info.Close()
        End If
        Dim target As String = Path.Combine(filesDir, name)
        If Directory.Exists(item.Path) Then Directory.Move(item.Path, target) Else File.Move(item.Path, target)
        If item.InfoFile IsNot Nothing Then File.Delete(item.InfoFile)
    End Sub
End Class

Public Class FolderItems
    Implements IEnumerable

    Private ReadOnly list As ArrayList

    Friend Sub New(ByVal list As ArrayList)
        Me.list = list
    End Sub

    ''' <summary>The item at index, or Nothing past the end.</summary>
    Public Function Item(ByVal index As Object) As FolderItem
        Dim i As Integer = CInt(index)
        If i < 0 OrElse i >= list.Count Then Return Nothing
        Return CType(list(i), FolderItem)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return list.GetEnumerator()
    End Function
End Class

Public Class FolderItem
    Private ReadOnly fullPath As String
    Friend ReadOnly InfoFile As String

    Friend Sub New(ByVal fullPath As String, ByVal infoFile As String)
        Me.fullPath = fullPath
        Me.InfoFile = infoFile
    End Sub

    ''' <summary>The item's file or folder inside the Trash.</summary>
    Public ReadOnly Property Path As String
        Get
            Return fullPath
        End Get
    End Property

    ''' <summary>A bin item's original name, as the shell shows it; else the file's name.</summary>
    Public ReadOnly Property Name As String
        Get
            If InfoFile Is Nothing Then Return IO.Path.GetFileName(fullPath)
            Return IO.Path.GetFileName(Uri.UnescapeDataString(ReadInfo("Path")))
        End Get
    End Property

    Friend Function ReadInfo(ByVal key As String) As String
        For Each line As String In File.ReadAllLines(InfoFile)
            If line.StartsWith(key & "=") Then Return line.Substring(key.Length + 1)
        Next
        Return ""
    End Function
End Class
