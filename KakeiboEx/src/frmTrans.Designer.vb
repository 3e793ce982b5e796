<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrans
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrans))
        Me.cmbTrnFromKouza = New System.Windows.Forms.ComboBox()
        Me.gbTrnFrom = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbTrnFromHimoku = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbTrnTo = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbTrnToHimoku = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbTrnToKouza = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtKingaku = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtTekiyou = New System.Windows.Forms.TextBox()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.dtpTransDate = New KakeiboEx.clsDbDateTimePicker()
        Me.gbTrnFrom.SuspendLayout()
        Me.gbTrnTo.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbTrnFromKouza
        '
        Me.cmbTrnFromKouza.FormattingEnabled = True
        Me.cmbTrnFromKouza.Location = New System.Drawing.Point(67, 32)
        Me.cmbTrnFromKouza.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbTrnFromKouza.Name = "cmbTrnFromKouza"
        Me.cmbTrnFromKouza.Size = New System.Drawing.Size(160, 23)
        Me.cmbTrnFromKouza.TabIndex = 0
        '
        'gbTrnFrom
        '
        Me.gbTrnFrom.Controls.Add(Me.Label2)
        Me.gbTrnFrom.Controls.Add(Me.cmbTrnFromHimoku)
        Me.gbTrnFrom.Controls.Add(Me.Label1)
        Me.gbTrnFrom.Controls.Add(Me.cmbTrnFromKouza)
        Me.gbTrnFrom.Location = New System.Drawing.Point(16, 15)
        Me.gbTrnFrom.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gbTrnFrom.Name = "gbTrnFrom"
        Me.gbTrnFrom.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gbTrnFrom.Size = New System.Drawing.Size(261, 122)
        Me.gbTrnFrom.TabIndex = 1
        Me.gbTrnFrom.TabStop = False
        Me.gbTrnFrom.Text = "振替元"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 69)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "費目"
        '
        'cmbTrnFromHimoku
        '
        Me.cmbTrnFromHimoku.FormattingEnabled = True
        Me.cmbTrnFromHimoku.Location = New System.Drawing.Point(67, 65)
        Me.cmbTrnFromHimoku.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbTrnFromHimoku.Name = "cmbTrnFromHimoku"
        Me.cmbTrnFromHimoku.Size = New System.Drawing.Size(160, 23)
        Me.cmbTrnFromHimoku.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 36)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "口座"
        '
        'gbTrnTo
        '
        Me.gbTrnTo.Controls.Add(Me.Label3)
        Me.gbTrnTo.Controls.Add(Me.cmbTrnToHimoku)
        Me.gbTrnTo.Controls.Add(Me.Label4)
        Me.gbTrnTo.Controls.Add(Me.cmbTrnToKouza)
        Me.gbTrnTo.Location = New System.Drawing.Point(384, 15)
        Me.gbTrnTo.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gbTrnTo.Name = "gbTrnTo"
        Me.gbTrnTo.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.gbTrnTo.Size = New System.Drawing.Size(261, 122)
        Me.gbTrnTo.TabIndex = 2
        Me.gbTrnTo.TabStop = False
        Me.gbTrnTo.Text = "振替先"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 69)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "費目"
        '
        'cmbTrnToHimoku
        '
        Me.cmbTrnToHimoku.FormattingEnabled = True
        Me.cmbTrnToHimoku.Location = New System.Drawing.Point(67, 65)
        Me.cmbTrnToHimoku.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbTrnToHimoku.Name = "cmbTrnToHimoku"
        Me.cmbTrnToHimoku.Size = New System.Drawing.Size(160, 23)
        Me.cmbTrnToHimoku.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 36)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(37, 15)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "口座"
        '
        'cmbTrnToKouza
        '
        Me.cmbTrnToKouza.FormattingEnabled = True
        Me.cmbTrnToKouza.Location = New System.Drawing.Point(67, 32)
        Me.cmbTrnToKouza.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbTrnToKouza.Name = "cmbTrnToKouza"
        Me.cmbTrnToKouza.Size = New System.Drawing.Size(160, 23)
        Me.cmbTrnToKouza.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 162)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 15)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "日付"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 195)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(37, 15)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "金額"
        '
        'txtKingaku
        '
        Me.txtKingaku.Location = New System.Drawing.Point(63, 195)
        Me.txtKingaku.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtKingaku.Name = "txtKingaku"
        Me.txtKingaku.Size = New System.Drawing.Size(107, 22)
        Me.txtKingaku.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 232)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(37, 15)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "摘要"
        '
        'txtTekiyou
        '
        Me.txtTekiyou.Location = New System.Drawing.Point(63, 229)
        Me.txtTekiyou.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtTekiyou.Name = "txtTekiyou"
        Me.txtTekiyou.Size = New System.Drawing.Size(328, 22)
        Me.txtTekiyou.TabIndex = 8
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(19, 280)
        Me.cmdOk.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(95, 31)
        Me.cmdOk.TabIndex = 9
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(121, 280)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(95, 31)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "キャンセル"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'dtpTransDate
        '
        Me.dtpTransDate.Location = New System.Drawing.Point(63, 156)
        Me.dtpTransDate.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpTransDate.Name = "dtpTransDate"
        Me.dtpTransDate.ShowCheckBox = False
        Me.dtpTransDate.Size = New System.Drawing.Size(165, 22)
        Me.dtpTransDate.TabIndex = 15
        Me.dtpTransDate.Value = New Date(2016, 1, 1, 21, 5, 28, 724)
        '
        'frmTrans
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(712, 326)
        Me.ControlBox = False
        Me.Controls.Add(Me.dtpTransDate)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.txtTekiyou)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtKingaku)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.gbTrnTo)
        Me.Controls.Add(Me.gbTrnFrom)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTrans"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "振替"
        Me.gbTrnFrom.ResumeLayout(False)
        Me.gbTrnFrom.PerformLayout()
        Me.gbTrnTo.ResumeLayout(False)
        Me.gbTrnTo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbTrnFromKouza As System.Windows.Forms.ComboBox
    Friend WithEvents gbTrnFrom As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbTrnFromHimoku As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents gbTrnTo As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbTrnToHimoku As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbTrnToKouza As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtKingaku As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtTekiyou As System.Windows.Forms.TextBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents dtpTransDate As KakeiboEx.clsDbDateTimePicker
End Class
