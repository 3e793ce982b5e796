<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTorihikiDetail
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTorihikiDetail))
        Me.lblDataKind = New System.Windows.Forms.Label()
        Me.cmbDataKind = New System.Windows.Forms.ComboBox()
        Me.lblShiharaiDate = New System.Windows.Forms.Label()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdSeqMin = New System.Windows.Forms.Button()
        Me.cmdSeqPlus = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.stbMessage1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stbProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.stbMessage3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.txtWhereTekiyou = New System.Windows.Forms.TextBox()
        Me.lblWhereTekiyou = New System.Windows.Forms.Label()
        Me.cmbWhereHimoku = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblWhereShiharaiFT = New System.Windows.Forms.Label()
        Me.lblWhereShiharaiDate = New System.Windows.Forms.Label()
        Me.cmbWhereKouza = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmdUpHimoku = New System.Windows.Forms.Button()
        Me.cmbUpHimoku = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.dtpShiharaiDate = New System.Windows.Forms.DateTimePicker()
        Me.lblWhereShiharaiDateComm = New System.Windows.Forms.Label()
        Me.dtpWhereShiharaiDateTo = New KakeiboEx.clsDbDateTimePicker()
        Me.dtpWhereShiharaiDateFrom = New KakeiboEx.clsDbDateTimePicker()
        Me.dgvTorihikiMeisai = New KakeiboEx.clsDataGridViewEx()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.dgvTorihikiMeisai, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblDataKind
        '
        Me.lblDataKind.AutoSize = True
        Me.lblDataKind.Location = New System.Drawing.Point(20, 206)
        Me.lblDataKind.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblDataKind.Name = "lblDataKind"
        Me.lblDataKind.Size = New System.Drawing.Size(86, 18)
        Me.lblDataKind.TabIndex = 21
        Me.lblDataKind.Text = "データ種別"
        '
        'cmbDataKind
        '
        Me.cmbDataKind.FormattingEnabled = True
        Me.cmbDataKind.Location = New System.Drawing.Point(125, 203)
        Me.cmbDataKind.Margin = New System.Windows.Forms.Padding(5)
        Me.cmbDataKind.Name = "cmbDataKind"
        Me.cmbDataKind.Size = New System.Drawing.Size(150, 26)
        Me.cmbDataKind.TabIndex = 22
        '
        'lblShiharaiDate
        '
        Me.lblShiharaiDate.AutoSize = True
        Me.lblShiharaiDate.Location = New System.Drawing.Point(306, 206)
        Me.lblShiharaiDate.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblShiharaiDate.Name = "lblShiharaiDate"
        Me.lblShiharaiDate.Size = New System.Drawing.Size(80, 18)
        Me.lblShiharaiDate.TabIndex = 23
        Me.lblShiharaiDate.Text = "支払日付"
        '
        'cmdNew
        '
        Me.cmdNew.Location = New System.Drawing.Point(24, 291)
        Me.cmdNew.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(109, 38)
        Me.cmdNew.TabIndex = 30
        Me.cmdNew.Text = "新規(&N)"
        Me.cmdNew.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(141, 291)
        Me.cmdDelete.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(109, 38)
        Me.cmdDelete.TabIndex = 31
        Me.cmdDelete.Text = "削除(&D)"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdSeqMin
        '
        Me.cmdSeqMin.Location = New System.Drawing.Point(267, 290)
        Me.cmdSeqMin.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdSeqMin.Name = "cmdSeqMin"
        Me.cmdSeqMin.Size = New System.Drawing.Size(54, 38)
        Me.cmdSeqMin.TabIndex = 32
        Me.cmdSeqMin.Text = "↑"
        Me.cmdSeqMin.UseVisualStyleBackColor = True
        '
        'cmdSeqPlus
        '
        Me.cmdSeqPlus.Location = New System.Drawing.Point(324, 290)
        Me.cmdSeqPlus.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdSeqPlus.Name = "cmdSeqPlus"
        Me.cmdSeqPlus.Size = New System.Drawing.Size(54, 38)
        Me.cmdSeqPlus.TabIndex = 33
        Me.cmdSeqPlus.Text = "↓"
        Me.cmdSeqPlus.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(220, 493)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(134, 38)
        Me.cmdCancel.TabIndex = 41
        Me.cmdCancel.Text = "キャンセル(&C)"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stbMessage1, Me.stbProgress, Me.stbMessage3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 632)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 24, 0)
        Me.StatusStrip1.Size = New System.Drawing.Size(1449, 31)
        Me.StatusStrip1.TabIndex = 50
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'stbMessage1
        '
        Me.stbMessage1.AutoSize = False
        Me.stbMessage1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.stbMessage1.Name = "stbMessage1"
        Me.stbMessage1.Size = New System.Drawing.Size(450, 26)
        Me.stbMessage1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'stbProgress
        '
        Me.stbProgress.Name = "stbProgress"
        Me.stbProgress.Size = New System.Drawing.Size(166, 25)
        '
        'stbMessage3
        '
        Me.stbMessage3.AutoSize = False
        Me.stbMessage3.Name = "stbMessage3"
        Me.stbMessage3.Size = New System.Drawing.Size(500, 26)
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(23, 493)
        Me.cmdOk.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(185, 38)
        Me.cmdOk.TabIndex = 40
        Me.cmdOk.Text = "適用して閉じる(&M)"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdSearch
        '
        Me.cmdSearch.Location = New System.Drawing.Point(1025, 119)
        Me.cmdSearch.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(130, 38)
        Me.cmdSearch.TabIndex = 15
        Me.cmdSearch.Text = "検索(&S)"
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'txtWhereTekiyou
        '
        Me.txtWhereTekiyou.Location = New System.Drawing.Point(461, 118)
        Me.txtWhereTekiyou.Margin = New System.Windows.Forms.Padding(5)
        Me.txtWhereTekiyou.Name = "txtWhereTekiyou"
        Me.txtWhereTekiyou.Size = New System.Drawing.Size(255, 25)
        Me.txtWhereTekiyou.TabIndex = 12
        '
        'lblWhereTekiyou
        '
        Me.lblWhereTekiyou.AutoSize = True
        Me.lblWhereTekiyou.Location = New System.Drawing.Point(404, 123)
        Me.lblWhereTekiyou.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblWhereTekiyou.Name = "lblWhereTekiyou"
        Me.lblWhereTekiyou.Size = New System.Drawing.Size(44, 18)
        Me.lblWhereTekiyou.TabIndex = 10
        Me.lblWhereTekiyou.Text = "摘要"
        '
        'cmbWhereHimoku
        '
        Me.cmbWhereHimoku.FormattingEnabled = True
        Me.cmbWhereHimoku.Location = New System.Drawing.Point(79, 119)
        Me.cmbWhereHimoku.Margin = New System.Windows.Forms.Padding(5)
        Me.cmbWhereHimoku.Name = "cmbWhereHimoku"
        Me.cmbWhereHimoku.Size = New System.Drawing.Size(249, 26)
        Me.cmbWhereHimoku.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(20, 123)
        Me.Label6.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(44, 18)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "費目"
        '
        'lblWhereShiharaiFT
        '
        Me.lblWhereShiharaiFT.AutoSize = True
        Me.lblWhereShiharaiFT.Location = New System.Drawing.Point(719, 71)
        Me.lblWhereShiharaiFT.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblWhereShiharaiFT.Name = "lblWhereShiharaiFT"
        Me.lblWhereShiharaiFT.Size = New System.Drawing.Size(26, 18)
        Me.lblWhereShiharaiFT.TabIndex = 6
        Me.lblWhereShiharaiFT.Text = "～"
        '
        'lblWhereShiharaiDate
        '
        Me.lblWhereShiharaiDate.AutoSize = True
        Me.lblWhereShiharaiDate.Location = New System.Drawing.Point(400, 71)
        Me.lblWhereShiharaiDate.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblWhereShiharaiDate.Name = "lblWhereShiharaiDate"
        Me.lblWhereShiharaiDate.Size = New System.Drawing.Size(80, 18)
        Me.lblWhereShiharaiDate.TabIndex = 4
        Me.lblWhereShiharaiDate.Text = "支払日付"
        '
        'cmbWhereKouza
        '
        Me.cmbWhereKouza.FormattingEnabled = True
        Me.cmbWhereKouza.Location = New System.Drawing.Point(79, 71)
        Me.cmbWhereKouza.Margin = New System.Windows.Forms.Padding(5)
        Me.cmbWhereKouza.Name = "cmbWhereKouza"
        Me.cmbWhereKouza.Size = New System.Drawing.Size(249, 26)
        Me.cmbWhereKouza.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 74)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 18)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "口座"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmdUpHimoku)
        Me.GroupBox3.Controls.Add(Me.cmbUpHimoku)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Location = New System.Drawing.Point(595, 203)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(5)
        Me.GroupBox3.Size = New System.Drawing.Size(560, 82)
        Me.GroupBox3.TabIndex = 25
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "費目一括更新"
        '
        'cmdUpHimoku
        '
        Me.cmdUpHimoku.Location = New System.Drawing.Point(330, 31)
        Me.cmdUpHimoku.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdUpHimoku.Name = "cmdUpHimoku"
        Me.cmdUpHimoku.Size = New System.Drawing.Size(209, 36)
        Me.cmdUpHimoku.TabIndex = 28
        Me.cmdUpHimoku.Text = "費目一括更新"
        Me.cmdUpHimoku.UseVisualStyleBackColor = True
        '
        'cmbUpHimoku
        '
        Me.cmbUpHimoku.FormattingEnabled = True
        Me.cmbUpHimoku.Location = New System.Drawing.Point(90, 36)
        Me.cmbUpHimoku.Margin = New System.Windows.Forms.Padding(5)
        Me.cmbUpHimoku.Name = "cmbUpHimoku"
        Me.cmbUpHimoku.Size = New System.Drawing.Size(228, 26)
        Me.cmbUpHimoku.TabIndex = 27
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(14, 41)
        Me.Label8.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(44, 18)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "費目"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.HotTrack
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(24, 162)
        Me.Label4.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(1139, 36)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "取引入力"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.HotTrack
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(24, 13)
        Me.Label5.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(1139, 36)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "検索"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpShiharaiDate
        '
        Me.dtpShiharaiDate.Location = New System.Drawing.Point(404, 204)
        Me.dtpShiharaiDate.Margin = New System.Windows.Forms.Padding(5)
        Me.dtpShiharaiDate.Name = "dtpShiharaiDate"
        Me.dtpShiharaiDate.Size = New System.Drawing.Size(179, 25)
        Me.dtpShiharaiDate.TabIndex = 24
        '
        'lblWhereShiharaiDateComm
        '
        Me.lblWhereShiharaiDateComm.AutoSize = True
        Me.lblWhereShiharaiDateComm.Location = New System.Drawing.Point(707, 98)
        Me.lblWhereShiharaiDateComm.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblWhereShiharaiDateComm.Name = "lblWhereShiharaiDateComm"
        Me.lblWhereShiharaiDateComm.Size = New System.Drawing.Size(449, 18)
        Me.lblWhereShiharaiDateComm.TabIndex = 8
        Me.lblWhereShiharaiDateComm.Text = "※支払日付の条件を指定する場合はチェックを付けてください。"
        '
        'dtpWhereShiharaiDateTo
        '
        Me.dtpWhereShiharaiDateTo.Location = New System.Drawing.Point(756, 67)
        Me.dtpWhereShiharaiDateTo.Margin = New System.Windows.Forms.Padding(5)
        Me.dtpWhereShiharaiDateTo.Name = "dtpWhereShiharaiDateTo"
        Me.dtpWhereShiharaiDateTo.ShowCheckBox = True
        Me.dtpWhereShiharaiDateTo.Size = New System.Drawing.Size(208, 25)
        Me.dtpWhereShiharaiDateTo.TabIndex = 7
        Me.dtpWhereShiharaiDateTo.Value = New Date(2016, 1, 1, 15, 7, 33, 568)
        '
        'dtpWhereShiharaiDateFrom
        '
        Me.dtpWhereShiharaiDateFrom.Location = New System.Drawing.Point(499, 67)
        Me.dtpWhereShiharaiDateFrom.Margin = New System.Windows.Forms.Padding(5)
        Me.dtpWhereShiharaiDateFrom.Name = "dtpWhereShiharaiDateFrom"
        Me.dtpWhereShiharaiDateFrom.ShowCheckBox = True
        Me.dtpWhereShiharaiDateFrom.Size = New System.Drawing.Size(208, 25)
        Me.dtpWhereShiharaiDateFrom.TabIndex = 5
        Me.dtpWhereShiharaiDateFrom.Value = New Date(2016, 1, 1, 14, 45, 59, 351)
        '
        'dgvTorihikiMeisai
        '
        Me.dgvTorihikiMeisai.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dgvTorihikiMeisai.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTorihikiMeisai.Location = New System.Drawing.Point(24, 336)
        Me.dgvTorihikiMeisai.Margin = New System.Windows.Forms.Padding(5)
        Me.dgvTorihikiMeisai.Name = "dgvTorihikiMeisai"
        Me.dgvTorihikiMeisai.RowTemplate.Height = 21
        Me.dgvTorihikiMeisai.Size = New System.Drawing.Size(1470, 147)
        Me.dgvTorihikiMeisai.TabIndex = 34
        '
        'frmTorihikiDetail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1449, 663)
        Me.Controls.Add(Me.lblWhereShiharaiDateComm)
        Me.Controls.Add(Me.dtpWhereShiharaiDateTo)
        Me.Controls.Add(Me.dtpWhereShiharaiDateFrom)
        Me.Controls.Add(Me.dtpShiharaiDate)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtWhereTekiyou)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.lblWhereTekiyou)
        Me.Controls.Add(Me.cmbWhereHimoku)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblDataKind)
        Me.Controls.Add(Me.lblWhereShiharaiFT)
        Me.Controls.Add(Me.cmbDataKind)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.lblWhereShiharaiDate)
        Me.Controls.Add(Me.lblShiharaiDate)
        Me.Controls.Add(Me.cmbWhereKouza)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.dgvTorihikiMeisai)
        Me.Controls.Add(Me.cmdSeqPlus)
        Me.Controls.Add(Me.cmdSeqMin)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdNew)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.Name = "frmTorihikiDetail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmTorihikiDetail"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.dgvTorihikiMeisai, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDataKind As System.Windows.Forms.Label
    Friend WithEvents cmbDataKind As System.Windows.Forms.ComboBox
    Friend WithEvents lblShiharaiDate As System.Windows.Forms.Label
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdSeqMin As System.Windows.Forms.Button
    Friend WithEvents cmdSeqPlus As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents stbMessage1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents txtWhereTekiyou As System.Windows.Forms.TextBox
    Friend WithEvents lblWhereTekiyou As System.Windows.Forms.Label
    Friend WithEvents cmbWhereHimoku As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblWhereShiharaiFT As System.Windows.Forms.Label
    Friend WithEvents lblWhereShiharaiDate As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbUpHimoku As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmbWhereKouza As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdUpHimoku As System.Windows.Forms.Button
    Friend WithEvents stbProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents stbMessage3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents dgvTorihikiMeisai As clsDataGridViewEx
    Friend WithEvents dtpShiharaiDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpWhereShiharaiDateFrom As clsDbDateTimePicker
    Friend WithEvents dtpWhereShiharaiDateTo As clsDbDateTimePicker
    Friend WithEvents lblWhereShiharaiDateComm As System.Windows.Forms.Label
End Class
