' Builds an account-to-account transfer as a pair of one-line transaction details: an outgoing
' line on the source account and an incoming line on the destination account. Setting an account
' index looks up its code in the account master and refreshes that side's category name list.
' Setting a category index looks up the category code in that account's filtered rows. CheckValue
' copies the date, description and amount into both details, validates them, links each to the
' other and saves both. Account indexes must be set before category indexes, because the category
' lookups filter by the account code stored at that moment.
Imports System.Data

Public Class clsTrans

#Region "プライベート変数"
    '出金件名
    Private intTrnFromKouzaIndex As Short
    Private intTrnFromHimokuIndex As Short
    '入金件名
    Private intTrnToKouzaIndex As Short
    Private intTrnToHimokuIndex As Short

    '取引日付
    Private strTrnDate As String
    '摘要
    Private strTekiyou As String
    '金額
    Private strKingaku As String

    'エラーメッセージ
    Private strErrorMessage As String

    Private blnExeTranFlag As Boolean

    ''' <summary>
    ''' Holds the destination (incoming) and source (outgoing) details; each has exactly one row,
    ''' created in the constructor, and CheckValue fills row 0 of each.
    ''' </summary>
    Private objTorihikiDetailTrnTo As clsTorihikiDetail
    Private objTorihikiDetailTrnFrom As clsTorihikiDetail

    ''' <summary>
    ''' Names for the screen's pickers; a position in these lists is the value passed back to the
    ''' matching Index property.
    ''' </summary>
    Private lstTrnFromKouzaArray, lstTrnFromHimokuArray, lstTrnToKouzaArray, lstTrnToHimokuArray As List(Of String)

    ''' <summary>
    ''' Codes resolved from the indexes; they stay empty until the matching Index property is set,
    ''' and CheckValue reads them as they stand.
    ''' </summary>
    Private strTrnFromKouzaCode As String = ""
    Private strTrnFromHimokuCode As String = ""
    Private strTrnToKouzaCode As String = ""
    Private strTrnToHimokuCode As String = ""
#End Region

