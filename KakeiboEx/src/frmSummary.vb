''' <summary>
''' Lets the user pick an account, a month or year unit and a base date, then runs a summary and
''' shows its result table in a grid. Load fills the account list from the master item object with a
''' blank first entry and binds the grid to the summary's result table. The two month buttons move
''' the base date forward or back by one month. The display click copies the choices into the
''' summary object, runs it, binds the grid again, then styles the columns and colours the total
''' rows using the hidden row-type column.
''' </summary>
Public Class frmSummary
    Private myobjMasterScreenItem As KakeiboExLogic.clsMasterScreenItem
    Private myObjSummary As KakeiboExLogic.clsSummary


    Private Sub frmSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        myObjSummary = New KakeiboExLogic.clsSummary
        myobjMasterScreenItem = New KakeiboExLogic.clsMasterScreenItem

        '口座の設定
        cmbKouza.Items.Clear()
        ' The blank entry means no account, and it shifts every master row down by one in the
        ' list.
        cmbKouza.Items.Add("")  '先頭に空白データを入れておく
        Dim i As Int16
        For i = 0 To myobjMasterScreenItem.KouzaMaster.Count - 1
            cmbKouza.Items.Add(myobjMasterScreenItem.KouzaMaster.Item(i).Item("KOUZA_NAME"))
        Next i
        cmbKouza.SelectedIndex = 0
        cmbKouza.DropDownStyle = ComboBoxStyle.DropDownList

        '集計単位
        cmbUnit.Items.Clear()
        cmbUnit.Items.Add("月")
        cmbUnit.Items.Add("年")
        cmbUnit.DropDownStyle = ComboBoxStyle.DropDownList
        cmbUnit.SelectedIndex = 0

        '基準日付
        txtBaseDate.Text = Format(Now, "yyyy/MM/01")

        'dgvSummaryへのデータソース設定
        dgvSummary.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        dgvSummary.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        dgvSummary.DataSource = myObjSummary.SummaryResTable
        dgvSummary.AllowUserToAddRows = False
    End Sub

    Private Sub cmdBaseDateMPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBaseDateMPlus.Click
        If IsDate(txtBaseDate.Text) Then
            Dim tmpDate As Date = CType(txtBaseDate.Text, Date)
            ' DateAdd clamps to the month's end, so day 31 plus one month into a 30-day month
            ' gives day 30, and that day is kept afterwards.
            txtBaseDate.Text = Format(DateAdd(DateInterval.Month, 1, tmpDate), "yyyy/MM/dd")
        End If
    End Sub


    Private Sub cmdBaseDateMMin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBaseDateMMin.Click
        If IsDate(txtBaseDate.Text) Then
            Dim tmpDate As Date = CType(txtBaseDate.Text, Date)
            txtBaseDate.Text = Format(DateAdd(DateInterval.Month, -1, tmpDate), "yyyy/MM/dd")
        End If
    End Sub

    Private Sub cmdDisp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDisp.Click
        If cmbKouza.SelectedIndex = 0 Then
            '口座未選択の場合
            myObjSummary.KouzaCode = ""
        Else
            ' Index 3 in the list maps to master row 2 because of the blank first entry.
            myObjSummary.KouzaCode = myobjMasterScreenItem.KouzaMaster.Item(cmbKouza.SelectedIndex - 1).Item("KOUZA_CODE")
        End If
        myObjSummary.Unit = cmbUnit.SelectedItem
        ' The text is stored before it is checked; on bad text the summary is simply not run.
        myObjSummary.BaseDate = txtBaseDate.Text
        If Not IsDate(txtBaseDate.Text) Then
            MsgBox("基準日付が日付形式になっていません。")
            Exit Sub
        End If

        '予定未決済も対象オプション
        myObjSummary.YoteiMiketuTaisyou = chkYoteiMiketuTaisyou.Checked

        myObjSummary.ExeSummary()
        ' The table's columns are built anew; binding again lets the grid (under Mono too) show them.
        dgvSummary.DataSource = Nothing
        dgvSummary.DataSource = myObjSummary.SummaryResTable

        'カラムのスタイル（データを表示する前にセットできる）
        Dim i As Int16
        ' Starting at 1 leaves the first column unstyled; each other column except the row-type
        ' one gets currency format, right alignment and width 70.
        For i = 1 To dgvSummary.Columns.Count - 1
            If dgvSummary.Columns(i).Name = "行種別" Then
                dgvSummary.Columns(i).Visible = False
            Else
                dgvSummary.Columns(i).DefaultCellStyle.Format = "c"
                dgvSummary.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                dgvSummary.Columns(i).Width = 70
            End If
        Next i

        'データを表示した後でないとセットできないスタイル（背景色変更など)
        For i = 0 To dgvSummary.Rows.Count - 1
            ' Colour must be set per cell after binding; this covers every cell, including the
            ' hidden one.
            If dgvSummary.Rows(i).Cells("行種別").Value = "出金合計" Or dgvSummary.Rows(i).Cells("行種別").Value = "入金合計" Then
                Dim j As Int16
                For j = 0 To dgvSummary.Columns.Count - 1
                    dgvSummary.Rows(i).Cells(j).Style.BackColor = Color.LightBlue
                Next
            End If
            If dgvSummary.Rows(i).Cells("行種別").Value = "入金-出金" Then
                Dim j As Int16
                For j = 0 To dgvSummary.Columns.Count - 1
                    dgvSummary.Rows(i).Cells(j).Style.BackColor = Color.SteelBlue
                Next
            End If
        Next
        'ソート不能
        For Each aColumn As DataGridViewColumn In Me.dgvSummary.Columns
            ' Column sorting is turned off so the summary's row order, with its total rows, stays
            ' as built.
            aColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

    End Sub


End Class
