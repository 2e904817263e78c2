''' <summary>
''' A settings form that loads shared settings through clsEnv, shows them in a text box, a combo box
''' and two grids, and writes edits back. On load, clsEnv.initialize runs before DspDgv, so the
''' controls are filled from clsEnv.Fields. btnSet_Click copies the screen into clsEnv.Fields and
''' calls clsEnv.serialize. It then redraws through DspDgv, so the screen shows the values in the
''' form they were stored. Handlers that pass exceptions on send them to SystemError, which logs
''' through WriteTraceLog and shows a message box.
''' </summary>
Public Class frmMain
    Private Const ProgTitle As String = "NonRccDel"

#Region "Standard"
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim traceCla As String
        Dim methodNm As String
        Dim stackTrace As New StackTrace(False) '自ﾒｿｯﾄﾞ名(ｸﾗｽ名も)取得
        ' Frame 0 is the running method, so traceCla gets this form's full type name and methodNm
        ' the handler's name; both tag the log and error text.
        traceCla = stackTrace.GetFrame(0).GetMethod().ReflectedType.FullName()
        methodNm = stackTrace.GetFrame(0).GetMethod().Name

        Try
            WriteTraceLog(traceCla & "--STRAT--", Nothing)
            ' DspDgv reads the clsEnv.Fields arrays, so the settings must be loaded first.
            clsEnv.initialize()
            DspDgv()

            cmbTimerNum.SelectedIndex = 0
            cmbTimerTan.SelectedIndex = 0
        Catch ex As Exception
            SystemError(traceCla & "." & methodNm, ex)
        End Try
    End Sub
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim traceCla As String
        Dim methodNm As String
        Dim stackTrace As New StackTrace(False) '自ﾒｿｯﾄﾞ名(ｸﾗｽ名も)取得
        traceCla = stackTrace.GetFrame(0).GetMethod().ReflectedType.FullName()
        methodNm = stackTrace.GetFrame(0).GetMethod().Name

        Try
            WriteTraceLog(traceCla & "-- END --", Nothing)
        Catch ex As Exception
            SystemError(traceCla & "." & methodNm, ex)
        End Try
    End Sub

    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
        Dim traceCla As String
        Dim methodNm As String
        Dim stackTrace As New StackTrace(False) '自ﾒｿｯﾄﾞ名(ｸﾗｽ名も)取得
        traceCla = stackTrace.GetFrame(0).GetMethod().ReflectedType.FullName()
        methodNm = stackTrace.GetFrame(0).GetMethod().Name

        Try
            ' Val reads only the leading number and yields 0 for text with none, e.g. "12abc"
            ' gives 12 and "" gives 0.
            clsEnv.Fields.DaysDefault = Val(txtDefDays.Text)
            clsEnv.Fields.RmaxDefault = Val(cmbRandomMax.Text)

            '***拡張子ごとの削除経過日数
            ReDim clsEnv.Fields.DaysByExt1(-1)
            ReDim clsEnv.Fields.DaysByExt2(-1)
            ' Both arrays were just reset to empty, with UBound -1. Each kept row grows them by
            ' one slot, so DaysByExt1(i) and DaysByExt2(i) stay paired. A row is skipped when
            ' either cell is empty or has no value, which includes the grid's blank new-row line.
            For i As Integer = 0 To dgvExt.Rows.Count - 1
                If dgvExt.Rows(i).Cells("clmExt") Is Nothing = False AndAlso _
                        dgvExt.Rows(i).Cells("clmExt").Value <> "" AndAlso _
                        dgvExt.Rows(i).Cells("clmExtDays") Is Nothing = False AndAlso _
                        dgvExt.Rows(i).Cells("clmExtDays").Value <> "" Then

                    ' Each pass adds one slot and keeps the existing entries, so the new slot is
                    ' at UBound.
                    ReDim Preserve clsEnv.Fields.DaysByExt1(0 To UBound(clsEnv.Fields.DaysByExt1) + 1)
                    ReDim Preserve clsEnv.Fields.DaysByExt2(0 To UBound(clsEnv.Fields.DaysByExt2) + 1)
                    Dim ext As String = dgvExt.Rows(i).Cells("clmExt").Value.ToString
                    ' The number from Val is stored as text, so "7.5" stays "7.5" and "abc"
                    ' becomes "0".
                    Dim day As String = Val(dgvExt.Rows(i).Cells("clmExtDays").Value)

                    ' Any leading dots are stripped and exactly one is added, so "txt", ".txt" and
                    ' "..txt" all become ".txt".
                    ext = "." & ext.TrimStart("."c)  '頭に「.」付ける
                    clsEnv.Fields.DaysByExt1(UBound(clsEnv.Fields.DaysByExt1)) = ext
                    clsEnv.Fields.DaysByExt2(UBound(clsEnv.Fields.DaysByExt2)) = day
                End If
            Next

            '***フォルダごとの削除経過日数
            ReDim clsEnv.Fields.DaysByFol1(-1)
            ReDim clsEnv.Fields.DaysByFol2(-1)
            ' Same pairing rule as the extension loop; folder text is stored as typed, with no dot
            ' handling.
            For i As Integer = 0 To dgvFol.Rows.Count - 1
                If dgvFol.Rows(i).Cells("clmFol") Is Nothing = False AndAlso _
                        dgvFol.Rows(i).Cells("clmFol").Value <> "" AndAlso _
                        dgvFol.Rows(i).Cells("clmFolDays") Is Nothing = False AndAlso _
                        dgvFol.Rows(i).Cells("clmFolDays").Value <> "" Then

                    ReDim Preserve clsEnv.Fields.DaysByFol1(0 To UBound(clsEnv.Fields.DaysByFol1) + 1)
                    ReDim Preserve clsEnv.Fields.DaysByFol2(0 To UBound(clsEnv.Fields.DaysByFol2) + 1)
                    Dim fol As String = dgvFol.Rows(i).Cells("clmFol").Value.ToString
                    Dim day As String = Val(dgvFol.Rows(i).Cells("clmFolDays").Value)

                    clsEnv.Fields.DaysByFol1(UBound(clsEnv.Fields.DaysByFol1)) = fol
                    clsEnv.Fields.DaysByFol2(UBound(clsEnv.Fields.DaysByFol2)) = day
                End If
            Next

            ' Saving before redrawing makes the grids show what was stored, with skipped rows gone
            ' and extensions dotted.
            clsEnv.serialize()
            DspDgv()

            MessageBox.Show("SUCCESS!!           ", ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            SystemError(traceCla & "." & methodNm, ex)
        End Try
    End Sub
    Private Sub DspDgv()
        ' Only element 1 is filled, with digits and a dot; element 0 stays Nothing. The same array
        ' is handed to both grids.
        Dim clmChars(1) As String
        clmChars(1) = "1234567890."
        dgvExt.ColumnChars = clmChars
        dgvFol.ColumnChars = clmChars

        txtDefDays.Text = "" & clsEnv.Fields.DaysDefault
        ' Formatting with "0.0" turns 3 into "3.0". If the text matches no list item,
        ' SelectedIndex is -1 and the next line picks the first item.
        cmbRandomMax.Text = clsEnv.Fields.RmaxDefault.ToString("0.0")
        If cmbRandomMax.SelectedIndex < 0 Then cmbRandomMax.SelectedIndex = 0

        dgvExt.Rows.Clear()
        ' UBound -1 means no entries. Otherwise Rows.Add(n) adds n rows in one call, e.g. 3
        ' entries give rows 0 to 2, which the loop fills; concatenating with "" turns Nothing into
        ' an empty cell.
        If UBound(clsEnv.Fields.DaysByExt1) >= 0 Then
            dgvExt.Rows.Add(UBound(clsEnv.Fields.DaysByExt1) + 1)
            For i As Integer = 0 To UBound(clsEnv.Fields.DaysByExt1)
                dgvExt.Rows(i).Cells("clmExt").Value = "" & clsEnv.Fields.DaysByExt1(i)
                dgvExt.Rows(i).Cells("clmExtDays").Value = "" & clsEnv.Fields.DaysByExt2(i)
            Next
        End If

        dgvFol.Rows.Clear()
        ' The folder grid is rebuilt the same way from the paired DaysByFol arrays.
        If UBound(clsEnv.Fields.DaysByFol1) >= 0 Then
            dgvFol.Rows.Add(UBound(clsEnv.Fields.DaysByFol1) + 1)
            For i As Integer = 0 To UBound(clsEnv.Fields.DaysByFol1)
                dgvFol.Rows(i).Cells("clmFol").Value = "" & clsEnv.Fields.DaysByFol1(i)
                dgvFol.Rows(i).Cells("clmFolDays").Value = "" & clsEnv.Fields.DaysByFol2(i)
            Next
        End If
    End Sub
#End Region

#Region "コマンドメニュー"
    Private Sub stsHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles stsHelp.Click
        Dim traceCla As String
        Dim methodNm As String
        Dim stackTrace As New StackTrace(False) '自ﾒｿｯﾄﾞ名(ｸﾗｽ名も)取得
        traceCla = stackTrace.GetFrame(0).GetMethod().ReflectedType.FullName()
        methodNm = stackTrace.GetFrame(0).GetMethod().Name

        Try
            ' Opens the Help menu's drop-down when the item itself is clicked.
            stsHelp.ShowDropDown()
        Catch ex As Exception
            SystemError(traceCla & "." & methodNm, ex)
        End Try
    End Sub
    Private Sub stsVersion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles stsVersion.Click
        Try
            ' Processes pending window messages before the blocking version box is shown.
            Application.DoEvents()
            Dim verInfo As Diagnostics.FileVersionInfo
            ' The version text is the FileVersion of the running assembly's file.
            verInfo = Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            MessageBox.Show("NonRccDel Ver." & verInfo.FileVersion & vbCrLf & vbCrLf & "Copyright (C) 2010 RalroLin All Rights Reserved.   " _
                            , ProgTitle)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub stsWebPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles stsWebPage.Click
        Try
            Application.DoEvents()
            ' Opens the address with the system's default handler.
            Process.Start("http://homepage.example/tools/")
        Catch ex As Exception
        End Try
    End Sub
    Private Sub stsManTask_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles stsManTask.Click
        Try
            Application.DoEvents()
            ' The page sits in Man\ under the program folder, whatever the working directory.
            Process.Start(System.AppDomain.CurrentDomain.BaseDirectory & "Man\task.html")
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "デフォルトの削除対象経過日数"
    Private Sub txtDefDays_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDefDays.KeyPress
        ' Only digits (codes 48 to 57), the dot (46) and Backspace (8) get through. Any other key
        ' is marked handled, so it never reaches the box. Text pasted in does not raise KeyPress
        ' and so is not filtered here.
        If (Asc(e.KeyChar) >= 48 AndAlso Asc(e.KeyChar) <= 57) Or Asc(e.KeyChar) = 46 Or Asc(e.KeyChar) = 8 Then
        Else
            e.Handled = True
        End If
    End Sub
#End Region

#Region "タイマ設定"
    Private Sub btnTimerSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTimerSet.Click
        Dim traceCla As String
        Dim methodNm As String
        Dim stackTrace As New StackTrace(False) '自ﾒｿｯﾄﾞ名(ｸﾗｽ名も)取得
        traceCla = stackTrace.GetFrame(0).GetMethod().ReflectedType.FullName()
        methodNm = stackTrace.GetFrame(0).GetMethod().Name

        Try
        Catch ex As Exception
            SystemError(traceCla & "." & methodNm, ex)
        End Try
    End Sub
#End Region

#Region "エラー処理"
    ''' <summary>
    ''' The short form always passes True as dsp.
    ''' </summary>
    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As System.Exception)
        SystemError(funcnm, ex, True)
    End Sub
    ''' <summary>
    ''' The inner Try keeps a failure in logging or in the message box from escaping the Catch
    ''' blocks of the handlers that call this.
    ''' </summary>
    Private Shared Sub SystemError(ByVal funcnm As String, ByVal ex As System.Exception, ByVal dsp As Boolean)
        Try
            WriteTraceLog("System Error:" & funcnm, ex)
            MessageBox.Show("<System Error>" & vbCrLf & funcnm & "  " & vbCrLf & vbCrLf & ex.Message, ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex2 As Exception
        End Try
    End Sub
#End Region
End Class
