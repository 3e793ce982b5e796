' Reads a comma-separated Shift_JIS file into an in-memory table and lets the caller map its
' columns onto five transaction fields. It also lists category values not yet in the category
' master, then creates those categories and saves one transaction per CSV row. The expected call
' order is: set CsvPath, KouzaCode and IsHeadFirstLine; call ReadCsvFile, which fills
' ColNameArray; fill 列名 and 列名選択インデックス in SettingColName; call SetNewHimoku; set タイプ on each
' NewlyHimoku row; then call CheckBefImport and ImportData. dtImportCsvData, dtSettingColName and
' dtNewlyHimoku carry the state between these calls, and ProcStep records how far the sequence has
' got.
Imports System.Text
Imports System.Data.DataTableExtensions
Imports System.Linq
Imports KakeiboExDataAccess

Public Class clsImport
    '
    '   Program ID : clsImport
    '
    '   Function   : MyKakeibo CSV取込ロジッククラス
    '
    '   History    : 2015.06.01 New
    '

    Const C_SHIHARAIHIDUKE_ROWNO As Integer = 0
    ''' <summary>
    ''' These row indices, together with the 0 for the payment date above, follow the order in which
    ''' New adds rows to dtSettingColName, so the two must change together.
    ''' </summary>
    Const C_TORIHIKIHIDUKE_ROWNO As Integer = 1
    Const C_HIMOKU_ROWNO As Integer = 2
    Const C_TEKIYOU_ROWNO As Integer = 3
    Const C_KINGAKU_ROWNO As Integer = 4

    ''' <summary>
    ''' Starts at 0. ReadCsvFile sets it to 1 when it completes, CheckBefImport sets it to 2 when it
    ''' passes, and ImportData sets it back to 1 at its normal end. The early exits for a missing
    ''' file, a column-count mismatch or a rejected new category leave it unchanged.
    ''' </summary>
    Private intProcStep As Int16 = 0
    Public ReadOnly Property ProcStep As Int16
        Get
            Return intProcStep
        End Get
    End Property

    Private strCsvPath As String = ""
    Private strKouzaCode As String = ""
    Public Property CsvPath As String
        Get
            Return strCsvPath
        End Get
        Set(value As String)
            strCsvPath = value
        End Set
    End Property

    Public Property KouzaCode As String
        Get
            Return strKouzaCode
        End Get
        Set(value As String)
            strKouzaCode = value
        End Set
    End Property

    ''' <summary>
    ''' ReadCsvFile sets this to "&lt;n&gt;行読み込みしました。", where n counts only the rows it kept, a
    ''' header row included.
    ''' </summary>
    Private strParseResult As String = ""
    Public Property ParseResult As String
        Get
            Return strParseResult
        End Get
        Set(value As String)
            strParseResult = value
        End Set
    End Property

    Private intImportDataRowCount As Int64 = 0
    Public Property ImportDataRowCount As Int64
        Get
            Return intImportDataRowCount
        End Get
        Set(value As Int64)
            intImportDataRowCount = value
        End Set
    End Property

    ''' <summary>
    ''' When True, the kept row numbered 1 is a header: SetColName takes column names from it, and
    ''' SetNewHimoku and ImportData skip it.
    ''' </summary>
    Private blnIsHeadFirstLine As Boolean = True
    Public Property IsHeadFirstLine As Boolean
        Get
            Return blnIsHeadFirstLine
        End Get
        Set(value As Boolean)
            blnIsHeadFirstLine = value
        End Set
    End Property
    ''' <summary>
    ''' Holds one name per CSV column, filled by SetColName. Entry k describes table column k+1,
    ''' that is "列" &amp; (k+1), because column 0 of the import table is 行番号.
    ''' </summary>
    Private strColNameArray As String()
    Public Property ColNameArray As String()
        Get
            Return strColNameArray
        End Get
        Set(value As String())
            strColNameArray = value
        End Set
    End Property

    ''' <summary>
    ''' Has five rows, one per target field. CheckBefImport requires 列名 to be non-empty, and
    ''' ImportData reads 列名選択インデックス as a column index into dtImportCsvData, where 0 is 行番号.
    ''' </summary>
    Private dtSettingColName As DataTable
    Public Property SettingColName As DataTable
        Get
            Return dtSettingColName
        End Get
        Set(value As DataTable)
            dtSettingColName = value
        End Set
    End Property


    Private intColNoDate As Int16 = 0
    Public Property ColNoDate As Int16
        Get
            Return intColNoDate
        End Get
        Set(value As Int16)
            intColNoDate = value
        End Set
    End Property

    Private intColNoHimoku As Int16 = 0
    Public Property ColNoHimoku As Int16
        Get
            Return intColNoHimoku
        End Get
        Set(value As Int16)
            intColNoHimoku = value
        End Set
    End Property

    Private intColNoTekiyo As Int16 = 0
    Public Property ColNoTekiyo As Int16
        Get
            Return intColNoTekiyo
        End Get
        Set(value As Int16)
            intColNoTekiyo = value
        End Set
    End Property


    Private intColNoInpay As Int16 = 0
    Public Property ColNoInpay As Int16
        Get
            Return intColNoInpay
        End Get
        Set(value As Int16)
            intColNoInpay = value
        End Set
    End Property

    Private intColNoOutPay As Int16 = 0
    Public Property ColNoOutPay As Int16
        Get
            Return intColNoOutPay
        End Get
        Set(value As Int16)
            intColNoOutPay = value
        End Set
    End Property

    Private intColNoKingaku As Int16 = 0
    Public Property ColNoKingaku As Int16
        Get
            Return intColNoKingaku
        End Get
        Set(value As Int16)
            intColNoKingaku = value
        End Set
    End Property

    ''' <summary>
    ''' Lists distinct CSV category names that the master lacks. Each row needs a タイプ before
    ''' CheckBefImport passes, and ImportData resolves that タイプ by name in HimokuType.
    ''' </summary>
    Private dtNewlyHimoku As DataTable
    Public Property NewlyHimoku As DataTable
        Get
            Return dtNewlyHimoku
        End Get
        Set(value As DataTable)
            dtNewlyHimoku = value
        End Set
    End Property

    ''' <summary>
    ''' ImportData resets this to False on both of its exit paths.
    ''' </summary>
    Private blnProcessing As Boolean = False
    Public Property Processing As Boolean
        Get
            Return blnProcessing
        End Get
        Set(value As Boolean)
            blnProcessing = value
        End Set
    End Property

    ''' <summary>
    ''' Percentage of joined rows processed, divided by all rows of the import table (header and
    ''' unmatched rows included), so it can stop below 100. Each pass of ImportData restarts it from
    ''' 0.
    ''' </summary>
    Private intProgress As Int16 = 0
    Public ReadOnly Property Progress As Int16
        Get
            Return intProgress
        End Get
    End Property

    Private strErrorMessage As String = ""
    Public ReadOnly Property ErrorMessage As String
        Get
            Return strErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Column 0 is "行番号" (Int64) and columns 1..n are "列1".."列n". ReadCsvFile rebuilds the whole
    ''' table on each call.
    ''' </summary>
    Private dtImportCsvData As New Data.DataTable("CSVDATA")
    ''' <summary>
    ''' Builds the five mapping rows with empty 列名 so CheckBefImport rejects them until the caller
    ''' fills them. Builds an empty new-category table with name, type and type-index columns.
    ''' </summary>
    Public Sub New()
        Dim R As DataRow
        Dim Col As DataColumn

        dtSettingColName = New DataTable("SettingColName")
        Col = New DataColumn("項目名")
        Dim Col2 = New DataColumn("列名")
        Dim Col3 = New DataColumn("列名選択インデックス")
        dtSettingColName.Columns.Add(Col)
        dtSettingColName.Columns.Add(Col2)
        dtSettingColName.Columns.Add(Col3)
        R = dtSettingColName.NewRow
        R("項目名") = "支払日付"
        R("列名") = ""
        dtSettingColName.Rows.Add(R)
        R = dtSettingColName.NewRow
        R("項目名") = "取引日付"
        R("列名") = ""
        dtSettingColName.Rows.Add(R)
        R = dtSettingColName.NewRow
        R("項目名") = "費目"
        R("列名") = ""
        dtSettingColName.Rows.Add(R)
        R = dtSettingColName.NewRow
        R("項目名") = "摘要"
        R("列名") = ""
        dtSettingColName.Rows.Add(R)
        R = dtSettingColName.NewRow
        R("項目名") = "金額"
        R("列名") = ""
        dtSettingColName.Rows.Add(R)

        dtNewlyHimoku = New DataTable("NEWHIMOKU")
        Dim Colx As New DataColumn("費目名")
        dtNewlyHimoku.Columns.Add(Colx)
        Dim Coly As New DataColumn("タイプ")
        dtNewlyHimoku.Columns.Add(Coly)
        Dim Colz As New DataColumn("タイプ選択インデックス")
        dtNewlyHimoku.Columns.Add(Colz)
    End Sub

    ''' <summary>
    ''' Loads the CSV into dtImportCsvData, replacing any earlier contents. It clears ErrorMessage
    ''' first, so a non-empty ErrorMessage afterwards means the load failed.
    ''' </summary>
    Public Sub ReadCsvFile()

        strErrorMessage = ""

        If System.IO.File.Exists(strCsvPath) = False Then
            strErrorMessage = "ファイルが存在しません。"
            Exit Sub
        End If
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser _
            (strCsvPath, Encoding.GetEncoding("Shift_JIS"))
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.SetDelimiters(",")

            ' -1 means the columns have not been built yet; the first kept row fixes the column
            ' count for the rest of the file.
            Dim intColCount As Int16 = -1
            Dim R As DataRow
            Dim intRowNo As Int64 = 0


            dtImportCsvData.Rows.Clear()
            dtImportCsvData.Columns.Clear()
            Do Until MyReader.EndOfData
                Dim currentRow As String() = MyReader.ReadFields()
                Dim currentField As String
                Dim ColNum As Int16


                currentField = ""

                ' After this loop currentField holds the last field of the row. The test below
                ' therefore keeps a row only when its last field is non-empty: "a,b," is skipped
                ' and does not advance 行番号, so 行番号 counts kept rows, not file lines.
                For i As Int16 = 0 To currentRow.Length - 1
                    currentField = currentRow(i)
                Next

                If currentField <> "" Then
                    intRowNo += 1

                    If intColCount = -1 Then
                        Dim R_Col As DataColumn
                        Dim j As Int16


                        intColCount = currentRow.Length
                        dtImportCsvData.Columns.Clear()
                        R_Col = New DataColumn("行番号", Type.GetType("System.Int64"))
                        dtImportCsvData.Columns.Add(R_Col)
                        For j = 0 To intColCount - 1
                            R_Col = New DataColumn("列" & j + 1)
                            dtImportCsvData.Columns.Add(R_Col)
                        Next
                    End If

                    '1行目のカラム数と1行目以降の項目数が異なっていればエラー
                    If intColCount <> currentRow.Length Then
                        ' On a mismatch both tables are emptied, and ParseResult,
                        ' ImportDataRowCount and ProcStep keep their previous values.
                        strErrorMessage = "CSVの列数が1行目と一致しません。"
                        dtImportCsvData.Rows.Clear()
                        dtImportCsvData.Columns.Clear()
                        Exit Sub
                    End If
                    ' ColNum is incremented before each store, so cells land in columns 1..n and
                    ' column 0 keeps the row number. A line break inside a quoted field becomes a
                    ' space.
                    ColNum = 0
                    R = dtImportCsvData.NewRow
                    R("行番号") = intRowNo
                    For Each MyCell In currentRow
                        ColNum += 1
                        MyCell = MyCell.Replace(vbCrLf, " ")
                        R(ColNum) = MyCell
                    Next
                    dtImportCsvData.Rows.Add(R)

                End If
            Loop

            strParseResult = intRowNo & "行読み込みしました。"
            intImportDataRowCount = intRowNo

            ' SetColName is skipped for an empty file, because its header branch reads Rows(0).
            If intRowNo > 0 Then
                SetColName()
            End If

            intProcStep = 1
        End Using


    End Sub

    ''' <summary>
    ''' Builds ColNameArray from the current table. Example: three CSV columns give four table
    ''' columns, so ReDim uses upper bound 2 and yields three names. These are either "列名1".."列名3"
    ''' or, with a header, the first row's cells 1..3. An empty table leaves the array untouched.
    ''' </summary>
    Public Sub SetColName()
        If dtImportCsvData.Columns.Count > 0 Then
            ReDim strColNameArray(dtImportCsvData.Columns.Count - 2)
            If IsHeadFirstLine = False Then
                For i As Int16 = 1 To dtImportCsvData.Columns.Count - 1
                    strColNameArray(i - 1) = "列名" & i
                Next
            Else
                For i As Int16 = 1 To dtImportCsvData.Columns.Count - 1
                    strColNameArray(i - 1) = dtImportCsvData.Rows(0)(i)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' p_intCsvColNo is the 1-based CSV column number used in the "列" names. A master name counts
    ''' as known when strKouzaCode is empty or when the category's USE_ONLY_KOUZA_CODE is empty or
    ''' equals strKouzaCode. Field(Of String) returns Nothing for DBNull and VB's = treats Nothing
    ''' as "", so a null code counts as usable by every account. Each distinct unknown value is
    ''' returned once, and the header row is excluded.
    ''' </summary>
    Public Sub SetNewHimoku(p_intCsvColNo As Int16)
        Dim R As DataRow

        Dim categories = From T In dtImportCsvData _
                        Where Not (From HM In g_objDataMng.HimokuMasterTable _
                                   Where (strKouzaCode = "" _
                                   Or HM.Field(Of String)("USE_ONLY_KOUZA_CODE") = strKouzaCode _
                                   Or HM.Field(Of String)("USE_ONLY_KOUZA_CODE") = "") _
                                   Select HM.Field(Of String)("HIMOKU_NAME")).Contains(T.Field(Of String)("列" & p_intCsvColNo)) _
                        And Not (blnIsHeadFirstLine = True And T.Field(Of Int64)("行番号") = 1) _
                        Select T.Field(Of String)("列" & p_intCsvColNo) Distinct

        ' Clearing first makes each call replace the list, discarding any タイプ already chosen.
        dtNewlyHimoku.Rows.Clear()

        For Each D As String In categories
            R = dtNewlyHimoku.NewRow
            R.Item("費目名") = D
            R.Item("タイプ") = ""
            dtNewlyHimoku.Rows.Add(R)
        Next
    End Sub

    ''' <summary>
    ''' Returns True when something is missing and False when ready. It has no declared return type,
    ''' so the result is Object. It stops at the first gap found, checking field mappings before
    ''' new-category types, and records only that one message.
    ''' </summary>
    Public Function CheckBefImport()
        Dim i As Int16

        For i = 0 To dtSettingColName.Rows.Count - 1
            If dtSettingColName.Rows(i)("列名") = "" Then
                strErrorMessage = dtSettingColName.Rows(i)("項目名") & "に対応する列名が指定されていません。"
                Return True
            End If
        Next

        For i = 0 To dtNewlyHimoku.Rows.Count - 1
            If dtNewlyHimoku.Rows(i)("タイプ") = "" Then
                strErrorMessage = dtNewlyHimoku.Rows(i)("費目名") & "に対応するタイプが指定されていません。"
                Return True
            End If
        Next

        intProcStep = 2

        Return False
    End Function

    ''' <summary>
    ''' Creates the new categories, then runs the joined CSV rows through two passes over the same
    ''' mapping. The first pass only validates and collects messages; the second saves each row, and
    ''' it runs only if the first found nothing.
    ''' </summary>
    Public Sub ImportData()
        Dim objTorihiki As clsTorihikiDetail
        Dim objMasterMente As clsMasterMente
        Dim objMasterScreenItem As New clsMasterScreenItem

        strErrorMessage = ""
        objMasterMente = New clsMasterMente

        'New Himoku
        For i As Int16 = 0 To dtNewlyHimoku.Rows.Count - 1
            ' Each new category is appended as the last master row, and EditingIndex is pointed at
            ' that row before its fields are filled.
            objMasterMente.AddHimoku()
            objMasterMente.EditingIndex = objMasterMente.HimokuMasterTable.Count - 1

            ' Converts the chosen type name to its HIMOKU_TYPE_CODE. Indexing (0) needs HimokuType
            ' to contain a row with exactly that name.
            objMasterMente.HimokuMasterTable.Item(objMasterMente.EditingIndex).Item("タイプ") _
                            = objMasterScreenItem.HimokuType.Select("HIMOKU_TYPE_NAME='" & dtNewlyHimoku.Rows(i)("タイプ") & "'")(0)("HIMOKU_TYPE_CODE")
            objMasterMente.HimokuMasterTable.Item(objMasterMente.EditingIndex).Item("タイプ選択インデックス") _
                            = dtNewlyHimoku.Rows(i)("タイプ選択インデックス")
            objMasterMente.HimokuMasterTable.Item(objMasterMente.EditingIndex).Item("費目名称") _
                            = dtNewlyHimoku.Rows(i)("費目名")

            ' CheckHimokuMaster returns False when the row is acceptable. On the first rejected
            ' category the method exits, and categories from earlier iterations have already been
            ' through UpHimokuMasterData.
            If objMasterMente.CheckHimokuMaster = False Then
                objMasterMente.UpHimokuMasterData()
            Else
                strErrorMessage = objMasterMente.ErrorMessage
                blnProcessing = False
                Exit Sub
            End If
        Next

        Dim cntImpPrg As Int64 = 0
        ' Holds only the categories this account may use, sorted by SORT_NO. Positions in this
        ' sorted order later become 費目選択インデックス.
        Dim viewHimoku As New DataView(objMasterScreenItem.GetHimokuMaster)
        viewHimoku.RowFilter = "USE_ONLY_KOUZA_CODE IS NULL OR USE_ONLY_KOUZA_CODE = '' OR USE_ONLY_KOUZA_CODE ='" & strKouzaCode & "'"
        viewHimoku.Sort = "SORT_NO"

        ' Inner join with the categories of viewHimoku, those this account may use: a row whose
        ' category value is not among them when the query runs is dropped without an error.
        Dim sql = From I In dtImportCsvData Join HM In viewHimoku.Cast(Of DataRowView).Select(Function(v) v.Row) _
                            On I.Field(Of String)(CInt(dtSettingColName.Rows(C_HIMOKU_ROWNO)("列名選択インデックス"))) _
                            Equals HM.Field(Of String)("HIMOKU_NAME") _
                            Where IsHeadFirstLine = True And Not I.Field(Of Int64)("行番号") = 1 Or IsHeadFirstLine = False

        ' sql is a deferred LINQ query, so each For Each re-runs the join against viewHimoku. Its
        ' Where keeps every row when IsHeadFirstLine is False and drops only 行番号 1 when it is
        ' True, because And binds tighter than Or.
        For Each R In sql
            objTorihiki = New clsTorihikiDetail

            ' Each mapped value is read through the row's 列名選択インデックス; the data kind is fixed at
            ' "1" and the account comes from KouzaCode.
            objTorihiki.ShiharaiDate = R.I(CInt(dtSettingColName.Rows(C_SHIHARAIHIDUKE_ROWNO)("列名選択インデックス")))
            objTorihiki.DataKindCode = "1"
            objTorihiki.KouzaCode = KouzaCode
            objTorihiki.Tekiyou = R.I(CInt(dtSettingColName.Rows(C_TEKIYOU_ROWNO)("列名選択インデックス")))

            objTorihiki.AddMeisai()
            objTorihiki.EditingRowIndex = 0
            objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("取引日付") _
                                                = R.I(CInt(dtSettingColName.Rows(C_TORIHIKIHIDUKE_ROWNO)("列名選択インデックス")))

            objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("費目") = R.HM("HIMOKU_NAME")
            objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("摘要") = R.I(CInt(dtSettingColName.Rows(C_TEKIYOU_ROWNO)("列名選択インデックス")))
            ' Category types 1 and 3 put the amount in 出金, and 2 and 4 put it in 入金. Any other
            ' type fills neither, but 金額入力値 is always set.
            If R.HM("TYPE") = 1 Or R.HM("TYPE") = 3 Then
                objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("出金") = R.I(CInt(dtSettingColName.Rows(C_KINGAKU_ROWNO)("列名選択インデックス")))
            ElseIf R.HM("TYPE") = 2 Or R.HM("TYPE") = 4 Then
                objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("入金") = R.I(CInt(dtSettingColName.Rows(C_KINGAKU_ROWNO)("列名選択インデックス")))
            End If
            objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("金額入力値") = R.I(CInt(dtSettingColName.Rows(C_KINGAKU_ROWNO)("列名選択インデックス")))

            ' Stores the position of the category in the sorted view; if several rows share the
            ' code, the last one wins.
            For i As Int16 = 0 To viewHimoku.Count - 1
                If viewHimoku(i)("HIMOKU_CODE") = R.HM("HIMOKU_CODE") Then
                    objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("費目選択インデックス") = i
                End If
            Next
            objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("費目タイプ") = R.HM("TYPE")
            objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("新規変更削除フラグ") = "N"
            objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("費目コード") = R.HM("HIMOKU_CODE")

            ' True means the check failed. Each message is prefixed with the row's 行番号 and "行目",
            ' and messages are joined with line breaks; nothing is saved in this pass.
            If objTorihiki.CheckTorihikiValue(False) = True Then
                If strErrorMessage <> "" Then
                    strErrorMessage += vbCrLf
                End If
                strErrorMessage = strErrorMessage & R.I("行番号") & "行目　" & objTorihiki.ErrorMessage
            End If

            If objTorihiki.CheckTorihikiMeisaiValue = True Then
                If strErrorMessage <> "" Then
                    strErrorMessage += vbCrLf
                End If
                strErrorMessage = strErrorMessage & R.I("行番号") & "行目　" & objTorihiki.ErrorMessage
            End If

            objTorihiki = Nothing

            cntImpPrg += 1
            ' Example: 11 table rows with a header and 10 joined rows end this pass at 10 / 11 *
            ' 100 ≈ 90.9, stored in the Int16 as 91.
            intProgress = cntImpPrg / dtImportCsvData.Rows.Count * 100
        Next


        ' Saving starts only when the validation pass left ErrorMessage empty; otherwise no
        ' transaction is written.
        If strErrorMessage = "" Then
            cntImpPrg = 0
            For Each R In sql
                objTorihiki = New clsTorihikiDetail

                objTorihiki.ShiharaiDate = R.I(CInt(dtSettingColName.Rows(C_SHIHARAIHIDUKE_ROWNO)("列名選択インデックス")))
                objTorihiki.DataKindCode = "1"
                objTorihiki.KouzaCode = KouzaCode
                objTorihiki.Tekiyou = R.I(CInt(dtSettingColName.Rows(C_TEKIYOU_ROWNO)("列名選択インデックス")))

                objTorihiki.AddMeisai()
                objTorihiki.EditingRowIndex = 0
                objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("取引日付") _
                                                    = R.I(CInt(dtSettingColName.Rows(C_TORIHIKIHIDUKE_ROWNO)("列名選択インデックス")))

                objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("費目") = R.HM("HIMOKU_NAME")
                objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("摘要") = R.I(CInt(dtSettingColName.Rows(C_TEKIYOU_ROWNO)("列名選択インデックス")))
                If R.HM("TYPE") = 1 Or R.HM("TYPE") = 3 Then
                    objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("出金") = R.I(CInt(dtSettingColName.Rows(C_KINGAKU_ROWNO)("列名選択インデックス")))
                ElseIf R.HM("TYPE") = 2 Or R.HM("TYPE") = 4 Then
                    objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("入金") = R.I(CInt(dtSettingColName.Rows(C_KINGAKU_ROWNO)("列名選択インデックス")))
                End If
                objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("金額入力値") = R.I(CInt(dtSettingColName.Rows(C_KINGAKU_ROWNO)("列名選択インデックス")))

                For i As Int16 = 0 To viewHimoku.Count - 1
                    If viewHimoku(i)("HIMOKU_CODE") = R.HM("HIMOKU_CODE") Then
                        objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("費目選択インデックス") = i
                    End If
                Next
                objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("費目タイプ") = R.HM("TYPE")
                objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("新規変更削除フラグ") = "N"
                objTorihiki.TorihikiMeisaiView.Item(objTorihiki.EditingRowIndex)("費目コード") = R.HM("HIMOKU_CODE")

                ' The results are ignored here; both checks still run before UpTorihikiData.
                objTorihiki.CheckTorihikiValue(True)
                objTorihiki.CheckTorihikiMeisaiValue()

                objTorihiki.UpTorihikiData()

                cntImpPrg += 1
                intProgress = cntImpPrg / dtImportCsvData.Rows.Count * 100
            Next

        End If

        ' Reached after a full save and after validation errors alike, so the caller returns to
        ' the column-mapping step.
        intProcStep = 1


        blnProcessing = False

    End Sub

End Class
