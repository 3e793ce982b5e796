' Maintains two master tables, shown in the dgvKouzaMaster and dgvHimokuMaster grids on a tab
' control. Record work goes to clsMasterMente, and combo-box item lists come from
' clsMasterScreenItem. The grids share their event handlers, and the EditingMaster string ("KOUZA"
' or "HIMOKU"), set on load and on each tab switch, decides which grid and table a handler works
' on. EditingIndex (-1 when no row is being edited) and UpdatePossible carry edit state across
' events: CellBeginEdit records the row and clears UpdatePossible, RowValidating checks the row
' and may cancel, RowValidated writes back only while UpdatePossible is True, and closing is
' refused while it is False.
Option Explicit On

Imports KakeiboExLogic

Public Class frmMasterMente

    Private myobjMasterMente As clsMasterMente             '業務ロジック
    Private myobjMasterScreenItem As clsMasterScreenItem   '画面アイテム制御ロジック

    '口座マスタ行編集用
    Dim dataGridViewComboBox As DataGridViewComboBoxEditingControl = Nothing

    '口座マスタ列
    Private KouzaCol1 As New DataGridViewTextBoxColumn
    Private KouzaCol2 As New DataGridViewTextBoxColumn
    ''' <summary>
    ''' This is the only column that uses CalendarColumn; the other Kouza columns are plain text
    ''' columns.
    ''' </summary>
    Private KouzaCol3 As New CalendarColumn
    Private KouzaCol4 As New DataGridViewTextBoxColumn
    Private KouzaCol5 As New DataGridViewTextBoxColumn

    '費目マスタ定義（列）
    Private HimokuCol1 As New DataGridViewTextBoxColumn
    ''' <summary>
    ''' The items of this combo column are filled once in Load from HimokuType, whereas the
    ''' HimokuCol4 items are rebuilt by SetUseOnlyKouzaComboboxItem whenever the Kouza master
    ''' changes.
    ''' </summary>
    Private HimokuCol2 As New DataGridViewComboBoxColumn
    Private HimokuCol3 As New DataGridViewTextBoxColumn
    Private HimokuCol4 As New DataGridViewComboBoxColumn
    Private HimokuCol5 As New DataGridViewTextBoxColumn

    ''' <summary>
    ''' Columns are created and added, and AutoGenerateColumns is switched off, before DataSource is
    ''' assigned, so binding does not append extra generated columns. Combo items are filled before
    ''' binding because a combo cell whose value is not among its Items raises DataError.
    ''' </summary>
    Private Sub frmMasterMente_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        myobjMasterMente = New clsMasterMente
        myobjMasterScreenItem = New clsMasterScreenItem

        '口座マスタ定義（列）（開始）
        '順番
        KouzaCol1.HeaderText = "順番"
        ' Only this column binds to a table column ("ソート順") whose name differs from its header.
        ' Every other column uses its header text as both DataPropertyName and Name, so headers
        ' must match the table's column names, and the handlers find columns by these header
        ' strings.
        KouzaCol1.DataPropertyName = "ソート順"
        KouzaCol1.Name = KouzaCol1.HeaderText
        KouzaCol1.Width = 60
        ' Read-only because the order is changed only through cmdSeq_Click (MoveKouzaSeq).
        KouzaCol1.ReadOnly = True
        '口座名称
        KouzaCol2.HeaderText = "口座名称"
        KouzaCol2.DataPropertyName = KouzaCol2.HeaderText
        KouzaCol2.Name = KouzaCol2.HeaderText
        KouzaCol2.Width = 150
        '開始日
        KouzaCol3.HeaderText = "開始日"
        KouzaCol3.DataPropertyName = KouzaCol3.HeaderText
        KouzaCol3.Name = KouzaCol3.HeaderText
        KouzaCol3.Width = 110
        '開始金額
        KouzaCol4.HeaderText = "開始金額"
        KouzaCol4.DataPropertyName = KouzaCol4.HeaderText
        KouzaCol4.Name = KouzaCol4.HeaderText
        KouzaCol4.Width = 80
        'メモ
        KouzaCol5.HeaderText = "メモ"
        KouzaCol5.DataPropertyName = KouzaCol5.HeaderText
        KouzaCol5.Name = KouzaCol5.HeaderText
        KouzaCol5.Width = 200
        '口座マスタ定義（列）（終了）

        '口座マスタ定義（開始）
        dgvKouzaMaster.Columns.Add(KouzaCol1)
        dgvKouzaMaster.Columns.Add(KouzaCol2)
        dgvKouzaMaster.Columns.Add(KouzaCol3)
        dgvKouzaMaster.Columns.Add(KouzaCol4)
        dgvKouzaMaster.Columns.Add(KouzaCol5)
        ' New rows come only from cmdNew_Click through AddKouza, never from the grid's blank entry
        ' row, so the last grid row is always a real table row.
        dgvKouzaMaster.AllowUserToAddRows = False
        dgvKouzaMaster.AutoGenerateColumns = False
        ' Sorting is blocked because the handlers index KouzaMasterTable with the grid row index
        ' (row.Index, RowIndex, EditingIndex). That only matches while the grid shows rows in
        ' table order.
        For Each col As DataGridViewColumn In dgvKouzaMaster.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        '口座マスタ定義（終了）

        '費目マスタ定義（列）（開始）
        '順番
        HimokuCol1.HeaderText = "順番"
        HimokuCol1.DataPropertyName = "ソート順"
        HimokuCol1.Name = HimokuCol1.HeaderText
        HimokuCol1.Width = 60
        HimokuCol1.ReadOnly = True
        'タイプ
        HimokuCol2.HeaderText = "タイプ"
        HimokuCol2.DataPropertyName = HimokuCol2.HeaderText
        HimokuCol2.Name = HimokuCol2.HeaderText
        HimokuCol2.Width = 120
        HimokuCol2.Items.Clear()
        ' The item order must match the HimokuType row order, because CellValidated stores the
        ' combo's SelectedIndex in "タイプ選択インデックス".
        For I As Int16 = 0 To myobjMasterScreenItem.HimokuType.Rows.Count - 1
            HimokuCol2.Items.Add(myobjMasterScreenItem.HimokuType.Rows(I)("HIMOKU_TYPE_NAME"))
        Next
        ' ComboBox style draws the drop-down button on every cell, not only on the cell being
        ' edited.
        HimokuCol2.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        '費目名称
        HimokuCol3.HeaderText = "費目名称"
        HimokuCol3.DataPropertyName = HimokuCol3.HeaderText
        HimokuCol3.Name = HimokuCol3.HeaderText
        HimokuCol3.Width = 140
        '使用限定口座
        HimokuCol4.HeaderText = "使用限定口座"
        HimokuCol4.DataPropertyName = HimokuCol4.HeaderText
        HimokuCol4.Name = HimokuCol4.HeaderText
        HimokuCol4.Width = 120
        HimokuCol4.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        'メモ
        HimokuCol5.HeaderText = "メモ"
        HimokuCol5.DataPropertyName = HimokuCol5.HeaderText
        HimokuCol5.Name = HimokuCol5.HeaderText
        HimokuCol5.Width = 200
        '費目マスタ定義（列）（終了）

        '費目マスタ定義（開始）
        dgvHimokuMaster.Columns.Add(HimokuCol1)
        dgvHimokuMaster.Columns.Add(HimokuCol2)
        dgvHimokuMaster.Columns.Add(HimokuCol3)
        dgvHimokuMaster.Columns.Add(HimokuCol4)
        dgvHimokuMaster.Columns.Add(HimokuCol5)
        dgvHimokuMaster.AllowUserToAddRows = False
        dgvHimokuMaster.AutoGenerateColumns = False

        '「使用限定口座」を口座マスタ登録状況に併せて構成する
        SetUseOnlyKouzaComboboxItem()

        'データ表示
        dgvKouzaMaster.DataSource = myobjMasterMente.KouzaMasterTable
        dgvHimokuMaster.DataSource = myobjMasterMente.HimokuMasterTable

        'ソート禁止
        For Each col As DataGridViewColumn In dgvHimokuMaster.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        'メイン：編集されているマスタを口座マスタに設定
        myobjMasterMente.EditingMaster = "KOUZA"

        '完了：更新可能に設定
        myobjMasterMente.UpdatePossible = True

    End Sub

    ''' <summary>
    ''' 「使用限定口座」を口座マスタ登録状況に併せて構成する
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2010/08/23：新規作成
    ''' </history>
    Private Sub SetUseOnlyKouzaComboboxItem()
        ' Index 0 is an empty entry meaning "no restriction", and entry n+1 stands for row n of
        ' KouzaMasterTable, which CellValidated relies on. For example, with items "", A and B,
        ' choosing B (index 2) stores the 口座コード of table row 1. KouzaMaster must therefore list
        ' the accounts in KouzaMasterTable's order.
        HimokuCol4.Items.Clear()
        HimokuCol4.Items.Add("")
        ' Loops over KouzaMaster with a Long counter that is narrowed with CInt for each Item
        ' lookup.
        For I As Long = 0 To myobjMasterScreenItem.KouzaMaster.Count - 1
            HimokuCol4.Items.Add(myobjMasterScreenItem.KouzaMaster.Item(CInt(I))("KOUZA_NAME"))
        Next
    End Sub

    ''' <summary>
    ''' 【タブ】選択イベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tab_Selected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tab.Selected

        '選択されているタブによってテーブルを設定
        If tab.SelectedIndex = 0 Then
            ' Tab indexes other than 0 and 1 leave EditingMaster unchanged.
            myobjMasterMente.EditingMaster = "KOUZA"
        ElseIf tab.SelectedIndex = 1 Then
            myobjMasterMente.EditingMaster = "HIMOKU"
        End If
        ' Clearing EditingIndex makes the validation handlers treat the newly shown grid as not
        ' being edited until CellBeginEdit sets a row again.
        myobjMasterMente.EditingIndex = -1

    End Sub

    ''' <summary>
    ''' 【新規】ボタン押下
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click

        ' After AddKouza the new row is assumed to be the last grid row. That holds because
        ' sorting is blocked and there is no blank entry row. Column 1 is 口座名称.
        If myobjMasterMente.EditingMaster = "KOUZA" Then
            '新規処理：口座マスタ追加
            myobjMasterMente.AddKouza()
            '行作成と作成した行の口座名称列を編集するために編集モードにする
            Me.dgvKouzaMaster.CurrentCell = dgvKouzaMaster(1, dgvKouzaMaster.Rows.Count - 1)
            ' BeginEdit raises CellBeginEdit, which records the new row as EditingIndex and clears
            ' UpdatePossible.
            Me.dgvKouzaMaster.BeginEdit(False)
        ElseIf myobjMasterMente.EditingMaster = "HIMOKU" Then
            '新規処理：費目マスタ追加
            myobjMasterMente.AddHimoku()
            '行作成と作成した行のタイプ列を編集するために編集モードにする
            Me.dgvHimokuMaster.CurrentCell = dgvHimokuMaster(1, dgvHimokuMaster.Rows.Count - 1)
            Me.dgvHimokuMaster.BeginEdit(False)
        End If

    End Sub

    ''' <summary>
    ''' セルクリック時に、編集モードに行く前にコンボボックスがクリックされた場合
    '''   コンボボックスのメニューを表示する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgv_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvKouzaMaster.CellClick, dgvHimokuMaster.CellClick

        ' Header clicks report -1 for the row or column index; they are ignored here.
        If e.ColumnIndex < 0 Or e.RowIndex < 0 Then Exit Sub

        '費目マスタの場合
        If myobjMasterMente.EditingMaster = "HIMOKU" Then

            '列がタイプもしくは使用限定口座の場合
            If dgvHimokuMaster.Columns(e.ColumnIndex).Name = "タイプ" Or _
               dgvHimokuMaster.Columns(e.ColumnIndex).Name = "使用限定口座" Then

                'セルがタイプもしくは使用限定口座の場合
                If Not dgvHimokuMaster.Rows(e.RowIndex).Cells(dgvHimokuMaster.Columns(e.ColumnIndex).Name).ReadOnly Then
                    'セル編集モードに移動（2回クリックしないと編集モードにならないため）
                    Me.dgvHimokuMaster.BeginEdit(False)
                    ' The cast holds because only the two combo columns reach this point. Opening
                    ' the list here lets a single click show the choices instead of a second click
                    ' being needed.
                    Dim ec As DataGridViewComboBoxEditingControl = CType(dgvHimokuMaster.EditingControl, DataGridViewComboBoxEditingControl)
                    'コンボボックスメニューの表示
                    ec.DroppedDown = True
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' コンボボックスのメニューが表示される仕組み
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub dgv_EditingControlShowing(ByVal sender As System.Object, _
                                     ByVal e As _
                                     System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) _
                                     Handles dgvKouzaMaster.EditingControlShowing, dgvHimokuMaster.EditingControlShowing
        g_objLog.write("dgvTorihiki_EditingControlShowing", "I", "■イベント：セルを編集するためのコントロールが表示されているが開始")
        ' The grid reuses its editing controls between cells, so the reference kept here is the
        ' control of the combo cell currently being edited. CellValidated reads its SelectedIndex.
        ' Only the Himoku grid has the two named combo columns.
        If TypeOf e.Control Is DataGridViewComboBoxEditingControl Then

            Dim owner As DataGridView = CType(sender, DataGridView)

            If owner.CurrentCell.OwningColumn.Name = "タイプ" _
            Or owner.CurrentCell.OwningColumn.Name = "使用限定口座" Then
                ' keep comboBox control
                dataGridViewComboBox = CType(e.Control, DataGridViewComboBoxEditingControl)
            End If
        End If
        g_objLog.write("dgvTorihiki_EditingControlShowing", "I", "■イベント：セルを編集するためのコントロールが表示されているが完了")
    End Sub

    ''' <summary>
    ''' 選択したセルに対して編集モードが開始された場合に発生します。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvKouzaMaster.CellBeginEdit, dgvHimokuMaster.CellBeginEdit
        ' From here until row validation succeeds or the row is left, UpdatePossible stays False.
        ' This blocks write-back in RowValidated and blocks closing the form.
        g_objLog.write("CellBeginEdit", "I", "■イベント：選択したセルに対して編集モードが開始された場合が開始")

        '処理：編集中行として設定
        myobjMasterMente.EditingIndex = e.RowIndex
        '処理：更新不可に設定
        myobjMasterMente.UpdatePossible = False

        g_objLog.write("CellBeginEdit", "I", "■イベント：選択したセルに対して編集モードが開始された場合が完了")
    End Sub

    Private Sub dgv_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvKouzaMaster.CellPainting, dgvHimokuMaster.CellPainting

        If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) = _
            DataGridViewPaintParts.SelectionBackground Then
            Dim selectionState As DataGridViewElementStates = e.State And DataGridViewElementStates.Selected
        End If

    End Sub

    ''' <summary>
    ''' セルが入力フォーカスを失ったときに発生します。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgv_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvKouzaMaster.CellValidating, dgvHimokuMaster.CellValidating
        ' Only logs whether the current cell has uncommitted changes; e.Cancel is never set, so
        ' cell validation never blocks leaving a cell.
        g_objLog.write("dgv_CellValidating", "I", "■イベント：セルが入力フォーカスを失い、内容の検証が有効が開始")

        '編集中を場合のみ
        If myobjMasterMente.EditingIndex <> -1 Then

            If myobjMasterMente.EditingMaster = "KOUZA" Then
                'セルの変更がコミットされていない場合
                If dgvKouzaMaster.IsCurrentCellDirty Then
                    'セルがコミットされていない変更を含む場合
                    g_objLog.write("dgv_CellValidating", "I", "コミットされていない変更を含む")
                End If
            ElseIf myobjMasterMente.EditingMaster = "HIMOKU" Then
                'セルの変更がコミットされていない場合
                If dgvHimokuMaster.IsCurrentCellDirty Then
                    'セルがコミットされていない変更を含む場合
                    g_objLog.write("dgv_CellValidating", "I", "コミットされていない変更を含む")
                End If
            Else
                ' An unknown EditingMaster skips the closing log and leaves the handler.
                GoTo Next01
            End If

        End If

        g_objLog.write("dgv_CellValidating", "I", "■イベント：セルが入力フォーカスを失い、内容の検証が有効が完了")
