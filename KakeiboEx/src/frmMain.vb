' Main window of a household account book: it loads transaction rows through a search object,
' binds that object's view to an eleven-column grid, and turns grid edit events into updates on
' the same object. Load builds the columns and calls Search, which runs ReadTorihikiData on a
' worker thread while the UI thread polls TorihikiReading and then rebinds DispSimTorihikiView.
' During editing, CellBeginEdit records EditingRowIndex, the cell-validation handlers keep the
' amount columns in step with the chosen expense type, RowValidating checks the row and
' RowValidated writes it back and recalculates balances. An EditingRowIndex of -1 means no row is
' being edited. The new, open and close handlers share a "save changes?" prompt before the loaded
' data is replaced or released.
Imports System.IO
Imports System.Threading
Imports System.Data
Imports System.Drawing.Printing
Imports System.ComponentModel

''' <summary>
''' Holds the grid columns, the search object and the master lists as fields, so that the event
''' handlers below share one view of the loaded data.
''' </summary>
Public Class frmMain

#Region "変数定義"
    ''' <summary>
    ''' Prefix of the window title; the assembly version follows it, then either "（新規）" or the path
    ''' of the open file in full-width brackets.
    ''' </summary>
    Private Const C_TITLE = "家計簿EX"
    ''' <summary>
    ''' Owns the loaded transactions, the search criteria and the editing state (EditingRowIndex,
    ''' UpdateTorihikiNo, ShiharaidateBef). mnuNew_Click replaces it with a fresh instance, which
    ''' discards the current data.
    ''' </summary>
    Private objTorihikiSearch As KakeiboExLogic.clsTorihikiSearch
    ''' <summary>
    ''' Master lists for accounts, expense items and data kinds. Combo box positions are used as row
    ''' indexes into these lists, so each combo must be filled in the same order as its master.
    ''' </summary>
    Private objScreenItem As KakeiboExLogic.clsMasterScreenItem
    ''' <summary>
    ''' The combo editing control of the 費目 or データ種別 cell currently being edited. It is set in
    ''' EditingControlShowing, read by CellValidated for the chosen index and reset to Nothing in
    ''' CellEndEdit.
    ''' </summary>
    Private dataGridViewComboBox As DataGridViewComboBoxEditingControl = Nothing
    ''' <summary>
    ''' Columns are kept as fields so that SetHimokuCmbItem can refill Col5's items whenever the
    ''' account changes; Col2 uses CalendarColumn for date entry.
    ''' </summary>
    Private Col1 As New DataGridViewTextBoxColumn
    Private Col2 As New CalendarColumn
    Private Col3 As New DataGridViewTextBoxColumn
    Private Col4 As New DataGridViewComboBoxColumn
    Private Col5 As New DataGridViewComboBoxColumn
    Private Col6 As New DataGridViewTextBoxColumn
    Private Col7 As New DataGridViewTextBoxColumn
    Private Col8 As New DataGridViewTextBoxColumn
    Private Col9 As New DataGridViewTextBoxColumn
    Private Col10 As New DataGridViewButtonColumn
    Private Col11 As New DataGridViewButtonColumn
    Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
#End Region


#Region "フォームイベント"
    ''' <summary>
    ''' フォームロード
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The log is created first because every later handler writes to g_objLog, and
        ' Form_Closing treats a Nothing log as a sign that Load never ran.
        g_objLog = New KakeiboExLogic.clsLog(g_strCurrentPath & "\KakeiboEx.log")
        g_objLog.write("Form1_Load", "I", "■■■■アプリケーション起動")

        'レシートファイルフォルダのセット（起動時のカレントフォルダ/receipt）
        Dim objDirInfo As System.IO.DirectoryInfo
        ' Receipt files live in this folder and are looked up by transaction number when the ﾚｼｰﾄ
        ' button of a row is clicked.
        g_strReceiptFolder = g_strCurrentPath & "\receipt"
        objDirInfo = New System.IO.DirectoryInfo(g_strReceiptFolder)
        ' The folder is created only when it is missing, so receipts that already exist are kept.
        If objDirInfo.Exists = False Then
            objDirInfo.Create()
        End If

        '取引検索クラスを初期化
        objTorihikiSearch = New KakeiboExLogic.clsTorihikiSearch
        '画面表示用クラスの初期化
        objScreenItem = New KakeiboExLogic.clsMasterScreenItem

        'タイトルセット
        Me.Text = C_TITLE & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "（新規）"

        'メニューの画像セット
        mnuNew.Image = New Bitmap(New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.new.png")), New Size(18, mnuNew.Height))
        ' Unlike mnuNew above, which is scaled to 18 pixels wide and the menu item's height, these
        ' images keep the size stored in the resource.
        mnuOpen.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.open.png"))
        MnuDataUpName.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.save.png"))
        mnuDataUp.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.mod.png"))
        mnuEnd.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.close.png"))
        mnuSummary.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.sum.png"))
        mnuMaserMente.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.mente.png"))
        mnuMeisai.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.msearch.png"))
        mnuChartBalTC.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.chart1.png"))
        mnuChartHimoku.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.chart2.png"))
        mnuCsvImport.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.csvimport.png"))
        mnuManual.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.help.png"))

        '口座コンボボックスの選択肢を追加
        SetKouzaCmbItem()

        'データ種別コンボボックスの選択肢を追加
        cmbDataKind.Items.Clear()
        ' The empty first entry means "any kind". Search turns any SelectedIndex above 0 into
        ' WhereDataKind as a string, so entry k must match row k-1 of DataKindTable; picking the
        ' second kind sends "2".
        cmbDataKind.Items.Add("")
        For i As Int16 = 0 To objScreenItem.DataKindTable.Rows.Count - 1
            cmbDataKind.Items.Add(objScreenItem.DataKindTable.Rows(i)("DATA_KIND_NAME"))
        Next
        ' DropDownList keeps the user from typing a kind that is not in the list.
        cmbDataKind.DropDownStyle = ComboBoxStyle.DropDownList

        '支払日デフォ設定
        dtpDateFrom.Value = New Date(Now.Year, Now.Month, Now.Day, 21, 5, 28, 724)
        ' The custom format limits the text to the date part, and Search passes dtpDateFrom.Text
        ' unchanged as WhereDateFrom, so this is the form the search object receives.
        dtpDateFrom.Format = DateTimePickerFormat.Custom
        dtpDateFrom.CustomFormat = "yyyy/MM/dd"
        dtpDateFrom.Value = DBNull.Value

        '支払日デフォ設定
        dtpDateTo.Value = New Date(Now.Year, Now.Month, Now.Day, 21, 5, 35, 397)
        ' Same date-only format as the from-date, for the same reason: its Text becomes
        ' WhereDateTo.
        dtpDateTo.Format = DateTimePickerFormat.Custom
        dtpDateTo.CustomFormat = "yyyy/MM/dd"
        dtpDateTo.Value = DBNull.Value

        'DataGridViewのカラムの初期化
        Col1.HeaderText = "取引番号"
        ' DataPropertyName binds the column to the DispSimTorihikiView field of the same name, and
        ' Name lets the handlers find cells by that string, as in Cells("入金"). Renaming a header
        ' therefore breaks both the binding and every lookup.
        Col1.DataPropertyName = Col1.HeaderText
        Col1.Name = Col1.HeaderText
        Col1.Width = 80

        Col2.HeaderText = "支払日"
        Col2.DataPropertyName = Col2.HeaderText
        Col2.Name = Col2.HeaderText
        Col2.Width = 85

        Col3.HeaderText = "曜日"
        Col3.DataPropertyName = Col3.HeaderText
        Col3.Name = Col3.HeaderText
        Col3.Width = 36

        Col4.HeaderText = "データ種別"
        Col4.DataPropertyName = Col4.HeaderText
        Col4.Name = Col4.HeaderText
        Col4.Width = 80
        ' The items follow DataKindTable in the same order as cmbDataKind but without the blank
        ' entry. CellValidated stores SelectedIndex + 1 as データ種別ソート番号, so the third entry (index
        ' 2) is stored as 3.
        Col4.Items.Clear()
        For i As Int16 = 0 To objScreenItem.DataKindTable.Rows.Count - 1
            Col4.Items.Add(objScreenItem.DataKindTable.Rows(i)("DATA_KIND_NAME"))
        Next
        Col4.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        Col4.FlatStyle = FlatStyle.Popup

        Col5.HeaderText = "費目"
        Col5.DataPropertyName = Col5.HeaderText
        Col5.Name = Col5.HeaderText
        Col5.Width = 140
        ' No items are added here; SetHimokuCmbItem fills them for the selected account, with a
        ' blank entry at index 0.
        Col5.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        Col5.FlatStyle = FlatStyle.Popup

        Col6.HeaderText = "摘要"
        Col6.DataPropertyName = Col6.HeaderText
        Col6.Name = Col6.HeaderText
        Col6.Width = 200

        Col7.HeaderText = "入金"
        Col7.DataPropertyName = Col7.HeaderText
        Col7.Name = Col7.HeaderText
        Col7.Width = 70
        ' The amount columns are right-aligned; the "c" formats set below show them as currency.
        Col7.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        Col8.HeaderText = "出金"
        Col8.DataPropertyName = Col8.HeaderText
        Col8.Name = Col8.HeaderText
        Col8.Width = 70
        Col8.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        Col9.HeaderText = "残高"
        Col9.DataPropertyName = Col9.HeaderText
        Col9.Name = Col9.HeaderText
        Col9.Width = 70
        Col9.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        Col10.HeaderText = "明細"
        Col10.DataPropertyName = Col10.HeaderText
        Col10.Name = Col10.HeaderText
        Col10.Width = 40
        ' With UseColumnTextForButtonValue every row shows the same caption, and CellContentClick
        ' tells the two button columns apart by column name.
        Col10.UseColumnTextForButtonValue = True
        Col10.Text = "明細"

        Col11.HeaderText = "ﾚｼｰﾄ"
        Col11.DataPropertyName = Col11.HeaderText
        Col11.Name = Col11.HeaderText
        Col11.Width = 40
        Col11.UseColumnTextForButtonValue = True
        Col11.Text = "ﾚｼｰﾄ"

        '各カラムをDataGridViewに追加する
        dgvTorihiki.Columns.Add(Col1)
        dgvTorihiki.Columns.Add(Col2)
        dgvTorihiki.Columns.Add(Col3)
        dgvTorihiki.Columns.Add(Col4)
        dgvTorihiki.Columns.Add(Col5)
        dgvTorihiki.Columns.Add(Col6)
        dgvTorihiki.Columns.Add(Col7)
        dgvTorihiki.Columns.Add(Col8)
        dgvTorihiki.Columns.Add(Col9)
        dgvTorihiki.Columns.Add(Col10)
        dgvTorihiki.Columns.Add(Col11)

        ' Int16 is enough for the total width; with the widths set above the visible columns sum
        ' to 911 pixels.
        Dim wRowWidth As Int16
        ' Indices are zero-based in the order the columns were added: 6, 7 and 8 are 入金, 出金 and
        ' 残高.
        dgvTorihiki.Columns.Item(6).DefaultCellStyle.Format = "c"
        dgvTorihiki.Columns.Item(7).DefaultCellStyle.Format = "c"
        dgvTorihiki.Columns.Item(8).DefaultCellStyle.Format = "c"
        wRowWidth = 0
        ' Only visible columns count. With all eleven visible, 80+85+36+80+140+200+70+70+70+40+40
        ' = 911, and the grid is made 911 plus the row header plus the scroll bar wide so that no
        ' horizontal scroll bar appears.
        For i As Int16 = 0 To dgvTorihiki.Columns.Count - 1
            If dgvTorihiki.Columns.Item(i).Visible Then
                wRowWidth = wRowWidth + dgvTorihiki.Columns.Item(i).Width
            End If
        Next
        dgvTorihiki.Width = wRowWidth + dgvTorihiki.RowHeadersWidth + SystemInformation.VerticalScrollBarWidth
        ' Automatic sizing is switched off so that the widths computed above stay fixed.
        dgvTorihiki.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        dgvTorihiki.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

        dgvTorihiki.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

        ' Header sorting is disabled because the row order comes from the search object's sort
        ' numbers, which MoveSeq and SetSortCtrlNo maintain.
        For Each dgc As DataGridViewColumn In dgvTorihiki.Columns
            '列ヘッダーのクリックをさせないようにする
            dgc.SortMode = DataGridViewColumnSortMode.NotSortable
            'ヘッダーテキストの位置を中央寄せにする
            dgc.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        Next dgc

        'Data GridView再描画を高速化
        EnableDoubleBuffering(Me.dgvTorihiki)

        'DataGridViewに行追加不可属性をセット
        dgvTorihiki.AllowUserToAddRows = False '行追加不可
        ' With AllowUserToAddRows off, new rows come only from AddTorihiki. AutoGenerateColumns
        ' off keeps helper fields of the view such as 費目タイプ, 明細数 and 金額入力値 out of the grid.
        dgvTorihiki.AutoGenerateColumns = False

        ' Must follow SetKouzaCmbItem because it reads cmbKouza.SelectedIndex. The
        ' SelectedIndexChanged event raised while the account list was filled returned early,
        ' since no columns existed at that point.
        SetHimokuCmbItem()

        '初期検索
        Call Search()

        ' Makes the last row current so that the grid scrolls to the end of the list after the
        ' first search.
        If dgvTorihiki.Rows.Count > 0 Then
            dgvTorihiki.CurrentCell = dgvTorihiki(0, dgvTorihiki.Rows.Count - 1)
        End If

        'ステータスイメージセット
        If picStatus.Image IsNot Nothing Then
            ' The previous status image is disposed before it is replaced, which releases its GDI
            ' resources; proc.gif marks work in progress and clip.gif marks idle throughout this
            ' form.
            picStatus.Image.Dispose()
        End If
        picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.clip.gif"))

        lblInfo.Text = "新規作成の場合は「データ」－「マスタメンテナンス」で口座と費目を見直すことを、おすすめします。"
        ' The closing log entry marks the end of start-up in the log file.
        g_objLog.write("Form1_Load", "I", "★★ロードイベントを終了します。")

    End Sub

    ''' <summary>
    ''' Data GridView再描画を高速化
    ''' </summary>
    ''' <param name="control"></param>
    ''' <remarks></remarks>
    Public Sub EnableDoubleBuffering(ByVal control As Control)
        ' DoubleBuffered is a protected property of Control, so it can only be set from outside
        ' through reflection with NonPublic, Instance and SetProperty. This works for any Control
        ' that is passed in.
        control.GetType() _
            .InvokeMember("DoubleBuffered", _
                        Reflection.BindingFlags.NonPublic Or _
                        Reflection.BindingFlags.Instance Or _
                        Reflection.BindingFlags.SetProperty, _
                        Nothing, control, _
                        New Object() {True})

    End Sub

    ''' <summary>
    ''' 口座コンボボックスの選択肢を追加
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetKouzaCmbItem()
        ' Items are added in KouzaMaster order, so combo index i is row i of KouzaMaster;
        ' SetHimokuCmbItem, Search, the charts and the expense-type lookups all rely on this.
        cmbKouza.Items.Clear()
        For i As Int16 = 0 To objScreenItem.KouzaMaster.Count - 1
            cmbKouza.Items.Add(objScreenItem.KouzaMaster.Item(i).Item("KOUZA_NAME"))
        Next
        ' With no accounts SelectedIndex stays -1; the handlers that need an account check
        ' Items.Count = 0 instead of reading the index.
        If cmbKouza.Items.Count > 0 Then
            cmbKouza.SelectedIndex = 0
        End If
        ' Clearing the items and selecting index 0 both raise SelectedIndexChanged, which refills
        ' the expense items and searches again once the grid has columns.
        cmbKouza.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    ''' <summary>
    ''' 費目コンボボックスの要素追加
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetHimokuCmbItem()
        Dim objData As DataView
        Dim wKouzaCode As String

        ' Without accounts the selected index is -1 and there is no account code to look up, so
        ' Col5 keeps its old items.
        If objScreenItem.KouzaMaster.Count > 0 Then
            wKouzaCode = objScreenItem.KouzaMaster.Item(cmbKouza.SelectedIndex).Item("KOUZA_CODE")
            ' The expense items of the selected account are sorted by SORT_NO before they are
            ' listed.
            objData = New DataView(objScreenItem.GetHimokuMaster(wKouzaCode))
            objData.Sort = "SORT_NO"
            Col5.Items.Clear()
            ' The blank entry shifts every expense item by one: combo index n stands for sorted
            ' row n-1, which is why DrawItem, SelectedIndexChanged and CellValidated call
            ' GetHimokuRow with the index minus one. Choosing entry 3 looks up row 2.
            Col5.Items.Add("")
            For i As Int16 = 0 To objData.Count - 1
                Col5.Items.Add(objData.Item(i).Item("HIMOKU_NAME"))
            Next
        End If
    End Sub

    ''' <summary>
    ''' 口座コンボボックスの選択肢が選択されたとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmbKouza_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbKouza.SelectedIndexChanged

        ' During Load this handler already fires while the account list is filled, before any
        ' column exists; leaving here avoids searching into a grid that has no columns.
        If dgvTorihiki.Columns.Count = 0 Then
            Exit Sub
        End If

        '費目コンボボックスの要素追加
        SetHimokuCmbItem()

        ' Expense items and transactions depend on the account, so both are reloaded and the last
        ' row is made current.
        Call Search()
        If dgvTorihiki.Rows.Count > 0 Then
            dgvTorihiki.CurrentCell = dgvTorihiki(0, dgvTorihiki.Rows.Count - 1)
        End If

    End Sub


    ''' <summary>
    ''' 検索ボタンがクリックされたとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click

        '検索処理
        Call Search()

    End Sub

    ''' <summary>
    ''' 新規ボタンがクリックされたとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        ' Log entries bracket each handler so that the order of events can be followed in the log
        ' file.
        g_objLog.write("cmdNew_Click", "I", "■イベント：新規ボタンクリック開始")

        ' With no accounts the grid was never bound by Search, so no transaction can be added.
        If cmbKouza.Items.Count = 0 Then

            MsgBox("口座が登録されていないため、取引を入力できません。マスタメンテナンスで口座を登録してください。", vbInformation, "取引入力")
            Exit Sub

        End If

        ' Clearing the selection first keeps the new row from being added to an existing multi-row
        ' selection.
        dgvTorihiki.ClearSelection()

        '新規取引データ追加
        objTorihikiSearch.AddTorihiki()
        ' AddTorihiki adds an empty row to the bound view; its 取引番号 stays DBNull until the row is
        ' saved.
        g_objLog.write("cmdNew_Click", "I", "行追加完了")

        ' Column 1 is 支払日 on the last row, where the new row appears; BeginEdit then raises
        ' CellBeginEdit, which sets EditingRowIndex and shows the "new entry" message because 取引番号
        ' is DBNull.
        dgvTorihiki.CurrentCell = dgvTorihiki(1, dgvTorihiki.Rows.Count - 1)

        dgvTorihiki.BeginEdit(False)
        g_objLog.write("cmdNew_Click", "I", "新規行を選択完了")

        ' Search gave context menus only to the rows that existed then, so the new row's header
        ' needs it here.
        dgvTorihiki.CurrentRow.HeaderCell.ContextMenuStrip = cmnuDgvRow

        g_objLog.write("cmdNew_Click", "I", "■イベント：新規ボタンクリック完了")
    End Sub

    ''' <summary>
    ''' 振替入力ボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmbTrans_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTrans.Click
        ' wTrans is read after the modal dialog closes; its objTrans carries the two transactions
        ' of the transfer.
        Dim wTrans As frmTrans
        Dim wRet As Int16

        If cmbKouza.Items.Count = 0 Then
            MsgBox("口座が登録されていないため、振替を入力できません。マスタメンテナンスで口座を登録してください。", vbInformation, "振替入力")
            Exit Sub
        End If

        wTrans = New frmTrans
        ' ShowDialog blocks until the transfer form closes, so ProcTrans always sees the finished
        ' input.
        wTrans.ShowDialog()

        ' ProcTrans returns 0 when the transfer was stored and 10 when it was interrupted; any
        ' other value leaves the message unchanged.
        wRet = objTorihikiSearch.ProcTrans(wTrans.objTrans)

        If wRet = 0 Then

            '再描画
            dgvTorihiki.Refresh()
            ' Validate makes the form validate the active control so that the grid reflects the
            ' rows added by the transfer.
            Me.Validate()

            ' Finds the rows whose 取引番号 matches either side of the transfer, gives them the
            ' context menu and briefly enters and leaves edit mode on each. The current cell ends
            ' on the later of the two matching rows.
            For i As Int32 = 0 To dgvTorihiki.RowCount - 1
                If dgvTorihiki.Rows(i).Cells.Item("取引番号").Value = wTrans.objTrans.TorihikiDetailTrnFrom.TorihikiNo _
                    Or dgvTorihiki.Rows(i).Cells.Item("取引番号").Value = wTrans.objTrans.TorihikiDetailTrnTo.TorihikiNo Then
                    dgvTorihiki.Rows.Item(i).HeaderCell.ContextMenuStrip = cmnuDgvRow
                    dgvTorihiki.BeginEdit(False)
                    dgvTorihiki.EndEdit()
                    dgvTorihiki.CurrentCell = dgvTorihiki(1, i)
                End If
            Next

            ' The selection is cleared so the status bar totals do not show the rows touched
            ' above.
            dgvTorihiki.ClearSelection()

            lblInfo.Text = "振替を入力しました。"

        ElseIf wRet = 10 Then

            ' The value 10 from ProcTrans means the transfer dialog was left without storing
            ' anything.
            lblInfo.Text = "振替の入力を中断しました。"

        End If

    End Sub

    ''' <summary>
    ''' DataGridViewのセルをクリックしたとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihiki.CellClick
        ' Index -1 means a header was clicked; header clicks carry no cell to edit.
        If (e.ColumnIndex < 0 Or e.RowIndex < 0) Then
            Exit Sub
        End If

        ' For the two combo columns a single click enters edit mode and drops the list open,
        ' saving the user a second click.
        If dgvTorihiki.Columns.Item(e.ColumnIndex).Name = "費目" Or dgvTorihiki.Columns.Item(e.ColumnIndex).Name = "データ種別" Then
            ' Read-only cells are skipped: CellFormatting locks 費目 for rows with several detail
            ' lines.
            If dgvTorihiki.Rows(e.RowIndex).Cells.Item(dgvTorihiki.Columns.Item(e.ColumnIndex).Name).ReadOnly = False Then
                dgvTorihiki.BeginEdit(False)
                ' After BeginEdit on a combo cell the editing control is a
                ' DataGridViewComboBoxEditingControl, which the cast relies on.
                CType(dgvTorihiki.EditingControl,  _
                   DataGridViewComboBoxEditingControl).DroppedDown = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' セルをクリックされたとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_CellMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvTorihiki.CellMouseDown
        ' An empty grid has no row to select.
        If dgvTorihiki.RowCount > 0 Then
            ' A mouse press on a row header (ColumnIndex -1) selects only that row, so the context
            ' menu, the delete button and the copy command act on exactly the row under the
            ' pointer.
            If e.ColumnIndex < 0 And e.RowIndex >= 0 Then
                dgvTorihiki.ClearSelection()
                dgvTorihiki.Rows.Item(e.RowIndex).Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' セルを編集するためのコントロールが表示されている時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvTorihiki.EditingControlShowing
        Dim dgv As DataGridView

        g_objLog.write("dgvTorihiki_EditingControlShowing", "I", "■イベント：セルを編集するためのコントロールが表示されているが開始")

        '編集のために表示されているコントロールがDataGridViewComboBoxEditingControlか調べる
        If TypeOf e.Control Is DataGridViewComboBoxEditingControl Then

            ' The grid reuses one editing control for all combo cells, so the column must be
            ' checked to decide how the control is set up.
            dgv = CType(sender, DataGridView)

            If dgv.CurrentCell.OwningColumn.Name = "費目" Then
                '表示されているコントロールを取得
                g_objLog.write("dgvTorihiki_EditingControlShowing", "I", "列名：費目")
                dataGridViewComboBox = CType(e.Control, DataGridViewComboBoxEditingControl)
                ' OwnerDrawVariable hands item painting to dataGridViewComboBoxHimoku_DrawItem,
                ' which draws an icon per expense type; items are 14 pixels high and the list
                ' opens up to 300 pixels tall.
                dataGridViewComboBox.DrawMode = DrawMode.OwnerDrawVariable
                dataGridViewComboBox.ItemHeight = 14
                dataGridViewComboBox.DropDownHeight = 300
                ' Both handlers are attached on every showing of the control and removed again in
                ' CellEndEdit; without that removal, repeated edits would stack further
                ' subscriptions on the reused control.
                AddHandler dataGridViewComboBox.DrawItem, AddressOf dataGridViewComboBoxHimoku_DrawItem
                AddHandler dataGridViewComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBoxHimoku_SelectedIndexChanged
            ElseIf dgv.CurrentCell.OwningColumn.Name = "データ種別" Then
                g_objLog.write("dgvTorihiki_EditingControlShowing", "I", "列名：データ種別")
                dataGridViewComboBox = CType(e.Control, DataGridViewComboBoxEditingControl)
                ' Because the control is shared, a データ種別 edit that follows a 費目 edit would
                ' otherwise inherit owner drawing and show no text.
                dataGridViewComboBox.DrawMode = DrawMode.Normal
            End If

        End If

        ' Logged for every editing control, including text and date editors, which fall through
        ' the checks above.
        g_objLog.write("dgvTorihiki_EditingControlShowing", "I", "■イベント：セルを編集するためのコントロールが表示されているが完了")

    End Sub

    Private Sub dataGridViewComboBoxHimoku_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Dim comboBox As DataGridViewComboBoxEditingControl = CType(sender, DataGridViewComboBoxEditingControl)
        Dim wKouzaCode As String
        Dim wType As String
        Dim wFileName As String

        ' Index 0 is the blank entry and -1 means no item; both are left unpainted.
        If e.Index <= 0 Then
            Exit Sub
        End If

        ' The account code selects which expense list GetHimokuRow reads; the combo index is
        ' reduced by one to skip the blank entry.
        wKouzaCode = objScreenItem.KouzaMaster.Item(cmbKouza.SelectedIndex).Item("KOUZA_CODE")
        wType = objScreenItem.GetHimokuRow(e.Index - 1, wKouzaCode).Item("TYPE")

        ' Expense types 1 and 2 are outgoing and incoming payments, 3 and 4 their transfer forms,
        ' each with its own icon. Any other type returns before the background is drawn, so the
        ' item stays blank.
        Select Case wType
            Case "1"
                wFileName = "KakeiboEx.outpay.jpg"
            Case "2"
                wFileName = "KakeiboEx.inpay.jpg"
            Case "3"
                wFileName = "KakeiboEx.trnoutpay.jpg"
            Case "4"
                wFileName = "KakeiboEx.trninpay.jpg"
            Case Else
                Exit Sub
        End Select

        ' 背景の描画
        e.DrawBackground()

        ' 画像を描画（画像とフォントは描画ごとに作るので、描画後に解放する）
        Using objStream As IO.Stream = myAssembly.GetManifestResourceStream(wFileName), bmpType As New Bitmap(objStream), fntItem As New Font(comboBox.Font.FontFamily, 8)
            ' The text is placed to the right of the icon by adding the bitmap's width to the
            ' item's left edge, in an 8-point font of the combo's family.
            e.Graphics.DrawImage(bmpType, e.Bounds.X, e.Bounds.Y)

            ' 文字列の描画
            e.Graphics.DrawString(comboBox.Items(e.Index).ToString(), _
                                  fntItem, _
                                  Brushes.Black, _
                                  e.Bounds.X + bmpType.Width, e.Bounds.Y)
        End Using

        ' フォーカスの四角形を描画
        e.DrawFocusRectangle()

    End Sub

    ''' <summary>
    ''' DataGridViewの費目コンボボックスのイベントハンドラ
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dataGridViewComboBoxHimoku_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim comboBox As DataGridViewComboBoxEditingControl = CType(sender, DataGridViewComboBoxEditingControl)
        Dim wKouzaCode As String
        Dim wType As String

        g_objLog.write("dataGridViewComboBoxHimoku_SelectedIndexChanged", "I", "■イベント：DataGridViewの費目コンボボックスのイベントハンドラが開始")

        ' Index 0 is the blank entry, which carries no type and so changes nothing.
        If comboBox.SelectedIndex > 0 Then

            wKouzaCode = objScreenItem.KouzaMaster.Item(cmbKouza.SelectedIndex).Item("KOUZA_CODE")
            ' The type is read from the expense list of the current account, offset by one for the
            ' blank entry.
            wType = objScreenItem.GetHimokuRow(comboBox.SelectedIndex - 1, wKouzaCode).Item("TYPE")

            ' The type decides which amount is editable: 1 and 3 leave only 出金 open, 2 and 4 only
            ' 入金. CellValidating, CellValidated and CellFormatting use the same mapping and must
            ' be kept in step with it.
            If wType = "1" Or wType = "3" Then
                dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("入金").ReadOnly = True
                dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("出金").ReadOnly = False
            ElseIf wType = "2" Or wType = "4" Then
                dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("入金").ReadOnly = False
                dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("出金").ReadOnly = True
            End If

        End If

        g_objLog.write("dataGridViewComboBoxHimoku_SelectedIndexChanged", "I", "■イベント：DataGridViewの費目コンボボックスのイベントハンドラが完了")

    End Sub

    ''' <summary>
    ''' 選択したセルに対して編集モードが開始
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvTorihiki.CellBeginEdit
        ' Every cell edit, including the first edit on a new row, passes through here.
        g_objLog.write("CellBeginEdit", "I", "■イベント：選択したセルに対して編集モードが開始")

        ' From here on the validation handlers treat this row as being edited; RowValidating and
        ' RowValidated set the value back to -1 when editing ends.
        objTorihikiSearch.EditingRowIndex = e.RowIndex

        '下部メッセージをセット
        If IsDBNull(objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("取引番号")) Then
            lblInfo.Text = "新規入力中です。キャンセルする場合はESCキーを押してください。"
        Else
            lblInfo.Text = "編集中です。キャンセルする場合はESCキーを押してください。"
        End If

        If dgvTorihiki.Columns.Item(e.ColumnIndex).Name = "支払日" Then
            ' The payment date before the change is kept in ShiharaidateBef; a row without a date
            ' leaves the previous value in place.
            If Not IsDBNull(objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("支払日")) Then
                objTorihikiSearch.ShiharaidateBef = objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("支払日")
            End If
        ElseIf dgvTorihiki.Columns.Item(e.ColumnIndex).Name = "出金" _
                Or dgvTorihiki.Columns.Item(e.ColumnIndex).Name = "入金" Then

            ' The editor shows the raw 金額入力値 of the row instead of the currency-formatted cell
            ' value, so the user edits the number itself.
            dgvTorihiki.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("金額入力値")

        End If

        g_objLog.write("CellBeginEdit", "I", "■イベント：選択したセルに対して編集モードが完了")

    End Sub

    ''' <summary>
    ''' セルを描画するとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvTorihiki.CellPainting
        ' Only the selection-background part of a selected cell is looked at here.
        If (e.PaintParts And DataGridViewPaintParts.SelectionBackground) = DataGridViewPaintParts.SelectionBackground Then
            Select Case e.State And DataGridViewElementStates.Selected
                Case DataGridViewElementStates.Selected
                    Exit Sub
            End Select
        End If

    End Sub

    ''' <summary>
    ''' セルが入力フォーカスを失い、内容の検証が有効時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvTorihiki.CellValidating
        ' Runs when focus leaves a cell; cancelling here keeps focus in the cell.
        g_objLog.write("dgvTorihiki_CellValidating", "I", "■イベント：セルが入力フォーカスを失い、内容の検証が有効が開始")

        ' Nothing is checked when no row was entered through CellBeginEdit.
        If objTorihikiSearch.EditingRowIndex = -1 Then

            '何もしない

        Else
            ' An unchanged cell needs no check.
            If dgvTorihiki.IsCurrentCellDirty Then
                g_objLog.write("dgvTorihiki_CellValidating", "I", "現在のセルがコミットされていない変更を含んでいる")
                If objTorihikiSearch.EditingRowIndex <> -1 _
                    AndAlso (dgvTorihiki.CurrentCell.OwningColumn.Name = "入金" Or dgvTorihiki.CurrentCell.OwningColumn.Name = "出金") Then
                    Dim wHimokuType As String
                    wHimokuType = objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("費目タイプ")
                    ' VB's And binds tighter than Or, so this reads as (outgoing type and 出金
                    ' column) or (incoming type and 入金 column): only the amount that the expense
                    ' type allows is checked.
                    If (wHimokuType = "1" Or wHimokuType = "3") And dgvTorihiki.CurrentCell.OwningColumn.Name = "出金" _
                        Or (wHimokuType = "2" Or wHimokuType = "4") And dgvTorihiki.CurrentCell.OwningColumn.Name = "入金" Then
                        '出金金額の入力チェック
                        If objTorihikiSearch.CalcKingaku(e.FormattedValue) <> 0 Then
                            e.Cancel = True
                        End If
                    End If

                End If
            End If
        End If

        g_objLog.write("dgvTorihiki_CellValidating", "I", "■イベント：セルが入力フォーカスを失い、内容の検証が有効が完了")

    End Sub

    ''' <summary>
    ''' セルが検証を完了した後
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihiki.CellValidated
        Dim wOldHimokuType As String
        Dim wOldInOut As String = ""
        Dim wNewHimokuType As String
        Dim wNewInOut As String = ""
        Dim wCell As DataGridViewCell

        g_objLog.write("dgvTorihiki_CellValidated", "I", "■イベント：セルが検証を完了した後が開始")

        ' Without a row under edit there is nothing to carry into the view.
        If objTorihikiSearch.EditingRowIndex = -1 Then

            '何もしない

        Else

            g_objLog.write("dgvTorihiki_CellValidated", "I", "列名：" & dgvTorihiki.CurrentCell.OwningColumn.Name)
            wCell = dgvTorihiki.CurrentCell

            ' Only a cell still in edit mode has a new value to carry over.
            If wCell.IsInEditMode Then

                ' A DBNull 費目タイプ means no expense has been chosen yet, so there is no rule for
                ' which amount applies.
                If (dgvTorihiki.CurrentCell.OwningColumn.Name = "入金" Or dgvTorihiki.CurrentCell.OwningColumn.Name = "出金") _
                    AndAlso Not IsDBNull(objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("費目タイプ")) Then

                    wOldHimokuType = objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("費目タイプ")
                    If (wOldHimokuType = "1" Or wOldHimokuType = "3") And dgvTorihiki.CurrentCell.OwningColumn.Name = "出金" _
                        Or (wOldHimokuType = "2" Or wOldHimokuType = "4") And dgvTorihiki.CurrentCell.OwningColumn.Name = "入金" Then
                        ' The accepted amount is passed to CalcKingaku a second time, now as the
                        ' committed cell value, for the editable side only.
                        objTorihikiSearch.CalcKingaku(wCell.Value)
                    End If
                End If

                ' Combo position k is stored as sort number k + 1, so the third data kind (index
                ' 2) gets 3.
                If dgvTorihiki.CurrentCell.OwningColumn.Name = "データ種別" AndAlso dataGridViewComboBox IsNot Nothing Then
                    objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("データ種別ソート番号") = dataGridViewComboBox.SelectedIndex + 1
                End If

                If dgvTorihiki.CurrentCell.OwningColumn.Name = "費目" AndAlso dataGridViewComboBox IsNot Nothing AndAlso dataGridViewComboBox.SelectedIndex > 0 Then
                    ' The stored index skips the blank entry: choosing combo item 4 stores 3, the
                    ' zero-based position in the sorted expense list.
                    objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("費目選択インデックス") = dataGridViewComboBox.SelectedIndex - 1

                    ' The direction of the old expense type is worked out before it is
                    ' overwritten, so that a change of direction can be detected below.
                    If IsDBNull(objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("費目タイプ")) Then
                        wOldHimokuType = ""
                        wOldInOut = ""
                    Else
                        wOldHimokuType = objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("費目タイプ")
                        If wOldHimokuType = "1" Or wOldHimokuType = "3" Then
                            wOldInOut = "OUT"
                        ElseIf wOldHimokuType = "2" Or wOldHimokuType = "4" Then
                            wOldInOut = "IN"
                        End If
                    End If

                    Dim wKouzaCode As String
                    wKouzaCode = objScreenItem.KouzaMaster.Item(cmbKouza.SelectedIndex).Item("KOUZA_CODE")
                    ' The new type is taken from the expense list of the selected account at the
                    ' same shifted index.
                    objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("費目タイプ") = objScreenItem.GetHimokuRow(dataGridViewComboBox.SelectedIndex - 1, wKouzaCode).Item("TYPE")

                    wNewHimokuType = objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("費目タイプ")
                    ' The editable amount side is switched to match the new type, using the same
                    ' mapping as the combo's SelectedIndexChanged handler.
                    If wNewHimokuType = "1" Or wNewHimokuType = "3" Then
                        wNewInOut = "OUT"
                        dgvTorihiki.Rows.Item(objTorihikiSearch.EditingRowIndex).Cells("入金").ReadOnly = True
                        dgvTorihiki.Rows.Item(objTorihikiSearch.EditingRowIndex).Cells("出金").ReadOnly = False
                    ElseIf wNewHimokuType = "2" Or wNewHimokuType = "4" Then
                        wNewInOut = "IN"
                        dgvTorihiki.Rows.Item(objTorihikiSearch.EditingRowIndex).Cells("入金").ReadOnly = False
                        dgvTorihiki.Rows.Item(objTorihikiSearch.EditingRowIndex).Cells("出金").ReadOnly = True
                    End If

                    ' When the direction changes, the amount moves to the other column. A row of
                    ' type 2 with 入金 1000 that is switched to a type 1 expense gets 出金 1000 in
                    ' both the cell and the view, and 入金 becomes 0. An old direction of "" also
                    ' counts as a change.
                    If wNewHimokuType <> "" And Not wOldInOut = wNewInOut Then
                        'セルの金額が実際は切り替わっていないのに、見た目が逆で入っているので、切替する
                        If wNewHimokuType = "1" Or wNewHimokuType = "3" Then
                            ' Only a cell that holds a value is moved; a Nothing cell leaves both
                            ' columns as they are.
                            If Not dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("入金").Value Is Nothing Then

                                '金額入力値セット
                                dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("出金").Value = dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("入金").Value
                                objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("出金") = objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("入金")
                                objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("入金") = 0
                                dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("入金").Value = 0

                            End If

                        ElseIf wNewHimokuType = "2" Or wNewHimokuType = "4" Then

                            ' Mirror case for a change to an incoming type: 出金 moves to 入金 and 出金
                            ' becomes 0.
                            If Not dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("出金").Value Is Nothing Then

                                '金額入力値セット
                                dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("入金").Value = dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("出金").Value
                                objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("入金") = objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("出金")
                                objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("出金") = 0
                                dgvTorihiki.Rows.Item(dgvTorihiki.CurrentCell.RowIndex).Cells("出金").Value = 0

                            End If
                        End If

                    End If
                End If

            End If

        End If

        g_objLog.write("dgvTorihiki_CellValidated", "I", "■イベント：セルが検証を完了した後が完了")

    End Sub

    ''' <summary>
    ''' 選択したセルに対して編集モードが完了
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihiki.CellEndEdit
        g_objLog.write("dgvTorihiki_CellEndEdit", "I", "■イベント：選択したセルに対して編集モードが完了が開始")


        ' The field is reset after the handlers are removed, so the next combo edit starts with a
        ' single subscription and no stale SelectedIndex is read.
        If dataGridViewComboBox IsNot Nothing Then
            'デリゲートを戻しておかないと、常にイベントが発生しまくってしまう（セレクトチェンジイベントまで起こらないときがある）
            RemoveHandler dataGridViewComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBoxHimoku_SelectedIndexChanged
            RemoveHandler dataGridViewComboBox.DrawItem, AddressOf dataGridViewComboBoxHimoku_DrawItem
            dataGridViewComboBox = Nothing
        End If

        ' Logs the committed value of the cell that was just edited.
        g_objLog.write("dgvTorihiki_CellEndEdit", "I", "列に入力されている値：" & dgvTorihiki.CurrentCell.Value)

        g_objLog.write("dgvTorihiki_CellEndEdit", "I", "■イベント：選択したセルに対して編集モードが完了が完了")

    End Sub

    ''' <summary>
    ''' 行が検証を行っているとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvTorihiki.RowValidating

        ' Row-level check that runs when focus leaves a row; cancelling keeps the user on the row.
        g_objLog.write("dgvTorihiki_RowValidating", "I", "■イベント：行が検証を行っているときが開始")

        ' Rows that were only looked at, never edited, are not checked.
        If objTorihikiSearch.EditingRowIndex = -1 Then

            '何もしない

        Else

            g_objLog.write("dgvTorihiki_RowValidating", "I", "編集中の行有り：" & objTorihikiSearch.EditingRowIndex)

            ' A dirty row is logged cell by cell and then field by field from the view, so that
            ' grid and data can be compared in the log when saving fails.
            If dgvTorihiki.IsCurrentRowDirty Then
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "現在の行がコミットされていない変更を含む")


                For i As Int32 = 0 To dgvTorihiki.CurrentRow.Cells.Count - 1
                    g_objLog.write("dgvTorihiki_RowValidatingd", "I", "セルの値(" & CStr(i) & ")" & dgvTorihiki.CurrentRow.Cells(i).Value)
                Next
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "clsTorihikiSearch: 取引検索の値▼▼▼▼")
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "取引番号：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("取引番号"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "支払日：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("支払日"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "曜日：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("曜日"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "データ種別：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("データ種別"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "費目：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("費目"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "摘要：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("摘要"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "入金：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("入金"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "出金：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("出金"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "残高：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("残高"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "金額入力値：" & objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("金額入力値"))
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "clsTorihikiSearch: 取引検索の値▲▲▲▲")

                '入力値チェック
                If objTorihikiSearch.CheckValue() Then
                    MsgBox(objTorihikiSearch.ErrMessage, MsgBoxStyle.Information, "入力エラー")
                    e.Cancel = True
                Else

                    ' Setting UpdateTorihikiNo is what makes RowValidated store the row.
                    objTorihikiSearch.UpdateTorihikiNo = dgvTorihiki.Rows(e.RowIndex).Cells("取引番号").Value

                End If

            Else

                ' The row was left without changes.
                g_objLog.write("dgvTorihiki_RowValidatingd", "I", "現在の行がコミットされていない変更を含まない")

                ' A never-stored row (DBNull 取引番号) with no changes is dropped, so pressing the new
                ' button and moving away discards the empty row.
                If IsDBNull(objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex)("取引番号")) Then
                    objTorihikiSearch.DeleteTorihiki(objTorihikiSearch.EditingRowIndex)
                End If

                ' The editing state is reset in full so that the next edit starts fresh.
                objTorihikiSearch.EditingRowIndex = -1
                objTorihikiSearch.ShiharaidateBef = ""
                objTorihikiSearch.UpdateTorihikiNo = ""

                lblInfo.Text = "編集をキャンセルしました。"

            End If

        End If

        g_objLog.write("dgvTorihiki_RowValidating", "I", "■イベント：行が検証を行っているときが完了")
    End Sub

    ''' <summary>
    ''' 行が検証を完了した後
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihiki.RowValidated
        ' Runs after RowValidating has accepted the row; stores the row when RowValidating marked
        ' it.
        g_objLog.write("dgvTorihiki_RowValidated", "I", "■イベント：行が検証を完了した後が開始")
        If objTorihikiSearch.EditingRowIndex = -1 Then

            '何もしない

        Else

            g_objLog.write("dgvTorihiki_RowValidated", "I", "編集中行有り：" & objTorihikiSearch.EditingRowIndex)

            ' An empty UpdateTorihikiNo means RowValidating did not mark the row for saving, so
            ' only the scrolling below applies.
            If Not objTorihikiSearch.UpdateTorihikiNo = "" Then
                g_objLog.write("dgvTorihiki_RowValidated", "I", "保存対象取引番号有り：" & objTorihikiSearch.UpdateTorihikiNo)
                '取引番号が入っているとき

                objTorihikiSearch.SelectKouzaIndex = cmbKouza.SelectedIndex

                'データグリッド上の値をデータへ反映
                Try
                    ' SelectKouzaIndex is set first so that the row is stored for the account
                    ' shown in the combo box.
                    objTorihikiSearch.UpTorihikiData()
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "取引入力エラー")
                    ' When storing fails the row is removed from the view after the message, and
                    ' the handler ends before the balance step.
                    objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex).Delete()
                    Exit Sub
                End Try

                g_objLog.write("dgvTorihiki_RowValidated", "I", "データへ反映完了")

                '前回残高の更新
                objTorihikiSearch.UpBalance()

                lblInfo.Text = "取引を変更しました。"

                ' Clearing both values ends the edit; a later RowValidated for the same row then
                ' skips saving.
                objTorihikiSearch.EditingRowIndex = -1
                objTorihikiSearch.UpdateTorihikiNo = ""

                '←↓ソート用番号セット
                objTorihikiSearch.SetSortCtrlNo()

            End If

            ' Keeps the row that was just stored in view by scrolling to it when its first cell is
            ' off screen.
            If Not dgvTorihiki.Item(0, e.RowIndex).Displayed Then
                dgvTorihiki.FirstDisplayedScrollingRowIndex = e.RowIndex
            End If

        End If
        g_objLog.write("dgvTorihiki_RowValidated", "I", "■イベント：行が検証を完了した後が完了")
    End Sub


    ''' <summary>
    ''' 行が入力フォーカスを失い、現在の行ではなくなったとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihiki.RowLeave

        ' Only logs; the row work is done in RowValidating and RowValidated.
        g_objLog.write("dgvTorihiki_RowLeave", "I", "■イベント：行が入力フォーカスを失い、現在の行ではなくなったが開始")

        g_objLog.write("dgvTorihiki_RowLeave", "I", "■イベント：行が入力フォーカスを失い、現在の行ではなくなったが完了")

    End Sub

    ''' <summary>
    ''' 新規データ作成
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        ' The dialog is only shown when there are unsaved changes and no file path yet.
        Dim newFileDialog As New SaveFileDialog
        Dim wRet As Int16

        ' CheckMod reports unsaved changes. Yes saves (through the dialog when no path is set, and
        ' cancelling it aborts), No discards and Cancel aborts; the same prompt appears in the
        ' open handlers and in Form_Closing.
        If objTorihikiSearch.CheckMod() Then
            ' The message box result is kept in wRet and compared with MsgBoxResult values.
            wRet = MsgBox("データに変更があります。保存しますか。 ", MsgBoxStyle.YesNoCancel, "終了")
            If wRet = MsgBoxResult.Yes Then

                '現在開いているファイル名が設定されていない場合は保存ダイアログ表示
                If objTorihikiSearch.XmlPath = "" Then
                    'ファイル名デフォルト設定
                    newFileDialog.FileName = "新しいファイル.xml"
                    ' Unlike the other save dialogs, this one starts in the root of drive C rather
                    ' than in g_strCurrentPath.
                    newFileDialog.InitialDirectory = "C:\"
                    newFileDialog.Filter = "XMLファイル(*.xml)|*.xml"
                    newFileDialog.FilterIndex = 2
                    newFileDialog.Title = "保存先のファイルを選択してください"
                    newFileDialog.RestoreDirectory = True
                    newFileDialog.OverwritePrompt = True
                    newFileDialog.CheckPathExists = True
                    If newFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        'save!
                        objTorihikiSearch.UpDataNamed(newFileDialog.FileName)
                    Else
                        'キャンセル
                        Exit Sub
                    End If
                Else
                    ' With a known path the data is written back to the same file without a
                    ' dialog.
                    objTorihikiSearch.UpData()
                End If
            ElseIf wRet = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ' A fresh search object holds no data and no file path, so the next save asks for a file
        ' name.
        objTorihikiSearch = New KakeiboExLogic.clsTorihikiSearch
        ' InitReadDataAfter reloads the masters and combos and searches, so the grid shows the
        ' state of the new object.
        Me.InitReadDataAfter()

        Me.Text = C_TITLE & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "（新規）"

        lblInfo.Text = "新規作成の場合は「データ」－「マスタメンテナンス」で口座と費目を見直すことを、おすすめします。"

    End Sub

    ''' <summary>
    ''' ファイルを開く
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        ' The open dialog is shown only after the save prompt has been answered.
        Dim openFileDialog As New OpenFileDialog
        Dim wNewFilePath As String
        Dim wErr As Boolean
        Dim wRet As Int16
        Dim newFileDialog As New SaveFileDialog

        'カレントデータが変更されていたら保存ダイアログ表示
        If objTorihikiSearch.CheckMod() Then
            wRet = MsgBox("データに変更があります。保存しますか。 ", MsgBoxStyle.YesNoCancel, "終了")
            If wRet = MsgBoxResult.Yes Then

                '現在開いているファイル名が設定されていない場合は保存ダイアログ表示
                If objTorihikiSearch.XmlPath = "" Then
                    'ファイル名デフォルト設定
                    newFileDialog.FileName = "新しいファイル.xml"
                    ' This save dialog starts in the application folder.
                    newFileDialog.InitialDirectory = g_strCurrentPath
                    newFileDialog.Filter = "XMLファイル(*.xml)|*.xml"
                    newFileDialog.FilterIndex = 2
                    newFileDialog.Title = "保存先のファイルを選択してください"
                    newFileDialog.RestoreDirectory = True
                    newFileDialog.OverwritePrompt = True
                    newFileDialog.CheckPathExists = True
                    If newFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        'save!
                        objTorihikiSearch.UpDataNamed(newFileDialog.FileName)
                    Else
                        'キャンセル
                        Exit Sub
                    End If
                Else
                    objTorihikiSearch.UpData()
                End If
            ElseIf wRet = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ' Only XML files are offered, and CheckFileExists refuses names that do not exist.
        openFileDialog.InitialDirectory = g_strCurrentPath
        openFileDialog.Filter = "XMLファイル(*.xml)|*.xml"
        openFileDialog.FilterIndex = 2
        openFileDialog.Title = "開くファイルを選択してください"
        openFileDialog.RestoreDirectory = True
        openFileDialog.CheckFileExists = True

        If openFileDialog.ShowDialog() = DialogResult.OK Then
            wNewFilePath = openFileDialog.FileName
            wErr = False
            Try
                ' The busy message and image are set and repainted before the read, since
                ' ReadXmlData runs on the UI thread and nothing repaints until it returns.
                Me.lblInfo.Text = "読み出し中・・・"
                If picStatus.Image IsNot Nothing Then
                    picStatus.Image.Dispose()
                End If
                picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.proc.gif"))
                Me.Refresh()
                picStatus.Refresh()
                ' Any exception from the read is shown and wErr stops the screen from being
                ' rebuilt.
                objTorihikiSearch.ReadXmlData(wNewFilePath)
            Catch ex As Exception
                MsgBox("家計簿EXデータの読み出しに失敗しました。" & ex.Message)
                wErr = True
            End Try
            If wErr = False Then
                ' After a successful read the masters, combos and grid are rebuilt and the title
                ' shows the path now held in XmlPath.
                Me.InitReadDataAfter()
                Me.Text = C_TITLE & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "（" & objTorihikiSearch.XmlPath & "）"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Imports data from an mdb file through ReadAccessData after the same save prompt as the other
    ''' open handler; the title is left as it was.
    ''' </summary>
    Private Sub mnuOpenOldVerData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenOldVerData.Click
        Dim openFileDialog As New OpenFileDialog
        Dim wNewFilePath As String
        Dim wErr As Boolean
        Dim wRet As Int16
        Dim newFileDialog As New SaveFileDialog

        'カレントデータが変更されていたら保存ダイアログ表示
        If objTorihikiSearch.CheckMod() Then
            ' Same three-way prompt as in mnuOpen_Click.
            wRet = MsgBox("データに変更があります。保存しますか。 ", MsgBoxStyle.YesNoCancel, "終了")
            If wRet = MsgBoxResult.Yes Then

                '現在開いているファイル名が設定されていない場合は保存ダイアログ表示
                If objTorihikiSearch.XmlPath = "" Then
                    'ファイル名デフォルト設定
                    newFileDialog.FileName = "新しいファイル.xml"
                    newFileDialog.InitialDirectory = g_strCurrentPath
                    newFileDialog.Filter = "XMLファイル(*.xml)|*.xml"
                    newFileDialog.FilterIndex = 2
                    newFileDialog.Title = "保存先のファイルを選択してください"
                    newFileDialog.RestoreDirectory = True
                    newFileDialog.OverwritePrompt = True
                    newFileDialog.CheckPathExists = True
                    If newFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        'save!
                        objTorihikiSearch.UpDataNamed(newFileDialog.FileName)
                    Else
                        'キャンセル
                        Exit Sub
                    End If
                Else
                    objTorihikiSearch.UpData()
                End If
            ElseIf wRet = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        openFileDialog.InitialDirectory = g_strCurrentPath
        ' Only mdb files are offered here.
        openFileDialog.Filter = "mdbファイル(*.mdb)|*.mdb"
        openFileDialog.FilterIndex = 2
        openFileDialog.Title = "開くファイルを選択してください"
        openFileDialog.RestoreDirectory = True
        openFileDialog.CheckFileExists = True

        If openFileDialog.ShowDialog() = DialogResult.OK Then
            wNewFilePath = openFileDialog.FileName
            wErr = False
            Try
                ' Unlike the XML open, no busy message or image is shown before this read.
                objTorihikiSearch.ReadAccessData(wNewFilePath)
            Catch ex As Exception
                MsgBox("家計簿EXデータの読み出しに失敗しました。" & ex.Message)
                wErr = True
            End Try
            If wErr = False Then
                ' The screen is rebuilt only after a successful read.
                Me.InitReadDataAfter()
            End If
        End If
    End Sub

    ''' <summary>
    ''' データ読込後の初期処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitReadDataAfter()

        'リソースクラス
        objScreenItem = New KakeiboExLogic.clsMasterScreenItem

        '口座コンボボックスの選択肢を追加
        SetKouzaCmbItem()

        '費目コンボボックスの要素追加
        SetHimokuCmbItem()

        '検索条件の初期化
        dtpDateFrom.Text = Now.Year & "/01/01"
        ' The from-date is set to January 1 of the current year and checked, so the first search
        ' after loading starts there; the to-date keeps its current state.
        dtpDateFrom.Checked = True

        '初期検索
        Call Search()


    End Sub

    ''' <summary>
    ''' 名前を付けてデータ保存メニュークリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuDataUpName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuDataUpName.Click
        ' Save under a new name: the dialog is always shown, whether or not a path is known.
        Dim newFileDialog As New SaveFileDialog

        If picStatus.Image IsNot Nothing Then
            picStatus.Image.Dispose()
        End If
        ' The busy image stays during the dialog and the save.
        picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.proc.gif"))

        'ファイル名デフォルト設定
        newFileDialog.FileName = "新しいファイル.xml"
        newFileDialog.InitialDirectory = g_strCurrentPath
        newFileDialog.Filter = "XMLファイル(*.xml)|*.xml"
        newFileDialog.FilterIndex = 2
        newFileDialog.Title = "保存先のファイルを選択してください"
        newFileDialog.RestoreDirectory = True
        newFileDialog.OverwritePrompt = True
        newFileDialog.CheckPathExists = True
        ' Cancelling the dialog writes nothing and leaves the title and message unchanged.
        If newFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            'save!
            objTorihikiSearch.UpDataNamed(newFileDialog.FileName)
            ' The title takes the path that UpDataNamed stored in XmlPath.
            Me.Text = C_TITLE & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "（" & objTorihikiSearch.XmlPath & "）"
            lblInfo.Text = "保存しました。（" & CStr(Now) & "完了）"
        End If
        ' The idle image is restored whether or not the file was saved.
        If picStatus.Image IsNot Nothing Then
            picStatus.Image.Dispose()
        End If
        picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.clip.gif"))
    End Sub

    ''' <summary>
    ''' データ保存メニュークリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuDataUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDataUp.Click
        ' The dialog is only used when no file path is known yet.
        Dim newFileDialog As New SaveFileDialog

        If picStatus.Image IsNot Nothing Then
            picStatus.Image.Dispose()
        End If
        picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.proc.gif"))

        '現在開いているファイル名が設定されていない場合は保存ダイアログ表示
        If objTorihikiSearch.XmlPath = "" Then
            'ファイル名デフォルト設定
            newFileDialog.FileName = "新しいファイル.xml"
            ' A first save asks for a file name in the application folder.
            newFileDialog.InitialDirectory = g_strCurrentPath
            newFileDialog.Filter = "XMLファイル(*.xml)|*.xml"
            newFileDialog.FilterIndex = 2
            newFileDialog.Title = "保存先のファイルを選択してください"
            newFileDialog.RestoreDirectory = True
            newFileDialog.OverwritePrompt = True
            newFileDialog.CheckPathExists = True
            If newFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                '保存実行
                objTorihikiSearch.UpDataNamed(newFileDialog.FileName)
                ' After a first save the title shows the newly chosen path.
                Me.Text = C_TITLE & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "（" & objTorihikiSearch.XmlPath & "）"
                lblInfo.Text = "保存しました。（" & CStr(Now) & "完了）"
            End If
        Else
            ' With a known path the data is written back to the same file.
            objTorihikiSearch.UpData()
            lblInfo.Text = "保存しました。（" & CStr(Now) & "完了）"
        End If

        If picStatus.Image IsNot Nothing Then
            picStatus.Image.Dispose()
        End If
        ' The idle image returns whether the save happened or the dialog was cancelled.
        picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.clip.gif"))

    End Sub

    ''' <summary>
    ''' データグリッド上で選択行が変った時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvTorihiki.SelectionChanged
        Dim decNyukin As Decimal
        Dim decShukkin As Decimal
        Dim decGoukei As Decimal

        ' With no whole rows selected the status text is cleared.
        If dgvTorihiki.SelectedRows.Count > 0 Then

            decNyukin = 0
            decShukkin = 0

            For i As Int32 = 0 To dgvTorihiki.SelectedRows.Count - 1

                If Not IsDBNull(dgvTorihiki.SelectedRows(i).Cells.Item("入金").Value) Then
                    decNyukin = decNyukin + CDec(dgvTorihiki.SelectedRows(i).Cells.Item("入金").Value)
                End If

                If Not IsDBNull(dgvTorihiki.SelectedRows(i).Cells.Item("出金").Value) Then
                    decShukkin = decShukkin + CDec(dgvTorihiki.SelectedRows(i).Cells.Item("出金").Value)
                End If
            Next

            ' The total is deposits minus withdrawals, so it can be negative.
            decGoukei = decNyukin - decShukkin

            ' "#,0" groups thousands and drops decimals.
            stbInfo1.Text = "入金計：" & decNyukin.ToString("#,0") & " 出金計：" & decShukkin.ToString("#,0") & "　合計：" & decGoukei.ToString("#,0")

        Else
            stbInfo1.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' DataGridView描画時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvTorihiki.CellFormatting
        ' Runs for every cell as it is painted, so the ReadOnly and colour settings below are
        ' reapplied on each repaint.
        Dim iRowIndex As Long

        iRowIndex = e.RowIndex

        ' Grid rows without a matching view row are skipped, since the view is read by the same
        ' index.
        If objTorihikiSearch.DispSimTorihikiView.Count - 1 < iRowIndex Then
            Exit Sub
        End If

        '取引'取引番号'曜日'残高は編集不可
        dgvTorihiki.Rows(iRowIndex).Cells("取引番号").ReadOnly = True
        ' Lavender marks the columns that are never edited by hand.
        dgvTorihiki.Rows(iRowIndex).Cells("取引番号").Style.BackColor = Color.Lavender
        dgvTorihiki.Rows(iRowIndex).Cells("曜日").ReadOnly = True
        dgvTorihiki.Rows(iRowIndex).Cells("曜日").Style.BackColor = Color.Lavender
        dgvTorihiki.Rows(iRowIndex).Cells("残高").ReadOnly = True
        dgvTorihiki.Rows(iRowIndex).Cells("残高").Style.BackColor = Color.Lavender

        'データ種別（支払済・支払予定）で行色分け
        If objTorihikiSearch.DispSimTorihikiView(iRowIndex)("データ種別") = "支払済み" Then
            '支払済みは黒 
            For lngColNo As Int16 = 0 To dgvTorihiki.Rows(iRowIndex).Cells.Count - 1
                ' Only rows whose データ種別 is exactly "支払済み" are black; every other kind, including
                ' an empty one, is drawn in gray.
                dgvTorihiki.Rows(iRowIndex).Cells(lngColNo).Style.ForeColor = Color.Black
            Next
        Else
            For lngColNo As Int16 = 0 To dgvTorihiki.Rows(iRowIndex).Cells.Count - 1
                dgvTorihiki.Rows(iRowIndex).Cells(lngColNo).Style.ForeColor = Color.Gray
            Next
        End If

        '１件明細がある場合は費目をセットし、入出金の編集可を無効にする
        If IsDBNull(objTorihikiSearch.DispSimTorihikiView(iRowIndex)("明細数")) And IsDBNull(objTorihikiSearch.DispSimTorihikiView(iRowIndex)("費目")) Then

            '新規追加時'メモ取込時の場合、費目の変更を許可
            dgvTorihiki.Rows(iRowIndex).Cells("費目").ReadOnly = False
            ' A row with neither a detail count nor an expense, such as a freshly added one,
            ' allows choosing an expense but keeps both amounts locked until the expense sets the
            ' direction.
            dgvTorihiki.Rows(iRowIndex).Cells("入金").ReadOnly = True
            dgvTorihiki.Rows(iRowIndex).Cells("出金").ReadOnly = True

        Else

            ' A known detail count decides whether the expense can be changed in the grid.
            If Not IsDBNull(objTorihikiSearch.DispSimTorihikiView(iRowIndex)("明細数")) Then

                '明細数が１でないとき
                If objTorihikiSearch.DispSimTorihikiView(iRowIndex)("明細数") <> 1 Then

                    dgvTorihiki.Rows(iRowIndex).Cells("費目").ReadOnly = True
                    ' With several detail lines the expense cannot be picked in the grid, and the
                    ' tooltip shows the text the search object prepared for them.
                    dgvTorihiki.Rows(iRowIndex).Cells("費目").ToolTipText = objTorihikiSearch.DispSimTorihikiView(iRowIndex)("複数明細用テキスト")

                Else
                    dgvTorihiki.Rows(iRowIndex).Cells("費目").ReadOnly = False
                    dgvTorihiki.Rows(iRowIndex).Cells("費目").ToolTipText = ""
                End If

                '明細数が１のとき
                If objTorihikiSearch.DispSimTorihikiView(iRowIndex)("明細数") = 1 Then

                    ' With a single detail line the expense type opens one amount column, using
                    ' the same 1/3 outgoing and 2/4 incoming mapping as the editing handlers.
                    If objTorihikiSearch.DispSimTorihikiView(iRowIndex)("費目タイプ") = "1" Or objTorihikiSearch.DispSimTorihikiView(iRowIndex)("費目タイプ") = "3" Then

                        dgvTorihiki.Rows(iRowIndex).Cells("入金").ReadOnly = True
                        dgvTorihiki.Rows(iRowIndex).Cells("出金").ReadOnly = False

                    ElseIf objTorihikiSearch.DispSimTorihikiView(iRowIndex)("費目タイプ") = "2" Or objTorihikiSearch.DispSimTorihikiView(iRowIndex)("費目タイプ") = "4" Then

                        dgvTorihiki.Rows(iRowIndex).Cells("入金").ReadOnly = False
                        dgvTorihiki.Rows(iRowIndex).Cells("出金").ReadOnly = True

                    End If

                Else

                    If objTorihikiSearch.DispSimTorihikiView(iRowIndex)("明細数") <> 1 Then
                        ' With several detail lines both amounts are locked; changes go through
                        ' the detail screen.
                        dgvTorihiki.Rows(iRowIndex).Cells("入金").ReadOnly = True
                        dgvTorihiki.Rows(iRowIndex).Cells("出金").ReadOnly = True
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' 検索処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Search()
        ' The worker thread is created up front but only started when the criteria are valid;
        ' without accounts it is never started.
        Dim wthd As New Thread(AddressOf objTorihikiSearch.ReadTorihikiData)

        'マスタが一件以上登録されていれば検索続行
        If objScreenItem.KouzaMaster.Count <> 0 Then

            ' An empty text is allowed (no lower bound); any other text must parse as a date or
            ' the search stops here.
            If Not dtpDateFrom.Text = "" AndAlso Not IsDate(dtpDateFrom.Text) Then
                MsgBox("検索条件の支払日は日付形式で入力してください。", MsgBoxStyle.Information, "")
                Exit Sub
            End If
            ' The same check for the upper bound.
            If Not dtpDateTo.Text = "" AndAlso Not IsDate(dtpDateTo.Text) Then
                MsgBox("検索条件の支払日は日付形式で入力してください。", MsgBoxStyle.Information, "")
                Exit Sub
            End If

            If cmbDataKind.SelectedIndex > 0 Then
                ' The kind is passed as its position in the list, so the first real kind sends
                ' "1"; the blank entry sends "".
                objTorihikiSearch.WhereDataKind = CStr(cmbDataKind.SelectedIndex)
            Else
                objTorihikiSearch.WhereDataKind = ""
            End If

            ' The account code comes from the KouzaMaster row at the combo's index, which the
            ' guard above ensures exists.
            objTorihikiSearch.WhereKouzaCode = objScreenItem.KouzaMaster.Item(cmbKouza.SelectedIndex).Item("KOUZA_CODE")

            If dtpDateFrom.Checked Then

                ' An unchecked picker sends "" so that no date bound is applied.
                objTorihikiSearch.WhereDateFrom = dtpDateFrom.Text

            Else

                objTorihikiSearch.WhereDateFrom = ""

            End If

            If dtpDateTo.Checked Then

                objTorihikiSearch.WhereDateTo = dtpDateTo.Text

            Else

                objTorihikiSearch.WhereDateTo = ""

            End If

            If picStatus.Image IsNot Nothing Then
                picStatus.Image.Dispose()
            End If

            picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.proc.gif"))

            '更新中は一旦メニュー削除
            For Each dgr As DataGridViewRow In dgvTorihiki.Rows
                ' Menus are detached from the old rows before they are unbound.
                dgr.HeaderCell.ContextMenuStrip = Nothing
            Next dgr

            ' Unbinding first keeps the grid from reacting while the worker thread rebuilds the
            ' view.
            dgvTorihiki.DataSource = Nothing

            ' The flag is raised before Start so that the wait loop below cannot exit before the
            ' worker has begun.
            objTorihikiSearch.TorihikiReading = True

            ' ReadTorihikiData runs on the worker thread while this thread waits for
            ' TorihikiReading to turn False.
            wthd.Start()

            ' The UI thread stays in this loop, copying ProcMessage into the label and repainting
            ' about every millisecond so that progress is visible; other user input is not handled
            ' until the read ends.
            Do While objTorihikiSearch.TorihikiReading
                lblInfo.Text = objTorihikiSearch.ProcMessage
                Thread.Sleep(1)
                Me.Refresh()
                picStatus.Refresh()
            Loop

            ' Rebinding after the loop shows the view as the worker left it.
            dgvTorihiki.DataSource = objTorihikiSearch.DispSimTorihikiView

            If dgvTorihiki.Rows.Count > 0 Then
                dgvTorihiki.CurrentCell = dgvTorihiki(0, dgvTorihiki.Rows.Count - 1)
            End If

            ' Every bound row gets the row header menu.
            For Each dgr As DataGridViewRow In dgvTorihiki.Rows
                dgr.HeaderCell.ContextMenuStrip = cmnuDgvRow
            Next dgr
            ' Rows that Mono re-creates when the list changes are copies of the template.
            dgvTorihiki.RowTemplate.HeaderCell.ContextMenuStrip = cmnuDgvRow

            ' An empty result asks for input; otherwise the row count is shown.
            If dgvTorihiki.Rows.Count = 0 Then
                lblInfo.Text = "取引を入力してください。"
            Else
                lblInfo.Text = dgvTorihiki.Rows.Count & "件の取引を表示しています。"
            End If

            If picStatus.Image IsNot Nothing Then
                picStatus.Image.Dispose()
            End If
            picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.clip.gif"))

        End If

    End Sub

    ''' <summary>
    ''' 削除クリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click, mnuDelete.Click
        Dim wRet As Int16

        g_objLog.write("cmdDel_Click", "I", "■イベント：削除が開始")

        ' Only whole selected rows count; a selected cell alone does not.
        If dgvTorihiki.SelectedRows.Count = 0 Then

            MsgBox("削除する行を選択してください。", MsgBoxStyle.Information, "削除")
            Exit Sub

        Else

            If picStatus.Image IsNot Nothing Then
                picStatus.Image.Dispose()
            End If
            picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.proc.gif"))

            ' The confirmation states how many rows will go, for example 3 when three rows are
            ' selected.
            wRet = MsgBox("選択されているデータ（" & CStr(dgvTorihiki.SelectedRows.Count) & "行）を削除します。よろしいですか。", MsgBoxStyle.YesNo, "削除")
            If wRet = MsgBoxResult.Yes Then
                ' Each selected row is removed by its grid index through DeleteTorihiki,
                ' repainting between rows so the progress message shows.
                For Each dgr As DataGridViewRow In dgvTorihiki.SelectedRows
                    objTorihikiSearch.DeleteTorihiki(dgr.Index)

                    lblInfo.Text = "削除中・・・"
                    Me.Refresh()
                Next
            End If

            If picStatus.Image IsNot Nothing Then
                picStatus.Image.Dispose()
            End If
            ' The idle image and the completion message are set after the confirmation, whichever
            ' way it was answered.
            picStatus.Image = New Bitmap(myAssembly.GetManifestResourceStream("KakeiboEx.clip.gif"))

            lblInfo.Text = "削除が完了しました。"

        End If

        g_objLog.write("cmdDel_Click", "I", "■イベント：削除が完了")

    End Sub

    Private Sub cmdSeq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSeqMin.Click, cmdSeqPlus.Click, cmdSeqTop.Click
        g_objLog.write("cmdDel_Click", "I", "■イベント：↑↓ボタンクリックが開始")

        ' The buttons act on the row of the current cell, so nothing happens without one.
        If dgvTorihiki.CurrentCell IsNot Nothing Then

            ' sender.name is late-bound, which compiles only with Option Strict Off. The top
            ' button sends "TOP", the down-arrow button cmdSeqPlus sends "UP" and the up-arrow
            ' button cmdSeqMin sends "DOWN".
            If sender.name = "cmdSeqTop" Then
                g_objLog.write("cmdDel_Click", "I", "SeqをTopへ")
                'Seq'を先頭へ
                objTorihikiSearch.MoveSeq(dgvTorihiki.CurrentCell.RowIndex, "TOP")

            ElseIf sender.name = "cmdSeqPlus" Then
                g_objLog.write("cmdDel_Click", "I", "順番を増やす")
                '↓ボタン
                objTorihikiSearch.MoveSeq(dgvTorihiki.CurrentCell.RowIndex, "UP")

            ElseIf sender.name = "cmdSeqMin" Then
                g_objLog.write("cmdDel_Click", "I", "順番を減らす")
                '↑ボタン
                objTorihikiSearch.MoveSeq(dgvTorihiki.CurrentCell.RowIndex, "DOWN")

            End If

            '←↓ソート用番号セット
            objTorihikiSearch.SetSortCtrlNo()

        End If
        ' SetSortCtrlNo renumbers the sort keys after every move so the order stays consistent.
        g_objLog.write("cmdDel_Click", "I", "■イベント：↑↓ボタンクリックが完了")
    End Sub

    Private Sub cmdReceiptFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReceiptFolder.Click
        Dim objDirInfo As System.IO.DirectoryInfo

        objDirInfo = New System.IO.DirectoryInfo(g_strReceiptFolder)
        ' Nothing happens when the folder is missing.
        If objDirInfo.Exists = True Then
            OpenWithDesktop(g_strReceiptFolder)
        End If

    End Sub

    ''' <summary>
    ''' ボタンをクリックしたとき
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvTorihiki_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihiki.CellContentClick
        ' Handles both button columns; other cell clicks fall through without effect.
        Dim frmDtl As frmTorihikiDetail
        Dim dgv As DataGridView = CType(sender, DataGridView)
        Dim wRowNo As Int32

        g_objLog.write("dgvTorihiki_CellContentClick", "I", "■イベント：データグリッドのボタンクリックが開始")

        ' Clicks on the column header have RowIndex -1 and are ignored.
        If e.RowIndex = -1 Then
            Exit Sub
        End If

        wRowNo = e.RowIndex

        ' The detail screen edits the clicked row: EditingRowIndex points at it and
        ' SetTorihikiMeisai(False) fills TorihikiDetail from it before it is handed to the modal
        ' form.
        If dgv.Columns.Item(e.ColumnIndex).Name = "明細" Then

            g_objLog.write("dgvTorihiki_CellContentClick", "I", "明細列")

            '編集中の行を特定
            objTorihikiSearch.EditingRowIndex = e.RowIndex

            frmDtl = New frmTorihikiDetail
            ' Mode "1" opens the detail screen for changing one transaction.
            frmDtl.Mode = "1"
            frmDtl.WhereSetKouzaIndex = cmbKouza.SelectedIndex
            objTorihikiSearch.SetTorihikiMeisai(False)
            frmDtl.TorihikiDetail = objTorihikiSearch.TorihikiDetail
            objTorihikiSearch.TorihikiDetail.Mode = "1" '変更
            g_objLog.write("dgvTorihiki_CellContentClick", "I", "★明細に取引情報のセット完了")
            g_objLog.write("dgvTorihiki_CellContentClick", "I", "取引番号：" & objTorihikiSearch.TorihikiDetail.TorihikiNo)

            frmDtl.ShowDialog()

            ' DataUpdateFlag tells whether the detail screen changed anything; when it did not,
            ' the row is left untouched.
            If frmDtl.DataUpdateFlag = True Then
                g_objLog.write("dgvTorihiki_CellContentClick", "I", "明細画面でデータ反映があり")
                objTorihikiSearch.TorihikiDetail = frmDtl.TorihikiDetail
                ' The 取引番号 returned by the detail screen is written into the view first, so that a
                ' row stored for the first time gets its number before it is reloaded.
                objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex).Item("取引番号") = objTorihikiSearch.TorihikiDetail.TorihikiNo
                ' ReloadOneTorihikiData refreshes this view row from the stored detail.
                objTorihikiSearch.ReloadOneTorihikiData(objTorihikiSearch.EditingRowIndex)

                'レコード再描画
                dgvTorihiki.CurrentCell = dgvTorihiki(1, e.RowIndex)
                dgvTorihiki.BeginEdit(False)
                dgvTorihiki.EndEdit()

                ' UpTorihikiData, UpBalance and SetSortCtrlNo run in the same order as in
                ' RowValidated: store, recalculate balances, renumber.
                objTorihikiSearch.UpTorihikiData()

                '前回残高の更新
                objTorihikiSearch.UpBalance()
                '←↓ソート用番号セット
                objTorihikiSearch.SetSortCtrlNo()

                dgvTorihiki.BeginEdit(False)

                dgvTorihiki.EndEdit()
                ' Marking the cell dirty and then clean, with edit rounds in between, makes the
                ' grid take the changed row as committed.
                dgvTorihiki.NotifyCurrentCellDirty(True)

                dgvTorihiki.BeginEdit(False)
                dgvTorihiki.EndEdit()

                dgvTorihiki.NotifyCurrentCellDirty(False)

                dgvTorihiki.Refresh()
                ' Validate runs the validation of the active control before the current cell is
                ' restored.
                Me.Validate()

                ' The grid returns to 支払日 of the row that was clicked.
                dgvTorihiki.CurrentCell = dgvTorihiki(1, wRowNo)

                lblInfo.Text = "明細画面からの取引変更を反映しました。"
            End If
        ElseIf dgv.Columns.Item(e.ColumnIndex).Name = "ﾚｼｰﾄ" Then
            Dim objDirInfo As System.IO.DirectoryInfo
            Dim wFileInfos() As FileInfo

            objDirInfo = New System.IO.DirectoryInfo(g_strReceiptFolder)
            If objDirInfo.Exists = True Then
                ' Receipts are found by name: for 取引番号 123 the pattern is "123.*", which matches
                ' 123.jpg or 123.pdf in the top folder only.
                wFileInfos = objDirInfo.GetFiles(objTorihikiSearch.DispSimTorihikiView.Item(e.RowIndex).Item("取引番号") & ".*", SearchOption.TopDirectoryOnly)
                If wFileInfos.Length > 0 Then
                    Try
                        ' Only the first matching file is opened; Exit For stops after it.
                        For Each wFileInfo As FileInfo In wFileInfos
                            OpenWithDesktop(wFileInfo.FullName)
                            Exit For
                        Next
                    Catch ex As Exception
                        ' Any failure while opening the file is reported with a general message.
                        MsgBox("レシートファイルオープンエラー", MsgBoxStyle.Exclamation, "エラー")
                    End Try
                Else
                    ' Having no file for the row is reported as information, not as an error.
                    MsgBox("レシートファイルがありません", MsgBoxStyle.Information, "レシートオープン")
                End If

            End If
        End If

        g_objLog.write("dgvTorihiki_CellContentClick", "I", "■イベント：データグリッドのボタンクリックが完了")

    End Sub

    ''' <summary>
    ''' コンテキストメニュー　コピーを入力クリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuCopyInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyInput.Click
        ' Creates a new transaction from the one chosen row, using the detail screen with the
        ' copied data.
        Dim frmDtl As frmTorihikiDetail

        g_objLog.write("dgvTorihiki_CellContentClick", "I", "■イベント：コンテキストメニュー　コピーを入力が開始")

        ' A cell in edit mode would be committed in the middle of the copy, so the copy is
        ' refused.
        If dgvTorihiki.IsCurrentCellInEditMode Then
            MsgBox("編集中の行があるため、コピーを中断します。", MsgBoxStyle.Information, "コピー入力")
            Exit Sub
        End If

        ' Exactly one selected row is required; with none or several nothing happens.
        If dgvTorihiki.SelectedRows.Count = 1 Then

            ' As when 支出・収入を入力 is pressed, the row being entered is checked and stored first,
            ' and a refused row stops the copy. Storing it can move the chosen row in the list.
            Dim objCopyRow As DataRow = CType(dgvTorihiki.SelectedRows(0).DataBoundItem, DataRowView).Row
            ' Clearing the current cell makes the grid leave the row, which runs RowValidating and
            ' RowValidated on any row being entered.
            dgvTorihiki.CurrentCell = Nothing
            ' A current cell that is still set means validation refused to let the row go.
            If dgvTorihiki.CurrentCell IsNot Nothing Then Exit Sub

            '編集中の行を特定
            objTorihikiSearch.EditingRowIndex = dgvTorihiki.Rows.Cast(Of DataGridViewRow).First(Function(r) CType(r.DataBoundItem, DataRowView).Row Is objCopyRow).Index

            ' The detail form is prepared before the new row exists, so that SetTorihikiMeisai
            ' reads the source row at EditingRowIndex.
            frmDtl = New frmTorihikiDetail
            frmDtl.Mode = "1"
            frmDtl.WhereSetKouzaIndex = cmbKouza.SelectedIndex
            ' Unlike the 明細 button, which passes False, the copy passes True.
            objTorihikiSearch.SetTorihikiMeisai(True)


            '新規入力と一緒の処理
            dgvTorihiki.ClearSelection()

            '新規取引データ追加
            objTorihikiSearch.AddTorihiki()
            ' The log names cmdNew_Click because these steps match the new button.
            g_objLog.write("cmdNew_Click", "I", "行追加完了")

            ' The new row is last; editing its 支払日 starts it as a new entry through CellBeginEdit.
            dgvTorihiki.CurrentCell = dgvTorihiki(1, dgvTorihiki.Rows.Count - 1)

            dgvTorihiki.BeginEdit(False)
            g_objLog.write("cmdNew_Click", "I", "新規行を選択完了")

            ' The new row did not exist during Search, so it gets its header menu here.
            dgvTorihiki.CurrentRow.HeaderCell.ContextMenuStrip = cmnuDgvRow


            ' TorihikiDetail is handed over after the new row was added, so the detail screen
            ' edits data filled from the copied row.
            frmDtl.TorihikiDetail = objTorihikiSearch.TorihikiDetail
            objTorihikiSearch.TorihikiDetail.Mode = "1" '変更
            g_objLog.write("dgvTorihiki_CellContentClick", "I", "★明細に取引情報のセット完了")
            g_objLog.write("dgvTorihiki_CellContentClick", "I", "取引番号：" & objTorihikiSearch.TorihikiDetail.TorihikiNo)

            frmDtl.ShowDialog()

            ' When the detail screen changed nothing, the new row stays empty; RowValidating drops
            ' it if it is left without changes.
            If frmDtl.DataUpdateFlag = True Then
                g_objLog.write("dgvTorihiki_CellContentClick", "I", "明細画面でデータ反映があり")
                objTorihikiSearch.TorihikiDetail = frmDtl.TorihikiDetail
                ' The new row at EditingRowIndex receives the number given by the detail screen
                ' and is reloaded from it.
                objTorihikiSearch.DispSimTorihikiView.Item(objTorihikiSearch.EditingRowIndex).Item("取引番号") = objTorihikiSearch.TorihikiDetail.TorihikiNo
                objTorihikiSearch.ReloadOneTorihikiData(objTorihikiSearch.EditingRowIndex)

                'レコード再描画
                dgvTorihiki.BeginEdit(False)
                dgvTorihiki.EndEdit()

                ' Store, recalculate balances and renumber, in the same order as for the 明細
                ' button.
                objTorihikiSearch.UpTorihikiData()

                '前回残高の更新
                objTorihikiSearch.UpBalance()
                '←↓ソート用番号セット
                objTorihikiSearch.SetSortCtrlNo()

                dgvTorihiki.BeginEdit(False)
                dgvTorihiki.EndEdit()
                ' The same dirty and clean marking as after the 明細 button, so the grid takes the
                ' copied row as committed.
                dgvTorihiki.NotifyCurrentCellDirty(True)

                dgvTorihiki.BeginEdit(False)
                dgvTorihiki.EndEdit()
                dgvTorihiki.NotifyCurrentCellDirty(False)

                dgvTorihiki.Refresh()
                ' The final Validate lets the grid settle on the stored row.
                Me.Validate()

            End If

        End If

        ' The log uses the CellContentClick tag because the copy shares its detail-screen path.
        g_objLog.write("dgvTorihiki_CellContentClick", "I", "■イベント：コンテキストメニュー　コピーを入力がが完了")


    End Sub

    ''' <summary>
    ''' 集計クリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuSummary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSummary.Click
        Dim frmSum As frmSummary

        ' The summary screen is modal and changes nothing here, so no refresh follows.
        frmSum = New frmSummary
        frmSum.ShowDialog()

    End Sub

    ''' <summary>
    ''' マスタメンテナンスクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuMaserMente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMaserMente.Click
        Dim frmMente As frmMasterMente

        ' The maintenance screen can change accounts and expense items, so everything that depends
        ' on them is rebuilt after it closes.
        frmMente = New frmMasterMente

        ' ShowDialog blocks until the maintenance screen is closed.
        frmMente.ShowDialog()

        '口座コンボボックスを再set
        SetKouzaCmbItem()
        '費目コンボボックスを再set
        SetHimokuCmbItem()

        '前残高
        objTorihikiSearch.UpAllBalance()
        ' UpAllBalance comes before UpBalance, then Search shows the recalculated rows.
        objTorihikiSearch.UpBalance()
        '取引明細を再セット
        Search()
    End Sub

    ''' <summary>
    ''' 明細検索クリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuMeisai_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMeisai.Click
        Dim frmDtl As frmTorihikiDetail

        ' The detail search starts on the first account, so with no accounts it is not opened.
        If cmbKouza.Items.Count = 0 Then
            MsgBox("口座が登録されていないため、明細を検索できません。マスタメンテナンスで口座を登録してください。", vbInformation, "明細検索")
            Exit Sub
        End If

        '画面起動
        frmDtl = New frmTorihikiDetail
        ' Mode "2" opens the detail screen for searching, starting at the first account with an
        ' empty detail object.
        frmDtl.Mode = "2"
        frmDtl.WhereSetKouzaIndex = 0
        frmDtl.TorihikiDetail = New KakeiboExLogic.clsTorihikiDetail
        frmDtl.TorihikiDetail.Mode = "2"
        ' ShowDialog blocks until the search screen is closed.
        frmDtl.ShowDialog()

        '前残高
        If frmDtl.DataUpdateFlag = True Then
            ' Changes made from the detail search can affect any account, so all balances are
            ' recalculated before the grid is refreshed.
            objTorihikiSearch.UpAllBalance()
            Call Search()
        End If


    End Sub


    ''' <summary>
    ''' 残高推移ボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuChartBalTC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChartBalTC.Click
        Dim frmChrt As frmChart

        ' Needs a selected account, so with no accounts the chart is not opened.
        If cmbKouza.Items.Count = 0 Then
            MsgBox("口座が登録されていないため、グラフを表示できません。マスタメンテナンスで口座を登録してください。", vbInformation, "グラフ表示")
            Exit Sub
        End If

        frmChrt = New frmChart
        ' The chart type string chooses the chart, and the account code of the selected account
        ' limits it to that account.
        frmChrt.myobjChart.ChartType = "残高推移"
        frmChrt.myobjChart.KouzaCode = objScreenItem.KouzaMaster.Item(cmbKouza.SelectedIndex).Item("KOUZA_CODE")
        frmChrt.ShowDialog()

    End Sub

    ''' <summary>
    ''' 費目別出金ボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuChartHimoku_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChartHimoku.Click
        Dim frmChrt As frmChart

        If cmbKouza.Items.Count = 0 Then
            MsgBox("口座が登録されていないため、グラフを表示できません。マスタメンテナンスで口座を登録してください。", vbInformation, "グラフ表示")
            Exit Sub
        End If

        frmChrt = New frmChart
        ' Same as the balance chart, with the expense breakdown of withdrawals as the chart type.
        frmChrt.myobjChart.ChartType = "費目別出金"
        frmChrt.myobjChart.KouzaCode = objScreenItem.KouzaMaster.Item(cmbKouza.SelectedIndex).Item("KOUZA_CODE")
        frmChrt.ShowDialog()

    End Sub

    Private Sub mnuCsvImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCsvImport.Click
        Dim frmImpt As frmImport

        ' The import goes into a chosen account, so with no accounts the screen is not opened.
        If cmbKouza.Items.Count = 0 Then
            MsgBox("口座が登録されていないため、インポートできません。マスタメンテナンスで口座を登録してください。", vbInformation, "インポート")
            Exit Sub
        End If

        ' The import screen is modal; afterwards expense items, balances and rows are reloaded
        ' because the import can add to all three.
        frmImpt = New frmImport
        frmImpt.ShowDialog()

        '費目コンボボックスを再set
        SetHimokuCmbItem()
        '前残高
        objTorihikiSearch.UpAllBalance()
        ' Search shows the imported rows with the recalculated balances.
        Call Search()

    End Sub

    Private Sub mnuManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuManual.Click

        ' The manual is expected as a PDF next to the executable; a missing file is reported
        ' instead of trying to open it.
        If Not System.IO.File.Exists(Application.StartupPath & "\マニュアル.pdf") Then
            MsgBox("ヘルプファイルが存在しません。", MsgBoxStyle.Exclamation, "ヘルプ表示")
            Exit Sub
        End If

        Try
            ' Opening failures from OpenWithDesktop are caught and reported with a general
            ' message.
            OpenWithDesktop(Application.StartupPath & "\マニュアル.pdf")
        Catch ex As Exception
            MsgBox("ヘルプ表示エラー", MsgBoxStyle.Exclamation, "エラー")
        End Try
    End Sub

    Private Sub mnuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnd.Click
        ' Closing goes through Form_Closing, which asks about unsaved data.
        Me.Close()
    End Sub

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim newFileDialog As New SaveFileDialog
        Dim wRet As Int16

        ' A Nothing log means Load did not get as far as creating it, so the form closes without
        ' asking about data.
        If Not g_objLog Is Nothing Then
            g_objLog.write("Form_Closing", "I", "■イベント：フォームが閉じているが開始")

            ' The same three-way prompt as the open handlers; Cancel, or cancelling the save
            ' dialog, sets e.Cancel and keeps the form open.
            If objTorihikiSearch.CheckMod() Then
                wRet = MsgBox("データに変更があります。保存しますか。 ", MsgBoxStyle.YesNoCancel, "終了")
                If wRet = MsgBoxResult.Yes Then

                    '現在開いているファイル名が設定されていない場合は保存ダイアログ表示
                    If objTorihikiSearch.XmlPath = "" Then
                        'ファイル名デフォルト設定
                        newFileDialog.FileName = "新しいファイル.xml"
                        newFileDialog.InitialDirectory = g_strCurrentPath
                        newFileDialog.Filter = "XMLファイル(*.xml)|*.xml"
                        newFileDialog.FilterIndex = 2
                        newFileDialog.Title = "保存先のファイルを選択してください"
                        newFileDialog.RestoreDirectory = True
                        newFileDialog.OverwritePrompt = True
                        newFileDialog.CheckPathExists = True
                        If newFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            objTorihikiSearch.UpDataNamed(newFileDialog.FileName)
                        Else
                            'キャンセル
                            e.Cancel = True
                        End If
                    Else
                        objTorihikiSearch.UpData()
                    End If
                ElseIf wRet = MsgBoxResult.Cancel Then
                    e.Cancel = True
                End If
            End If

            ' Data is released only when the close goes ahead; the grid is unbound first so it no
            ' longer refers to the view that DisposeProc releases.
            If Not e.Cancel Then
                g_objLog.write("Form_Closing", "I", "データ解放します")
                dgvTorihiki.DataSource = Nothing
                objTorihikiSearch.DisposeProc()
                g_objLog.write("Form_Closing", "I", "データ解放完了")
            End If

            g_objLog.write("Form_Closing", "I", "■イベント：フォームが閉じているが完了")

        Else

            e.Cancel = False

        End If

    End Sub

#End Region

End Class
