' Keeps bookkeeping data in five in-memory DataTables: transactions, transaction details, an
' account master, an item master and a table of named counters. It moves all five to and from one
' XML file. The constructor defines each table's columns, primary keys and default sort, and seeds
' default accounts, items and counters. ReadData empties every table and refills it from the
' file's TORIHIKI, TORIHIKI_MEISAI, MST_KOUZA, MST_HIMOKU and SYS_NUMBER sections, then remembers
' the path. Callers edit the live tables through the properties, and Preserve rebuilds the whole
' document from the current rows and overwrites the file at that path. Deleting a row from either
' master table sets a flag, which ReadData clears.
Imports System.IO


''' <summary>
''' Every field is per instance; nothing is Shared. Right after construction the tables already hold
''' the default masters and counters, even if no file is ever read.
''' </summary>
Public Class clsDataMng

    '取引データテーブル
    Private dtTorihikiTable As New DataTable
    '取引明細テーブル
    Private dtTorihikiMeisaiTable As New DataTable
    '口座マスタ
    Private dtKouzaMasterTable As New DataTable("MST_KOUZA")
    '費目マスタ
    Private dtHimokuMasterTable As New DataTable("MST_HIMOKU")
    '番号管理キーテーブル
    Private dtNumberTable As New DataTable("SYS_NUMBER")

    'クラスに有る取引データテーブルを操作する時用
    Public Property TorihikiTable() As DataTable
        Get
            ' Returns the live table, not a copy. Row edits made through it are exactly what
            ' DataPreserve later writes.
            Return dtTorihikiTable
        End Get
        Set(ByVal value As DataTable)
            ' Replacing the table means the new one must carry the same column names, because
            ' ReadData and DataPreserve address every column by name.
            dtTorihikiTable = value
        End Set
    End Property

    'クラスに有る取引明細データテーブルを操作する時用
    Public Property TorihikiMeisaiTable() As DataTable
        Get
            Return dtTorihikiMeisaiTable
        End Get
        Set(ByVal value As DataTable)
            ' A replacement table keeps neither the two-column primary key nor the default sort
            ' set up in the constructor, unless it defines its own.
            dtTorihikiMeisaiTable = value
        End Set
    End Property

    '口座マスタテーブルを操作する時用
    Public Property KouzaMasterTable() As DataTable
        Get
            Return dtKouzaMasterTable
        End Get
        Set(ByVal value As DataTable)
            ' The RowDeleted handler is attached only to the table created by the constructor.
            ' After a replacement, deleting account rows no longer sets KouzaMasterDeleted.
            dtKouzaMasterTable = value
        End Set
    End Property

    '費目マスタテーブルを操作する時用
    Public Property HimokuMasterTable() As DataTable
        Get
            Return dtHimokuMasterTable
        End Get
        Set(ByVal value As DataTable)
            ' As with the account master, a replacement table is not wired to the delete handler,
            ' so HimokuMasterDeleted stops tracking deletions.
            dtHimokuMasterTable = value
        End Set
    End Property

    '番号管理情報を操作する時用
    Public Property NumberTable() As DataTable
        Get
            Return dtNumberTable
        End Get
        Set(ByVal value As DataTable)
            ' No method here reads or advances the counters. They are only seeded, loaded and
            ' saved.
            dtNumberTable = value
        End Set
    End Property

    '口座マスタ情報の削除が行われたかどうかを保持
    Private blnKouzaMasterDeleted As Boolean

    Public Property KouzaMasterDeleted() As Boolean
        Get
            ' True once any account-master row has been deleted since construction or the last
            ' ReadData. DataPreserve does not reset it, so after a save it still reports earlier
            ' deletions until a caller clears it through the setter.
            Return blnKouzaMasterDeleted
        End Get
        Set(ByVal value As Boolean)
            blnKouzaMasterDeleted = value
        End Set
    End Property

    '費目マスタ情報の削除が行われたかどうかを保持
    Private blnHimokuMasterDeleted As Boolean

    Public Property HimokuMasterDeleted() As Boolean
        Get
            ' Follows the same rules as KouzaMasterDeleted, but for the item master: set by the
            ' RowDeleted handler, cleared by the constructor and ReadData only.
            Return blnHimokuMasterDeleted
        End Get
        Set(ByVal value As Boolean)
            blnHimokuMasterDeleted = value
        End Set
    End Property

    ''' <summary>
    ''' One path serves both reading and writing. ReadData and Preserve(path) set it, and the
    ''' parameterless Preserve reuses it. If it is never set it stays Nothing, and the StreamWriter
    ''' in DataPreserve then fails inside its Try, giving 1.
    ''' </summary>
    Private strXmlPath As String

    Public Property XmlPath() As String
        Get
            Return strXmlPath
        End Get
        Set(ByVal value As String)
            strXmlPath = value
        End Set
    End Property

    ''' <summary>
    ''' クラスのイニシャライズ
    ''' </summary>
    Public Sub New()

        '取引データテーブルの内容を規定（取引NO、手入力取引なら参照する銀行口座マスタコード、取引日付、支払データSEQ、取引ヘッダフラグなど）
        Dim drRow As DataRow

        ' A DataColumn created without a type defaults to String. So TORIHIKI_NO, DATA_KIND,
        ' KOUZA_CODE and TEKIYOU hold text, and anything assigned to them is converted to a
        ' string.
        Dim colToriNo As New DataColumn("TORIHIKI_NO")
        Dim colSDate As New DataColumn("SHIHARAI_DATE", Type.GetType("System.DateTime"))
        Dim colSeq As New DataColumn("SEQ", Type.GetType("System.Int32"))
        Dim colDataKind As New DataColumn("DATA_KIND")
        Dim colKouzaCode As New DataColumn("KOUZA_CODE")
        Dim colTekiyou As New DataColumn("TEKIYOU")
        Dim colDeleteFlag As New DataColumn("DELETE_FLAG", Type.GetType("System.String"))
        Dim colUpDate As New DataColumn("UP_DATE", Type.GetType("System.DateTime"))

        dtTorihikiTable.Columns.Add(colToriNo)
        dtTorihikiTable.Columns.Add(colSDate)
        dtTorihikiTable.Columns.Add(colSeq)
        dtTorihikiTable.Columns.Add(colDataKind)
        dtTorihikiTable.Columns.Add(colKouzaCode)
        dtTorihikiTable.Columns.Add(colTekiyou)
        dtTorihikiTable.Columns.Add(colDeleteFlag)
        dtTorihikiTable.Columns.Add(colUpDate)

        ' TORIHIKI_NO alone is the key. Adding a row with a number already present throws a
        ' ConstraintException, and that includes a duplicate met by ReadData while loading the
        ' file.
        Dim keysTR(0) As DataColumn
        keysTR(0) = colToriNo
        dtTorihikiTable.PrimaryKey = keysTR

        ' TORIHIKI_NO is a string column, so the default view sorts it as text: "10" comes before
        ' "9" unless the numbers share a fixed width.
        dtTorihikiTable.DefaultView.Sort = "TORIHIKI_NO"

        '取引明細データテーブルの内容を規定（取引NO、明細NO、金額、金額発生方向、相手口座コード、相手費目コードなど）
        Dim colMToriNo As New DataColumn("TORIHIKI_NO")
        ' MEISAI_NO is Int32, so within one transaction the details sort numerically: 2 before 10.
        Dim colMisaiNo As New DataColumn("MEISAI_NO", Type.GetType("System.Int32"))
        Dim colMSeq As New DataColumn("SEQ", Type.GetType("System.Int32"))
        Dim colMToriDate As New DataColumn("TORIHIKI_DATE", Type.GetType("System.DateTime"))
        Dim colHimokuCode As New DataColumn("HIMOKU_CODE")
        Dim colMTekiyou As New DataColumn("TEKIYOU")
        Dim colKingakuInputValue As New DataColumn("KINGAKU_INPUT_VALUE")
        ' KINGAKU is Decimal, while KINGAKU_INPUT_VALUE just before it is untyped and keeps text.
        ' ReadData and DataPreserve copy the two separately, and nothing in this class keeps them
        ' in step.
        Dim colKingaku As New DataColumn("KINGAKU", Type.GetType("System.Decimal"))
        Dim colTransKouzaCode As New DataColumn("TRANS_KOUZA_CODE")
        Dim colTransHimokuCode As New DataColumn("TRANS_HIMOKU_CODE")
        Dim colTransToriNo As New DataColumn("TRANS_TORIHIKI_NO")
        ' TRANS_MEISAI_NO is Int32 and may be DBNull; ReadData feeds it through NzNull rather than
        ' storing raw text.
        Dim colTransMeisaiNo As New DataColumn("TRANS_MEISAI_NO", Type.GetType("System.Int32"))
        Dim colMDeleteFlag As New DataColumn("DELETE_FLAG")

        dtTorihikiMeisaiTable.Columns.Add(colMToriNo)
        dtTorihikiMeisaiTable.Columns.Add(colMisaiNo)
        dtTorihikiMeisaiTable.Columns.Add(colMSeq)
        dtTorihikiMeisaiTable.Columns.Add(colMToriDate)
        dtTorihikiMeisaiTable.Columns.Add(colHimokuCode)
        dtTorihikiMeisaiTable.Columns.Add(colMTekiyou)
        dtTorihikiMeisaiTable.Columns.Add(colKingakuInputValue)
        dtTorihikiMeisaiTable.Columns.Add(colKingaku)
        dtTorihikiMeisaiTable.Columns.Add(colTransKouzaCode)
        dtTorihikiMeisaiTable.Columns.Add(colTransHimokuCode)
        dtTorihikiMeisaiTable.Columns.Add(colTransToriNo)
        dtTorihikiMeisaiTable.Columns.Add(colTransMeisaiNo)
        dtTorihikiMeisaiTable.Columns.Add(colMDeleteFlag)

        ' The composite key makes a detail unique per pair. MEISAI_NO 1 may appear under two
        ' different transaction numbers, but not twice under the same one.
        Dim keysTM(1) As DataColumn
        keysTM(0) = colMToriNo
        keysTM(1) = colMisaiNo
        dtTorihikiMeisaiTable.PrimaryKey = keysTM

        ' Detail rows are ordered by transaction number as text, then by detail number
        ' numerically.
        dtTorihikiMeisaiTable.DefaultView.Sort = "TORIHIKI_NO , MEISAI_NO"

        '口座マスタの情報を定義
        Dim colKCode As New DataColumn("KOUZA_CODE")
        Dim colKName As New DataColumn("KOUZA_NAME")
        ' START_DATE and START_KINGAKU have no type, so they store strings. The Date from CDate or
        ' RtnDateYYYYMMDD and the 0 assigned below are converted to text on assignment.
        Dim colStartDate As New DataColumn("START_DATE")
        Dim colSKingaku As New DataColumn("START_KINGAKU")
        Dim colMemo As New DataColumn("KOUZA_MEMO")
        Dim colSortNo As New DataColumn("SORT_NO", Type.GetType("System.Int32"))

        dtKouzaMasterTable.Columns.Add(colKCode)
        dtKouzaMasterTable.Columns.Add(colKName)
        dtKouzaMasterTable.Columns.Add(colStartDate)
        dtKouzaMasterTable.Columns.Add(colSKingaku)
        dtKouzaMasterTable.Columns.Add(colMemo)
        dtKouzaMasterTable.Columns.Add(colSortNo)


        ' KOUZA_CODE is the key, so the seeded codes K001 and K002 cannot be added a second time.
        Dim keysKM(0) As DataColumn
        keysKM(0) = colKCode
        dtKouzaMasterTable.PrimaryKey = keysKM

        'デフォルトの口座情報を設定
        drRow = dtKouzaMasterTable.NewRow
        drRow.Item("KOUZA_CODE") = "K001"
        drRow.Item("KOUZA_NAME") = "現金"
        drRow.Item("START_DATE") = CDate("2000/04/01")
        drRow.Item("START_KINGAKU") = 0
        drRow.Item("SORT_NO") = 1
        dtKouzaMasterTable.Rows.Add(drRow)

        drRow = dtKouzaMasterTable.NewRow
        drRow.Item("KOUZA_CODE") = "K002"
        drRow.Item("KOUZA_NAME") = "普通預金"
        drRow.Item("START_DATE") = CDate("2000/04/01")
        drRow.Item("START_KINGAKU") = 0
        drRow.Item("SORT_NO") = 2
        dtKouzaMasterTable.Rows.Add(drRow)

        ' Committing marks the seeded rows Unchanged. RowState and GetChanges then treat them as
        ' original data rather than as pending additions.
        dtKouzaMasterTable.AcceptChanges()

        'RowDeletedイベントでマスタの削除時にフラグを設定する
        AddHandler dtKouzaMasterTable.RowDeleted, AddressOf Me.dtKouzaMasterTable_RowDeleted
        ' Starts clean: nothing has been deleted yet.
        blnKouzaMasterDeleted = False

        '費目マスタの情報を定義
        Dim colHCode As New DataColumn("HIMOKU_CODE")
        ' TYPE is untyped and so a String column, which is why both quoted and unquoted numbers
        ' assigned below end up as the same text.
        Dim colHType As New DataColumn("TYPE")
        Dim colHName As New DataColumn("HIMOKU_NAME")
        Dim colHKouzaCode As New DataColumn("USE_ONLY_KOUZA_CODE")
        Dim colHMemo As New DataColumn("HIMOKU_MEMO")
        ' SORT_NO is Int32 so that ordering by it is numeric. The seeded rows use 1 to 21,
        ' matching the number in each code H001 to H021.
        Dim colHSortNo As New DataColumn("SORT_NO", Type.GetType("System.Int32"))

        dtHimokuMasterTable.Columns.Add(colHCode)
        dtHimokuMasterTable.Columns.Add(colHType)
        dtHimokuMasterTable.Columns.Add(colHName)
        dtHimokuMasterTable.Columns.Add(colHKouzaCode)
        dtHimokuMasterTable.Columns.Add(colHMemo)
        dtHimokuMasterTable.Columns.Add(colHSortNo)


        Dim keysHM(0) As DataColumn
        keysHM(0) = colHCode
        ' HIMOKU_CODE is the key, so each of the 21 seeded codes may appear only once.
        dtHimokuMasterTable.PrimaryKey = keysHM

        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        ' The seeded TYPE codes are "1" for most items, "2" for H017, H019, H020 and H021, "3" for
        ' H011 and "4" for H018.
        drRow.Item("HIMOKU_CODE") = "H001"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "食費"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 1
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H002"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "被服費"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 2
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H003"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "教養、娯楽"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 3
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H004"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "交通費"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 4
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H005"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "日用品"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 5
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H006"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "雑費"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 6
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H007"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "医療費"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 7
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H008"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "美容費"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 8
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H009"
        ' The integer 1 is converted to "1" by the String column, so this row's TYPE matches the
        ' quoted "1" on its neighbours.
        drRow.Item("TYPE") = 1
        drRow.Item("HIMOKU_NAME") = "光熱費"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 9
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H010"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "水道代"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 10
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H011"
        drRow.Item("TYPE") = "3"
        drRow.Item("HIMOKU_NAME") = "資産間移動（出金）"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 11
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H012"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "通信費"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 12
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H013"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "交際費"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 13
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H014"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "保険料"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 14
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H015"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "使途不明"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 15
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H016"
        drRow.Item("TYPE") = "1"
        drRow.Item("HIMOKU_NAME") = "現金過超過調整"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 16
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H017"
        drRow.Item("TYPE") = "2"
        drRow.Item("HIMOKU_NAME") = "現金過不足調整"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 17
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H018"
        drRow.Item("TYPE") = "4"
        drRow.Item("HIMOKU_NAME") = "資産間移動（入金）"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 18
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H019"
        drRow.Item("TYPE") = "2"
        drRow.Item("HIMOKU_NAME") = "臨時収入"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 19
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H020"
        ' As at H009, the integer 2 is stored as the text "2".
        drRow.Item("TYPE") = 2
        drRow.Item("HIMOKU_NAME") = "給料"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 20
        dtHimokuMasterTable.Rows.Add(drRow)
        'デフォルトの費目マスタを設定
        drRow = dtHimokuMasterTable.NewRow
        drRow.Item("HIMOKU_CODE") = "H021"
        drRow.Item("TYPE") = "2"
        drRow.Item("HIMOKU_NAME") = "賞与"
        drRow.Item("USE_ONLY_KOUZA_CODE") = ""
        drRow.Item("HIMOKU_MEMO") = ""
        drRow.Item("SORT_NO") = 21
        dtHimokuMasterTable.Rows.Add(drRow)

        ' Commits the 21 seeded items as Unchanged before any edits can happen.
        dtHimokuMasterTable.AcceptChanges()

        'RowDeletedイベントでマスタの削除時にフラグを設定する
        AddHandler dtHimokuMasterTable.RowDeleted, AddressOf Me.dtHimokuMasterTable_RowDeleted
        blnHimokuMasterDeleted = False

        '番号管理情報の情報を定義
        Dim colKind As New DataColumn("NUMBER_KIND")
        ' NUMBER_KIND is untyped text and serves as the key. NUMBER_VALUE is Int32, so the
        ' counters hold whole numbers.
        Dim colValue As New DataColumn("NUMBER_VALUE", Type.GetType("System.Int32"))

        dtNumberTable.Columns.Add(colKind)
        dtNumberTable.Columns.Add(colValue)

        Dim keysNU(0) As DataColumn
        keysNU(0) = colKind
        ' One row per counter kind, so adding a second HIMOKU_CODE row would throw.
        dtNumberTable.PrimaryKey = keysNU


        '費目コードカウンタのデータを追加
        drRow = dtNumberTable.NewRow
        drRow.Item("NUMBER_KIND") = "HIMOKU_CODE"
        ' 21 equals the count of seeded items, H001 to H021.
        drRow.Item("NUMBER_VALUE") = 21
        dtNumberTable.Rows.Add(drRow)
        '口座コードカウンタのデータを追加
        drRow = dtNumberTable.NewRow
        drRow.Item("NUMBER_KIND") = "KOUZA_CODE"
        ' 2 equals the count of seeded accounts, K001 and K002.
        drRow.Item("NUMBER_VALUE") = 2
        dtNumberTable.Rows.Add(drRow)
        '取引No.カウンタのデータを追加
        drRow = dtNumberTable.NewRow
        drRow.Item("NUMBER_KIND") = "TORIHIKI_NO"
        ' Starts at 0 because no transactions are seeded.
        drRow.Item("NUMBER_VALUE") = 0
        dtNumberTable.Rows.Add(drRow)

        ' Commits the three counter rows so they start Unchanged.
        dtNumberTable.AcceptChanges()

    End Sub

    ''' <summary>
    ''' 家計簿データを読み込む
    ''' </summary>
    ''' <param name="p_strXmlPath">読み込み対象のXMLのパス</param>
    ''' <returns>処理結果(0=正常/1=異常)</returns>
    Public Function ReadData(ByVal p_strXmlPath) As Short

        ' The parameter has no type and so is an Object. The success path has no Return, so the
        ' function ends with the Short default 0, the documented success value. It returns 1 only
        ' when the file is missing. Exceptions from XElement.Load, from converting text to column
        ' types, or from duplicate keys are not caught and reach the caller.
        Dim drRow As DataRow

        'クラスに渡されたファイルパスを保持
        strXmlPath = p_strXmlPath

        ' A fresh load has no deletions, so both master flags are cleared before the tables are
        ' refilled.
        blnKouzaMasterDeleted = False
        blnHimokuMasterDeleted = False

        '取引データテーブルの内容を初期化
        dtTorihikiTable.Rows.Clear()
        '明細データテーブルの内容を初期化
        dtTorihikiMeisaiTable.Rows.Clear()
        '口座マスタテーブルの内容を初期化
        dtKouzaMasterTable.Rows.Clear()
        '費目マスタテーブルの内容を初期化
        dtHimokuMasterTable.Rows.Clear()
        '番号管理テーブルの内容を初期化
        dtNumberTable.Rows.Clear()


        'XMLファイルが存在しない場合（「ファイルを開く」の場合）は、何もしない
        If System.IO.File.Exists(strXmlPath) = False Then
            ' The tables were already emptied, defaults included, so this path leaves all five
            ' empty rather than reset to the constructor's data. The path is kept, so a later
            ' Preserve() creates the file there.
            Return 1
        End If

        ' Reads the whole file into memory. The root element's name is never checked; only its
        ' child sections are queried below.
        Dim xmlRoot As XElement = XElement.Load(strXmlPath)

        ' The XML axis selects the ITEM children of each TORIHIKI element under the root, in
        ' document order. A missing section yields no rows and leaves the table empty.
        Dim TR_ENUM = From TR In xmlRoot.<TORIHIKI>.<ITEM>
                      Select TR

        For Each x In TR_ENUM
            drRow = dtTorihikiTable.NewRow
            ' The key comes from an attribute, other fields from child elements. .Value on an
            ' element sequence gives the first match's text, or Nothing when the element is
            ' absent.
            drRow.Item("TORIHIKI_NO") = x.@TORIHIKI_NO
            ' RtnDateYYYYMMDD parses the text and drops any time of day. A missing element yields
            ' Nothing, which becomes the Date type's default value rather than DBNull.
            drRow.Item("SHIHARAI_DATE") = RtnDateYYYYMMDD(x.<SHIHARAI_DATE>.Value)
            ' Text is converted to the column's type on assignment, so a SEQ that is not a number
            ' throws here and stops the load.
            drRow.Item("SEQ") = x.<SEQ>.Value
            drRow.Item("DATA_KIND") = x.<DATA_KIND>.Value
            drRow.Item("KOUZA_CODE") = x.<KOUZA_CODE>.Value
            drRow.Item("TEKIYOU") = x.<TEKIYOU>.Value
            ' A missing or empty flag becomes "0", the same value DataPreserve writes for an empty
            ' flag.
            drRow.Item("DELETE_FLAG") = NzStr(x.<DELETE_FLAG>.Value, "0")
            drRow.Item("UP_DATE") = x.<UP_DATE>.Value
            ' A duplicate TORIHIKI_NO throws here, leaving the table partly filled and the later
            ' tables still empty.
            dtTorihikiTable.Rows.Add(drRow)

        Next
        '初期化時の行追加をコミット
        dtTorihikiTable.AcceptChanges()


        Dim TM_ENUM = From TM In xmlRoot.<TORIHIKI_MEISAI>.<ITEM>
                     Select TM

        For Each x In TM_ENUM
            drRow = dtTorihikiMeisaiTable.NewRow
            drRow.Item("TORIHIKI_NO") = x.@TORIHIKI_NO
            ' The attribute's text is converted to Int32 for MEISAI_NO, and together with
            ' TORIHIKI_NO it must be unique.
            drRow.Item("MEISAI_NO") = x.@MEISAI_NO
            drRow.Item("SEQ") = x.<SEQ>.Value
            drRow.Item("TORIHIKI_DATE") = RtnDateYYYYMMDD(x.<TORIHIKI_DATE>.Value)
            drRow.Item("HIMOKU_CODE") = x.<HIMOKU_CODE>.Value
            drRow.Item("TEKIYOU") = x.<TEKIYOU>.Value
            drRow.Item("KINGAKU_INPUT_VALUE") = x.<KINGAKU_INPUT_VALUE>.Value
            ' The text is parsed into the Decimal column.
            drRow.Item("KINGAKU") = x.<KINGAKU>.Value
            drRow.Item("TRANS_KOUZA_CODE") = x.<TRANS_KOUZA_CODE>.Value
            drRow.Item("TRANS_HIMOKU_CODE") = x.<TRANS_HIMOKU_CODE>.Value
            drRow.Item("TRANS_TORIHIKI_NO") = x.<TRANS_TORIHIKI_NO>.Value
            ' DataPreserve writes a DBNull TRANS_MEISAI_NO as an empty element. NzNull turns that
            ' empty text back into DBNull, because an empty string cannot be stored in the Int32
            ' column. The null therefore survives a save and reload.
            drRow.Item("TRANS_MEISAI_NO") = NzNull(x.<TRANS_MEISAI_NO>.Value)
            drRow.Item("DELETE_FLAG") = NzStr(x.<DELETE_FLAG>.Value, "0")

            dtTorihikiMeisaiTable.Rows.Add(drRow)

        Next
        '初期化時の行追加をコミット
        dtTorihikiMeisaiTable.AcceptChanges()


        Dim KM_ENUM = From KM In xmlRoot.<MST_KOUZA>.<ITEM>
                      Select KM

        For Each x In KM_ENUM
            drRow = dtKouzaMasterTable.NewRow
            drRow.Item("KOUZA_CODE") = x.@KOUZA_CODE
            drRow.Item("KOUZA_NAME") = x.<KOUZA_NAME>.Value
            ' The date is parsed with its time dropped, then stored as text, because START_DATE is
            ' an untyped column.
            drRow.Item("START_DATE") = RtnDateYYYYMMDD(x.<START_DATE>.Value)
            drRow.Item("START_KINGAKU") = x.<START_KINGAKU>.Value
            drRow.Item("KOUZA_MEMO") = x.<KOUZA_MEMO>.Value
            ' SORT_NO text is converted to Int32.
            drRow.Item("SORT_NO") = x.<SORT_NO>.Value
            dtKouzaMasterTable.Rows.Add(drRow)
        Next
        '初期化時の行追加をコミット
        dtKouzaMasterTable.AcceptChanges()


        Dim HM_ENUM = From HM In xmlRoot.<MST_HIMOKU>.<ITEM>
                      Select HM

        For Each x In HM_ENUM
            drRow = dtHimokuMasterTable.NewRow
            drRow.Item("HIMOKU_CODE") = x.@HIMOKU_CODE
            ' TYPE is copied as text, keeping whatever code the file holds.
            drRow.Item("TYPE") = x.<TYPE>.Value
            drRow.Item("HIMOKU_NAME") = x.<HIMOKU_NAME>.Value
            drRow.Item("USE_ONLY_KOUZA_CODE") = x.<USE_ONLY_KOUZA_CODE>.Value
            drRow.Item("HIMOKU_MEMO") = x.<HIMOKU_MEMO>.Value
            drRow.Item("SORT_NO") = x.<SORT_NO>.Value
            dtHimokuMasterTable.Rows.Add(drRow)
        Next
        '初期化時の行追加をコミット
        dtHimokuMasterTable.AcceptChanges()

        Dim NM_ENUM = From NM In xmlRoot.<SYS_NUMBER>.<ITEM>
                      Select NM

        For Each x In NM_ENUM
            drRow = dtNumberTable.NewRow
            ' Counters come only from the file. The seeded values were cleared, so any kind
            ' missing from the file has no row afterwards.
            drRow.Item("NUMBER_KIND") = x.@NUMBER_KIND
            drRow.Item("NUMBER_VALUE") = x.<NUMBER_VALUE>.Value
            dtNumberTable.Rows.Add(drRow)
        Next
        '初期化時の行追加をコミット
        dtNumberTable.AcceptChanges()


    End Function

    ''' <summary>
    ''' 家計簿データを書き出す（必ず同じファイルパスに上書き）
    ''' </summary>
    ''' <returns>処理結果(0=正常/1=異常)</returns>
    Public Function Preserve() As Short

        ' Writes to the path from the last ReadData or Preserve(path). Before either has run it is
        ' Nothing, and DataPreserve returns 1.
        Return DataPreserve()

    End Function

    ''' <summary>
    ''' 家計簿データを書き出す（ファイルパスを任意に選択できる）
    ''' </summary>
    ''' <param name="p_strXmlPath">保存先のファイルパス</param>
    ''' <returns>処理結果(0=正常/1=異常)</returns>
    Public Function Preserve(ByVal p_strXmlPath As String) As Short

        'クラスに渡されたファイルパスを保持
        strXmlPath = p_strXmlPath

        ' The path was stored before saving, so it stays the target for later Preserve() calls
        ' even if this save fails.
        Return DataPreserve()

    End Function

    ''' <summary>
    ''' データの書き出し
    ''' </summary>
    ''' <returns>処理結果(0=正常/1=異常)</returns>
    Private Function DataPreserve() As Short

        ' The document is built fully in memory first. An error while building returns 1 before
        ' the file is opened, leaving any existing file untouched.
        Dim writeDoc As New XDocument
        ' Declares UTF-8, which matches the default encoding of the StreamWriter that writes the
        ' file.
        writeDoc.Declaration = New XDeclaration("1.0", "utf-8", Nothing)

        Try
            ' Every section hangs under one ROOT element. ReadData queries the sections beneath
            ' the root without checking its name.
            Dim writeRoot As New XElement("ROOT")
            writeDoc.Add(writeRoot)
            Dim writeData As XElement

            '取引データテーブル
            Dim writeTR As New XElement("TORIHIKI")
            writeRoot.Add(writeTR)
            Dim writeTRItem As XElement
            ' Rows are written in the table's storage order, not the sorted DefaultView order. The
            ' file therefore follows insertion order.
            For i = 0 To dtTorihikiTable.Rows.Count - 1
                writeTRItem = New XElement("ITEM")
                ' Key fields go out as attributes and everything else as child elements, which is
                ' the shape ReadData expects.
                writeTRItem.Add(New XAttribute("TORIHIKI_NO", dtTorihikiTable.Rows(i).Item("TORIHIKI_NO")))

                writeData = New XElement("SHIHARAI_DATE")
                ' The Date returned here is written by XElement in XML date-time form, with the
                ' time of day already dropped. A DBNull date reaches CDate and fails, ending in
                ' the build-error message.
                writeData.Add(RtnDateYYYYMMDD(dtTorihikiTable.Rows(i).Item("SHIHARAI_DATE")))
                writeTRItem.Add(writeData)

                writeData = New XElement("SEQ")
                writeData.Add(dtTorihikiTable.Rows(i).Item("SEQ"))
                writeTRItem.Add(writeData)

                writeData = New XElement("DATA_KIND")
                writeData.Add(dtTorihikiTable.Rows(i).Item("DATA_KIND"))
                writeTRItem.Add(writeData)

                writeData = New XElement("KOUZA_CODE")
                writeData.Add(dtTorihikiTable.Rows(i).Item("KOUZA_CODE"))
                writeTRItem.Add(writeData)

                writeData = New XElement("TEKIYOU")
                writeData.Add(dtTorihikiTable.Rows(i).Item("TEKIYOU"))
                writeTRItem.Add(writeData)

                writeData = New XElement("DELETE_FLAG")
                ' A null or empty flag is saved as "0".
                writeData.Add(NzStr(dtTorihikiTable.Rows(i).Item("DELETE_FLAG"), "0"))
                writeTRItem.Add(writeData)

                writeData = New XElement("UP_DATE")
                ' UP_DATE is written as the stored value, without the date trimming used for
                ' SHIHARAI_DATE.
                writeData.Add(dtTorihikiTable.Rows(i).Item("UP_DATE"))
                writeTRItem.Add(writeData)
                writeTR.Add(writeTRItem)

            Next
            'コミット
            dtTorihikiTable.AcceptChanges()


            '取引明細データテーブル
            Dim writeTM As New XElement("TORIHIKI_MEISAI")
            writeRoot.Add(writeTM)
            Dim writeTMItem As XElement
            For i = 0 To dtTorihikiMeisaiTable.Rows.Count - 1
                writeTMItem = New XElement("ITEM")
                ' The composite key is written as two attributes, matching how ReadData reads
                ' TORIHIKI_NO and MEISAI_NO.
                writeTMItem.Add(New XAttribute("TORIHIKI_NO", dtTorihikiMeisaiTable.Rows(i).Item("TORIHIKI_NO")))
                writeTMItem.Add(New XAttribute("MEISAI_NO", dtTorihikiMeisaiTable.Rows(i).Item("MEISAI_NO")))

                writeData = New XElement("SEQ")
                writeData.Add(dtTorihikiMeisaiTable.Rows(i).Item("SEQ"))
                writeTMItem.Add(writeData)

                writeData = New XElement("TORIHIKI_DATE")
                writeData.Add(RtnDateYYYYMMDD(dtTorihikiMeisaiTable.Rows(i).Item("TORIHIKI_DATE")))
                writeTMItem.Add(writeData)

                writeData = New XElement("HIMOKU_CODE")
                writeData.Add(dtTorihikiMeisaiTable.Rows(i).Item("HIMOKU_CODE"))
                writeTMItem.Add(writeData)

                writeData = New XElement("TEKIYOU")
                writeData.Add(dtTorihikiMeisaiTable.Rows(i).Item("TEKIYOU"))
                writeTMItem.Add(writeData)

                writeData = New XElement("KINGAKU_INPUT_VALUE")
                writeData.Add(dtTorihikiMeisaiTable.Rows(i).Item("KINGAKU_INPUT_VALUE"))
                writeTMItem.Add(writeData)

                writeData = New XElement("KINGAKU")
                writeData.Add(dtTorihikiMeisaiTable.Rows(i).Item("KINGAKU"))
                writeTMItem.Add(writeData)

                writeData = New XElement("TRANS_KOUZA_CODE")
                writeData.Add(dtTorihikiMeisaiTable.Rows(i).Item("TRANS_KOUZA_CODE"))
                writeTMItem.Add(writeData)

                writeData = New XElement("TRANS_HIMOKU_CODE")
                writeData.Add(dtTorihikiMeisaiTable.Rows(i).Item("TRANS_HIMOKU_CODE"))
                writeTMItem.Add(writeData)

                writeData = New XElement("TRANS_TORIHIKI_NO")
                writeData.Add(dtTorihikiMeisaiTable.Rows(i).Item("TRANS_TORIHIKI_NO"))
                writeTMItem.Add(writeData)

                writeData = New XElement("TRANS_MEISAI_NO")
                ' A DBNull value becomes an empty element, which NzNull turns back into DBNull on
                ' load.
                writeData.Add(dtTorihikiMeisaiTable.Rows(i).Item("TRANS_MEISAI_NO"))
                writeTMItem.Add(writeData)

                writeData = New XElement("DELETE_FLAG")
                writeData.Add(NzStr(dtTorihikiMeisaiTable.Rows(i).Item("DELETE_FLAG"), "0"))
                writeTMItem.Add(writeData)

                writeTM.Add(writeTMItem)
            Next
            'コミット
            dtTorihikiMeisaiTable.AcceptChanges()

            '口座マスタテーブル
            Dim writeKM As New XElement("MST_KOUZA")
            ' After this loop, AcceptChanges removes the skipped deleted rows for good. From then
            ' on they are neither in the file nor recoverable with RejectChanges.
            writeRoot.Add(writeKM)
            Dim writeKMItem As XElement
            For i = 0 To dtKouzaMasterTable.Rows.Count - 1
                ' Deleted rows are skipped because reading Item on a row in the Deleted state
                ' throws DeletedRowInaccessibleException.
                If dtKouzaMasterTable.Rows(i).RowState <> DataRowState.Deleted Then
                    '削除行はセーブしない
                    writeKMItem = New XElement("ITEM")
                    writeKMItem.Add(New XAttribute("KOUZA_CODE", dtKouzaMasterTable.Rows(i).Item("KOUZA_CODE")))

                    writeData = New XElement("KOUZA_NAME")
                    writeData.Add(dtKouzaMasterTable.Rows(i).Item("KOUZA_NAME"))
                    writeKMItem.Add(writeData)

                    writeData = New XElement("START_DATE")
                    writeData.Add(RtnDateYYYYMMDD(dtKouzaMasterTable.Rows(i).Item("START_DATE")))
                    writeKMItem.Add(writeData)

                    writeData = New XElement("START_KINGAKU")
                    writeData.Add(dtKouzaMasterTable.Rows(i).Item("START_KINGAKU"))
                    writeKMItem.Add(writeData)

                    writeData = New XElement("KOUZA_MEMO")
                    writeData.Add(dtKouzaMasterTable.Rows(i).Item("KOUZA_MEMO"))
                    writeKMItem.Add(writeData)

                    writeData = New XElement("SORT_NO")
                    writeData.Add(dtKouzaMasterTable.Rows(i).Item("SORT_NO"))
                    writeKMItem.Add(writeData)


                    writeKM.Add(writeKMItem)
                End If
            Next
            'コミット
            dtKouzaMasterTable.AcceptChanges()

            '費目マスタテーブル
            Dim writeHM As New XElement("MST_HIMOKU")
            writeRoot.Add(writeHM)
            Dim writeHMItem As XElement
            For i = 0 To dtHimokuMasterTable.Rows.Count - 1
                ' The same Deleted check as the account master, for the same reason.
                If dtHimokuMasterTable.Rows(i).RowState <> DataRowState.Deleted Then
                    '削除行はセーブしない
                    writeHMItem = New XElement("ITEM")
                    writeHMItem.Add(New XAttribute("HIMOKU_CODE", dtHimokuMasterTable.Rows(i).Item("HIMOKU_CODE")))

                    writeData = New XElement("TYPE")
                    writeData.Add(dtHimokuMasterTable.Rows(i).Item("TYPE"))
                    writeHMItem.Add(writeData)

                    writeData = New XElement("HIMOKU_NAME")
                    writeData.Add(dtHimokuMasterTable.Rows(i).Item("HIMOKU_NAME"))
                    writeHMItem.Add(writeData)

                    writeData = New XElement("USE_ONLY_KOUZA_CODE")
                    writeData.Add(dtHimokuMasterTable.Rows(i).Item("USE_ONLY_KOUZA_CODE"))
                    writeHMItem.Add(writeData)

                    writeData = New XElement("HIMOKU_MEMO")
                    writeData.Add(dtHimokuMasterTable.Rows(i).Item("HIMOKU_MEMO"))
                    writeHMItem.Add(writeData)

                    writeData = New XElement("SORT_NO")
                    writeData.Add(dtHimokuMasterTable.Rows(i).Item("SORT_NO"))
                    writeHMItem.Add(writeData)


                    writeHM.Add(writeHMItem)

                End If

            Next
            'コミット
            dtHimokuMasterTable.AcceptChanges()

            '番号管理テーブル
            Dim writeNM As New XElement("SYS_NUMBER")
            writeRoot.Add(writeNM)
            Dim writeNMItem As XElement
            ' All counter rows are written, each kind as an attribute and its value as a child
            ' element.
            For i = 0 To dtNumberTable.Rows.Count - 1
                writeNMItem = New XElement("ITEM")
                writeNMItem.Add(New XAttribute("NUMBER_KIND", dtNumberTable.Rows(i).Item("NUMBER_KIND")))

                writeData = New XElement("NUMBER_VALUE")
                writeData.Add(dtNumberTable.Rows(i).Item("NUMBER_VALUE"))
                writeNMItem.Add(writeData)

                writeNM.Add(writeNMItem)
            Next
            'コミット
            dtNumberTable.AcceptChanges()

        Catch ex As Exception
            ' Shows the exception text and returns 1. Nothing has been written to disk at this
            ' point.
            MsgBox(ex.Message, , "XML作成中エラー")
            Return 1
        End Try

        ' Every table was already committed while the document was being built. If this write
        ' fails, the tables still show no pending changes and the deleted master rows are gone.
        Try
            ' Creates the file or overwrites it at strXmlPath, using UTF-8. A Nothing or
            ' unreachable path throws, and the Catch below handles it.
            Dim xmlWriter As New StreamWriter(strXmlPath)

            ' XDocument.ToString leaves the declaration out, so it is written on its own first.
            xmlWriter.Write(writeDoc.Declaration)

            xmlWriter.Write(writeDoc.ToString())

            ' Closing flushes the buffered text to the file and releases it.
            xmlWriter.Close()
        Catch ex As Exception
            MsgBox(ex.Message, , "XMLファイル作成中エラー")
            Return 1
        End Try

        ' 0 is reached only after both the build and the write have succeeded.
        Return 0

    End Function

    ''' <summary>
    ''' 口座マスタのデータ削除イベント
    ''' </summary>
    ''' <remarks>削除を確認した後にフラグを変更する場合、削除前のイベントで変更を捕らえることになるが、
    ''' 削除前イベントでフラグを変更すると、削除が中止された場合に上手く動かなくなるため、
    ''' フラグを変更するタイミングを削除後イベントに移行することで、削除が中止された場合の
    ''' 不具合を避けている</remarks>
    Private Sub dtKouzaMasterTable_RowDeleted()

        ' Runs after each row deletion in the account master. Only the constructor and ReadData
        ' set it back to False.
        blnKouzaMasterDeleted = True

    End Sub

    ''' <summary>
    ''' 費目マスタのデータ削除イベント
    ''' </summary>
    ''' <remarks>削除を確認した後にフラグを変更する場合、削除前のイベントで変更を捕らえることになるが、
    ''' 削除前イベントでフラグを変更すると、削除が中止された場合に上手く動かなくなるため、
    ''' フラグを変更するタイミングを削除後イベントに移行することで、削除が中止された場合の
    ''' 不具合を避けている</remarks>
    Private Sub dtHimokuMasterTable_RowDeleted()

        ' Runs after each row deletion in the item master, with the same reset rules as the
        ' account flag.
        blnHimokuMasterDeleted = True

    End Sub

    ''' <summary>
    ''' Null値を任意の値に変換するDB関数風の実装
    ''' </summary>
    ''' <param name="p_Value">対象の値</param>
    ''' <param name="p_RepStr">Null値の場合に置き換える文字列</param>
    ''' <returns>変換後の値</returns>
    Private Function NzStr(ByVal p_Value As Object, ByVal p_RepStr As String) As String

        ' Nothing, DBNull and the empty string all give the replacement; any other value is
        ' returned converted to String. With "0" as the replacement, an empty DELETE_FLAG gives
        ' "0" and "1" stays "1". The DBNull test runs before the string comparison.
        If p_Value Is Nothing Then
            Return p_RepStr
        ElseIf IsDBNull(p_Value) Then
            Return p_RepStr
        ElseIf p_Value = "" Then
            Return p_RepStr
        Else
            Return p_Value
        End If

    End Function

    ''' <summary>
    ''' Null値を任意の値に変換するDB関数風の実装
    ''' </summary>
    ''' <param name="p_objValue">対象の値</param>
    ''' <returns>変換後の値</returns>
    Private Function NzNull(ByVal p_objValue As Object) As Object

        ' Nothing or an empty string becomes DBNull, and anything else is returned unchanged.
        ' ReadData uses it so the Int32 TRANS_MEISAI_NO column receives either a number's text or
        ' DBNull.
        If p_objValue Is Nothing Then
            Return DBNull.Value
        ElseIf p_objValue = "" Then
            Return DBNull.Value
        Else
            Return p_objValue
        End If

    End Function

    ''' <summary>
    ''' 日付をYYYYMMDD形式の値に変換
    ''' </summary>
    ''' <param name="p_objValue">対象の値</param>
    ''' <returns>変換後の値</returns>
    Private Function RtnDateYYYYMMDD(ByVal p_objValue As Object) As Date

        ' Nothing returns the Date type's default value. Any other value is parsed by CDate and
        ' formatted as "yyyy/MM/dd" text, which is converted back into the Date return type. A
        ' value at 15:30 therefore comes back as midnight of the same day.
        If p_objValue Is Nothing Then
            Return Nothing
        Else
            Return Format(CDate(p_objValue), "yyyy/MM/dd")
        End If

    End Function

    ''' <summary>
    ''' データテーブルをクリア
    ''' </summary>
    Public Sub DisposeData()

        ' Rows are emptied before Dispose, so any caller still holding a table from the properties
        ' sees it empty.
        dtKouzaMasterTable.Rows.Clear()
        dtHimokuMasterTable.Rows.Clear()
        dtTorihikiMeisaiTable.Rows.Clear()
        dtTorihikiTable.Rows.Clear()
        dtNumberTable.Rows.Clear()

        dtKouzaMasterTable.Dispose()
        dtHimokuMasterTable.Dispose()
        dtTorihikiMeisaiTable.Dispose()
        dtTorihikiTable.Dispose()
        dtNumberTable.Dispose()

    End Sub

End Class
