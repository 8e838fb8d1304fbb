<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckMassPropertyFrom
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCsv = New VelvoVo.ButtonEx()
        Me.btnExec = New VelvoVo.ButtonEx()
        Me.btnClose = New VelvoVo.ButtonEx()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ファイル名 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.フォルダ = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.コンフィギュレーション = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.密度 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.質量 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.体積 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.表面積 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chkSubFolder = New VelvoVo.CheckBoxEx()
        Me.Button_GetFolder = New VelvoVo.ButtonEx()
        Me.txbFolderPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New VelvoVo.LabelEx()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.btnStop = New VelvoVo.ButtonEx()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCsv
        '
        Me.btnCsv.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.btnCsv.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCsv.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCsv.Location = New System.Drawing.Point(15, 390)
        Me.btnCsv.Name = "btnCsv"
        Me.btnCsv.Size = New System.Drawing.Size(165, 30)
        Me.btnCsv.TabIndex = 5
        Me.btnCsv.Text = "質量特性全項目CSV出力"
        Me.btnCsv.UseVisualStyleBackColor = True
        '
        'btnExec
        '
        Me.btnExec.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.btnExec.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExec.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnExec.Location = New System.Drawing.Point(553, 43)
        Me.btnExec.Name = "btnExec"
        Me.btnExec.Size = New System.Drawing.Size(100, 30)
        Me.btnExec.TabIndex = 3
        Me.btnExec.Text = "実行"
        Me.btnExec.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClose.Location = New System.Drawing.Point(554, 390)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 30)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "閉じる"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ファイル名, Me.フォルダ, Me.コンフィギュレーション, Me.密度, Me.質量, Me.体積, Me.表面積})
        Me.ListView1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(15, 79)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(639, 305)
        Me.ListView1.TabIndex = 4
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ファイル名
        '
        Me.ファイル名.Text = "ファイル名"
        Me.ファイル名.Width = 117
        '
        'フォルダ
        '
        Me.フォルダ.Text = "フォルダ"
        Me.フォルダ.Width = 128
        '
        'コンフィギュレーション
        '
        Me.コンフィギュレーション.Text = "コンフィギュレーション"
        Me.コンフィギュレーション.Width = 92
        '
        '密度
        '
        Me.密度.Text = "密度"
        Me.密度.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.密度.Width = 76
        '
        '質量
        '
        Me.質量.Text = "質量"
        Me.質量.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.質量.Width = 68
        '
        '体積
        '
        Me.体積.Text = "体積"
        Me.体積.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.体積.Width = 59
        '
        '表面積
        '
        Me.表面積.Text = "表面積"
        Me.表面積.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.表面積.Width = 68
        '
        'chkSubFolder
        '
        Me.chkSubFolder.AutoSize = True
        Me.chkSubFolder.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkSubFolder.Location = New System.Drawing.Point(91, 48)
        Me.chkSubFolder.Name = "chkSubFolder"
        Me.chkSubFolder.Size = New System.Drawing.Size(121, 21)
        Me.chkSubFolder.TabIndex = 2
        Me.chkSubFolder.Text = "サブフォルダを含む"
        Me.chkSubFolder.UseVisualStyleBackColor = True
        '
        'Button_GetFolder
        '
        Me.Button_GetFolder.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.Button_GetFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_GetFolder.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button_GetFolder.Location = New System.Drawing.Point(626, 14)
        Me.Button_GetFolder.Name = "Button_GetFolder"
        Me.Button_GetFolder.Size = New System.Drawing.Size(28, 23)
        Me.Button_GetFolder.TabIndex = 1
        Me.Button_GetFolder.Text = "..."
        Me.Button_GetFolder.UseVisualStyleBackColor = True
        '
        'txbFolderPath
        '
        Me.txbFolderPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txbFolderPath.Enabled = False
        Me.txbFolderPath.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txbFolderPath.Location = New System.Drawing.Point(91, 12)
        Me.txbFolderPath.Name = "txbFolderPath"
        Me.txbFolderPath.Size = New System.Drawing.Size(529, 25)
        Me.txbFolderPath.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 17)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "対象フォルダ"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProgressBar1, Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 427)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(665, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 29
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(200, 16)
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(23, 17)
        Me.ToolStripStatusLabel1.Text = "0%"
        '
        'btnStop
        '
        Me.btnStop.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStop.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnStop.Location = New System.Drawing.Point(448, 390)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(100, 30)
        Me.btnStop.TabIndex = 6
        Me.btnStop.Text = "中止"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'BackgroundWorker1
        '
        '
        'CheckMassPropertyFrom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(665, 449)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.btnCsv)
        Me.Controls.Add(Me.btnExec)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.chkSubFolder)
        Me.Controls.Add(Me.Button_GetFolder)
        Me.Controls.Add(Me.txbFolderPath)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CheckMassPropertyFrom"
        Me.ShowIcon = False
        Me.Text = "質量特性確認ツール"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCsv As System.Windows.Forms.Button
    Friend WithEvents btnExec As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ファイル名 As System.Windows.Forms.ColumnHeader
    Friend WithEvents フォルダ As System.Windows.Forms.ColumnHeader
    Friend WithEvents コンフィギュレーション As System.Windows.Forms.ColumnHeader
    Friend WithEvents 密度 As System.Windows.Forms.ColumnHeader
    Friend WithEvents 質量 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkSubFolder As System.Windows.Forms.CheckBox
    Friend WithEvents Button_GetFolder As System.Windows.Forms.Button
    Friend WithEvents txbFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents 体積 As System.Windows.Forms.ColumnHeader
    Friend WithEvents 表面積 As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
End Class
