Imports KakeiboExLogic

''' <summary>
''' マスタメンテナンス、集計、CSVインポート
''' </summary>
Public Class MasterSummaryImportTest

    ''' <summary>
    ''' Shows the maintenance form and pumps pending messages once, so its load handlers have filled
    ''' both grids before a test edits them. The caller owns the form and disposes it with Using.
    ''' </summary>
    Private Function OpenMasterMente() As KakeiboEx.frmMasterMente
        Dim frm As New KakeiboEx.frmMasterMente
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    <Fact>
    Public Sub AccountAddReorderAndRefusedDelete()
        ' The sample book has two accounts, so the new account row gets code K003 and the grid's
        ' new row is index 2.
        Using frmMain = OpenSampleBook()
            Using frm = OpenMasterMente()
                Dim dgv = frm.dgvKouzaMaster
                ' 新規をEscでやめてもう一度新規を押しても、新規行は一つ
                ClickButton(frm.cmdNew)
                PressKey(Keys.Escape)
                ClickButton(frm.cmdNew)
                Assert.Equal(3, dgv.Rows.Count)
                EditCell(dgv, 2, "口座名称", "財布")
                EditCell(dgv, 2, "開始日", New Date(Now.Year, 1, 1))
                EditCell(dgv, 2, "開始金額", "5000")
                ' Moving the current cell to another row commits the edited row to the shared
                ' master table. Without this move, the Find below would not see the new values.
                dgv.CurrentCell = dgv(1, 0)
                Assert.Equal("財布", g_objDataMng.KouzaMasterTable.Rows.Find("K003")("KOUZA_NAME"))
                Assert.Equal(5000D, CDec(g_objDataMng.KouzaMasterTable.Rows.Find("K003")("START_KINGAKU")))

                dgv.CurrentCell = dgv(1, 2)
                ' Moves the new account up one place. The expected SORT_NO of 2 means it now sits
                ' directly after the first account.
                frm.cmdSeqMin.PerformClick()
                Assert.Equal(2, g_objDataMng.KouzaMasterTable.Rows.Find("K003")("SORT_NO"))

                dgv.ClearSelection()
                dgv.Rows(0).Selected = True
                Dim lstMessages As New List(Of String)
                ' Tries to delete K001, which carries sample transactions. Every dialog is
                ' answered Yes, and two dialogs are expected, yet the row must survive.
                WithDialogs(Sub(dlg)
                                lstMessages.Add(MessageText(dlg))
                                dlg.DialogResult = DialogResult.Yes
                            End Sub, Sub() frm.cmdDel.PerformClick())
                Assert.Equal(2, lstMessages.Count)
                Assert.NotNull(g_objDataMng.KouzaMasterTable.Rows.Find("K001"))
            End Using
            ' After the maintenance form closes, the main form reloads its account list: K001,
            ' K002 and the new K003 give 3 items.
            CallMethod(frmMain, "SetKouzaCmbItem")
            Assert.Equal(3, frmMain.cmbKouza.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyMastersAndNoAccountScreens()
        ' Starts on a new book rather than the sample book, because every account and category is
        ' deleted below.
        Using frmMain As New KakeiboEx.frmMain
            frmMain.Show()
            Application.DoEvents()
            Using frm = OpenMasterMente()
                ' 口座と費目をすべて削除した一覧では、順番ボタンは何もしない
                For Each dgv In {frm.dgvKouzaMaster, frm.dgvHimokuMaster}
                    ' The tab for each grid is selected first so that the form's buttons act on
                    ' that grid.
                    frm.tab.SelectedIndex = If(dgv Is frm.dgvKouzaMaster, 0, 1)
                    For Each dgr As DataGridViewRow In dgv.Rows
                        dgr.Selected = True
                    Next
                    AnswerMessageBox(DialogResult.Yes, Sub() frm.cmdDel.PerformClick())
                    Assert.Equal(0, dgv.Rows.Count)
                    ' With no rows left, the order buttons are pressed only to prove that they
                    ' return without error or dialog.
                    frm.cmdSeqPlus.PerformClick()
                    frm.cmdSeqMin.PerformClick()
                Next
            End Using
            ' 口座が無ければ、振替、明細検索、グラフとCSVインポートは開かずに知らせる
            CallMethod(frmMain, "SetKouzaCmbItem")
            ' Each of the five menu commands must show its own notice instead of opening a screen,
            ' so 5 messages with the same opening are expected.
            Dim lstMessages = AnswerMessageBox(DialogResult.OK, Sub()
                                                                    frmMain.cmbTrans.PerformClick()
                                                                    frmMain.mnuMeisai.PerformClick()
                                                                    frmMain.mnuChartBalTC.PerformClick()
                                                                    frmMain.mnuChartHimoku.PerformClick()
                                                                    frmMain.mnuCsvImport.PerformClick()
                                                                End Sub)
            Assert.Equal(5, lstMessages.Count)
            Assert.All(lstMessages, Sub(m) Assert.StartsWith("口座が登録されていないため", m))
        End Using
    End Sub

    <Fact>
    Public Sub CategoryLimitedToAccountShowsOnlyThere()
        Using frmMain = OpenSampleBook()
            Using frm = OpenMasterMente()
                frm.tab.SelectedIndex = 1
                Dim dgv = frm.dgvHimokuMaster
                ' The sample category grid holds rows 0 to 20, so the new category row is index 21
                ' and is saved as H022.
                frm.cmdNew.PerformClick()
                ' Combo index 0 for the type is saved as TYPE "1", and index 2 of the account
                ' limit is saved as K002, as the asserts after the form closes check.
                EditCell(dgv, 21, "タイプ", 0)
                EditCell(dgv, 21, "費目名称", "預金手数料")
                EditCell(dgv, 21, "使用限定口座", 2)
                dgv.CurrentCell = dgv(1, 0)
            End Using
            Dim objRow = g_objDataMng.HimokuMasterTable.Rows.Find("H022")
            Assert.Equal("預金手数料", objRow("HIMOKU_NAME"))
            Assert.Equal("1", objRow("TYPE"))
            Assert.Equal("K002", objRow("USE_ONLY_KOUZA_CODE"))

            CallMethod(frmMain, "SetHimokuCmbItem")
            ' The transaction grid's category column lists only categories usable for the account
            ' selected on the main form. The limited one is hidden at first and appears once combo
            ' index 1 is selected.
            Dim colHimoku = CType(frmMain.dgvTorihiki.Columns("費目"), DataGridViewComboBoxColumn)
            Assert.DoesNotContain("預金手数料", colHimoku.Items.Cast(Of Object).Select(Function(o) CStr(o)))
            frmMain.cmbKouza.SelectedIndex = 1
            Assert.Contains("預金手数料", colHimoku.Items.Cast(Of Object).Select(Function(o) CStr(o)))
        End Using
    End Sub

    <Fact>
    Public Sub DropdownOrDateOnlyChangeIsStored()
        Using frmMain = OpenSampleBook()
            Using frm = OpenMasterMente()
                Dim dgvKouza = frm.dgvKouzaMaster
                ' Each edit changes only a date picker or a dropdown, never typed text, and each
                ' one is committed by moving to row 0.
                EditCell(dgvKouza, 1, "開始日", New Date(Now.Year, 1, 2))
                dgvKouza.CurrentCell = dgvKouza(1, 0)
                frm.tab.SelectedIndex = 1
                Dim dgv = frm.dgvHimokuMaster
                ' Type combo index 1 is stored as "2", matching the index-plus-one mapping seen in
                ' the test above.
                EditCell(dgv, 3, "タイプ", 1)
                dgv.CurrentCell = dgv(1, 0)
                EditCell(dgv, 4, "使用限定口座", 2)
                dgv.CurrentCell = dgv(1, 0)
            End Using
            Assert.Equal(New Date(Now.Year, 1, 2), CDate(g_objDataMng.KouzaMasterTable.Rows.Find("K002")("START_DATE")))
            Assert.Equal("2", g_objDataMng.HimokuMasterTable.Rows.Find("H004")("TYPE"))
            Assert.Equal("K002", g_objDataMng.HimokuMasterTable.Rows.Find("H005")("USE_ONLY_KOUZA_CODE"))
        End Using
    End Sub

    <Fact>
    Public Sub UnchangedAccountEditDoesNotBlockClose()
        Using frmMain = OpenSampleBook()
            Dim frm = OpenMasterMente()
            Dim dgv = frm.dgvKouzaMaster
            ' Enters edit mode on the name cell without changing it. Closing must then succeed,
            ' with the form disposed and not held open by validation.
            dgv.CurrentCell = dgv("口座名称", 0)
            dgv.BeginEdit(True)
            ' 閉じる時の Me.Validate と同じく、グリッドの検証を走らせる（Mono の Validate は何もしない）
            CallMethod(dgv, "OnValidating", New System.ComponentModel.CancelEventArgs())
            frm.Close()
            Assert.True(frm.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub RenamedAccountRenamesItsCategoriesLimit()
        Using frmMain = OpenSampleBook()
            ' The limit is set directly in the shared table before the form opens, so the form
            ' loads H004 already limited to K002.
            g_objDataMng.HimokuMasterTable.Rows.Find("H004")("USE_ONLY_KOUZA_CODE") = "K002"
            Using frm = OpenMasterMente()
                Dim dgv = frm.dgvKouzaMaster
                EditCell(dgv, 1, "口座名称", "銀行")
                dgv.CurrentCell = dgv(1, 0)
                ' Reads the form's private maintenance object. Its category view shows the limit
                ' account by name, so the rename of K002 must appear there before the form closes.
                Dim objMente = CType(GetField(frm, "myobjMasterMente"), clsMasterMente)
                Dim objHimoku = objMente.HimokuMasterTable.Cast(Of DataRowView).First(Function(v) CStr(v("費目コード")) = "H004")
                Assert.Equal("銀行", objHimoku("使用限定口座"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SummaryByMonthPerCategory()
        Using frmMain = OpenSampleBook()
            Using frm As New KakeiboEx.frmSummary
                frm.Show()
                ' The January figures below match only the K001 transactions: income 10000, food
                ' 1200+500=1700, total out 1700+300=2000, net 10000-2000=8000.
                frm.cmbKouza.SelectedIndex = 1
                frm.txtBaseDate.Text = Now.Year & "/01/01"
                frm.cmdDisp.PerformClick()

                Dim strJan = Now.Year & "/01"
                Dim lstRows = frm.dgvSummary.Rows.Cast(Of DataGridViewRow).ToList()
                ' The grid is expected to have 15 columns in all, including the category, row-kind
                ' and total columns.
                Assert.Equal(15, frm.dgvSummary.Columns.Count)
                Dim objFood = lstRows.First(Function(r) CStr(r.Cells("費目").Value) = "食費")
                Assert.Equal(1700D, CDec(objFood.Cells(strJan).Value))
                Assert.Equal(1700D, CDec(objFood.Cells("計").Value))
                Assert.Equal(2000D, CDec(lstRows.First(Function(r) CStr(r.Cells("行種別").Value) = "出金合計").Cells(strJan).Value))
                Assert.Equal(10000D, CDec(lstRows.First(Function(r) CStr(r.Cells("行種別").Value) = "入金合計").Cells(strJan).Value))
                Assert.Equal(8000D, CDec(lstRows.First(Function(r) CStr(r.Cells("行種別").Value) = "入金-出金").Cells(strJan).Value))

                ' A base date that does not parse must give exactly this one message.
                frm.txtBaseDate.Text = "abc"
                Dim lstMessages = AnswerMessageBox(DialogResult.OK, Sub() frm.cmdDisp.PerformClick())
                Assert.Equal({"基準日付が日付形式になっていません。"}, lstMessages)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Shift_JISのCSVを書き、取込画面で分析し、列1～5を対応付ける
    ''' </summary>
    Private Function ParseCsv(ByVal p_strLines As String, ByVal p_blnHeader As Boolean) As KakeiboEx.frmImport
        ' A unique temp name keeps files written by earlier runs from being read.
        Dim strPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "kakeibo_test_" & Guid.NewGuid.ToString("N") & ".csv")
        ' The file is written in Shift_JIS so that the Japanese category names reach the parser in
        ' the encoding the import reads.
        IO.File.WriteAllText(strPath, p_strLines, Text.Encoding.GetEncoding("Shift_JIS"))
        Dim frm As New KakeiboEx.frmImport
        frm.Show()
        frm.txtCsvPath.Text = strPath
        frm.cmdParse.PerformClick()
        ' The header flag is set after parsing, and the column mapping below uses rows 0 to 4.
        frm.chkIsHeadFirstLine.Checked = p_blnHeader
        For i As Integer = 0 To 4
            ' Row i is mapped to combo index i+1, so each CSV column 1 to 5 is assigned in order.
            ' The final move to cell (0,0) commits the last edit.
            EditCell(frm.dgvColSet, i, "列名", i + 1)
        Next
        frm.dgvColSet.CurrentCell = frm.dgvColSet(0, 0)
        Return frm
    End Function

    ''' <summary>
    ''' The three lines hold two categories the sample book already has (食費, 給料) and one it lacks
    ''' (新費目X).
    ''' </summary>
    Private Const c_strCsv As String = "2024/01/05,2024/01/05,食費,スーパー,1200" & vbCrLf &
                                       "2024/01/06,2024/01/06,新費目X,何か,500" & vbCrLf &
                                       "2024/01/25,2024/01/25,給料,1月分,300000" & vbCrLf

    <Fact>
    Public Sub CsvImportCreatesTransactionsAndCategory()
        Using frmMain = OpenSampleBook()
            Using frm = ParseCsv("支払日,取引日,費目,摘要,金額" & vbCrLf & c_strCsv, True)
                ' Only 新費目X is offered as new, and its type combo is set to index 0 before import.
                Assert.Equal(1, frm.dgvNewlyHimoku.Rows.Count)
                EditCell(frm.dgvNewlyHimoku, 0, "タイプ", 0)
                frm.dgvNewlyHimoku.CurrentCell = frm.dgvNewlyHimoku(0, 0)
                Dim lstMessages = AnswerMessageBox(DialogResult.OK, Sub() frm.cmdImport.PerformClick())
                Assert.Equal({"インポート処理が完了しました。"}, lstMessages)
            End Using
            Dim objNew = g_objDataMng.HimokuMasterTable.Select("HIMOKU_NAME='新費目X'")
            Assert.Single(objNew)
            ' The sample book's 4 transactions plus 3 CSV lines give 7. The new category's detail
            ' is 500 and lands in K001, the account selected on the main form.
            Assert.Equal(7, g_objDataMng.TorihikiTable.Rows.Count)
            Dim objMeisai = g_objDataMng.TorihikiMeisaiTable.Select("HIMOKU_CODE='" & CStr(objNew(0)("HIMOKU_CODE")) & "'")
            Assert.Equal(500D, CDec(objMeisai(0)("KINGAKU")))
            Assert.Equal("K001", g_objDataMng.TorihikiTable.Rows.Find(objMeisai(0)("TORIHIKI_NO"))("KOUZA_CODE"))
        End Using
    End Sub

    <Fact>
    Public Sub CsvWithoutHeaderStillOffersNewCategory()
        Using frmMain = OpenSampleBook()
            Using frm = ParseCsv(c_strCsv, False)
                Assert.Equal(1, frm.dgvNewlyHimoku.Rows.Count)
                Assert.Equal("新費目X", frm.dgvNewlyHimoku.Rows(0).Cells("費目名").Value)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CategoryLimitedToOtherAccountIsOfferedAsNew()
        Using frmMain = OpenSampleBook()
            ' 食費 is limited to K002 before parsing, so it is unusable for the import account and
            ' is offered as new alongside 新費目X.
            g_objDataMng.HimokuMasterTable.Rows.Find("H001")("USE_ONLY_KOUZA_CODE") = "K002"
            Using frm = ParseCsv(c_strCsv, False)
                Assert.Equal({"食費", "新費目X"}, frm.dgvNewlyHimoku.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("費目名").Value)))
                ' 取り込むと、その行は一度だけ、この口座で使える新しい食費で出金に入る
                EditCell(frm.dgvNewlyHimoku, 0, "タイプ", 0)
                EditCell(frm.dgvNewlyHimoku, 1, "タイプ", 0)
                frm.dgvNewlyHimoku.CurrentCell = frm.dgvNewlyHimoku(0, 0)
                Assert.Equal({"インポート処理が完了しました。"}, AnswerMessageBox(DialogResult.OK, Sub() frm.cmdImport.PerformClick()))
            End Using
            Assert.Equal(7, g_objDataMng.TorihikiTable.Rows.Count)
            ' The 食費 created by the import has a code other than H001. Only the 1200 line from the
            ' CSV is booked to it, and only once.
            Dim objMeisai = g_objDataMng.TorihikiMeisaiTable.Select("HIMOKU_CODE='" & CStr(g_objDataMng.HimokuMasterTable.Select("HIMOKU_NAME='食費' AND HIMOKU_CODE<>'H001'")(0)("HIMOKU_CODE")) & "'")
            Assert.Single(objMeisai)
            Assert.Equal(1200D, CDec(objMeisai(0)("KINGAKU")))
        End Using
    End Sub

    <Fact>
    Public Sub FailedImportImportsNothingAndCanStartAgain()
        Using frmMain = OpenSampleBook()
            ' The first line's amount "abc" is invalid. Although the second line is valid, the row
            ' count staying at 4 shows the whole import is abandoned.
            Using frm = ParseCsv("2024/01/05,2024/01/05,食費,スーパー,abc" & vbCrLf & "2024/01/06,2024/01/06,食費,何か,500" & vbCrLf, False)
                Dim lstMessages = AnswerMessageBox(DialogResult.OK, Sub() frm.cmdImport.PerformClick())
                Assert.Equal({"CSVにエラーデータが存在します。CSVを修正後手順１から実施してください。"}, lstMessages)
                ' A result text must be shown, and both Parse and Import stay enabled so the user
                ' can restart from step 1.
                Assert.NotEqual("", frm.txtImportRes.Text)
                Assert.True(frm.cmdParse.Enabled)
                Assert.True(frm.cmdImport.Enabled)
            End Using
            Assert.Equal(4, g_objDataMng.TorihikiTable.Rows.Count)
        End Using
    End Sub

End Class
