Imports KakeiboExLogic
Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' グラフ（残高推移、費目別出金）
''' </summary>
Public Class ChartTest

    ''' <summary>
    ''' 主画面のメニューと同じく種類と口座を渡してグラフ画面を開く
    ''' </summary>
    Private Function OpenChart(ByVal p_frmMain As KakeiboEx.frmMain, ByVal p_strChartType As String, ByVal p_strFrom As String, ByVal p_strTo As String) As KakeiboEx.frmChart
        ' Chart type and account go on myobjChart, and the range goes in the text boxes, before
        ' Show. Opening the form already draws the chart, as the tests that never click display
        ' show.
        Dim frm As New KakeiboEx.frmChart
        frm.myobjChart.ChartType = p_strChartType
        frm.myobjChart.KouzaCode = "K001"
        frm.txtWhereShiharaiDateFrom.Text = p_strFrom
        frm.txtWhereShiharaiDateTo.Text = p_strTo
        frm.Show()
        ' DoEvents lets Load and any queued messages finish before the caller reads the chart.
        Application.DoEvents()
        Return frm
    End Function

    <Fact>
    Public Sub BalanceChartHasOneSeriesPerAccount()
        Using frmMain = OpenSampleBook()
            ' The range 1/01 to 1/12 gives one point per day, at indexes 0 to 11.
            Using frm = OpenChart(frmMain, "残高推移", Now.Year & "/01/01", Now.Year & "/01/12")
                frm.cmbWhereKouza.SelectedIndex = 0
                frm.cmdDispChart.PerformClick()

                ' With the first entry of the account filter picked, both sample accounts get a
                ' stacked-column series, with cash first.
                Assert.Equal(2, frm.chtChart.Series.Count)
                Dim objCash As Series = frm.chtChart.Series(0)
                Dim objBank As Series = frm.chtChart.Series(1)
                Assert.Equal("現金", objCash.Name)
                Assert.Equal("普通預金", objBank.Name)
                Assert.Equal(SeriesChartType.StackedColumn, objCash.ChartType)
                Assert.Equal(12, objCash.Points.Count)
                Assert.Equal(Now.Year & "/01/04", objCash.Points(3).XValue)
                ' Index 4 is 1/05, where the two cash entries net to 10,000 - 1,200 = 8,800. Index
                ' 11 is 1/12, after the 800 spent that day: 8,000. The 1/04 point shows 0 because
                ' nothing came before it.
                Assert.Equal(0.0, objCash.Points(3).YValue)
                Assert.Equal(8800.0, objCash.Points(4).YValue)
                Assert.Equal(8000.0, objCash.Points(11).YValue)
                ' The bank series stays at 0 until the 300,000 deposit on 1/10, at index 9.
                Assert.Equal(0.0, objBank.Points(8).YValue)
                Assert.Equal(300000.0, objBank.Points(9).YValue)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MonthlyBalanceChartReachesToDateMonth()
        Using frmMain = OpenSampleBook()
            ' 開始日の日が終了日の日より後でも、範囲にかかる月ごとに月末の残高が並ぶ
            Using frm = OpenChart(frmMain, "残高推移", Now.Year & "/01/10", Now.Year & "/02/05")
                Dim objCash As Series = frm.chtChart.Series(0)
                ' X values here are year/month strings. February carries the 8,000 cash balance
                ' forward from 1/12, since no later cash entry exists.
                Assert.Equal(2, objCash.Points.Count)
                Assert.Equal(Now.Year & "/01", objCash.Points(0).XValue)
                Assert.Equal(Now.Year & "/02", objCash.Points(1).XValue)
                Assert.Equal(8000.0, objCash.Points(1).YValue)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BalanceChartFollowsSameDayOrder()
        Using frmMain = OpenSampleBook()
            ' 1/5の2件を入れ替える：給料が先、食費が後なら、その日の残高は8800のまま（途中の10000ではない）
            Dim objSearch = Search(frmMain)
            ' Sorting by number puts T000001 before T000002, so the index Find returns is the row
            ' MoveSeq works on.
            objSearch.DispSimTorihikiView.Sort = "取引番号"
            objSearch.MoveSeq(objSearch.DispSimTorihikiView.Find("T000002"), "DOWN")
            Using frm = OpenChart(frmMain, "残高推移", Now.Year & "/01/01", Now.Year & "/01/06")
                ' Only the end-of-day value is plotted, so the 1/05 point is 8,800 whichever entry
                ' comes first.
                Assert.Equal(8800.0, frm.chtChart.Series(0).Points(4).YValue)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PieHasOnePointPerExpenseCategory()
        Using frmMain = OpenSampleBook()
            Using frm = OpenChart(frmMain, "費目別出金", Now.Year & "/01/01", Now.Year & "/01/31")
                frm.cmbWhereKouza.SelectedIndex = 0
                frm.cmdDispChart.PerformClick()

                ' January withdrawals give one slice per category: 食費 1,200 + 500 = 1,700 and 交通費
                ' 300. Each slice is labelled with its name and the amount with thousands
                ' separators.
                Dim objPie As Series = frm.chtChart.Series(0)
                Assert.Equal(SeriesChartType.Pie, objPie.ChartType)
                Assert.Equal(2, objPie.Points.Count)
                Assert.Equal("食費", objPie.Points(0).XValue)
                Assert.Equal(1700.0, objPie.Points(0).YValue)
                Assert.Equal("食費" & vbCrLf & "1,700", objPie.Points(0).Label)
                Assert.Equal("交通費", objPie.Points(1).XValue)
                Assert.Equal(300.0, objPie.Points(1).YValue)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PieLeavesOutDeletedDetailLines()
        Using frmMain = OpenSampleBook()
            g_objDataMng.TorihikiMeisaiTable.Rows.Find({"T000004", 2}).Item("DELETE_FLAG") = "1"
            Using frm = OpenChart(frmMain, "費目別出金", Now.Year & "/01/01", Now.Year & "/01/31")
                Assert.Equal(1, frm.chtChart.Series(0).Points.Count)
                Assert.Equal("食費", frm.chtChart.Series(0).Points(0).XValue)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub InvalidRangeShowsChartMessage()
        Using frmMain = OpenSampleBook()
            ' The range is checked while the form opens, so the message appears inside OpenChart
            ' and the form is disposed straight after.
            Dim lstMessages = AnswerMessageBox(DialogResult.OK, Sub() OpenChart(frmMain, "残高推移", Now.Year & "/02/01", Now.Year & "/01/01").Dispose())
            Assert.Equal({"日付範囲の大小が不正です。"}, lstMessages)
            ' 日付でない開始日で終了日が空なら、終了日は決めずに入力チェックが知らせる
            lstMessages = AnswerMessageBox(DialogResult.OK, Sub() OpenChart(frmMain, "費目別出金", "abc", "").Dispose())
            ' A from-date that is not a date, with an empty to-date, gives the format message and
            ' not the range-order one.
            Assert.Equal({"範囲の日付が日付形式で入力されていません。"}, lstMessages)
        End Using
    End Sub

End Class
