<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSummary
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSummary))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbKouza = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbUnit = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtBaseDate = New System.Windows.Forms.TextBox()
        Me.cmdDisp = New System.Windows.Forms.Button()
        Me.dgvSummary = New System.Windows.Forms.DataGridView()
        Me.chkYoteiMiketuTaisyou = New System.Windows.Forms.CheckBox()
        Me.cmdBaseDateMPlus = New System.Windows.Forms.Button()
        Me.cmdBaseDateMMin = New System.Windows.Forms.Button()
        CType(Me.dgvSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "口座"
        '
        'cmbKouza
        '
        Me.cmbKouza.FormattingEnabled = True
        Me.cmbKouza.Location = New System.Drawing.Point(47, 6)
        Me.cmbKouza.Name = "cmbKouza"
        Me.cmbKouza.Size = New System.Drawing.Size(121, 20)
        Me.cmbKouza.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(187, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "集計単位"
        '
        'cmbUnit
        '
        Me.cmbUnit.FormattingEnabled = True
        Me.cmbUnit.Location = New System.Drawing.Point(246, 6)
        Me.cmbUnit.Name = "cmbUnit"
        Me.cmbUnit.Size = New System.Drawing.Size(82, 20)
        Me.cmbUnit.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(350, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 12)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "基準日付"
        '
        'txtBaseDate
        '
        Me.txtBaseDate.Location = New System.Drawing.Point(409, 6)
        Me.txtBaseDate.Name = "txtBaseDate"
        Me.txtBaseDate.Size = New System.Drawing.Size(71, 19)
        Me.txtBaseDate.TabIndex = 5
        '
        'cmdDisp
        '
        Me.cmdDisp.Location = New System.Drawing.Point(706, 4)
        Me.cmdDisp.Name = "cmdDisp"
        Me.cmdDisp.Size = New System.Drawing.Size(66, 22)
        Me.cmdDisp.TabIndex = 9
        Me.cmdDisp.Text = "表示(&V)"
        Me.cmdDisp.UseVisualStyleBackColor = True
        '
        'dgvSummary
        '
        Me.dgvSummary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSummary.Location = New System.Drawing.Point(12, 37)
        Me.dgvSummary.Name = "dgvSummary"
        Me.dgvSummary.ReadOnly = True
        Me.dgvSummary.RowTemplate.Height = 21
        Me.dgvSummary.Size = New System.Drawing.Size(760, 513)
        Me.dgvSummary.TabIndex = 20
        '
        'chkYoteiMiketuTaisyou
        '
        Me.chkYoteiMiketuTaisyou.AutoSize = True
        Me.chkYoteiMiketuTaisyou.Location = New System.Drawing.Point(523, 6)
        Me.chkYoteiMiketuTaisyou.Name = "chkYoteiMiketuTaisyou"
        Me.chkYoteiMiketuTaisyou.Size = New System.Drawing.Size(177, 16)
        Me.chkYoteiMiketuTaisyou.TabIndex = 8
        Me.chkYoteiMiketuTaisyou.Text = "予定と未決済も下段に表示する"
        Me.chkYoteiMiketuTaisyou.UseVisualStyleBackColor = True
        '
        'cmdBaseDateMPlus
        '
        Me.cmdBaseDateMPlus.Location = New System.Drawing.Point(482, 2)
        Me.cmdBaseDateMPlus.Name = "cmdBaseDateMPlus"
        Me.cmdBaseDateMPlus.Size = New System.Drawing.Size(24, 17)
        Me.cmdBaseDateMPlus.TabIndex = 6
        Me.cmdBaseDateMPlus.Text = "+"
        Me.cmdBaseDateMPlus.UseVisualStyleBackColor = True
        '
        'cmdBaseDateMMin
        '
        Me.cmdBaseDateMMin.Location = New System.Drawing.Point(482, 18)
        Me.cmdBaseDateMMin.Name = "cmdBaseDateMMin"
        Me.cmdBaseDateMMin.Size = New System.Drawing.Size(24, 17)
        Me.cmdBaseDateMMin.TabIndex = 7
        Me.cmdBaseDateMMin.Text = "-"
        Me.cmdBaseDateMMin.UseVisualStyleBackColor = True
        '
        'frmSummary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.cmdBaseDateMMin)
        Me.Controls.Add(Me.cmdBaseDateMPlus)
        Me.Controls.Add(Me.chkYoteiMiketuTaisyou)
        Me.Controls.Add(Me.dgvSummary)
        Me.Controls.Add(Me.cmdDisp)
        Me.Controls.Add(Me.txtBaseDate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmbUnit)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbKouza)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSummary"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "集計"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.dgvSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbKouza As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbUnit As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtBaseDate As System.Windows.Forms.TextBox
    Friend WithEvents cmdDisp As System.Windows.Forms.Button
    Friend WithEvents dgvSummary As System.Windows.Forms.DataGridView
    Friend WithEvents chkYoteiMiketuTaisyou As System.Windows.Forms.CheckBox
    Friend WithEvents cmdBaseDateMPlus As System.Windows.Forms.Button
    Friend WithEvents cmdBaseDateMMin As System.Windows.Forms.Button

End Class