#Region "プロパティ"
    Public Property TrnFromKouzaIndex() As Short
        Get
            Return intTrnFromKouzaIndex
        End Get
        Set(ByVal value As Short)
            intTrnFromKouzaIndex = value
            Dim objMasterSC = New clsMasterScreenItem

            ' The index is a row position in KouzaMaster, which matches the position in the name
            ' lists built by the constructor from the same rows.
            strTrnFromKouzaCode = objMasterSC.KouzaMaster(intTrnFromKouzaIndex)("KOUZA_CODE")
            ' Refreshes the category names for the new account; the stored category code is not
            ' cleared and changes only when TrnFromHimokuIndex is set again.
            Call SetTrnFromHimokuItem()
        End Set
    End Property

    Public Property TrnFromHimokuIndex() As Short
        Get
            Return intTrnFromHimokuIndex
        End Get
        Set(ByVal value As Short)
            intTrnFromHimokuIndex = value
            Dim objMasterSC = New clsMasterScreenItem
            Dim objDataView = New DataView(objMasterSC.Item(strTrnFromKouzaCode))
            ' Uses the same TYPE '3' filter as SetTrnFromHimokuItem, so the position here matches
            ' the position in TrnFromHimokuArray.
            objDataView.RowFilter = "TYPE='3'"

            ' Takes the code from the row at the given position; for example, index 2 over 5
            ' filtered rows reads the third row, while index 7 matches no row and leaves the
            ' previous code in place.
            For i As Short = 0 To objDataView.Count - 1 Step 1
                If i = intTrnFromHimokuIndex Then
                    strTrnFromHimokuCode = objDataView(i)("HIMOKU_CODE")
                End If
            Next
        End Set
    End Property

    Public Property TrnToKouzaIndex() As Short
        Get
            Return intTrnToKouzaIndex
        End Get
        Set(ByVal value As Short)
            intTrnToKouzaIndex = value
            Dim objMasterSC = New clsMasterScreenItem
            strTrnToKouzaCode = objMasterSC.KouzaMaster(intTrnToKouzaIndex)("KOUZA_CODE")
            ' Refreshes the destination category list for the new account, as the source side
            ' does.
            Call SetTrnToHimokuItem()
        End Set
    End Property

    Public Property TrnToHimokuIndex() As Short
        Get
            Return intTrnToHimokuIndex
        End Get
        Set(ByVal value As Short)

            intTrnToHimokuIndex = value
            Dim objMasterSC = New clsMasterScreenItem
            Dim objDataView = New DataView(objMasterSC.Item(strTrnToKouzaCode))
            ' TYPE '4' rows are the incoming-side categories, the same filter that
            ' SetTrnToHimokuItem uses to build the list.
            objDataView.RowFilter = "TYPE='4'"

            For i As Short = 0 To objDataView.Count - 1 Step 1
                If i = intTrnToHimokuIndex Then
                    strTrnToHimokuCode = objDataView(i)("HIMOKU_CODE")
                End If
            Next
        End Set
    End Property

    Public Property TrnDate() As String
        Get
            Return strTrnDate
        End Get
        Set(ByVal Value As String)
            strTrnDate = Value
        End Set
    End Property

    Public Property Tekiyou() As String
        Get
            Return strTekiyou
        End Get
        Set(ByVal Value As String)
            strTekiyou = Value
        End Set
    End Property

    Public Property Kingaku() As String
        Get
            Return strKingaku
        End Get
        Set(ByVal Value As String)
            strKingaku = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return strErrorMessage
        End Get
        Set(ByVal value As String)
            strErrorMessage = value
        End Set
    End Property

    Public Property TrnFromKouzaArray As List(Of String)
        Get
            Return lstTrnFromKouzaArray
        End Get
        Set(ByVal value As List(Of String))
            lstTrnFromKouzaArray = value
        End Set
    End Property

    Public Property TrnToKouzaArray As List(Of String)
        Get
            Return lstTrnToKouzaArray
        End Get
        Set(ByVal value As List(Of String))
            lstTrnToKouzaArray = value
        End Set
    End Property

    Public Property TrnFromHimokuArray As List(Of String)
        Get
            Return lstTrnFromHimokuArray
        End Get
        Set(ByVal value As List(Of String))
            lstTrnFromHimokuArray = value
        End Set
    End Property

    Public Property TrnToHimokuArray As List(Of String)
        Get
            Return lstTrnToHimokuArray
        End Get
        Set(ByVal value As List(Of String))
            lstTrnToHimokuArray = value
        End Set
    End Property

    ''' <summary>
    ''' トラン処理フラグの設定/取得を行う。
    ''' <para>
    ''' 作成開始時はFALSEを、新規追加ボタン押下時はTRUEをセット
    ''' </para>
    ''' </summary>
    Public Property ExeTranFlag() As Boolean
        Get
            Return blnExeTranFlag
        End Get
        Set(ByVal blnValue As Boolean)
            blnExeTranFlag = blnValue
        End Set
    End Property

    Public ReadOnly Property TorihikiDetailTrnFrom() As clsTorihikiDetail
        Get
            Return objTorihikiDetailTrnFrom
        End Get
    End Property

    Public ReadOnly Property TorihikiDetailTrnTo() As clsTorihikiDetail
        Get
            Return objTorihikiDetailTrnTo
        End Get
    End Property

