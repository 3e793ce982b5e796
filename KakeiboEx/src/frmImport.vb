''' <summary>
''' Drives a staged CSV import screen built on one KakeiboExLogic.clsImport instance, whose ProcStep
''' value decides which controls can be used. The user picks a Kouza and a file, then parses it. In
''' dgvColSet, each item name is mapped to a CSV column; choosing a column for the "費目" row asks
''' clsImport for new Himoku, which are listed in dgvNewlyHimoku so each can be given a type. The
''' selected combo indexes are written back into clsImport's tables when a cell is validated. Import
''' runs clsImport.ImportData on a worker thread while this form polls the shared Processing and
''' Progress values, and the form closes only if no error message comes back.
''' </summary>
Public Class frmImport
    Dim dgvColNameCol1 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
    Dim dgvColNameCol2 As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
    Dim dgvNewlyHimokuCol1 As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
    Dim dgvNewlyHimokuCol2 As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn

    ''' <summary>
    ''' Holds the editing control of the "列名" cell being edited, from EditingControlShowing until
    ''' CellEndEdit, so that the validation handler can read its SelectedIndex.
    ''' </summary>
    Dim dataGridViewColNameComboBox As DataGridViewComboBoxEditingControl = Nothing
    Dim dataGridViewTypeComboBox As DataGridViewComboBoxEditingControl = Nothing
    Private myobjImport As KakeiboExLogic.clsImport
    Private myobjMasterScreenItem As KakeiboExLogic.clsMasterScreenItem
    ''' <summary>
    ''' Creates both logic objects before anything else, because every later handler reads
    ''' myobjImport and myobjMasterScreenItem.
    ''' </summary>
    Private Sub frmImport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        myobjImport = New KakeiboExLogic.clsImport
        myobjMasterScreenItem = New KakeiboExLogic.clsMasterScreenItem

        '口座のコンボの設定
        Me.cmbKouza.Items.Clear()
        ' Items are added in KouzaMaster row order, so cmbKouza.SelectedIndex is also the
        ' KouzaMaster row index that later lookups of KOUZA_CODE rely on.
        For ii As Int16 = 0 To myobjMasterScreenItem.KouzaMaster.Count - 1
            Me.cmbKouza.Items.Add(myobjMasterScreenItem.KouzaMaster(ii).Item("KOUZA_NAME"))
        Next
        ' frmMain opens this screen only when an account exists, so index 0 exists.
        Me.cmbKouza.SelectedIndex = 0
        ' DropDownList stops typed text, so the selection is always one of the listed rows.
        Me.cmbKouza.DropDownStyle = ComboBoxStyle.DropDownList

        '対応列グリッド初期化
        Me.dgvColNameCol1.HeaderText = "項目名"
        ' DataPropertyName and Name both equal the header text: the first binds the column to the
        ' DataTable column with that name, and the second lets the event handlers recognise the
        ' column by the literal "列名" or "タイプ".
        Me.dgvColNameCol1.DataPropertyName = Me.dgvColNameCol1.HeaderText
        Me.dgvColNameCol1.Name = Me.dgvColNameCol1.HeaderText
        Me.dgvColNameCol1.Width = 80
        Me.dgvColNameCol2.HeaderText = "列名"
        Me.dgvColNameCol2.DataPropertyName = Me.dgvColNameCol2.HeaderText
        Me.dgvColNameCol2.Name = Me.dgvColNameCol2.HeaderText
        Me.dgvColNameCol2.Width = 80

        'コンボボックスのスタイルを入れときます
        Me.dgvColNameCol2.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dgvColNameCol2.FlatStyle = FlatStyle.Popup

        Me.dgvColSet.Columns.Add(Me.dgvColNameCol1)
        Me.dgvColSet.Columns.Add(Me.dgvColNameCol2)
        Me.dgvColSet.AllowUserToAddRows = False
        ' With AutoGenerateColumns off before the DataSource is set, only the two columns added
        ' here are shown, and extra table columns such as "列名選択インデックス" stay hidden.
        Me.dgvColSet.AutoGenerateColumns = False
        Me.dgvColSet.DataSource = myobjImport.SettingColName

        '新しく追加される費目用グリッド
        Me.dgvNewlyHimokuCol1.HeaderText = "費目名"
        Me.dgvNewlyHimokuCol1.DataPropertyName = Me.dgvNewlyHimokuCol1.HeaderText
        Me.dgvNewlyHimokuCol1.Name = Me.dgvNewlyHimokuCol1.HeaderText
        Me.dgvNewlyHimokuCol1.Width = 80
        Me.dgvNewlyHimokuCol2.HeaderText = "タイプ"
        Me.dgvNewlyHimokuCol2.DataPropertyName = Me.dgvNewlyHimokuCol2.HeaderText
        Me.dgvNewlyHimokuCol2.Name = Me.dgvNewlyHimokuCol2.HeaderText
        Me.dgvNewlyHimokuCol2.Width = 80

        Me.dgvNewlyHimokuCol2.Items.Clear()
        ' No blank entry is added to this list, so a selected type index maps straight to a
        ' HimokuType row.
        For ii As Int16 = 0 To myobjMasterScreenItem.HimokuType.Rows.Count - 1
            Me.dgvNewlyHimokuCol2.Items.Add(myobjMasterScreenItem.HimokuType.Rows(ii).Item("HIMOKU_TYPE_NAME"))
        Next

        Me.dgvNewlyHimokuCol2.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        Me.dgvNewlyHimokuCol2.FlatStyle = FlatStyle.Popup

        Me.dgvNewlyHimoku.Columns.Add(Me.dgvNewlyHimokuCol1)
        Me.dgvNewlyHimoku.Columns.Add(Me.dgvNewlyHimokuCol2)
        Me.dgvNewlyHimoku.AllowUserToAddRows = False
        Me.dgvNewlyHimoku.AutoGenerateColumns = False

        ' If the checkbox was unchecked at this point, this raises CheckedChanged, which pushes
        ' the flag into myobjImport and rebuilds the column names before any CSV has been read.
        Me.chkIsHeadFirstLine.Checked = True

        '各種コントロールのEnabled設定
        Call SetCtrlEnable()
    End Sub
    Private Sub SetCtrlEnable()
        ' Step 0 only allows choosing a file and parsing it; step 1 also opens the mapping grids
        ' and Import; step 2 locks everything. Any other value leaves the controls as they are.
        If myobjImport.ProcStep = 0 Then
            Me.cmbKouza.Enabled = True
            Me.txtCsvPath.Enabled = True
            Me.cmdFileDialog.Enabled = True
            Me.cmdParse.Enabled = True
            Me.chkIsHeadFirstLine.Enabled = False
            Me.dgvColSet.Enabled = False
            Me.dgvNewlyHimoku.Enabled = False
            Me.cmdImport.Enabled = False
        ElseIf myobjImport.ProcStep = 1 Then
            Me.cmbKouza.Enabled = True
            Me.txtCsvPath.Enabled = True
            Me.cmdFileDialog.Enabled = True
            Me.cmdParse.Enabled = True
            Me.chkIsHeadFirstLine.Enabled = True
            Me.dgvColSet.Enabled = True
            Me.dgvNewlyHimoku.Enabled = True
            Me.cmdImport.Enabled = True
        ElseIf myobjImport.ProcStep = 2 Then
            Me.cmbKouza.Enabled = False
            Me.txtCsvPath.Enabled = False
            Me.cmdFileDialog.Enabled = False
            Me.cmdParse.Enabled = False
            Me.chkIsHeadFirstLine.Enabled = False
            Me.dgvColSet.Enabled = False
            Me.dgvNewlyHimoku.Enabled = False
            Me.cmdImport.Enabled = False
        End If
    End Sub

    Private Sub cmdFileDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFileDialog.Click
        'OpenFileDialogクラスのインスタンスを作成 
        Dim ofd As New OpenFileDialog()

        'はじめのファイル名を指定する 
        'はじめに「ファイル名」で表示される文字列を指定する 
        ofd.FileName = ""
        '[ファイルの種類]に表示される選択肢を指定する 
        '指定しないとすべてのファイルが表示される 
        ofd.Filter = "CSVファイル(*.csv;*.txt)|*.csv;*.txt|すべてのファイル(*.*)|*.*"

        ' FilterIndex is 1-based, so the CSV/TXT pair is the default choice.
        ofd.FilterIndex = 1
        ofd.Title = "開くファイルを選択してください"

        '最初のフォルダを指定する 
        ofd.InitialDirectory = "C:\"

        '存在しないファイルの名前が指定されたとき警告を表示する 
        '既定値はTrue 
        ofd.CheckFileExists = True

        '存在しないパスが指定されたとき警告を表示する 
        '既定値はTrue 
        ofd.CheckPathExists = True

        'ダイアログを閉じる前にカレントディレクトリを元に戻す 
        'デフォルトでFalse 
        ofd.RestoreDirectory = True
        'ダイアログを表示する 
        If ofd.ShowDialog() = DialogResult.OK Then
            ' On Cancel the path box keeps its previous text.
            Me.txtCsvPath.Text = ofd.FileName
        End If
    End Sub

    Private Sub cmdParse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdParse.Click
        myobjImport.CsvPath = txtCsvPath.Text
        myobjImport.ReadCsvFile()
        ' A non-empty ErrorMessage takes priority over ParseResult. The combo list is refreshed
        ' either way, and the controls then follow whatever ProcStep the read left.
        If myobjImport.ErrorMessage <> "" Then
            Me.txtParseRes.Text = myobjImport.ErrorMessage
        Else
            Me.txtParseRes.Text = myobjImport.ParseResult
        End If
        Call SetColNameComboboxItem()

        Call SetCtrlEnable()
    End Sub

    Private Sub chkIsHeadFirstLine_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIsHeadFirstLine.CheckedChanged
        'object(項目名、列名)を再構築
        myobjImport.IsHeadFirstLine = Me.chkIsHeadFirstLine.Checked
        ' Changing whether the first line is a header changes the column names, so the combo list
        ' is rebuilt and every earlier column choice is cleared.
        myobjImport.SetColName()
        Call SetColNameComboboxItem()
    End Sub

#Region "対応列グリッドイベント"

    Private Sub dgvColSet_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvColSet.EditingControlShowing
        If TypeOf e.Control Is DataGridViewComboBoxEditingControl AndAlso CType(sender, DataGridView).CurrentCell.OwningColumn.Name = "列名" Then

            dataGridViewColNameComboBox = DirectCast(e.Control, DataGridViewComboBoxEditingControl)
            ' The grid reuses its editing control, so the handler is attached each time editing
            ' starts and detached in CellEndEdit; otherwise handlers would pile up and fire more
            ' than once per change.
            AddHandler dataGridViewColNameComboBox.SelectedIndexChanged, AddressOf Me.dataGridViewComboBoxColName_SelectedIndexChanged

        End If
    End Sub

    Private Sub dataGridViewComboBoxColName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myComboControl As DataGridViewComboBoxEditingControl = CType(sender, DataGridViewComboBoxEditingControl)

        '新しい費目の変更
        If myComboControl.SelectedIndex > 0 AndAlso Me.dgvColSet.CurrentRow.Cells(0).Value = "費目" Then
            '費目設定によっては列追加もありうる
            ' The chosen account decides which categories count as known.
            myobjImport.KouzaCode = myobjMasterScreenItem.KouzaMaster(cmbKouza.SelectedIndex).Item("KOUZA_CODE")
            Call myobjImport.SetNewHimoku(myComboControl.SelectedIndex)

            ' The new-Himoku table is rebound after each such choice, so the grid shows the latest
            ' result from SetNewHimoku.
            Me.dgvNewlyHimoku.DataSource = myobjImport.NewlyHimoku
        End If
    End Sub

    Private Sub dgvColSet_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvColSet.CellValidated
        If Me.dgvColSet.CurrentCell.OwningColumn.Name = "列名" And dataGridViewColNameComboBox IsNot Nothing Then
            ' The stored index counts the leading blank entry. For example, with ColNameArray
            ' {"A","B","C"} the items are "", "A", "B", "C", so picking "B" stores 2, which is one
            ' more than B's index in the array.
            myobjImport.SettingColName.Rows(Me.dgvColSet.CurrentCell.RowIndex).Item("列名選択インデックス") = dataGridViewColNameComboBox.SelectedIndex
        End If
    End Sub

    Private Sub dgvColSet_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvColSet.CellEndEdit
        If dataGridViewColNameComboBox IsNot Nothing Then
            ' Clearing the reference also makes a later CellValidated skip the write-back until
            ' editing starts again.
            RemoveHandler dataGridViewColNameComboBox.SelectedIndexChanged, AddressOf Me.dataGridViewComboBoxColName_SelectedIndexChanged
            dataGridViewColNameComboBox = Nothing
        End If
    End Sub

#End Region

#Region "新しい費目グリッドイベント"
    Private Sub dgvNewlyHimoku_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvNewlyHimoku.EditingControlShowing
        If TypeOf e.Control Is DataGridViewComboBoxEditingControl AndAlso CType(sender, DataGridView).CurrentCell.OwningColumn.Name = "タイプ" Then
            ' Only the reference is kept here; no SelectedIndexChanged handler is needed for the
            ' type column.
            dataGridViewTypeComboBox = DirectCast(e.Control, DataGridViewComboBoxEditingControl)
        End If
    End Sub
    Private Sub dgvNewlyHimoku_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvNewlyHimoku.CellValidated
        If Me.dgvNewlyHimoku.CurrentCell.OwningColumn.Name = "タイプ" And dataGridViewTypeComboBox IsNot Nothing Then
            ' This index matches a HimokuType row, because the type list has no blank entry.
            myobjImport.NewlyHimoku.Rows(Me.dgvNewlyHimoku.CurrentCell.RowIndex).Item("タイプ選択インデックス") = dataGridViewTypeComboBox.SelectedIndex
        End If
    End Sub

    Private Sub dgvNewlyHimoku_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvNewlyHimoku.CellEndEdit
        If dataGridViewTypeComboBox IsNot Nothing Then
            dataGridViewTypeComboBox = Nothing
        End If
    End Sub
#End Region


    Private Sub SetColNameComboboxItem()
        If Not myobjImport.ColNameArray Is Nothing Then
            For ii As Int16 = 0 To Me.dgvColSet.Rows.Count - 1
                ' Cell values are reset to the blank item before the list is replaced, so no cell
                ' keeps a value that is missing from the new item list.
                Me.dgvColSet.Rows(ii).Cells("列名").Value = ""
            Next
            ' When ColNameArray is Nothing, for example before any read, the existing list and
            ' choices are kept.
            Me.dgvColNameCol2.Items.Clear()
            Me.dgvColNameCol2.Items.Add("")
            For ii As Int16 = 0 To myobjImport.ColNameArray.Length - 1
                Me.dgvColNameCol2.Items.Add(myobjImport.ColNameArray(ii))
            Next
        End If
    End Sub

    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click

        'スレッド生成（別スレッドの関数を指定)
        Dim objThread As New System.Threading.Thread( _
                                New System.Threading.ThreadStart(AddressOf myobjImport.ImportData))

        ' The Kouza code must be set before CheckBefImport, and before the worker thread reads it.
        myobjImport.KouzaCode = myobjMasterScreenItem.KouzaMaster(cmbKouza.SelectedIndex).Item("KOUZA_CODE")

        ' A True result means a problem: its message is shown and the thread is never started.
        If myobjImport.CheckBefImport Then
            MsgBox(myobjImport.ErrorMessage, MsgBoxStyle.Information, "インポート")
            Exit Sub
        End If

        Call SetCtrlEnable()

        '別スレッド実行
        myobjImport.Processing = True
        objThread.Start()

        '別スレッド実行中は待つ
        Do While myobjImport.Processing
            'プログレスバー更新
            pgbImport.Value = myobjImport.Progress
            '少し待つ
            Threading.Thread.Sleep(10)
            ' DoEvents keeps the window responsive while this handler loops on the UI thread.
            Application.DoEvents()
            'フォームを再描画
            Me.Refresh()
        Loop

        ' On error the form stays open, shows the details, and re-enables controls according to
        ' the resulting ProcStep; otherwise it closes.
        If myobjImport.ErrorMessage <> "" Then
            MsgBox("CSVにエラーデータが存在します。CSVを修正後手順１から実施してください。", MsgBoxStyle.Information, "インポート")
            Me.txtImportRes.Text = myobjImport.ErrorMessage
            Call SetCtrlEnable()
            Return
        End If
        MsgBox("インポート処理が完了しました。", MsgBoxStyle.Information, "インポート")
        Me.Close()
    End Sub
End Class
