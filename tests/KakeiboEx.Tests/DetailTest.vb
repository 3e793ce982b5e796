Imports KakeiboExLogic

''' <summary>
''' 明細画面（明細、コピーを入力、明細検索）と振替入力
''' </summary>
Public Class DetailTest

    ''' <summary>
    ''' 主画面の「明細」ボタンと同じ手順で明細画面を用意し、モーダルでなく開く
    ''' </summary>
    Private Function OpenDetail(ByVal p_frmMain As KakeiboEx.frmMain, ByVal p_strNo As String) As KakeiboEx.frmTorihikiDetail
        ' The steps follow the main screen's detail button: pick the edited row, then fill
        ' TorihikiDetail with SetTorihikiMeisai before the form receives it. Tests pass an empty
        ' number for an entry that has no transaction number yet.
        Dim objSearch = Search(p_frmMain)
        objSearch.EditingRowIndex = RowOf(p_frmMain, p_strNo)
        Dim frm As New KakeiboEx.frmTorihikiDetail
        ' Mode "1" is set on both the form and the detail object, so the two agree that one
        ' transaction's lines are being edited.
        frm.Mode = "1"
        frm.WhereSetKouzaIndex = CShort(p_frmMain.cmbKouza.SelectedIndex)
        objSearch.SetTorihikiMeisai(False)
        frm.TorihikiDetail = objSearch.TorihikiDetail
        objSearch.TorihikiDetail.Mode = "1"
        ' Show rather than ShowDialog leaves control with the test while the form stays open, and
        ' DoEvents lets Load finish.
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    Private Function Meisai(ByVal p_strNo As String, ByVal p_intNo As Integer) As DataRow
        ' The detail table is keyed by the pair of transaction number and line number, so Find
        ' takes both; a pair that is not there gives Nothing.
        Return g_objDataMng.TorihikiMeisaiTable.Rows.Find({p_strNo, p_intNo})
    End Function

    Private Sub AddThirdLine()
        g_objDataMng.TorihikiMeisaiTable.Rows.Add("T000004", 3, 3, New Date(Now.Year, 1, 12), "H001", "", "100", 100D, Nothing, Nothing, Nothing, Nothing, "0")
    End Sub

    <Fact>
    Public Sub DetailButtonAddsLineAndMainListFollows()
        Using frm = OpenSampleBook()
            Dim intRow = RowOf(frm, "T000004")
            ' The dialog body runs while the detail form is shown modally, and the second lambda
            ' opens it by calling the private click handler with the 明細 column of that row.
            WithDialogs(Sub(dlg)
                            Dim frmDtl = CType(dlg, KakeiboEx.frmTorihikiDetail)
                            ' Adds a line, sets it to combo index 5 (H005) and 200, then moves the
                            ' current cell so the cell edit is committed before OK.
                            frmDtl.cmdNew.PerformClick()
                            EditCell(frmDtl.dgvTorihikiMeisai, 2, "費目", 5)
                            EditCell(frmDtl.dgvTorihikiMeisai, 2, "出金", "200")
                            frmDtl.dgvTorihikiMeisai.CurrentCell = frmDtl.dgvTorihikiMeisai(1, 0)
                            frmDtl.cmdOk.PerformClick()
                        End Sub,
                        Sub() CallMethod(frm, "dgvTorihiki_CellContentClick", frm.dgvTorihiki, New DataGridViewCellEventArgs(frm.dgvTorihiki.Columns("明細").Index, intRow)))

            Assert.Equal("H005", Meisai("T000004", 3)("HIMOKU_CODE"))
            Assert.Equal(200D, CDec(Meisai("T000004", 3)("KINGAKU")))
            ' The list now totals 500 + 300 + 200 = 1,000, and the balance falls from 8,800 to
            ' 7,800.
            Assert.Equal("1,000", Cell(frm, "T000004", "出金"))
            Assert.Equal("7,800", Cell(frm, "T000004", "残高"))
            ' 明細数は取引番号の行に入る（並べ替わった別の行ではない）
            Dim objView = Search(frm).DispSimTorihikiView
            ' Rows are looked up again by number, which checks that the line count lands on
            ' T000004 itself after the list is rebuilt.
            Assert.Equal("3", objView(RowOf(frm, "T000004"))("明細数"))
            Assert.Equal("1", objView(RowOf(frm, "T000002"))("明細数"))
            ' Every row header still carries the row context menu after the rebuild.
            Assert.All(frm.dgvTorihiki.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.Same(frm.cmnuDgvRow, r.HeaderCell.ContextMenuStrip))
        End Using
    End Sub

    <Fact>
    Public Sub EscapeThenNewLineLeavesOneBlankLine()
        Using frm = OpenSampleBook()
            ' 保存前の取引（明細の一行目も明細番号がない）の明細画面で、新規をEscでやめてもう一度新規を押す
            frm.cmdNew.PerformClick()
            ' Row 3 is the new row below the three cash rows; category index 1 and 100 make it a
            ' valid entry that is not yet stored.
            EditCell(frm.dgvTorihiki, 3, "費目", 1)
            EditCell(frm.dgvTorihiki, 3, "出金", "100")
            frm.dgvTorihiki.CurrentCell = frm.dgvTorihiki("明細", 3)
            Using frmDtl = OpenDetail(frm, "")
                ' Cancelling the new line with Escape and pressing new again must leave the
                ' number-less first line plus a single blank line, not two.
                ClickButton(frmDtl.cmdNew)
                PressKey(Keys.Escape)
                ClickButton(frmDtl.cmdNew)
                Assert.Equal({"100", ""}, frmDtl.TorihikiDetail.TorihikiMeisaiView.Cast(Of DataRowView).Select(Function(r) Convert.ToString(r("出金"))))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CopyIsStoredAsNewTransaction()
        Using frm = OpenSampleBook()
            ' 入力中の行（費目なし、次に一覧の途中の日付）があれば、先に検証され保存される
            frm.cmdNew.PerformClick()
            EditCell(frm.dgvTorihiki, 3, "摘要", "x")
            Dim lstMessages As New List(Of String)
            ' The first pass leaves the pending row without a category, so it is refused. The
            ' second pass fills date 1/6, category and amount, so the row validates and is stored
            ' before the copy.
            For Each blnRefused In {True, False}
                If Not blnRefused Then
                    EditCell(frm.dgvTorihiki, 3, "支払日", New Date(Now.Year, 1, 6))
                    EditCell(frm.dgvTorihiki, 3, "費目", 1)
                    EditCell(frm.dgvTorihiki, 3, "出金", "100")
                End If
                frm.dgvTorihiki.CurrentCell = frm.dgvTorihiki("入金", 3)
                frm.dgvTorihiki.ClearSelection()
                ' The copy is taken from the selected row, T000004, while the pending row keeps
                ' the current cell.
                frm.dgvTorihiki.Rows(RowOf(frm, "T000004")).Selected = True
                WithDialogs(Sub(dlg)
                                ' The copy opens the detail form, which is answered with OK. Any
                                ' other dialog is a message box, so its text is recorded and it is
                                ' closed.
                                If TypeOf dlg Is KakeiboEx.frmTorihikiDetail Then
                                    CType(dlg, KakeiboEx.frmTorihikiDetail).cmdOk.PerformClick()
                                Else
                                    lstMessages.Add(MessageText(dlg))
                                    dlg.DialogResult = DialogResult.OK
                                End If
                            End Sub,
                            Sub() frm.mnuCopyInput.PerformClick())
            Next
            ' Only the refusal produced a message, so the second pass validated without complaint.
            Assert.Equal({"費目は必須です。"}, lstMessages)
            ' 断られた検証でT000005は使われている
            Assert.Equal(New Date(Now.Year, 1, 6), g_objDataMng.TorihikiTable.Rows.Find("T000006")("SHIHARAI_DATE"))

            ' The numbering runs as follows: the refused validation used T000005, the stored
            ' pending row became T000006 on 1/6, and the copy became T000007 in cash.
            Assert.Equal("K001", g_objDataMng.TorihikiTable.Rows.Find("T000007")("KOUZA_CODE"))
            Assert.Equal("H001", Meisai("T000007", 1)("HIMOKU_CODE"))
            Assert.Equal("H004", Meisai("T000007", 2)("HIMOKU_CODE"))
            ' The copy has its own lines, H001 and H004. T000004 keeps its two lines and its 1/12
            ' date, both in the table and in the list.
            Assert.Equal(2, g_objDataMng.TorihikiMeisaiTable.Select("TORIHIKI_NO='T000004'").Length)
            Assert.NotEqual(-1, RowOf(frm, "T000007"))
            Assert.Equal(New Date(Now.Year, 1, 12), g_objDataMng.TorihikiTable.Rows.Find("T000004")("SHIHARAI_DATE"))
            Assert.Equal(Now.Year & "/01/12", Cell(frm, "T000004", "支払日"))
        End Using
    End Sub

    <Fact>
    Public Sub DetailSearchSavesEditAndKeepsCategory()
        Using frm = OpenSampleBook()
            ' 現金だけの費目があっても、摘要だけの変更で費目は変わらない
            g_objDataMng.HimokuMasterTable.Rows.Find("H001")("USE_ONLY_KOUZA_CODE") = "K001"
            ' Limiting H001 to account K001 checks that changing only 摘要 does not make the
            ' category get picked again.
            WithDialogs(Sub(dlg)
                            Dim frmDtl = CType(dlg, KakeiboEx.frmTorihikiDetail)
                            ' Search is pressed twice; row 3 is then edited and the current cell
                            ' moved to commit it.
                            frmDtl.cmdSearch.PerformClick()
                            frmDtl.cmdSearch.PerformClick()
                            EditCell(frmDtl.dgvTorihikiMeisai, 3, "摘要", "電車")
                            frmDtl.dgvTorihikiMeisai.CurrentCell = frmDtl.dgvTorihikiMeisai(1, 0)
                            ' Even though the form closes through Cancel, the assertions show the
                            ' edit reached the shared table with its category H004 left as it was.
                            frmDtl.cmdCancel.PerformClick()
                        End Sub,
                        Sub() frm.mnuMeisai.PerformClick())

            Assert.Equal("電車", Meisai("T000004", 2)("TEKIYOU"))
            Assert.Equal("H004", Meisai("T000004", 2)("HIMOKU_CODE"))
        End Using
    End Sub

    <Fact>
    Public Sub TransferMakesLinkedWithdrawalAndDeposit()
        Using frm = OpenSampleBook()
            WithDialogs(Sub(dlg)
                            If TypeOf dlg Is KakeiboEx.frmTrans Then
                                Dim frmTrn = CType(dlg, KakeiboEx.frmTrans)
                                frmTrn.cmbTrnToKouza.SelectedIndex = 1
                                ' 金額なしで断られた後、金額と日付を直して作成する
                                frmTrn.txtKingaku.Text = ""
                                ' Index 1 of the destination combo is K002. The blank amount is
                                ' refused, the message box is answered in the other branch, and
                                ' the same form takes the second try.
                                frmTrn.cmdOk.PerformClick()
                                frmTrn.txtKingaku.Text = "5000"
                                ' 5000 on 1/3 is then accepted.
                                frmTrn.dtpTransDate.Value = New Date(Now.Year, 1, 3)
                                frmTrn.cmdOk.PerformClick()
                            Else
                                dlg.DialogResult = DialogResult.OK
                            End If
                        End Sub,
                        Sub() frm.cmbTrans.PerformClick())

            Assert.Equal("振替を入力しました。", frm.lblInfo.Text)
            ' 断られた試みで出金側の明細番号1は使われている
            Dim objFrom = g_objDataMng.TorihikiMeisaiTable.Select("TORIHIKI_NO='T000005'").Single()
            ' The refused try already used line number 1 on the withdrawal side, so the withdrawal
            ' line is found with Single on its transaction number. The deposit line is number 1.
            Dim objTo = Meisai("T000006", 1)
            ' The withdrawal is T000005 in cash and the deposit is T000006 in the bank; their
            ' categories have types "3" and "4".
            Assert.Equal("K001", g_objDataMng.TorihikiTable.Rows.Find("T000005")("KOUZA_CODE"))
            Assert.Equal("K002", g_objDataMng.TorihikiTable.Rows.Find("T000006")("KOUZA_CODE"))
            Assert.Equal("3", g_objDataMng.HimokuMasterTable.Rows.Find(objFrom("HIMOKU_CODE"))("TYPE"))
            Assert.Equal("4", g_objDataMng.HimokuMasterTable.Rows.Find(objTo("HIMOKU_CODE"))("TYPE"))
            Assert.Equal(5000D, CDec(objFrom("KINGAKU")))
            ' Each side points to the other's transaction number and line number, and the
            ' withdrawal also records the destination account.
            Assert.Equal("T000006", objFrom("TRANS_TORIHIKI_NO"))
            Assert.Equal("T000005", objTo("TRANS_TORIHIKI_NO"))
            Assert.Equal(objTo("MEISAI_NO"), objFrom("TRANS_MEISAI_NO"))
            Assert.Equal(objFrom("MEISAI_NO"), objTo("TRANS_MEISAI_NO"))
            Assert.Equal("K002", objFrom("TRANS_KOUZA_CODE"))
            Assert.Equal("5,000", Cell(frm, "T000005", "出金"))
            ' The picked date goes to the withdrawal header and to both lines.
            Assert.Equal(New Date(Now.Year, 1, 3), g_objDataMng.TorihikiTable.Rows.Find("T000005")("SHIHARAI_DATE"))
            Assert.Equal(New Date(Now.Year, 1, 3), objFrom("TORIHIKI_DATE"))
            Assert.Equal(New Date(Now.Year, 1, 3), objTo("TORIHIKI_DATE"))
        End Using
    End Sub

    <Fact>
    Public Sub TransferCancelAndMissingAmount()
        Using frm = OpenSampleBook()
            Dim lstMessages As New List(Of String)
            WithDialogs(Sub(dlg)
                            If TypeOf dlg Is KakeiboEx.frmTrans Then
                                Dim frmTrn = CType(dlg, KakeiboEx.frmTrans)
                                ' A blank amount followed by Cancel gives one message and the
                                ' cancel notice, and leaves only the four sample transactions.
                                frmTrn.txtKingaku.Text = ""
                                frmTrn.cmdOk.PerformClick()
                                frmTrn.cmdCancel.PerformClick()
                            Else
                                lstMessages.Add(MessageText(dlg))
                                dlg.DialogResult = DialogResult.OK
                            End If
                        End Sub,
                        Sub() frm.cmbTrans.PerformClick())

            Assert.Equal(1, lstMessages.Count)
            Assert.NotEqual("", lstMessages(0))
            Assert.Equal("振替の入力を中断しました。", frm.lblInfo.Text)
            Assert.Equal(4, g_objDataMng.TorihikiTable.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CategoryFilterFollowsPickedCategory()
        Using frm = OpenSampleBook()
            Using frmDtl = OpenDetail(frm, "T000004")
                Dim dgv = frmDtl.dgvTorihikiMeisai
                ' 一覧のコンボで交通費の行を雑費にしてから、雑費で絞り込む
                EditCell(dgv, 1, "費目", 6)
                ' Grid combo index 6 sets the 交通費 line to 雑費. Moving the current cell commits that
                ' change, so filtering by the same category shows that one line.
                dgv.CurrentCell = dgv(1, 0)
                frmDtl.cmbWhereHimoku.SelectedIndex = 6
                frmDtl.cmdSearch.PerformClick()
                Assert.Equal(1, dgv.Rows.Count)

                ' 費目一括更新で全行を日用品にしてから、日用品で絞り込む
                frmDtl.cmbWhereHimoku.SelectedIndex = 0
                ' Filter index 0 lists every line again, so the bulk update to index 5 reaches
                ' both lines, and filtering by that category then shows 2.
                frmDtl.cmdSearch.PerformClick()
                frmDtl.cmbUpHimoku.SelectedIndex = 5
                frmDtl.cmdUpHimoku.PerformClick()
                frmDtl.cmbWhereHimoku.SelectedIndex = 5
                frmDtl.cmdSearch.PerformClick()
                Assert.Equal(2, dgv.Rows.Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MovingEndLinesWithZeroOrderDoesNothing()
        Using frm = OpenSampleBook()
            ' An order value of 0 on the first line tests the bounds of the move buttons.
            Meisai("T000004", 1)("SEQ") = 0
            Using frmDtl = OpenDetail(frm, "T000004")
                frmDtl.dgvTorihikiMeisai.CurrentCell = frmDtl.dgvTorihikiMeisai(1, 0)
                ' Moving the first line up and the last line down both change nothing, so the
                ' order stays 食費, 交通費.
                frmDtl.cmdSeqMin.PerformClick()
                frmDtl.dgvTorihikiMeisai.CurrentCell = frmDtl.dgvTorihikiMeisai(1, 1)
                frmDtl.cmdSeqPlus.PerformClick()
                Assert.Equal("食費", frmDtl.TorihikiDetail.TorihikiMeisaiView(0)("費目"))
                Assert.Equal("交通費", frmDtl.TorihikiDetail.TorihikiMeisaiView(1)("費目"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MovingLineUpAndBackRestoresOrder()
        Using frm = OpenSampleBook()
            AddThirdLine()
            Using frmDtl = OpenDetail(frm, "T000004")
                Dim objView = frmDtl.TorihikiDetail.TorihikiMeisaiView
                frmDtl.TorihikiDetail.MoveSeq(1, "DOWN")
                Assert.Equal({"交通費", "食費", "食費"}, objView.Cast(Of DataRowView).Select(Function(v) CStr(v("費目"))))
                frmDtl.TorihikiDetail.MoveSeq(0, "UP")
                Assert.Equal({500D, 300D, 100D}, objView.Cast(Of DataRowView).Select(Function(v) CDec(v("出金"))))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MovingFirstLineOfUnsavedEntry()
        Using frm = OpenSampleBook()
            ' 保存前の取引の明細では、一行目に明細番号がない
            frm.cmdNew.PerformClick()
            ' Row 3 is the unsaved entry, whose first line has no line number yet.
            EditCell(frm.dgvTorihiki, 3, "費目", 1)
            EditCell(frm.dgvTorihiki, 3, "出金", "100")
            frm.dgvTorihiki.CurrentCell = frm.dgvTorihiki("明細", 3)
            Using frmDtl = OpenDetail(frm, "")
                frmDtl.cmdNew.PerformClick()
                EditCell(frmDtl.dgvTorihikiMeisai, 1, "費目", 4)
                EditCell(frmDtl.dgvTorihikiMeisai, 1, "出金", "300")
                frmDtl.dgvTorihikiMeisai.CurrentCell = frmDtl.dgvTorihikiMeisai(1, 0)
                ' Moving the number-less first line down puts the new 300 line ahead of it, giving
                ' 300, 100.
                frmDtl.cmdSeqPlus.PerformClick()
                Assert.Equal({"300", "100"}, frmDtl.TorihikiDetail.TorihikiMeisaiView.Cast(Of DataRowView).Select(Function(r) Convert.ToString(r("出金"))))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AddedLineAfterDeletedLinesGetsNewNumber()
        Using frm = OpenSampleBook()
            AddThirdLine()
            Meisai("T000004", 1)("DELETE_FLAG") = "1"
            Meisai("T000004", 2)("DELETE_FLAG") = "1"
            Using frmDtl = OpenDetail(frm, "T000004")
                frmDtl.cmdNew.PerformClick()
                EditCell(frmDtl.dgvTorihikiMeisai, 1, "費目", 1)
                EditCell(frmDtl.dgvTorihikiMeisai, 1, "出金", "50")
                frmDtl.dgvTorihikiMeisai.CurrentCell = frmDtl.dgvTorihikiMeisai(1, 0)
                Dim lstMessages = AnswerMessageBox(DialogResult.OK, Sub() frmDtl.cmdOk.PerformClick())
                Assert.Empty(lstMessages)
            End Using
            Assert.Equal(50D, CDec(Meisai("T000004", 4)("KINGAKU")))
            Assert.Equal(100D, CDec(Meisai("T000004", 3)("KINGAKU")))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteKeepsGridOnTheFilteredView()
        Using frm = OpenSampleBook()
            AddThirdLine()
            Using frmDtl = OpenDetail(frm, "T000004")
                frmDtl.dgvTorihikiMeisai.ClearSelection()
                frmDtl.dgvTorihikiMeisai.Rows(0).Selected = True
                ' Row 0 is the 500 食費 line. After it is deleted, filtering on index 4 (交通費) still
                ' works and shows the single 300 line.
                AnswerMessageBox(DialogResult.Yes, Sub() frmDtl.cmdDelete.PerformClick())
                frmDtl.cmbWhereHimoku.SelectedIndex = 4
                frmDtl.cmdSearch.PerformClick()
                Assert.Equal(1, frmDtl.dgvTorihikiMeisai.Rows.Count)
                Assert.Equal("交通費", frmDtl.dgvTorihikiMeisai.Rows(0).Cells("費目").Value)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BulkCategoryUpdateUnderFilterUpdatesEveryShownLine()
        Using frm = OpenSampleBook()
            AddThirdLine()
            Using frmDtl = OpenDetail(frm, "T000004")
                frmDtl.cmbWhereHimoku.SelectedIndex = 1
                frmDtl.cmdSearch.PerformClick()
                frmDtl.cmbUpHimoku.SelectedIndex = 5
                frmDtl.cmdUpHimoku.PerformClick()
                AnswerMessageBox(DialogResult.OK, Sub() frmDtl.cmdOk.PerformClick())
            End Using
            Assert.Equal("H005", Meisai("T000004", 1)("HIMOKU_CODE"))
            Assert.Equal("H004", Meisai("T000004", 2)("HIMOKU_CODE"))
            Assert.Equal("H005", Meisai("T000004", 3)("HIMOKU_CODE"))
        End Using
    End Sub

    <Fact>
    Public Sub ApplyUnderFilterShowingOneLineKeepsEntryTekiyou()
        Using frm = OpenSampleBook()
            ' The header 摘要 is set directly and the list searched again, so the detail form starts
            ' from "bus".
            g_objDataMng.TorihikiTable.Rows.Find("T000004")("TEKIYOU") = "bus"
            frm.cmdSearch.PerformClick()
            Using frmDtl = OpenDetail(frm, "T000004")
                ' With only the 交通費 line shown, OK must not replace the header 摘要 with that line's
                ' text.
                frmDtl.cmbWhereHimoku.SelectedIndex = 4
                frmDtl.cmdSearch.PerformClick()
                AnswerMessageBox(DialogResult.OK, Sub() frmDtl.cmdOk.PerformClick())
            End Using
            Assert.Equal("bus", g_objDataMng.TorihikiTable.Rows.Find("T000004")("TEKIYOU"))
        End Using
    End Sub

    <Fact>
    Public Sub BulkCategoryUpdateOnWorkerUnderFilterAndRefresh()
        Using frm = OpenSampleBook()
            ' Sixteen more lines, numbered 3 to 18, alternate H001 and H004 at 10 each, giving
            ' T000004 18 lines.
            For i As Integer = 3 To 18
                g_objDataMng.TorihikiMeisaiTable.Rows.Add("T000004", i, i, New Date(Now.Year, 1, 12), If(i Mod 2 = 0, "H001", "H004"), "", "10", 10D, Nothing, Nothing, Nothing, Nothing, "0")
            Next
            ' 明細検索（モード2）で16件を超える一括更新はワーカーで走り、終わると主画面を更新させる
            Dim frmDtl As New KakeiboEx.frmTorihikiDetail With {.Mode = "2", .WhereSetKouzaIndex = 0, .TorihikiDetail = New clsTorihikiDetail With {.Mode = "2"}}
            ' Mode "2" is the detail search across transactions; the form is built directly with
            ' its own clsTorihikiDetail.
            Using frmDtl
                frmDtl.Show()
                frmDtl.cmdSearch.PerformClick()
                frmDtl.cmbUpHimoku.SelectedIndex = 5
                ' After the bulk update, DataUpdateFlag is set and no T000004 line is left outside
                ' H005.
                frmDtl.cmdUpHimoku.PerformClick()
                Assert.True(frmDtl.DataUpdateFlag)
            End Using
            Assert.Empty(g_objDataMng.TorihikiMeisaiTable.Select("TORIHIKI_NO='T000004' AND HIMOKU_CODE <> 'H005'"))

            ' モード1で費目の絞り込みがあっても、ワーカーは見えている行をすべて更新する
            g_objDataMng.TorihikiMeisaiTable.Rows.Add("T000003", 2, 2, New Date(Now.Year, 1, 10), "H020", "", "1", 1D, Nothing, Nothing, Nothing, Nothing, "0")
            ' A second T000003 line on H020 has just been added, so the filter on H020 has
            ' something to show.
            Dim objDetail As New clsTorihikiDetail With {.Mode = "1"}
            ' ReadMeisaiData loads T000003 with every other condition empty; ExeFillter then
            ' narrows the view to H020.
            objDetail.ReadMeisaiData("T000003", "", "", "", "", "")
            objDetail.ExeFillter("H020")
            objDetail.SetUpdateAllHimokuCode = "H019"
            objDetail.UpdateAllHimokuCode()
            ' The assertion reads the view's underlying table rather than the view, so every line
            ' loaded for T000003 must carry H019.
            Assert.Equal({"H019", "H019"}, objDetail.TorihikiMeisaiView.Table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("費目コード"))))
        End Using
    End Sub

    <Fact>
    Public Sub LineLeftWithoutCategoryPickIsRefused()
        Using frm = OpenSampleBook()
            Using frmDtl = OpenDetail(frm, "T000004")
                ' 新規行の費目の一覧から選ばずに離れた行も、費目の無い行として断る
                Dim dgv = frmDtl.dgvTorihikiMeisai
                ' A new line with only 摘要 typed, left by moving to another row, is refused as a
                ' line with no category.
                ClickButton(frmDtl.cmdNew)
                EditCell(dgv, 2, "摘要", "bbb")
                Assert.Equal({"費目は必須です。"}, AnswerMessageBox(DialogResult.OK, Sub() dgv.CurrentCell = dgv(3, 0)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DeletingBlankNewLineRemovesIt()
        Using frm = OpenSampleBook()
            Using frmDtl = OpenDetail(frm, "T000004")
                frmDtl.cmdNew.PerformClick()
                ' CancelEdit drops the pending cell edit, so the blank new line at row 2 can be
                ' selected and deleted, leaving the two stored lines.
                frmDtl.dgvTorihikiMeisai.CancelEdit()
                frmDtl.dgvTorihikiMeisai.ClearSelection()
                frmDtl.dgvTorihikiMeisai.Rows(2).Selected = True
                AnswerMessageBox(DialogResult.Yes, Sub() frmDtl.cmdDelete.PerformClick())
                Assert.Equal(2, frmDtl.TorihikiDetail.TorihikiMeisaiView.Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TabbingThroughFormulaCellKeepsFormula()
        Using frm = OpenSampleBook()
            ' The stored input value is a formula, as it would be if entered in the amount cell.
            Meisai("T000004", 1)("KINGAKU_INPUT_VALUE") = "=200+300"
            Using frmDtl = OpenDetail(frm, "T000004")
                Dim dgv = frmDtl.dgvTorihikiMeisai
                EditCell(dgv, 0, "摘要", "x")
                dgv.CurrentCell = dgv("出金", 0)
                ' OnCellValidated is raised by hand for the amount cell, as when the user tabs
                ' through it without editing. The formula text must survive rather than become
                ' 500.
                CallMethod(dgv, "OnCellValidated", New DataGridViewCellEventArgs(dgv.Columns("出金").Index, 0))
                Assert.Equal("=200+300", frmDtl.TorihikiDetail.TorihikiMeisaiView(0)("金額入力値"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FailedSaveKeepsDetailOpen()
        Using frm = OpenSampleBook()
            Using frmDtl = OpenDetail(frm, "T000004")
                ' 共有の明細行が無くなっていて保存できなければ、知らせて画面を開いたままにする
                g_objDataMng.TorihikiMeisaiTable.Rows.Remove(Meisai("T000004", 1))
                ' The shared line was removed before OK, so the save cannot complete.
                Dim lstMessages = AnswerMessageBox(DialogResult.OK, Sub() frmDtl.cmdOk.PerformClick())
                ' There is one message and the form stays visible. After Cancel is confirmed with
                ' Yes, DataUpdateFlag is still False.
                Assert.Single(lstMessages)
                Assert.True(frmDtl.Visible)
                AnswerMessageBox(DialogResult.Yes, Sub() frmDtl.cmdCancel.PerformClick())
                Assert.False(frmDtl.DataUpdateFlag)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CancelKeepsDeletedLineAndAsksAfterDateChange()
        Using frm = OpenSampleBook()
            Using frmDtl = OpenDetail(frm, "T000004")
                frmDtl.dgvTorihikiMeisai.ClearSelection()
                frmDtl.dgvTorihikiMeisai.Rows(0).Selected = True
                ' The deletion is only held in the form, so confirming Cancel leaves DELETE_FLAG
                ' at "0" in the table.
                AnswerMessageBox(DialogResult.Yes, Sub() frmDtl.cmdDelete.PerformClick())
                Dim lstMessages = AnswerMessageBox(DialogResult.Yes, Sub() frmDtl.cmdCancel.PerformClick())
                Assert.Equal({"この画面での変更は反映されませんがよろしいですか"}, lstMessages)
            End Using
            Assert.Equal("0", Meisai("T000004", 1)("DELETE_FLAG"))

            Using frmDtl = OpenDetail(frm, "T000002")
                ' Changing only the payment date also counts as a change, and answering No keeps
                ' the form open.
                frmDtl.dtpShiharaiDate.Value = New Date(Now.Year, 1, 6)
                Dim lstMessages = AnswerMessageBox(DialogResult.No, Sub() frmDtl.cmdCancel.PerformClick())
                Assert.Equal({"この画面での変更は反映されませんがよろしいですか"}, lstMessages)
                Assert.True(frmDtl.Visible)
            End Using
        End Using
    End Sub

End Class
