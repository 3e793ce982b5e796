Imports KakeiboExLogic

''' <summary>
''' 旧バージョンのデータ（.mdb）を開く
''' </summary>
Public Class OldVersionDataTest

    <Fact>
    Public Sub ReadsOldVersionBookWithBalances()
        Dim objSearch As New clsTorihikiSearch
        ' Reads the test .mdb file copied beside the test assembly into the shared tables and
        ' balance object.
        objSearch.ReadAccessData(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestData", "old-version.mdb"))

        Dim objKouza = g_objDataMng.KouzaMasterTable.Rows.Find("K002")
        Assert.Equal("銀行", objKouza("KOUZA_NAME"))
        Assert.Equal(500000D, CDec(objKouza("START_KINGAKU")))
        Assert.Equal(#3/31/2023#, CDate(objKouza("START_DATE")))
        Assert.Equal("給与口座", objKouza("KOUZA_MEMO"))
        Assert.Equal(4, g_objDataMng.HimokuMasterTable.Rows.Count)
        Assert.Equal("K002", g_objDataMng.HimokuMasterTable.Rows.Find("H004")("USE_ONLY_KOUZA_CODE"))

        Dim objTorihiki = g_objDataMng.TorihikiTable.Rows.Find("T000002")
        ' The payment date is compared with Equal without CDate, so the stored value must already
        ' be a Date.
        Assert.Equal(#4/3/2023#, objTorihiki("SHIHARAI_DATE"))
        Assert.Equal("スーパー", objTorihiki("TEKIYOU"))
        Assert.Equal(3, g_objDataMng.TorihikiTable.Rows.Count)

        ' The detail key has two parts, transaction number and line number.
        Dim objMeisai = g_objDataMng.TorihikiMeisaiTable.Rows.Find({"T000002", 1})
        ' The raw formula text is kept next to its evaluated amount: 1200+300 gives 1500.
        Assert.Equal("=1200+300", objMeisai("KINGAKU_INPUT_VALUE"))
        Assert.Equal(1500D, CDec(objMeisai("KINGAKU")))
        Assert.Equal(DBNull.Value, objMeisai("TRANS_KOUZA_CODE"))
        Assert.Equal(4, g_objDataMng.TorihikiMeisaiTable.Rows.Count)
        ' The numbering counter is 3, matching the 3 transactions read, so the next number issued
        ' follows the last one.
        Assert.Equal(3, g_objDataMng.NumberTable.Rows.Find("TORIHIKI_NO")("NUMBER_VALUE"))

        ' 財布 10000 + 給料250000 - 食費1500 - 日用品480、銀行 500000 - 電気代7020
        Assert.Equal(258020D, CDec(g_objSumBalance.BalanceTable.Rows.Find("T000002")("BALANCE")))
        ' For the bank: 500000 - 7020 = 492980.
        Assert.Equal(492980D, CDec(g_objSumBalance.BalanceTable.Rows.Find("T000003")("BALANCE")))
    End Sub

    <Fact>
    Public Sub MissingFileRaisesAndLoadsNothing()
        Dim objSearch As New clsTorihikiSearch
        ' A missing file must throw. The assert after it checks that the shared transaction table
        ' holds no rows.
        Assert.ThrowsAny(Of Exception)(Sub() objSearch.ReadAccessData(IO.Path.Combine(IO.Path.GetTempPath(), "no-such-book.mdb")))
        Assert.Equal(0, g_objDataMng.TorihikiTable.Rows.Count)
    End Sub

End Class
