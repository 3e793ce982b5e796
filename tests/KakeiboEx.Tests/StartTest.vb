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
            Assert.Equal("現金", frm.cmbKouza.Text)
            Assert.Equal("K001", CType(GetField(frm, "objTorihikiSearch"), clsTorihikiSearch).WhereKouzaCode)
            Assert.Equal(2, g_objDataMng.KouzaMasterTable.Rows.Count)
            Assert.Equal(0, frm.dgvTorihiki.Rows.Count)
            Assert.Equal("取引番号", frm.dgvTorihiki.Columns(0).HeaderText)
        End Using
    End Sub

End Class
