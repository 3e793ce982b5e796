<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChart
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
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChart))
        Me.chtChart = New System.Windows.Forms.DataVisualization.Charting.Chart
        Me.cmbWhereKouza = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtWhereShiharaiDateTo = New System.Windows.Forms.TextBox
        Me.lblWhereShiharaiFT = New System.Windows.Forms.Label
        Me.txtWhereShiharaiDateFrom = New System.Windows.Forms.TextBox
        Me.lblWhereShiharaiDate = New System.Windows.Forms.Label
        Me.cmdDispChart = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtTitle = New System.Windows.Forms.TextBox
        CType(Me.chtChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chtChart
        '
        Me.chtChart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        ChartArea1.Name = "ChartArea1"
        Me.chtChart.ChartAreas.Add(ChartArea1)
        Legend1.Name = "Legend1"
        Me.chtChart.Legends.Add(Legend1)
        Me.chtChart.Location = New System.Drawing.Point(11, 75)
        Me.chtChart.Name = "chtChart"
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        Series1.Legend = "Legend1"
        Series1.Name = "Series1"
        Me.chtChart.Series.Add(Series1)
        Me.chtChart.Size = New System.Drawing.Size(961, 475)
        Me.chtChart.TabIndex = 0
        Me.chtChart.Text = "Chart1"
        '
        'cmbWhereKouza
        '
        Me.cmbWhereKouza.FormattingEnabled = True
        Me.cmbWhereKouza.Location = New System.Drawing.Point(58, 39)
        Me.cmbWhereKouza.Name = "cmbWhereKouza"
        Me.cmbWhereKouza.Size = New System.Drawing.Size(139, 20)
        Me.cmbWhereKouza.TabIndex = 18
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 12)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "口座"
        '
        'txtWhereShiharaiDateTo
        '
        Me.txtWhereShiharaiDateTo.Location = New System.Drawing.Point(371, 38)
        Me.txtWhereShiharaiDateTo.Name = "txtWhereShiharaiDateTo"
        Me.txtWhereShiharaiDateTo.Size = New System.Drawing.Size(79, 19)
        Me.txtWhereShiharaiDateTo.TabIndex = 22
        '
        'lblWhereShiharaiFT
        '
        Me.lblWhereShiharaiFT.AutoSize = True
        Me.lblWhereShiharaiFT.Location = New System.Drawing.Point(348, 42)
        Me.lblWhereShiharaiFT.Name = "lblWhereShiharaiFT"
        Me.lblWhereShiharaiFT.Size = New System.Drawing.Size(17, 12)
        Me.lblWhereShiharaiFT.TabIndex = 21
        Me.lblWhereShiharaiFT.Text = "～"
        '
        'txtWhereShiharaiDateFrom
        '
        Me.txtWhereShiharaiDateFrom.Location = New System.Drawing.Point(266, 39)
        Me.txtWhereShiharaiDateFrom.Name = "txtWhereShiharaiDateFrom"
        Me.txtWhereShiharaiDateFrom.Size = New System.Drawing.Size(76, 19)
        Me.txtWhereShiharaiDateFrom.TabIndex = 20
        '
        'lblWhereShiharaiDate
        '
        Me.lblWhereShiharaiDate.AutoSize = True
        Me.lblWhereShiharaiDate.Location = New System.Drawing.Point(207, 42)
        Me.lblWhereShiharaiDate.Name = "lblWhereShiharaiDate"
        Me.lblWhereShiharaiDate.Size = New System.Drawing.Size(53, 12)
        Me.lblWhereShiharaiDate.TabIndex = 19
        Me.lblWhereShiharaiDate.Text = "支払日付"
        '
        'cmdDispChart
        '
        Me.cmdDispChart.Location = New System.Drawing.Point(467, 35)
        Me.cmdDispChart.Name = "cmdDispChart"
        Me.cmdDispChart.Size = New System.Drawing.Size(65, 26)
        Me.cmdDispChart.TabIndex = 23
        Me.cmdDispChart.Text = "再表示"
        Me.cmdDispChart.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 12)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "タイトル"
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(58, 9)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(139, 19)
        Me.txtTitle.TabIndex = 25
        '
        'frmChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 562)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdDispChart)
        Me.Controls.Add(Me.txtWhereShiharaiDateTo)
        Me.Controls.Add(Me.lblWhereShiharaiFT)
        Me.Controls.Add(Me.txtWhereShiharaiDateFrom)
        Me.Controls.Add(Me.lblWhereShiharaiDate)
        Me.Controls.Add(Me.cmbWhereKouza)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chtChart)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmChart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "グラフ表示"
        CType(Me.chtChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chtChart As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents cmbWhereKouza As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtWhereShiharaiDateTo As System.Windows.Forms.TextBox
    Friend WithEvents lblWhereShiharaiFT As System.Windows.Forms.Label
    Friend WithEvents txtWhereShiharaiDateFrom As System.Windows.Forms.TextBox
    Friend WithEvents lblWhereShiharaiDate As System.Windows.Forms.Label
    Friend WithEvents cmdDispChart As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
End Class
