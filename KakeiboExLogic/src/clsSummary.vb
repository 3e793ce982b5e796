''' <summary>
''' Turns transaction detail rows into a summary grid of outgoing and incoming amounts by category
''' and period, covering the periods from BaseDate up to twelve months or twelve years later.
''' ExeSummary first copies the matching detail rows from the shared data manager's tables into a
''' private working table and tags each row with its formatted period. It then sums those working
''' rows for every category of the master table and every period column, using DataTable.Compute.
''' Each cell is a formatted string that AddValueDecPos parses and rewrites. When YoteiMiketuTaisyou
''' is set, a cell holds two amounts on separate lines; otherwise it holds one. Callers set the
''' properties, call ExeSummary and then read SummaryResTable, whose columns and rows are rebuilt on
''' every call.
''' </summary>
Public Class clsSummary
    ''' <summary>
    ''' An empty code sums detail rows from every account; any other value keeps only transactions
    ''' whose KOUZA_CODE equals it.
    ''' </summary>
    Private strKouzaCode As String = ""
    ''' <summary>
    ''' Only "月" (yyyy/MM columns, monthly steps) and "年" (yyyy columns, yearly steps) are handled.
    ''' Any other value makes ExeSummary return after clearing the result table, which leaves that
    ''' table with no columns.
    ''' </summary>
    Private strUnit As String = ""
    ''' <summary>
    ''' ExeSummary reads this with CDate, so it must convert to a date under the current culture.
    ''' Its month or year is the first period column.
    ''' </summary>
    Private strBaseDate As String = ""
    ''' <summary>
    ''' When True, categories of type 3 and type 4 also get rows, alongside types 1 and 2.
    ''' </summary>
    Private blnHurikaeTaisyou As Boolean = False
    ''' <summary>
    ''' When True, every amount cell carries two lines separated by CrLf. The first line sums rows
    ''' of data kind 1 and the second sums rows of data kind 2 or 3.
    ''' </summary>
    Private blnYoteiMiketuTaisyou As Boolean = False
    Public Property KouzaCode() As String
        Get
            Return strKouzaCode
        End Get
        Set(ByVal value As String)
            strKouzaCode = value
        End Set
    End Property
    Public Property Unit() As String
        Get
            Return strUnit
        End Get
        Set(ByVal value As String)
            strUnit = value
        End Set
    End Property
    Public Property BaseDate() As String
        Get
            Return strBaseDate
        End Get
        Set(ByVal value As String)
            strBaseDate = value
        End Set
    End Property
    Public Property HurikaeTaisyou() As Boolean
        Get
            Return blnHurikaeTaisyou
        End Get
        Set(ByVal value As Boolean)
            blnHurikaeTaisyou = value
        End Set
    End Property
    Public Property YoteiMiketuTaisyou() As Boolean
        Get
            Return blnYoteiMiketuTaisyou
        End Get
        Set(ByVal value As Boolean)
            blnYoteiMiketuTaisyou = value
        End Set
    End Property
    Private dtSummaryResTable As New DataTable("SUMMARY")
    ''' <summary>
    ''' Refilled on each run. Its 日付 column holds the period already formatted like the result
    ''' headers, so a Compute filter can match a header name by plain string equality.
    ''' </summary>
    Private dtSumTempTable As New DataTable("SUMMARY_TEMP")
    Public Property SummaryResTable() As DataTable
        Get
            Return dtSummaryResTable
        End Get
        Set(ByVal value As DataTable)
            dtSummaryResTable = value
        End Set
    End Property
    ''' <summary>
    ''' Only the working table's schema is built here; the result table's columns depend on Unit and
    ''' BaseDate and are created in ExeSummary. 金額 is typed Decimal so that SUM in Compute adds
    ''' numbers rather than strings.
    ''' </summary>
    Sub New()
        Dim dt日付 As DataColumn = New DataColumn("日付")
        Dim dt取引番号 As DataColumn = New DataColumn("取引番号")
        Dim dtデータ種別 As DataColumn = New DataColumn("データ種別")
        Dim dt明細番号 As DataColumn = New DataColumn("明細番号")
        Dim dt費目 As DataColumn = New DataColumn("費目")
        Dim dt入金出金 As DataColumn = New DataColumn("入金・出金")
        Dim dtタイプ As DataColumn = New DataColumn("タイプ")
        Dim dt金額 As DataColumn = New DataColumn("金額", System.Type.GetType("System.Decimal"))
        dtSumTempTable.Columns.Add(dt日付)
        dtSumTempTable.Columns.Add(dt取引番号)
        dtSumTempTable.Columns.Add(dtデータ種別)
        dtSumTempTable.Columns.Add(dt明細番号)
        dtSumTempTable.Columns.Add(dt費目)
        dtSumTempTable.Columns.Add(dt入金出金)
        dtSumTempTable.Columns.Add(dtタイプ)
        dtSumTempTable.Columns.Add(dt金額)
    End Sub
    Public Sub ExeSummary()
        Dim decArraySum() As Decimal
        Dim decArraySumIn() As Decimal
        Dim decArraySumYotei() As Decimal
        Dim decArraySumInYotei() As Decimal

        dtSumTempTable.Rows.Clear()

        ' Columns are dropped as well as rows because the set of headers changes with Unit and
        ' BaseDate between runs.
        dtSummaryResTable.Columns.Clear()
        dtSummaryResTable.Rows.Clear()

        '日付書式の選択
        Dim strDateFormat As String
        If strUnit = "月" Then
            strDateFormat = "yyyy/MM"
        ElseIf strUnit = "年" Then
            strDateFormat = "yyyy"
        Else
            Exit Sub
        End If

        Dim strBase As String = strBaseDate
        Dim strBaseTemp As String
        If strUnit = "月" Then
            ' The end bound lies twelve units past the base. For example, base 2020/04/01 with
            ' monthly steps gives 2021/04/01, and the header loop stops before it, producing
            ' 2020/04 through 2021/03.
            strBaseTemp = DateAdd(DateInterval.Month, 12, CDate(strBase))
        ElseIf strUnit = "年" Then
            strBaseTemp = DateAdd(DateInterval.Year, 12, CDate(strBase))
        Else
            Exit Sub
        End If

        'ヘッダを生成
        dtSummaryResTable.Columns.Add("費目")

        ' Do...Loop While writes at least one period column. When the base day is the 28th or
        ' earlier, twelve columns come out, because each DateAdd step keeps the same day.
        Dim dtDate As Date = strBase
        Do
            dtSummaryResTable.Columns.Add(Format(dtDate, strDateFormat))

            If strUnit = "月" Then
                dtDate = DateAdd(DateInterval.Month, 1, dtDate)
            ElseIf strUnit = "年" Then
                dtDate = DateAdd(DateInterval.Year, 1, dtDate)
            End If
        Loop While dtDate < CDate(strBaseTemp)

        dtSummaryResTable.Columns.Add("計")

        ' Count - 2 leaves out 費目 but keeps 計, so each array gets one slot per period plus one.
        ' Period column i2 uses slot i2 - 1. 行種別 is added after sizing, so it is not counted.
        ReDim Preserve decArraySum(dtSummaryResTable.Columns.Count - 2)
        ReDim Preserve decArraySumYotei(dtSummaryResTable.Columns.Count - 2)

        ReDim Preserve decArraySumIn(dtSummaryResTable.Columns.Count - 2)
        ReDim Preserve decArraySumInYotei(dtSummaryResTable.Columns.Count - 2)

        dtSummaryResTable.Columns.Add("行種別")

        For i As Int16 = 0 To decArraySum.Length - 1
            decArraySum(i) = 0
        Next

        For i As Int16 = 0 To decArraySumIn.Length - 1
            decArraySumIn(i) = 0
        Next

        '-------------------------------------------------------------------------------------------
        '出金一覧作成
        'データソース作成
        Dim dtDataSource As DataTable = g_objDataMng.HimokuMasterTable.Clone
        ' Rows marked Deleted are skipped because reading the fields of a deleted DataRow throws.
        ' The joins and the category DataView read this copy.
        For i As Integer = 0 To g_objDataMng.HimokuMasterTable.Rows.Count - 1
            If g_objDataMng.HimokuMasterTable.Rows(i).RowState <> DataRowState.Deleted Then
                dtDataSource.ImportRow(g_objDataMng.HimokuMasterTable.Rows(i))
            End If
        Next
        'サマリテーブル（一時）1.取込データを集計用テーブルに作成
        'LINQによる記述(出金データ)
        Dim qryOut = From TM In g_objDataMng.TorihikiMeisaiTable.AsEnumerable _
                          Join T In g_objDataMng.TorihikiTable.AsEnumerable _
                            On TM.Field(Of String)("TORIHIKI_NO") Equals T.Field(Of String)("TORIHIKI_NO") _
        Join HM In dtDataSource.AsEnumerable _
            On TM.Field(Of String)("HIMOKU_CODE") Equals HM.Field(Of String)("HIMOKU_CODE") _
        Where (TM.Field(Of String)("DELETE_FLAG") Is Nothing Or TM.Field(Of String)("DELETE_FLAG") = "0") _
                And (T.Field(Of String)("DELETE_FLAG") Is Nothing Or T.Field(Of String)("DELETE_FLAG") = "0") _
                And (HM.Field(Of String)("TYPE") = "1" Or HM.Field(Of String)("TYPE") = "3") _
                And T.Field(Of Date)("SHIHARAI_DATE") >= strBase _
                And T.Field(Of Date)("SHIHARAI_DATE") <= strBaseTemp _
                And (strKouzaCode = "" Or strKouzaCode <> "" And strKouzaCode = T.Field(Of String)("KOUZA_CODE"))


        ' Outgoing rows are those whose category is type 1 or 3 and whose detail and header rows
        ' are not deleted (DELETE_FLAG missing or "0"). Their payment date must lie between the
        ' base and the end bound, both included, and the account is filtered by KouzaCode. Type 3
        ' rows are copied even when HurikaeTaisyou is False; the category rows built later decide
        ' what is shown.
        For Each row In qryOut
            Dim dr As DataRow = dtSumTempTable.NewRow

            ' Formatting the payment date with the same pattern as the headers is what links a
            ' detail row to a column. A row dated on the end bound itself, such as 2021/04/01,
            ' formats to a period with no header and is never summed.
            dr("日付") = Format(CDate(row.T("SHIHARAI_DATE")), strDateFormat)
            dr("取引番号") = row.T("TORIHIKI_NO")
            dr("データ種別") = row.T("DATA_KIND")
            dr("明細番号") = row.TM("MEISAI_NO")
            dr("費目") = row.TM("HIMOKU_CODE")
            dr("入金・出金") = "出金"
            dr("タイプ") = row.HM("TYPE")
            dr("金額") = row.TM("KINGAKU")

            dtSumTempTable.Rows.Add(dr)
        Next

        'サマリテーブル（一時）1.取込データを集計用テーブルに作成
        'LINQによる記述(入金データ)
        Dim qryIn = From TM In g_objDataMng.TorihikiMeisaiTable.AsEnumerable _
                   Join T In g_objDataMng.TorihikiTable.AsEnumerable _
                     On TM.Field(Of String)("TORIHIKI_NO") Equals T.Field(Of String)("TORIHIKI_NO") _
                Join HM In dtDataSource.AsEnumerable _
                    On TM.Field(Of String)("HIMOKU_CODE") Equals HM.Field(Of String)("HIMOKU_CODE") _
                Where (TM.Field(Of String)("DELETE_FLAG") Is Nothing Or TM.Field(Of String)("DELETE_FLAG") = "0") _
                        And (T.Field(Of String)("DELETE_FLAG") Is Nothing Or T.Field(Of String)("DELETE_FLAG") = "0") _
                        And (HM.Field(Of String)("TYPE") = "2" Or HM.Field(Of String)("TYPE") = "4") _
                        And T.Field(Of Date)("SHIHARAI_DATE") >= strBase _
                        And T.Field(Of Date)("SHIHARAI_DATE") <= strBaseTemp _
                        And (strKouzaCode = "" Or strKouzaCode <> "" And strKouzaCode = T.Field(Of String)("KOUZA_CODE"))

        ' Same copy for incoming categories of type 2 or 4. The rows are tagged "入金", but the sums
        ' below select rows by category code, not by this tag.
        For Each row In qryIn
            Dim dr As DataRow = dtSumTempTable.NewRow

            dr("日付") = Format(CDate(row.T("SHIHARAI_DATE")), strDateFormat)
            dr("取引番号") = row.T("TORIHIKI_NO")
            dr("データ種別") = row.T("DATA_KIND")
            dr("明細番号") = row.TM("MEISAI_NO")
            dr("費目") = row.TM("HIMOKU_CODE")
            dr("入金・出金") = "入金"
            dr("タイプ") = row.HM("TYPE")
            dr("金額") = row.TM("KINGAKU")

            dtSumTempTable.Rows.Add(dr)
        Next
        '--------------------------------------------------
        '出金データ
        'サマリテーブル（一時）2.サマリテーブルを集計処理
        'サマリテーブル（一時）2-1.費目の取り込み

        Dim dvIn As New DataView(dtDataSource)
        ' Category rows appear in SORT_NO order. The incoming section reuses this view by changing
        ' only RowFilter.
        dvIn.Sort = "SORT_NO"
        If blnHurikaeTaisyou Then
            dvIn.RowFilter = "TYPE='1' OR TYPE='3'"
        Else
            dvIn.RowFilter = "TYPE='1'"
        End If

        For i As Integer = 0 To dvIn.Count - 1
            Dim drRes As DataRow = dtSummaryResTable.NewRow
            '各値を0に設定
            For i2 As Integer = 0 To dtSummaryResTable.Columns.Count - 1
                ' Every cell starts as "0", or "0" CrLf "0" when YoteiMiketuTaisyou is set, so
                ' AddValueDecPos finds the line it updates. 費目 and 行種別 are overwritten afterwards.
                If blnYoteiMiketuTaisyou Then
                    drRes(i2) = 0.ToString & vbCrLf & 0.ToString
                Else
                    drRes(i2) = 0
                End If
            Next
            drRes.Item(dtSummaryResTable.Columns(0).ColumnName) = dvIn(i).Item("HIMOKU_NAME")
            '各列毎に金額を足しこむ
            For i2 As Int16 = 1 To dtSummaryResTable.Columns.Count - 1
                If dtSummaryResTable.Columns(i2).ColumnName <> "計" And _
                    dtSummaryResTable.Columns(i2).ColumnName <> "行種別" Then
                    ' Sums data kind 1 amounts for this category and period. Compute returns
                    ' DBNull when no row matches, and RepNullDec maps that to 0. The amount is
                    ' added to the period cell, to the row's 計 cell and to the running column
                    ' total in decArraySum.
                    Dim decSagaku As Decimal = RepNullDec(dtSumTempTable.Compute("SUM(金額)", "データ種別='1' AND 費目='" & dvIn(i).Item("HIMOKU_CODE") & "' AND 日付='" & dtSummaryResTable.Columns(i2).ColumnName & "'"), 0)
                    AddValueDecPos(drRes.Item(dtSummaryResTable.Columns(i2).ColumnName), decSagaku, 1)
                    decArraySum(i2 - 1) += decSagaku
                    AddValueDecPos(drRes.Item("計"), decSagaku, 1)
                    If blnYoteiMiketuTaisyou Then
                        ' The second line of the cell sums data kinds 2 and 3 together. In both
                        ' the cell and decArraySumYotei, these amounts are kept apart from kind 1.
                        decSagaku = RepNullDec(dtSumTempTable.Compute("SUM(金額)", "(データ種別='2' OR データ種別='3') AND 費目='" & dvIn(i).Item("HIMOKU_CODE") & "' AND 日付='" & dtSummaryResTable.Columns(i2).ColumnName & "'"), 0)
                        AddValueDecPos(drRes.Item(dtSummaryResTable.Columns(i2).ColumnName), decSagaku, 2)
                        decArraySumYotei(i2 - 1) += decSagaku
                        AddValueDecPos(drRes.Item("計"), decSagaku, 2)

                    End If
                End If
            Next
            drRes.Item("行種別") = "データ"
            dtSummaryResTable.Rows.Add(drRes)
        Next

        ' The outgoing total row is built from the column arrays. Those arrays were filled only
        ' from the category rows shown above, so the totals match the visible rows.
        Dim drResOutSum As DataRow = dtSummaryResTable.NewRow
        For i4 As Integer = 0 To dtSummaryResTable.Columns.Count - 1
            If blnYoteiMiketuTaisyou Then
                drResOutSum.Item(i4) = 0.ToString & vbCrLf & 0.ToString
            Else
                drResOutSum.Item(i4) = 0
            End If
        Next
        drResOutSum.Item(0) = "出金合計"
        ' The bound Count - 2 stops before 行種別 and the name check skips 計, so only period columns
        ' are visited. Each period total is also added to 計, which makes 計 the sum of the period
        ' totals.
        For i2 As Int16 = 1 To dtSummaryResTable.Columns.Count - 2
            If dtSummaryResTable.Columns(i2).ColumnName <> "計" And _
            dtSummaryResTable.Columns(i2).ColumnName <> "行種別" Then
                AddValueDecPos(drResOutSum.Item(i2), decArraySum(i2 - 1), 1)
                If blnYoteiMiketuTaisyou Then
                    AddValueDecPos(drResOutSum.Item(i2), decArraySumYotei(i2 - 1), 2)
                End If
                AddValueDecPos(drResOutSum.Item("計"), decArraySum(i2 - 1), 1)
                If blnYoteiMiketuTaisyou Then
                    AddValueDecPos(drResOutSum.Item("計"), decArraySumYotei(i2 - 1), 2)
                End If
            End If
        Next
        drResOutSum.Item("行種別") = "出金合計"
        dtSummaryResTable.Rows.Add(drResOutSum)
        ' Position of the outgoing total row, read back later by the 入金-出金 row.
        Dim intIndexOut As Integer = dtSummaryResTable.Rows.Count - 1

        '----------------------------------------------------
        '入金データ
        If blnHurikaeTaisyou Then
            ' The incoming section repeats the outgoing steps with type 2 categories (plus type 4
            ' when HurikaeTaisyou is set) and fills its own pair of arrays.
            dvIn.RowFilter = "TYPE='2' OR TYPE='4'"
        Else
            dvIn.RowFilter = "TYPE='2'"
        End If
        For i As Integer = 0 To dvIn.Count - 1
            Dim drRes As DataRow = dtSummaryResTable.NewRow
            '各値を0に設定
            For i2 As Integer = 0 To dtSummaryResTable.Columns.Count - 1
                If blnYoteiMiketuTaisyou Then
                    drRes(i2) = 0.ToString & vbCrLf & 0.ToString
                Else
                    drRes(i2) = 0
                End If
            Next
            drRes.Item(dtSummaryResTable.Columns(0).ColumnName) = dvIn(i).Item("HIMOKU_NAME")
            '各列毎に金額を足しこむ
            For i2 As Int16 = 1 To dtSummaryResTable.Columns.Count - 1
                If dtSummaryResTable.Columns(i2).ColumnName <> "計" And _
                    dtSummaryResTable.Columns(i2).ColumnName <> "行種別" Then
                    ' Data kind 1 again forms the first line, and its amount is accumulated in
                    ' decArraySumIn.
                    Dim decSagaku As Decimal = RepNullDec(dtSumTempTable.Compute("SUM(金額)", "データ種別='1' AND 費目='" & dvIn(i).Item("HIMOKU_CODE") & "' AND 日付='" & dtSummaryResTable.Columns(i2).ColumnName & "'"), 0)
                    AddValueDecPos(drRes.Item(dtSummaryResTable.Columns(i2).ColumnName), decSagaku, 1)
                    decArraySumIn(i2 - 1) += decSagaku
                    AddValueDecPos(drRes.Item("計"), decSagaku, 1)
                    If blnYoteiMiketuTaisyou Then
                        decSagaku = RepNullDec(dtSumTempTable.Compute("SUM(金額)", "(データ種別='2' OR データ種別='3') AND 費目='" & dvIn(i).Item("HIMOKU_CODE") & "' AND 日付='" & dtSummaryResTable.Columns(i2).ColumnName & "'"), 0)
                        AddValueDecPos(drRes.Item(dtSummaryResTable.Columns(i2).ColumnName), decSagaku, 2)
                        decArraySumInYotei(i2 - 1) += decSagaku
                        AddValueDecPos(drRes.Item("計"), decSagaku, 2)

                    End If
                End If
            Next
            drRes.Item("行種別") = "データ"
            dtSummaryResTable.Rows.Add(drRes)
        Next

        Dim drResInSum As DataRow = dtSummaryResTable.NewRow
        For i5 As Integer = 0 To dtSummaryResTable.Columns.Count - 1
            If blnYoteiMiketuTaisyou Then
                drResInSum.Item(i5) = 0.ToString & vbCrLf & 0.ToString
            Else
                drResInSum.Item(i5) = 0
            End If
        Next
        drResInSum.Item(0) = "入金合計"
        For i2 As Int16 = 1 To dtSummaryResTable.Columns.Count - 2
            If dtSummaryResTable.Columns(i2).ColumnName <> "計" And _
            dtSummaryResTable.Columns(i2).ColumnName <> "行種別" Then
                AddValueDecPos(drResInSum.Item(i2), decArraySumIn(i2 - 1), 1)
                If blnYoteiMiketuTaisyou Then
                    AddValueDecPos(drResInSum.Item(i2), decArraySumInYotei(i2 - 1), 2)
                End If
                AddValueDecPos(drResInSum.Item("計"), decArraySumIn(i2 - 1), 1)
                If blnYoteiMiketuTaisyou Then
                    AddValueDecPos(drResInSum.Item("計"), decArraySumInYotei(i2 - 1), 2)
                End If
            End If
        Next
        drResInSum.Item("行種別") = "入金合計"
        dtSummaryResTable.Rows.Add(drResInSum)
        ' Position of the incoming total row, from which the outgoing totals are subtracted.
        Dim intIndexIn As Integer = dtSummaryResTable.Rows.Count - 1

        '--------------------------------------------------
        '出金データを入金データから引く
        Dim drResDiff As DataRow = dtSummaryResTable.NewRow
        drResDiff.Item(0) = "入金-出金"
        ' Unlike the other rows, this row is not zero-filled. The loop below also writes 計, since
        ' it skips only 行種別.
        drResDiff("計") = 0
        For i2 As Integer = 1 To dtSummaryResTable.Columns.Count - 1
            If dtSummaryResTable.Columns(i2).ColumnName <> "行種別" Then
                ' Each cell is the incoming total minus the outgoing total for that column. For
                ' example, "5,000" and "3,200" give "1,800", and the 計 column is subtracted the
                ' same way.
                drResDiff.Item(i2) = DiffCellValue(dtSummaryResTable.Rows(intIndexIn).Item(i2), dtSummaryResTable.Rows(intIndexOut).Item(i2))
            End If
        Next
        drResDiff.Item("行種別") = "入金-出金"
        dtSummaryResTable.Rows.Add(drResDiff)


    End Sub
    ''' <summary>
    ''' Subtracts two formatted cells line by line. The number of lines in the first value decides
    ''' between the one-line and two-line forms, and each result is reformatted with thousands
    ''' separators and no decimal places.
    ''' </summary>
    Private Function DiffCellValue(ByVal p_Value1 As Object, ByVal p_Value2 As Object) As Object
        Dim strArr() As String = Split(p_Value1, vbCrLf)
        Dim strArr2() As String
        If strArr.Length > 1 Then

            strArr2 = CStr(p_Value2).Split(vbCr)
            Dim dec1 As Decimal = CDec(strArr(0)) - CDec(strArr2(0))
            Dim dec2 As Decimal = CDec(strArr(1)) - CDec(strArr2(1))
            DiffCellValue = Format(dec1, "#,0.") & vbCrLf & Format(dec2, "#,0.")

        Else
            DiffCellValue = Format(CDec(p_Value1) - CDec(p_Value2), "#,0.")
        End If

    End Function
    Private Sub AddValueDecPos(ByRef p_objPutOn As Object, ByVal p_DecAddVal As Decimal, ByVal p_intRow As Int16)
        Dim strArr() As String = Split(p_objPutOn, vbCrLf)

        ' CDec reads grouped text such as "1,200" back into a number. This relies on the current
        ' culture's group separator matching what Format wrote.
        Dim decCellVal As Decimal = CDec(strArr(p_intRow - 1)) + p_DecAddVal

        ' "#,0." groups thousands and shows no decimal places.
        strArr(p_intRow - 1) = Format(decCellVal, "#,0.")

        If strArr.Length > 1 Then
            p_objPutOn = strArr(0) & vbCrLf & strArr(1)
        Else
            p_objPutOn = strArr(0)
        End If
    End Sub

    ''' <summary>
    ''' Converts a Compute result to Decimal, using p_RepStr for Nothing, DBNull or an empty string.
    ''' Any other value goes through CDec.
    ''' </summary>
    Private Function RepNullDec(ByVal p_Value As Object, ByVal p_RepStr As Int16) As Decimal
        If p_Value Is Nothing Then
            RepNullDec = p_RepStr
        ElseIf IsDBNull(p_Value) Then
            RepNullDec = p_RepStr
        ElseIf IsNumeric(p_Value) Then
            RepNullDec = CDec(p_Value)
        ElseIf p_Value = "" Then
            RepNullDec = p_RepStr
        Else
            RepNullDec = CDec(p_Value)
        End If
    End Function
End Class