#End Region

    Public Sub New()
        strTrnDate = ""
        strTekiyou = ""
        ' The amount is held as text, as it was typed, and is converted only when it is written
        ' into the detail rows.
        strKingaku = "0"
        strErrorMessage = ""
        lstTrnFromKouzaArray = New List(Of String)
        lstTrnFromHimokuArray = New List(Of String)
        lstTrnToKouzaArray = New List(Of String)
        lstTrnToHimokuArray = New List(Of String)

        blnExeTranFlag = False

        ' Both account lists are filled in the same order from the same master rows, so an index
        ' from either list is a KouzaMaster position. The category lists stay empty until an
        ' account index is set.
        Dim objMasterC = New clsMasterScreenItem
        Dim i As Integer

        lstTrnFromKouzaArray.Clear()
        For i = 0 To objMasterC.KouzaMaster.Count - 1
            lstTrnFromKouzaArray.Add(objMasterC.KouzaMaster(i)("KOUZA_NAME"))
        Next i

        lstTrnToKouzaArray.Clear()
        For i = 0 To objMasterC.KouzaMaster.Count - 1
            lstTrnToKouzaArray.Add(objMasterC.KouzaMaster(i)("KOUZA_NAME"))
        Next i

        objTorihikiDetailTrnFrom = New clsTorihikiDetail
        ' AddMeisai gives each detail the single row that CheckValue later writes at index 0.
        objTorihikiDetailTrnFrom.AddMeisai()

        objTorihikiDetailTrnTo = New clsTorihikiDetail
        objTorihikiDetailTrnTo.AddMeisai()

    End Sub

    Private Sub SetTrnFromHimokuItem()

        Dim objMasterSC = New clsMasterScreenItem
        ' Reads the rows for the current source account code, so this must run after
        ' strTrnFromKouzaCode is updated.
        Dim objDataView = New DataView(objMasterSC.Item(strTrnFromKouzaCode))
        objDataView.RowFilter = "TYPE='3'"

        lstTrnFromHimokuArray.Clear()
        For i As Short = 0 To objDataView.Count - 1 Step 1
            lstTrnFromHimokuArray.Add(objDataView(i)("HIMOKU_NAME"))
        Next i
    End Sub

    Private Sub SetTrnToHimokuItem()

        Dim objMasterSC = New clsMasterScreenItem
        Dim objDataView = New DataView(objMasterSC.Item(strTrnToKouzaCode))
        objDataView.RowFilter = "TYPE='4'"

        lstTrnToHimokuArray.Clear()
        For i As Short = 0 To objDataView.Count - 1 Step 1
            lstTrnToHimokuArray.Add(objDataView(i)("HIMOKU_NAME"))
        Next i
    End Sub

    '作成ボタン押下処理
    Public Function ProcOk() As Short

        ' Defaults to 0: ProcOk returns 1 when CheckValue reports an error and 0 after both
        ' details have been saved.
        Dim intReturnCode As Short

        If CheckValue() = True Then
            intReturnCode = 1
        End If

        Return intReturnCode
    End Function

    ''' <summary>
    ''' Returns True on a validation error, with ErrorMessage set and nothing saved; returns False
    ''' after both details have been saved.
    ''' </summary>
    Public Function CheckValue() As Boolean

        Dim objMasterC = New clsMasterScreenItem

        objTorihikiDetailTrnFrom.KouzaCode = strTrnFromKouzaCode
        objTorihikiDetailTrnFrom.ShiharaiDate = strTrnDate
        objTorihikiDetailTrnFrom.DataKindCode = "1"
        objTorihikiDetailTrnFrom.Tekiyou = strTekiyou

        objTorihikiDetailTrnFrom.EditingRowIndex = 0 '編集行index
        ' The category name comes from the full category master by code; the code must exist
        ' there, because the first element of the Select result is read directly.
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("費目") = objMasterC.GetHimokuMaster().Select("HIMOKU_CODE='" + strTrnFromHimokuCode + "'")(0).Item("HIMOKU_NAME")
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("摘要") = strTekiyou
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("入金") = 0
        ' StrConv Narrow turns full-width characters into half-width before storing the amount as
        ' the outgoing value; for example "１２００" becomes "1200". The raw input is kept in 金額入力値.
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("出金") = StrConv(strKingaku, VbStrConv.Narrow)
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("金額入力値") = strKingaku
        Dim objDataTable = objMasterC.Item(strTrnFromKouzaCode)

        ' This index is the category's position in the account's unfiltered table, unlike the
        ' TYPE-filtered position used by the properties; if the code appears more than once, the
        ' last match wins.
        For i As Short = 0 To objDataTable.Rows.Count - 1 Step 1
            If objDataTable.Rows.Item(i).Item("HIMOKU_CODE") = strTrnFromHimokuCode Then
                objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("費目選択インデックス") = i
            End If
        Next
        ' Type "3" marks the outgoing side, matching the filter used for source categories.
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("費目タイプ") = "3"
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("順番") = "0"
        ' No detail number or line date yet (the date follows this attempt's payment date), and
        ' flag "N" marks the row as new.
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("明細番号") = System.DBNull.Value
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("取引日付") = System.DBNull.Value
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("新規変更削除フラグ") = "N"
        '=============================================

        objTorihikiDetailTrnTo.KouzaCode = strTrnToKouzaCode
        objTorihikiDetailTrnTo.ShiharaiDate = strTrnDate
        objTorihikiDetailTrnTo.DataKindCode = "1"
        objTorihikiDetailTrnTo.Tekiyou = strTekiyou

        objTorihikiDetailTrnTo.EditingRowIndex = 0 '編集行index
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("費目") = objMasterC.GetHimokuMaster().Select("HIMOKU_CODE='" + strTrnToHimokuCode + "'")(0).Item("HIMOKU_NAME")
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("摘要") = strTekiyou
        ' The mirror of the source row: the same narrowed amount is stored as incoming, and
        ' outgoing is 0.
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("入金") = StrConv(strKingaku, VbStrConv.Narrow)
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("出金") = 0
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("金額入力値") = strKingaku
        objDataTable = objMasterC.Item(strTrnToKouzaCode)

        For i As Short = 0 To objDataTable.Rows.Count - 1 Step 1
            If objDataTable.Rows.Item(i).Item("HIMOKU_CODE") = strTrnToHimokuCode Then
                objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("費目選択インデックス") = i
            End If
        Next
        ' Type "4" marks the incoming side, matching the filter used for destination categories.
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("費目タイプ") = "4"
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("順番") = "0"
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("明細番号") = System.DBNull.Value
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("取引日付") = System.DBNull.Value
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("新規変更削除フラグ") = "N"

        ' The checks run in a fixed order: source header, source line, destination header,
        ' destination line. The first failure copies that detail's message and returns before
        ' anything is written.
        If objTorihikiDetailTrnFrom.CheckTorihikiValue(True) = True Then
            strErrorMessage = objTorihikiDetailTrnFrom.ErrorMessage
            Return True
        End If

        If objTorihikiDetailTrnFrom.CheckTorihikiMeisaiValue() = True Then
            strErrorMessage = objTorihikiDetailTrnFrom.ErrorMessage
            Return True
        End If

        If objTorihikiDetailTrnTo.CheckTorihikiValue(True) = True Then
            strErrorMessage = objTorihikiDetailTrnTo.ErrorMessage
            Return True
        End If

        If objTorihikiDetailTrnTo.CheckTorihikiMeisaiValue() = True Then
            strErrorMessage = objTorihikiDetailTrnTo.ErrorMessage
            Return True
        End If

        ' The cross-links are written only after both details pass. Each row records the other
        ' side's account, category code, transaction number and detail number, read as they stand
        ' before either save.
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("振替先口座") = objTorihikiDetailTrnTo.KouzaCode
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("振替先費目") = objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("費目コード")
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("振替先取引番号") = objTorihikiDetailTrnTo.TorihikiNo
        objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("振替先明細番号") = objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("明細番号")

        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("振替先口座") = objTorihikiDetailTrnFrom.KouzaCode
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("振替先費目") = objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("費目コード")
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("振替先取引番号") = objTorihikiDetailTrnFrom.TorihikiNo
        objTorihikiDetailTrnTo.TorihikiMeisaiView.Item(0).Item("振替先明細番号") = objTorihikiDetailTrnFrom.TorihikiMeisaiView.Item(0).Item("明細番号")

        ' The source detail is saved first, then the destination detail.
        Call objTorihikiDetailTrnFrom.UpTorihikiData()
        Call objTorihikiDetailTrnTo.UpTorihikiData()

        Return False

    End Function

End Class
