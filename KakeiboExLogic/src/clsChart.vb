''' <summary>
''' Builds two chart data sets from the program's shared transaction tables: a balance trend per
''' account and spending totals per category. Callers set ChartType, KouzaCode and the
''' RangeDateFrom/RangeDateTo strings, then call CheckInputVal. CheckInputVal sets ErrorMessage and
''' returns True when the input is rejected. After that, SetBalTC or SetHimokubetu clears and
''' refills ChartBalTCTable or ChartHimokuTable. Both fill methods read g_objDataMng tables and the
''' clsMasterScreenItem masters, and an empty KouzaCode means all accounts. The range strings are
''' parsed with CDate in the fill methods, so text that is not a date throws there.
''' </summary>
Public Class clsChart

#Region "プロパティ"
    Private strChartType As String
    Public Property ChartType As String
        Get
            Return strChartType
        End Get
        Set(value As String)
            strChartType = value
        End Set
    End Property

    ''' <summary>
    ''' Output of SetBalTC: one row per chart point per account. Its 日付 column has no type given, so
    ''' it holds the formatted label text, not a Date.
    ''' </summary>
    Private dtChartBalTCTable As DataTable
    Public Property ChartBalTCTable As DataTable
        Get
            Return dtChartBalTCTable
        End Get
        Set(value As DataTable)
            dtChartBalTCTable = value
        End Set
    End Property

    ''' <summary>
    ''' Output of SetHimokubetu: a category name and its summed amount, largest total first.
    ''' </summary>
    Private dtChartHimokuTable As DataTable
    Public Property ChartHimokuTable As DataTable
        Get
            Return dtChartHimokuTable
        End Get
        Set(value As DataTable)
            dtChartHimokuTable = value
        End Set
    End Property

    ''' <summary>
    ''' An empty string selects every account in both fill methods.
    ''' </summary>
    Private strKouzaCode As String
    Public Property KouzaCode As String
        Get
            Return strKouzaCode
        End Get
        Set(value As String)
            strKouzaCode = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text and parsed with CDate at each use; CheckInputVal checks it with IsDate.
    ''' </summary>
    Private strRangeDateFrom As String
    Public Property RangeDateFrom As String
        Get
            Return strRangeDateFrom
        End Get
        Set(value As String)
            strRangeDateFrom = value
        End Set
    End Property

    Private strRangeDateTo As String
    Public Property RangeDateTo As String
        Get
            Return strRangeDateTo
        End Get
        Set(value As String)
            strRangeDateTo = value
        End Set
    End Property

    Private strErrorMessage As String
    Public Property ErrorMessage As String
        Get
            Return strErrorMessage
        End Get
        Set(value As String)
            strErrorMessage = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Defines the column layout of both output tables and defaults the range to the current month.
    ''' From is the 1st, and To is found by adding one month to the 1st and stepping back a day, so
    ''' a 30-day month ends on the 30th.
    ''' </summary>
    Public Sub New()
        '残高
        dtChartBalTCTable = New DataTable("残高推移")
        Dim ChartColumDate As New DataColumn("日付")
        Dim ChartColumKouzacd As New DataColumn("口座コード")
        Dim ChartColumKouzaName As New DataColumn("口座名")
        Dim ChartColumBalance As New DataColumn("金額", Type.GetType("System.Decimal"))

        dtChartBalTCTable.Columns.Add(ChartColumDate)
        dtChartBalTCTable.Columns.Add(ChartColumKouzacd)
        dtChartBalTCTable.Columns.Add(ChartColumKouzaName)
        dtChartBalTCTable.Columns.Add(ChartColumBalance)

        '使用状況
        dtChartHimokuTable = New DataTable("費目別使用状況")
        Dim ChartColumHimoku As New DataColumn("費目名")
        Dim ChartColumHimokuKingaku As New DataColumn("金額", Type.GetType("System.Decimal"))

        dtChartHimokuTable.Columns.Add(ChartColumHimoku)
        dtChartHimokuTable.Columns.Add(ChartColumHimokuKingaku)

        strKouzaCode = ""
        strRangeDateFrom = Format(CDate(Now.Year & "/" & Now.Month & "/01"), "yyyy/MM/dd")
        strRangeDateTo = Format(DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(strRangeDateFrom))), "yyy/MM/dd")
        strErrorMessage = ""
    End Sub


    ''' <summary>
    ''' Rebuilds ChartBalTCTable. It first lists the chart dates. Then, for each account, it
    ''' collapses that account's transactions into one closing balance per payment date and adds the
    ''' account's opening row from the master. Finally, for each chart date it picks the latest
    ''' entry on or before that date.
    ''' </summary>
    Public Sub SetBalTC()

        dtChartBalTCTable.Rows.Clear()
        Dim dtmDate As Date
        Dim dtDateTable As New DataTable
        Dim dtRangeDataTable As DataTable
        Dim strGetType As String

        Dim ChartColumDate As New DataColumn("日付", Type.GetType("System.DateTime"))
        dtDateTable.Columns.Add(ChartColumDate)
        ' A range inside one month and year gives daily points; for example, the 1st to the 31st
        ' gives 31 points. Any other range gives monthly points.
        If CDate(strRangeDateFrom).Month = CDate(strRangeDateTo).Month And CDate(strRangeDateFrom).Year = CDate(strRangeDateTo).Year Then
            strGetType = "DAY"
            dtmDate = CDate(strRangeDateFrom)
            Do While dtmDate <= CDate(strRangeDateTo)
                Dim rowDate As DataRow = dtDateTable.NewRow
                rowDate.Item("日付") = dtmDate
                dtDateTable.Rows.Add(rowDate)
                dtmDate = DateAdd(DateInterval.Day, 1, dtmDate)
            Loop
        Else
            strGetType = "MONTH"
            dtmDate = DateSerial(Year(CDate(strRangeDateFrom)), Month(CDate(strRangeDateFrom)), 1)
            ' Monthly points are stepped from the first of From's month by whole months up to To,
            ' so every month the range touches gets one. Each point is that month's last day, so
            ' the balance is taken as of month end.
            Do While dtmDate <= CDate(strRangeDateTo)
                Dim rowDate As DataRow = dtDateTable.NewRow
                ' The point is the last day of the stepped month, found as the first of the next
                ' month minus one day, so a February step yields the 28th or 29th.
                rowDate.Item("日付") = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, CDate(dtmDate.Year & "/" & dtmDate.Month & "/01")))
                dtDateTable.Rows.Add(rowDate)
                dtmDate = DateAdd(DateInterval.Month, 1, dtmDate)
            Loop

        End If

        dtRangeDataTable = New DataTable("残高＋日付")
        Dim RangeColumDate As New DataColumn("日付", Type.GetType("System.DateTime"))
        Dim RangeColumKouzacd As New DataColumn("口座コード")
        Dim RangeColumKouzaName As New DataColumn("口座名")
        Dim RangeColumBalance As New DataColumn("金額", Type.GetType("System.Decimal"))

        dtRangeDataTable.Columns.Add(RangeColumDate)
        dtRangeDataTable.Columns.Add(RangeColumKouzacd)
        dtRangeDataTable.Columns.Add(RangeColumKouzaName)
        dtRangeDataTable.Columns.Add(RangeColumBalance)

        Dim objMS As New clsMasterScreenItem
        Dim strKouzaCodeList() As String = {}

        Dim dtmChartDate As Date
        Dim strChartKouzaCode As String
        Dim strChartKouzaName As String
        Dim decChartBalance As Decimal
        Dim row As DataRow
        ' An empty KouzaCode expands to every account code in the master, growing the array one
        ' slot at a time. Otherwise the list holds only the chosen code.
        If strKouzaCode = "" Then
            For ix As Integer = 0 To objMS.KouzaMaster.Count - 1
                ReDim Preserve strKouzaCodeList(strKouzaCodeList.Length)
                strKouzaCodeList(strKouzaCodeList.Length - 1) = objMS.KouzaMaster(ix).Item("KOUZA_CODE")
            Next
        Else
            ReDim Preserve strKouzaCodeList(0)
            strKouzaCodeList(0) = strKouzaCode
        End If

        For jx As Integer = 0 To strKouzaCodeList.Length - 1
            ' Joins balances to transactions and the account master. It keeps DATA_KIND "1" rows
            ' whose delete flag is "0" or null, ordered by account, date and SEQ so rows with the
            ' same date are adjacent. The chart range is not applied here, so earlier transactions
            ' still supply the balance for the first chart point.
            Dim sortData = From B In g_objSumBalance.BalanceTable
                           Join T In g_objDataMng.TorihikiTable On B.Field(Of String)("TORIHIKI_NO") Equals T.Field(Of String)("TORIHIKI_NO")
                           Join KM In g_objDataMng.KouzaMasterTable On T.Field(Of String)("KOUZA_CODE") Equals KM.Field(Of String)("KOUZA_CODE")
                           Where (strKouzaCodeList(jx) = T.Field(Of String)("KOUZA_CODE") Or strKouzaCodeList(jx) = "") _
                      And T.Field(Of String)("DATA_KIND") = "1" _
                      And (T.Field(Of String)("DELETE_FLAG") = "0" Or T.Field(Of String)("DELETE_FLAG") Is Nothing)
                           Select T, B, KM
                           Order By KM.Field(Of String)("KOUZA_CODE"), T.Field(Of Date)("SHIHARAI_DATE"), T.Field(Of Integer)("SEQ")
            ' The working table is reused for each account and emptied first, so entries never
            ' carry over between accounts.
            dtRangeDataTable.Rows.Clear()

            ' Date.MaxValue marks that no entry is pending yet, so the first transaction opens an
            ' entry instead of flushing one.
            dtmChartDate = Date.MaxValue
            strChartKouzaCode = ""
            strChartKouzaName = ""
            decChartBalance = 0
            row = dtChartBalTCTable.NewRow

            For Each TorihikiDataRow In sortData
                ' A change of date or account closes the pending entry and opens a fresh one.
                If dtmChartDate <> TorihikiDataRow.T.Field(Of Date)("SHIHARAI_DATE") Or strChartKouzaCode <> TorihikiDataRow.KM.Field(Of String)("KOUZA_CODE") Then
                    If dtmChartDate <> Date.MaxValue Then
                        row.Item("日付") = dtmChartDate
                        row.Item("口座コード") = strChartKouzaCode
                        row.Item("口座名") = strChartKouzaName
                        row.Item("金額") = decChartBalance

                        'それまでの行を格納する
                        dtRangeDataTable.Rows.Add(row)
                    End If

                    '新しい行をオブジェクトに設定する
                    row = dtRangeDataTable.NewRow
                    dtmChartDate = TorihikiDataRow.T.Field(Of Date)("SHIHARAI_DATE")
                    strChartKouzaCode = TorihikiDataRow.T.Field(Of String)("KOUZA_CODE")
                    strChartKouzaName = TorihikiDataRow.KM.Field(Of String)("KOUZA_NAME")
                    decChartBalance = 0

                End If
                ' Each transaction overwrites the balance, so the entry keeps the balance of the
                ' last transaction of that day in SEQ order.
                decChartBalance = TorihikiDataRow.B.Field(Of Decimal)("BALANCE")
            Next

            '最後の行は値が設定されているため追加する
            If dtmChartDate <> Date.MaxValue Then
                row.Item("日付") = dtmChartDate
                row.Item("口座コード") = strChartKouzaCode
                row.Item("口座名") = strChartKouzaName
                row.Item("金額") = decChartBalance
                dtRangeDataTable.Rows.Add(row)

            End If

            row = dtRangeDataTable.NewRow
            ' The opening row uses the account's START_DATE and START_KINGAKU from the master, so
            ' chart dates before any transaction show the starting amount. Indexing the Select
            ' result with (0) needs a matching master row for the code.
            row.Item("日付") = objMS.KouzaMaster.ToTable.Select("KOUZA_CODE='" & strKouzaCodeList(jx) & "'")(0).Item("START_DATE")
            row.Item("口座コード") = strKouzaCodeList(jx)
            row.Item("口座名") = objMS.KouzaMaster.ToTable.Select("KOUZA_CODE='" & strKouzaCodeList(jx) & "'")(0).Item("KOUZA_NAME")
            row.Item("金額") = objMS.KouzaMaster.ToTable.Select("KOUZA_CODE='" & strKouzaCodeList(jx) & "'")(0).Item("START_KINGAKU")
            dtRangeDataTable.Rows.Add(row)

            For rowcnt As Integer = 0 To dtDateTable.Rows.Count - 1

                Dim dv As New DataView(dtRangeDataTable)
                ' The newest entry on or before the chart date gives the balance. For monthly
                ' points that date is the month's last day, so the month-end balance is shown.
                dv.RowFilter = "日付<=#" & dtDateTable.Rows(rowcnt).Item("日付") & "#"
                dv.Sort = "日付 DESC"
                row = dtChartBalTCTable.NewRow

                If strGetType = "DAY" Then
                    ' Daily points are labelled year/month/day and monthly points year/month.
                    row.Item("日付") = Format(dtDateTable.Rows(rowcnt).Item("日付"), "yyyy/MM/dd")
                Else
                    row.Item("日付") = Format(dtDateTable.Rows(rowcnt).Item("日付"), "yyyy/MM")
                End If
                ' When no entry lies on or before the date, such as a chart date before
                ' START_DATE, the point shows 0 with an empty account name.
                If dv.Count = 0 Then
                    row.Item("口座コード") = strKouzaCodeList(jx)
                    row.Item("口座名") = ""
                    row.Item("金額") = 0
                Else
                    row.Item("口座コード") = dv.Item(0).Item("口座コード")
                    row.Item("口座名") = dv.Item(0).Item("口座名")
                    row.Item("金額") = dv.Item(0).Item("金額")
                End If
                dtChartBalTCTable.Rows.Add(row)
            Next

        Next

    End Sub

    ''' <summary>
    ''' Rebuilds ChartHimokuTable. It sums KINGAKU of the detail rows per category code, using the
    ''' range inclusive at both ends, for category TYPE "1" and DATA_KIND "1". Rows are skipped when
    ''' either the header or the detail has a delete flag other than "0" or null.
    ''' </summary>
    Public Sub SetHimokubetu()

        Dim sortData = From TM In g_objDataMng.TorihikiMeisaiTable
                       Join T In g_objDataMng.TorihikiTable On TM.Field(Of String)("TORIHIKI_NO") Equals T.Field(Of String)("TORIHIKI_NO")
                       Join HM In g_objDataMng.HimokuMasterTable On TM.Field(Of String)("HIMOKU_CODE") Equals HM.Field(Of String)("HIMOKU_CODE")
                       Where (strKouzaCode = T.Field(Of String)("KOUZA_CODE") Or strKouzaCode = "") _
                  And (CDate(strRangeDateFrom) <= T.Field(Of Date)("SHIHARAI_DATE") And CDate(strRangeDateTo) >= T.Field(Of Date)("SHIHARAI_DATE")) _
                  And HM.Field(Of String)("TYPE") = "1" _
                  And T.Field(Of String)("DATA_KIND") = "1" _
                  And (T.Field(Of String)("DELETE_FLAG") = "0" Or T.Field(Of String)("DELETE_FLAG") Is Nothing) _
                  And (TM.Field(Of String)("DELETE_FLAG") = "0" Or TM.Field(Of String)("DELETE_FLAG") Is Nothing)
                       Group By HimokuCode = TM.Field(Of String)("HIMOKU_CODE") Into Kingaku = Sum(TM.Field(Of Decimal)("KINGAKU"))
        Dim row As DataRow
        Dim objMS As New clsMasterScreenItem
        dtChartHimokuTable.Rows.Clear()

        ' Totals are ordered largest first. Each code's name is looked up in the category master,
        ' which must hold a row for that code.
        For Each TorihikiRow In sortData.OrderByDescending(Function(o) o.Kingaku)
            row = dtChartHimokuTable.NewRow
            row.Item("費目名") = objMS.GetHimokuMaster.Select("HIMOKU_CODE='" & TorihikiRow.HimokuCode & "'")(0).Item("HIMOKU_NAME")
            row.Item("金額") = TorihikiRow.Kingaku
            dtChartHimokuTable.Rows.Add(row)
        Next

    End Sub

    ''' <summary>
    ''' Returns True when the input is rejected, with the reason in ErrorMessage; False means the
    ''' range can be used. Both dates are checked for every chart type, but order and span are
    ''' checked only for 残高推移.
    ''' </summary>
    Public Function CheckInputVal() As Boolean

        If IsDate(strRangeDateFrom) = False Then
            strErrorMessage = "範囲の日付が日付形式で入力されていません。"
            Return True
        End If

        If IsDate(strRangeDateTo) = False Then
            strErrorMessage = "範囲の日付が日付形式で入力されていません。"
            Return True
        End If

        If ChartType = "残高推移" Then
            If DateDiff(DateInterval.Day, CDate(strRangeDateFrom), CDate(strRangeDateTo)) < 0 Then
                strErrorMessage = "日付範囲の大小が不正です。"
                Return True
            ElseIf DateDiff(DateInterval.Month, CDate(strRangeDateFrom), CDate(strRangeDateTo)) > 12 Then
                strErrorMessage = "日付範囲は1年以内で入力してください。"
                Return True
            End If
        End If

        ' ErrorMessage is not reset on success, so it still holds any earlier failure text.
        Return False

    End Function

End Class