Next01:
    End Sub

    ''' <summary>
    ''' セルが検証を完了した後発生します。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgv_CellValidated(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvKouzaMaster.CellValidated, dgvHimokuMaster.CellValidated

        g_objLog.write("dgvTorihiki_CellValidated", "I", "■イベント：セルが検証を完了した後開始")

        ' The combo selections are copied into hidden table columns only while a row is being
        ' edited and the current cell is still in edit mode.
        If myobjMasterMente.EditingIndex <> -1 Then
            Dim dgvCell As DataGridViewCell
            If myobjMasterMente.EditingMaster = "KOUZA" Then
                dgvCell = dgvKouzaMaster.CurrentCell
            ElseIf myobjMasterMente.EditingMaster = "HIMOKU" Then
                dgvCell = dgvHimokuMaster.CurrentCell
            Else
                GoTo Next01
            End If

            g_objLog.write("dgvTorihikiMeisai_CellValidated", "I", "列名：" & dgvCell.OwningColumn.Name & " 値：" & dgvCell.Value)

            '現在のセルが編集中の場合
            If dgvCell.IsInEditMode() Then
                If myobjMasterMente.EditingMaster = "HIMOKU" Then

                    '選択されたアイテムをテーブルに設定
                    If dgvHimokuMaster.CurrentCell.OwningColumn.Name = "タイプ" Then
                        ' The position is stored, not the text, so HimokuCol2's item order must
                        ' stay aligned with HimokuType's rows.
                        myobjMasterMente.HimokuMasterTable.Item(myobjMasterMente.EditingIndex)("タイプ選択インデックス") = dataGridViewComboBox.SelectedIndex
                    End If
                    '選択されたアイテムをテーブルに設定
                    If dgvHimokuMaster.CurrentCell.OwningColumn.Name = "使用限定口座" Then
                        ' Index 0 is the empty "no restriction" entry that
                        ' SetUseOnlyKouzaComboboxItem puts first; it is stored as DBNull.
                        If dataGridViewComboBox.SelectedIndex = 0 Then
                            myobjMasterMente.HimokuMasterTable.Item(myobjMasterMente.EditingIndex)("使用限定口座コード") = DBNull.Value
                        Else
                            ' The minus 1 skips the empty entry, so combo index 2 reads 口座コード from
                            ' KouzaMasterTable row 1.
                            myobjMasterMente.HimokuMasterTable.Item(myobjMasterMente.EditingIndex)("使用限定口座コード") = myobjMasterMente.KouzaMasterTable.Item(dataGridViewComboBox.SelectedIndex - 1)("口座コード")
                        End If
                    End If
                End If
            End If
        End If
        g_objLog.write("dgvTorihiki_CellValidated", "I", "■イベント：セルが検証を完了した後完了")
Next01:
    End Sub

    ''' <summary>
    ''' 行が検証を行っているときに発生します。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgv_RowValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvKouzaMaster.RowValidating, dgvHimokuMaster.RowValidating

        g_objLog.write("dgv_RowValidating", "I", "■イベント：行が検証を行っているときに発生が開始")

        ' For a dirty row, a True result from the check means an error. The message is shown,
        ' e.Cancel keeps focus on the row, and UpdatePossible False stops RowValidated from
        ' writing. A row that was not changed ends the edit instead.
        If myobjMasterMente.EditingIndex <> -1 Then
            If myobjMasterMente.EditingMaster = "KOUZA" Then
                If dgvKouzaMaster.IsCurrentRowDirty Then  '行がコミットされていない変更を含む場合
                    g_objLog.write("dgv_RowValidating", "I", "口座マスタに現在の行がコミットされていない変更を含む")

                    '処理：変更された値は正しいかチェックする
                    If myobjMasterMente.CheckKouzaMaster() = True Then
                        MsgBox(myobjMasterMente.ErrorMessage, MsgBoxStyle.Information, "入力エラー")
                        '処理：更新不可に設定
                        myobjMasterMente.UpdatePossible = False
                        e.Cancel = True
                    Else
                        '処理：更新可能に設定
                        myobjMasterMente.UpdatePossible = True
                    End If
                Else
                    ' An unchanged row that has no 口座コード is handed to EditCancelKouza.
                    ' EditingIndex is then reset so that RowValidated writes nothing for this row.
                    If IsDBNull(myobjMasterMente.KouzaMasterTable.Item(myobjMasterMente.EditingIndex)("口座コード")) Then
                        '処理：キャンセルされた編集を元に戻す
                        myobjMasterMente.EditCancelKouza()
                    End If
                    '処理：編集終了として設定
                    myobjMasterMente.EditingIndex = -1
                    '処理：更新可能に設定
                    myobjMasterMente.UpdatePossible = True
                End If

            ElseIf myobjMasterMente.EditingMaster = "HIMOKU" Then
                ' Same flow as the Kouza branch, using CheckHimokuMaster, 費目コード and
                ' EditCancelHimoku.
                If dgvHimokuMaster.IsCurrentRowDirty Then  '行がコミットされていない変更を含む場合
                    If myobjMasterMente.CheckHimokuMaster() = True Then
                        MsgBox(myobjMasterMente.ErrorMessage, MsgBoxStyle.Information, "入力エラー")
                        '処理：更新不可に設定
                        myobjMasterMente.UpdatePossible = False
                        e.Cancel = True
                    Else
                        '処理：更新可能に設定
                        myobjMasterMente.UpdatePossible = True
                    End If
                Else
                    If IsDBNull(myobjMasterMente.HimokuMasterTable.Item(myobjMasterMente.EditingIndex)("費目コード")) Then
                        '処理：キャンセルされた編集を元に戻す
                        myobjMasterMente.EditCancelHimoku()
                    End If
                    '処理：編集終了として設定
                    myobjMasterMente.EditingIndex = -1
                    '処理：更新可能に設定
                    myobjMasterMente.UpdatePossible = True
                End If
            Else
                GoTo Next01
            End If
        End If
        g_objLog.write("dgv_RowValidating", "I", "■イベント：行が検証を行っているときに発生が完了")
Next01:
    End Sub

    ''' <summary>
    ''' 行が検証を完了した後発生します。
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgv_RowValidated(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvKouzaMaster.RowValidated, dgvHimokuMaster.RowValidated
        g_objLog.write("dgvTorihiki_RowValidated", "I", "■イベント：行が検証を完了した後が開始")

        ' Rows pass only if they are still being edited and were not rejected in RowValidating.
        ' Within the Kouza branch, sort numbers are reset after the write and before the 使用限定口座
        ' items are rebuilt, and the Himoku names are reread, so the combo and the Himoku table
        ' follow renamed, added or reordered accounts.
        If myobjMasterMente.EditingIndex <> -1 AndAlso myobjMasterMente.UpdatePossible Then
            '口座マスタの場合
            If myobjMasterMente.EditingMaster = "KOUZA" Then
                '処理：口座マスタの更新
                myobjMasterMente.UpKouzaMasterData()
                '処理：口座マスタのソート順を設定
                myobjMasterMente.SetKouzaMasterSortCtrlNo()
                '「使用限定口座」を口座マスタ登録状況に併せて構成する
                SetUseOnlyKouzaComboboxItem()
                '費目マスタの使用限定口座名を口座マスタに併せる
                myobjMasterMente.RereadHimokuAftUpKouza()
            ElseIf myobjMasterMente.EditingMaster = "HIMOKU" Then
                '処理：費目マスタの更新
                myobjMasterMente.UpHimokuMasterData()
                '処理：費目マスタのソート順を設定
                myobjMasterMente.SetHimokuMasterSortCtrlNo()
            End If
            '処理：更新可能に設定
            myobjMasterMente.UpdatePossible = True
        End If

        g_objLog.write("dgvTorihiki_RowValidated", "I", "■イベント：行が検証を完了した後が完了")

    End Sub

    ''' <summary>
    ''' 行が入力フォーカスを失い、現在の行ではなくなったときに発生します
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgv_RowLeave(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvKouzaMaster.RowLeave, dgvHimokuMaster.RowLeave
        ' Resets UpdatePossible whenever any row loses focus. RowValidating follows this event and
        ' sets it back to False if the row fails its check.
        g_objLog.write("dgvTorihikiMeisai_RowLeave", "I", "■イベント：行が入力フォーカスを失い、現在の行ではなくなったが開始")

        '処理：更新可能に設定
        myobjMasterMente.UpdatePossible = True

        g_objLog.write("dgvTorihikiMeisai_RowLeave", "I", "■イベント：行が入力フォーカスを失い、現在の行ではなくなったが完了")
    End Sub

    ''' <summary>
    ''' 【削除】ボタン押下
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        Dim deleteFlg As Boolean
        Dim List() As String

        g_objLog.write("cmdDel_Click", "I", "■イベント：削除が開始")

        ' Starts List as a zero-length array, so List.Length counts the codes collected so far.
        ReDim Preserve List(-1)

        '口座マスタの場合
        If myobjMasterMente.EditingMaster = "KOUZA" Then
            ' SelectedRows counts only fully selected rows, so selecting single cells alone is
            ' reported as no selection.
            If dgvKouzaMaster.SelectedRows.Count = 0 Then
                MsgBox("削除する行を選択してください。", MsgBoxStyle.Information, "削除")
                Exit Sub
            Else
                If MsgBox("口座マスタから（" & CStr(dgvKouzaMaster.SelectedRows.Count) & _
                "行）を削除します。よろしいですか。", MsgBoxStyle.YesNo, "削除") = MsgBoxResult.Yes Then
                    '削除可否のチェック
                    For Each row As DataGridViewRow In Me.dgvKouzaMaster.SelectedRows
                        ' All rows are checked before any is deleted, and the first row that
                        ' cannot be deleted stops the loop with nothing removed. For example, with
                        ' three rows selected and the second refused, one code is collected but
                        ' none is deleted. Codes are collected first so deletions cannot shift
                        ' row.Index during the loop.
                        If myobjMasterMente.DeleteCheckKouza( _
                             CStr(myobjMasterMente.KouzaMasterTable.Item(row.Index)("口座コード"))) Then
                            MsgBox(myobjMasterMente.ErrorMessage, _
                                    MsgBoxStyle.Exclamation, "削除")
                            deleteFlg = True
                            Exit For
                        Else
                            ' Grows the array by one, keeping the earlier codes, so the new code
                            ' goes in the last slot.
                            ReDim Preserve List(List.Length)
                            List(List.Length - 1) = _
                              CStr(myobjMasterMente.KouzaMasterTable.Item(row.Index)("口座コード"))
                        End If
                    Next
                    If deleteFlg = True Then    '削除不能のデータがある場合
                        'なにもしない
                    Else                        '削除可能のデータしかない場合
                        ' Deletes by code rather than by row index, so earlier deletions do not
                        ' shift the later targets. Afterwards the 使用限定口座 items are rebuilt.
                        For I = 0 To List.Length - 1
                            myobjMasterMente.DeleteKouza(List(I))
                        Next
                        '「使用限定口座」を口座マスタ登録状況に併せて構成する
                        SetUseOnlyKouzaComboboxItem()
                    End If
                End If
            End If
            ' 費目マスタの場合
        ElseIf myobjMasterMente.EditingMaster = "HIMOKU" Then
            If dgvHimokuMaster.SelectedRows.Count = 0 Then
                MsgBox("削除する行を選択してください。", MsgBoxStyle.Information, "削除")
                Exit Sub
            Else
                If MsgBox("費目マスタから（" & CStr(dgvHimokuMaster.SelectedRows.Count) & _
                "行）を削除します。よろしいですか。", MsgBoxStyle.YesNo, "削除") = MsgBoxResult.Yes Then
                    ' deleteFlg is already False at this point, since the Kouza branch is
                    ' exclusive; this only restates its start value.
                    deleteFlg = False
                    '削除可否のチェック
                    For Each row As DataGridViewRow In Me.dgvHimokuMaster.SelectedRows
                        If myobjMasterMente.DeleteCheckHimoku( _
                             CStr(myobjMasterMente.HimokuMasterTable.Item(row.Index)("費目コード"))) Then
                            MsgBox(myobjMasterMente.ErrorMessage, _
                                    MsgBoxStyle.Exclamation, "削除")
                            deleteFlg = True
                            Exit For
                        Else
                            ReDim Preserve List(List.Length)
                            List(List.Length - 1) = _
                              CStr(myobjMasterMente.HimokuMasterTable.Item(row.Index)("費目コード"))
                        End If
                    Next
                    If deleteFlg = True Then    '削除不能のデータがある場合
                        'なにもしない
                    Else                        '削除可能のデータしかない場合
                        For I = 0 To List.Length - 1
                            myobjMasterMente.DeleteHimoku(List(I))
                        Next
                    End If
                End If
            End If
        End If

        g_objLog.write("cmdDel_Click", "I", "■イベント：削除が完了")

    End Sub

    ''' <summary>
    ''' 【順番→】ボタン押下
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cmdSeq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSeqMin.Click, cmdSeqPlus.Click
        g_objLog.write("cmdDel_Click", "I", "■イベント：↑↓ボタンクリックが開始")

        '口座マスタの場合（行が無く現在のセルが無い時は何もしない）
        If myobjMasterMente.EditingMaster = "KOUZA" And Me.dgvKouzaMaster.CurrentCell IsNot Nothing Then
            ' The button is identified by its control name through late binding on sender;
            ' cmdSeqPlus means "UP". After a Kouza move, the 使用限定口座 items are rebuilt so their
            ' order again mirrors KouzaMasterTable, as CellValidated requires.
            If sender.name = "cmdSeqPlus" Then       'プラスボタン押下
                g_objLog.write("cmdDel_Click", "I", "順番を増やす")
                myobjMasterMente.MoveKouzaSeq(Me.dgvKouzaMaster.CurrentCell.RowIndex, "UP")
            ElseIf sender.name = "cmdSeqMin" Then    'マイナスボタン押下
                g_objLog.write("cmdDel_Click", "I", "順番を減らす")
                myobjMasterMente.MoveKouzaSeq(Me.dgvKouzaMaster.CurrentCell.RowIndex, "DOWN")
            End If
            '「使用限定口座」を口座マスタ登録状況に併せて構成する
            SetUseOnlyKouzaComboboxItem()
            '費目マスタの場合
        ElseIf myobjMasterMente.EditingMaster = "HIMOKU" And Me.dgvHimokuMaster.CurrentCell IsNot Nothing Then
            ' The Himoku branch does not rebuild any combo items after a move.
            If sender.name = "cmdSeqPlus" Then       'プラスボタン押下
                g_objLog.write("cmdDel_Click", "I", "順番を増やす")
                myobjMasterMente.MoveHimokuSeq(Me.dgvHimokuMaster.CurrentCell.RowIndex, "UP")
            ElseIf sender.name = "cmdSeqMin" Then    'マイナスボタン押下
                g_objLog.write("cmdDel_Click", "I", "順番を減らす")
                myobjMasterMente.MoveHimokuSeq(Me.dgvHimokuMaster.CurrentCell.RowIndex, "DOWN")
            End If
        End If

        g_objLog.write("cmdDel_Click", "I", "■イベント：↑↓ボタンクリックが完了")
    End Sub

    ''' <summary>
    ''' フォームが閉じられるときに発生します
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Validate runs the pending cell and row validation of the focused grid before the check.
        ' A row that fails RowValidating therefore leaves UpdatePossible False, and the close is
        ' cancelled.
        g_objLog.write("Form_Closing", "I", "■イベント：フォームが閉じている間が開始")

        'フォームでのフォーカスを破棄
        Me.Validate()
        '更新不可な場合
        If Not myobjMasterMente.UpdatePossible Then
            'イベントキャンセル
            e.Cancel = True
        End If

        g_objLog.write("Form_Closing", "I", "■イベント：フォームが閉じている間が完了")

    End Sub
End Class
