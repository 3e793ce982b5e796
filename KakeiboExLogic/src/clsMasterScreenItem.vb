''' <summary>
''' Supplies the lookup data that screens bind to: the himoku master, optionally narrowed to one
''' kouza, the kouza master in SORT_NO order, and three small fixed tables of data kinds, search
''' date kinds and himoku types. The fixed tables are built once in the constructor. The master
''' tables come from the shared g_objDataMng, and KouzaMasterTable must exist there before an
''' instance is created. The lookup functions turn codes into names, or list positions into rows.
''' The filtered himoku list and GetHimokuRow use the same filter and sort, so their indexes match.
''' </summary>
Public Class clsMasterScreenItem
    Private dtDataKindTable As DataTable
    Private dtSerchDateKindTable As DataTable

    Private dtHimokuType As DataTable

    Private dvKouzaMaster As DataView

    ReadOnly Property GetHimokuMaster() As DataTable
        Get
            Return g_objDataMng.HimokuMasterTable
        End Get
    End Property

    ReadOnly Property GetHimokuMaster(ByVal p_strWhereKouzaCode As String) As DataTable
        Get
            ' Keeps rows bound to the given kouza plus rows bound to none (empty or null), in
            ' SORT_NO order. ToTable returns a new table, so edits to the result do not reach the
            ' master table.
            Return New DataView(g_objDataMng.HimokuMasterTable) With {.Sort = "SORT_NO", .RowFilter = "USE_ONLY_KOUZA_CODE = '" & p_strWhereKouzaCode & "' OR USE_ONLY_KOUZA_CODE = '' OR USE_ONLY_KOUZA_CODE IS NULL "}.ToTable
        End Get
    End Property

    ''' <summary>
    ''' 口座コードで費目マスタを引く（GetHimokuMasterと同じ）
    ''' </summary>
    Default ReadOnly Property Item(ByVal p_strWhereKouzaCode As String) As DataTable
        Get
            Return GetHimokuMaster(p_strWhereKouzaCode)
        End Get
    End Property

    ReadOnly Property HimokuType() As DataTable
        Get
            Return dtHimokuType
        End Get
    End Property

    ReadOnly Property KouzaMaster() As DataView
        Get
            ' The view is built once over the live table, so rows added or changed later still
            ' appear, sorted by SORT_NO.
            Return dvKouzaMaster
        End Get
    End Property

    ReadOnly Property DataKindTable() As DataTable
        Get
            Return dtDataKindTable
        End Get
    End Property


    ReadOnly Property SearchDateKindTable() As DataTable
        Get
            Return dtSerchDateKindTable
        End Get
    End Property


    Sub New()
        Dim drNewRow As DataRow
        Dim dcPk(0) As DataColumn

        'データ種別
        dtDataKindTable = New DataTable("DATA_KIND")
        ' No type is given, so DATA_KIND holds strings, and the 1, 2 and 3 below are stored as
        ' "1", "2" and "3".
        Dim dcDataKind As New DataColumn("DATA_KIND")
        Dim dcDataKindName As New DataColumn("DATA_KIND_NAME")
        dtDataKindTable.Columns.Add(dcDataKind)
        dtDataKindTable.Columns.Add(dcDataKindName)

        drNewRow = dtDataKindTable.NewRow
        drNewRow.Item("DATA_KIND") = 1
        drNewRow.Item("DATA_KIND_NAME") = "支払済み"
        dtDataKindTable.Rows.Add(drNewRow)

        drNewRow = dtDataKindTable.NewRow
        drNewRow.Item("DATA_KIND") = 2
        drNewRow.Item("DATA_KIND_NAME") = "予定"
        dtDataKindTable.Rows.Add(drNewRow)

        drNewRow = dtDataKindTable.NewRow
        drNewRow.Item("DATA_KIND") = 3
        drNewRow.Item("DATA_KIND_NAME") = "未決済"
        dtDataKindTable.Rows.Add(drNewRow)


        '表示する取引種別の検索用日付
        dtSerchDateKindTable = New DataTable("DATE_KIND")
        Dim dcDateSortNo As New DataColumn("SORT_NO", Type.GetType("System.Int32"))
        Dim dcSerchDateKind As New DataColumn("DATE_KIND")
        Dim dcDateKindName As New DataColumn("DATE_KIND_NAME")
        dtSerchDateKindTable.Columns.Add(dcDateSortNo)
        dtSerchDateKindTable.Columns.Add(dcSerchDateKind)
        dtSerchDateKindTable.Columns.Add(dcDateKindName)

        drNewRow = dtSerchDateKindTable.NewRow
        drNewRow.Item("SORT_NO") = 1
        drNewRow.Item("DATE_KIND") = "SHIHARAI_DATE"
        drNewRow.Item("DATE_KIND_NAME") = "支払日"
        dtSerchDateKindTable.Rows.Add(drNewRow)

        drNewRow = dtSerchDateKindTable.NewRow
        drNewRow.Item("SORT_NO") = 2
        drNewRow.Item("DATE_KIND") = "TORIHIKI_DATE"
        drNewRow.Item("DATE_KIND_NAME") = "取引日"
        dtSerchDateKindTable.Rows.Add(drNewRow)

        '種別マスタ
        dtHimokuType = New DataTable("HIMOKU_TYPE")
        Dim dcHimokuTypeCode As New DataColumn("HIMOKU_TYPE_CODE", Type.GetType("System.Int32"))
        Dim dcHimokuTypeName As New DataColumn("HIMOKU_TYPE_NAME")
        dtHimokuType.Columns.Add(dcHimokuTypeCode)
        dtHimokuType.Columns.Add(dcHimokuTypeName)
        ' The code column is the primary key, so adding a row with a duplicate code would throw.
        dcPk(0) = dcHimokuTypeCode
        dtHimokuType.PrimaryKey = dcPk

        drNewRow = dtHimokuType.NewRow
        ' The typed Int32 column converts this string, so the stored code is the number 1.
        drNewRow.Item("HIMOKU_TYPE_CODE") = "1"
        drNewRow.Item("HIMOKU_TYPE_NAME") = "出金"
        dtHimokuType.Rows.Add(drNewRow)

        drNewRow = dtHimokuType.NewRow
        drNewRow.Item("HIMOKU_TYPE_CODE") = "2"
        drNewRow.Item("HIMOKU_TYPE_NAME") = "入金"
        dtHimokuType.Rows.Add(drNewRow)

        drNewRow = dtHimokuType.NewRow
        drNewRow.Item("HIMOKU_TYPE_CODE") = "3"
        drNewRow.Item("HIMOKU_TYPE_NAME") = "振替（出金）"
        dtHimokuType.Rows.Add(drNewRow)

        drNewRow = dtHimokuType.NewRow
        drNewRow.Item("HIMOKU_TYPE_CODE") = "4"
        drNewRow.Item("HIMOKU_TYPE_NAME") = "振替（入金）"
        dtHimokuType.Rows.Add(drNewRow)

        dvKouzaMaster = New DataView(g_objDataMng.KouzaMasterTable)
        dvKouzaMaster.Sort = "SORT_NO"
    End Sub

    Public Function GetDatakindName(ByVal p_strDataKind As String) As String
        Dim i As Int16
        For i = 0 To dtDataKindTable.Rows.Count - 1
            ' The cell holds a string, so for example "2" matches the second row and returns 予定.
            If dtDataKindTable.Rows(i).Item("DATA_KIND") = p_strDataKind Then
                GetDatakindName = dtDataKindTable.Rows(i).Item("DATA_KIND_NAME")
                Exit For
            End If
        Next i

        ' After a match, Exit For leaves i on that row. With no match the loop ends with i equal
        ' to Rows.Count, for example 3 for input "9", and the empty string is returned.
        If i > dtDataKindTable.Rows.Count - 1 Then
            GetDatakindName = ""
        End If
    End Function

    Public Function GetHimokuRow(ByVal p_intIndex As Integer, ByVal p_strWhereKouzaCode As String) As DataRow
        Dim strHimokuCode As String

        Dim dvHimoku As New DataView(g_objDataMng.HimokuMasterTable)
        ' Same filter and sort as GetHimokuMaster, so p_intIndex is a position in that filtered
        ' list and must be below its row count.
        dvHimoku.RowFilter = "USE_ONLY_KOUZA_CODE='" & p_strWhereKouzaCode & "' OR USE_ONLY_KOUZA_CODE = '' OR USE_ONLY_KOUZA_CODE IS NULL"
        dvHimoku.Sort = "SORT_NO"

        strHimokuCode = dvHimoku.Item(p_intIndex).Item("HIMOKU_CODE")

        ' Find needs a primary key on HimokuMasterTable. It returns the row of the master table
        ' itself, not a copy as GetHimokuMaster gives.
        Return g_objDataMng.HimokuMasterTable.Rows.Find(strHimokuCode)
    End Function

    Public Function GetHimokuSortNo(ByVal p_strHimokuCode As String) As Int16
        Dim i As Int32

        For i = 0 To g_objDataMng.HimokuMasterTable.Rows.Count - 1
            ' Deleted rows are never matched but still take up a position. The position follows
            ' the Rows collection, not the SORT_NO column.
            If g_objDataMng.HimokuMasterTable.Rows(i).RowState <> DataRowState.Deleted AndAlso g_objDataMng.HimokuMasterTable.Rows(i).Item("HIMOKU_CODE") = p_strHimokuCode Then
                ' A match at Rows(2) gives 3, and the Int32 value is narrowed to Int16 on return.
                Return i + 1
            End If
        Next i

        ' Zero means no row that is not deleted has this code.
        Return 0

    End Function

    Public Function GetHimokuTypeName(ByVal p_strHimokuTypeCode As String) As String
        Dim i As Int16

        For i = 0 To dtHimokuType.Rows.Count - 1
            ' The string is compared with an Int32 cell, so the comparison is numeric: "3" matches
            ' code 3 and returns 振替（出金）.
            If p_strHimokuTypeCode = dtHimokuType.Rows(i).Item("HIMOKU_TYPE_CODE") Then
                Return dtHimokuType.Rows(i).Item("HIMOKU_TYPE_NAME")
            End If
        Next i

        ' Unknown codes give an empty string rather than an error.
        Return ""
    End Function

End Class
