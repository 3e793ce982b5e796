<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMasterMente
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMasterMente))
        Me.tab = New System.Windows.Forms.TabControl()
        Me.tabKouzaMaster = New System.Windows.Forms.TabPage()
        Me.dgvKouzaMaster = New KakeiboEx.clsDataGridViewEx()
        Me.tabHimokuMaster = New System.Windows.Forms.TabPage()
        Me.dgvHimokuMaster = New KakeiboEx.clsDataGridViewEx()
        Me.cmdSeqPlus = New System.Windows.Forms.Button()
        Me.cmdSeqMin = New System.Windows.Forms.Button()
        Me.cmdDel = New System.Windows.Forms.Button()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.tab.SuspendLayout()
        Me.tabKouzaMaster.SuspendLayout()
        CType(Me.dgvKouzaMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHimokuMaster.SuspendLayout()
        CType(Me.dgvHimokuMaster, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tab
        '
        Me.tab.Controls.Add(Me.tabKouzaMaster)
        Me.tab.Controls.Add(Me.tabHimokuMaster)
        Me.tab.Location = New System.Drawing.Point(12, 40)
        Me.tab.Name = "tab"
        Me.tab.SelectedIndex = 0
        Me.tab.Size = New System.Drawing.Size(760, 510)
        Me.tab.TabIndex = 0
        '
        'tabKouzaMaster
        '
        Me.tabKouzaMaster.Controls.Add(Me.dgvKouzaMaster)
        Me.tabKouzaMaster.Location = New System.Drawing.Point(4, 22)
        Me.tabKouzaMaster.Name = "tabKouzaMaster"
        Me.tabKouzaMaster.Padding = New System.Windows.Forms.Padding(3)
        Me.tabKouzaMaster.Size = New System.Drawing.Size(752, 484)
        Me.tabKouzaMaster.TabIndex = 0
        Me.tabKouzaMaster.Text = "口座マスタ"
        Me.tabKouzaMaster.UseVisualStyleBackColor = True
        '
        'dgvKouzaMaster
        '
        Me.dgvKouzaMaster.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvKouzaMaster.Location = New System.Drawing.Point(6, 6)
        Me.dgvKouzaMaster.Name = "dgvKouzaMaster"
        Me.dgvKouzaMaster.RowTemplate.Height = 21
        Me.dgvKouzaMaster.Size = New System.Drawing.Size(740, 472)
        Me.dgvKouzaMaster.TabIndex = 0
        '
        'tabHimokuMaster
        '
        Me.tabHimokuMaster.Controls.Add(Me.dgvHimokuMaster)
        Me.tabHimokuMaster.Location = New System.Drawing.Point(4, 22)
        Me.tabHimokuMaster.Name = "tabHimokuMaster"
        Me.tabHimokuMaster.Padding = New System.Windows.Forms.Padding(3)
        Me.tabHimokuMaster.Size = New System.Drawing.Size(752, 484)
        Me.tabHimokuMaster.TabIndex = 1
        Me.tabHimokuMaster.Text = "費目マスタ"
        Me.tabHimokuMaster.UseVisualStyleBackColor = True
        '
        'dgvHimokuMaster
        '
        Me.dgvHimokuMaster.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvHimokuMaster.Location = New System.Drawing.Point(6, 6)
        Me.dgvHimokuMaster.Name = "dgvHimokuMaster"
        Me.dgvHimokuMaster.RowTemplate.Height = 21
        Me.dgvHimokuMaster.Size = New System.Drawing.Size(740, 472)
        Me.dgvHimokuMaster.TabIndex = 1
        '
        'cmdSeqPlus
        '
        Me.cmdSeqPlus.Location = New System.Drawing.Point(745, 12)
        Me.cmdSeqPlus.Name = "cmdSeqPlus"
        Me.cmdSeqPlus.Size = New System.Drawing.Size(25, 27)
        Me.cmdSeqPlus.TabIndex = 19
        Me.cmdSeqPlus.Text = "↓"
        Me.cmdSeqPlus.UseVisualStyleBackColor = True
        '
        'cmdSeqMin
        '
        Me.cmdSeqMin.Location = New System.Drawing.Point(716, 12)
        Me.cmdSeqMin.Name = "cmdSeqMin"
        Me.cmdSeqMin.Size = New System.Drawing.Size(25, 27)
        Me.cmdSeqMin.TabIndex = 18
        Me.cmdSeqMin.Text = "↑"
        Me.cmdSeqMin.UseVisualStyleBackColor = True
        '
        'cmdDel
        '
        Me.cmdDel.Location = New System.Drawing.Point(626, 12)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(77, 27)
        Me.cmdDel.TabIndex = 17
        Me.cmdDel.Text = "削除"
        Me.cmdDel.UseVisualStyleBackColor = True
        '
        'cmdNew
        '
        Me.cmdNew.Location = New System.Drawing.Point(545, 12)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(77, 27)
        Me.cmdNew.TabIndex = 16
        Me.cmdNew.Text = "新規"
        Me.cmdNew.UseVisualStyleBackColor = True
        '
        'frmMasterMente
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.cmdSeqPlus)
        Me.Controls.Add(Me.cmdSeqMin)
        Me.Controls.Add(Me.cmdDel)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.tab)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMasterMente"
        Me.Text = "マスタメンテナンス"
        Me.tab.ResumeLayout(False)
        Me.tabKouzaMaster.ResumeLayout(False)
        CType(Me.dgvKouzaMaster, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHimokuMaster.ResumeLayout(False)
        CType(Me.dgvHimokuMaster, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tab As System.Windows.Forms.TabControl
    Friend WithEvents tabKouzaMaster As System.Windows.Forms.TabPage
    Friend WithEvents tabHimokuMaster As System.Windows.Forms.TabPage
    Friend WithEvents dgvKouzaMaster As KakeiboEx.clsDataGridViewEx
    Friend WithEvents dgvHimokuMaster As KakeiboEx.clsDataGridViewEx
    Friend WithEvents cmdSeqPlus As System.Windows.Forms.Button
    Friend WithEvents cmdSeqMin As System.Windows.Forms.Button
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmdNew As System.Windows.Forms.Button
End Class
