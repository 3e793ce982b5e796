' Lets the user edit, or search for, the lines of transactions in a grid bound to the
' TorihikiMeisaiView of a clsTorihikiDetail, using account, data-kind and category lists from
' clsMasterScreenItem. Mode "1" edits one transaction's lines and saves everything when the form
' closes. Mode "2" searches lines by account, payment-date range, category and 摘要 text, and saves
' each changed line as soon as its row is validated. Edits pass through the grid's event chain:
' CellBeginEdit sets EditingRowIndex, the cell handlers check and apply amounts and categories,
' RowValidating checks the line and sets UpdateMeisaiNo, and RowValidated saves or finishes the
' line and resets both markers to -1. The caller sets TorihikiDetail, Mode and WhereSetKouzaIndex
' before the form loads.
Imports KakeiboExLogic
Imports System.ComponentModel
Public Class frmTorihikiDetail

    'データグリッドの費目用コンボボックス
    Dim dataGridViewComboBox As System.Windows.Forms.DataGridViewComboBoxEditingControl = Nothing

    ''' <summary>
    ''' Signature of DispStatusBarMessage, which is run through Me.Invoke while the bulk category
    ''' update polls its worker thread.
    ''' </summary>
    Delegate Sub SetTorihikiMeisaiInfo()

    'プロパティ定義
    Private objTorihikiMeisai As clsTorihikiDetail
    ''' <summary>
    ''' Transaction whose lines are shown. Load reads its number and date and binds the grid to its
    ''' TorihikiMeisaiView, so it must be set before the form is shown.
    ''' </summary>
    Property TorihikiDetail() As clsTorihikiDetail
        Get
            Return objTorihikiMeisai
        End Get
        Set(ByVal value As clsTorihikiDetail)
            objTorihikiMeisai = value
        End Set
    End Property

    Private blnDataUpdateFlag As Boolean
    ''' <summary>
    ''' In mode "1", True means Form_Closing checks and saves the transaction; Load sets it to True
    ''' and Cancel clears it. In mode "2" it starts False and turns True once a line or bulk update
    ''' has been saved.
    ''' </summary>
    Property DataUpdateFlag() As Boolean
        Get
            Return blnDataUpdateFlag
        End Get
        Set(ByVal value As Boolean)
            blnDataUpdateFlag = value
        End Set
    End Property

    Private strMode As String
    ''' <summary>
    ''' "1" edits one transaction's lines and "2" searches lines; Load and most handlers branch on
    ''' this text.
    ''' </summary>
    Property Mode() As String
        Get
            Return strMode
        End Get
        Set(ByVal value As String)
            strMode = value
        End Set
    End Property

    Private intWhereSetKouzaIndex As Short
    ''' <summary>
    ''' Position in the account master list to select when the form loads. The account combo is
    ''' filled in that same order, so the index picks the matching account.
    ''' </summary>
    Property WhereSetKouzaIndex() As Short
        Get
            Return intWhereSetKouzaIndex
        End Get
        Set(ByVal value As Short)
            intWhereSetKouzaIndex = value
        End Set
    End Property

    '変更されたかを判定する変数
    Private blnModifyFlag As Boolean

    '処理中に新規に追加された行
    Private blnNewFlag As Boolean
    ''' <summary>
    ''' Master lists for accounts, data kinds and categories. Load creates it first, and every list
    ''' fill, icon draw and category lookup in this form reads it.
    ''' </summary>
    Private objScreenItem As clsMasterScreenItem

    '明細グリッドのカラム
    Private Col0 As New DataGridViewTextBoxColumn
    Private Col1 As New CalendarColumn
    Private Col2 As New CalendarColumn
    Private ColDataKind As New DataGridViewTextBoxColumn
    Private Col3 As New DataGridViewComboBoxColumn
    Private Col4 As New DataGridViewTextBoxColumn
    Private Col5 As New DataGridViewTextBoxColumn
    Private Col6 As New DataGridViewTextBoxColumn
    Private Col7 As New DataGridViewTextBoxColumn
    Private Col8 As New DataGridViewTextBoxColumn
    Private Col9 As New DataGridViewTextBoxColumn

    ''' <summary>
    ''' Fills the lists, applies the mode to controls and buttons, then defines and binds the grid
    ''' columns. After that it resets the change flag and shows the totals. The order matters:
    ''' several steps raise change events that call back into this form.
    ''' </summary>
    Private Sub frmTorihikiDetail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        g_objLog.Write("frmTorihikiDetail_Load", "I", "■■イベント：取引明細画面ロード")
        ' In mode "1" a transaction without a number counts as a new one, and blnNewFlag records
        ' this.
        If strMode = "1" Then
            '新規追加ボタンを押下して表示された場合は、取引番号は空のはず
            If Not IsDBNull(objTorihikiMeisai.TorihikiNo) And objTorihikiMeisai.TorihikiNo <> "" Then
                '新規追加で明示的に取引番号指定されることはない
                blnNewFlag = False
            Else
                blnNewFlag = True
            End If
        End If
        ' Must be created before the account combo gets its index below. Setting the index raises
        ' cmbWhereKouza_SelectedIndexChanged, which reads these master lists.
        objScreenItem = New clsMasterScreenItem
        'コンボボックス作成
        Dim ix As Short
        cmbWhereKouza.Items.Clear()

        For ix = 0 To objScreenItem.KouzaMaster.Count - 1
            cmbWhereKouza.Items.Add(objScreenItem.KouzaMaster.Item(ix)("KOUZA_NAME"))
        Next

        ' Through the change handler, this fills the search category list and sets the
        ' transaction's KouzaCode from the chosen account.
        cmbWhereKouza.SelectedIndex = WhereSetKouzaIndex
        cmbWhereKouza.DropDownStyle = ComboBoxStyle.DropDownList
        'データ更新の場合は口座の変更不可
        If strMode = "1" Then
            ' In mode "1" the account stays fixed at the one chosen through WhereSetKouzaIndex.
            cmbWhereKouza.Enabled = False
        End If

        ' Each search date picker gets a value and the yyyy/MM/dd format, then is set to DBNull so
        ' both search bounds start empty.
        dtpWhereShiharaiDateFrom.Value = New DateTime(Now.Year, Now.Month, Now.Day, 15, 7, 33, 568)
        dtpWhereShiharaiDateFrom.Format = DateTimePickerFormat.Custom
        dtpWhereShiharaiDateFrom.CustomFormat = "yyyy/MM/dd"
        dtpWhereShiharaiDateFrom.Value = DBNull.Value
        dtpWhereShiharaiDateTo.Value = New DateTime(Now.Year, Now.Month, Now.Day, 14, 45, 59, 351)
        dtpWhereShiharaiDateTo.Format = DateTimePickerFormat.Custom
        dtpWhereShiharaiDateTo.CustomFormat = "yyyy/MM/dd"
        dtpWhereShiharaiDateTo.Value = DBNull.Value
        dtpShiharaiDate.Format = DateTimePickerFormat.Custom
        dtpShiharaiDate.CustomFormat = "yyyy/MM/dd"
        ' Mode "1" hides the search date fields and enables the data kind and payment date for
        ' editing; search mode does the reverse.
        If strMode = "1" Then
            dtpWhereShiharaiDateFrom.Visible = False
            dtpWhereShiharaiDateTo.Visible = False
            lblWhereShiharaiDate.Visible = False
            lblWhereShiharaiFT.Visible = False
            lblWhereShiharaiDateComm.Visible = False
            'データ種別コンボボックス使用可
            cmbDataKind.Enabled = True
            dtpShiharaiDate.Enabled = True
        Else
            dtpWhereShiharaiDateFrom.Visible = True
            dtpWhereShiharaiDateTo.Visible = True
            lblWhereShiharaiDate.Visible = True
            lblWhereShiharaiFT.Visible = True
            lblWhereShiharaiDateComm.Visible = True
            'データ種別コンボボックス使用不可
            cmbDataKind.Enabled = False
            dtpShiharaiDate.Enabled = False
        End If

        If strMode = "1" Then
            txtWhereTekiyou.Visible = False
            lblWhereTekiyou.Visible = False
        Else
            txtWhereTekiyou.Visible = True
            lblWhereTekiyou.Visible = True
        End If

        'コンボボックス作成
        cmbDataKind.Items.Clear()
        For ix = 0 To objScreenItem.DataKindTable.Rows.Count - 1
            cmbDataKind.Items.Add(objScreenItem.DataKindTable.Rows(ix)("DATA_KIND_NAME"))
        Next
        If strMode = "1" Then
            '選択されているインデックスを取得
            cmbDataKind.SelectedItem = objScreenItem.GetDatakindName(objTorihikiMeisai.DataKindCode)
        End If
        cmbDataKind.DropDownStyle = ComboBoxStyle.DropDownList

        '費目を設定
        '費目コンボボックスセット
        SetSearchHimokuComboBox()

        '費目一括更新コンボボックスセット
        SetGridUpHimokuComboBox()

        ' Index 0 is the blank entry that both fill methods put first. It means no category filter
        ' for search and no category chosen for the bulk update.
        cmbWhereHimoku.SelectedIndex = 0
        cmbWhereHimoku.DropDownStyle = ComboBoxStyle.DropDownList

        cmbUpHimoku.SelectedIndex = 0
        cmbUpHimoku.DropDownStyle = ComboBoxStyle.DropDownList

        'FormのTextに取引明細番号を表示
        If strMode = "1" Then
            '取引明細更新の場合
            If Not IsDBNull(objTorihikiMeisai.TorihikiNo) And objTorihikiMeisai.TorihikiNo <> "" Then
                Me.Text = "取引明細（" & objTorihikiMeisai.TorihikiNo & "）"
            Else
                '新規の場合
                Me.Text = "取引明細（新規）"
            End If
        ElseIf strMode = "2" Then
            '取引明細検索の場合
            Me.Text = "取引明細（検索）"
        End If

        '支払日付設定
        If strMode = "1" Then
            '取引明細更新の場合
            If Not IsDBNull(objTorihikiMeisai.ShiharaiDate) Then
                ' A DBNull payment date leaves the picker's value unchanged.
                dtpShiharaiDate.Text = objTorihikiMeisai.ShiharaiDate
            End If
        End If

        '機能ボタン設定
        If strMode = "1" Then
            '取引明細更新の場合
            cmdNew.Visible = True
            cmdDelete.Visible = True
            cmdSeqMin.Visible = True
            cmdSeqPlus.Visible = True
            cmdOk.Visible = True

            cmdCancel.Text = "キャンセル"
        ElseIf strMode = "2" Then
            '取引明細検索の場合
            cmdNew.Visible = False
            cmdDelete.Visible = False
            cmdSeqMin.Visible = False
            cmdSeqPlus.Visible = False
            cmdOk.Visible = False

            cmdCancel.Text = "閉じる"
            ' In search mode the close button is aligned with the grid's left edge.
            cmdCancel.Left = dgvTorihikiMeisai.Left
        End If


        '取引データのカラム設語
        'GridView設定
        Col0.HeaderText = "取引番号"
        ' Each column's Name and DataPropertyName both equal its header text. These Japanese names
        ' are therefore the keys the handlers use to find cells and the names of the view columns
        ' they bind to; renaming a header changes both.
        Col0.DataPropertyName = Col0.HeaderText
        Col0.Name = Col0.HeaderText
        Col0.Width = 70
        Col1.HeaderText = "取引日付"
        Col1.DataPropertyName = Col1.HeaderText
        Col1.Name = Col1.HeaderText
        Col1.Width = 85
        Col2.HeaderText = "支払日付"
        Col2.DataPropertyName = Col2.HeaderText
        Col2.Name = Col2.HeaderText
        Col2.Width = 85
        ' In mode "1" the payment date and data kind are edited on the form itself, through
        ' dtpShiharaiDate and cmbDataKind, and Form_Closing copies them to the transaction. Their
        ' columns are therefore hidden.
        If strMode = "1" Then
            '取引明細更新の場合
            Col2.Visible = False
        End If
        ColDataKind.HeaderText = "データ種別"
        ColDataKind.DataPropertyName = ColDataKind.HeaderText
        ColDataKind.Name = ColDataKind.HeaderText
        ColDataKind.Width = 80
        If strMode = "1" Then
            '取引明細更新の場合
            ColDataKind.Visible = False
        End If


        Col3.HeaderText = "費目"
        Col3.DataPropertyName = Col3.HeaderText
        Col3.Name = Col3.HeaderText
        Col3.Width = 140
        ' The list for this combo column is filled by SetGridUpHimokuComboBox, not here.
        Col3.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        Col3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Col4.HeaderText = "摘要"
        Col4.DataPropertyName = Col4.HeaderText
        Col4.Name = Col4.HeaderText
        Col4.Width = 200
        Col5.HeaderText = "入金"
        Col5.DataPropertyName = Col5.HeaderText
        Col5.Name = Col5.HeaderText
        Col5.Width = 80
        Col5.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Col6.HeaderText = "出金"
        Col6.DataPropertyName = Col6.HeaderText
        Col6.Name = Col6.HeaderText
        Col6.Width = 80
        Col6.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Col7.HeaderText = "振替先取引"
        Col7.DataPropertyName = Col7.HeaderText
        Col7.Name = Col7.HeaderText
        Col7.Width = 120
        ' The three transfer columns are bound to the view but kept hidden.
        Col7.Visible = False
        Col8.HeaderText = "振替先口座"
        Col8.DataPropertyName = Col8.HeaderText
        Col8.Name = Col8.HeaderText
        Col8.Width = 120
        Col8.Visible = False
        Col9.HeaderText = "振替先費目"
        Col9.DataPropertyName = Col9.HeaderText
        Col9.Name = Col9.HeaderText
        Col9.Width = 120
        Col9.Visible = False
        dgvTorihikiMeisai.Columns.Add(Col0)
        dgvTorihikiMeisai.Columns.Add(Col1)
        dgvTorihikiMeisai.Columns.Add(Col2)
        dgvTorihikiMeisai.Columns.Add(ColDataKind)
        dgvTorihikiMeisai.Columns.Add(Col3)
        dgvTorihikiMeisai.Columns.Add(Col4)
        dgvTorihikiMeisai.Columns.Add(Col5)
        dgvTorihikiMeisai.Columns.Add(Col6)
        dgvTorihikiMeisai.Columns.Add(Col7)
        dgvTorihikiMeisai.Columns.Add(Col8)
        dgvTorihikiMeisai.Columns.Add(Col9)


        dgvTorihikiMeisai.Columns.Item("取引番号").ReadOnly = True
        ' The "c" format shows the amounts as currency in the current culture.
        dgvTorihikiMeisai.Columns.Item("入金").DefaultCellStyle.Format = "c"
        dgvTorihikiMeisai.Columns.Item("出金").DefaultCellStyle.Format = "c"

        '自動的に生成するカラムは無効にする
        dgvTorihikiMeisai.AllowUserToAddRows = False
        ' Turned off before DataSource is set, so only the eleven columns defined above appear.
        ' View columns such as 明細番号, 費目タイプ and 金額入力値 stay out of the grid, although the handlers
        ' still read them from the view.
        dgvTorihikiMeisai.AutoGenerateColumns = False

        ' From here on, grid rows and view rows share their order, and the handlers index
        ' TorihikiMeisaiView with grid row indexes.
        dgvTorihikiMeisai.DataSource = objTorihikiMeisai.TorihikiMeisaiView

        Dim dgvColumn As DataGridViewColumn
        ' Clicking a header does not sort the rows, so the line order stays the one the view and
        ' MoveSeq give it.
        For Each dgvColumn In dgvTorihikiMeisai.Columns
            dgvColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            dgvColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        Next

        'データが変更されているかを判定する変数
        blnModifyFlag = False

        ' The change flag is cleared only after all the list and picker settings above, whose
        ' change events set it to True. In mode "1" DataUpdateFlag starts True, so closing saves
        ' unless Cancel clears it. In mode "2" it starts False.
        If strMode = 1 Then
            blnDataUpdateFlag = True
        ElseIf strMode = 2 Then
            blnDataUpdateFlag = False
        End If

        stbProgress.Visible = False
        ' In mode "1" focus goes to the payment date when it is empty, and to the grid otherwise.
        If strMode = "1" Then
            If dtpShiharaiDate.Text = "" Then
                dtpShiharaiDate.Select()
            Else
                dgvTorihikiMeisai.Select()
            End If
        End If
        stbMessage3.Text = "出金=" & Format(objTorihikiMeisai.GetSumOutPay(), "#,##0") & "　入金=" & Format(objTorihikiMeisai.GetSumInPay(), "#,##0") & "　合計=" & Format(objTorihikiMeisai.GetSumPay(), "#,##0")
        stbMessage1.Text = "取引表示完了"
    End Sub

    '検索用　口座セレクションイベント
    Private Sub cmbWhereKouza_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbWhereKouza.SelectedIndexChanged
        '費目コンボボックスセット
        SetSearchHimokuComboBox()
        objTorihikiMeisai.KouzaCode = objScreenItem.KouzaMaster.Item(cmbWhereKouza.SelectedIndex)("KOUZA_CODE")
    End Sub

    '費目コンボボックスに費目を設定
    Private Sub SetSearchHimokuComboBox()
        Dim ix As Short
        Dim strKouzaCode As String

        ' An account must be selected, because its code is read by the selected index.
        strKouzaCode = objScreenItem.KouzaMaster.Item(cmbWhereKouza.SelectedIndex)("KOUZA_CODE")

        Dim himokutable As New DataView(objScreenItem.GetHimokuMaster(strKouzaCode))
        himokutable.Sort = "SORT_NO"
        '費目情報をセット
        cmbWhereHimoku.Items.Clear()
        cmbWhereHimoku.Items.Add("")
        For ix = 0 To himokutable.Count - 1
            cmbWhereHimoku.Items.Add(himokutable(ix)("HIMOKU_NAME"))
        Next
        ' Owner drawing lets each entry show its type icon, using 14-pixel items and a 300-pixel
        ' drop-down.
        cmbWhereHimoku.DrawMode = DrawMode.OwnerDrawVariable
        cmbWhereHimoku.ItemHeight = 14
        cmbWhereHimoku.DropDownHeight = 300
        ' The handler (also attached by Handles) is taken off first, so each account change keeps
        ' it once.
        RemoveHandler cmbWhereHimoku.DrawItem, AddressOf cmbWhereHimoku_DrawItem
        AddHandler cmbWhereHimoku.DrawItem, AddressOf cmbWhereHimoku_DrawItem
    End Sub

    ''' <summary>
    ''' Assembly whose embedded icon images both DrawItem handlers read, by names that must match
    ''' the embedded resource names.
    ''' </summary>
    Private myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

    ''' <summary>
    ''' Draws a search category entry as its type icon followed by the name, in size 8 of the
    ''' combo's font family. The blank entry 0, a negative index and any TYPE other than "1" to "4"
    ''' leave the entry undrawn.
    ''' </summary>
    Private Sub cmbWhereHimoku_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbWhereHimoku.DrawItem
        Dim ResouceFileName As String
        Dim strTypeCode As String
        Dim strKouzaCode As String

        If e.Index > 0 Then
            strKouzaCode = objScreenItem.KouzaMaster.Item(cmbWhereKouza.SelectedIndex)("KOUZA_CODE")
            ' Entry 3 reads GetHimokuRow(2) for the current account, because entry 0 is the blank.
            strTypeCode = objScreenItem.GetHimokuRow(e.Index - 1, strKouzaCode)("TYPE")
            Select Case strTypeCode
                Case Is = "1"
                    ResouceFileName = "KakeiboEx.outpay.jpg"
                Case Is = "2"
                    ResouceFileName = "KakeiboEx.inpay.jpg"
                Case Is = "3"
                    ResouceFileName = "KakeiboEx.trnoutpay.jpg"
                Case Is = "4"
                    ResouceFileName = "KakeiboEx.trninpay.jpg"
                Case Else
                    Exit Sub
            End Select
            e.DrawBackground()
            ' The image and font are made for each draw, so they are released after it.
            Using objStream As IO.Stream = myAssembly.GetManifestResourceStream(ResouceFileName), bmpType As New Bitmap(objStream), fntItem As New Font(cmbWhereHimoku.Font.FontFamily, 8)
                e.Graphics.DrawImage(bmpType, e.Bounds.X, e.Bounds.Y)
                ' The text starts right after the icon, offset by the bitmap's width.
                e.Graphics.DrawString(cmbWhereHimoku.Items(e.Index).ToString, fntItem, Brushes.Black, e.Bounds.X + bmpType.Width, e.Bounds.Y)
            End Using
            e.DrawFocusRectangle()
        End If
    End Sub

    '費目一括更新コンボボックスに費目を設定
    Private Sub SetGridUpHimokuComboBox()
        Dim ix As Short
        Dim strKouzaCode As String

        strKouzaCode = objScreenItem.KouzaMaster.Item(cmbWhereKouza.SelectedIndex)("KOUZA_CODE")

        Dim himokutable As New DataView(objScreenItem.GetHimokuMaster(strKouzaCode))
        himokutable.Sort = "SORT_NO"
        '費目情報をセット
        cmbUpHimoku.Items.Clear()
        Col3.Items.Clear()
        cmbUpHimoku.Items.Add("")
        Col3.Items.Add("") 'リストの先頭に無記名追加
        For ix = 0 To himokutable.Count - 1
            cmbUpHimoku.Items.Add(himokutable(ix)("HIMOKU_NAME"))
            Col3.Items.Add(himokutable(ix)("HIMOKU_NAME"))
        Next

    End Sub

    '検索ボタンクリック
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        Dim strKouzaCode As String
        Dim strHimokuCode As String
        Dim strShiharaiDateFrom As String
        Dim strShiharaiDateTo As String

        SetGridUpHimokuComboBox()
        strKouzaCode = objScreenItem.KouzaMaster.Item(cmbWhereKouza.SelectedIndex)("KOUZA_CODE")
        ' Category entry i maps to master row i - 1. The blank entry gives an empty code, meaning
        ' any category.
        If cmbWhereHimoku.SelectedIndex > 0 Then
            strHimokuCode = objScreenItem.GetHimokuRow(cmbWhereHimoku.SelectedIndex - 1, strKouzaCode)("HIMOKU_CODE")
        Else
            strHimokuCode = ""
        End If
        ' A date bound is used only when its picker is checked; otherwise an empty string leaves
        ' that side open.
        If dtpWhereShiharaiDateFrom.Checked Then
            strShiharaiDateFrom = dtpWhereShiharaiDateFrom.Text
        Else
            strShiharaiDateFrom = ""
        End If
        If dtpWhereShiharaiDateTo.Checked Then
            strShiharaiDateTo = dtpWhereShiharaiDateTo.Text
        Else
            strShiharaiDateTo = ""
        End If

        If strMode = "1" Then
            ' Mode "1" narrows the transaction's loaded lines by category only, because its date
            ' and 摘要 search fields are hidden.
            objTorihikiMeisai.ExeFillter(strHimokuCode)
        Else
            objTorihikiMeisai.ClearMeisai()
            ' The grid is detached while the lines are cleared and reloaded, then bound again to
            ' the view so it rebuilds its rows from the new data.
            dgvTorihikiMeisai.DataSource = Nothing
            ' An empty first argument is passed; the others are the account, the payment-date
            ' range, the category code and the 摘要 text.
            objTorihikiMeisai.ReadMeisaiData("", strKouzaCode, strShiharaiDateFrom, strShiharaiDateTo, strHimokuCode, txtWhereTekiyou.Text)
            dgvTorihikiMeisai.DataSource = objTorihikiMeisai.TorihikiMeisaiView

        End If

        stbMessage3.Text = "出金=" & Format(objTorihikiMeisai.GetSumOutPay(), "#,##0") & "　入金=" & Format(objTorihikiMeisai.GetSumInPay(), "#,##0") & "　合計=" & Format(objTorihikiMeisai.GetSumPay(), "#,##0")

    End Sub

    '明細行の新規ボタンクリック
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        g_objLog.Write("cmdNew_Click", "I", "■イベント：新規ボタンクリック開始")
        dgvTorihikiMeisai.ClearSelection()
        objTorihikiMeisai.AddMeisai()
        g_objLog.Write("cmdNew_Click", "I", "行追加完了")
        '新規行の費目にカーソル移動（取引番号は読み取り専用のため、編集を開始できない）
        dgvTorihikiMeisai.CurrentCell = dgvTorihikiMeisai.Item("費目", dgvTorihikiMeisai.Rows.Count - 1)
        ' False starts the edit without selecting the cell's contents.
        dgvTorihikiMeisai.BeginEdit(False)

        g_objLog.Write("cmdNew_Click", "I", "新規行を選択完了")
        g_objLog.Write("cmdNew_Click", "I", "■イベント：新規ボタンクリック完了")

    End Sub

    '明細セルクリック時に費目のコンボボックスを開く
    Private Sub dgvTorihikiMeisai_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihikiMeisai.CellClick
        If e.ColumnIndex < 0 Or e.RowIndex < 0 Then
            Exit Sub
        End If
        If dgvTorihikiMeisai.Columns.Item(e.ColumnIndex).Name = "費目" AndAlso dgvTorihikiMeisai.Rows(e.RowIndex).Cells(dgvTorihikiMeisai.Columns.Item(e.ColumnIndex).Name).ReadOnly = False Then
            dgvTorihikiMeisai.BeginEdit(False)
            ' EditingControl is a combo editing control here, because the 費目 column is a
            ' DataGridViewComboBoxColumn.
            DirectCast(dgvTorihikiMeisai.EditingControl, DataGridViewComboBoxEditingControl).DroppedDown = True

        End If
    End Sub

    '費目コンボボックスの設定
    Private Sub dgvTorihikiMeisai_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvTorihikiMeisai.EditingControlShowing
        g_objLog.Write("dgvTorihikiMeisai_EditingControlShowing", "I", "■イベント：セルを編集するためのコントロールが表示されているが開始")

        If TypeOf e.Control Is DataGridViewComboBoxEditingControl AndAlso DirectCast(sender, DataGridView).CurrentCell.OwningColumn.Name = "費目" Then
            g_objLog.Write("dgvTorihikiMeisai_EditingControlShowing", "I", "列名：費目")
            dataGridViewComboBox = DirectCast(e.Control, DataGridViewComboBoxEditingControl)
            dataGridViewComboBox.DrawMode = DrawMode.OwnerDrawVariable
            dataGridViewComboBox.ItemHeight = 14
            dataGridViewComboBox.DropDownHeight = 300
            AddHandler dataGridViewComboBox.DrawItem, AddressOf dataGridViewComboBoxHimoku_DrawItem
            AddHandler dataGridViewComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBoxHimoku_SelectedIndexChanged
            g_objLog.Write("dgvTorihikiMeisai_CellEndEdit", "I", "費目コンボボックスセット")
        End If
        g_objLog.Write("dgvTorihikiMeisai_EditingControlShowing", "I", "■イベント：セルを編集するためのコントロールが表示されているが完了")
    End Sub

    '費目コンボボックスの項目描画
    Private Sub dataGridViewComboBoxHimoku_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)

        Dim dgvcomboBoxHimoku As DataGridViewComboBoxEditingControl = DirectCast(sender, DataGridViewComboBoxEditingControl)
        Dim strTypeCode As String
        Dim strKouzaCode As String
        Dim ResouceFileName As String

        If e.Index > 0 Then
            strKouzaCode = objScreenItem.KouzaMaster.Item(cmbWhereKouza.SelectedIndex)("KOUZA_CODE")
            strTypeCode = objScreenItem.GetHimokuRow(e.Index - 1, strKouzaCode)("TYPE")
            Select Case strTypeCode
                Case Is = "1"
                    ResouceFileName = "KakeiboEx.outpay.jpg"
                Case Is = "2"
                    ResouceFileName = "KakeiboEx.inpay.jpg"
                Case Is = "3"
                    ResouceFileName = "KakeiboEx.trnoutpay.jpg"
                Case Is = "4"
                    ResouceFileName = "KakeiboEx.trninpay.jpg"
                Case Else
                    Exit Sub
            End Select
            e.DrawBackground()
            Using objStream As IO.Stream = myAssembly.GetManifestResourceStream(ResouceFileName), bmpType As New Bitmap(objStream), fntItem As New Font(dgvcomboBoxHimoku.Font.FontFamily, 8)
                e.Graphics.DrawImage(bmpType, e.Bounds.X, e.Bounds.Y)
                e.Graphics.DrawString(dgvcomboBoxHimoku.Items(e.Index).ToString, fntItem, Brushes.Black, e.Bounds.X + bmpType.Width, e.Bounds.Y)
            End Using
            e.DrawFocusRectangle()
        End If
    End Sub

    ''' <summary>
    ''' While the list is still open, this unlocks only the amount cell that fits the picked
    ''' category: types "1" and "3" allow 出金 only, and types "2" and "4" allow 入金 only. The blank
    ''' entry and other types leave both cells as they were. The lookup uses the transaction's
    ''' KouzaCode.
    ''' </summary>
    Private Sub dataGridViewComboBoxHimoku_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'DatagridviewのComboboxが選択された場合
        Dim dgvcomboBoxHimoku As DataGridViewComboBoxEditingControl = DirectCast(sender, DataGridViewComboBoxEditingControl)
        Dim strTypeCode As String

        g_objLog.Write("dataGridViewComboBoxHimoku_SelectedIndexChanged", "I", "■イベント：DataGridViewの費目コンボボックスのイベントハンドラが開始")
        If dgvcomboBoxHimoku.SelectedIndex > 0 Then
            strTypeCode = objScreenItem.GetHimokuRow(dgvcomboBoxHimoku.SelectedIndex - 1, objTorihikiMeisai.KouzaCode)("TYPE")
            If strTypeCode = "1" Or strTypeCode = "3" Then
                ' Example: picking entry 2 reads master row 1; if its TYPE is "3", 入金 is locked
                ' and 出金 opened.
                dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("入金").ReadOnly = True
                dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("出金").ReadOnly = False
            ElseIf strTypeCode = "2" Or strTypeCode = "4" Then
                dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("入金").ReadOnly = False
                dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("出金").ReadOnly = True
            End If
        End If


        g_objLog.Write("dataGridViewComboBoxHimoku_SelectedIndexChanged", "I", "■イベント：DataGridViewの費目コンボボックスのイベントハンドラが完了")

    End Sub

    '明細セル編集モードになったとき
    Private Sub CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvTorihikiMeisai.CellBeginEdit
        g_objLog.Write("CellBeginEdit", "I", "■イベント：選択したセルに対して編集モードが開始")
        objTorihikiMeisai.EditingRowIndex = e.RowIndex

        g_objLog.Write("CellBeginEdit", "I", objTorihikiMeisai.EditingRowIndex & "行目の編集開始")
        ' A line without 明細番号 is one added by cmdNew that has no number yet.
        If IsDBNull(objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("明細番号")) Then
            StatusStrip1.Items("stbMessage1").Text = "新規入力中です。キャンセルする場合はESCキーを押してください。"
        Else
            StatusStrip1.Items("stbMessage1").Text = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("明細番号") & "を編集中です。キャンセルする場合はESCキーを押してください。"
        End If

        '入金、出金の場合は入力値を数値型に変換
        '3.1振替の入金、出金の場合
        If dgvTorihikiMeisai.Columns.Item(e.ColumnIndex).Name = "出金" Or dgvTorihikiMeisai.Columns.Item(e.ColumnIndex).Name = "入金" Then
            ' An amount cell is refilled from the view's 金額入力値 before editing, so the user edits
            ' that stored entry rather than the currency-formatted figure.
            dgvTorihikiMeisai.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("金額入力値")
        End If
        '変更フラグをON
        blnModifyFlag = True

        g_objLog.Write("CellBeginEdit", "I", "■イベント：選択したセルに対して編集モードが完了")
    End Sub

    '明細セルが入力フォーカスを失い、内容の検証が有効のとき
    Private Sub dgvTorihikiMeisai_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvTorihikiMeisai.CellValidating
        g_objLog.Write("dgvTorihikiMeisai_CellValidating", "I", "■イベント：セルが入力フォーカスを失い、内容の検証が有効が開始")
        '3.1追加　出金、入金の数値チェック追加
        '出金、入金の場合は入力値チェック
        '費目がある場合は内金の入力値と内容が一致していなければエラー
        If dgvTorihikiMeisai.IsCurrentCellDirty Then
            If objTorihikiMeisai.EditingRowIndex <> -1 Then
                '出金、入金の場合は入力値チェック
                If dgvTorihikiMeisai.CurrentCell.OwningColumn.Name = "入金" Or dgvTorihikiMeisai.CurrentCell.OwningColumn.Name = "出金" Then
                    '費目タイプによって入力項目が異なる
                    Dim strHimokuType As String = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("費目タイプ")
                    ' And binds tighter than Or, so this reads: (type "1" or "3" and column 出金) or
                    ' (type "2" or "4" and column 入金).
                    If (strHimokuType = "1" Or strHimokuType = "3") And dgvTorihikiMeisai.CurrentCell.OwningColumn.Name = "出金" Or (strHimokuType = "2" Or strHimokuType = "4") And dgvTorihikiMeisai.CurrentCell.OwningColumn.Name = "入金" Then
                        If objTorihikiMeisai.CalcKingaku(e.FormattedValue) <> 0 Then
                            e.Cancel = True
                        End If
                    End If
                End If
            End If
        End If
        g_objLog.Write("dgvTorihikiMeisai_CellValidating", "I", "■イベント：セルが入力フォーカスを失い、内容の検証が有効が完了")
    End Sub

    '明細セルが検証を完了した後
    Private Sub dgvTorihikiMeisai_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihikiMeisai.CellValidated
        Dim strHimokuType As String
        Dim objCell As DataGridViewCell
        Dim strFurikaeSrcHimokuType As String = ""
        Dim strFurikaeDistHimokuType As String = ""
        Dim strFurikaeSrcTypeCode As String

        g_objLog.Write("dgvTorihikiMeisai_CellValidated", "I", "■イベント：セルが検証を完了した後が開始")

        If objTorihikiMeisai.EditingRowIndex <> -1 Then
            g_objLog.Write("dgvTorihikiMeisai_CellValidated", "I", "列名：" & dgvTorihikiMeisai.CurrentCell.OwningColumn.Name)
            ' データグリッドのセルから値を取得し、文字列に追加
            objCell = dgvTorihikiMeisai.CurrentCell
            '3.1出金、入金の場合の金額
            If objCell.IsInEditMode AndAlso (dgvTorihikiMeisai.CurrentCell.OwningColumn.Name = "入金" Or dgvTorihikiMeisai.CurrentCell.OwningColumn.Name = "出金") Then
                If Not IsDBNull(objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("費目タイプ")) Then
                    '費目タイプ取得
                    strHimokuType = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("費目タイプ")
                    ' Same type and column test as in CellValidating. The result is not checked
                    ' here, because a value that handler refused never reaches this event.
                    If (strHimokuType = "1" Or strHimokuType = "3") And dgvTorihikiMeisai.CurrentCell.OwningColumn.Name = "出金" Or (strHimokuType = "2" Or strHimokuType = "4") And dgvTorihikiMeisai.CurrentCell.OwningColumn.Name = "入金" Then
                        '金額設定
                        objTorihikiMeisai.CalcKingaku(objCell.Value)
                    End If
                End If
            End If
            If dgvTorihikiMeisai.CurrentCell.OwningColumn.Name = "費目" Then
                ' Runs only after a category edit: dataGridViewComboBox is set just for those
                ' edits and stays set until CellEndEdit, which comes after this event.
                If Not dataGridViewComboBox Is Nothing Then
                    g_objLog.Write("dgvTorihikiMeisai_CellValidated", "I", "費目のコンボボックス設定開始")
                    ' セルにコンボボックスの値を設定
                    If dataGridViewComboBox.SelectedIndex > 0 Then
                        'コンボボックスのインデックス設定
                        objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("費目選択インデックス") = dataGridViewComboBox.SelectedIndex - 1
                        ' The old type is read before it is overwritten: "1" and "3" count as OUT,
                        ' "2" and "4" as IN, and DBNull as no direction.
                        If IsDBNull(objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("費目タイプ")) Then
                            strFurikaeSrcTypeCode = ""
                        Else
                            strFurikaeSrcTypeCode = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("費目タイプ")
                            If strFurikaeSrcTypeCode = "1" Or strFurikaeSrcTypeCode = "3" Then
                                strFurikaeSrcHimokuType = "OUT"
                            ElseIf strFurikaeSrcTypeCode = "2" Or strFurikaeSrcTypeCode = "4" Then
                                strFurikaeSrcHimokuType = "IN"
                            End If
                        End If
                        '費目コードから費目タイプ取得して格納
                        objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("費目タイプ") = objScreenItem.GetHimokuRow(dataGridViewComboBox.SelectedIndex - 1, objTorihikiMeisai.KouzaCode)("TYPE")
                        ' The new TYPE goes into the view before the amount is moved, so
                        ' CellFormatting and later checks see the new category's locks.
                        strHimokuType = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("費目タイプ")
                        If strHimokuType = "1" Or strHimokuType = "3" Then
                            strFurikaeDistHimokuType = "OUT"
                        ElseIf strHimokuType = "2" Or strHimokuType = "4" Then
                            strFurikaeDistHimokuType = "IN"
                        End If
                        ' Example: a line with 入金 5000 under a type "2" category, moved to a type
                        ' "1" category, goes from IN to OUT, so 出金 becomes 5000 and 入金 0. A line
                        ' with no earlier type always differs from the new direction.
                        If strHimokuType <> "" And strFurikaeSrcHimokuType <> strFurikaeDistHimokuType Then
                            If strHimokuType = "1" Or strHimokuType = "3" Then
                                ' The amount moves only when its source cell holds a value, and
                                ' both the grid cell and the view column are written.
                                If Not dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("入金").Value Is Nothing Then
                                    dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("出金").Value = dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("入金").Value
                                    objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("出金") = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("入金")

                                    objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("入金") = 0

                                    dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("入金").Value = 0
                                End If
                            ElseIf strHimokuType = "2" Or strHimokuType = "4" Then
                                If Not dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("出金").Value Is Nothing Then
                                    dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("入金").Value = dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("出金").Value
                                    objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("入金") = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("出金")

                                    objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("出金") = 0

                                    dgvTorihikiMeisai.Rows(dgvTorihikiMeisai.CurrentCell.RowIndex).Cells("出金").Value = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        g_objLog.Write("dgvTorihikiMeisai_CellValidated", "I", "■イベント：セルが検証を完了した後が完了")
    End Sub

    '明細セル編集モードを終了
    Private Sub dgvTorihikiMeisai_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihikiMeisai.CellEndEdit
        g_objLog.Write("dgvTorihikiMeisai_CellEndEdit", "I", "■イベント：選択したセルに対して編集モードが完了が開始")
        '費目コンボボックス削除
        If Not dataGridViewComboBox Is Nothing Then
            ' The handlers are removed so repeated edits, which may reuse the same editing control,
            ' do not stack them. Clearing the field makes the 費目 branch in CellValidated skip until
            ' the next combo edit.
            RemoveHandler dataGridViewComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBoxHimoku_SelectedIndexChanged
            RemoveHandler dataGridViewComboBox.DrawItem, AddressOf dataGridViewComboBoxHimoku_DrawItem
            dataGridViewComboBox = Nothing
            g_objLog.Write("dgvTorihikiMeisai_CellEndEdit", "I", "費目コンボボックス削除")
        End If
        g_objLog.Write("dgvTorihikiMeisai_CellEndEdit", "I", "■イベント：選択したセルに対して編集モードが完了が完了")
    End Sub

    '明細行が検証を行っているとき
    Private Sub dgvTorihikiMeisai_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvTorihikiMeisai.RowValidating
        g_objLog.Write("dgvTorihiki_RowValidating", "I", "■イベント：行が検証を行っているときが開始")

        If objTorihikiMeisai.EditingRowIndex <> -1 Then
            g_objLog.Write("dgvTorihiki_RowValidating", "I", "編集中の行有り：" & objTorihikiMeisai.EditingRowIndex)
            '編集中の新規行が存在する場合
            If dgvTorihikiMeisai.IsCurrentRowDirty = True Then
                'データグリッドの各列にデータグリッドの列から設定された値があるかチェック
                g_objLog.Write("dgvTorihiki_RowValidatingd", "I", "現在の行がコミットされていない変更を含む")

                ' The cell values and numbers here are only written to the log.
                For ix = 0 To dgvTorihikiMeisai.CurrentRow.Cells.Count - 1
                    g_objLog.Write("dgvTorihiki_RowValidatingd", "I", "セルの値(" & ix & ")" & dgvTorihikiMeisai.CurrentRow.Cells(ix).Value)
                Next

                g_objLog.Write("dgvTorihiki_RowValidating", "I", "clsTorihikiSearch: 取引明細の値▼▼▼▼")
                g_objLog.Write("dgvTorihiki_RowValidating", "I", "取引番号：" & objTorihikiMeisai.TorihikiNo)
                g_objLog.Write("dgvTorihiki_RowValidating", "I", "明細番号：" & objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("明細番号"))
                g_objLog.Write("dgvTorihiki_RowValidatingd", "I", "clsTorihikiSearch: 取引明細の値▲▲▲▲")

                '2008チェック処理変更！

                If objTorihikiMeisai.CheckTorihikiMeisaiValue() Then
                    MsgBox(objTorihikiMeisai.ErrorMessage, MsgBoxStyle.Information, "入力エラー")
                    e.Cancel = True
                Else
                    objTorihikiMeisai.UpdateMeisaiNo = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("明細番号")
                End If

            Else
                '現在の行がコミットされていない変更を含まない場合
                g_objLog.Write("dgvTorihiki_RowValidatingd", "I", "現在の行がコミットされていない変更を含まない")
                ' An unchanged row without 明細番号 is a line added by cmdNew and left untouched, so
                ' it is removed again through DeleteTorihikiMeisai(-1).
                If IsDBNull(objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("明細番号")) Then
                    objTorihikiMeisai.DeleteTorihikiMeisai(-1)
                End If

                ' Resetting both markers makes RowValidated skip this row.
                objTorihikiMeisai.EditingRowIndex = -1
                objTorihikiMeisai.UpdateMeisaiNo = -1
                StatusStrip1.Items("stbMessage1").Text = "編集をキャンセルしました。"

            End If
        End If
        g_objLog.Write("dgvTorihiki_RowValidating", "I", "■イベント：行が検証を行っているときが完了")

    End Sub


    '行が検証を完了した後
    '日付、金額から行インデックスを取得、移動先のセルを設定
    Private Sub dgvTorihikiMeisai_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihikiMeisai.RowValidated
        g_objLog.Write("dgvTorihikiMeisai_RowValidated", "I", "■イベント：行が検証を完了した後が開始")
        '保存指定された場合
        If objTorihikiMeisai.EditingRowIndex <> -1 Then
            g_objLog.Write("dgvTorihikiMeisai_RowValidated", "I", "編集中行有り：" & objTorihikiMeisai.EditingRowIndex)
            If objTorihikiMeisai.UpdateMeisaiNo <> -1 Then
                g_objLog.Write("dgvTorihiki_RowValidated", "I", "保存対象明細番号有り：" & objTorihikiMeisai.UpdateMeisaiNo)
                If strMode = "2" Then
                    For ix = 0 To dgvTorihikiMeisai.CurrentRow.Cells.Count - 1
                        g_objLog.Write("dgvTorihiki_RowValidatingd", "I", "セルの値(" & ix & ")" & dgvTorihikiMeisai.CurrentRow.Cells(ix).Value)
                    Next
                    g_objLog.Write("dgvTorihiki_RowValidating", "I", "clsTorihikiSearch: 取引明細の値▼▼▼▼")
                    g_objLog.Write("dgvTorihiki_RowValidating", "I", "取引番号：" & objTorihikiMeisai.TorihikiNo)
                    g_objLog.Write("dgvTorihiki_RowValidating", "I", "明細番号：" & objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("明細番号"))
                    g_objLog.Write("dgvTorihiki_RowValidatingd", "I", "clsTorihikiSearch: 取引明細の値▲▲▲▲")
                    objTorihikiMeisai.UpTorihikiData()
                    blnDataUpdateFlag = True
                End If

                StatusStrip1.Items("stbMessage1").Text = objTorihikiMeisai.TorihikiMeisaiView.Item(objTorihikiMeisai.EditingRowIndex)("明細番号") & "を変更しました。"
                objTorihikiMeisai.EditingRowIndex = -1
                objTorihikiMeisai.UpdateMeisaiNo = -1
                blnModifyFlag = True
            End If
            stbMessage3.Text = "出金=" & Format(objTorihikiMeisai.GetSumOutPay(), "#,##0") & "　入金=" & Format(objTorihikiMeisai.GetSumInPay(), "#,##0") & "　合計=" & Format(objTorihikiMeisai.GetSumPay(), "#,##0")
        End If
        g_objLog.Write("dgvTorihikiMeisai_RowValidated", "I", "■イベント：行が検証を完了した後が完了")
    End Sub

    '明細のセルが表示用に書式設定されているとき
    Private Sub dgvTorihikiMeisai_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvTorihikiMeisai.CellFormatting
        Dim rowIndex As Long = e.RowIndex
        If rowIndex >= 0 Then
            dgvTorihikiMeisai.Rows(rowIndex).Cells("取引番号").ReadOnly = True
            dgvTorihikiMeisai.Rows(rowIndex).Cells("取引番号").Style.BackColor = System.Drawing.Color.Lavender
            dgvTorihikiMeisai.Rows(rowIndex).Cells("支払日付").ReadOnly = True
            dgvTorihikiMeisai.Rows(rowIndex).Cells("支払日付").Style.BackColor = System.Drawing.Color.Lavender
            dgvTorihikiMeisai.Rows(rowIndex).Cells("データ種別").ReadOnly = True
            dgvTorihikiMeisai.Rows(rowIndex).Cells("データ種別").Style.BackColor = System.Drawing.Color.Lavender
            Dim strTypeCode As Object
            If IsDBNull(objTorihikiMeisai.TorihikiMeisaiView.Item(rowIndex)("費目タイプ")) Then
                strTypeCode = ""
            Else
                strTypeCode = objTorihikiMeisai.TorihikiMeisaiView.Item(rowIndex)("費目タイプ")
            End If
            '3.1費目コードがない場合、費目コードの値により入金、出金の編集状態を変える処理追加
            If strTypeCode = "" Then
                dgvTorihikiMeisai.Rows(rowIndex).Cells("入金").ReadOnly = True
                dgvTorihikiMeisai.Rows(rowIndex).Cells("出金").ReadOnly = True
            ElseIf strTypeCode = "1" Or strTypeCode = "3" Then
                dgvTorihikiMeisai.Rows(rowIndex).Cells("入金").ReadOnly = True
                dgvTorihikiMeisai.Rows(rowIndex).Cells("出金").ReadOnly = False
            ElseIf strTypeCode = "2" Or strTypeCode = "4" Then
                dgvTorihikiMeisai.Rows(rowIndex).Cells("入金").ReadOnly = False
                dgvTorihikiMeisai.Rows(rowIndex).Cells("出金").ReadOnly = True
            End If
        End If
    End Sub

    '明細の行が入力フォーカスを失い、現在の行ではなくなったとき
    Private Sub dgvTorihikiMeisai_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvTorihikiMeisai.RowLeave
        ' Only writes the start and end of the event to the log.
        g_objLog.Write("dgvTorihikiMeisai_RowLeave", "I", "■イベント：行が入力フォーカスを失い、現在の行ではなくなったが開始")

        g_objLog.Write("dgvTorihikiMeisai_RowLeave", "I", "■イベント：行が入力フォーカスを失い、現在の行ではなくなったが完了")
    End Sub

    'データグリッドの行削除
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        ' Deletes the selected lines after a Yes, and shows a message when nothing is selected.
        ' All numbers are collected before any deletion, because removing lines from the view
        ' shifts the grid rows under the selection. After either answer the change flag is set and
        ' the totals redrawn.
        g_objLog.Write("cmdDelete_Click", "I", "■イベント：削除が開始")
        Dim SelectMeisai() As String
        Dim ix As Long
        If dgvTorihikiMeisai.SelectedRows.Count = 0 Then
            MsgBox("削除する行を選択してください。", MsgBoxStyle.Information, "削除")
            Exit Sub
        Else

            If MsgBox("選択されているデータ（" & dgvTorihikiMeisai.SelectedRows.Count & "行）を削除します。よろしいですか。", MsgBoxStyle.YesNo, "削除") = MsgBoxResult.Yes Then
                ' Sized to the selection; for example, three selected rows give indexes 0 to 2.
                ReDim Preserve SelectMeisai(dgvTorihikiMeisai.SelectedRows.Count - 1)
                For ix = 0 To dgvTorihikiMeisai.SelectedRows.Count - 1
                    '選択されたテーブル行取得
                    ' A line not yet numbered is passed as -1, which DeleteTorihikiMeisai takes as the
                    ' unnumbered line.
                    Dim objMeisaiNo As Object = objTorihikiMeisai.TorihikiMeisaiView.Item(dgvTorihikiMeisai.SelectedRows.Item(ix).Index)("明細番号")
                    SelectMeisai(ix) = If(IsDBNull(objMeisaiNo), "-1", objMeisaiNo)
                Next
                For ix = 0 To SelectMeisai.Length - 1
                    '削除フラグを立てる
                    objTorihikiMeisai.DeleteTorihikiMeisai(SelectMeisai(ix))
                Next
            End If
        End If
        blnModifyFlag = True

        stbMessage3.Text = "出金=" & Format(objTorihikiMeisai.GetSumOutPay(), "#,##0") & "　入金=" & Format(objTorihikiMeisai.GetSumInPay(), "#,##0") & "　合計=" & Format(objTorihikiMeisai.GetSumPay(), "#,##0")

        g_objLog.Write("cmdDelete_Click", "I", "■イベント：削除が完了")

    End Sub

    'データグリッドの行上に移動、または下に移動
    Private Sub cmdSeq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSeqMin.Click, cmdSeqPlus.Click
        ' Moves the current line one place through MoveSeq: cmdSeqPlus passes "UP" and cmdSeqMin
        ' passes "DOWN". Nothing happens without a current cell. The button is told apart by its
        ' Name, read late-bound from sender.
        g_objLog.Write("cmdDel_Click", "I", "■イベント：↑↓ボタンクリックが開始")

        If Not dgvTorihikiMeisai.CurrentCell Is Nothing Then
            If sender.name = "cmdSeqPlus" Then
                '明細順を増やす
                g_objLog.Write("cmdDel_Click", "I", "順番を増やす")
                objTorihikiMeisai.MoveSeq(dgvTorihikiMeisai.CurrentCell.RowIndex, "UP")
            ElseIf sender.name = "cmdSeqMin" Then
                '明細順を減らす
                g_objLog.Write("cmdDel_Click", "I", "順番を減らす")
                objTorihikiMeisai.MoveSeq(dgvTorihikiMeisai.CurrentCell.RowIndex, "DOWN")
            End If
        End If

        g_objLog.Write("cmdDel_Click", "I", "■イベント：↑↓ボタンクリックが完了")

    End Sub


    '取引明細　取引種別コンボボックス変更時
    Private Sub cmbDataKind_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDataKind.SelectedIndexChanged
        ' Load also selects an entry here, but the flag is cleared again at the end of Load, so
        ' only the user's later changes count.
        g_objLog.Write("cmbDataKind_SelectedIndexChangek", "I", "■イベント：データ種別変更が開始")
        '変更フラグをON
        blnModifyFlag = True
        g_objLog.Write("cmbDataKind_SelectedIndexChangek", "I", "■イベント：データ種別変更が完了")
    End Sub

    '取引明細　日付入力用のテキストボックス変更イベント
    Private Sub dtpShiharaiDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpShiharaiDate.ValueChanged
        ' Counts as a change for the Cancel prompt; Form_Closing reads the value itself.
        g_objLog.Write("txtDate_TextChanged", "I", "■イベント：取引日付、支払日変更が開始")
        '変更フラグをON
        blnModifyFlag = True
        g_objLog.Write("txtDate_TextChanged", "I", "■イベント：取引日付、支払日変更が完了")
    End Sub

    ''' <summary>
    ''' Sets every shown line to the category chosen in cmbUpHimoku. With more than 15 rows,
    ''' UpdateAllHimokuCode runs on a worker thread while this handler polls Progress. With fewer
    ''' rows, each line is edited in turn through the grid's own editing events. The thread object
    ''' is created on every click but started only on the thread path.
    ''' </summary>
    Private Sub cmdUpHimoku_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpHimoku.Click
        Dim objMaster As clsMasterScreenItem
        Dim strKouzaCodeUp As String
        'スレッドの生成
        Dim objThread As New System.Threading.Thread(AddressOf objTorihikiMeisai.UpdateAllHimokuCode)

        g_objLog.Write("cmdUpHimoku_Click", "I", "■イベント：費目一括更新が開始")
        stbProgress.Visible = True
        stbMessage1.Text = "費目一括更新中・・・"
        Me.Refresh()

        If cmbUpHimoku.SelectedIndex > 0 Then
            If dgvTorihikiMeisai.Rows.Count > 15 Then
                'Instanceはスレッド側でインスタンス化
                '選択された費目のコードをセット
                objMaster = New clsMasterScreenItem
                strKouzaCodeUp = objScreenItem.KouzaMaster.Item(cmbWhereKouza.SelectedIndex)("KOUZA_CODE")

                ' A separate clsMasterScreenItem looks up the chosen category's code for the
                ' selected account, with entry i mapping to master row i - 1.
                objTorihikiMeisai.SetUpdateAllHimokuCode = objMaster.GetHimokuRow(cmbUpHimoku.SelectedIndex - 1, strKouzaCodeUp)("HIMOKU_CODE")

                'スレッド処理キック
                objTorihikiMeisai.Processing = True
                ' Processing is set to True before Start, so the polling loop below keeps running
                ' until it reads False.
                objThread.Start()
                'スレッド実行中の場合
                While objTorihikiMeisai.Processing
                    ' Each pass copies Progress to the bar, waits 1 ms and redraws. Called from
                    ' this thread, Invoke runs DispStatusBarMessage directly.
                    stbProgress.Value = objTorihikiMeisai.Progress
                    System.Threading.Thread.Sleep(1)
                    'デリゲートでメインスレッドから画面制御
                    Me.Invoke(New SetTorihikiMeisaiInfo(AddressOf DispStatusBarMessage))
                    Me.Refresh()
                End While
            Else
                '全ての行の費目を順番に更新
                dgvTorihikiMeisai.ClearSelection()

                ' From the last row: under a category filter each updated row leaves the grid.
                For ix = dgvTorihikiMeisai.Rows.Count - 1 To 0 Step -1
                    g_objLog.Write("cmdUpHimoku_Click", "I", "--" & ix + 1 & "件目更新")

                    If Not dgvTorihikiMeisai.CurrentCell Is Nothing Then
                        dgvTorihikiMeisai.CurrentCell = Nothing
                    End If
                    ' Opening this cell's edit raises EditingControlShowing, which sets
                    ' dataGridViewComboBox. Setting CurrentCell to Nothing afterwards commits the
                    ' edit and runs CellValidated, which stores the type and moves the amount.
                    dgvTorihikiMeisai.CurrentCell = dgvTorihikiMeisai.Rows(ix).Cells("費目")
                    dgvTorihikiMeisai.BeginEdit(False)

                    ' The two lists share their order, so the same index picks the same name. For
                    ' example, entry 4 in cmbUpHimoku selects entry 4 in the cell, and
                    ' CellValidated stores 費目選択インデックス 3.
                    dataGridViewComboBox.SelectedIndex = cmbUpHimoku.SelectedIndex
                    dgvTorihikiMeisai.CurrentCell = Nothing
                Next

                ' Ends any edit still open on the grid.
                dgvTorihikiMeisai.EndEdit()

            End If
            ' In mode "2" the updated lines count as saved data for the caller.
            If strMode = 2 Then
                blnDataUpdateFlag = True
            End If

        Else
            MsgBox("更新する費目が選択されていません。", MsgBoxStyle.Information, "費目一括更新")
        End If
        ' The progress bar is hidden and the finished message shown on every path, including when
        ' no category was chosen.
        stbProgress.Visible = False
        stbMessage1.Text = "費目一括完了"
        g_objLog.Write("cmdUpHimoku_Click", "I", "■イベント：費目一括更新が完了")

    End Sub

    'デリゲートでメインスレッドから画面制御
    Private Sub DispStatusBarMessage()
        ' Shows the worker's percentage; for example, Progress 40 gives 処理中・・・40%.
        stbMessage1.Text = "処理中・・・" & objTorihikiMeisai.Progress & "%"
    End Sub


    'ロストフォーカスのチェック（取引明細、データ検索）
    Private Sub txt_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Normalizes a date typed into one of three named text boxes; other senders and empty text
        ' pass unchanged. Eight digits are first split as yyyy/MM/dd. Any text IsDate accepts is
        ' then rewritten as yyyy/MM/dd, and anything else shows an error and cancels. For example,
        ' 12345678 becomes 1234/56/78, which IsDate rejects.
        Dim txt As System.Windows.Forms.TextBox
        txt = DirectCast(sender, TextBox)

        If txt.Name = "txtShiharaiDate" Or txt.Name = "txtWhereShiharaiDateFrom" Or txt.Name = "txtWhereShiharaiDateTo" Then
            If txt.Text <> "" Then
                If Len(txt.Text) = 8 And IsNumeric(txt.Text) Then
                    txt.Text = txt.Text.Substring(0, 4) & "/" & txt.Text.Substring(4, 2) & "/" & txt.Text.Substring(6, 2)
                End If
                If IsDate(txt.Text) Then
                    txt.Text = Format(CDate(txt.Text), "yyyy/MM/dd")
                Else
                    MsgBox("日付形式で入力してください。", MsgBoxStyle.Information, "入力エラー")
                    e.Cancel = True
                End If
            End If
        End If

    End Sub


    'キャンセルボタン
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' In mode "1", a change since loading needs confirmation: No keeps the form open, and Yes
        ' clears DataUpdateFlag so Form_Closing skips the save. An unchanged form clears the flag
        ' without asking. Mode "2" just closes, keeping any flag its saves set.
        If strMode = "1" Then
            If blnModifyFlag Then
                If MsgBox("この画面での変更は反映されませんがよろしいですか", MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes Then
                    Exit Sub
                Else
                    DataUpdateFlag = False
                    Me.Close()
                End If
            Else
                DataUpdateFlag = False
            End If
        End If
        Me.Close()
    End Sub

    'OKボタン
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' Closes with DataUpdateFlag as Load left it, so in mode "1" Form_Closing checks and
        ' saves. Closing the window any other way takes the same path.
        Me.Close()

    End Sub

    '取引明細のフォームが閉じる時
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Validate first commits a cell still being edited, through the grid's validating
        ' handlers. Then, in mode "1" with DataUpdateFlag set, the data kind and payment date are
        ' copied to the transaction, each line and then the whole transaction is checked, and the
        ' data is saved. Any failed check or save cancels the close.
        Me.Validate()
        Dim ix As Long

        If strMode = "1" Then
            '取引明細更新の場合
            If blnDataUpdateFlag Then
                ' Entry position i is stored as code i + 1, so the first data kind becomes 1; this
                ' relies on DataKindTable's row order matching the codes.
                objTorihikiMeisai.DataKindCode = cmbDataKind.SelectedIndex + 1
                objTorihikiMeisai.ShiharaiDate = dtpShiharaiDate.Text

                ' Clearing the category filter makes the rule and the loop below see every line, not
                ' just the ones the search left visible.
                objTorihikiMeisai.ExeFillter("")

                '取引データの唯一の行が摘要が未入力で引数に指定された場合、取引データの摘要と一致していないので
                If objTorihikiMeisai.TorihikiMeisaiView.Count = 1 Then
                    ' With a single line, that line's 摘要 also becomes the transaction's Tekiyou.
                    objTorihikiMeisai.Tekiyou = objTorihikiMeisai.TorihikiMeisaiView.Item(0)("摘要")
                End If

                For ix = 0 To objTorihikiMeisai.TorihikiMeisaiView.Count - 1
                    ' The line check is given each line through EditingRowIndex. The first failure
                    ' stops the loop and opens the grid's current cell for editing.
                    objTorihikiMeisai.EditingRowIndex = ix
                    If objTorihikiMeisai.CheckTorihikiMeisaiValue() Then
                        MsgBox(objTorihikiMeisai.ErrorMessage, MsgBoxStyle.Information, "明細データ入力値エラー")
                        dgvTorihikiMeisai.BeginEdit(False)
                        e.Cancel = True
                        Exit Sub
                    End If
                Next
                ' True is passed to the whole-transaction check; as with the line check, a True
                ' result means an error.
                If objTorihikiMeisai.CheckTorihikiValue(True) Then
                    MsgBox(objTorihikiMeisai.ErrorMessage, MsgBoxStyle.Information, "入力値エラー")
                    e.Cancel = True
                    Exit Sub
                End If

                ' A save error is shown and the form stays open, as for a failed check.
                Try
                    objTorihikiMeisai.UpTorihikiData()
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "取引入力エラー")
                    e.Cancel = True
                End Try
            End If
        End If
    End Sub


End Class
