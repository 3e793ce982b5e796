' Draws a chart of the type named on the public logic object: a stacked column chart of account
' balances or a pie chart of withdrawals by expense item. Loading fills the account combo from the
' master, selects the account already stored on the logic object and draws once; the button draws
' again. Each draw copies the chosen account and date range into the logic object, fills in empty
' dates and runs the object's input check. It then has the object build its data table and
' rebuilds the chart from an empty state. The caller must set the logic object's account code and
' chart type before the form loads.
Option Explicit On
Option Strict Off
Option Infer Off

Imports KakeiboExLogic
Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' クラス名  ：frmChart 
''' 機能      ：グラフを表示する
''' </summary>
Public Class frmChart

    ''' <summary>
    ''' ビジネスロジッククラスのーオブジェクト
    ''' </summary>
    Public myobjChart As New clsChart

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' フォームロード
    ''' </summary>
    Private Sub frmChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myobjMaster As New clsMasterScreenItem

        'マスタ情報を取得
        cmbWhereKouza.Items.Clear()
        ' Entry 0 is blank and means all accounts, so master row n sits at combo index n + 1. The
        ' two draw routines rely on this when they subtract 1.
        cmbWhereKouza.Items.Add("")
        For count As Int16 = 0 To myobjMaster.KouzaMaster.Count - 1
            cmbWhereKouza.Items.Add(myobjMaster.KouzaMaster.Item(count).Item("KOUZA_NAME"))
        Next
        cmbWhereKouza.DropDownStyle = ComboBoxStyle.DropDownList

        '並べ変え順を使って選択口座を取得する
        cmbWhereKouza.SelectedIndex = CInt(myobjMaster.KouzaMaster.ToTable.Select("KOUZA_CODE='" + myobjChart.KouzaCode + "'")(0).Item("SORT_NO"))

        '単票タイトルに表示
        Me.Text = "グラフ表示" + "-" + myobjChart.ChartType

        'チャート表示
        DispChartMain()
    End Sub

    ''' <summary>
    ''' チャートの描画
    ''' </summary>
    Private Sub DispChartMain()
        ' Any other chart type text leaves the chart as it is.
        Select Case myobjChart.ChartType
            Case "残高推移"
                DispBalTC()
            Case "費目別出金"
                DispHimoku()
        End Select
    End Sub

    ''' <summary>
    ''' チャートの描画
    ''' </summary>
    Private Sub DispBalTC()
        Dim myobjMaster As New clsMasterScreenItem

        '選択した口座を取得
        If cmbWhereKouza.SelectedIndex = 0 Then
            myobjChart.KouzaCode = ""
        Else
            myobjChart.KouzaCode = CStr(myobjMaster.KouzaMaster.Item(cmbWhereKouza.SelectedIndex - 1).Item("KOUZA_CODE"))
        End If

        '画面検索項目を設定
        If txtWhereShiharaiDateFrom.Text = "" Then
            ' An empty start date defaults to the first day of the current month.
            txtWhereShiharaiDateFrom.Text = Format(CDate(CStr(Now.Year) + "/" + CStr(Now.Month) + "/01"), "yyyy/MM/dd")
        End If
        myobjChart.RangeDateFrom = txtWhereShiharaiDateFrom.Text

        If txtWhereShiharaiDateTo.Text = "" Then
            txtWhereShiharaiDateTo.Text = Format(Now, "yyy/MM/dd")
        End If
        myobjChart.RangeDateTo = txtWhereShiharaiDateTo.Text

        '入力チェック
        If myobjChart.CheckInputVal() Then
            MsgBox(Me.myobjChart.ErrorMessage, MsgBoxStyle.Information, "エラー")
            Exit Sub
        End If

        '指定した条件で金額データを二次元配列にセットする
        myobjChart.SetBalTC()

        'グラフ情報をクリアする
        chtChart.Series(0).Points.Clear()
        chtChart.Titles.Clear()
        chtChart.BackGradientStyle = DataVisualization.Charting.GradientStyle.None '背景にグラデーションがつかないようにする。 
        chtChart.BackColor = Color.White '背景色を白にする。 
        chtChart.BorderSkin.SkinStyle = DataVisualization.Charting.BorderSkinStyle.None         'グラフの境界線を削除する 
        chtChart.Legends.Clear()
        chtChart.Legends.Add("Legend1")
        chtChart.Series.Clear()
        chtChart.ChartAreas.Clear()
        chtChart.ChartAreas.Add("ChartArea1")
        chtChart.Annotations.Clear()

        '選択された口座より口座コードの集合を取得
        Dim strKouza(-1) As String

        ' An empty account code means every account. The array grows by one slot per master row:
        ' an empty array, with upper bound -1, becomes one slot with upper bound 0, and so on.
        If myobjChart.KouzaCode = "" Then
            For count As Int32 = 0 To myobjMaster.KouzaMaster.Count - 1
                ReDim Preserve strKouza(strKouza.Length)
                strKouza(strKouza.Length - 1) = CStr(myobjMaster.KouzaMaster.Item(count).Item("KOUZA_CODE"))
            Next
        Else
            ReDim Preserve strKouza(0)
            strKouza(0) = myobjChart.KouzaCode
        End If

        '口座コードの集合分グラフの要素を作成
        chtChart.Titles.Add(txtTitle.Text)
        ' Each account gets its own stacked column series. Series was cleared above, so the series
        ' index matches the array index.
        For index As Int32 = 0 To strKouza.Length - 1

            '要素の追加
            chtChart.Series.Add(strKouza(index))
            chtChart.Series(index).ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn
            chtChart.Series(index).XValueType = DataVisualization.Charting.ChartValueType.String
            ' The series is created under the account code and then renamed to the account name,
            ' so the legend shows names.
            chtChart.Series(index).Name = CStr(myobjMaster.KouzaMaster.ToTable.Select("KOUZA_CODE='" + strKouza(index) + "'")(0).Item("KOUZA_NAME"))

            g_objLog.write("DispBalTC", "I", strKouza(index) + "　開始")
            For lngCnt As Int32 = 0 To myobjChart.ChartBalTCTable.Rows.Count - 1
                ' Only rows of this series' account are plotted. The table is scanned once per
                ' account, and each row becomes one column point with the date as its label.
                If strKouza(index) = myobjChart.ChartBalTCTable.Rows(lngCnt).Item("口座コード") Then
                    g_objLog.write("DispBalTC", "I", "X=" & myobjChart.ChartBalTCTable.Rows(lngCnt).Item("日付") & " Y=" & myobjChart.ChartBalTCTable.Rows(lngCnt).Item("金額"))
                    chtChart.Series(index).Points.AddXY(myobjChart.ChartBalTCTable.Rows(lngCnt).Item("日付"), myobjChart.ChartBalTCTable.Rows(lngCnt).Item("金額"))
                End If
            Next
        Next

        g_objLog.write("DispBalTC", "I", "グラフ表示完了")

    End Sub

    ''' <summary>
    ''' チャートの描画
    ''' </summary>
    Private Sub DispHimoku()
        Dim myobjMaster As New clsMasterScreenItem

        '選択した口座を取得
        If cmbWhereKouza.SelectedIndex = 0 Then
            myobjChart.KouzaCode = ""
        Else
            myobjChart.KouzaCode = CStr(myobjMaster.KouzaMaster.Item(cmbWhereKouza.SelectedIndex - 1).Item("KOUZA_CODE"))
        End If

        '画面検索項目を設定
        If txtWhereShiharaiDateFrom.Text = "" Then
            txtWhereShiharaiDateFrom.Text = Format(CDate(CStr(Now.Year) + "/" + CStr(Now.Month) + "/01"), "yyyy/MM/dd")
        End If
        myobjChart.RangeDateFrom = txtWhereShiharaiDateFrom.Text

        ' Unlike the balance chart, whose end date defaults to today, this end date defaults from
        ' the start date.
        If txtWhereShiharaiDateTo.Text = "" And IsDate(txtWhereShiharaiDateFrom.Text) Then
            ' One month after the start, minus one day: a start on the 1st ends on the month's
            ' last day, a start on the 15th ends on the 14th of the next month. A start that is no
            ' date leaves the end empty, and the input check below reports it.
            txtWhereShiharaiDateTo.Text = Format(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(txtWhereShiharaiDateFrom.Text))), "yyy/MM/dd")
        End If
        myobjChart.RangeDateTo = txtWhereShiharaiDateTo.Text

        '入力チェック
        If myobjChart.CheckInputVal() Then
            MsgBox(Me.myobjChart.ErrorMessage, MsgBoxStyle.Information, "エラー")
            Exit Sub
        End If

        '指定した条件でグラフ表示用のデータテーブルを作成
        myobjChart.SetHimokubetu()

        'グラフ情報をクリアする
        chtChart.Series(0).Points.Clear()
        chtChart.Titles.Clear()
        chtChart.BackGradientStyle = DataVisualization.Charting.GradientStyle.None '背景にグラデーションがつかないようにする。 
        chtChart.BackColor = Color.White '背景色を白にする。 
        chtChart.BorderSkin.SkinStyle = DataVisualization.Charting.BorderSkinStyle.None         'グラフの境界線を削除する 
        chtChart.Legends.Clear()
        chtChart.Legends.Add("Legend1")
        chtChart.Series.Clear()
        chtChart.ChartAreas.Clear()
        chtChart.ChartAreas.Add("ChartArea1")
        chtChart.Annotations.Clear()

        'データテーブルをチャートに表示
        chtChart.Series.Add(cmbWhereKouza.SelectedItem)
        chtChart.Series(0).ChartType = DataVisualization.Charting.SeriesChartType.Pie
        chtChart.Series(0).XValueType = DataVisualization.Charting.ChartValueType.Auto
        chtChart.Titles.Add(txtTitle.Text) 'タイトル文字列 
        chtChart.Series(0).Name = CStr(cmbWhereKouza.SelectedItem)

        ' The series is new, so point n matches table row n. That lets Points(lngCnt) label the
        ' point just added.
        For lngCnt As Int32 = 0 To myobjChart.ChartHimokuTable.Rows.Count - 1
            g_objLog.write("DispBalTC", "I", "X=" & myobjChart.ChartHimokuTable.Rows(lngCnt).Item("費目名") & " Y=" & myobjChart.ChartHimokuTable.Rows(lngCnt).Item("金額"))
            chtChart.Series(0).Points.AddXY(myobjChart.ChartHimokuTable.Rows(lngCnt).Item("費目名"), myobjChart.ChartHimokuTable.Rows(lngCnt).Item("金額"))
            ' The slice label shows the expense name, then a line break, then the amount formatted
            ' with digit grouping.
            chtChart.Series(0).Points(lngCnt).Label = myobjChart.ChartHimokuTable.Rows(lngCnt).Item("費目名") & vbCrLf & Format(myobjChart.ChartHimokuTable.Rows(lngCnt).Item("金額"), "#,0.")
        Next

        g_objLog.write("DispBalTC", "I", "グラフ表示完了")

    End Sub


    ''' <summary>
    ''' チャートの再描画
    ''' </summary>
    Private Sub cmdDispChart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDispChart.Click
        ' Redraws from the current combo and date boxes. Dates filled in by an earlier draw stay
        ' in the boxes and are reused.
        DispChartMain()
    End Sub
End Class
