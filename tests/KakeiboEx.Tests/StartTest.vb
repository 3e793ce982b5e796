Imports KakeiboExLogic

''' <summary>
''' 起動（新規の家計簿で主画面が開き、初期検索が走る）
''' </summary>
Public Class StartTest

    <Fact>
    Public Sub MainWindowOpensOnNewBook()
        Using frm As New KakeiboEx.frmMain
            frm.Show()
            Application.DoEvents()
            ' On a new book, the first account is selected and the search is filtered to K001.
            Assert.Equal("現金", frm.cmbKouza.Text)
            Assert.Equal("K001", CType(GetField(frm, "objTorihikiSearch"), clsTorihikiSearch).WhereKouzaCode)
            ' A new book has two accounts and no transactions, so the grid is empty but its
            ' columns are built.
            Assert.Equal(2, g_objDataMng.KouzaMasterTable.Rows.Count)
            Assert.Equal(0, frm.dgvTorihiki.Rows.Count)
            Assert.Equal("取引番号", frm.dgvTorihiki.Columns(0).HeaderText)
        End Using
    End Sub

    <Fact>
    Public Sub LogThatCannotBeWrittenOnlyWarns()
        ' ログを書けない（フォルダが無い）時は知らせるだけで、呼び出し元は続く
        Dim objLog As New clsLog(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"), "KakeiboEx.log"))
        ' The flag is shared state. The Finally block turns it off again so later tests write no
        ' log.
        g_blnLogWriteOn = True
        Try
            ' Exactly one notice is expected, and the call returns after the notice instead of
            ' throwing.
            Dim lstMessages = AnswerMessageBox(DialogResult.OK, Sub() objLog.write("Test", "I", "x"))
            Assert.Single(lstMessages)
        Finally
            g_blnLogWriteOn = False
        End Try
    End Sub

End Class
