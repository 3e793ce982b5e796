' Copies the Kouza and Himoku master rows from the shared tables in g_objDataMng into local
' DataTables with Japanese column names, shows them through DataViews sorted by a display number,
' and writes edits back. Each local row carries a flag column: empty for unchanged, N for new, U
' for updated and D for deleted, and both views hide D rows. The flags link the steps: the Add
' methods create N rows, the Check methods validate the view row at EditingIndex and assign a code
' and an N or U flag, and the Up methods copy rows to the shared tables according to the flag.
' Deletions and reorders work differently. They change the shared tables at once and then reload
' or renumber the local copies.
Imports KakeiboExDataAccess
Imports System.Text

''' <summary>
''' All state lives in instance fields shared by every method: the two local tables, the two views
''' built over them, and EditingIndex, which the Check methods and SetUseOnlyKouzaCodeFromIndex use
''' to pick the row being edited.
''' </summary>
Public Class clsMasterMente
    Private dvKouzaMasterView As DataView                    '表示用口座マスタテーブル
    Private dvHimokuMasterView As DataView                   '表示用費目マスタテーブル
    Private strEditingMaster As String = ""                 '編集対象マスタ（費目・口座）
    ''' <summary>
    ''' -1 means no row is being edited. CheckKouzaMaster and CheckHimokuMaster index the view with
    ''' this value, so it must hold a valid view position before either is called. EditCancelKouza
    ''' and EditCancelHimoku set it back to -1.
    ''' </summary>
    Private intEditingIndex As Integer = -1                '編集中の行インデックス
    Private blnUpdatePossible As Boolean                    '更新可能かどうか（他ユーザー使用中チェック）
    ''' <summary>
    ''' Set whenever a delete check or field check returns True. Only the constructor clears it, so
    ''' the text is meaningful only right after a True result.
    ''' </summary>
    Private strErrorMessage As String                       'エラーメッセージ
    Private dtKouzaMasterTable As DataTable                  '口座マスタテーブル
    Private dtHimokuMasterTable As DataTable                 '費目マスタテーブル

    ''' <summary>
    ''' A view set here lasts only until ReadKouzaMasterData runs again. That method, called by the
    ''' constructor and by DeleteKouza, builds a new view over the local table and replaces this
    ''' one.
    ''' </summary>
    Public Property KouzaMasterTable As System.Data.DataView
        Set(value As System.Data.DataView)
            dvKouzaMasterView = value
        End Set
        Get
            Return dvKouzaMasterView
        End Get
    End Property

    Public Property HimokuMasterTable As System.Data.DataView
        Set(value As System.Data.DataView)
            dvHimokuMasterView = value
        End Set
        Get
            Return dvHimokuMasterView
        End Get
    End Property

    Public Property EditingMaster As String
        Set(ByVal value As String)
            strEditingMaster = value
        End Set
        Get
            Return strEditingMaster
        End Get
    End Property

    Public Property EditingIndex As Integer
        Set(ByVal value As Integer)
            intEditingIndex = value
        End Set
        Get
            Return intEditingIndex
        End Get
    End Property
    Public Property UpdatePossible As Boolean
        Set(ByVal value As Boolean)
            blnUpdatePossible = value
        End Set
        Get
            Return blnUpdatePossible
        End Get
    End Property
    Public Property ErrorMessage As String
        Set(value As String)
            strErrorMessage = value
        End Set
        Get
            Return strErrorMessage
        End Get
    End Property

    '---------------------------------------------------------------------
    '機能：コンストラクタ 
    '引数：なし
    '戻値：なし
    '---------------------------------------------------------------------
    Public Sub New()

        ' The tables need their columns before the read calls fill them. The Himoku read looks up
        ' Kouza names through clsMasterScreenItem rather than the local Kouza table, so it does
        ' not depend on the Kouza rows loaded just before it.
        ErrorMessage = ""

        ' 口座マスタデータテーブルの定義
        dtKouzaMasterTable = New DataTable("MST_KOUZA")
        ' Columns created without a type hold strings. This is why the start date and the start
        ' amount are kept as text here and are only converted or checked later in
        ' CheckKouzaMaster.
        Dim dtcKouzaCode As New DataColumn("口座コード")
        Dim dtcKouzaName As New DataColumn("口座名称")
        Dim dtcStartDate As New DataColumn("開始日")
        Dim dtcStartKingaku As New DataColumn("開始金額")
        Dim dtcMemo As New DataColumn("メモ")
        ' ソート順 mirrors SORT_NO in the shared table. 表示用ソート番号 is a dense 1-based rank derived from
        ' it and drives the view's sort, so a new row can sort last before it has any ソート順.
        Dim dtcSortNo As New DataColumn("ソート順", Type.GetType("System.Int32"))
        Dim dtcSortCtrlNo As New DataColumn("表示用ソート番号", Type.GetType("System.Int32"))
        Dim dtcCUD As New DataColumn("新規変更削除フラグ")

        dtKouzaMasterTable.Columns.Add(dtcKouzaCode)
        dtKouzaMasterTable.Columns.Add(dtcKouzaName)
        dtKouzaMasterTable.Columns.Add(dtcStartDate)
        dtKouzaMasterTable.Columns.Add(dtcStartKingaku)
        dtKouzaMasterTable.Columns.Add(dtcMemo)
        dtKouzaMasterTable.Columns.Add(dtcSortNo)
        dtKouzaMasterTable.Columns.Add(dtcSortCtrlNo)
        dtKouzaMasterTable.Columns.Add(dtcCUD)
        
        'データ読込
        Call ReadKouzaMasterData()

        ' 費目マスタデータテーブルの定義
        dtHimokuMasterTable = New DataTable("MST_HIMOKU")
        Dim dtcHimokuCode As New DataColumn("費目コード")
        Dim dtcType As New DataColumn("タイプ")
        Dim dtcHimokuName As New DataColumn("費目名称")
        Dim dtcUseOnlyKouza As New DataColumn("使用限定口座")
        Dim dtcMemo2 As New DataColumn("メモ")
        Dim dtcSortNo2 As New DataColumn("ソート順", Type.GetType("System.Int32"))
        ' Holds TYPE minus one, so a stored TYPE of 1 becomes index 0. UpHimokuMasterData adds the
        ' one back when writing.
        Dim dtcTypeFlg As New DataColumn("タイプ選択インデックス", Type.GetType("System.Int32"))
        ' The code is kept beside the display name in 使用限定口座. It is the code that
        ' CheckHimokuMaster tests and that UpHimokuMasterData writes back to USE_ONLY_KOUZA_CODE.
        Dim dtcUseOnlyKouzaCd As New DataColumn("使用限定口座コード")
        Dim dtcSortCtrlNo2 As New DataColumn("表示用ソート番号", Type.GetType("System.Int32"))
        Dim dtcCUD2 As New DataColumn("新規変更削除フラグ")

        dtHimokuMasterTable.Columns.Add(dtcHimokuCode)
        dtHimokuMasterTable.Columns.Add(dtcType)
        dtHimokuMasterTable.Columns.Add(dtcHimokuName)
        dtHimokuMasterTable.Columns.Add(dtcUseOnlyKouza)
        dtHimokuMasterTable.Columns.Add(dtcMemo2)
        dtHimokuMasterTable.Columns.Add(dtcSortNo2)
        dtHimokuMasterTable.Columns.Add(dtcTypeFlg)
        dtHimokuMasterTable.Columns.Add(dtcUseOnlyKouzaCd)
        dtHimokuMasterTable.Columns.Add(dtcSortCtrlNo2)
        dtHimokuMasterTable.Columns.Add(dtcCUD2)

        'データ読込
        Call ReadHimokuMasterData()

    End Sub

    '---------------------------------------------------------------------
    '機能：口座マスタデータ読込 
    '引数：なし
    '戻値：なし
    '---------------------------------------------------------------------
    Private Sub ReadKouzaMasterData()

        ' Clearing first makes this a full reload, so any unsaved local edits, new rows and flags
        ' are discarded.
        dtKouzaMasterTable.Rows.Clear()
        Dim dtrMstKouza As DataRow
        Dim intCtrlNo As Integer
        intCtrlNo = 1

        For Each KMRow As DataRow In (From KM As DataRow In g_objDataMng.KouzaMasterTable)
            ' Reading the current values of a Deleted row throws an exception in ADO.NET, so such
            ' rows are skipped rather than copied.
            If KMRow.RowState <> DataRowState.Deleted Then
                dtrMstKouza = dtKouzaMasterTable.NewRow()
                dtrMstKouza("口座コード") = KMRow("KOUZA_CODE")
                dtrMstKouza("口座名称") = KMRow("KOUZA_NAME")
                ' The date is cast to Date and stored as yyyy/MM/dd text, matching the string
                ' column defined in the constructor.
                dtrMstKouza("開始日") = Format(CType(KMRow("START_DATE"), Date), "yyyy/MM/dd")
                dtrMstKouza("開始金額") = KMRow("START_KINGAKU")
                dtrMstKouza("メモ") = KMRow("KOUZA_MEMO")
                dtrMstKouza("ソート順") = KMRow("SORT_NO")
                ' This is a provisional number in read order. SetKouzaMasterSortCtrlNo at the end
                ' of the method overwrites it.
                dtrMstKouza("表示用ソート番号") = intCtrlNo
                dtrMstKouza("新規変更削除フラグ") = ""
                dtKouzaMasterTable.Rows.Add(dtrMstKouza)
                intCtrlNo += 1
            End If
        Next

        '表示用口座マスタテーブルにデータセット
        dvKouzaMasterView = New DataView(dtKouzaMasterTable)
        dvKouzaMasterView.Sort = "表示用ソート番号"
        dvKouzaMasterView.RowFilter = "新規変更削除フラグ<> 'D'"

        ' Renumbering from ソート順 makes the view follow SORT_NO rather than the order in which the
        ' rows came out of the shared table. For example, rows read with SORT_NO 3, 1, 2 first get
        ' 1, 2, 3 and then become 3, 1, 2.
        Call SetKouzaMasterSortCtrlNo()

    End Sub

    '---------------------------------------------------------------------
    '機能：費目マスタデータ読込 
    '引数：なし
    '戻値：なし
    '---------------------------------------------------------------------
    Private Sub ReadHimokuMasterData()

        Dim clsMaster As New clsMasterScreenItem    '口座名称取得に使用する。

        dtHimokuMasterTable.Rows.Clear()
        Dim dtrHimoku As DataRow
        Dim intCtrlNo As Integer
        intCtrlNo = 1

        For Each HMRow As DataRow In (From HM As DataRow In g_objDataMng.HimokuMasterTable)
            If HMRow.RowState <> DataRowState.Deleted Then
                dtrHimoku = dtHimokuMasterTable.NewRow()
                dtrHimoku("費目コード") = HMRow("HIMOKU_CODE")
                ' The stored TYPE value is turned into display text by
                ' clsMasterScreenItem.GetHimokuTypeName. The numeric form is kept separately in
                ' タイプ選択インデックス.
                dtrHimoku("タイプ") = clsMaster.GetHimokuTypeName(CStr(HMRow("TYPE")))
                dtrHimoku("費目名称") = HMRow("HIMOKU_NAME")
                '口座名称はフォームに表示するために読み込む
                If IsDBNull(HMRow("USE_ONLY_KOUZA_CODE")) = False Then               '口座未設定の費目があるため、口座設定がある場合だけ処理を行う。空文字でなく、Is Nullでないと駄目だった。
                    For intI As Integer = 0 To (clsMaster.KouzaMaster.Count - 1)
                        ' The loop is a linear scan over every Kouza row. If several rows match,
                        ' the last one's name wins, and if none match, 使用限定口座 stays null.
                        If clsMaster.KouzaMaster(intI)("KOUZA_CODE") = HMRow("USE_ONLY_KOUZA_CODE") Then
                            dtrHimoku("使用限定口座") = clsMaster.KouzaMaster(intI)("KOUZA_NAME")
                        End If
                    Next
                End If
                dtrHimoku("メモ") = HMRow("HIMOKU_MEMO")
                dtrHimoku("ソート順") = HMRow("SORT_NO")
                ' Example: a TYPE of 2 is stored as index 1. CInt requires TYPE to hold a numeric
                ' value.
                dtrHimoku("タイプ選択インデックス") = CInt(HMRow("TYPE")) - 1
                dtrHimoku("使用限定口座コード") = HMRow("USE_ONLY_KOUZA_CODE")
                dtrHimoku("表示用ソート番号") = intCtrlNo
                dtrHimoku("新規変更削除フラグ") = ""

                dtHimokuMasterTable.Rows.Add(dtrHimoku)
                intCtrlNo += 1
            End If
        Next

        ''表示用費目マスタテーブルにデータセット
        dvHimokuMasterView = New DataView(dtHimokuMasterTable)
        dvHimokuMasterView.Sort = "表示用ソート番号"
        dvHimokuMasterView.RowFilter = "新規変更削除フラグ<> 'D'"

        ' Same renumbering as the Kouza read, so the Himoku view follows SORT_NO.
        Call SetHimokuMasterSortCtrlNo()

    End Sub

    Public Sub AddKouza()
        Dim dtrKouza As DataRow

        dtrKouza = dtKouzaMasterTable.NewRow()

        ' Integer.MaxValue places the new row after every existing row in the view until the next
        ' renumber. The row has no code and no ソート順 until CheckKouzaMaster fills them in.
        dtrKouza.Item("表示用ソート番号") = Integer.MaxValue
        dtrKouza.Item("新規変更削除フラグ") = "N"
        dtKouzaMasterTable.Rows.Add(dtrKouza)

    End Sub

    Public Sub AddHimoku()
        Dim dtr As DataRow

        dtr = dtHimokuMasterTable.NewRow()

        ' The default type text and index 0 go together. Index 0 is written back as TYPE 1 by
        ' UpHimokuMasterData.
        dtr.Item("タイプ") = "出金"
        dtr.Item("表示用ソート番号") = Integer.MaxValue
        dtr.Item("新規変更削除フラグ") = "N"
        dtr.Item("タイプ選択インデックス") = 0

        dtHimokuMasterTable.Rows.Add(dtr)

    End Sub

    ''' <summary>
    ''' Returns True and sets strErrorMessage when the Kouza is still in use, and returns False when
    ''' it can be deleted. The message takes the name from the first local row with this code, so
    ''' that code must exist in dtKouzaMasterTable.
    ''' </summary>
    Public Function DeleteCheckKouza(p_KouzaCode As String) As Boolean
        Dim dtrQuery As EnumerableRowCollection(Of DataRow)

        ' Only transactions whose DELETE_FLAG is not "1" count as use.
        dtrQuery = From T As DataRow In g_objDataMng.TorihikiTable _
                                            Where (T.Field(Of String)("KOUZA_CODE") = p_KouzaCode) _
                                            And (T.Field(Of String)("DELETE_FLAG") <> "1")
        If dtrQuery.Select(Function(T) T).Count <> 0 Then
            strErrorMessage = dtKouzaMasterTable.Select("口座コード='" & p_KouzaCode & "'")(0)("口座名称") & "は使用されています。取引を削除してから口座マスタから削除してください。"
            Return True
        End If

        ' This queries the local Himoku table rather than the shared one, so unsaved restriction
        ' edits on the screen also block the delete.
        dtrQuery = From T As DataRow In dtHimokuMasterTable _
                                            Where (T.Field(Of String)("使用限定口座コード") = p_KouzaCode)

        If dtrQuery.Select(Function(T) T).Count <> 0 Then
            strErrorMessage = dtKouzaMasterTable.Select("口座コード='" & p_KouzaCode & "'")(0)("口座名称") & "は使用されています。費目マスタの使用限定口座から除外してから口座マスタから削除してください。"
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' The matching row is removed from the shared table at once rather than being flagged D. The
    ''' local table is then reloaded and SORT_NO is rewritten without gaps. Example: deleting the
    ''' row with SORT_NO 2 from 1, 2, 3 leaves 1 and 3, which SetKouzaSortNo renumbers to 1 and 2.
    ''' </summary>
    Public Sub DeleteKouza(p_KouzaCode As String)
        For intI As Integer = 0 To (dtKouzaMasterTable.Rows.Count - 1)
            ' The loop only confirms that the code exists locally. The row is then found in the
            ' shared table by its primary key through Rows.Find.
            If dtKouzaMasterTable.Rows(intI).Item("口座コード") = p_KouzaCode Then
                g_objDataMng.KouzaMasterTable.Rows.Remove(g_objDataMng.KouzaMasterTable.Rows.Find(p_KouzaCode))
            End If
        Next

        Call Me.ReadKouzaMasterData()

        Call Me.SetKouzaSortNo()
    End Sub

    ''' <summary>
    ''' Returns True with a message when a non-deleted transaction detail still uses the Himoku.
    ''' Unlike DeleteCheckKouza, it checks nothing else.
    ''' </summary>
    Public Function DeleteCheckHimoku(p_HimokuCode As String) As Boolean
        Dim dtrQuery As EnumerableRowCollection(Of DataRow)

        dtrQuery = From TM As DataRow In g_objDataMng.TorihikiMeisaiTable _
                                            Where (TM.Field(Of String)("HIMOKU_CODE") = p_HimokuCode) _
                                            And (TM.Field(Of String)("DELETE_FLAG") <> "1")

        If dtrQuery.Select(Function(TM) TM).Count <> 0 Then
            strErrorMessage = dtHimokuMasterTable.Select("費目コード='" & p_HimokuCode & "'")(0)("費目名称") & "は使用されています。取引を削除してから費目マスタから削除してください。"
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Works the same way as DeleteKouza: it removes the row from the shared table, reloads, and
    ''' renumbers SORT_NO from 1.
    ''' </summary>
    Public Sub DeleteHimoku(p_HimokuCode As String)
        For intI As Integer = 0 To (dtHimokuMasterTable.Rows.Count - 1)
            If dtHimokuMasterTable.Rows(intI).Item("費目コード") = p_HimokuCode Then
                g_objDataMng.HimokuMasterTable.Rows.Remove(g_objDataMng.HimokuMasterTable.Rows.Find(p_HimokuCode))
            End If
        Next

        Call Me.ReadHimokuMasterData()

        Call Me.SetHimokuSortNo()
    End Sub

    ''' <summary>
    ''' "UP" swaps the row with the one next higher in SORT_NO order, and "DOWN" swaps it with the
    ''' one next lower. p_intIndex is a position in dvKouzaMasterView, and the same number is used
    ''' as a position in dvTmp, which is sorted by SORT_NO.
    ''' </summary>
    Public Sub MoveKouzaSeq(p_intIndex As Integer, ByVal p_strUpDown As String)
        Dim intMoveSeq As Integer
        Dim intOriginalSeq As Integer
        Dim strMoveKouzaCode As String
        Dim strOriginalKouzaCode As String

        intOriginalSeq = dvKouzaMasterView(p_intIndex)("ソート順")
        strOriginalKouzaCode = dvKouzaMasterView(p_intIndex)("口座コード")

        Dim dvTmp As DataView

        dvTmp = New DataView(g_objDataMng.KouzaMasterTable)
        dvTmp.Sort = "SORT_NO"

        ' Nothing is moved when there are fewer than two rows, when "UP" is asked of a row whose
        ' sort number equals the row count, or when "DOWN" is asked of sort number 1. With 3 rows,
        ' "UP" on 3 and "DOWN" on 1 both return without changes.
        If dvTmp.Count <= 1 Or (p_strUpDown = "UP" And dvTmp.Count = intOriginalSeq) Or (p_strUpDown = "DOWN" And intOriginalSeq = 1) Then
            Exit Sub
        Else
            If p_strUpDown = "UP" Then
                ' Example: p_intIndex 1 with ソート順 2 moving "UP" takes the SORT_NO 3 row at dvTmp
                ' position 2. The two rows then exchange 2 and 3.
                intMoveSeq = dvTmp(p_intIndex + 1)("SORT_NO")
                strMoveKouzaCode = dvTmp(p_intIndex + 1)("KOUZA_CODE")
            Else
                intMoveSeq = dvTmp(p_intIndex - 1)("SORT_NO")
                strMoveKouzaCode = dvTmp(p_intIndex - 1)("KOUZA_CODE")
            End If

            '表示データのソート順を入れ替える
            dtKouzaMasterTable.Select("口座コード='" & strOriginalKouzaCode & "'")(0)("ソート順") = intMoveSeq
            ' The swap is done in both the local table and the shared table, so the two copies
            ' stay equal without a reload.
            dtKouzaMasterTable.Select("口座コード='" & strMoveKouzaCode & "'")(0)("ソート順") = intOriginalSeq

            'データマネージャーのデータのソート順も入れ替える
            g_objDataMng.KouzaMasterTable.Rows.Find(strOriginalKouzaCode)("SORT_NO") = intMoveSeq
            g_objDataMng.KouzaMasterTable.Rows.Find(strMoveKouzaCode)("SORT_NO") = intOriginalSeq

            '表示用ソート番号をセットする
            Call SetKouzaMasterSortCtrlNo()
        End If
    End Sub

    Public Sub MoveHimokuSeq(p_intIndex As Integer, ByVal p_strUpDown As String)
        Dim intMoveSeq As Integer
        Dim intOriginalSeq As Integer
        Dim strMoveHimokuCode As String
        Dim strOriginalHimokuCode As String
        Dim dvTmp As DataView

        intOriginalSeq = dvHimokuMasterView(p_intIndex)("ソート順")
        strOriginalHimokuCode = dvHimokuMasterView(p_intIndex)("費目コード")

        dvTmp = New DataView(g_objDataMng.HimokuMasterTable)
        dvTmp.Sort = "SORT_NO"

        If dvTmp.Count <= 1 Or (p_strUpDown = "UP" And dvTmp.Count = intOriginalSeq) Or (p_strUpDown = "DOWN" And intOriginalSeq = 1) Then
            Exit Sub
        Else
            If p_strUpDown = "UP" Then
                intMoveSeq = dvTmp(p_intIndex + 1)("SORT_NO")
                strMoveHimokuCode = dvTmp(p_intIndex + 1)("HIMOKU_CODE")
            Else
                intMoveSeq = dvTmp(p_intIndex - 1)("SORT_NO")
                strMoveHimokuCode = dvTmp(p_intIndex - 1)("HIMOKU_CODE")
            End If

            '表示データのソート順を入れ替える
            dtHimokuMasterTable.Select("費目コード='" & strOriginalHimokuCode & "'")(0)("ソート順") = intMoveSeq
            dtHimokuMasterTable.Select("費目コード='" & strMoveHimokuCode & "'")(0)("ソート順") = intOriginalSeq

            'データマネージャーのデータのソート順も入れ替える
            g_objDataMng.HimokuMasterTable.Rows.Find(strOriginalHimokuCode)("SORT_NO") = intMoveSeq
            g_objDataMng.HimokuMasterTable.Rows.Find(strMoveHimokuCode)("SORT_NO") = intOriginalSeq

            '表示用ソート番号をセットする
            Call SetHimokuMasterSortCtrlNo()
        End If
    End Sub

    '表示用ソート番号を口座マスタにセットする
    Public Sub SetKouzaMasterSortCtrlNo()
        Dim intCSortNo As Long

        intCSortNo = 1

        ' Ranks rows by ソート順 into 1..n. Because the view sorts on 表示用ソート番号, this is what visibly
        ' reorders it after a swap.
        For Each KMRow As DataRow In (From KM As DataRow In dtKouzaMasterTable Order By KM("ソート順") Select KM)
            KMRow("表示用ソート番号") = intCSortNo
            intCSortNo = intCSortNo + 1
        Next
    End Sub

    '表示用ソート番号を費目マスタにセットする
    Public Sub SetHimokuMasterSortCtrlNo()
        Dim intCSortNo As Long

        intCSortNo = 1

        For Each HMRow As DataRow In (From HM As DataRow In dtHimokuMasterTable Order By HM("ソート順") Select HM)
            HMRow("表示用ソート番号") = intCSortNo
            intCSortNo = intCSortNo + 1
        Next
    End Sub

    ''' <summary>
    ''' Returns True with strErrorMessage set when the row at EditingIndex fails a check. Returns
    ''' False after assigning a code and flag. The sort number and start amount are filled in before
    ''' the checks run, so they stay written to the row even when a later check fails.
    ''' </summary>
    Public Function CheckKouzaMaster() As Boolean
        Dim clsNumber As clsNumberMng
        Dim byteEncord As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        'ソート順の設定
        If IsDBNull(dvKouzaMasterView(intEditingIndex).Item("ソート順")) = True Then
            ' The next number is the maximum SORT_NO in the shared table plus one. On an empty
            ' table Compute returns DBNull, NzInt turns it into 0, and the first row gets 1.
            dvKouzaMasterView(intEditingIndex).Item("ソート順") = NzInt(g_objDataMng.KouzaMasterTable.Compute("MAX(SORT_NO)", "")) + 1
        End If

        '開始金額が未入力の時0を設定
        If IsDBNull(dvKouzaMasterView(intEditingIndex).Item("開始金額")) Then
            dvKouzaMasterView(intEditingIndex).Item("開始金額") = 0
        Else
            ' Narrow converts full-width characters to half-width, for example "１２３" to "123", so
            ' the IsNumeric check below accepts amounts typed in full-width digits.
            dvKouzaMasterView(intEditingIndex).Item("開始金額") = StrConv(dvKouzaMasterView(intEditingIndex).Item("開始金額"), VbStrConv.Narrow)
        End If

        '必須入力項目
        If IsDBNull(dvKouzaMasterView(intEditingIndex).Item("口座名称")) = False Then
            ' In Shift_JIS a full-width character takes two bytes and a half-width one takes one
            ' byte, so 30 bytes allow 15 full-width or 30 half-width characters. The length check
            ' runs before the required check.
            If byteEncord.GetByteCount(dvKouzaMasterView(intEditingIndex).Item("口座名称")) > 30 Then
                strErrorMessage = "口座名称の文字が全角15文字・半角30文字を超えています。"
                CheckKouzaMaster = True
                Exit Function
            End If
        End If
        ' OrElse skips the comparison with "" when the value is DBNull.
        If IsDBNull(dvKouzaMasterView(intEditingIndex).Item("口座名称")) OrElse dvKouzaMasterView(intEditingIndex).Item("口座名称") = "" Then
            strErrorMessage = "口座名称は必須です。"
            CheckKouzaMaster = True
            Exit Function
        End If

        If IsDBNull(dvKouzaMasterView(intEditingIndex).Item("開始日")) Then
            strErrorMessage = "開始日を入力してください。"
            CheckKouzaMaster = True
            Exit Function
        End If

        ' The start date is text, so IsDate decides whether it can be read as a date. Null was
        ' already rejected above.
        If Not IsDate(dvKouzaMasterView(intEditingIndex).Item("開始日")) Then
            strErrorMessage = "開始日を日付で入力してください。"
            CheckKouzaMaster = True
            Exit Function
        End If

        If Not IsNumeric(dvKouzaMasterView(intEditingIndex).Item("開始金額")) Then
            strErrorMessage = "開始金額は数値を入力してください。"
            CheckKouzaMaster = True
            Exit Function
        End If

        If IsDBNull(dvKouzaMasterView(intEditingIndex).Item("メモ")) = False Then
            If byteEncord.GetByteCount(dvKouzaMasterView(intEditingIndex).Item("メモ")) > 50 Then
                strErrorMessage = "メモの文字が全角25文字・半角50文字を超えています。"
                Return True
            End If
        End If

        'キーの設定
        If IsDBNull(dvKouzaMasterView(intEditingIndex).Item("口座コード")) Then
            ' Only a row that still has no code is treated as new: it gets a generated code and
            ' flag N. A row that already has a code gets U.
            clsNumber = New clsNumberMng
            dvKouzaMasterView(intEditingIndex).Item("口座コード") = clsNumber.GenerateKouzaCode
            dvKouzaMasterView(intEditingIndex).Item("新規変更削除フラグ") = "N"
        Else
            dvKouzaMasterView(intEditingIndex).Item("新規変更削除フラグ") = "U"
        End If

        Return False
    End Function

    ''' <summary>
    ''' Follows the same pattern as CheckKouzaMaster. When every check passes it reaches End
    ''' Function without a Return, so it returns the Boolean default False.
    ''' </summary>
    Public Function CheckHimokuMaster() As Boolean
        Dim clsNumber As clsNumberMng
        Dim byteEncord As Encoding = Encoding.GetEncoding("Shift_JIS")

        'ソート順の設定nullの時に最大のソート順に1を足す
        If IsDBNull(dvHimokuMasterView(intEditingIndex).Item("ソート順")) = True Then
            ' Example: with a highest SORT_NO of 7, a new Himoku gets 8. On an empty table it gets
            ' 1.
            dvHimokuMasterView(intEditingIndex).Item("ソート順") = NzInt(g_objDataMng.HimokuMasterTable.Compute("MAX(SORT_NO)", "")) + 1
        End If
        If IsDBNull(dvHimokuMasterView(intEditingIndex).Item("費目名称")) = False Then
            If byteEncord.GetByteCount(dvHimokuMasterView(intEditingIndex).Item("費目名称")) > 30 Then
                strErrorMessage = "費目名称の文字が全角15文字・半角30文字を超えています。"
                CheckHimokuMaster = True
                Exit Function
            End If
        End If
        '必須入力項目
        If IsDBNull(dvHimokuMasterView(intEditingIndex).Item("費目名称")) Then
            strErrorMessage = "費目名称は必須です。"
            Return True
        ElseIf dvHimokuMasterView(intEditingIndex).Item("費目名称") = "" Then
            strErrorMessage = "費目名称は必須です。"
            Return True
        End If

        If IsDBNull(dvHimokuMasterView(intEditingIndex).Item("メモ")) = False Then
            If byteEncord.GetByteCount(dvHimokuMasterView(intEditingIndex).Item("メモ")) > 50 Then
                strErrorMessage = "メモの文字が全角25文字・半角50文字を超えています。"
                Return True
            End If
        End If

        '使用限定口座コードに値があり、費目コードを読み込んで、使用限定口座コードが設定されておりかつ以下の場合
        '口座以外に適用されている。
        If IsDBNull(dvHimokuMasterView(intEditingIndex).Item("使用限定口座コード")) = False And IsDBNull(dvHimokuMasterView(intEditingIndex).Item("費目コード")) = False _
            AndAlso dvHimokuMasterView(intEditingIndex).Item("使用限定口座コード") <> "" Then
            ' Only existing Himoku with a non-empty restricted Kouza reach this query. It joins
            ' transaction details to their transactions and looks for non-deleted use of this
            ' Himoku on any other Kouza. Example: a Himoku already used on K2 cannot be restricted
            ' to K1.
            Dim dtrQuery = From TM As DataRow In g_objDataMng.TorihikiMeisaiTable.AsEnumerable _
                        Join T As DataRow In g_objDataMng.TorihikiTable.AsEnumerable _
                        On TM("TORIHIKI_NO") Equals T("TORIHIKI_NO") _
                        Where (TM.Field(Of String)("HIMOKU_CODE") = dvHimokuMasterView(intEditingIndex).Item("費目コード") _
                            And T.Field(Of String)("KOUZA_CODE") <> dvHimokuMasterView(intEditingIndex).Item("使用限定口座コード") _
                            And TM.Field(Of String)("DELETE_FLAG") <> "1") _
                        Select TM

            ' Even one row of such use rejects the restriction.
            If dtrQuery.Count <> 0 Then
                strErrorMessage = "他の口座で使用されているため、使用限定口座に指定することができません。"
                Return True
            End If
        End If

        'キーの設定
        If IsDBNull(dvHimokuMasterView(intEditingIndex).Item("費目コード")) Then
            ' A new Himoku code comes from clsNumberMng.GenerateHimokuCode. The N and U flags are
            ' set exactly as in CheckKouzaMaster.
            clsNumber = New clsNumberMng
            dvHimokuMasterView(intEditingIndex).Item("費目コード") = clsNumber.GenerateHimokuCode
            dvHimokuMasterView(intEditingIndex).Item("新規変更削除フラグ") = "N"
        Else
            dvHimokuMasterView(intEditingIndex).Item("新規変更削除フラグ") = "U"
        End If
    End Function

    ''' <summary>
    ''' Converts DBNull to 0 and anything else through CLng. This gives the Compute("MAX") calls a
    ''' usable number on empty tables.
    ''' </summary>
    Private Function NzInt(p_Value As Object) As Long

        If IsDBNull(p_Value) Then
            NzInt = 0
        Else
            NzInt = CLng(p_Value)
        End If

    End Function

    ''' <summary>
    ''' Rewrites the sort numbers so that each visible row's position in the view becomes its
    ''' number, from 1 to n. The same numbers are then copied to the shared table by matching
    ''' KOUZA_CODE.
    ''' </summary>
    Public Sub SetKouzaSortNo()
        Dim strSource() As String
        Dim intCount As Int16 = dvKouzaMasterView.Count
        ' With an empty view the bound is -1, which gives an empty array, and the loops below do
        ' not run.
        ReDim Preserve strSource(intCount - 1)

        For intI As Int16 = 0 To (dvKouzaMasterView.Count - 1)
            strSource(intI) = dvKouzaMasterView(intI)("口座コード")
        Next
        For intI As Int16 = 0 To (dvKouzaMasterView.Count - 1)
            ' The view sorts on 表示用ソート番号, not ソート順, so writing ソート順 here does not reorder the view
            ' in the middle of the loop. Example: codes A, C, B in view order get 1, 2, 3.
            dvKouzaMasterView(intI)("ソート順") = Array.IndexOf(strSource, dvKouzaMasterView(intI)("口座コード")) + 1
        Next

        For intI As Int16 = 0 To (g_objDataMng.KouzaMasterTable.Rows.Count - 1)
            If g_objDataMng.KouzaMasterTable.Rows(intI).RowState <> DataRowState.Deleted Then
                ' A shared row whose code is not in the view gets IndexOf -1 plus one, which is 0.
                g_objDataMng.KouzaMasterTable.Rows(intI)("SORT_NO") = Array.IndexOf(strSource, g_objDataMng.KouzaMasterTable.Rows(intI)("KOUZA_CODE")) + 1
            End If
        Next

    End Sub


    ''' <summary>
    ''' Works the same way as SetKouzaSortNo, keyed by 費目コード and HIMOKU_CODE.
    ''' </summary>
    Public Sub SetHimokuSortNo()
        Dim strSource() As String
        Dim intCount As Int16 = dvHimokuMasterView.Count
        ReDim Preserve strSource(intCount - 1)

        For intI As Int16 = 0 To (dvHimokuMasterView.Count - 1)
            strSource(intI) = dvHimokuMasterView(intI)("費目コード")
        Next
        For intI As Int16 = 0 To (dvHimokuMasterView.Count - 1)
            dvHimokuMasterView(intI)("ソート順") = Array.IndexOf(strSource, dvHimokuMasterView(intI)("費目コード")) + 1
        Next

        For intI As Int16 = 0 To (g_objDataMng.HimokuMasterTable.Rows.Count - 1)
            If g_objDataMng.HimokuMasterTable.Rows(intI).RowState <> DataRowState.Deleted Then
                g_objDataMng.HimokuMasterTable.Rows(intI)("SORT_NO") = Array.IndexOf(strSource, g_objDataMng.HimokuMasterTable.Rows(intI)("HIMOKU_CODE")) + 1
            End If
        Next

    End Sub

    '---------------------------------------------------------------------
    '機能：口座マスタ更新処理 
    '引数：なし
    '戻値：なし
    '---------------------------------------------------------------------
    Public Sub UpKouzaMasterData()

        ' Copies local rows to the shared table according to their flags: N adds a row, U updates
        ' the row found by key, and D removes it. Rows with an empty flag are left alone.
        Dim dtrKouza As DataRow

        For intI As Int16 = 0 To (dtKouzaMasterTable.Rows.Count - 1)

            If dtKouzaMasterTable(intI)("新規変更削除フラグ") = "N" Then
                dtrKouza = g_objDataMng.KouzaMasterTable.NewRow()
                dtrKouza("KOUZA_CODE") = dtKouzaMasterTable.Rows(intI)("口座コード")
                dtrKouza("KOUZA_NAME") = dtKouzaMasterTable.Rows(intI)("口座名称")
                dtrKouza("START_DATE") = dtKouzaMasterTable.Rows(intI)("開始日")
                dtrKouza("START_KINGAKU") = dtKouzaMasterTable.Rows(intI)("開始金額")
                dtrKouza("KOUZA_MEMO") = dtKouzaMasterTable.Rows(intI)("メモ")
                dtrKouza("SORT_NO") = dtKouzaMasterTable.Rows(intI)("ソート順")
                ' Setting the flag to U after the add means a second call updates the row by Find
                ' instead of adding it again.
                dtKouzaMasterTable(intI)("新規変更削除フラグ") = "U"
                g_objDataMng.KouzaMasterTable.Rows.Add(dtrKouza)
            ElseIf dtKouzaMasterTable(intI)("新規変更削除フラグ") = "U" Then
                ' Rows.Find looks the row up by the shared table's primary key, so the local code
                ' must already exist there.
                dtrKouza = g_objDataMng.KouzaMasterTable.Rows.Find(dtKouzaMasterTable.Rows(intI)("口座コード"))
                dtrKouza("KOUZA_NAME") = dtKouzaMasterTable.Rows(intI)("口座名称")
                dtrKouza("START_DATE") = dtKouzaMasterTable.Rows(intI)("開始日")
                dtrKouza("START_KINGAKU") = dtKouzaMasterTable.Rows(intI)("開始金額")
                dtrKouza("KOUZA_MEMO") = dtKouzaMasterTable.Rows(intI)("メモ")
                dtrKouza("SORT_NO") = dtKouzaMasterTable.Rows(intI)("ソート順")
            ElseIf dtKouzaMasterTable(intI)("新規変更削除フラグ") = "D" Then
                dtrKouza = g_objDataMng.KouzaMasterTable.Rows.Find(dtKouzaMasterTable.Rows(intI)("口座コード"))
                g_objDataMng.KouzaMasterTable.Rows.Remove(dtrKouza)
            End If
        Next

    End Sub


    '---------------------------------------------------------------------
    '機能：費目マスタ更新処理 
    '引数：なし
    '戻値：なし
    '---------------------------------------------------------------------
    Public Sub UpHimokuMasterData()
        Dim dtrHimoku As DataRow

        For intI As Int16 = 0 To (dtHimokuMasterTable.Rows.Count - 1)
            If dtHimokuMasterTable(intI)("新規変更削除フラグ") = "N" Then
                dtrHimoku = g_objDataMng.HimokuMasterTable.NewRow()
                dtrHimoku("HIMOKU_CODE") = dtHimokuMasterTable.Rows(intI)("費目コード")
                dtrHimoku("TYPE") = CInt(dtHimokuMasterTable.Rows(intI)("タイプ選択インデックス")) + 1
                dtrHimoku("HIMOKU_NAME") = dtHimokuMasterTable.Rows(intI)("費目名称")
                ' Unlike the Kouza version, the flag is reset to empty rather than U, so later
                ' calls skip this row until it is edited again.
                dtHimokuMasterTable(intI)("新規変更削除フラグ") = ""
                dtrHimoku("USE_ONLY_KOUZA_CODE") = dtHimokuMasterTable.Rows(intI)("使用限定口座コード")
                dtrHimoku("HIMOKU_MEMO") = dtHimokuMasterTable.Rows(intI)("メモ")
                dtrHimoku("SORT_NO") = dtHimokuMasterTable.Rows(intI)("ソート順")
                g_objDataMng.HimokuMasterTable.Rows.Add(dtrHimoku)
            ElseIf dtHimokuMasterTable(intI)("新規変更削除フラグ") = "U" Then
                dtrHimoku = g_objDataMng.HimokuMasterTable.Rows.Find(dtHimokuMasterTable.Rows(intI)("費目コード"))
                ' Reverses the read-time conversion: index 0 becomes TYPE 1.
                dtrHimoku("TYPE") = CInt((dtHimokuMasterTable.Rows(intI)("タイプ選択インデックス") + 1))
                dtrHimoku("HIMOKU_NAME") = dtHimokuMasterTable.Rows(intI)("費目名称")
                dtrHimoku("USE_ONLY_KOUZA_CODE") = dtHimokuMasterTable.Rows(intI)("使用限定口座コード")
                dtrHimoku("HIMOKU_MEMO") = dtHimokuMasterTable.Rows(intI)("メモ")
                dtrHimoku("SORT_NO") = dtHimokuMasterTable.Rows(intI)("ソート順")
            ElseIf dtHimokuMasterTable(intI)("新規変更削除フラグ") = "D" Then
                dtrHimoku = g_objDataMng.HimokuMasterTable.Rows.Find(dtHimokuMasterTable.Rows(intI)("費目コード"))
                g_objDataMng.HimokuMasterTable.Rows.Remove(dtrHimoku)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Select returns an array, so removing rows while looping over it is allowed. Rows with a null
    ''' code are the ones added but never passed through CheckHimokuMaster.
    ''' </summary>
    Public Sub EditCancelHimoku()
        Dim dtrHimoku As DataRow

        intEditingIndex = -1
        For Each dtrHimoku In dtHimokuMasterTable.Select("費目コード Is Null")
            dtHimokuMasterTable.Rows.Remove(dtrHimoku)
        Next
    End Sub


    ''' <summary>
    ''' Works the same way as EditCancelHimoku for the Kouza table. Rows that already have codes
    ''' keep any edits made to them.
    ''' </summary>
    Public Sub EditCancelKouza()
        Dim dtrKouza As DataRow

        intEditingIndex = -1
        For Each dtrKouza In dtKouzaMasterTable.Select("口座コード Is Null")
            dtKouzaMasterTable.Rows.Remove(dtrKouza)
        Next
    End Sub

    ''' <summary>
    ''' Copies the code of the Kouza view row at intIndex into the Himoku row at EditingIndex. Here
    ''' EditingIndex indexes the local Himoku table directly, not the Himoku view.
    ''' </summary>
    Private Sub SetUseOnlyKouzaCodeFromIndex(intIndex As Integer)
        dtHimokuMasterTable(EditingIndex)("使用限定口座コード") = dvKouzaMasterView(intIndex)("口座コード")
    End Sub

    ''' <summary>
    ''' A full reload, so restricted-Kouza names pick up Kouza changes. Any unsaved Himoku edits and
    ''' new rows are lost.
    ''' </summary>
    Public Sub RereadHimokuAftUpKouza()
        Call ReadHimokuMasterData()
    End Sub

End Class
