<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnSet = New System.Windows.Forms.Button
        Me.btnTimerSet = New System.Windows.Forms.Button
        Me.cmbTimerTan = New System.Windows.Forms.ComboBox
        Me.cmbTimerNum = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.stsHelp = New System.Windows.Forms.ToolStripDropDownButton
        Me.stsVersion = New System.Windows.Forms.ToolStripMenuItem
        Me.stsWebPage = New System.Windows.Forms.ToolStripMenuItem
        Me.stsManTask = New System.Windows.Forms.ToolStripMenuItem
        Me.txtDefDays = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbRandomMax = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.dgvFol = New NonRccEnv.DataGridViewPlus
        Me.clmFol = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmFolDays = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgvExt = New NonRccEnv.DataGridViewPlus
        Me.clmExt = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.clmExtDays = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Panel1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.dgvFol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvExt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnSet
        '
        Me.btnSet.Location = New System.Drawing.Point(12, 280)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(551, 24)
        Me.btnSet.TabIndex = 4
        Me.btnSet.Text = "SET"
        Me.btnSet.UseVisualStyleBackColor = True
        '
        'btnTimerSet
        '
        Me.btnTimerSet.Location = New System.Drawing.Point(487, -1)
        Me.btnTimerSet.Name = "btnTimerSet"
        Me.btnTimerSet.Size = New System.Drawing.Size(51, 51)
        Me.btnTimerSet.TabIndex = 6
        Me.btnTimerSet.Text = "TIMER SET"
        Me.btnTimerSet.UseVisualStyleBackColor = True
        Me.btnTimerSet.Visible = False
        '
        'cmbTimerTan
        '
        Me.cmbTimerTan.FormattingEnabled = True
        Me.cmbTimerTan.Items.AddRange(New Object() {"時間(HOUR)", " 日 (DAY)"})
        Me.cmbTimerTan.Location = New System.Drawing.Point(104, 21)
        Me.cmbTimerTan.Name = "cmbTimerTan"
        Me.cmbTimerTan.Size = New System.Drawing.Size(90, 20)
        Me.cmbTimerTan.TabIndex = 4
        '
        'cmbTimerNum
        '
        Me.cmbTimerNum.FormattingEnabled = True
        Me.cmbTimerNum.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31", "32", "33", "34", "35", "36", "37", "38", "39", "40", "41", "42", "43", "44", "45", "46", "47", "48", "49", "50"})
        Me.cmbTimerNum.Location = New System.Drawing.Point(8, 21)
        Me.cmbTimerNum.Name = "cmbTimerNum"
        Me.cmbTimerNum.Size = New System.Drawing.Size(90, 20)
        Me.cmbTimerNum.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(200, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(281, 12)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "に１回(ONCE) NonRccDel.exe を実行(EXECUTE)する"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(305, 12)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "タイマ スケジューラの設定(SETTING TIMER SCHEDULER)"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.cmbTimerNum)
        Me.Panel1.Controls.Add(Me.cmbTimerTan)
        Me.Panel1.Controls.Add(Me.btnTimerSet)
        Me.Panel1.Location = New System.Drawing.Point(569, 56)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(551, 52)
        Me.Panel1.TabIndex = 7
        Me.Panel1.Visible = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stsHelp})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 310)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(576, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'stsHelp
        '
        Me.stsHelp.AutoSize = False
        Me.stsHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.stsHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stsVersion, Me.stsWebPage, Me.stsManTask})
        Me.stsHelp.Image = CType(resources.GetObject("stsHelp.Image"), System.Drawing.Image)
        Me.stsHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.stsHelp.Name = "stsHelp"
        Me.stsHelp.Size = New System.Drawing.Size(570, 20)
        Me.stsHelp.Text = "ヘルプ"
        '
        'stsVersion
        '
        Me.stsVersion.Name = "stsVersion"
        Me.stsVersion.Size = New System.Drawing.Size(286, 22)
        Me.stsVersion.Text = "バージョン情報..."
        '
        'stsWebPage
        '
        Me.stsWebPage.Name = "stsWebPage"
        Me.stsWebPage.Size = New System.Drawing.Size(286, 22)
        Me.stsWebPage.Text = "RalroLin Web ページ(最新バージョン等)"
        '
        'stsManTask
        '
        Me.stsManTask.Name = "stsManTask"
        Me.stsManTask.Size = New System.Drawing.Size(286, 22)
        Me.stsManTask.Text = "タスク スケジュールの設定方法(XP版)"
        '
        'txtDefDays
        '
        Me.txtDefDays.Location = New System.Drawing.Point(301, 11)
        Me.txtDefDays.Name = "txtDefDays"
        Me.txtDefDays.Size = New System.Drawing.Size(66, 19)
        Me.txtDefDays.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(269, 12)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "デフォルトの削除対象経過日数  (DEFAULT DAYS)"
        '
        'cmbRandomMax
        '
        Me.cmbRandomMax.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRandomMax.FormattingEnabled = True
        Me.cmbRandomMax.Items.AddRange(New Object() {"0", "0.1", "0.3", "0.5", "0.7", "1.0", "3.0", "5.0", "7.0", "10.0", "30.0", "50.0", "70.0", "100.0"})
        Me.cmbRandomMax.Location = New System.Drawing.Point(301, 33)
        Me.cmbRandomMax.Name = "cmbRandomMax"
        Me.cmbRandomMax.Size = New System.Drawing.Size(66, 20)
        Me.cmbRandomMax.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 37)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(281, 12)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "削除前に乱数を上書きするサイズ(OVERWRITE SIZE)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(371, 38)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 12)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Mbyte"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 55)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(449, 12)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "(注意)乱数を上書きすると復元が難しくなりますが、処理に処理が遅くなります。"
        '
        'dgvFol
        '
        Me.dgvFol.AllowUserToResizeRows = False
        Me.dgvFol.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFol.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmFol, Me.clmFolDays})
        Me.dgvFol.Location = New System.Drawing.Point(12, 74)
        Me.dgvFol.Name = "dgvFol"
        Me.dgvFol.RowTemplate.Height = 21
        Me.dgvFol.Size = New System.Drawing.Size(551, 97)
        Me.dgvFol.TabIndex = 2
        '
        'clmFol
        '
        Me.clmFol.HeaderText = "削除元フォルダ(FOLDER) <例>C:\TEMP"
        Me.clmFol.Name = "clmFol"
        Me.clmFol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmFol.Width = 290
        '
        'clmFolDays
        '
        Me.clmFolDays.HeaderText = "削除対象経過日数(DAYS) <例>7"
        Me.clmFolDays.Name = "clmFolDays"
        Me.clmFolDays.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmFolDays.Width = 200
        '
        'dgvExt
        '
        Me.dgvExt.AllowUserToResizeRows = False
        Me.dgvExt.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvExt.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmExt, Me.clmExtDays})
        Me.dgvExt.Location = New System.Drawing.Point(12, 177)
        Me.dgvExt.Name = "dgvExt"
        Me.dgvExt.RowTemplate.Height = 21
        Me.dgvExt.Size = New System.Drawing.Size(551, 97)
        Me.dgvExt.TabIndex = 3
        '
        'clmExt
        '
        Me.clmExt.HeaderText = "拡張子(EXTENSION) <例>.tmp"
        Me.clmExt.Name = "clmExt"
        Me.clmExt.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmExt.Width = 290
        '
        'clmExtDays
        '
        Me.clmExtDays.HeaderText = "削除対象経過日数(DAYS) <例>7"
        Me.clmExtDays.Name = "clmExtDays"
        Me.clmExtDays.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmExtDays.Width = 200
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(576, 332)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbRandomMax)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtDefDays)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.dgvFol)
        Me.Controls.Add(Me.btnSet)
        Me.Controls.Add(Me.dgvExt)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NonRccDel SETTINGS"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.dgvFol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvExt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvExt As NonRccEnv.DataGridViewPlus
    Friend WithEvents dgvFol As NonRccEnv.DataGridViewPlus
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents btnTimerSet As System.Windows.Forms.Button
    Friend WithEvents cmbTimerTan As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTimerNum As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents stsHelp As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents stsVersion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents stsWebPage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents stsManTask As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtDefDays As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents clmFol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmFolDays As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmExt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmExtDays As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmbRandomMax As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
