''' <summary>
''' Keeps one balance row per transaction number, built from the transaction, detail and item master
''' tables held by g_objDataMng. MakeBalanceTable seeds a zeroed row for every non-deleted
''' transaction. UpBalance then works on one account from a start date: it zeroes the affected rows,
''' fills expense and income totals per transaction from the details, and walks the rows in payment
''' date and SEQ order to accumulate BALANCE. UpBalance reads the opening balance from this same
''' table and uses Rows.Find on it, so every transaction it touches must already have a row, and the
''' last earlier transaction must already hold its balance.
''' </summary>
Public Class clsSumBalance

    ''' <summary>
    ''' 取引の収支を管理するDataTable
    ''' </summary>
    ''' <remarks></remarks>
    Private dtSumBalance As DataTable
    ''' <summary>
    ''' Returns the live table itself. UpBalance's first query reads it through
    ''' g_objSumBalance.BalanceTable rather than Me, so that query works on this table only when
    ''' that global holds this instance.
    ''' </summary>
    Public ReadOnly Property BalanceTable() As DataTable
        Get
            Return Me.dtSumBalance
        End Get
    End Property

    ''' <summary>
    ''' インスタンス生成時にDataTableを作成する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        '' 収支を管理するテーブルを作成する
        Me.dtSumBalance = New DataTable("Balance")
        '' カラムの定義をする
        Dim clmToriNo As New DataColumn("TORIHIKI_NO")
        ' Columns created without a type, like TORIHIKI_NO above, default to String, which matches
        ' the Field(Of String) reads of TORIHIKI_NO in UpBalance.
        Dim clmHimokuCode As New DataColumn("HIMOKU_CODE")
        Dim clmKingakuInputValue As New DataColumn("KINGAKU_INPUT_VALUE")
        ' Amounts are Decimal so the running sum in UpBalance adds without binary rounding;
        ' MEISAI_COUNT is Int64.
        Dim clmPay As New DataColumn("OUT_PAY", Type.GetType("System.Decimal"))
        Dim clmIncome As New DataColumn("IN_PAY", Type.GetType("System.Decimal"))
        Dim clmBalance As New DataColumn("BALANCE", Type.GetType("System.Decimal"))
        Dim clmMeisaiCount As New DataColumn("MEISAI_COUNT", Type.GetType("System.Int64"))
        '' カラムを追加する
        With Me.dtSumBalance
            '' 全てのカラムを定義する
            .Columns.Add(clmToriNo)
            .Columns.Add(clmHimokuCode)
            .Columns.Add(clmKingakuInputValue)
            .Columns.Add(clmPay)
            .Columns.Add(clmIncome)
            .Columns.Add(clmBalance)
            .Columns.Add(clmMeisaiCount)
            '' 主キーを設定する
            Dim primaryKeys(0) As DataColumn
            ' The single-column key lets Rows.Find locate a row by transaction number, and makes
            ' Rows.Add throw when a number is added twice.
            primaryKeys(0) = clmToriNo
            .PrimaryKey = primaryKeys
            '' ソートキーを設定する
            .DefaultView.Sort = "TORIHIKI_NO"

        End With

        '' DataTableができたところで,一旦Disposeする
        Me.DisposeDataTable()

    End Sub

    ''' <summary>
    ''' 収支を更新する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MakeBalanceTable()

        '' データのクリアをする
        Me.dtSumBalance.Clear()
        Dim row As DataRow
        Dim arrBalanceRow() As DataRow
        ' The table was just cleared, so all earlier balances are gone until UpBalance runs again.
        ' A transaction counts as deleted when its DELETE_FLAG is neither null nor '0', and such
        ' transactions get no row.
        arrBalanceRow = g_objDataMng.TorihikiTable.Select("DELETE_FLAG IS NULL OR DELETE_FLAG = '0'")

        '' 取引のカウント分だけ行を追加する
        For i As Long = 0 To arrBalanceRow.Length - 1
            ' Each seeded row starts with empty text and zero amounts; UpBalance later overwrites
            ' only rows of one account from its start date.
            row = Me.dtSumBalance.NewRow
            row.Item("TORIHIKI_NO") = arrBalanceRow(i).Item("TORIHIKI_NO")
            row.Item("HIMOKU_CODE") = ""
            row.Item("KINGAKU_INPUT_VALUE") = ""
            row.Item("IN_PAY") = 0
            row.Item("OUT_PAY") = 0
            row.Item("BALANCE") = 0
            row.Item("MEISAI_COUNT") = 0
            Me.dtSumBalance.Rows.Add(row)
        Next

    End Sub


    ''' <summary>
    ''' 収支を更新する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpBalance(ByVal p_strKouzaCode As String, ByVal p_strFrom As String)

        '' 残高の初期値
        Dim decBalance As Decimal
        Dim row2 As DataRow
        ' Both dates are formatted as yyyy/MM/dd so any time part is ignored. When the start date
        ' equals the account's START_DATE, the opening balance is START_KINGAKU. Select(...)(0)
        ' throws if the account code has no master row.
        If Format(CDate(g_objDataMng.KouzaMasterTable.Select("KOUZA_CODE ='" & p_strKouzaCode & "'")(0).Item("START_DATE")), "yyyy/MM/dd") = Format(CDate(p_strFrom), "yyyy/MM/dd") Then
            '' 取引期間開始時点の口座数基金を取り出す
            decBalance = CDec(g_objDataMng.KouzaMasterTable.Select("KOUZA_CODE ='" & p_strKouzaCode & "'")(0).Item("START_KINGAKU"))
        Else
            '' 取引期間開始より前の取引の数を調べる用のDataView作成

            Dim dvTorihiki As New DataView(g_objDataMng.TorihikiTable)
            ' The #...# literal requires p_strFrom to be a date text that the DataView expression
            ' parser accepts. The filter keeps non-deleted transactions of this account dated
            ' strictly before the start date.
            dvTorihiki.RowFilter = "KOUZA_CODE = '" & p_strKouzaCode & "' AND SHIHARAI_DATE < #" & p_strFrom & "# AND (DELETE_FLAG IS NULL OR DELETE_FLAG = '0')"
            dvTorihiki.Sort = "SHIHARAI_DATE , SEQ"
            ' With no earlier transaction the opening balance is START_KINGAKU. Otherwise it is
            ' the BALANCE of the last earlier row in SHIHARAI_DATE, SEQ order, read from this
            ' table, so it is right only if that row was computed by an earlier UpBalance.
            If dvTorihiki.Count = 0 Then

                '' データが０件の場合
                '' 取引期間開始時点の口座数基金を取り出す
                decBalance = CDec(g_objDataMng.KouzaMasterTable.Select("KOUZA_CODE ='" & p_strKouzaCode & "'")(0).Item("START_KINGAKU"))

            Else

                '' 取引期間開始より前にデータがある場合,その最後の取引の収支を取得する
                decBalance = CDec(Me.dtSumBalance.Rows.Find((dvTorihiki(dvTorihiki.Count - 1).Item("TORIHIKI_NO"))).Item("BALANCE"))
            End If

        End If

        '=========================================================================

        '' 対象取引の集計値をクリアする
        Dim query As IEnumerable(Of DataRow)
        ' Resets counts and amounts on every balance row of this account from the start date, so a
        ' transaction with no remaining details ends at zero. HIMOKU_CODE and KINGAKU_INPUT_VALUE
        ' are not reset here.
        query = _
            From T In g_objDataMng.TorihikiTable _
            Join B In g_objSumBalance.BalanceTable _
            On T.Field(Of String)("TORIHIKI_NO") Equals B.Field(Of String)("TORIHIKI_NO") _
            Where T.Field(Of String)("KOUZA_CODE") = p_strKouzaCode And _
                (T.Field(Of String)("DELETE_FLAG") Is Nothing Or T.Field(Of String)("DELETE_FLAG") = "0") And _
                T.Field(Of Date)("SHIHARAI_DATE") >= CDate(p_strFrom) _
            Select B

        For Each row As DataRow In query
            row.Item("MEISAI_COUNT") = 0
            row.Item("OUT_PAY") = 0
            row.Item("IN_PAY") = 0
        Next row

        '=========================================================================

        '' 支払い金額を集計する
        Dim queryOut = _
            From T In g_objDataMng.TorihikiTable _
            Join TM In g_objDataMng.TorihikiMeisaiTable _
            On T.Field(Of String)("TORIHIKI_NO") Equals TM.Field(Of String)("TORIHIKI_NO") _
            Join HM In g_objDataMng.HimokuMasterTable _
            On TM.Field(Of String)("HIMOKU_CODE") Equals HM.Field(Of String)("HIMOKU_CODE") _
            Join TM2 In ( _
                From TM1 In g_objDataMng.TorihikiMeisaiTable _
                Join HMSUM In g_objDataMng.HimokuMasterTable _
                On TM1.Field(Of String)("HIMOKU_CODE") Equals HMSUM.Field(Of String)("HIMOKU_CODE") _
                Where (TM1.Field(Of String)("DELETE_FLAG") Is Nothing Or TM1.Field(Of String)("DELETE_FLAG") = "0") And _
                    (HMSUM.Field(Of String)("TYPE") = "1" Or HMSUM.Field(Of String)("TYPE") = "3") _
                Group By TorihikiNo = TM1.Field(Of String)("TORIHIKI_NO") _
                Into OutPay = Sum(TM1.Field(Of Decimal)("KINGAKU")), _
                    Cnt = Count(), _
                    MeisaiNo = Min(TM1.Field(Of Integer)("MEISAI_NO")) _
                Select TorihikiNo, OutPay, Cnt, MeisaiNo) _
            On TM("TORIHIKI_NO") Equals TM2.TorihikiNo And _
                TM.Field(Of Integer)("MEISAI_NO") Equals TM2.MeisaiNo _
            Where _
                (HM.Field(Of String)("TYPE") = "1" Or HM.Field(Of String)("TYPE") = "3") And _
                T.Field(Of Date)("SHIHARAI_DATE") >= CDate(p_strFrom) And _
                T.Field(Of String)("KOUZA_CODE") = p_strKouzaCode And _
                (T.Field(Of String)("DELETE_FLAG") Is Nothing Or T.Field(Of String)("DELETE_FLAG") = "0") And _
                (TM.Field(Of String)("DELETE_FLAG") Is Nothing Or TM.Field(Of String)("DELETE_FLAG") = "0") _
            Select TM2.TorihikiNo, TM2.OutPay, TM2.Cnt, TM2.MeisaiNo, _
                HimokuCode = TM("HIMOKU_CODE"), _
                KingakuInput = TM("KINGAKU_INPUT_VALUE")

        ' The subquery sums KINGAKU of non-deleted details whose item TYPE is 1 or 3, counts them
        ' and takes the lowest MEISAI_NO for each transaction. Joining back on that number picks
        ' one representative detail, whose item code and input value are copied. Example: detail 1
        ' (TYPE 1, 500) and detail 2 (TYPE 3, 300) give OutPay 800, Cnt 2 and the item code of
        ' detail 1.
        For Each rowOut In queryOut
            row2 = Me.dtSumBalance.Rows.Find(rowOut.TorihikiNo)
            row2.Item("HIMOKU_CODE") = rowOut.HimokuCode
            row2.Item("KINGAKU_INPUT_VALUE") = rowOut.KingakuInput
            row2.Item("OUT_PAY") = rowOut.OutPay
            row2.Item("MEISAI_COUNT") = rowOut.Cnt
        Next rowOut

        '=========================================================================

        '' 収入金額を集計する
        Dim queryIn = _
            From T In g_objDataMng.TorihikiTable _
            Join TM In g_objDataMng.TorihikiMeisaiTable _
            On T.Field(Of String)("TORIHIKI_NO") Equals TM.Field(Of String)("TORIHIKI_NO") _
            Join HM In g_objDataMng.HimokuMasterTable _
            On TM.Field(Of String)("HIMOKU_CODE") Equals HM.Field(Of String)("HIMOKU_CODE") _
            Join TM2 In ( _
                From TM1 In g_objDataMng.TorihikiMeisaiTable _
                Join HMSUM In g_objDataMng.HimokuMasterTable _
                On TM1.Field(Of String)("HIMOKU_CODE") Equals HMSUM.Field(Of String)("HIMOKU_CODE") _
                Where (TM1.Field(Of String)("DELETE_FLAG") Is Nothing Or TM1.Field(Of String)("DELETE_FLAG") = "0") And _
                    (HMSUM.Field(Of String)("TYPE") = "2" Or HMSUM.Field(Of String)("TYPE") = "4") _
                Group By TorihikiNo = TM1.Field(Of String)("TORIHIKI_NO") _
                Into InPay = Sum(TM1.Field(Of Decimal)("KINGAKU")), _
                    Cnt = Count(), _
                    MeisaiNo = Min(TM1.Field(Of Integer)("MEISAI_NO")) _
                Select TorihikiNo, InPay, Cnt, MeisaiNo) _
            On TM("TORIHIKI_NO") Equals TM2.TorihikiNo And _
                TM.Field(Of Integer)("MEISAI_NO") Equals TM2.MeisaiNo _
            Where _
                (HM.Field(Of String)("TYPE") = "2" Or HM.Field(Of String)("TYPE") = "4") And _
                T.Field(Of Date)("SHIHARAI_DATE") >= CDate(p_strFrom) And _
                T.Field(Of String)("KOUZA_CODE") = p_strKouzaCode And _
                (T.Field(Of String)("DELETE_FLAG") Is Nothing Or T.Field(Of String)("DELETE_FLAG") = "0") And _
                (TM.Field(Of String)("DELETE_FLAG") Is Nothing Or TM.Field(Of String)("DELETE_FLAG") = "0") _
            Select TM2.TorihikiNo, TM2.InPay, TM2.Cnt, TM2.MeisaiNo, _
                HimokuCode = TM("HIMOKU_CODE"), _
                KingakuInput = TM("KINGAKU_INPUT_VALUE")

        ' Does the same for item TYPE 2 or 4. When a transaction has both kinds, income's item
        ' code and input value overwrite the expense ones, and the count is added to the expense
        ' count. Example: 2 expense details and 1 income detail give MEISAI_COUNT 3.
        For Each rowIn In queryIn
            row2 = Me.dtSumBalance.Rows.Find(rowIn.TorihikiNo)
            row2.Item("HIMOKU_CODE") = rowIn.HimokuCode
            row2.Item("KINGAKU_INPUT_VALUE") = rowIn.KingakuInput
            row2.Item("IN_PAY") = rowIn.InPay
            row2.Item("MEISAI_COUNT") = row2.Item("MEISAI_COUNT") + rowIn.Cnt
        Next rowIn

        '=========================================================================

        '' 該当行を順番にソートして残高を求める
        Dim querySort As IEnumerable(Of DataRow)
        ' Ordering by payment date and then SEQ matches the order used to pick the last earlier
        ' transaction, so balances chain across the start date without a gap.
        querySort = _
            From T In g_objDataMng.TorihikiTable _
            Join B In Me.dtSumBalance _
            On T("TORIHIKI_NO") Equals B("TORIHIKI_NO") _
            Where T("KOUZA_CODE") = p_strKouzaCode And _
                (T.Field(Of String)("DELETE_FLAG") Is Nothing Or T.Field(Of String)("DELETE_FLAG") = "0") And _
                T.Field(Of Date)("SHIHARAI_DATE") >= CDate(p_strFrom) _
            Order By T("SHIHARAI_DATE"), T("SEQ") _
            Select B

        For Each row3 As DataRow In querySort
            ' Example: opening balance 10000, then a row with IN_PAY 0 and OUT_PAY 800 gives 9200,
            ' and a next row with IN_PAY 3000 gives 12200.
            decBalance = decBalance + row3.Item("IN_PAY") - row3.Item("OUT_PAY")
            row3.Item("BALANCE") = decBalance
        Next row3

    End Sub

    ''' <summary>
    ''' データ行の追加
    ''' </summary>
    ''' <param name="p_strTorihikiNo"></param>
    ''' <remarks></remarks>
    Public Sub AddRow(ByVal p_strTorihikiNo As String)
        ' Unlike MakeBalanceTable, this leaves HIMOKU_CODE and KINGAKU_INPUT_VALUE as DBNull.
        ' BALANCE stays 0 until UpBalance runs, and a duplicate number throws because of the
        ' primary key.
        Dim row As DataRow
        row = Me.dtSumBalance.NewRow()
        row.Item("TORIHIKI_NO") = p_strTorihikiNo
        row.Item("IN_PAY") = 0
        row.Item("OUT_PAY") = 0
        row.Item("BALANCE") = 0
        row.Item("MEISAI_COUNT") = 0
        Me.dtSumBalance.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' DataTableのＲｅｍｏｖｅ及び,Ｄｉｓｐｏｓｅ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DisposeDataTable()
        ' Rows.Clear removes the rows but leaves the columns and primary key defined in the
        ' constructor, which calls this method right after building them.
        Me.dtSumBalance.Rows.Clear()
        Me.dtSumBalance.Dispose()
    End Sub

End Class
