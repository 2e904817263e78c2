''' <summary>
''' Lists the Recycle Bin through Shell32 namespace 10 as a 3-row array with one column per item:
''' the path inside the bin, the rebuilt original full path, and the deletion date; any error is
''' rethrown to the caller.
''' </summary>
Module modRecycler
    Public Function GetRecyclerList() As String(,)
        ' Starts with zero columns, so an empty bin returns UBound(ret, 2) = -1; only the last
        ' dimension can grow under ReDim Preserve.
        Dim ret(2, -1) As String
        Try
            Dim shl As New Shell32.ShellClass     'シェル

            Dim r As Shell32.Folder = shl.NameSpace(10)   'ごみ箱

            For Each fi As Shell32.FolderItem In r.Items()
                ReDim Preserve ret(2, UBound(ret, 2) + 1)
                Dim orgPath As String = fi.Path
                ' Detail column 1 holds the original folder and column 0 the name, joined below
                ' with exactly one backslash.
                Dim dirNam = r.GetDetailsOf(fi, 1)              'フォルダパス

                'フォルダ パスの最後が \ でなければ \ と ファイル名 を連結
                If dirNam.Substring(dirNam.Length - 1, 1) <> "\" Then
                    dirNam &= "\"
                End If
                dirNam &= r.GetDetailsOf(fi, 0)   'フォルダ パス と ファイル名 を連結

                'フォルダ パス と ファイル名 を連結した値と fi の元パスの拡張子が異なっていれば、fi の元パスの拡張子をフォルダ パス と ファイル名 を連結した値に連結する
                If System.IO.Path.GetExtension(dirNam) <> System.IO.Path.GetExtension(orgPath) Then
                    ' The shown name can lack the extension, so the bin path's extension is added,
                    ' e.g. report becomes report.txt.
                    dirNam &= System.IO.Path.GetExtension(orgPath)
                End If

                Dim itemDat As String = r.GetDetailsOf(fi, 2)   '削除日時

                '削除日時の中で数字 / : と 半角スペース以外の文字があれば 全て @ に置換
                For i As Integer = 0 To itemDat.Length - 1
                    If Not (itemDat.Substring(i, 1) >= "0" And itemDat.Substring(i, 1) <= "9") And
                        itemDat.Substring(i, 1) <> "/" And
                        itemDat.Substring(i, 1) <> ":" And
                        itemDat.Substring(i, 1) <> " " Then
                        ' Swapping in @ keeps the length, so index i stays valid; the marks are
                        ' removed after the loop, leaving only digits, slashes, colons and spaces
                        ' for CDate.
                        itemDat = itemDat.Substring(0, i) & "@" & itemDat.Substring(i + 1)
                    End If
                Next
                itemDat = Replace(itemDat, "@", "")

                ret(0, UBound(ret, 2)) = orgPath
                ret(1, UBound(ret, 2)) = dirNam
                ret(2, UBound(ret, 2)) = CDate(itemDat)
            Next
        Catch ex As Exception
            Throw ex    'エラーが起きた場合、このモジュールを呼び出す元のプロシージャに処理を返す
        End Try
        Return ret
    End Function
End Module
