''' <summary>
''' Holds the transaction list shown for one account search and keeps it in step with the shared
''' data manager g_objDataMng and the running-balance object g_objSumBalance. ReadTorihikiData fills
''' the private table dtSimTorihiki from the transaction, balance and expense-item tables, and
''' DispSimTorihikiView exposes that table ordered by the 表示順制御 column. Editing works through
''' EditingRowIndex, a position in that view: SetTorihikiMeisai and CheckValue build and validate a
''' clsTorihikiDetail, UpTorihikiData saves it, and UpBalance refreshes the shown 残高. Deletes,
''' transfers and manual reordering rewrite SEQ in the source table and 順番 in the list, then
''' SetSortCtrlNo renumbers the display order. The constructor, ReadXmlData or ReadAccessData must
''' run first, because most methods use the two globals they create.
''' </summary>
Public Class clsTorihikiSearch
    '2017.11 機能追加
    Private Const c_strSortEffcitive As String = "表示順制御"
    Private Const c_strSortInvalid As String = ""

    ''' <summary>
    ''' XMLファイルパス
    ''' </summary>
    ''' <remarks></remarks>
    Private strXmlPath As String = ""
    ''' <summary>
    ''' Set by ReadXmlData and UpDataNamed and cleared by ReadAccessData; UpData saves through
    ''' g_objDataMng and does not read this value.
    ''' </summary>
    Public Property XmlPath() As String
        Get
            Return strXmlPath
        End Get
        Set(ByVal value As String)
            strXmlPath = value
        End Set
    End Property

    ''' <summary>
    ''' データ種別
    ''' </summary>
    ''' <remarks></remarks>
    Private strWhereDataKind As String = ""
    ''' <summary>
    ''' DATA_KIND filter used by ReadTorihikiData; an empty string turns the filter off, so every
    ''' data kind is listed.
    ''' </summary>
    Public Property WhereDataKind() As String
        Get
            Return strWhereDataKind
        End Get
        Set(ByVal value As String)
            strWhereDataKind = value
        End Set
    End Property

    ''' <summary>
    ''' 口座コード
    ''' </summary>
    ''' <remarks></remarks>
    Private strWhereKouzaCode As String = ""
    ''' <summary>
    ''' Account code that drives the list. An empty string turns off the account filter in
    ''' ReadTorihikiData. The code also decides which expense items are offered and which account
    ''' gets a new row. DeleteTorihiki, ProcTrans and MoveSeq recompute balances for this account.
    ''' </summary>
    Public Property WhereKouzaCode() As String
        Get
            Return strWhereKouzaCode
        End Get
        Set(ByVal value As String)
            strWhereKouzaCode = value
        End Set
    End Property

    ''' <summary>
    ''' 支払日From
    ''' </summary>
    ''' <remarks></remarks>
    Private strWhereDateFrom As String = ""
    ''' <summary>
    ''' Lower bound of the payment-date filter, inclusive. A blank value means the earliest Date
    ''' value. Any other value must be text CDate can parse, or ReadTorihikiData fails.
    ''' </summary>
    Public Property WhereDateFrom() As String
        Get
            Return strWhereDateFrom
        End Get
        Set(ByVal value As String)
            strWhereDateFrom = value
        End Set
    End Property

    ''' <summary>
    ''' 支払日To
    ''' </summary>
    ''' <remarks></remarks>
    Private strWhereDateTo As String = ""
    ''' <summary>
    ''' Upper bound of the payment-date filter, inclusive. A blank value means the latest Date
    ''' value.
    ''' </summary>
    Public Property WhereDateTo() As String
        Get
            Return strWhereDateTo
        End Get
        Set(ByVal value As String)
            strWhereDateTo = value
        End Set

    End Property

    ''' <summary>
    ''' 支払日降順ブラウザ表示用データ（読み込み中、追加時の空行（取引番号=null）含む。）
    ''' </summary>
    ''' <remarks></remarks>
    Private dvDispSimTorihikiView As DataView
    ''' <summary>
    ''' After ReadTorihikiData this view is sorted by 表示順制御. EditingRowIndex and the index
    ''' parameters of DeleteTorihiki, ReloadOneTorihikiData and MoveSeq are positions in this view,
    ''' so any change to its sort changes which row each index points at.
    ''' </summary>
    Public ReadOnly Property DispSimTorihikiView() As DataView
        Get
            Return dvDispSimTorihikiView
        End Get
    End Property

    ''' <summary>
    ''' 編集中の行インデックス
    ''' </summary>
    ''' <remarks></remarks>
    Private intEditingRowIndex As Integer = -1

    ''' <summary>
    ''' Position in DispSimTorihikiView of the row being edited; -1 means none. CalcKingaku,
    ''' CheckValue and SetTorihikiMeisai read the row at this position directly, so it must point at
    ''' a valid row before they are called.
    ''' </summary>
    Public Property EditingRowIndex() As Integer
        Get
            Return intEditingRowIndex
        End Get
        Set(ByVal value As Integer)
            intEditingRowIndex = value
        End Set
    End Property

    ''' <summary>
    ''' 選択
    ''' </summary>
    ''' <remarks></remarks>
    Private intSelectKouzaIndex As Integer = -1
    Public Property SelectKouzaIndex() As Integer
        Get
            Return intSelectKouzaIndex
        End Get
        Set(ByVal value As Integer)
            intSelectKouzaIndex = value
        End Set
    End Property

    ''' <summary>
    ''' 取引詳細進入時の取引日付
    ''' </summary>
    ''' <remarks></remarks>
    Private strShiharaidateBef As String
    ''' <summary>
    ''' Payment date recorded when the detail screen is entered. SetTorihikiMeisai overwrites the
    ''' first detail line's 取引日付 with the list date only while that line still holds this value.
    ''' </summary>
    Public Property ShiharaidateBef() As String
        Get
            Return strShiharaidateBef
        End Get
        Set(ByVal value As String)
            strShiharaidateBef = value
        End Set
    End Property

    ''' <summary>
    ''' 更新対象取引番号
    ''' </summary>
    ''' <remarks></remarks>
    Private strUpdateTorihikiNo As String = ""
    Public Property UpdateTorihikiNo() As String
        Get
            Return strUpdateTorihikiNo
        End Get
        Set(ByVal value As String)
            strUpdateTorihikiNo = value
        End Set
    End Property

    ''' <summary>
    '''  取引詳細データ
    ''' </summary>
    ''' <remarks></remarks>
    Private objTorihikiDetail As clsTorihikiDetail
    ''' <summary>
    ''' The transaction being edited or saved. SetTorihikiMeisai and ProcTrans replace it, and
    ''' UpTorihikiData, UpBalance, CheckValue and ReloadOneTorihikiData read it.
    ''' </summary>
    Public Property TorihikiDetail() As clsTorihikiDetail
        Get
            Return objTorihikiDetail
        End Get
        Set(ByVal value As clsTorihikiDetail)
            objTorihikiDetail = value
        End Set
    End Property

    ''' <summary>
    ''' データ読込中
    ''' </summary>
    ''' <remarks></remarks>
    Private blnTorihikiReading As Boolean
    ''' <summary>
    ''' True from the start of ReadTorihikiData until its loop has finished; reset to False at the
    ''' end.
    ''' </summary>
    Public Property TorihikiReading() As Boolean
        Get
            Return blnTorihikiReading
        End Get
        Set(ByVal value As Boolean)
            blnTorihikiReading = value
        End Set
    End Property


    ''' <summary>
    ''' 処理中メッセージ
    ''' </summary>
    ''' <remarks></remarks>
    Private strProcMessage As String = ""
    ''' <summary>
    ''' Progress text rewritten for each row read; after the third row it reads 読み込み中（3件）.
    ''' </summary>
    Public ReadOnly Property ProcMessage() As String
        Get
            Return strProcMessage
        End Get
    End Property

    ''' <summary>
    ''' エラーメッセージ
    ''' </summary>
    ''' <remarks></remarks>
    Private strErrMessage As String = ""
    ''' <summary>
    ''' CheckValue copies the detail's ErrorMessage here when validation fails.
    ''' </summary>
    Public Property ErrMessage() As String
        Get
            Return strErrMessage
        End Get
        Set(ByVal value As String)
            strErrMessage = value
        End Set
    End Property

    ''' <summary>
    '''  更新対象一覧データ
    ''' </summary>
    ''' <remarks></remarks>
    Private dtSimTorihiki As DataTable

    ''' <summary>
    '''   コンストラクタ（初期化処理）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        'ログ出力フラグの設定
        If ReadIni(System.IO.Directory.GetCurrentDirectory & "\kakeiboex.ini", "LogWrite") = "ON" Then
            g_blnLogWriteOn = True
        Else
            g_blnLogWriteOn = False
        End If

        '一覧用データテーブル作成
        dtSimTorihiki = New DataTable
        ' Every column is created without a type and so holds strings, except 順番 (Int32) and 表示順制御
        ' (Int64). 支払日 is stored as yyyy/MM/dd text, and later LINQ filters compare it with >= and
        ' =.
        Dim DCNO As New DataColumn("取引番号")
        Dim DCShiharaidate As New DataColumn("支払日")
        Dim DCYoubi As New DataColumn("曜日")
        Dim DCDataKind As New DataColumn("データ種別")
        Dim DCHimoku As New DataColumn("費目")
        Dim DCTekiyou As New DataColumn("摘要")
        Dim DCInPay As New DataColumn("入金")
        Dim DCOutPay As New DataColumn("出金")
        Dim DCBalance As New DataColumn("残高")
        Dim DCInputValue As New DataColumn("金額入力値")
        Dim DCMeisaiCount As New DataColumn("明細数")
        Dim DCHimokuSRCIndex As New DataColumn("費目選択インデックス")
        Dim DCDatakindSort As New DataColumn("データ種別ソート番号")
        Dim DCHimokuType As New DataColumn("費目タイプ")
        Dim DCSeq As New DataColumn("順番", System.Type.GetType("System.Int32"))
        ' 表示順制御 is the view's sort key. ReadTorihikiData numbers it 1..n, AddTorihiki and
        ' ProcTrans give new rows Integer.MaxValue, and ReloadOneTorihikiData clears it until
        ' SetSortCtrlNo numbers it again.
        Dim DCSortNo As New DataColumn(c_strSortEffcitive, System.Type.GetType("System.Int64"))
        Dim DCTextMulti As New DataColumn("複数明細用テキスト")

        dtSimTorihiki.Columns.Add(DCNO)
        dtSimTorihiki.Columns.Add(DCShiharaidate)
        dtSimTorihiki.Columns.Add(DCYoubi)
        dtSimTorihiki.Columns.Add(DCDataKind)
        dtSimTorihiki.Columns.Add(DCHimoku)
        dtSimTorihiki.Columns.Add(DCTekiyou)
        dtSimTorihiki.Columns.Add(DCInPay)
        dtSimTorihiki.Columns.Add(DCOutPay)
        dtSimTorihiki.Columns.Add(DCBalance)
        dtSimTorihiki.Columns.Add(DCInputValue)
        dtSimTorihiki.Columns.Add(DCMeisaiCount)
        dtSimTorihiki.Columns.Add(DCHimokuSRCIndex)
        dtSimTorihiki.Columns.Add(DCDatakindSort)
        dtSimTorihiki.Columns.Add(DCHimokuType)
        dtSimTorihiki.Columns.Add(DCSeq)
        dtSimTorihiki.Columns.Add(DCSortNo)
        dtSimTorihiki.Columns.Add(DCTextMulti)

        '一覧表示用ビューを作成し、表示順に使用するカラムを取引番号に変更
        If dvDispSimTorihikiView IsNot Nothing Then
            dvDispSimTorihikiView.Dispose()
        End If
        'ブラウザ表示用ビュー
        dvDispSimTorihikiView = New DataView(dtSimTorihiki, "", "取引番号", DataViewRowState.CurrentRows)

        'マスタデータ作成
        g_objDataMng = New KakeiboExDataAccess.clsDataMng

        '口座ごとの残高計算クラスインスタンス生成
        g_objSumBalance = New clsSumBalance()
        ' Each account's balances are computed from its START_DATE, so the balance table is
        ' complete before any list is read. ReadXmlData, ReadAccessData and UpAllBalance repeat
        ' the same loop.
        g_objSumBalance.MakeBalanceTable()
        'マスタデータより
        For i As Int16 = 0 To CShort(g_objDataMng.KouzaMasterTable.Rows.Count - 1)
            'その時点の残高を計算する
            g_objSumBalance.UpBalance(g_objDataMng.KouzaMasterTable.Rows(i).Item("KOUZA_CODE"), CStr(g_objDataMng.KouzaMasterTable.Rows(i).Item("START_DATE")))
        Next

        intEditingRowIndex = -1

    End Sub

    ''' <summary>
    ''' 一覧データテーブル定義
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DefTorihikiDataTable()

    End Sub

    ''' <summary>
    '''  取引データ読込
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReadTorihikiData()

        Dim dateFrom As Date
        Dim dateTo As Date
        Dim drSimTorihiki As DataRow

        blnTorihikiReading = True

        ' The old list is dropped before the new read.
        dtSimTorihiki.Rows.Clear()

        'WHERE条件作成
        If strWhereDateFrom = "" Then
            ' A blank bound is widened to the full Date range, so the query needs no special case
            ' for a missing date.
            dateFrom = CDate("0001/1/1")
        Else
            dateFrom = CDate(strWhereDateFrom)
        End If

        If strWhereDateTo = "" Then
            dateTo = CDate("9999/12/31")
        Else
            dateTo = CDate(strWhereDateTo)
        End If

        '一覧削除
        dtSimTorihiki.Rows.Clear()

        '費目
        Dim objMasterItem As clsMasterScreenItem

        '費目マスタをローカル化
        Dim HimokuMaster As DataTable = (New DataView(g_objDataMng.HimokuMasterTable) With {
            .RowFilter = "USE_ONLY_KOUZA_CODE='" & strWhereKouzaCode & "' OR USE_ONLY_KOUZA_CODE = '' OR USE_ONLY_KOUZA_CODE IS NULL",
            .Sort = "SORT_NO"
        }).ToTable()

        ' SORT_NO is overwritten with the row's position in this filtered, sorted copy, which
        ' turns it into a 0-based index among the items allowed for the account. For example,
        ' SORT_NO values 10, 20, 35 become 0, 1, 2. ToTable made a separate table, so
        ' g_objDataMng.HimokuMasterTable keeps its values.
        For i As Integer = 0 To HimokuMaster.Rows.Count - 1
            HimokuMaster.Rows(i).Item("SORT_NO") = i
        Next

        ' seq numbers the rows 1, 2, 3... in read order and becomes each row's starting 表示順制御.
        Dim seq As Long = 1
        Dim himokuCode As String
        Dim inMulti As Boolean

        '2017.11 機能追加
        '２重ループを解消し下記に変更

        Dim col = From T In g_objDataMng.TorihikiTable
                  Join SB In g_objSumBalance.BalanceTable On T.Item("TORIHIKI_NO") Equals SB.Item("TORIHIKI_NO")
                  Join HM In HimokuMaster On SB.Field(Of String)("HIMOKU_CODE") Equals HM.Field(Of String)("HIMOKU_CODE")
                  Where (T.Item("DATA_KIND") = Me.strWhereDataKind Or Me.strWhereDataKind = "") And
                      (T.Item("KOUZA_CODE") = Me.strWhereKouzaCode Or Me.strWhereKouzaCode = "") And
                      T.Field(Of Date)("SHIHARAI_DATE") >= dateFrom And
                      T.Field(Of Date)("SHIHARAI_DATE") <= dateTo And
                      (T.Field(Of String)("DELETE_FLAG") = "0" Or
                      T.Field(Of String)("DELETE_FLAG") Is Nothing)
                  Order By T.Item("SHIHARAI_DATE"), T.Item("SEQ")
                  Select T, SB, HM

        '2017.11 機能追加
        objMasterItem = New clsMasterScreenItem
        ' The query uses inner joins, so a transaction is listed only when it has a balance row
        ' whose HIMOKU_CODE is among the allowed items. An empty data-kind or account filter
        ' matches everything. DELETE_FLAG "0" or null keeps a row. Results come in payment-date
        ' order, then SEQ order.
        For Each Trn In col

            drSimTorihiki = dtSimTorihiki.NewRow()
            drSimTorihiki("取引番号") = Trn.T.Item("TORIHIKI_NO")

            ' With one detail line the joined item name is shown directly. Otherwise the detail
            ' lines are read to decide 費目 and to build the multi-line text.
            If Trn.SB.Item("MEISAI_COUNT") = 1 Then
                drSimTorihiki("費目") = Trn.HM.Item("HIMOKU_NAME")
                drSimTorihiki("複数明細用テキスト") = ""
            Else

                ' Selects the non-deleted detail lines of this transaction, joined to the allowed
                ' items to get their names.
                Dim cols = From TM In g_objDataMng.TorihikiMeisaiTable
                           Join HM In HimokuMaster On TM.Field(Of String)("HIMOKU_CODE") Equals HM.Field(Of String)("HIMOKU_CODE")
                           Where TM.Field(Of String)("TORIHIKI_NO") = drSimTorihiki("取引番号") _
                           And (TM.Field(Of String)("DELETE_FLAG") Is Nothing Or TM.Field(Of String)("DELETE_FLAG") = "0")
                           Select TM, HM

                drSimTorihiki("複数明細用テキスト") = ""
                inMulti = False
                himokuCode = ""
                ' The first line's item goes into 費目; if a later line has a different HIMOKU_CODE,
                ' inMulti blanks 費目 after the loop. Each line adds "name:KINGAKU", joined by CRLF.
                ' Example: lines A 500 and A 300 give 費目 A and text "A:500", CRLF, "A:300". Lines
                ' A 500 and B 300 give an empty 費目.
                For Each Trn2 In cols
                    If himokuCode = "" Then
                        himokuCode = Trn2.TM.Item("HIMOKU_CODE")
                        drSimTorihiki("費目") = Trn2.HM.Item("HIMOKU_NAME")
                    ElseIf Not himokuCode = "" And
                        himokuCode <> Trn2.TM.Item("HIMOKU_CODE") Then
                        inMulti = True
                    End If

                    If drSimTorihiki("複数明細用テキスト") = "" Then
                        drSimTorihiki("複数明細用テキスト") = Trn2.HM.Item("HIMOKU_NAME") & ":" & Trn2.TM.Item("KINGAKU")
                    Else
                        drSimTorihiki("複数明細用テキスト") = drSimTorihiki("複数明細用テキスト") & vbCrLf & Trn2.HM.Item("HIMOKU_NAME") & ":" & Trn2.TM.Item("KINGAKU")
                    End If
                Next
                If inMulti Then
                    drSimTorihiki("費目") = ""
                End If

            End If
            ' Stored as zero-padded yyyy/MM/dd text, so the later string comparisons with >= and =
            ' follow date order.
            drSimTorihiki("支払日") = Format(Trn.T.Item("SHIHARAI_DATE"), "yyyy/MM/dd")
            ' Keeps only the first character of the localized weekday name.
            drSimTorihiki("曜日") = WeekdayName(Weekday(CDate(drSimTorihiki("支払日")), vbSunday), False, FirstDayOfWeek.Sunday).Substring(0, 1)
            ' データ種別 shows the name, while データ種別ソート番号 keeps the DATA_KIND code that
            ' SetTorihikiMeisai passes back as DataKindCode.
            drSimTorihiki("データ種別") = objMasterItem.GetDatakindName(Trn.T.Item("DATA_KIND"))
            drSimTorihiki("摘要") = Trn.T.Item("TEKIYOU")
            ' Amounts from the balance row are stored as text with thousands separators, so 1234
            ' becomes 1,234. The raw typed value goes to 金額入力値.
            drSimTorihiki("入金") = Format(CDec(Trn.SB.Item("IN_PAY")), "#,0.")
            drSimTorihiki("出金") = Format(CDec(Trn.SB.Item("OUT_PAY")), "#,0.")
            drSimTorihiki("金額入力値") = Trn.SB.Item("KINGAKU_INPUT_VALUE")
            drSimTorihiki("残高") = Format(CDec(Trn.SB.Item("BALANCE")), "#,0.")
            drSimTorihiki("明細数") = Trn.SB.Item("MEISAI_COUNT")
            ' Receives the renumbered SORT_NO, which is the item's position among the allowed
            ' items.
            drSimTorihiki("費目選択インデックス") = Trn.HM.Item("SORT_NO")
            drSimTorihiki("データ種別ソート番号") = Trn.T.Item("DATA_KIND")
            drSimTorihiki("費目タイプ") = Trn.HM.Item("TYPE")
            ' 順番 mirrors the source SEQ. SetSortCtrlNo, DeleteTorihiki and ProcTrans order
            ' same-day rows by it.
            drSimTorihiki("順番") = Trn.T.Item("SEQ")
            '2017.11 機能追加 表示順初期化
            drSimTorihiki(c_strSortEffcitive) = seq

            dtSimTorihiki.Rows.Add(drSimTorihiki)

            seq = seq + 1

            strProcMessage = "読み込み中（" & seq - 1 & "件）"
        Next

        ' The view is sorted by the numbers just assigned, so it shows rows in read order.
        dvDispSimTorihikiView.Sort = c_strSortEffcitive

        '初期値
        blnTorihikiReading = False

    End Sub

    ''' <summary>
    '''   取引データ更新（1行）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReloadOneTorihikiData(ByVal p_intIndex As Int64)

        ' Overwrites the list row at view position p_intIndex with the values held in
        ' TorihikiDetail, which the caller must set first.
        Dim drSimTorihiki As DataRow
        Dim decIn As Decimal = 0
        Dim decOut As Decimal = 0

        Dim intCount As Long
        Dim objMasterItem As New clsMasterScreenItem

        'データ種別の名称を取得
        drSimTorihiki = dvDispSimTorihikiView.Item(p_intIndex).Row

        'データ作成
        drSimTorihiki("取引番号") = objTorihikiDetail.TorihikiNo
        ' The date is copied as given, and the weekday is derived from it, so it must be text
        ' CDate can parse.
        drSimTorihiki("支払日") = objTorihikiDetail.ShiharaiDate
        drSimTorihiki("曜日") = WeekdayName(Weekday(CDate(drSimTorihiki("支払日")), vbSunday), False, FirstDayOfWeek.Sunday).Substring(0, 1)

        drSimTorihiki("データ種別") = objMasterItem.GetDatakindName(objTorihikiDetail.DataKindCode)

        ' 費目 is set here, and the loop further down sets it again and decides the final value.
        If objTorihikiDetail.TorihikiMeisaiView.Count = 1 Then
            '明細１件の場合は表示する
            drSimTorihiki("費目") = objTorihikiDetail.TorihikiMeisaiView.Item(0).Item("費目")
        Else
            '複数明細はブランク
            drSimTorihiki("費目") = ""
        End If

        drSimTorihiki("摘要") = objTorihikiDetail.Tekiyou

        '入出金額取得
        For intCount = 0 To objTorihikiDetail.TorihikiMeisaiView.Count - 1
            If Not IsDBNull(objTorihikiDetail.TorihikiMeisaiView.Item(CInt(intCount)).Item("入金")) Then
                decIn = decIn + CDec(objTorihikiDetail.TorihikiMeisaiView.Item(CInt(intCount)).Item("入金"))
            End If
            If Not IsDBNull(objTorihikiDetail.TorihikiMeisaiView.Item(CInt(intCount)).Item("出金")) Then
                decOut = decOut + CDec(objTorihikiDetail.TorihikiMeisaiView.Item(CInt(intCount)).Item("出金"))
            End If
        Next

        drSimTorihiki("入金") = Format(decIn, "#,0.")
        drSimTorihiki("出金") = Format(decOut, "#,0.")
        ' 残高 depends on other rows, so it is cleared here. UpBalance fills it once the balance
        ' table has been recomputed.
        drSimTorihiki("残高") = DBNull.Value

        ' 金額入力値, 費目選択インデックス and 費目タイプ are copied only for a single-line transaction. With several
        ' lines the row keeps its previous values for these columns.
        If objTorihikiDetail.TorihikiMeisaiView.Count = 1 Then
            drSimTorihiki("金額入力値") = objTorihikiDetail.TorihikiMeisaiView.Item(0).Item("金額入力値")
        End If
        drSimTorihiki("明細数") = objTorihikiDetail.TorihikiMeisaiView.Count
        If objTorihikiDetail.TorihikiMeisaiView.Count = 1 Then
            drSimTorihiki("費目選択インデックス") = objTorihikiDetail.TorihikiMeisaiView.Item(0).Item("費目選択インデックス")
        End If
        drSimTorihiki("データ種別ソート番号") = objTorihikiDetail.DataKindCode
        If objTorihikiDetail.TorihikiMeisaiView.Count = 1 Then
            drSimTorihiki("費目タイプ") = objTorihikiDetail.TorihikiMeisaiView.Item(0).Item("費目タイプ")
        End If

        ' The row's 表示順制御 is cleared below. A cleared row sorts before the numbered rows until
        ' SetSortCtrlNo runs, and ProcTrans relies on this when it appends rows one after another.
        drSimTorihiki("順番") = objTorihikiDetail.Seq

        '表示順制御フラグクリア
        drSimTorihiki(c_strSortEffcitive) = DBNull.Value

        '複数明細時の費目欄設定
        Dim Himoku_Code As String = ""
        Dim inMultiMeisai As Boolean = False
        Dim txtView As Object
        drSimTorihiki("複数明細用テキスト") = ""

        ' Same rule as ReadTorihikiData: the first line's item goes to 費目, and a later line with
        ' another 費目コード blanks it. Each line's text shows 入金 if positive, else 出金 if positive,
        ' else 0; 出金 wins when both are positive. A line with 出金 800 gives "name:800".
        For Each rowME In objTorihikiDetail.TorihikiMeisaiView
            If Himoku_Code = "" Then
                Himoku_Code = rowME.Item("費目コード")
                drSimTorihiki("費目") = rowME.Item("費目")
            Else
                If Not Himoku_Code = "" And Himoku_Code <> rowME.Item("費目コード") Then
                    inMultiMeisai = True
                End If
            End If

            txtView = 0
            If Not IsDBNull(rowME.Item("入金")) Then
                If rowME.Item("入金") > 0 Then
                    txtView = Format(CDec(rowME.Item("入金")), "#,0.")
                End If
            End If
            If Not IsDBNull(rowME.Item("出金")) Then
                If rowME.Item("出金") > 0 Then
                    txtView = Format(CDec(rowME.Item("出金")), "#,0.")
                End If
            End If

            If drSimTorihiki("複数明細用テキスト") = "" Then
                drSimTorihiki("複数明細用テキスト") = rowME.Item("費目") & ":" & txtView
            Else
                drSimTorihiki("複数明細用テキスト") = drSimTorihiki("複数明細用テキスト") & vbCrLf & rowME.Item("費目") & ":" & txtView
            End If

        Next

        If inMultiMeisai Then
            drSimTorihiki("費目") = ""
        End If

    End Sub

    ''' <summary>
    '''   取引データ更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpTorihikiData()
        ' The detail is saved first; the balance steps below then work from the saved transaction.
        objTorihikiDetail.UpTorihikiData()

        '新規の場合、残高テーブルに行がない場合はAddする
        If g_objSumBalance.BalanceTable.Rows.Find(objTorihikiDetail.TorihikiNo) Is Nothing Then
            g_objSumBalance.AddRow(objTorihikiDetail.TorihikiNo)
        End If

        'より早い取引日付を残高計算に渡す
        Dim strMinDate As String
        ' Recomputing from the earlier of the old and new dates covers every row between them,
        ' whether the date moved forward or back. The dates are compared as strings, so both must
        ' use the same zero-padded form. A blank old date, as for a new or copied transaction,
        ' falls back to the new date.
        If objTorihikiDetail.BeforeUpShiharaiDate = "" Then
            strMinDate = objTorihikiDetail.ShiharaiDate
        Else
            If objTorihikiDetail.BeforeUpShiharaiDate < objTorihikiDetail.ShiharaiDate Then
                strMinDate = objTorihikiDetail.BeforeUpShiharaiDate
            Else
                strMinDate = objTorihikiDetail.ShiharaiDate
            End If
        End If
        ' Only the detail's own account is recomputed here.
        g_objSumBalance.UpBalance(objTorihikiDetail.KouzaCode, strMinDate)

        '明細数を更新
        ' The row is found by its number (the list row may be in its edit, so not by Select).
        dtSimTorihiki.Rows.Cast(Of DataRow).First(Function(r) r.Item("取引番号").Equals(objTorihikiDetail.TorihikiNo)).Item("明細数") = objTorihikiDetail.TorihikiMeisaiView.Count
    End Sub

    ''' <summary>
    '''   残高更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpBalance()

        ' Copies balances from the balance table into 残高 for list rows on or after the earliest
        ' affected date. An empty list is left untouched.
        If dtSimTorihiki.Rows.Count <> 0 Then

            'より早い取引日付を残高計算
            Dim strMinDate As String
            ' Without a current detail, the smallest 支払日 in the list is used, compared as text, so
            ' the whole list is refreshed.
            If objTorihikiDetail Is Nothing Then
                '戻るボタン
                strMinDate = dtSimTorihiki.Compute("Min(支払日)", "")
            Else
                If objTorihikiDetail.BeforeUpShiharaiDate = "" Then
                    '取引コピー
                    strMinDate = objTorihikiDetail.ShiharaiDate
                Else
                    If objTorihikiDetail.BeforeUpShiharaiDate < objTorihikiDetail.ShiharaiDate Then
                        strMinDate = objTorihikiDetail.BeforeUpShiharaiDate
                    Else
                        strMinDate = objTorihikiDetail.ShiharaiDate
                    End If
                End If
            End If

            '2017.11 機能追加
            Dim col = From ST In dtSimTorihiki
            Join SUMB In g_objSumBalance.BalanceTable
            On ST.Field(Of String)("取引番号") Equals SUMB.Field(Of String)("TORIHIKI_NO")
            Where ST.Field(Of String)("支払日") >= strMinDate
            Select ST, SUMB

            ' A list row is updated only when its 取引番号 has a matching balance row.
            For Each Row In col
                Row.ST("残高") = Format(CDec(Row.SUMB("BALANCE")), "#,0.")
            Next

        End If
    End Sub

    ''' <summary>
    '''  取引追加
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddTorihiki()
        'データ作成
        Dim dr As DataRow = dtSimTorihiki.NewRow()
        ' Appends a blank row for a new entry. 取引番号 stays null, which is how DeleteTorihiki and
        ' SetTorihikiMeisai recognise this row. The first data kind in DataKindTable is
        ' preselected.
        Dim objMasterItem As New clsMasterScreenItem
        dr("データ種別") = objMasterItem.DataKindTable.Rows(0)("DATA_KIND_NAME")
        ' The data-kind code is preset to 1 and the item index to 0, the first allowed item.
        dr("データ種別ソート番号") = 1
        dr("費目選択インデックス") = 0
        ' Integer.MaxValue places the new row after all numbered rows in the view sorted by 表示順制御.
        dr(c_strSortEffcitive) = Integer.MaxValue
        dtSimTorihiki.Rows.Add(dr)

    End Sub

    ''' <summary>
    '''  取引削除
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteTorihiki(ByVal p_intIndex As Integer)
        ' Removes the row at view position p_intIndex. EditingRowIndex is reset first because
        ' removing a row shifts the positions in the view. For a saved transaction the source rows
        ' are flagged as deleted, and the account's balances and that day's order are recomputed.
        Dim strTorihikiNo As String
        Dim strShiharaiDate As String
        Dim deleteRow As DataRow

        'クラス参照ずれ回避
        intEditingRowIndex = -1
        ' A null 取引番号 marks the blank row from AddTorihiki. That row exists only in the list, so
        ' removing it from the list is all that is needed.
        If IsDBNull(dvDispSimTorihikiView.Item(p_intIndex).Item("取引番号")) Then
            '追加時空行の削除
            dtSimTorihiki.Rows.Remove(dtSimTorihiki.Select("取引番号 IS NULL")(0))
        Else
            strTorihikiNo = dvDispSimTorihikiView.Item(p_intIndex).Item("取引番号")
            strShiharaiDate = dvDispSimTorihikiView.Item(p_intIndex).Item("支払日")

            '一覧表示対象データ削除
            Dim delRows = From ST In dtSimTorihiki
                          Where ST.Field(Of String)("取引番号") = strTorihikiNo
            ' The empty loop leaves deleteRow on the last row with that number, and that row is
            ' removed next.
            For Each deleteRow In delRows
            Next
            If deleteRow IsNot Nothing Then
                dtSimTorihiki.Rows.Remove(deleteRow)
            End If

            '参照ずれが起きる
            '一覧表示元データ削除

            '2017.11 機能追加
            Dim cols = From T In g_objDataMng.TorihikiTable
                       Join TM In g_objDataMng.TorihikiMeisaiTable
                       On T.Field(Of String)("TORIHIKI_NO") Equals TM.Field(Of String)("TORIHIKI_NO")
                       Where T.Field(Of String)("TORIHIKI_NO") = strTorihikiNo

            '削除フラグ更新
            For Each row In cols
                ' Header and detail rows get DELETE_FLAG "1" instead of being removed.
                ' ReadTorihikiData and MoveSeq filter these rows out, and CheckMod counts them as
                ' modified.
                row.T("DELETE_FLAG") = "1"
                row.TM("DELETE_FLAG") = "1"
            Next

            '残高更新
            g_objSumBalance.UpBalance(strWhereKouzaCode, strShiharaiDate)


            ' Balances of the shown account are recomputed from the deleted row's date, then
            ' copied to list rows on or after that date.
            Dim rows = From ST In dtSimTorihiki
            Join SUMB In g_objSumBalance.BalanceTable
            On ST.Field(Of String)("取引番号") Equals SUMB.Field(Of String)("TORIHIKI_NO")
            Where ST.Field(Of String)("支払日") >= strShiharaiDate
            Select ST, SUMB

            For Each row In rows
                row.ST("残高") = Format(CDec(row.SUMB("BALANCE")), "#,0.")
            Next

            Dim col2 = From ST In dtSimTorihiki
                       Join T In g_objDataMng.TorihikiTable
                       On ST.Field(Of String)("取引番号") Equals T.Field(Of String)("TORIHIKI_NO")
                       Where ST.Field(Of String)("支払日") = strShiharaiDate
                       Order By ST.Field(Of Int32)("順番") Ascending
                       Select ST, T

            ' The rows left on the deleted date are renumbered 1..n in their old 順番 order, in both
            ' the list and TorihikiTable, which closes the gap: 1, 3, 4 become 1, 2, 3. Only rows
            ' present in the list take part in this renumbering.
            Dim seq As Integer = 1
            For Each row In col2
                row.ST("順番") = seq
                row.T("SEQ") = seq '元データの順番書き換え
                seq += 1
            Next

        End If

    End Sub

    ''' <summary>
    '''  処理実行
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ProcTrans(ByVal p_objTrans As clsTrans) As Int16

        ' Returns 10 and changes nothing when ExeTranFlag is False. Otherwise it registers the
        ' From and To transactions, updates the balances and the list, and returns 0.
        If p_objTrans.ExeTranFlag = True Then

            '処理可能の場合
            '更新
            '新規の場合、残高テーブルに行がない場合はAddする
            If g_objSumBalance.BalanceTable.Rows.Find(p_objTrans.TorihikiDetailTrnFrom.TorihikiNo) Is Nothing Then
                g_objSumBalance.AddRow(p_objTrans.TorihikiDetailTrnFrom.TorihikiNo)
            End If
            If g_objSumBalance.BalanceTable.Rows.Find(p_objTrans.TorihikiDetailTrnTo.TorihikiNo) Is Nothing Then
                g_objSumBalance.AddRow(p_objTrans.TorihikiDetailTrnTo.TorihikiNo)
            End If

            'より早い取引日付を残高計算に渡す
            g_objSumBalance.UpBalance(p_objTrans.TorihikiDetailTrnFrom.KouzaCode, p_objTrans.TorihikiDetailTrnFrom.ShiharaiDate)
            g_objSumBalance.UpBalance(p_objTrans.TorihikiDetailTrnTo.KouzaCode, p_objTrans.TorihikiDetailTrnTo.ShiharaiDate)

            'リロード
            'Fromの口座コードチェック
            If p_objTrans.TorihikiDetailTrnFrom.KouzaCode = strWhereKouzaCode Then
                objTorihikiDetail = p_objTrans.TorihikiDetailTrnFrom
                ' The appended row gets Integer.MaxValue, so it is the last row in the view and
                ' ReloadOneTorihikiData can fill it by Count - 1. Reloading clears its 表示順制御 to
                ' DBNull, which sorts before numbered rows, so the To side's new row is again the
                ' last one.
                dtSimTorihiki.Rows.Add(dtSimTorihiki.NewRow())
                dtSimTorihiki.Rows(dtSimTorihiki.Rows.Count - 1).Item(c_strSortEffcitive) = Integer.MaxValue
                ReloadOneTorihikiData(dvDispSimTorihikiView.Count - 1)
            End If

            'Toの口座コードチェック
            If p_objTrans.TorihikiDetailTrnTo.KouzaCode = strWhereKouzaCode Then
                objTorihikiDetail = p_objTrans.TorihikiDetailTrnTo
                dtSimTorihiki.Rows.Add(dtSimTorihiki.NewRow())
                dtSimTorihiki.Rows(dtSimTorihiki.Rows.Count - 1).Item(c_strSortEffcitive) = Integer.MaxValue
                ReloadOneTorihikiData(dvDispSimTorihikiView.Count - 1)
            End If

            ' The shown account is recomputed from the From date, and 残高 is refreshed on list rows
            ' from that date on.
            g_objSumBalance.UpBalance(strWhereKouzaCode, p_objTrans.TorihikiDetailTrnFrom.ShiharaiDate)

            '2017.11 機能追加
            Dim rows = From ST In dtSimTorihiki
            Join SUMB In g_objSumBalance.BalanceTable
            On ST.Field(Of String)("取引番号") Equals SUMB.Field(Of String)("TORIHIKI_NO")
            Where ST.Field(Of String)("支払日") >= p_objTrans.TorihikiDetailTrnFrom.ShiharaiDate
            Select ST, SUMB

            For Each row In rows
                row.ST("残高") = Format(CDec(row.SUMB("BALANCE")), "#,0.")
            Next

            ' Rows on the From date are renumbered 1..n by 順番 in both the list and TorihikiTable.
            ' SetSortCtrlNo then rebuilds the display order, which also numbers the reloaded rows
            ' again.
            Dim seq As Long = 1

            Dim cols = From ST In dtSimTorihiki
            Join T In g_objDataMng.TorihikiTable
            On ST.Field(Of String)("取引番号") Equals T.Field(Of String)("TORIHIKI_NO")
            Where ST.Field(Of String)("支払日") = p_objTrans.TorihikiDetailTrnFrom.ShiharaiDate
            Order By ST.Field(Of Int32)("順番") Ascending
            Select ST, T

            For Each row In cols
                row.ST("順番") = seq
                row.T("SEQ") = seq '元データの順番書き換え
                seq += 1
            Next

            SetSortCtrlNo()

            Return 0
        Else
            '処理不可の場合
            Return 10

        End If

    End Function

    ''' <summary>
    ''' 表示順制御
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetSortCtrlNo()
        ' Renumbers 表示順制御 1, 2, 3... over every list row, ordered by 支払日 text and then by 順番. This
        ' also numbers rows whose value was cleared by a reload.
        Dim leftNo As Long = 1

        '2017.11 機能追加
        Dim rows = From ST In dtSimTorihiki
                   Order By ST.Item("支払日"), ST.Item("順番")
                   Select ST

        For Each row In rows
            row.Item(c_strSortEffcitive) = leftNo
            leftNo = leftNo + 1
        Next

    End Sub
    ''' <summary>
    ''' 表示順ソート順変更
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MoveSeq(ByVal p_intIndex As Int32, ByVal p_strUpDown As String)
        ' Moves the transaction at view position p_intIndex within its payment date. "TOP" makes
        ' it first, "UP" swaps its SEQ with the next higher SEQ, and "DOWN" swaps it with the next
        ' lower one. Any other value moves nothing, but still renumbers SEQ and refreshes
        ' balances.
        Dim row As DataRowView
        Dim rowselect As DataRowView
        Dim intIndex As Int32
        Dim dv As DataView
        Dim strSrcTorihikiNo As String
        Dim rowA() As DataRow
        Dim seqA As Int32

        '変更開始順番
        Dim strSaveSeqNo As String(,) = New String(1, 0) {}

        '移動元行の取引番号を保存
        intIndex = NzInt(dvDispSimTorihikiView(p_intIndex).Item("順番"))
        ' strSaveSeqNo is a 2-by-n table: row 0 holds transaction numbers and row 1 their new SEQ.
        ' It starts with one column and grows with ReDim Preserve, which can resize only the last
        ' dimension.
        strSrcTorihikiNo = dvDispSimTorihikiView(p_intIndex).Item("取引番号")

        '移動対象データを抽出し、順番フィールドを開始からの連番で設定する
        dv = New DataView(g_objDataMng.TorihikiTable)
        ' Selects the same-day, non-deleted transactions of the shown account, regardless of the
        ' data-kind filter, so rows the list hides still count. The date is embedded as a #
        ' literal taken from the list's yyyy/MM/dd text.
        dv.RowFilter = "KOUZA_CODE='" & strWhereKouzaCode & "' AND " _
                    & "SHIHARAI_DATE=#" & dvDispSimTorihikiView.Item(p_intIndex).Item("支払日") & "# AND " _
                    & "(DELETE_FLAG IS NULL OR " _
                    & "DELETE_FLAG = '0')"

        dv.Sort = "SEQ"
        ' SEQ is first rewritten to 1..n in its current order, so gaps or duplicates cannot affect
        ' the move. intIndex becomes the moved row's new SEQ.
        For i As Integer = 0 To dv.Count - 1
            dv.Item(i).Item("SEQ") = i + 1
            If strSrcTorihikiNo = dv.Item(i).Item("TORIHIKI_NO") Then
                intIndex = CInt(dv.Item(i).Item("SEQ"))
            End If
        Next

        ' Moves that would change nothing end here: a single row, "UP" on the row with the highest
        ' SEQ, and "DOWN" or "TOP" on SEQ 1.
        If dv.Count <= 1 Or (p_strUpDown = "UP" And dv.Count = intIndex) Or (p_strUpDown = "DOWN" And intIndex = 1) Or (p_strUpDown = "TOP" And intIndex = 1) Then
            '件数が1件
            '一番上のデータの上移動
            '一番下のデータの下移動
            Exit Sub
        End If

        '2017.11 機能追加
        Select Case p_strUpDown
            ' For TOP, rows before the moved one shift down by one and the moved row takes 1,
            ' while rows after it keep their SEQ. Example: with SEQ 1, 2, 3, 4, moving the third
            ' row gives 2, 3, 1, 4.
            Case "TOP"
                For i As Integer = 0 To dv.Count - 1
                    If dv.Item(i).Item("TORIHIKI_NO") = strSrcTorihikiNo Then
                        ReDim Preserve strSaveSeqNo(1, i)
                        strSaveSeqNo(0, i) = dv.Item(i).Item("TORIHIKI_NO")
                        strSaveSeqNo(1, i) = 1
                        Exit For
                    Else
                        ReDim Preserve strSaveSeqNo(1, i)
                        strSaveSeqNo(0, i) = dv.Item(i).Item("TORIHIKI_NO")
                        strSaveSeqNo(1, i) = i + 1 + 1
                    End If
                Next

                For i As Integer = 0 To strSaveSeqNo.GetLength(1) - 1
                    ' A same-day row hidden by the data-kind filter is not in the list; only its SEQ changes.
                    rowA = dtSimTorihiki.Select("取引番号='" & strSaveSeqNo(0, i) & "'")
                    If rowA.Length > 0 Then
                        rowA(0).Item("順番") = strSaveSeqNo(1, i)
                    End If
                    ' The source SEQ is written for every row collected above, each found by its
                    ' number.
                    g_objDataMng.TorihikiTable.Select("TORIHIKI_NO='" & strSaveSeqNo(0, i) & "'")(0).Item("SEQ") = strSaveSeqNo(1, i)
                Next

            ' UP and DOWN swap SEQ with the neighbour at i+1 or i-1 in SEQ order, and the early
            ' exit guarantees that neighbour exists. Exit For is needed because changing SEQ
            ' reorders this SEQ-sorted view.
            Case "UP", "DOWN"
                For i As Integer = 0 To dv.Count - 1
                    If dv.Item(i).Item("TORIHIKI_NO") = strSrcTorihikiNo Then
                        If p_strUpDown = "UP" Then
                            '選択行の１つ上の順番に選択行を入れ、１つ上の行の順番に今まで選択行の順番をセットする
                            row = dv.Item(i)
                            rowselect = dv.Item(i + 1)
                            seqA = row.Item("SEQ")
                            row.Item("SEQ") = rowselect.Item("SEQ")
                            rowselect.Item("SEQ") = seqA
                            Exit For
                        ElseIf p_strUpDown = "DOWN" Then
                            '選択行の１つ下の順番に選択行を入れ、１つ下の行の順番に今まで選択行の順番をセットする
                            row = dv.Item(i)
                            rowselect = dv.Item(i - 1)
                            seqA = row.Item("SEQ")
                            row.Item("SEQ") = rowselect.Item("SEQ")
                            rowselect.Item("SEQ") = seqA
                            Exit For
                        End If
                    End If
                Next

                ' The moved row is always in the list, since it was picked there. The neighbour
                ' may be hidden by the data-kind filter, hence the length check.
                rowA = dtSimTorihiki.Select("取引番号='" & row("TORIHIKI_NO") & "'")
                rowA(0)("順番") = row.Item("SEQ")

                rowA = dtSimTorihiki.Select("取引番号='" & rowselect("TORIHIKI_NO") & "'")
                If rowA.Length > 0 Then
                    rowA(0)("順番") = rowselect.Item("SEQ")
                End If

        End Select

        '残高更新
        g_objSumBalance.UpBalance(strWhereKouzaCode, dvDispSimTorihikiView(p_intIndex).Item("支払日"))

        '2017.11 機能追加
        Dim rows = From ST In dtSimTorihiki
                   Join SUMB In g_objSumBalance.BalanceTable
                   On ST.Field(Of String)("取引番号") Equals SUMB.Field(Of String)("TORIHIKI_NO")
                   Where ST.Field(Of String)("支払日") = dvDispSimTorihikiView(p_intIndex).Item("支払日")
                   Select ST, SUMB

        ' Balances are recomputed from the moved row's date, and 残高 is refreshed on list rows of
        ' that date.
        For Each balRow In rows
            balRow.ST("残高") = Format(CDec(balRow.SUMB("BALANCE")), "#,0.")
        Next

        ' Rebuilds the display order from the changed 順番 values.
        SetSortCtrlNo()

    End Sub

    ''' <summary>
    '''   金額計算
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CalcKingaku(ByVal p_InputValue As Object) As Int16

        ' Sets the edited row's amount from p_InputValue. 費目タイプ "1" or "3" writes 出金 and "2" or
        ' "4" writes 入金. Any other type leaves the row unchanged and returns 0. Invalid input
        ' shows a message and returns 1.
        Dim strInOrOut As String

        If dvDispSimTorihikiView(intEditingRowIndex).Item("費目タイプ") = "1" Or dvDispSimTorihikiView(intEditingRowIndex).Item("費目タイプ") = "3" Then
            '出金
            strInOrOut = "出金"
        ElseIf dvDispSimTorihikiView(intEditingRowIndex).Item("費目タイプ") = "2" Or dvDispSimTorihikiView(intEditingRowIndex).Item("費目タイプ") = "4" Then
            '入金
            strInOrOut = "入金"
        Else
            Exit Function
        End If

        '金額欄ブランクのアンドゥ等があるので、空の場合はゼロとする
        If IsDBNull(p_InputValue) Then
            p_InputValue = 0

        Else
            If p_InputValue = "" Then
                p_InputValue = 0
            End If

            '金額又は計算式の右辺を金額としてセットする
            '半角変換
            p_InputValue = StrConv(p_InputValue, VbStrConv.Narrow)
        End If
        ' A plain number is stored formatted in the amount column; full-width １２３４ is narrowed to
        ' 1234 and shown as 1,234. 金額入力値 keeps the input itself.
        If IsNumeric(p_InputValue) Then
            '金額の場合、入力された額を金額としてセットする
            dvDispSimTorihikiView.Item(intEditingRowIndex).Item(strInOrOut) = Format(CDec(p_InputValue), "#,0.")
            dvDispSimTorihikiView.Item(intEditingRowIndex).Item("金額入力値") = p_InputValue

        ElseIf Left(p_InputValue, 1) = "=" Then
            ' The text after "=" is evaluated by clsCalc, and 金額入力値 keeps the whole formula
            ' including the "=".
            Dim objCalc As New clsCalc(p_InputValue.ToString.Substring(1))

            'エラーでない時その値を、エラーの時エラーメッセージを返す
            If Not objCalc.ErrorFlag Then
                dvDispSimTorihikiView.Item(intEditingRowIndex).Item(strInOrOut) = Format(objCalc.Result, "#,0.")
                dvDispSimTorihikiView.Item(intEditingRowIndex).Item("金額入力値") = p_InputValue
            Else
                MsgBox(objCalc.ErrorMessage, MsgBoxStyle.Information, "エラー")
                Return 1
            End If
        Else
            MsgBox("金額または=で始まる計算式を入力してください。", MsgBoxStyle.Information, "エラー")
            Return 1
        End If

        Return 0

    End Function

    '2017.09 バグ修正(1/2)
    ''' <summary>
    ''' 入力チェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckValue() As Boolean

        ' Returns True on error, with ErrMessage set. It first rebuilds TorihikiDetail from the
        ' editing row, then checks the header, then checks each detail line by pointing the
        ' detail's EditingRowIndex at it, stopping at the first failure.
        SetTorihikiMeisai(False)

        If objTorihikiDetail.CheckTorihikiValue(True) Then
            strErrMessage = objTorihikiDetail.ErrorMessage
            Return True
        Else
            '複数明細チェック
            For i As Long = 0 To objTorihikiDetail.TorihikiMeisaiView.Count - 1
                objTorihikiDetail.EditingRowIndex = CInt(i)
                If objTorihikiDetail.CheckTorihikiMeisaiValue() Then
                    strErrMessage = objTorihikiDetail.ErrorMessage
                    Return True
                End If
            Next
            ' On success the detail's SEQ, number, date and weekday are written back into the
            ' editing list row.
            dvDispSimTorihikiView(intEditingRowIndex).Item("順番") = objTorihikiDetail.Seq
            dvDispSimTorihikiView(intEditingRowIndex).Item("取引番号") = objTorihikiDetail.TorihikiNo
            dvDispSimTorihikiView(intEditingRowIndex).Item("支払日") = objTorihikiDetail.ShiharaiDate
            dvDispSimTorihikiView(intEditingRowIndex).Item("曜日") = WeekdayName(Weekday(CDate(objTorihikiDetail.ShiharaiDate), vbSunday), False, FirstDayOfWeek.Sunday).Substring(0, 1)
            Return False
        End If
    End Function

    '2017.11 機能追加の為いったん戻し
    '2017.09 バグ修正(1/2)
    ''' <summary>
    ''' 取引詳細データセット
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetTorihikiMeisai(ByVal p_blnTorihikiCopy As Boolean)

        ' Builds TorihikiDetail from the list row at EditingRowIndex. A blank row (null 取引番号)
        ' becomes a new transaction with one detail line filled from the list; p_blnTorihikiCopy
        ' has no effect in that case.
        If IsDBNull(dvDispSimTorihikiView.Item(intEditingRowIndex).Item("取引番号")) Then
            objTorihikiDetail = New clsTorihikiDetail
            objTorihikiDetail.AddMeisai()
            objTorihikiDetail.KouzaCode = strWhereKouzaCode
            objTorihikiDetail.ShiharaiDate = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("支払日")
            objTorihikiDetail.DataKindCode = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("データ種別ソート番号")
            objTorihikiDetail.Tekiyou = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("摘要")

            '明細のレイアウト項目
            objTorihikiDetail.TorihikiMeisaiView(0).Item("費目") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("費目")
            '摘要はヘッドのみで行っていない（2017/10/09）
            objTorihikiDetail.TorihikiMeisaiView(0).Item("摘要") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("摘要")
            objTorihikiDetail.TorihikiMeisaiView(0).Item("入金") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("入金")
            objTorihikiDetail.TorihikiMeisaiView(0).Item("出金") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("出金")
            objTorihikiDetail.TorihikiMeisaiView(0).Item("金額入力値") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("金額入力値")
            objTorihikiDetail.TorihikiMeisaiView(0).Item("費目選択インデックス") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("費目選択インデックス")
            objTorihikiDetail.TorihikiMeisaiView(0).Item("費目タイプ") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("費目タイプ")

            '見えない項目
            objTorihikiDetail.TorihikiMeisaiView(0).Item("順番") = 0
            ' The new line has 順番 0, no 明細番号, and the flag "N".
            objTorihikiDetail.TorihikiMeisaiView(0).Item("明細番号") = DBNull.Value
            objTorihikiDetail.TorihikiMeisaiView(0).Item("新規変更削除フラグ") = "N"

        Else
            ' An existing transaction is read with its detail lines, and its header fields are
            ' then taken from the list row. For a copy, the date is left blank.
            objTorihikiDetail = New clsTorihikiDetail
            objTorihikiDetail.Mode = "1"
            objTorihikiDetail.ReadMeisaiData(dvDispSimTorihikiView.Item(intEditingRowIndex).Item("取引番号"), "", "", "", "", "")

            '取引ヘッダレイアウト項目
            objTorihikiDetail.KouzaCode = strWhereKouzaCode
            If p_blnTorihikiCopy Then
                objTorihikiDetail.ShiharaiDate = ""
            Else
                objTorihikiDetail.ShiharaiDate = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("支払日")
            End If
            ' データ種別ソート番号 carries the DATA_KIND code, not the shown name.
            objTorihikiDetail.DataKindCode = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("データ種別ソート番号")
            objTorihikiDetail.Tekiyou = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("摘要")

            '明細が１件の場合、一覧の情報を転記
            If dvDispSimTorihikiView.Item(intEditingRowIndex).Item("明細数") = 1 Then
                If strShiharaidateBef = objTorihikiDetail.TorihikiMeisaiView(0).Item("取引日付") Then
                    objTorihikiDetail.TorihikiMeisaiView(0).Item("取引日付") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("支払日")
                End If

                '明細のレイアウト項目
                objTorihikiDetail.TorihikiMeisaiView(0).Item("費目") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("費目")
                '摘要はヘッドのみで行っていない（2017/10/09）
                objTorihikiDetail.TorihikiMeisaiView(0).Item("摘要") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("摘要")
                objTorihikiDetail.TorihikiMeisaiView(0).Item("入金") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("入金")
                objTorihikiDetail.TorihikiMeisaiView(0).Item("出金") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("出金")
                objTorihikiDetail.TorihikiMeisaiView(0).Item("金額入力値") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("金額入力値")
                objTorihikiDetail.TorihikiMeisaiView(0).Item("費目選択インデックス") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("費目選択インデックス")
                objTorihikiDetail.TorihikiMeisaiView(0).Item("費目タイプ") = dvDispSimTorihikiView.Item(intEditingRowIndex).Item("費目タイプ")
            End If

            '見えない項目
            objTorihikiDetail.TorihikiMeisaiView(0).Item("新規変更削除フラグ") = "U"

            ' A copy drops the transaction number, SEQ, and each line's number and date, and flags
            ' every line "N" like a new entry.
            If p_blnTorihikiCopy Then
                objTorihikiDetail.TorihikiNo = ""
                objTorihikiDetail.Seq = 0
                For i As Integer = 0 To objTorihikiDetail.TorihikiMeisaiView.Count - 1
                    objTorihikiDetail.TorihikiMeisaiView(i).Item("取引番号") = ""
                    objTorihikiDetail.TorihikiMeisaiView(i).Item("取引日付") = ""
                    objTorihikiDetail.TorihikiMeisaiView(i).Item("新規変更削除フラグ") = "N"
                Next
            End If

        End If
    End Sub

    ''' <summary>
    '''  Iniファイル読込
    ''' </summary>
    ''' <param name="p_strFilePath"></param>
    ''' <param name="p_strKoumoku"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadIni(ByVal p_strFilePath As String, ByVal p_strKoumoku As String) As String

        'iniファイルが存在しない場合はブランク
        If Not System.IO.File.Exists(p_strFilePath) Then
            ' Returns an empty string when the file is missing or the key is not found.
            Return ""
        End If

        Dim strBuff As String

        'ファイル読込(ShiftJIS)
        Dim objStreamReader As New System.IO.StreamReader(p_strFilePath, System.Text.Encoding.GetEncoding("Shift_JIS"))
        ' The whole file is read as Shift_JIS and then scanned line by line.
        strBuff = objStreamReader.ReadToEnd()
        objStreamReader.Close()

        'strBuffを1行ずつ読込む
        Dim objStringReader As New System.IO.StringReader(strBuff)
        '１行読込
        Dim strLine As String = objStringReader.ReadLine()
        Do While strLine IsNot Nothing
            'イコール前を抽出し、項目がヒットしたらそれ以降を返す
            Dim strkomoku() As String = strLine.Split("="c)
            ' Keys must match exactly, including case and spaces, and the first matching line
            ' wins. The value is the text between the first and second "=": for example,
            ' "LogWrite=ON" returns "ON".
            If strkomoku(0) = p_strKoumoku Then
                Return strkomoku(1)
            End If
            strLine = objStringReader.ReadLine()
        Loop
        Return ""

    End Function

    ''' <summary>
    '''   XMLファイル読込
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReadXmlData(ByVal p_strXmlPath As String)

        'XMLファイルパス
        strXmlPath = p_strXmlPath

        'データマネージャ作成
        g_objDataMng = New KakeiboExDataAccess.clsDataMng

        'XMLファイル読込
        g_objDataMng.ReadData(p_strXmlPath)

        '口座ごとの残高計算クラスインスタンス生成
        g_objSumBalance = New clsSumBalance()
        ' A fresh data manager is loaded and the balance object is rebuilt from every account's
        ' START_DATE. The list is not reread here; ReadTorihikiData refills it.
        g_objSumBalance.MakeBalanceTable()
        'マスタデータより
        For i As Int16 = 0 To CShort(g_objDataMng.KouzaMasterTable.Rows.Count - 1)
            'その時点の残高を計算する
            g_objSumBalance.UpBalance(g_objDataMng.KouzaMasterTable.Rows(i).Item("KOUZA_CODE"), CStr(g_objDataMng.KouzaMasterTable.Rows(i).Item("START_DATE")))
        Next

    End Sub

    ''' <summary>
    '''   Accdbファイル読込
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReadAccessData(ByVal p_strAccessPath As String)

        'XMLファイルパスクリア
        strXmlPath = ""

        'データマネージャ作成
        g_objDataMng = New KakeiboExDataAccess.clsDataMng
        ' The Access reader loads the data, and each table is copied with DataTable.Copy into a
        ' new data manager. XmlPath was cleared above because this source is not an XML file.
        Dim objAccdb As New KakeiboExDataAccess.clsDataMngAccess(p_strAccessPath)

        objAccdb.ReadData()

        'データマネージャへ返却
        g_objDataMng.KouzaMasterTable = objAccdb.KouzaMasterTable.Copy()
        g_objDataMng.HimokuMasterTable = objAccdb.HimokuMasterTable.Copy()
        g_objDataMng.TorihikiTable = objAccdb.TorihikiTable.Copy()
        g_objDataMng.TorihikiMeisaiTable = objAccdb.TorihikiMeisaiTable.Copy()
        g_objDataMng.NumberTable = objAccdb.NumberTable.Copy()

        '口座ごとの残高計算クラスインスタンス生成
        g_objSumBalance = New clsSumBalance()
        g_objSumBalance.MakeBalanceTable()
        'マスタデータより
        For i As Int16 = 0 To CShort(g_objDataMng.KouzaMasterTable.Rows.Count - 1)
            'その時点の残高を計算する
            g_objSumBalance.UpBalance(g_objDataMng.KouzaMasterTable.Rows(i).Item("KOUZA_CODE"), CStr(g_objDataMng.KouzaMasterTable.Rows(i).Item("START_DATE")))
        Next

    End Sub

    ''' <summary>
    '''   更新チェック
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CheckMod() As Boolean
        Dim intIdx As Long

        '取引テーブル
        For intIdx = 0 To g_objDataMng.TorihikiTable.Rows.Count - 1
            ' Any row that is not Unchanged counts as a change, whether added, modified or
            ' deleted. The DELETE_FLAG marks set by DeleteTorihiki show up here as modified rows.
            If g_objDataMng.TorihikiTable.Rows(intIdx).RowState <> DataRowState.Unchanged Then
                Return True
            End If
        Next

        '取引明細テーブル
        For intIdx = 0 To g_objDataMng.TorihikiMeisaiTable.Rows.Count - 1
            If g_objDataMng.TorihikiMeisaiTable.Rows(intIdx).RowState <> DataRowState.Unchanged Then
                Return True
            End If
        Next

        '口座マスタ
        For intIdx = 0 To g_objDataMng.KouzaMasterTable.Rows.Count - 1
            If g_objDataMng.KouzaMasterTable.Rows(intIdx).RowState <> DataRowState.Unchanged Then
                Return True
            End If
        Next

        ' Deleted master rows are tracked by separate flags on the data manager, which are checked
        ' alongside the row states.
        If g_objDataMng.KouzaMasterDeleted Then
            Return True
        End If

        '費目マスタ
        For intIdx = 0 To g_objDataMng.HimokuMasterTable.Rows.Count - 1
            If g_objDataMng.HimokuMasterTable.Rows(intIdx).RowState <> DataRowState.Unchanged Then
                Return True
            End If
        Next

        If g_objDataMng.HimokuMasterDeleted Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' データ上書き名前を付けて保存
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpDataNamed(ByVal p_FilePath As String)

        'XMLファイルパス登録
        strXmlPath = p_FilePath

        'XML上書き
        g_objDataMng.Preserve(p_FilePath)
    End Sub

    ''' <summary>
    ''' データ上書き
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpData()

        'XML上書き
        g_objDataMng.Preserve()
    End Sub


    ''' <summary>
    ''' 口座ごとの残高再計算処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpAllBalance()

        '口座ごとの残高計算クラスインスタンス生成
        g_objSumBalance.MakeBalanceTable()
        'マスタデータより
        For i As Int16 = 0 To CShort(g_objDataMng.KouzaMasterTable.Rows.Count - 1)
            'その時点の残高を計算する
            g_objSumBalance.UpBalance(g_objDataMng.KouzaMasterTable.Rows(i).Item("KOUZA_CODE"), CStr(g_objDataMng.KouzaMasterTable.Rows(i).Item("START_DATE")))
        Next

    End Sub

    ''' <summary>
    ''' 終了処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DisposeProc()
        ' Releases the list table, the view and both globals. Afterwards g_objSumBalance and
        ' g_objDataMng are Nothing, so methods that use them fail until ReadXmlData or
        ' ReadAccessData sets them again.
        If dtSimTorihiki IsNot Nothing Then
            dtSimTorihiki.Rows.Clear()
            dtSimTorihiki.Dispose()
        End If

        If dvDispSimTorihikiView IsNot Nothing Then
            dvDispSimTorihikiView.Dispose()
        End If

        g_objSumBalance.DisposeDataTable()
        g_objSumBalance = Nothing
        g_objDataMng.DisposeData()
        g_objDataMng = Nothing
    End Sub
    ''' <summary>
    ''' Null処理
    ''' </summary>
    ''' <param name="p_Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NzInt(p_Value As Object) As Long
        ' Returns 0 for DBNull and CLng of the value otherwise. MoveSeq uses this for a 順番 that
        ' may be empty.
        If IsDBNull(p_Value) Then
            Return 0
        Else
            Return CLng(p_Value)
        End If
    End Function

End Class
