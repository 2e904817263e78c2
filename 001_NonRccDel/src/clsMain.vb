' Deletes items listed by GetRecyclerList once they are older than an age limit. Main loads
' settings through clsEnv and reads the day limit and an optional overwrite size from the
' arguments. For each item it picks an age by extension or folder rule, then removes files
' directly and folders through DeleteDirectory, optionally overwriting contents first with
' WriteRandom. WriteRandom writes random blocks through raw kernel32 handles that OpenFile opens
' with write-through. When every listed item was handled, Main sends a dummy file to the recycle
' bin and moves it straight back out.
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.FileIO

Public Class clsMain

    '＜宣言＞-----------------------------

    Public Shared ProgTitle As String = "NonRccDel"
    ''' <summary>
    ''' True only until Main clears it after loading settings; while it is True, SystemError also
    ''' shows a message box.
    ''' </summary>
    Public Shared WinMode As Boolean = True

    '＜関数定義＞-----------------------------
    Public Declare Function WriteFile Lib "kernel32" (ByVal hFile As Integer, ByVal lpBuffer() As Byte, _
            ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, _
            ByVal lpOverlapped As Integer) As Integer

    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    Public Declare Unicode Function CreateFile Lib "kernel32" Alias "CreateFileW" _
            (<MarshalAs(UnmanagedType.LPWStr)> ByVal lpFileName As String, _
            ByVal dwDesiredAccess As Integer, _
            ByVal dwShareMode As Integer, _
            ByVal lpSecurityAttributes As Integer, _
            ByVal dwCreationDisposition As Integer, _
            ByVal dwFlagsAndAttributes As Integer, _
            ByVal hTemplateFile As Integer) As Integer
    ''' <summary>
    ''' Standard Win32 CreateFile values. FILE_FLAG_WRITE_THROUGH has the same bit value as
    ''' GENERIC_READ but goes in the flags argument, not the access argument.
    ''' </summary>
    Public Const GENERIC_WRITE As Integer = &H40000000
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const FILE_SHARE_READ As Integer = &H1
    Public Const FILE_SHARE_WRITE As Integer = &H2
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Public Const CREATE_NEW As Integer = 1
    Public Const CREATE_ALWAYS As Integer = 2
    Public Const OPEN_EXISTING As Integer = 3
    Public Const OPEN_ALWAYS As Integer = 4
    Public Const TRUNCATE_EXISTING As Integer = 5
    Public Const FILE_FLAG_WRITE_THROUGH As Integer = &H80000000
    Public Const FILE_FLAG_NO_BUFFERING As Integer = &H20000000
    Public Const INVALID_HANDLE_VALUE As Integer = -1

    Public Shared Sub Main()

        ' Frame 0 is Main itself, so ClassName and MethodName label its log entries.
        Dim stackTrace As New System.Diagnostics.StackTrace(False)
        Dim ClassName As String = stackTrace.GetFrame(0).GetMethod.ReflectedType.FullName
        Dim MethodName As String = stackTrace.GetFrame(0).GetMethod.Name

        Try

            '開始
            WriteTraceLog(ClassName & "--STRAT--", Nothing)

            '環境
            clsEnv.initialize()

            '＜パラメータ入力＞-----------------------------
            Dim parameters() As String = System.Environment.GetCommandLineArgs()
            '-------------------------------------
            WinMode = False

            ' Settings supply the defaults; the arguments below override them.
            Dim DaysDel As Double = clsEnv.Fields.DaysDefault
            Dim OvwrMax As Double = clsEnv.Fields.RmaxDefault
            Dim OvwrDbg As String = clsEnv.Fields.RdbgDefault
            If UBound(parameters) >= 1 Then
                ' Argument 1 is the day limit, taken only when numeric and not negative; fractions
                ' work, e.g. 0.5 is twelve hours.
                If IsNumeric(parameters(1)) AndAlso Val(parameters(1)) >= 0 Then
                    DaysDel = Val(parameters(1))
                End If
            End If
            If UBound(parameters) >= 2 Then
                ' Argument 2 enables overwriting when it is "r" followed by megabytes. For
                ' example, "r5" gives 5 and "r250" is capped at 100. A lone "r" is ignored, and
                ' "rabc" gives Val 0, which leaves overwriting off.
                If parameters(2).Length >= 2 Then
                    If parameters(2).Substring(0, 1).ToLower = "r" Then
                        OvwrMax = Val(parameters(2).Substring(1))
                        If OvwrMax > 100 Then OvwrMax = 100
                    End If
                End If
            End If

            WriteTraceLog("(SETTING)The passed days to delete : " & DaysDel & "days", Nothing)
            If OvwrMax > 0 Then
                WriteTraceLog("(SETTING)Overwriting with random   : TRUE(MAX=" & OvwrMax & "Mbyte)", Nothing)
            Else
                WriteTraceLog("(SETTING)Overwriting with random   : FALSE", Nothing)
            End If
            '-------------------------------------------
            Dim cntOkDel As Integer = 0
            '-------------------------------------------
            Dim RdbFiles(,) As String
            ' As used below, row 0 is the path that gets deleted, row 1 the path matched against
            ' the rules, row 2 the deletion date text read by CDate; each column is one item.
            RdbFiles = GetRecyclerList()
            Dim i As Integer
            For i = 0 To UBound(RdbFiles, 2)
                Dim DaysOne As Double = DaysDel

                Dim ExtMatched As Boolean = False
                Dim ExtI As Integer
                ' The first matching extension sets the days, and the folder rules are then
                ' skipped.
                For ExtI = 0 To UBound(clsEnv.Fields.DaysByExt1)
                    If Path.GetExtension(RdbFiles(1, i)).ToLower = clsEnv.Fields.DaysByExt1(ExtI).ToLower Then

                        DaysOne = clsEnv.Fields.DaysByExt2(ExtI)
                        ExtMatched = True

                        Exit For
                    End If
                Next ExtI
                If ExtMatched = False Then
                    Dim FolI As Integer
                    For FolI = 0 To UBound(clsEnv.Fields.DaysByFol1)
                        ' IndexOf = 0 makes this a case-insensitive prefix test; the first folder
                        ' entry that starts the path decides.
                        If RdbFiles(1, i).ToLower.IndexOf(clsEnv.Fields.DaysByFol1(FolI).ToLower) = 0 Then
                            DaysOne = clsEnv.Fields.DaysByFol2(FolI)

                            Exit For
                        End If
                    Next FolI
                End If

                Dim DateDeleted As Date
                DateDeleted = CDate(RdbFiles(2, i))
                ' Example: an item deleted 200 days ago with DaysOne 180 is deleted; with 0 days
                ' every listed item is.
                If DateDeleted.AddDays(DaysOne) < Now Then
                    Try
                        If File.Exists(RdbFiles(0, i)) Then
                            ' Setting Normal clears read-only and every other attribute before
                            ' deletion.
                            File.SetAttributes(RdbFiles(0, i), FileAttributes.Normal)
                            If OvwrMax > 0 Then
                                WriteRandom(RdbFiles(0, i), CInt(1024 * 1024 * OvwrMax), OvwrDbg)
                            End If
                            File.Delete(RdbFiles(0, i))
                        ElseIf Directory.Exists(RdbFiles(0, i)) Then
                            ' The size goes over in bytes; at the 100 MB cap that is 104,857,600,
                            ' within Integer range.
                            DeleteDirectory(RdbFiles(0, i), CInt(1024 * 1024 * OvwrMax), OvwrDbg)
                        End If
                        ' Also reached when the path exists as neither file nor folder, so such an
                        ' item still counts as deleted.
                        cntOkDel += 1
                        WriteTraceLog("Delete OK(" & DaysOne & "days) " & RdbFiles(2, i) & "," & RdbFiles(1, i) & "," & RdbFiles(0, i), Nothing)
                    Catch ex As Exception
                        WriteTraceLog("Delete NG(" & DaysOne & "days) " & RdbFiles(2, i) & "," & RdbFiles(1, i) & "," & RdbFiles(0, i), Nothing)
                        ' A failed item is logged and reported, and the loop moves on to the next
                        ' one.
                        SystemError(ClassName & "." & MethodName, ex)
                    End Try
                End If
            Next i

            'ごみ箱アイコン変更
            Try
                ' True only when the count reaches the number of listed items, meaning no deletion
                ' failed.
                If cntOkDel >= UBound(RdbFiles, 2) + 1 Then
                    WriteTraceLog("Recycler Icon Change!!", Nothing)
                    Dim ChangeTargetFile As String = System.AppDomain.CurrentDomain.BaseDirectory & "dummy.txt"
                    If Not File.Exists(ChangeTargetFile) Then
                        Dim sw As StreamWriter = Nothing
                        Try
                            sw = New StreamWriter(ChangeTargetFile, False)
                            sw.WriteLine("dummy")
                        Catch ex As Exception
                        Finally
                            If sw IsNot Nothing Then
                                sw.Close()
                            End If
                        End Try
                    End If
                    If File.Exists(ChangeTargetFile) Then
                        Dim shl As New Shell32.ShellClass
                        Dim RdbFolder As Shell32.Folder = shl.NameSpace(10)
                        ' The dummy file goes to the recycle bin through the shell; the loop below
                        ' then waits for it to appear as the first item of RdbFolder.
                        My.Computer.FileSystem.DeleteFile(ChangeTargetFile, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
                        Dim cntLoop As Integer = 1
                        ' Polls up to 10 times about 100 ms apart, pumping messages around each
                        ' sleep, then gives up without an error.
                        Do
                            Application.DoEvents()
                            Threading.Thread.Sleep(100)
                            Application.DoEvents()
                            If RdbFolder.Items.Item(0) IsNot Nothing Then
                                If Path.GetFileNameWithoutExtension(RdbFolder.Items.Item(0).Name) = Path.GetFileNameWithoutExtension(ChangeTargetFile) Then
                                    Dim BaseFolder As Shell32.Folder = shl.NameSpace(System.AppDomain.CurrentDomain.BaseDirectory)
                                    ' MovedFile takes its name from the item's Path, which can
                                    ' differ from dummy.txt, so both names are deleted after the
                                    ' move.
                                    Dim MovedFile As String = System.AppDomain.CurrentDomain.BaseDirectory & Path.GetFileName(RdbFolder.Items.Item(0).Path)
                                    BaseFolder.MoveHere(RdbFolder.Items.Item(0))
                                    Application.DoEvents()
                                    Threading.Thread.Sleep(100)
                                    Application.DoEvents()
                                    If File.Exists(ChangeTargetFile) Then
                                        File.Delete(ChangeTargetFile)
                                    End If
                                    If File.Exists(MovedFile) Then
                                        File.Delete(MovedFile)
                                    End If
                                    Exit Do
                                End If
                            End If
                            cntLoop = cntLoop + 1
                            If cntLoop > 10 Then
                                Exit Do
                            End If
                        Loop
                    End If
                End If
            Catch ex As Exception
                ' Failures in this block are only reported; deletions already done stand.
                SystemError(ClassName & "." & MethodName, ex)
            End Try

            '終了
            WriteTraceLog(ClassName & "-- END --", Nothing)

        Catch ex As Exception
            ' Also catches errors raised before WinMode was cleared, which still produce a message
            ' box.
            SystemError(ClassName & "." & MethodName, ex)
        End Try

    End Sub

    Public Shared Sub DeleteDirectory(ByVal stDirPath As String, ByVal max As Integer, ByVal dbg As String)
        DeleteDirectory(New DirectoryInfo(stDirPath), max, dbg)
    End Sub

    ''' <summary>
    ''' Recurses into subfolders first, so each subfolder is overwritten and removed before the
    ''' parent's own files are overwritten and the parent deleted. max is in bytes; 0 skips
    ''' overwriting.
    ''' </summary>
    Public Shared Sub DeleteDirectory(ByVal hDirectoryInfo As DirectoryInfo, ByVal max As Integer, ByVal dbg As String)

        '属性なし(解除)
        For Each hFileInfo As FileInfo In hDirectoryInfo.GetFiles()
            If (hFileInfo.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                ' Assigning Normal drops the other attributes along with read-only.
                hFileInfo.Attributes = FileAttributes.Normal
            End If
        Next hFileInfo

        'サブフォルダに対し再帰的に実行(配下へ)
        For Each hSubFolder As DirectoryInfo In hDirectoryInfo.GetDirectories
            DeleteDirectory(hSubFolder, max, dbg)
        Next hSubFolder

        '属性なし(解除)
        If (hDirectoryInfo.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
            ' Setting only Directory clears read-only and any other flags on the folder.
            hDirectoryInfo.Attributes = FileAttributes.Directory
        End If

        'ファイルのランダム上書き
        If max > 0 Then
            For Each hFileInfo As FileInfo In hDirectoryInfo.GetFiles()
                WriteRandom(hFileInfo.FullName, max, dbg)
            Next hFileInfo
        End If

        'フォルダ削除
        hDirectoryInfo.Delete(True)

    End Sub

    ''' <summary>
    ''' Overwrites the first min(file length, max) bytes with random data in 1 MB blocks. For
    ''' example, a 3.5 MB file with max 2 MB gets two 1 MB writes, and a 300 KB file gets one 300 KB
    ''' write. Errors are swallowed.
    ''' </summary>
    Public Shared Sub WriteRandom(ByVal fpath As String, ByVal max As Integer, ByVal dbg As String)

        If max <= 0 Then Exit Sub

        Dim hFile As Integer = INVALID_HANDLE_VALUE, BufBytes() As Byte
        Dim BufIdx As Integer

        Try

            Dim R As New Random(Environment.TickCount)

            'ファイルサイズ上限処理
            Dim hFi As FileInfo = New FileInfo(fpath)
            Dim lSize As Integer
            ' lSize never exceeds max, which keeps the CInt conversion in range.
            If hFi.Length > max Then
                lSize = max
            Else
                lSize = CInt(hFi.Length)
            End If

            'ランダムデータ作成(1MB単位)
            ReDim BufBytes(1024 * 1024 - 1)

            'ファイル開く(上書き)
            hFile = OpenFile(fpath, ACC_Mode.ACC_READWRITE)

            '複数回書き込み
            Do While (lSize > 0)

                ' lLen is min(remaining, 1 MB); only the first lLen bytes of the buffer are
                ' refreshed and written.
                Dim lLen As Integer = lSize
                If lLen > BufBytes.Length Then
                    lLen = BufBytes.Length
                End If

                For BufIdx = 0 To lLen - 1
                    BufBytes(BufIdx) = CByte(R.Next(256))
                Next BufIdx

                ' Each write continues from the handle's position, which starts at offset 0, so
                ' the passes cover the file in order.
                WriteBytes(hFile, BufBytes, lLen)

                lSize = lSize - lLen

            Loop

            ' CloseFile resets hFile, so the Finally close does nothing on success.
            CloseFile(hFile)

            ' Unless dbg is "*", the file is reopened with CREATE_ALWAYS, which truncates it, and
            ' ends up holding only the Shift-JIS bytes of "NonRccDel". With "*", the random bytes
            ' remain.
            If dbg <> "*" Then
                hFile = OpenFile(fpath, ACC_Mode.ACC_WRITE)
                BufBytes = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetBytes("NonRccDel")
                WriteBytes(hFile, BufBytes, BufBytes.Length)
                CloseFile(hFile)
            End If

        Catch ex As Exception
        Finally
            CloseFile(hFile)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the raw CreateFileW handle, or -1 on failure. Write-through sends writes to disk
    ''' instead of leaving them in the cache.
    ''' </summary>
    Public Shared Function OpenFile(ByVal sFileName As String, ByVal iMode As ACC_Mode) As Integer

        ' Each mode maps to access, sharing and creation flags; every mode shares read and write
        ' with other handles.
        Dim pdwDesired As Integer
        Dim pdwShare As Integer
        Dim pdwDisposition As Integer

        If iMode = ACC_Mode.ACC_READ Then
            pdwDesired = GENERIC_READ
            pdwShare = FILE_SHARE_READ Or FILE_SHARE_WRITE
            pdwDisposition = OPEN_EXISTING
        ElseIf iMode = ACC_Mode.ACC_WRITE Then
            pdwDesired = GENERIC_WRITE
            pdwShare = FILE_SHARE_READ Or FILE_SHARE_WRITE
            pdwDisposition = CREATE_ALWAYS
        ElseIf iMode = ACC_Mode.ACC_READWRITE Then
            pdwDesired = GENERIC_READ Or GENERIC_WRITE
            pdwShare = FILE_SHARE_READ Or FILE_SHARE_WRITE
            pdwDisposition = OPEN_ALWAYS
        Else
            pdwDesired = GENERIC_READ
            pdwShare = FILE_SHARE_READ Or FILE_SHARE_WRITE
            pdwDisposition = OPEN_EXISTING
        End If

        Return CreateFile(sFileName, pdwDesired, pdwShare, _
                     0, pdwDisposition, FILE_FLAG_WRITE_THROUGH, 0)

    End Function

    ''' <summary>
    ''' ByRef so the caller's variable is reset, making a second call harmless.
    ''' </summary>
    Public Shared Sub CloseFile(ByRef hFile As Integer)
        If hFile <> INVALID_HANDLE_VALUE Then
            CloseHandle(hFile)
            hFile = INVALID_HANDLE_VALUE
        End If
    End Sub

    ''' <summary>
    ''' Returns the count WriteFile reports through lpNumberOfBytesWritten, not the API's success
    ''' value.
    ''' </summary>
    Public Shared Function WriteBytes(ByVal hFile As Integer, ByVal DataBytes() As Byte, ByVal ByteCount As Integer) As Integer

        Dim byteWrite As Integer
        WriteFile(hFile, DataBytes, ByteCount, byteWrite, 0)
        Return byteWrite

    End Function



    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As Exception)
        SystemError(funcnm, ex, True)
    End Sub
    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As Exception, ByVal dsp As Boolean)

        ' Wrapped so a failure while logging or showing the box never reaches the caller.
        Try
            WriteTraceLog("System Error:" & funcnm, ex)
            If WinMode Then
                MessageBox.Show("<System Error>" & vbCrLf & funcnm & _
                                "  " & vbCrLf & vbCrLf & ex.Message, _
                                ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex2 As Exception
        End Try

    End Sub

    '＜型定義＞-----------------------------
    Public Enum ACC_Mode As Integer
        ''' <summary>
        ''' Values 0 to 2 select the flag sets in OpenFile.
        ''' </summary>
        ACC_READ = 0
        ACC_WRITE
        ACC_READWRITE
    End Enum

End Class
