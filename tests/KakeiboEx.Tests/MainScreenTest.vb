Imports KakeiboExDataAccess
Imports KakeiboExLogic

''' <summary>
''' 主画面：家計簿の新規・開く・保存・終了と、一覧での取引の入力・変更・削除・並べ替え
''' </summary>
Public Class MainScreenTest

    Private Function Grid(ByVal p_frm As KakeiboEx.frmMain) As KakeiboEx.clsDataGridViewEx
        ' Gives the main list as its typed grid class.
        Return p_frm.dgvTorihiki
    End Function

    Private Function Balance(ByVal p_strNo As String) As Decimal
        ' Reads one transaction's running balance from the shared balance table, keyed by
        ' transaction number.
        Return CDec(g_objSumBalance.BalanceTable.Rows.Find(p_strNo)("BALANCE"))
    End Function

    <Fact>
    Public Sub NewBookAsksBeforeDroppingChanges()
        Using frm = OpenSampleBook()
            ' Deleting T000001 marks the book as changed, so replacing it asks first.
            Search(frm).DeleteTorihiki(RowOf(frm, "T000001"))

            ' Cancel on the save prompt keeps all four sample transactions.
            Dim lstMessages = AnswerMessageBox(DialogResult.Cancel, Sub() frm.mnuNew.PerformClick())
            Assert.Equal({"データに変更があります。保存しますか。 "}, lstMessages)
            Assert.Equal(4, g_objDataMng.TorihikiTable.Rows.Count)

            ' No drops the changes and starts a new book with no transactions, 21 preset
            ' categories and a title ending in "（新規）".
            AnswerMessageBox(DialogResult.No, Sub() frm.mnuNew.PerformClick())
            Assert.Equal(0, g_objDataMng.TorihikiTable.Rows.Count)
            Assert.Equal(21, g_objDataMng.HimokuMasterTable.Rows.Count)
            Assert.EndsWith("（新規）", frm.Text)
            Assert.Equal(0, Grid(frm).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub OpenedBookListsFirstAccount()
        Using frm = OpenSampleBook()
            ' Cash is selected, and the bank transaction T000003 is not listed, leaving 3 rows.
            ' T000004's balance is 10,000 - 1,200 - 800 = 8,000.
            Assert.Equal("現金", frm.cmbKouza.Text)
            Assert.Equal(3, Grid(frm).Rows.Count)
            Assert.Equal("3件の取引を表示しています。", frm.lblInfo.Text)
            Assert.Equal("8,000", Cell(frm, "T000004", "残高"))
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesBookThatOpensAgain()
        Using frm = OpenSampleBook()
            ' Deletion only sets DELETE_FLAG, so after saving and reading the XML back into a
            ' separate clsDataMng, the row is still there with "1".
            Search(frm).DeleteTorihiki(RowOf(frm, "T000001"))
            frm.mnuDataUp.PerformClick()
            Assert.StartsWith("保存しました。", frm.lblInfo.Text)

            Dim objBook As New clsDataMng
            objBook.ReadData(Search(frm).XmlPath)
            Assert.Equal("1", objBook.TorihikiTable.Rows.Find("T000001")("DELETE_FLAG"))
            Assert.Equal("0", objBook.TorihikiTable.Rows.Find("T000002")("DELETE_FLAG"))
            Assert.Equal(2, objBook.TorihikiMeisaiTable.Select("TORIHIKI_NO='T000004'").Length)
        End Using
    End Sub

    <Fact>
    Public Sub SearchFiltersByDataKindAndDate()
        Using frm = OpenSampleBook()
            ' Checked makes the from-date part of the search, so only T000004 on 1/12 remains; its
            ' balance still counts the earlier 1/05 entries.
            frm.dtpDateFrom.Value = New Date(Now.Year, 1, 10)
            frm.dtpDateFrom.Checked = True
            frm.cmdSearch.PerformClick()
            Assert.Equal(1, Grid(frm).Rows.Count)
            Assert.Equal("8,000", Cell(frm, "T000004", "残高"))

            ' Data kind index 2 matches none of the cash transactions.
            frm.cmbDataKind.SelectedIndex = 2
            frm.cmdSearch.PerformClick()
            Assert.Equal(0, Grid(frm).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub EnteredTransactionIsStoredWithBalance()
        Using frm = OpenSampleBook()
            frm.cmdNew.PerformClick()
            Dim intRow = Grid(frm).Rows.Count - 1
            ' Date 1/20 places the new row last, and category index 1 is H001.
            EditCell(Grid(frm), intRow, "支払日", New Date(Now.Year, 1, 20))
            EditCell(Grid(frm), intRow, "費目", 1)
            EditCell(Grid(frm), intRow, "摘要", "昼食")
            ' The table keeps both the text "=100*3" and the computed 300, and the new T000005
            ' balance is 8,000 - 300 = 7,700.
            EditCell(Grid(frm), intRow, "出金", "=100*3")
            ' Moving to another row ends the row edit and stores it.
            Grid(frm).CurrentCell = Grid(frm)(0, 0)

            Assert.Equal("取引を変更しました。", frm.lblInfo.Text)
            Dim objTorihiki = g_objDataMng.TorihikiTable.Rows.Find("T000005")
            Assert.Equal(New Date(Now.Year, 1, 20), objTorihiki("SHIHARAI_DATE"))
            Assert.Equal("昼食", objTorihiki("TEKIYOU"))
            Dim objMeisai = g_objDataMng.TorihikiMeisaiTable.Rows.Find({"T000005", 1})
            Assert.Equal("H001", objMeisai("HIMOKU_CODE"))
            Assert.Equal(300D, CDec(objMeisai("KINGAKU")))
            Assert.Equal("=100*3", objMeisai("KINGAKU_INPUT_VALUE"))
            Assert.Equal(7700D, Balance("T000005"))
            Assert.Equal("7,700", Cell(frm, "T000005", "残高"))
        End Using
    End Sub

    <Fact>
    Public Sub EntryPlacedMidListKeepsRowMenus()
        Using frm = OpenSampleBook()
            frm.cmdNew.PerformClick()
            Dim intRow = Grid(frm).Rows.Count - 1
            ' 一覧の途中に並ぶ日付で入力する
            EditCell(Grid(frm), intRow, "支払日", New Date(Now.Year, 1, 6))
            ' The date 1/6 falls between T000002 on 1/05 and T000004 on 1/12, so the list is
            ' sorted again.
            EditCell(Grid(frm), intRow, "費目", 1)
            EditCell(Grid(frm), intRow, "出金", "100")
            Grid(frm).CurrentCell = Grid(frm)(0, 0)
            ' Every row header keeps the row context menu after that re-sort.
            Assert.All(Grid(frm).Rows.Cast(Of DataGridViewRow), Sub(r) Assert.Same(frm.cmnuDgvRow, r.HeaderCell.ContextMenuStrip))
        End Using
    End Sub

    <Fact>
    Public Sub InvalidAmountShowsMessageAndKeepsCell()
        Using frm = OpenSampleBook()
            frm.cmdNew.PerformClick()
            Dim intRow = Grid(frm).Rows.Count - 1
            EditCell(Grid(frm), intRow, "費目", 1)
            ' Invalid text is refused when leaving the cell, and the amount cell stays current and
            ' in edit mode.
            EditCell(Grid(frm), intRow, "出金", "abc")
            Dim lstMessages = AnswerMessageBox(DialogResult.OK, Sub() Grid(frm).CurrentCell = Grid(frm)("摘要", intRow))
            Assert.Equal({"金額または=で始まる計算式を入力してください。"}, lstMessages)
            Assert.True(Grid(frm).IsCurrentCellInEditMode)
            Assert.Equal("出金", Grid(frm).CurrentCell.OwningColumn.Name)

            ' The message for "=(1+2" equals clsCalc's message for "(1+2", which shows the leading
            ' "=" is removed before evaluation.
            Grid(frm).EditingControl.Text = "=(1+2"
            lstMessages = AnswerMessageBox(DialogResult.OK, Sub() Grid(frm).CurrentCell = Grid(frm)("摘要", intRow))
            Assert.Equal({New clsCalc("(1+2").ErrorMessage}, lstMessages)
            Assert.True(Grid(frm).IsCurrentCellInEditMode)
        End Using
    End Sub

    <Fact>
    Public Sub EscapeThenNewEntry()
        Using frm = OpenSampleBook()
            ' 断られた金額をEscで戻して行を離れると、変更はない
            EditCell(Grid(frm), RowOf(frm, "T000001"), "出金", "abc")
            ' First, a refused amount on T000001 is reverted with Escape and the row is left. This
            ' reports a cancelled edit, and CheckMod finds no change.
            AnswerMessageBox(DialogResult.OK, Sub() Grid(frm).CurrentCell = Grid(frm)("摘要", RowOf(frm, "T000001")))
            PressKey(Keys.Escape)
            Grid(frm).CurrentCell = Grid(frm)("摘要", RowOf(frm, "T000002"))
            Assert.Equal("編集をキャンセルしました。", frm.lblInfo.Text)
            Assert.False(Search(frm).CheckMod())

            ' 新規をEscでやめてもう一度新規を押すと、新規行は一つ
            ClickButton(frm.cmdNew)
            ' Second, Escape on a fresh new row followed by new again leaves 3 stored rows plus a
            ' single new row.
            PressKey(Keys.Escape)
            ClickButton(frm.cmdNew)
            Assert.Equal(4, Grid(frm).Rows.Count)

            ' 金額の入力をEscでやめて新規を押すと、その前に行が検証され日付順に保存される
            EditCell(Grid(frm), 3, "支払日", New Date(Now.Year, 1, 6))
            ' Third, after Escape during the amount, pressing new still validates the row and
            ' stores it as T000005 right after T000002 by date. The fresh new row at index 4 has
            ' no number yet.
            EditCell(Grid(frm), 3, "費目", 1)
            EditCell(Grid(frm), 3, "出金", "100")
            PressKey(Keys.Escape)
            ClickButton(frm.cmdNew)

            Assert.Equal(New Date(Now.Year, 1, 6), g_objDataMng.TorihikiTable.Rows.Find("T000005")("SHIHARAI_DATE"))
            Assert.Equal(RowOf(frm, "T000002") + 1, RowOf(frm, "T000005"))
            Assert.Equal({4, 5}, {Grid(frm).CurrentCell.RowIndex, Grid(frm).Rows.Count})
            Assert.True(IsDBNull(Search(frm).DispSimTorihikiView(4)("取引番号")))
        End Using
    End Sub

    <Fact>
    Public Sub EscapeAfterRefusedNewRowCancelsIt()
        Using frm = OpenSampleBook()
            ' 費目のない新規行は新規ボタンで断られ、一覧にフォーカスが残るのでEscで取り消せる
            ClickButton(frm.cmdNew)
            ' Enter leaves the cell while the category is still missing, and moving focus to the
            ' button triggers the refusal.
            EditCell(Grid(frm), 3, "摘要", "aaa")
            PressKey(Keys.Enter)
            ' 押した時にフォーカスが移って断られる（メッセージがボタンを離す操作を受けるのでクリックにはならない）
            Assert.Equal({"費目は必須です。"}, AnswerMessageBox(DialogResult.OK, Sub() frm.cmdNew.Focus()))
            ' Escape then cancels the refused row, so a real click on new shows no message, and
            ' the list holds 3 rows plus one new row.
            PressKey(Keys.Escape)
            Assert.Empty(AnswerMessageBox(DialogResult.OK, Sub() ClickButton(frm.cmdNew)))
            Assert.Equal(4, Grid(frm).Rows.Count)
            ' 他の行のクリック（コピーを入力も同じ道筋）で断られた時も同じ
            EditCell(Grid(frm), 3, "摘要", "aaa")
            PressKey(Keys.Enter)
            ' Clicking cell (5, 0) of another row gives the same refusal, and Escape again
            ' cancels.
            Assert.Equal({"費目は必須です。"}, AnswerMessageBox(DialogResult.OK, Sub() Grid(frm).CurrentCell = Grid(frm)(5, 0)))
            PressKey(Keys.Escape)
            Assert.Empty(AnswerMessageBox(DialogResult.OK, Sub() ClickButton(frm.cmdNew)))
            Assert.Equal(4, Grid(frm).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub EscapeDropsNewRow()
        Using frm = OpenSampleBook()
            frm.cmdNew.PerformClick()
            Dim intRow = Grid(frm).Rows.Count - 1
            EditCell(Grid(frm), intRow, "摘要", "x")
            ' CancelEdit ends the cell edit, and ProcessDialogKey with Escape is called directly
            ' to cancel the new row itself.
            Grid(frm).CancelEdit()
            CallMethod(Grid(frm), "ProcessDialogKey", Keys.Escape)
            Grid(frm).CurrentCell = Grid(frm)(0, 0)

            ' Nothing was stored: the list has 3 rows and the table 4 transactions.
            Assert.Equal(3, Grid(frm).Rows.Count)
            Assert.Equal(4, g_objDataMng.TorihikiTable.Rows.Count)
            Assert.Equal("編集をキャンセルしました。", frm.lblInfo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EditedTransactionIsStoredAndBalancesFollow()
        Using frm = OpenSampleBook()
            ' Raising T000001 from 1,200 to 1,500 lowers T000004's balance to 10,000 - 1,500 - 800
            ' = 7,700, stored when the row is left.
            EditCell(Grid(frm), RowOf(frm, "T000001"), "出金", "1500")
            Grid(frm).CurrentCell = Grid(frm)(0, RowOf(frm, "T000004"))

            Assert.Equal(1500D, CDec(g_objDataMng.TorihikiMeisaiTable.Rows.Find({"T000001", 1})("KINGAKU")))
            Assert.Equal(7700D, Balance("T000004"))
            Assert.Equal("7,700", Cell(frm, "T000004", "残高"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteKeyClearsAmountAndBalancesFollow()
        Using frm = OpenSampleBook()
            Grid(frm).CurrentCell = Grid(frm)("出金", RowOf(frm, "T000001"))
            Grid(frm).Focus()
            ' Delete on the focused amount cell clears it to 0, so T000004's balance becomes
            ' 10,000 - 800 = 9,200.
            PressKey(Keys.Delete)
            Grid(frm).CurrentCell = Grid(frm)(0, RowOf(frm, "T000004"))

            Assert.Equal(0D, CDec(g_objDataMng.TorihikiMeisaiTable.Rows.Find({"T000001", 1})("KINGAKU")))
            Assert.Equal(9200D, Balance("T000004"))
        End Using
    End Sub

    <Fact>
    Public Sub DeletedTransactionsLeaveListAndBalancesFollow()
        Using frm = OpenSampleBook()
            Grid(frm).ClearSelection()
            Grid(frm).Rows(RowOf(frm, "T000001")).Selected = True
            ' The confirmation states how many rows are selected, and Yes deletes them.
            Dim lstMessages = AnswerMessageBox(DialogResult.Yes, Sub() frm.cmdDel.PerformClick())
            Assert.Equal({"選択されているデータ（1行）を削除します。よろしいですか。"}, lstMessages)

            ' The row is only flagged as deleted. It leaves the list and no longer counts toward
            ' the balance, which becomes 9,200.
            Assert.Equal("1", g_objDataMng.TorihikiTable.Rows.Find("T000001")("DELETE_FLAG"))
            Assert.Equal(-1, RowOf(frm, "T000001"))
            Assert.Equal(9200D, Balance("T000004"))
            Assert.Equal("9,200", Cell(frm, "T000004", "残高"))
        End Using
    End Sub

    <Fact>
    Public Sub MovedRowChangesSameDayBalances()
        Using frm = OpenSampleBook()
            Grid(frm).CurrentCell = Grid(frm)(0, RowOf(frm, "T000002"))
            ' Moving T000002 to the front renumbers the same-day pair: the 10,000 deposit comes
            ' first, then the 1,200 withdrawal leaves 8,800.
            frm.cmdSeqMin.PerformClick()

            Assert.Equal(1, g_objDataMng.TorihikiTable.Rows.Find("T000002")("SEQ"))
            Assert.Equal(2, g_objDataMng.TorihikiTable.Rows.Find("T000001")("SEQ"))
            Assert.Equal("10,000", Cell(frm, "T000002", "残高"))
            Assert.Equal("8,800", Cell(frm, "T000001", "残高"))
        End Using
    End Sub

    <Fact>
    Public Sub TopSkipsSameDayRowHiddenByDataKind()
        Using frm = OpenSampleBook()
            ' Data kind "2" keeps T000001 out of the list under filter index 1, yet the top move
            ' still places T000002 before it.
            g_objDataMng.TorihikiTable.Rows.Find("T000001")("DATA_KIND") = "2"
            frm.cmbDataKind.SelectedIndex = 1
            frm.cmdSearch.PerformClick()
            Grid(frm).CurrentCell = Grid(frm)(0, RowOf(frm, "T000002"))
            frm.cmdSeqTop.PerformClick()

            Assert.Equal(1, g_objDataMng.TorihikiTable.Rows.Find("T000002")("SEQ"))
            Assert.Equal(2, g_objDataMng.TorihikiTable.Rows.Find("T000001")("SEQ"))
        End Using
    End Sub

    <Fact>
    Public Sub SelectionShowsTotals()
        Using frm = OpenSampleBook()
            Grid(frm).ClearSelection()
            Grid(frm).Rows(RowOf(frm, "T000001")).Selected = True
            Grid(frm).Rows(RowOf(frm, "T000002")).Selected = True
            ' The selection shows 10,000 in, 1,200 out and a total of 8,800; a full-width space
            ' comes before 合計.
            Assert.Equal("入金計：10,000 出金計：1,200　合計：8,800", frm.stbInfo1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MultiDetailTextLeavesOutDeletedLines()
        Using frm = OpenSampleBook()
            g_objDataMng.TorihikiMeisaiTable.Rows.Add("T000004", 3, 3, New Date(Now.Year, 1, 12), "H001", "", "100", 100D, Nothing, Nothing, Nothing, Nothing, "0")
            g_objDataMng.TorihikiMeisaiTable.Rows.Find({"T000004", 2})("DELETE_FLAG") = "1"
            Search(frm).UpAllBalance()
            frm.cmdSearch.PerformClick()

            Dim objRow = Search(frm).DispSimTorihikiView(RowOf(frm, "T000004"))
            ' Both remaining lines are 食費, so the category column shows 食費. The multi-line text
            ' lists 500 and 100 joined by CRLF and leaves out the deleted line.
            Assert.Equal("食費", objRow("費目"))
            Assert.Equal("食費:500" & vbCrLf & "食費:100", objRow("複数明細用テキスト"))
        End Using
    End Sub

    <Fact>
    Public Sub ReceiptsAndManualOpenOnTheDesktop()
        ' デスクトップの代わりに、渡されたパスを書き留めるxdg-openをPATHの先頭に置く
        Dim strDir = IO.Path.Combine(IO.Path.GetTempPath(), "kakeibo_open_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(strDir)
        Dim strOpened = IO.Path.Combine(strDir, "opened.txt")
        ' The script appends its first argument to opened.txt, one line per open request.
        IO.File.WriteAllText(IO.Path.Combine(strDir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & strOpened & "'" & vbLf)
        ' chmod makes the script runnable, and the PATH entry is joined with ":", so this test
        ' runs on a Unix-like host.
        Process.Start("chmod", "+x " & IO.Path.Combine(strDir, "xdg-open")).WaitForExit()
        Dim strPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", strDir & ":" & strPath)
        Using frm = OpenSampleBook()
            Dim strReceipt = KakeiboEx.g_strReceiptFolder & "\T000001.jpg"
            ' Only T000001 gets an empty receipt file, so T000002 produces the single no-receipt
            ' message.
            IO.File.WriteAllText(strReceipt, "")
            ' テストではテストホストのフォルダが起動フォルダなので、マニュアルをそこへ置く
            Dim strManual = IO.Path.Combine(Application.StartupPath, "マニュアル.pdf")
            IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "マニュアル.pdf"), strManual, True)
            Try
                Dim lstMessages = AnswerMessageBox(DialogResult.OK,
                    Sub()
                        ' Three opens are expected: the receipt folder, T000001's receipt and the
                        ' manual.
                        frm.cmdReceiptFolder.PerformClick()
                        For Each strNo In {"T000001", "T000002"}
                            CallMethod(frm, "dgvTorihiki_CellContentClick", Grid(frm), New DataGridViewCellEventArgs(Grid(frm).Columns("ﾚｼｰﾄ").Index, RowOf(frm, strNo)))
                        Next
                        frm.mnuManual.PerformClick()
                    End Sub)
                Assert.Equal({"レシートファイルがありません"}, lstMessages)

                ' Each open runs in its own process, so the file is polled up to 50 times at 100
                ' ms, about 5 seconds.
                For i As Integer = 1 To 50
                    If IO.File.Exists(strOpened) AndAlso IO.File.ReadAllLines(strOpened).Length = 3 Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Dim strLines = IO.File.ReadAllLines(strOpened)
                Assert.Equal(3, strLines.Length)
                Assert.Contains(strLines, Function(l) l.EndsWith("/receipt") AndAlso IO.Directory.Exists(l))
                Assert.Contains(strLines, Function(l) l.EndsWith("/receipt/T000001.jpg") AndAlso IO.File.Exists(l))
                Assert.Contains(strLines, Function(l) l.EndsWith("/マニュアル.pdf") AndAlso IO.File.Exists(l))
            Finally
                ' The files and PATH are restored even when an assertion fails.
                IO.File.Delete(strReceipt)
                IO.File.Delete(strManual)
                Environment.SetEnvironmentVariable("PATH", strPath)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ClosingWithChangesCanBeCancelled()
        Using frm = OpenSampleBook()
            Search(frm).DeleteTorihiki(RowOf(frm, "T000001"))
            ' Cancel on the save prompt stops the close, so the form stays visible and
            ' g_objDataMng is kept.
            AnswerMessageBox(DialogResult.Cancel, Sub() frm.Close())
            Assert.True(frm.Visible)
            Assert.NotNull(g_objDataMng)
        End Using
    End Sub

End Class
