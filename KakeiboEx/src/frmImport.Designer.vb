<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImport
    Inherits System.Windows.Forms.Form

    'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImport))
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtCsvPath = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdFileDialog = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtParseRes = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.chkIsHeadFirstLine = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.cmdParse = New System.Windows.Forms.Button
        Me.cmdImport = New System.Windows.Forms.Button
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.Label8 = New System.Windows.Forms.Label
        Me.cmbKouza = New System.Windows.Forms.ComboBox
        Me.pgbImport = New System.Windows.Forms.ProgressBar
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtImportRes = New System.Windows.Forms.TextBox
        Me.dgvNewlyHimoku = New KakeiboEx.clsDataGridViewEx
        Me.dgvColSet = New KakeiboEx.clsDataGridViewEx
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvNewlyHimoku, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvColSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.HotTrack
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(12, 91)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(600, 24)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "手順２　ファイルを選択して分析"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCsvPath
        '
        Me.txtCsvPath.Location = New System.Drawing.Point(71, 124)
        Me.txtCsvPath.Name = "txtCsvPath"
        Me.txtCsvPath.Size = New System.Drawing.Size(432, 19)
        Me.txtCsvPath.TabIndex = 13
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 124)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 12)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "CSV"
        '
        'cmdFileDialog
        '
        Me.cmdFileDialog.Location = New System.Drawing.Point(509, 124)
        Me.cmdFileDialog.Name = "cmdFileDialog"
        Me.cmdFileDialog.Size = New System.Drawing.Size(65, 26)
        Me.cmdFileDialog.TabIndex = 14
        Me.cmdFileDialog.Text = "参照"
        Me.cmdFileDialog.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 193)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "分析結果"
        '
        'txtParseRes
        '
        Me.txtParseRes.Location = New System.Drawing.Point(14, 208)
        Me.txtParseRes.Multiline = True
        Me.txtParseRes.Name = "txtParseRes"
        Me.txtParseRes.ReadOnly = True
        Me.txtParseRes.Size = New System.Drawing.Size(432, 37)
        Me.txtParseRes.TabIndex = 17
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.HotTrack
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(12, 262)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(600, 24)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "手順３　対応する列を指定"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 295)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(185, 12)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "対応するCSVの列を指定してください。"
        '
        'chkIsHeadFirstLine
        '
        Me.chkIsHeadFirstLine.AutoSize = True
        Me.chkIsHeadFirstLine.Location = New System.Drawing.Point(40, 321)
        Me.chkIsHeadFirstLine.Name = "chkIsHeadFirstLine"
        Me.chkIsHeadFirstLine.Size = New System.Drawing.Size(123, 16)
        Me.chkIsHeadFirstLine.TabIndex = 23
        Me.chkIsHeadFirstLine.Text = "1行目を見出しとする"
        Me.chkIsHeadFirstLine.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(344, 295)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(210, 12)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "新しく追加される費目の設定をしてください。"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.HotTrack
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label7.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(12, 495)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(600, 24)
        Me.Label7.TabIndex = 31
        Me.Label7.Text = "手順４　取り込み実行"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdParse
        '
        Me.cmdParse.Location = New System.Drawing.Point(12, 149)
        Me.cmdParse.Name = "cmdParse"
        Me.cmdParse.Size = New System.Drawing.Size(78, 26)
        Me.cmdParse.TabIndex = 15
        Me.cmdParse.Text = "分析開始"
        Me.cmdParse.UseVisualStyleBackColor = True
        '
        'cmdImport
        '
        Me.cmdImport.Location = New System.Drawing.Point(14, 535)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(78, 26)
        Me.cmdImport.TabIndex = 32
        Me.cmdImport.Text = "取込開始"
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(346, 315)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowTemplate.Height = 21
        Me.DataGridView1.Size = New System.Drawing.Size(208, 127)
        Me.DataGridView1.TabIndex = 35
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.HotTrack
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label8.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(12, 9)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(600, 24)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "手順1　取込先口座の指定"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbKouza
        '
        Me.cmbKouza.FormattingEnabled = True
        Me.cmbKouza.Location = New System.Drawing.Point(55, 47)
        Me.cmbKouza.Name = "cmbKouza"
        Me.cmbKouza.Size = New System.Drawing.Size(162, 20)
        Me.cmbKouza.TabIndex = 3
        '
        'pgbImport
        '
        Me.pgbImport.Location = New System.Drawing.Point(158, 535)
        Me.pgbImport.Name = "pgbImport"
        Me.pgbImport.Size = New System.Drawing.Size(154, 26)
        Me.pgbImport.TabIndex = 33
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 50)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(29, 12)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "口座"
        '
        'txtImportRes
        '
        Me.txtImportRes.Location = New System.Drawing.Point(14, 567)
        Me.txtImportRes.Multiline = True
        Me.txtImportRes.Name = "txtImportRes"
        Me.txtImportRes.ReadOnly = True
        Me.txtImportRes.Size = New System.Drawing.Size(579, 63)
        Me.txtImportRes.TabIndex = 34
        '
        'dgvNewlyHimoku
        '
        Me.dgvNewlyHimoku.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvNewlyHimoku.Location = New System.Drawing.Point(346, 353)
        Me.dgvNewlyHimoku.Name = "dgvNewlyHimoku"
        Me.dgvNewlyHimoku.RowTemplate.Height = 21
        Me.dgvNewlyHimoku.Size = New System.Drawing.Size(247, 127)
        Me.dgvNewlyHimoku.TabIndex = 26
        '
        'dgvColSet
        '
        Me.dgvColSet.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvColSet.Location = New System.Drawing.Point(14, 353)
        Me.dgvColSet.Name = "dgvColSet"
        Me.dgvColSet.RowTemplate.Height = 21
        Me.dgvColSet.Size = New System.Drawing.Size(248, 127)
        Me.dgvColSet.TabIndex = 24
        '
        'frmImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 642)
        Me.Controls.Add(Me.txtImportRes)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.pgbImport)
        Me.Controls.Add(Me.cmbKouza)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.cmdParse)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.dgvNewlyHimoku)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.dgvColSet)
        Me.Controls.Add(Me.chkIsHeadFirstLine)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtParseRes)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdFileDialog)
        Me.Controls.Add(Me.txtCsvPath)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label5)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmImport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "CSVインポート"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvNewlyHimoku, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvColSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCsvPath As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdFileDialog As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtParseRes As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkIsHeadFirstLine As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmdParse As System.Windows.Forms.Button
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents dgvColSet As KakeiboEx.clsDataGridViewEx
    Friend WithEvents dgvNewlyHimoku As KakeiboEx.clsDataGridViewEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmbKouza As System.Windows.Forms.ComboBox
    Friend WithEvents pgbImport As System.Windows.Forms.ProgressBar
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtImportRes As System.Windows.Forms.TextBox
End Class
