<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.lblKouza = New System.Windows.Forms.Label()
        Me.cmbKouza = New System.Windows.Forms.ComboBox()
        Me.lblShiharaibi = New System.Windows.Forms.Label()
        Me.lblShiharaibiFT = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbDataKind = New System.Windows.Forms.ComboBox()
        Me.lblDataKaind = New System.Windows.Forms.Label()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.cmdSeqPlus = New System.Windows.Forms.Button()
        Me.cmdSeqMin = New System.Windows.Forms.Button()
        Me.cmdDel = New System.Windows.Forms.Button()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenOldVerData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuDataUpName = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDataUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuEnd = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSummary = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMaserMente = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMeisai = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuChart = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuChartBalTC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuChartHimoku = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuOutData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCsvImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDgvRow = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopyInput = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmbTrans = New System.Windows.Forms.Button()
        Me.stb = New System.Windows.Forms.StatusStrip()
        Me.stbInfo1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmdReceiptFolder = New System.Windows.Forms.Button()
        Me.cmdSeqTop = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.picStatus = New System.Windows.Forms.PictureBox()
        Me.dgvTorihiki = New KakeiboEx.clsDataGridViewEx()
        Me.dtpDateTo = New KakeiboEx.clsDbDateTimePicker()
        Me.dtpDateFrom = New KakeiboEx.clsDbDateTimePicker()
        Me.GroupBox1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.cmnuDgvRow.SuspendLayout()
        Me.stb.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.picStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvTorihiki, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblKouza
        '
        Me.lblKouza.AutoSize = True
        Me.lblKouza.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblKouza.Location = New System.Drawing.Point(34, 84)
        Me.lblKouza.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblKouza.Name = "lblKouza"
        Me.lblKouza.Size = New System.Drawing.Size(58, 24)
        Me.lblKouza.TabIndex = 5
        Me.lblKouza.Text = "口座"
        '
        'cmbKouza
        '
        Me.cmbKouza.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbKouza.FormattingEnabled = True
        Me.cmbKouza.Location = New System.Drawing.Point(110, 79)
        Me.cmbKouza.Margin = New System.Windows.Forms.Padding(5)
        Me.cmbKouza.Name = "cmbKouza"
        Me.cmbKouza.Size = New System.Drawing.Size(334, 32)
        Me.cmbKouza.TabIndex = 5
        '
        'lblShiharaibi
        '
        Me.lblShiharaibi.AutoSize = True
        Me.lblShiharaibi.Location = New System.Drawing.Point(340, 31)
        Me.lblShiharaibi.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblShiharaibi.Name = "lblShiharaibi"
        Me.lblShiharaibi.Size = New System.Drawing.Size(62, 18)
        Me.lblShiharaibi.TabIndex = 13
        Me.lblShiharaibi.Text = "支払日"
        '
        'lblShiharaibiFT
        '
        Me.lblShiharaibiFT.AutoSize = True
        Me.lblShiharaibiFT.Location = New System.Drawing.Point(636, 34)
        Me.lblShiharaibiFT.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblShiharaibiFT.Name = "lblShiharaibiFT"
        Me.lblShiharaibiFT.Size = New System.Drawing.Size(26, 18)
        Me.lblShiharaibiFT.TabIndex = 15
        Me.lblShiharaibiFT.Text = "～"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.dtpDateTo)
        Me.GroupBox1.Controls.Add(Me.dtpDateFrom)
        Me.GroupBox1.Controls.Add(Me.cmbDataKind)
        Me.GroupBox1.Controls.Add(Me.lblDataKaind)
        Me.GroupBox1.Controls.Add(Me.cmdSearch)
        Me.GroupBox1.Controls.Add(Me.lblShiharaibi)
        Me.GroupBox1.Controls.Add(Me.lblShiharaibiFT)
        Me.GroupBox1.Location = New System.Drawing.Point(24, 119)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(5)
        Me.GroupBox1.Size = New System.Drawing.Size(1049, 89)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "検索条件"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(340, 60)
        Me.Label1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(449, 18)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "※支払日付の条件を指定する場合はチェックを付けてください。"
        '
        'cmbDataKind
        '
        Me.cmbDataKind.FormattingEnabled = True
        Me.cmbDataKind.Location = New System.Drawing.Point(115, 23)
        Me.cmbDataKind.Margin = New System.Windows.Forms.Padding(5)
        Me.cmbDataKind.Name = "cmbDataKind"
        Me.cmbDataKind.Size = New System.Drawing.Size(193, 26)
        Me.cmbDataKind.TabIndex = 12
        '
        'lblDataKaind
        '
        Me.lblDataKaind.AutoSize = True
        Me.lblDataKaind.Location = New System.Drawing.Point(10, 31)
        Me.lblDataKaind.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblDataKaind.Name = "lblDataKaind"
        Me.lblDataKaind.Size = New System.Drawing.Size(86, 18)
        Me.lblDataKaind.TabIndex = 11
        Me.lblDataKaind.Text = "データ種別"
        '
        'cmdSearch
        '
        Me.cmdSearch.Location = New System.Drawing.Point(896, 23)
        Me.cmdSearch.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(125, 38)
        Me.cmdSearch.TabIndex = 18
        Me.cmdSearch.Text = "検索(&S)"
        Me.cmdSearch.UseVisualStyleBackColor = True
        '
        'cmdSeqPlus
        '
        Me.cmdSeqPlus.Font = New System.Drawing.Font("MS UI Gothic", 7.0!)
        Me.cmdSeqPlus.Location = New System.Drawing.Point(20, 74)
        Me.cmdSeqPlus.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdSeqPlus.Name = "cmdSeqPlus"
        Me.cmdSeqPlus.Size = New System.Drawing.Size(96, 28)
        Me.cmdSeqPlus.TabIndex = 93
        Me.cmdSeqPlus.Text = "↓(&D)"
        Me.cmdSeqPlus.UseVisualStyleBackColor = True
        '
        'cmdSeqMin
        '
        Me.cmdSeqMin.Font = New System.Drawing.Font("MS UI Gothic", 7.0!)
        Me.cmdSeqMin.Location = New System.Drawing.Point(20, 46)
        Me.cmdSeqMin.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdSeqMin.Name = "cmdSeqMin"
        Me.cmdSeqMin.Size = New System.Drawing.Size(96, 28)
        Me.cmdSeqMin.TabIndex = 92
        Me.cmdSeqMin.Text = "↑(&U)"
        Me.cmdSeqMin.UseVisualStyleBackColor = True
        '
        'cmdDel
        '
        Me.cmdDel.Location = New System.Drawing.Point(1282, 163)
        Me.cmdDel.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(129, 41)
        Me.cmdDel.TabIndex = 80
        Me.cmdDel.Text = "削除(&C)"
        Me.cmdDel.UseVisualStyleBackColor = True
        '
        'cmdNew
        '
        Me.cmdNew.Font = New System.Drawing.Font("MS UI Gothic", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdNew.Location = New System.Drawing.Point(466, 75)
        Me.cmdNew.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(290, 41)
        Me.cmdNew.TabIndex = 6
        Me.cmdNew.Text = "支出・収入を入力(&N)"
        Me.cmdNew.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdNew.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.BackColor = System.Drawing.Color.OldLace
        Me.lblInfo.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(94, 36)
        Me.lblInfo.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(1546, 34)
        Me.lblInfo.TabIndex = 1
        '
        'MenuStrip1
        '
        Me.MenuStrip1.GripMargin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.MnuData, Me.mnuChart, Me.MnuOutData, Me.mnuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(10, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(1640, 33)
        Me.MenuStrip1.TabIndex = 33
        Me.MenuStrip1.Text = "ヘルプ"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNew, Me.mnuOpen, Me.mnuOpenOldVerData, Me.ToolStripMenuItem1, Me.MnuDataUpName, Me.mnuDataUp, Me.ToolStripMenuItem2, Me.mnuEnd})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(98, 29)
        Me.mnuFile.Text = "ファイル(&F)"
        '
        'mnuNew
        '
        Me.mnuNew.Name = "mnuNew"
        Me.mnuNew.Size = New System.Drawing.Size(346, 34)
        Me.mnuNew.Text = "新規(&N)"
        '
        'mnuOpen
        '
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.Size = New System.Drawing.Size(346, 34)
        Me.mnuOpen.Text = "開く(&O)"
        '
        'mnuOpenOldVerData
        '
        Me.mnuOpenOldVerData.Name = "mnuOpenOldVerData"
        Me.mnuOpenOldVerData.Size = New System.Drawing.Size(346, 34)
        Me.mnuOpenOldVerData.Text = "家計簿EX1.0未満のデータを開く"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(343, 6)
        '
        'MnuDataUpName
        '
        Me.MnuDataUpName.Name = "MnuDataUpName"
        Me.MnuDataUpName.Size = New System.Drawing.Size(346, 34)
        Me.MnuDataUpName.Text = "名前をつけて保存(&A)"
        '
        'mnuDataUp
        '
        Me.mnuDataUp.Name = "mnuDataUp"
        Me.mnuDataUp.Size = New System.Drawing.Size(346, 34)
        Me.mnuDataUp.Text = "上書き保存(&S)"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(343, 6)
        '
        'mnuEnd
        '
        Me.mnuEnd.Name = "mnuEnd"
        Me.mnuEnd.Size = New System.Drawing.Size(346, 34)
        Me.mnuEnd.Text = "アプリケーション終了"
        '
        'MnuData
        '
        Me.MnuData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSummary, Me.mnuMaserMente, Me.mnuMeisai})
        Me.MnuData.Name = "MnuData"
        Me.MnuData.Size = New System.Drawing.Size(91, 29)
        Me.MnuData.Text = "データ(&D)"
        '
        'mnuSummary
        '
        Me.mnuSummary.Name = "mnuSummary"
        Me.mnuSummary.Size = New System.Drawing.Size(270, 34)
        Me.mnuSummary.Text = "集計(&S)"
        '
        'mnuMaserMente
        '
        Me.mnuMaserMente.Name = "mnuMaserMente"
        Me.mnuMaserMente.Size = New System.Drawing.Size(270, 34)
        Me.mnuMaserMente.Text = "マスタメンテナンス(&M)"
        '
        'mnuMeisai
        '
        Me.mnuMeisai.Name = "mnuMeisai"
        Me.mnuMeisai.Size = New System.Drawing.Size(270, 34)
        Me.mnuMeisai.Text = "明細検索(&D)"
        '
        'mnuChart
        '
        Me.mnuChart.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuChartBalTC, Me.mnuChartHimoku})
        Me.mnuChart.Name = "mnuChart"
        Me.mnuChart.Size = New System.Drawing.Size(88, 29)
        Me.mnuChart.Text = "グラフ(&G)"
        '
        'mnuChartBalTC
        '
        Me.mnuChartBalTC.Name = "mnuChartBalTC"
        Me.mnuChartBalTC.Size = New System.Drawing.Size(270, 34)
        Me.mnuChartBalTC.Text = "残高推移(&Z)"
        '
        'mnuChartHimoku
        '
        Me.mnuChartHimoku.Name = "mnuChartHimoku"
        Me.mnuChartHimoku.Size = New System.Drawing.Size(270, 34)
        Me.mnuChartHimoku.Text = "費目別出金(&H)"
        '
        'MnuOutData
        '
        Me.MnuOutData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCsvImport})
        Me.MnuOutData.Name = "MnuOutData"
        Me.MnuOutData.Size = New System.Drawing.Size(128, 29)
        Me.MnuOutData.Text = "外部データ(&O)"
        '
        'mnuCsvImport
        '
        Me.mnuCsvImport.Name = "mnuCsvImport"
        Me.mnuCsvImport.Size = New System.Drawing.Size(270, 34)
        Me.mnuCsvImport.Text = "CSVインポート(&C)"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuManual})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(95, 29)
        Me.mnuHelp.Text = "ヘルプ(&H)"
        '
        'mnuManual
        '
        Me.mnuManual.Name = "mnuManual"
        Me.mnuManual.Size = New System.Drawing.Size(244, 34)
        Me.mnuManual.Text = "マニュアル表示(&M)"
        '
        'cmnuDgvRow
        '
        Me.cmnuDgvRow.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmnuDgvRow.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDelete, Me.mnuCopyInput})
        Me.cmnuDgvRow.Name = "cmnuDgvRow"
        Me.cmnuDgvRow.Size = New System.Drawing.Size(173, 68)
        '
        'mnuDelete
        '
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(172, 32)
        Me.mnuDelete.Text = "削除"
        '
        'mnuCopyInput
        '
        Me.mnuCopyInput.Name = "mnuCopyInput"
        Me.mnuCopyInput.Size = New System.Drawing.Size(172, 32)
        Me.mnuCopyInput.Text = "コピーを入力"
        '
        'cmbTrans
        '
        Me.cmbTrans.Location = New System.Drawing.Point(766, 75)
        Me.cmbTrans.Margin = New System.Windows.Forms.Padding(5)
        Me.cmbTrans.Name = "cmbTrans"
        Me.cmbTrans.Size = New System.Drawing.Size(172, 41)
        Me.cmbTrans.TabIndex = 7
        Me.cmbTrans.Text = "振替入力(&T)"
        Me.cmbTrans.UseVisualStyleBackColor = True
        '
        'stb
        '
        Me.stb.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.stb.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stbInfo1})
        Me.stb.Location = New System.Drawing.Point(0, 867)
        Me.stb.Name = "stb"
        Me.stb.Padding = New System.Windows.Forms.Padding(1, 0, 16, 0)
        Me.stb.Size = New System.Drawing.Size(1640, 22)
        Me.stb.TabIndex = 52
        Me.stb.Text = "StatusStrip1"
        '
        'stbInfo1
        '
        Me.stbInfo1.Name = "stbInfo1"
        Me.stbInfo1.Size = New System.Drawing.Size(0, 15)
        '
        'cmdReceiptFolder
        '
        Me.cmdReceiptFolder.Location = New System.Drawing.Point(955, 76)
        Me.cmdReceiptFolder.Name = "cmdReceiptFolder"
        Me.cmdReceiptFolder.Size = New System.Drawing.Size(118, 41)
        Me.cmdReceiptFolder.TabIndex = 8
        Me.cmdReceiptFolder.Text = "ﾚｼｰﾄﾌｫﾙﾀﾞ"
        Me.cmdReceiptFolder.UseVisualStyleBackColor = True
        '
        'cmdSeqTop
        '
        Me.cmdSeqTop.Font = New System.Drawing.Font("MS UI Gothic", 7.0!)
        Me.cmdSeqTop.Location = New System.Drawing.Point(20, 18)
        Me.cmdSeqTop.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdSeqTop.Name = "cmdSeqTop"
        Me.cmdSeqTop.Size = New System.Drawing.Size(96, 28)
        Me.cmdSeqTop.TabIndex = 91
        Me.cmdSeqTop.Text = "Topへ"
        Me.cmdSeqTop.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdSeqPlus)
        Me.GroupBox2.Controls.Add(Me.cmdSeqMin)
        Me.GroupBox2.Controls.Add(Me.cmdSeqTop)
        Me.GroupBox2.Location = New System.Drawing.Point(1413, 101)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(146, 107)
        Me.GroupBox2.TabIndex = 90
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "日付内移動"
        '
        'picStatus
        '
        Me.picStatus.Location = New System.Drawing.Point(46, 36)
        Me.picStatus.Margin = New System.Windows.Forms.Padding(5)
        Me.picStatus.Name = "picStatus"
        Me.picStatus.Size = New System.Drawing.Size(41, 37)
        Me.picStatus.TabIndex = 51
        Me.picStatus.TabStop = False
        '
        'dgvTorihiki
        '
        Me.dgvTorihiki.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dgvTorihiki.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTorihiki.Location = New System.Drawing.Point(24, 216)
        Me.dgvTorihiki.Margin = New System.Windows.Forms.Padding(5)
        Me.dgvTorihiki.Name = "dgvTorihiki"
        Me.dgvTorihiki.RowHeadersWidth = 62
        Me.dgvTorihiki.RowTemplate.Height = 21
        Me.dgvTorihiki.Size = New System.Drawing.Size(1535, 636)
        Me.dgvTorihiki.TabIndex = 50
        '
        'dtpDateTo
        '
        Me.dtpDateTo.Location = New System.Drawing.Point(679, 26)
        Me.dtpDateTo.Margin = New System.Windows.Forms.Padding(5)
        Me.dtpDateTo.Name = "dtpDateTo"
        Me.dtpDateTo.ShowCheckBox = True
        Me.dtpDateTo.Size = New System.Drawing.Size(205, 25)
        Me.dtpDateTo.TabIndex = 16
        Me.dtpDateTo.Value = New Date(2016, 1, 1, 21, 5, 35, 397)
        '
        'dtpDateFrom
        '
        Me.dtpDateFrom.Location = New System.Drawing.Point(419, 26)
        Me.dtpDateFrom.Margin = New System.Windows.Forms.Padding(5)
        Me.dtpDateFrom.Name = "dtpDateFrom"
        Me.dtpDateFrom.ShowCheckBox = True
        Me.dtpDateFrom.Size = New System.Drawing.Size(205, 25)
        Me.dtpDateFrom.TabIndex = 14
        Me.dtpDateFrom.Value = New Date(2016, 1, 1, 21, 5, 28, 724)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1640, 889)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.cmdReceiptFolder)
        Me.Controls.Add(Me.stb)
        Me.Controls.Add(Me.picStatus)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.dgvTorihiki)
        Me.Controls.Add(Me.cmbTrans)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblKouza)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.cmbKouza)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.cmdDel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmMain"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.cmnuDgvRow.ResumeLayout(False)
        Me.stb.ResumeLayout(False)
        Me.stb.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.picStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvTorihiki, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblKouza As System.Windows.Forms.Label
    Friend WithEvents cmbKouza As System.Windows.Forms.ComboBox
    Friend WithEvents lblShiharaibi As System.Windows.Forms.Label
    Friend WithEvents lblShiharaibiFT As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents cmdSeqPlus As System.Windows.Forms.Button
    Friend WithEvents cmdSeqMin As System.Windows.Forms.Button
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents dgvTorihiki As KakeiboEx.clsDataGridViewEx
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOpenOldVerData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuDataUpName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDataUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuDgvRow As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyInput As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSummary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMaserMente As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMeisai As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuChart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuChartBalTC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuChartHimoku As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuOutData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCsvImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuManual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbDataKind As System.Windows.Forms.ComboBox
    Friend WithEvents lblDataKaind As System.Windows.Forms.Label
    Friend WithEvents mnuNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents picStatus As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmbTrans As System.Windows.Forms.Button
    Friend WithEvents stb As System.Windows.Forms.StatusStrip
    Friend WithEvents stbInfo1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents dtpDateFrom As KakeiboEx.clsDbDateTimePicker
    Friend WithEvents dtpDateTo As KakeiboEx.clsDbDateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdReceiptFolder As System.Windows.Forms.Button
    Friend WithEvents cmdSeqTop As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
