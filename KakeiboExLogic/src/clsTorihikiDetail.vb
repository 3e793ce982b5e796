' Holds the lines of one or more bookkeeping entries as an editable DataTable of display text,
' shown through a DataView that hides lines flagged D and sorts on 表示順制御, and copies the result
' back to the shared TorihikiTable and TorihikiMeisaiTable of g_objDataMng. Data flows from
' ReadMeisaiData into the working table, through AddMeisai, DeleteTorihikiMeisai, MoveSeq,
' CalcKingaku and UpdateAllHimokuCode, then through the two Check functions that fill numbers and
' validate, and finally out through UpTorihikiData. In mode "1" the lines belong to one entry
' whose header fields live in this object. In mode "2" lines of many entries share the view, and
' each line's header is loaded through the EditingRowIndex setter. CalcKingaku,
' CheckTorihikiMeisaiValue and UpTorihikiData in mode "2" act on the view position held in
' intEditingRowIndex, so the caller sets it before calling them.
Imports System.Text
Imports KakeiboExDataAccess

Public Class clsTorihikiDetail
    ''' <summary>
    ''' Sort key of the view. ReadMeisaiData numbers it 1, 2, 3… in query order, SetSortCtrlNo
    ''' renumbers it in 順番 order, and AddMeisai sets it to Integer.MaxValue so a new line sorts
    ''' last.
    ''' </summary>
    Private Const c_strSort As String = "表示順制御"
    ''' <summary>
    ''' Default row filter. Lines flagged D stay in the table for UpTorihikiData but drop out of the
    ''' view, its sums and its positions.
    ''' </summary>
    Private Const c_dvFillter As String = "新規変更削除フラグ <> 'D'"

    Private strMode As String
    Private strTorihikiNo As String
    Private objShiharaiDate As Object
    ''' <summary>
    ''' Header SEQ, the entry's order among entries of the same payment date. CheckTorihikiValue
    ''' assigns it when it is 0 or when the date changes.
    ''' </summary>
    Private intSeq As Long
    Private objDataKindCode As Object
    Private objKouzaCode As Object
    Private objTekiyou As Object
    Private strDeleteFlag As String
    Private strUpDate As String
    ''' <summary>
    ''' Payment date the entry had in TorihikiTable before this edit. UpTorihikiData compares it
    ''' with ShiharaiDate to decide whether the old date's entries need renumbering.
    ''' </summary>
    Private strBeforeUpShiharaiDate As String
    ''' <summary>
    ''' Category code that UpdateAllHimokuCode applies to every visible line. It must be set before
    ''' that call, because the method looks it up in the category master.
    ''' </summary>
    Private strSetUpdateAllHimokuCode As String
    ''' <summary>
    ''' Highest MEISAI_NO known for the current entry. CheckTorihikiMeisaiValue increments it to
    ''' number each new line.
    ''' </summary>
    Private intMaxMeisaiNo As Long
    Private dvTorihikiMeisaiView As DataView
    ''' <summary>
    ''' Position in the filtered, sorted view (not in the table) of the line being edited, or -1 for
    ''' none.
    ''' </summary>
    Private intEditingRowIndex As Integer
    Private intUpdateMeisaiNo As Long
    ''' <summary>
    ''' Percentage from 0 to 100 of lines done by a running UpdateAllHimokuCode.
    ''' </summary>
    Private intProgress As Short
    Private blnProcessing As Boolean
    Private strErrorMessage As String


    ''' <summary>
    ''' Working copy of the lines. Every column except four Int32 ones holds text, so amounts are
    ''' stored as formatted strings.
    ''' </summary>
    Private dtTorihikiMeisai As DataTable

    Public Property Mode() As String
        Get
            Return strMode
        End Get
        Set(ByVal Value As String)
            strMode = Value
        End Set
    End Property

    Public Property TorihikiNo() As String
        Get
            Return strTorihikiNo
        End Get
        Set(ByVal Value As String)
            strTorihikiNo = Value
        End Set
    End Property

    Public Property ShiharaiDate() As Object
        Get
            Return objShiharaiDate
        End Get
        Set(ByVal Value As Object)
            objShiharaiDate = Value
        End Set
    End Property

    Public Property Seq() As Long
        Get
            Return intSeq
        End Get
        Set(ByVal Value As Long)
            intSeq = Value
        End Set
    End Property

    Public Property DataKindCode() As Object
        Get
            Return objDataKindCode
        End Get
        Set(ByVal Value As Object)
            objDataKindCode = Value
        End Set
    End Property

    Public Property KouzaCode() As Object
        Get
            Return objKouzaCode
        End Get
        Set(ByVal Value As Object)
            objKouzaCode = Value
        End Set
    End Property

    Public Property Tekiyou() As Object
        Get
            Return objTekiyou
        End Get
        Set(ByVal Value As Object)
            objTekiyou = Value
        End Set
    End Property

    Public Property DeleteFlag() As String
        Get
            Return strDeleteFlag
        End Get
        Set(ByVal Value As String)
            strDeleteFlag = Value
        End Set
    End Property

    Public Property UpDate() As String
        Get
            Return strUpDate
        End Get
        Set(ByVal Value As String)
            strUpDate = Value
        End Set
    End Property

    Public Property BeforeUpShiharaiDate() As String
        Get
            Return strBeforeUpShiharaiDate
        End Get
        Set(ByVal Value As String)
            strBeforeUpShiharaiDate = Value
        End Set
    End Property

    Public Property SetUpdateAllHimokuCode() As String
        Get
            Return strSetUpdateAllHimokuCode
        End Get
        Set(ByVal Value As String)
            strSetUpdateAllHimokuCode = Value
        End Set
    End Property

    Public Property MaxMeisaiNo() As Long
        Get
            Return intMaxMeisaiNo
        End Get
        Set(ByVal Value As Long)
            intMaxMeisaiNo = Value
        End Set
    End Property

    Public Property TorihikiMeisaiView() As DataView
        Get
            Return dvTorihikiMeisaiView
        End Get
        Set(ByVal Value As DataView)
            dvTorihikiMeisaiView = Value
        End Set
    End Property

    Public Property EditingRowIndex() As Integer
        Get
            Return intEditingRowIndex
        End Get
        Set(ByVal Value As Integer)
            ' In mode "2", setting a real index reloads the header fields from the shared row of
            ' that line's own entry, because lines of several entries can share the view. With -1,
            ' or in mode "1", the setter only stores the index.
            If Value <> -1 Then
                If strMode = "2" Then
                    Dim Torihiki As DataRow

                    ' 修正の場合は初期表示用の値をセット
                    Torihiki = g_objDataMng.TorihikiTable.Rows.Find( _
                                                    CStr(dvTorihikiMeisaiView.Item(Value).Item("取引番号")) _
                                                )
                    strTorihikiNo = CStr(Torihiki("TORIHIKI_NO"))
                    objShiharaiDate = Torihiki("SHIHARAI_DATE")
                    strBeforeUpShiharaiDate = CStr(Torihiki("SHIHARAI_DATE"))
                    intSeq = CLng(Torihiki("SEQ"))
                    objDataKindCode = Torihiki("DATA_KIND")
                    objKouzaCode = Torihiki("KOUZA_CODE")
                    objTekiyou = Torihiki("TEKIYOU")
                    strDeleteFlag = CStr(NzInt(Torihiki("DELETE_FLAG")))
                    strUpDate = CStr(Torihiki("UP_DATE"))

                    ' Taken over all shared lines of the entry, deleted ones included, so numbers
                    ' issued later by CheckTorihikiMeisaiValue reuse none of them.
                    intMaxMeisaiNo = CLng(g_objDataMng.TorihikiMeisaiTable.Compute("MAX(MEISAI_NO)", "TORIHIKI_NO='" & strTorihikiNo & "'"))


                End If
            End If
            intEditingRowIndex = Value
        End Set
    End Property

    Public Property UpdateMeisaiNo() As Long
        Get
            Return intUpdateMeisaiNo
        End Get
        Set(ByVal Value As Long)
            intUpdateMeisaiNo = Value
        End Set
    End Property

    Public ReadOnly Property Progress() As Short
        Get
            Return intProgress
        End Get
    End Property

    Public Property Processing() As Boolean
        Get
            Return blnProcessing
        End Get
        Set(ByVal Value As Boolean)
            blnProcessing = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return strErrorMessage
        End Get
        Set(ByVal Value As String)
            strErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the table and its view and puts the header fields in their empty state. Until the
    ''' caller sets them, ShiharaiDate fails IsDate and KouzaCode fails the required check.
    ''' </summary>
    Public Sub New()

        '明細データテーブルのスキーマを設定する
        SetDataTable()

        '初期化
        strTorihikiNo = ""
        objShiharaiDate = ""
        intSeq = 0
        objDataKindCode = ""
        objKouzaCode = ""
        objTekiyou = System.DBNull.Value
        strDeleteFlag = ""
        strUpDate = ""

        intEditingRowIndex = -1

        strBeforeUpShiharaiDate = ""
        strSetUpdateAllHimokuCode = ""
        intMaxMeisaiNo = 0
        intEditingRowIndex = -1
        intUpdateMeisaiNo = -1
        intProgress = 0
        blnProcessing = False


        ' The view wraps dtTorihikiMeisai itself, so edits through it change the table, and a
        ' filtered-out row keeps its data.
        dvTorihikiMeisaiView = New DataView(dtTorihikiMeisai)
        dvTorihikiMeisaiView.RowFilter = c_dvFillter
        dvTorihikiMeisaiView.Sort = c_strSort

    End Sub

    ''' <summary>
    ''' Defines the 22 columns in this order. Any column given no type is String.
    ''' </summary>
    Private Sub SetDataTable()
        dtTorihikiMeisai = New DataTable("MEISAI")
        Dim TorihikiColumn As DataColumn = New DataColumn("取引日付")
        Dim ShiharaiDateColumn As DataColumn = New DataColumn("支払日付")
        Dim DataKindColumn As DataColumn = New DataColumn("データ種別")
        Dim HimokuColumn As DataColumn = New DataColumn("費目")
        Dim TekiyouColumn As DataColumn = New DataColumn("摘要")
        Dim InColumn As DataColumn = New DataColumn("入金")
        Dim OutColumn As DataColumn = New DataColumn("出金")
        Dim TransToriColumn As DataColumn = New DataColumn("振替先取引")
        Dim TransMeiColumn As DataColumn = New DataColumn("振替先明細")
        Dim TransKouzaColumn As DataColumn = New DataColumn("振替先口座")
        Dim TransHimokuColumn As DataColumn = New DataColumn("振替先費目")
        Dim KingakuInPutColumn As DataColumn = New DataColumn("金額入力値")
        Dim HimokuIndexColumn As DataColumn = New DataColumn("費目選択インデックス")
        Dim HimokuTypeColumn As DataColumn = New DataColumn("費目タイプ")
        ' 順番 holds the line's SEQ and is typed Int32, so MoveSeq's sort and MAX(順番) compare
        ' numbers rather than text.
        Dim DisplayNoColumn As DataColumn = New DataColumn("順番", Type.GetType("System.Int32"))
        Dim MeisaiNoColumn As DataColumn = New DataColumn("明細番号", Type.GetType("System.Int32"))
        Dim TransTorihikiNoColumn As DataColumn = New DataColumn("振替先取引番号")
        Dim TransMeisaiNoColumn As DataColumn = New DataColumn("振替先明細番号", Type.GetType("System.Int32"))
        Dim SortCtrlColumn As DataColumn = New DataColumn(c_strSort, Type.GetType("System.Int32"))
        Dim UpDateFlagColumn As DataColumn = New DataColumn("新規変更削除フラグ")
        Dim TorihikiNoColumn As DataColumn = New DataColumn("取引番号")
        Dim HimokuCodeColumn As DataColumn = New DataColumn("費目コード")

        dtTorihikiMeisai.Columns.Add(TorihikiColumn)
        dtTorihikiMeisai.Columns.Add(ShiharaiDateColumn)
        dtTorihikiMeisai.Columns.Add(DataKindColumn)
        dtTorihikiMeisai.Columns.Add(HimokuColumn)
        dtTorihikiMeisai.Columns.Add(TekiyouColumn)
        dtTorihikiMeisai.Columns.Add(InColumn)
        dtTorihikiMeisai.Columns.Add(OutColumn)
        dtTorihikiMeisai.Columns.Add(TransToriColumn)
        dtTorihikiMeisai.Columns.Add(TransMeiColumn)
        dtTorihikiMeisai.Columns.Add(TransKouzaColumn)
        dtTorihikiMeisai.Columns.Add(TransHimokuColumn)
        dtTorihikiMeisai.Columns.Add(KingakuInPutColumn)
        dtTorihikiMeisai.Columns.Add(HimokuIndexColumn)
        dtTorihikiMeisai.Columns.Add(HimokuTypeColumn)
        dtTorihikiMeisai.Columns.Add(DisplayNoColumn)
        dtTorihikiMeisai.Columns.Add(MeisaiNoColumn)
        dtTorihikiMeisai.Columns.Add(TransTorihikiNoColumn)
        dtTorihikiMeisai.Columns.Add(TransMeisaiNoColumn)
        dtTorihikiMeisai.Columns.Add(SortCtrlColumn)
        dtTorihikiMeisai.Columns.Add(UpDateFlagColumn)
        dtTorihikiMeisai.Columns.Add(TorihikiNoColumn)
        dtTorihikiMeisai.Columns.Add(HimokuCodeColumn)

    End Sub

    ''' <summary>
    ''' Empties the working table. The view follows because it wraps the same table, and the header
    ''' fields are left as they are.
    ''' </summary>
    Public Sub ClearMeisai()
        dtTorihikiMeisai.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Loads the lines matching the filters into the working table. Each empty string argument
    ''' turns its filter off. Any mode other than "1" is switched to "2" before loading.
    ''' </summary>
    Public Sub ReadMeisaiData(ByVal p_strTorihikiNo As String, _
                              ByVal p_strKouzaCode As String, _
                              ByVal p_strSiharaiDateFrom As String, _
                              ByVal p_strSiharaiDateTo As String, _
                              ByVal p_strHimokuCode As String, _
                              ByVal p_strTekiyou As String)

        Dim objMaster As clsMasterScreenItem
        objMaster = New clsMasterScreenItem()

        '初期化処理
        If strMode = "1" Then
            ' 追加の場合は借り入れデータ取得
            If p_strTorihikiNo <> "" Then
                Dim objTorihikiRow As DataRow

                ' In mode "1" with a given number, the header fields are copied from its shared
                ' row, so the number must exist in TorihikiTable.
                objTorihikiRow = g_objDataMng.TorihikiTable.Rows.Find(p_strTorihikiNo)
                strTorihikiNo = CStr(objTorihikiRow("TORIHIKI_NO"))
                objShiharaiDate = objTorihikiRow("SHIHARAI_DATE")
                strBeforeUpShiharaiDate = CStr(objTorihikiRow("SHIHARAI_DATE"))
                intSeq = CLng(objTorihikiRow("SEQ"))
                objDataKindCode = objTorihikiRow("DATA_KIND")
                objKouzaCode = objTorihikiRow("KOUZA_CODE")
                objTekiyou = objTorihikiRow("TEKIYOU")
                strDeleteFlag = CStr(NzInt(objTorihikiRow("DELETE_FLAG")))
                strUpDate = CStr(objTorihikiRow("UP_DATE"))
            End If

        Else
            ' 修正の場合はモードを修正とする
            strMode = "2"
        End If

        Dim dtmSiharaiDateFrom As Date
        Dim dtmSiharaiDateTo As Date

        ' An empty bound widens to the full Date range, so an empty From or To leaves that side
        ' open.
        If p_strSiharaiDateFrom = "" Then
            dtmSiharaiDateFrom = CDate("0001/1/1")
        Else
            dtmSiharaiDateFrom = CDate(p_strSiharaiDateFrom)
        End If

        If p_strSiharaiDateTo = "" Then
            dtmSiharaiDateTo = CDate("9999/12/31")
        Else
            dtmSiharaiDateTo = CDate(p_strSiharaiDateTo)
        End If

        ' Mergeをかけると、追加・変更状態にもどってしまう為・・
        Dim dtHimokuMaster As DataTable = g_objDataMng.HimokuMasterTable.Clone
        ' Rows in Deleted state are skipped because reading a field of a deleted DataRow throws.
        ' The copy holds only live category rows for the join.
        For i As Integer = 0 To g_objDataMng.HimokuMasterTable.Rows.Count - 1
            If g_objDataMng.HimokuMasterTable.Rows(i).RowState <> DataRowState.Deleted Then
                dtHimokuMaster.ImportRow(g_objDataMng.HimokuMasterTable.Rows(i))
            End If
        Next

        'データ取得                                 
        Dim myTorihikiMeisais = From TM In g_objDataMng.TorihikiMeisaiTable _
               Join HM In dtHimokuMaster _
               On TM.Field(Of String)("HIMOKU_CODE") _
               Equals HM.Field(Of String)("HIMOKU_CODE") _
               Join T In g_objDataMng.TorihikiTable _
               On TM.Field(Of String)("TORIHIKI_NO") _
               Equals T.Field(Of String)("TORIHIKI_NO") _
               Where ((TM.Field(Of String)("TORIHIKI_NO") = p_strTorihikiNo) Or (p_strTorihikiNo = "")) And _
                     ((T.Field(Of String)("KOUZA_CODE") = p_strKouzaCode) Or (p_strKouzaCode = "")) And _
                     (T.Field(Of Date)("SHIHARAI_DATE") >= dtmSiharaiDateFrom) And _
                     (T.Field(Of Date)("SHIHARAI_DATE") <= dtmSiharaiDateTo) And _
                     ((TM.Field(Of String)("HIMOKU_CODE") = p_strHimokuCode) Or (p_strHimokuCode = "")) And _
                     ((NzStr(TM.Field(Of String)("TEKIYOU")).Contains(p_strTekiyou)) Or (p_strTekiyou = "")) And _
          (TM.Field(Of String)("DELETE_FLAG") = "0" Or TM.Field(Of String)("DELETE_FLAG") Is Nothing) And _
          (T.Field(Of String)("DELETE_FLAG") = "0" Or T.Field(Of String)("DELETE_FLAG") Is Nothing) _
               Order By T.Field(Of Date)("SHIHARAI_DATE"), _
                            TM.Field(Of Integer)("SEQ") _
               Select TM, HM, T

        ' Previous lines, including unsaved N and D flags, are discarded without being written
        ' back.
        dtTorihikiMeisai.Rows.Clear()

        Dim intDisplayNo As Integer
        Dim myDataRow As DataRow

        intDisplayNo = 1
        ' Both joins are inner. A line whose HIMOKU_CODE has no live master row, or whose
        ' TORIHIKI_NO has no header row, is not shown. Lines come in payment-date order, then in
        ' the line's SEQ order.
        For Each myResult In myTorihikiMeisais

            myDataRow = dtTorihikiMeisai.NewRow
            If Not IsDBNull(myResult.TM("TORIHIKI_DATE")) Then
                myDataRow.Item("取引日付") = Format(myResult.TM("TORIHIKI_DATE"), "yyyy/MM/dd")
            End If
            myDataRow.Item("支払日付") = Format(myResult.T("SHIHARAI_DATE"), "yyyy/MM/dd")
            ' データ種別 shows the name for the entry's DATA_KIND, as given by clsMasterScreenItem,
            ' rather than the code.
            myDataRow.Item("データ種別") = objMaster.GetDatakindName(CStr(myResult.T("DATA_KIND")))
            myDataRow.Item("費目") = myResult.HM("HIMOKU_NAME")
            myDataRow.Item("摘要") = myResult.TM("TEKIYOU")
            ' TYPE "2" or "4" puts KINGAKU in 入金, and "1" or "3" puts it in 出金; the other side
            ' gets a formatted 0. Any other TYPE leaves both columns null, and the sums skip
            ' nulls.
            If myResult.HM("TYPE") = "2" Or _
               myResult.HM("TYPE") = "4" Then
                myDataRow.Item("入金") = Format(CDec(myResult.TM("KINGAKU")), "#,0.")
                myDataRow.Item("出金") = Format(CDec(0), "#,0.")
            ElseIf myResult.HM("TYPE") = "1" Or _
                   myResult.HM("TYPE") = "3" Then
                myDataRow.Item("出金") = Format(CDec(myResult.TM("KINGAKU")), "#,0.")
                myDataRow.Item("入金") = Format(CDec(0), "#,0.")
            End If
            ' Joins the transfer entry number and line number with a comma, for example A and 3
            ' give "A,3".
            myDataRow.Item("振替先取引") = myResult.TM("TRANS_TORIHIKI_NO") & "," & myResult.TM("TRANS_MEISAI_NO")
            myDataRow.Item("振替先口座") = myResult.TM("TRANS_KOUZA_CODE")
            myDataRow.Item("振替先費目") = myResult.TM("TRANS_HIMOKU_CODE")
            myDataRow.Item("金額入力値") = myResult.TM("KINGAKU_INPUT_VALUE")

            Dim dtHimokuMaster_Order As DataTable
            ' 費目選択インデックス is the row position of the line's category in the account's category
            ' table. No match leaves it null, and with repeated codes the last position wins.
            ' UpTorihikiData and CheckTorihikiMeisaiValue read the code back by this position.
            dtHimokuMaster_Order = objMaster(CStr(myResult.T("KOUZA_CODE")))
            For intCount As Integer = 0 To dtHimokuMaster_Order.Rows.Count - 1
                If dtHimokuMaster_Order(intCount).Item("HIMOKU_CODE") = myResult.HM("HIMOKU_CODE") Then
                    myDataRow.Item("費目選択インデックス") = intCount
                End If
            Next

            myDataRow.Item("費目タイプ") = myResult.HM("TYPE")
            myDataRow.Item("順番") = myResult.TM("SEQ")
            myDataRow.Item("明細番号") = myResult.TM("MEISAI_NO")
            myDataRow.Item("振替先取引番号") = myResult.TM("TRANS_TORIHIKI_NO")
            myDataRow.Item("振替先明細番号") = myResult.TM("TRANS_MEISAI_NO")
            ' 表示順制御 runs 1, 2, 3… in query order, while 順番 keeps the stored SEQ.
            myDataRow.Item(c_strSort) = intDisplayNo
            ' An empty flag marks an unchanged stored line. UpTorihikiData in mode "1" still
            ' rewrites such a line.
            myDataRow.Item("新規変更削除フラグ") = ""
            myDataRow.Item("取引番号") = myResult.TM("TORIHIKI_NO")
            myDataRow.Item("費目コード") = myResult.TM("HIMOKU_CODE")
            dtTorihikiMeisai.Rows.Add(myDataRow)
            intDisplayNo = intDisplayNo + 1
        Next

        ' The highest line number of the entry, deleted lines included, so a line added later gets
        ' a number no other line of the entry has.
        If strMode = "1" Then
            intMaxMeisaiNo = NzInt(g_objDataMng.TorihikiMeisaiTable.Compute("MAX(MEISAI_NO)", "TORIHIKI_NO='" & strTorihikiNo & "'"))
        End If

        ' In mode "2" the header fields are cleared because the loaded lines may belong to many
        ' entries. Each line's header is loaded later through the EditingRowIndex setter.
        If strMode = "2" Then
            strTorihikiNo = ""
            objShiharaiDate = ""
            intSeq = 0
            objDataKindCode = ""
            objKouzaCode = ""
            objTekiyou = System.DBNull.Value
            strDeleteFlag = ""
            strUpDate = ""
        End If

        ' The field is set directly, bypassing the setter, so no header is reloaded.
        intEditingRowIndex = -1


    End Sub

    ''' <summary>
    ''' Sums the 出金 text of visible lines only. ToTable copies just the rows passing the current
    ''' filter, so D lines are left out, and so are other categories under ExeFillter. CDec parses
    ''' the grouped text back, for example "1,200" gives 1200.
    ''' </summary>
    Public Function GetSumOutPay() As Decimal
        'データ取得                                 
        Dim myResultVals = From TM In dvTorihikiMeisaiView.ToTable _
               Where Not IsDBNull(TM.Item("出金")) _
               Select CDec(TM.Item("出金"))

        Return myResultVals.Sum

    End Function

    Public Function GetSumInPay() As Decimal
        'データ取得                                 
        Dim myResultVals = From TM In dvTorihikiMeisaiView.ToTable _
               Where Not IsDBNull(TM.Item("入金")) _
               Select CDec(TM.Item("入金"))

        Return myResultVals.Sum

    End Function

    ''' <summary>
    ''' Net of the visible lines, 入金 minus 出金; for example 5,000 in and 1,200 out give 3800.
    ''' </summary>
    Public Function GetSumPay() As Decimal

        Return GetSumInPay() - GetSumOutPay()

    End Function

    ''' <summary>
    ''' An empty code restores the default filter. Any other code also keeps only lines whose 費目コード
    ''' equals it. View positions change with the filter, so EditingRowIndex should be set after
    ''' calling this.
    ''' </summary>
    Public Sub ExeFillter(ByVal p_strHimokuCode As String)
        If p_strHimokuCode = "" Then
            dvTorihikiMeisaiView.RowFilter = c_dvFillter
        Else
            dvTorihikiMeisaiView.RowFilter = "新規変更削除フラグ <> 'D' AND 費目コード='" & p_strHimokuCode & "'"
        End If
    End Sub

    ''' <summary>
    ''' Gives every visible line the category strSetUpdateAllHimokuCode and flags it U. The amount
    ''' moves to the other side when the TYPE changes between the 入金 group (2, 4) and the 出金 group
    ''' (1, 3).
    ''' </summary>
    Public Sub UpdateAllHimokuCode()
        Dim objMaster As clsMasterScreenItem

        Dim myHimokuMasterRow As DataRow

        objMaster = New clsMasterScreenItem()
        ' Rows.Find returns Nothing for a code not in the master, so the code must exist there.
        myHimokuMasterRow = objMaster.GetHimokuMaster.Rows.Find(strSetUpdateAllHimokuCode)

        ' Processing is True only while the loop runs, so a caller can follow it together with
        ' Progress.
        blnProcessing = True

        ' The rows are taken first: under a category filter each updated row leaves the view.
        Dim lstRows = dvTorihikiMeisaiView.Cast(Of DataRowView).Select(Function(v) v.Row).ToList()
        For Idx As Integer = 0 To lstRows.Count - 1
            ' Progress after each line; with 3 lines it reads 33, 67 and 100 as CShort rounds.
            intProgress = CShort((Idx + 1) / lstRows.Count * 100)
            Dim objRow As DataRow = lstRows(Idx)
            ' In mode "2" the line's own entry, and so its account, is loaded first through the setter.
            If strMode = "2" Then Me.EditingRowIndex = Idx

            objRow.Item("費目") = myHimokuMasterRow.Item("HIMOKU_NAME")

            ' And binds tighter than Or, so each line of the condition is one old-type/new-type
            ' pair. For example, old 2 with new 1 moves the 入金 amount to 出金 and sets 入金 to 0. A
            ' change within one group leaves the amounts as they are.
            If objRow.Item("費目タイプ") = "2" And myHimokuMasterRow.Item("TYPE") = "1" Or _
                objRow.Item("費目タイプ") = "2" And myHimokuMasterRow.Item("TYPE") = "3" Or _
                objRow.Item("費目タイプ") = "4" And myHimokuMasterRow.Item("TYPE") = "1" Or _
                objRow.Item("費目タイプ") = "4" And myHimokuMasterRow.Item("TYPE") = "3" Then
                objRow.Item("出金") = objRow.Item("入金")
                objRow.Item("入金") = 0
            ElseIf objRow.Item("費目タイプ") = "1" And myHimokuMasterRow.Item("TYPE") = "2" Or _
                objRow.Item("費目タイプ") = "1" And myHimokuMasterRow.Item("TYPE") = "4" Or _
                objRow.Item("費目タイプ") = "3" And myHimokuMasterRow.Item("TYPE") = "2" Or _
                objRow.Item("費目タイプ") = "3" And myHimokuMasterRow.Item("TYPE") = "4" Then
                objRow.Item("入金") = objRow.Item("出金")
                objRow.Item("出金") = 0
            End If
            objRow.Item("費目タイプ") = myHimokuMasterRow.Item("TYPE")
            objRow.Item("費目コード") = myHimokuMasterRow.Item("HIMOKU_CODE")

            '口座に対する費目の選択するコンボボックスの位置も更新する。
            Dim myResults = From HM In objMaster(CStr(objKouzaCode)) _
                  Order By HM.Field(Of Integer)("SORT_NO") _
                    Select HM

            Dim intHimokuIndex As Integer = 0
            For Each myResult In myResults
                If myResult.Item("HIMOKU_CODE") = Me.strSetUpdateAllHimokuCode Then
                    objRow.Item("費目選択インデックス") = intHimokuIndex
                End If
                intHimokuIndex = intHimokuIndex + 1
            Next
            ' U makes UpTorihikiData update the stored line rather than insert it.
            objRow.Item("新規変更削除フラグ") = "U"

            '即反映
            If strMode = "2" Then
                ' In mode "2" each line is written at once, under the header of its entry loaded at
                ' the top of the loop. In mode "1" lines are only flagged U here and written by a
                ' later UpTorihikiData.
                UpTorihikiData()
            End If
        Next
        blnProcessing = False
    End Sub


    ''' <summary>
    ''' Writes the header fields into TorihikiTable, adding a row when the number is new. It then
    ''' marks lines flagged D as deleted in the shared table and copies lines to
    ''' TorihikiMeisaiTable: every visible line in mode "1", and only the line at EditingRowIndex in
    ''' mode "2".
    ''' </summary>
    Public Sub UpTorihikiData()

        Dim myDataRow As DataRow
        Dim intFirstLoopCount As Short
        Dim lngStartIdx As Long
        Dim lngEndIdx As Long

        Dim objMaster As New clsMasterScreenItem

        Dim myResults = From T In g_objDataMng.TorihikiTable _
                        Where T.Field(Of String)("TORIHIKI_NO") = strTorihikiNo _
                        Select T
        intFirstLoopCount = 0
        ' The loop only counts matches, and myDataRow is left on the last match. The header fields
        ' below are written into that row.
        For Each myDataRow In myResults
            intFirstLoopCount = intFirstLoopCount + 1
        Next

        If intFirstLoopCount = 0 Then
            myDataRow = g_objDataMng.TorihikiTable.NewRow
            myDataRow("TORIHIKI_NO") = strTorihikiNo
            g_objDataMng.TorihikiTable.Rows.Add(myDataRow)
        End If

        myDataRow("SHIHARAI_DATE") = objShiharaiDate
        myDataRow("SEQ") = intSeq
        myDataRow("DATA_KIND") = objDataKindCode
        myDataRow("KOUZA_CODE") = objKouzaCode
        myDataRow("TEKIYOU") = objTekiyou
        ' Saving always sets the header as not deleted and stamps the current time.
        myDataRow("DELETE_FLAG") = "0"
        myDataRow("UP_DATE") = Now

        ' DBコントロールから呼ばれた場合はテーブルを全部更新(一括処理ができない為)
        If strMode = "1" Then
            lngStartIdx = 0
            lngEndIdx = dvTorihikiMeisaiView.Count - 1
        ElseIf strMode = "2" Then
            ' In mode "2", intEditingRowIndex must be a valid view position, and the range covers
            ' that one line.
            lngStartIdx = intEditingRowIndex
            lngEndIdx = intEditingRowIndex
        End If


        ' Lines flagged D are hidden by the view's filter, so they are taken from the table.
        For Each objDeleted As DataRow In dtTorihikiMeisai.Select("新規変更削除フラグ = 'D'")
            ' D lines are always saved lines, because DeleteTorihikiMeisai removes N lines
            ' outright. A stored match with the same TORIHIKI_NO and MEISAI_NO is therefore
            ' expected, and (0) takes the first one.
            g_objDataMng.TorihikiMeisaiTable.Select("TORIHIKI_NO='" & strTorihikiNo & "' AND MEISAI_NO = " & objDeleted.Item("明細番号"))(0).Item("DELETE_FLAG") = "1"
        Next

        For Idx As Long = lngStartIdx To lngEndIdx
            ' N lines are inserted under the header's entry number and their flag turns U, so a
            ' second call updates them instead of inserting them again.
            If dvTorihikiMeisaiView.Item(Idx).Item("新規変更削除フラグ") = "N" Then
                myDataRow = g_objDataMng.TorihikiMeisaiTable.NewRow
                myDataRow("TORIHIKI_NO") = strTorihikiNo
                myDataRow("MEISAI_NO") = dvTorihikiMeisaiView.Item(Idx).Item("明細番号")
                myDataRow("SEQ") = dvTorihikiMeisaiView.Item(Idx).Item("順番")
                myDataRow("TORIHIKI_DATE") = dvTorihikiMeisaiView.Item(Idx).Item("取引日付")
                ' The code is read back by 費目選択インデックス from the account's category table in that
                ' table's own row order, so the index must still match that order.
                myDataRow("HIMOKU_CODE") = objMaster(CStr(objKouzaCode)).Rows(dvTorihikiMeisaiView.Item(Idx).Item("費目選択インデックス")).Item("HIMOKU_CODE")
                myDataRow("TEKIYOU") = dvTorihikiMeisaiView.Item(Idx).Item("摘要")
                myDataRow("KINGAKU_INPUT_VALUE") = dvTorihikiMeisaiView.Item(Idx).Item("金額入力値")
                ' KINGAKU takes 出金 for types 1 and 3 and 入金 for types 2 and 4, with CDec parsing
                ' the formatted text.
                If dvTorihikiMeisaiView.Item(Idx).Item("費目タイプ") = "1" Or _
                   dvTorihikiMeisaiView.Item(Idx).Item("費目タイプ") = "3" Then
                    myDataRow("KINGAKU") = CDec(dvTorihikiMeisaiView.Item(Idx).Item("出金"))
                ElseIf dvTorihikiMeisaiView.Item(Idx).Item("費目タイプ") = "2" Or _
                       dvTorihikiMeisaiView.Item(Idx).Item("費目タイプ") = "4" Then
                    myDataRow("KINGAKU") = CDec(dvTorihikiMeisaiView.Item(Idx).Item("入金"))
                End If
                myDataRow("TRANS_KOUZA_CODE") = dvTorihikiMeisaiView.Item(Idx).Item("振替先口座")
                myDataRow("TRANS_HIMOKU_CODE") = dvTorihikiMeisaiView.Item(Idx).Item("振替先費目")
                myDataRow("TRANS_TORIHIKI_NO") = dvTorihikiMeisaiView.Item(Idx).Item("振替先取引番号")
                myDataRow("TRANS_MEISAI_NO") = dvTorihikiMeisaiView.Item(Idx).Item("振替先明細番号")


                g_objDataMng.TorihikiMeisaiTable.Rows.Add(myDataRow)
                dvTorihikiMeisaiView.Item(Idx).Item("新規変更削除フラグ") = "U"
            Else
                If dvTorihikiMeisaiView.Item(Idx).Item("新規変更削除フラグ") = "D" Then
                    myDataRow = g_objDataMng.TorihikiMeisaiTable.Select("TORIHIKI_NO='" & strTorihikiNo & "' AND MEISAI_NO = " & dvTorihikiMeisaiView.Item(Idx).Item("明細番号"))(0)
                    myDataRow.Item("DELETE_FLAG") = "1"
                Else
                    ' Any other flag, empty or U, rewrites the stored line found by entry and line
                    ' number. If several match, the last one is taken.
                    Dim intMeisaiNo As Integer = dvTorihikiMeisaiView.Item(Idx).Item("明細番号")
                    Dim myTorihikiMeisai = From TM In g_objDataMng.TorihikiMeisaiTable _
                                           Where TM.Field(Of String)("TORIHIKI_NO") = strTorihikiNo And TM.Field(Of Integer)("MEISAI_NO") = intMeisaiNo _
                                           Select TM

                    For Each myRow In myTorihikiMeisai
                        myDataRow = myRow
                    Next
                    myDataRow.Item("TORIHIKI_NO") = strTorihikiNo
                    myDataRow.Item("MEISAI_NO") = dvTorihikiMeisaiView.Item(Idx).Item("明細番号")
                    myDataRow.Item("SEQ") = dvTorihikiMeisaiView.Item(Idx).Item("順番")
                    myDataRow.Item("TORIHIKI_DATE") = dvTorihikiMeisaiView.Item(Idx).Item("取引日付")
                    myDataRow.Item("HIMOKU_CODE") = objMaster(CStr(objKouzaCode)).Rows(dvTorihikiMeisaiView.Item(Idx).Item("費目選択インデックス")).Item("HIMOKU_CODE")
                    myDataRow.Item("TEKIYOU") = dvTorihikiMeisaiView.Item(Idx).Item("摘要")
                    myDataRow.Item("KINGAKU_INPUT_VALUE") = dvTorihikiMeisaiView.Item(Idx).Item("金額入力値")
                    If dvTorihikiMeisaiView.Item(Idx).Item("費目タイプ") = "1" Or _
                       dvTorihikiMeisaiView.Item(Idx).Item("費目タイプ") = "3" Then
                        myDataRow.Item("KINGAKU") = dvTorihikiMeisaiView.Item(Idx).Item("出金")
                    ElseIf dvTorihikiMeisaiView.Item(Idx).Item("費目タイプ") = "2" Or _
                           dvTorihikiMeisaiView.Item(Idx).Item("費目タイプ") = "4" Then
                        myDataRow.Item("KINGAKU") = dvTorihikiMeisaiView.Item(Idx).Item("入金")
                    End If
                    myDataRow.Item("TRANS_KOUZA_CODE") = dvTorihikiMeisaiView.Item(Idx).Item("振替先口座")
                    myDataRow.Item("TRANS_HIMOKU_CODE") = dvTorihikiMeisaiView.Item(Idx).Item("振替先費目")
                    myDataRow.Item("TRANS_TORIHIKI_NO") = dvTorihikiMeisaiView.Item(Idx).Item("振替先取引番号")
                    myDataRow.Item("TRANS_MEISAI_NO") = dvTorihikiMeisaiView.Item(Idx).Item("振替先明細番号")
                    dvTorihikiMeisaiView.Item(Idx).Item("新規変更削除フラグ") = "U"

                    ' 支払日が変わった場合は処理する。
                    If strBeforeUpShiharaiDate <> ShiharaiDate Then

                        Dim myTorihikis = From T In g_objDataMng.TorihikiTable _
                                          Where T.Field(Of Date)("SHIHARAI_DATE") = strBeforeUpShiharaiDate _
                                                 And (T.Field(Of String)("DELETE_FLAG") = "0" Or T.Field(Of String)("DELETE_FLAG") Is Nothing) _
                                          Order By T.Field(Of Integer)("SEQ") _
                                        Select T

                        Dim lngSeq As Long = 1
                        For Each myTorihiki As DataRow In myTorihikis
                            myTorihiki("SEQ") = lngSeq
                            lngSeq = lngSeq + 1
                        Next

                    End If

                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Appends an empty N line. 表示順制御 set to MaxValue sorts it after every numbered line. Its 明細番号
    ''' and 順番 stay null until CheckTorihikiMeisaiValue fills them.
    ''' </summary>
    Public Sub AddMeisai()
        Dim myDataRow As DataRow

        myDataRow = dtTorihikiMeisai.NewRow
        myDataRow.Item("新規変更削除フラグ") = "N"
        myDataRow.Item(c_strSort) = Integer.MaxValue
        dtTorihikiMeisai.Rows.Add(myDataRow)

    End Sub

    ''' <summary>
    ''' Removes or flags the line with the given 明細番号, then renumbers 順番 of the remaining visible
    ''' lines. The editing position is cleared first because view positions shift.
    ''' </summary>
    Public Sub DeleteTorihikiMeisai(ByVal p_intMeisaiNo)
        Dim intEditing As Integer = intEditingRowIndex
        intEditingRowIndex = -1
        Dim myDataRow As DataRow
        ' A line added but not yet checked has no 明細番号, so when no line carries the number, the
        ' line being edited is taken if it has none (the first line of an unsaved entry has none
        ' either), else the first unnumbered line.
        If dtTorihikiMeisai.Select("明細番号=" & p_intMeisaiNo).Count = 0 Then
            If intEditing <> -1 AndAlso IsDBNull(dvTorihikiMeisaiView.Item(intEditing).Item("明細番号")) Then
                myDataRow = dvTorihikiMeisaiView.Item(intEditing).Row
            Else
                myDataRow = dtTorihikiMeisai.Select("明細番号 is null")(0)
            End If
        Else
            myDataRow = dtTorihikiMeisai.Select("明細番号=" & p_intMeisaiNo)(0)
        End If

        ' A line never saved is removed outright. A saved one stays in the table flagged D, hidden
        ' by the filter; UpTorihikiData gives its shared row DELETE_FLAG "1".
        If myDataRow.Item("新規変更削除フラグ") = "N" Then
            dtTorihikiMeisai.Rows.Remove(myDataRow)
        Else
            myDataRow.Item("新規変更削除フラグ") = "D"
        End If

        ' 削除時は一連のSEQを採番する
        For Idx As Long = 0 To dvTorihikiMeisaiView.Count - 1
            ' Numbering follows view order, that is 表示順制御 order; for example 順番 1, 2 and 3 with
            ' the second deleted become 1 and 2. 表示順制御 itself is not renumbered here.
            dvTorihikiMeisaiView.Item(Idx).Item("順番") = Idx + 1
        Next


    End Sub

    ''' <summary>
    ''' Swaps 順番 of the line at view position p_intIndex with its neighbour in 順番 order. It then
    ''' rebuilds 表示順制御 so that the main view shows the new order.
    ''' </summary>
    Public Sub MoveSeq(ByVal p_intIndex As Integer, ByVal p_strUpDown As String)

        ' This local intSeq shadows the header field, which stays unchanged.
        Dim intSeq As Integer
        intSeq = dvTorihikiMeisaiView.Item(p_intIndex).Item("順番")
        Dim dvHenkosaki As DataView
        dvHenkosaki = New DataView(dtTorihikiMeisai)
        dvHenkosaki.RowFilter = c_dvFillter
        dvHenkosaki.Sort = "順番"
        ' The line's position in 順番 order; 順番 itself need not run 1..n (a first line may be 0).
        Dim intPos As Integer
        For intPos = 0 To dvHenkosaki.Count - 1
            If dvHenkosaki.Item(intPos).Row Is dvTorihikiMeisaiView.Item(p_intIndex).Row Then Exit For
        Next
        ' 総件数が1件以下・先頭行を上へ・最終行を下には処理しない
        If Not (dvHenkosaki.Count <= 1 Or (p_strUpDown = "UP" And intPos = dvHenkosaki.Count - 1) Or (p_strUpDown = "DOWN" And intPos = 0)) Then
            ' UP swaps with the next line in 順番 order and DOWN with the previous one. Both rows
            ' are taken before the first assignment re-sorts the view.
            Dim objRow As DataRow = dvHenkosaki.Item(intPos).Row
            Dim objOther As DataRow = dvHenkosaki.Item(If(p_strUpDown = "UP", intPos + 1, intPos - 1)).Row
            objRow.Item("順番") = objOther.Item("順番")
            ' For example, 順番 1 and 2 swapped become 2 and 1.
            objOther.Item("順番") = intSeq

            '実処理部分
            SetSortCtrlNo()
        End If
    End Sub

    ''' <summary>
    ''' Renumbers 表示順制御 1, 2, 3… in 順番 order over every table row, D lines included, so the main
    ''' view ends up sorted by 順番.
    ''' </summary>
    Public Sub SetSortCtrlNo()
        Dim myResults = From T In dtTorihikiMeisai Order By T.Item("順番") Select T
        Dim intCount As Long
        intCount = 1
        For Each myRow In myResults
            myRow.Item(c_strSort) = intCount
            intCount = intCount + 1
        Next
    End Sub

    ''' <summary>
    ''' Parses the amount typed for the line at EditingRowIndex and writes it to 出金 (types 1, 3) or
    ''' 入金 (types 2, 4). Returns 0 on success or for any other type, and 1 after showing a message.
    ''' </summary>
    Public Function CalcKingaku(ByVal p_InputValue As Object) As Short
        Dim strTargetStr As String

        If dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("費目タイプ") = "1" Or _
           dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("費目タイプ") = "3" Then
            strTargetStr = "出金"
        ElseIf dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("費目タイプ") = "2" Or _
               dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("費目タイプ") = "4" Then
            strTargetStr = "入金"
        Else
            Return 0
        End If

        ' Null and empty input count as 0. Other input is narrowed, so full-width digits such as
        ' １２ become 12.
        If IsDBNull(p_InputValue) Then
            p_InputValue = 0
        Else
            If p_InputValue = "" Then
                p_InputValue = 0
            End If
            p_InputValue = StrConv(CStr(p_InputValue), VbStrConv.Narrow, 0)
        End If

        '計算式かどうか判定

        If IsNumeric(p_InputValue) Then
            dvTorihikiMeisaiView.Item(intEditingRowIndex).Item(strTargetStr) = Format(CDec(p_InputValue), "#,0.")
            ' 金額入力値 keeps the narrowed text as typed. ReadMeisaiData and UpTorihikiData carry it
            ' to and from KINGAKU_INPUT_VALUE.
            dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("金額入力値") = p_InputValue
        ElseIf Left(CStr(p_InputValue), 1) = "=" Then

            Dim objCalc As clsCalc

            ' The text after = goes to clsCalc. Its Result is formatted into the amount column,
            ' and the whole text, = included, is kept in 金額入力値.
            objCalc = New clsCalc(p_InputValue.ToString.Substring(1))
            If objCalc.ErrorFlag = False Then
                dvTorihikiMeisaiView.Item(intEditingRowIndex).Item(strTargetStr) = Format(objCalc.Result, "#,0.")
                dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("金額入力値") = p_InputValue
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

    ''' <summary>
    ''' Validates the header fields and fills the derived ones. Returns True with strErrorMessage
    ''' set at the first failure, and False when all checks pass.
    ''' </summary>
    Public Function CheckTorihikiValue(ByVal p_blnGeneTorihikiNo As Boolean) As Boolean
        Dim objSJISEnc As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim objMNG As clsNumberMng

        Dim objMaster As clsMasterScreenItem
        Dim myResult As DataRow


        objMaster = New clsMasterScreenItem

        '取引番号発番(チェック時)
        If p_blnGeneTorihikiNo And strTorihikiNo = "" Then

            ' With p_blnGeneTorihikiNo, a new entry gets its number before validation, so it keeps
            ' that number even when a check below fails.
            objMNG = New clsNumberMng

            strTorihikiNo = objMNG.GenerateTorihikiNo()
        End If


        If Not IsDate(objShiharaiDate) Then
            strErrorMessage = "支払日が日付形式ではありません。"
            Return True
        End If

        ' ShiharaiDate becomes "yyyy/MM/dd" text, the form later compared against SHIHARAI_DATE.
        objShiharaiDate = Format(CDate(objShiharaiDate), "yyyy/MM/dd")

        ' A zero SEQ becomes one past the highest SEQ on the same date, for example 4 after 1 to
        ' 3. With no entries that day, Compute yields DBNull, NzInt turns it into 0, and the
        ' result is 1.
        If intSeq = 0 Then
            intSeq = NzInt(g_objDataMng.TorihikiTable.Compute("MAX(SEQ)", "SHIHARAI_DATE='" & objShiharaiDate & "'")) + 1
        End If

        If IsDBNull(objKouzaCode) Then
            strErrorMessage = "口座コードが未入力です。"
            Return True
        ElseIf objKouzaCode = "" Then
            strErrorMessage = "口座コードが未入力です。"
            Return True
        Else
            Dim dvKouza As DataView
            dvKouza = objMaster.KouzaMaster
            dvKouza.RowFilter = "KOUZA_CODE='" & objKouzaCode & "'"

            ' The start-date check applies only when exactly one account row matches; otherwise
            ' the account is not checked further.
            If dvKouza.Count = 1 Then
                If CDate(objShiharaiDate) < CDate(dvKouza(0).Item("START_DATE")) Then
                    strErrorMessage = "支払日は口座の開始日（" & Format(CDate(dvKouza(0).Item("START_DATE")), "yyyy/MM/dd") & "）以降を指定してください。"
                    Return True
                End If
            End If
        End If

        If Not (IsDBNull(objTekiyou)) Then
            ' Shift_JIS counts a full-width character as 2 bytes and a half-width one as 1, so 60
            ' bytes allows 30 full-width or 60 half-width characters.
            If objSJISEnc.GetByteCount(objTekiyou) > 60 Then
                strErrorMessage = "摘要の文字が全角30文字・半角60文字を超えています。"
                Return True
            End If
        End If

        ' At least one visible line is required, and D lines do not count.
        If dvTorihikiMeisaiView.Count = 0 Then
            strErrorMessage = "明細数は1件以上ある必要があります。"
            Return True
        Else
            ' strBeforeUpShiharaiDate comes from the stored header, or is the new date for an
            ' unsaved entry. A changed date therefore gives the entry the next SEQ at the end of
            ' its new date.
            myResult = g_objDataMng.TorihikiTable.Rows.Find(strTorihikiNo)
            If myResult Is Nothing Then
                strBeforeUpShiharaiDate = CStr(objShiharaiDate)
            Else
                strBeforeUpShiharaiDate = CStr(myResult("SHIHARAI_DATE"))
            End If

            If strBeforeUpShiharaiDate <> objShiharaiDate Then
                intSeq = NzInt(g_objDataMng.TorihikiTable.Compute("MAX(SEQ)", "SHIHARAI_DATE='" & objShiharaiDate & "'")) + 1
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fills the defaults of the line at EditingRowIndex, then validates it, returning True with
    ''' strErrorMessage set on failure. The fills happen before the checks, so a failing line keeps
    ''' them.
    ''' </summary>
    Public Function CheckTorihikiMeisaiValue() As Boolean
        Dim objSJISEnc As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim objMaster As clsMasterScreenItem

        objMaster = New clsMasterScreenItem

        ' An empty 取引日付 takes the header's payment date, but only when that is a valid date.
        If IsDate(objShiharaiDate) Then
            If IsDBNull(TorihikiMeisaiView.Item(intEditingRowIndex).Item("取引日付")) Then

                TorihikiMeisaiView.Item(intEditingRowIndex).Item("取引日付") = objShiharaiDate
            ElseIf TorihikiMeisaiView.Item(intEditingRowIndex).Item("取引日付") = "" Then

                TorihikiMeisaiView.Item(intEditingRowIndex).Item("取引日付") = objShiharaiDate
            End If
        End If

        If IsDBNull(TorihikiMeisaiView.Item(intEditingRowIndex).Item("入金")) Then
            TorihikiMeisaiView.Item(intEditingRowIndex).Item("入金") = 0
        End If

        If IsDBNull(TorihikiMeisaiView.Item(intEditingRowIndex).Item("出金")) Then


            TorihikiMeisaiView.Item(intEditingRowIndex).Item("出金") = 0
        End If

        If IsDBNull(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("明細番号")) Then
            ' A new line gets the next line number, for example 6 when the highest is 5, and the
            ' counter advances so the next new line gets 7.
            intMaxMeisaiNo = intMaxMeisaiNo + 1
            dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("明細番号") = intMaxMeisaiNo
        End If

        ' テーブル上から最大値を採番
        If IsDBNull(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("順番")) Then

            ' A new line's 順番 is one past the highest among visible lines, or 1 when no line has
            ' one yet.
            dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("順番") = NzInt(dtTorihikiMeisai.Compute("MAX(順番)", c_dvFillter)) + 1

        End If

        If Not IsDBNull(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("取引日付")) Then
            If Not IsDate(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("取引日付")) Then
                strErrorMessage = "取引日付が日付形式ではありません。"
                Return True
            Else
                ' A valid date is rewritten as "yyyy/MM/dd".
                dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("取引日付") = Format(CDate(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("取引日付")), "yyyy/MM/dd")

            End If
        End If


        If Not (IsDBNull(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("摘要"))) Then
            If objSJISEnc.GetByteCount(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("摘要")) > 60 Then
                strErrorMessage = "摘要の文字が全角30文字・半角60文字を超えています。"
                Return True
            End If
        End If


        ' Under Mono a category list left without a pick stores an empty name instead of null.
        If IsDBNull(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("費目")) OrElse dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("費目") = "" Then

            strErrorMessage = "費目は必須です。"
            Return True
        ElseIf Not IsNumeric(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("入金")) Then

            strErrorMessage = "入金は数値での形式で入力してください。"
            Return True
        ElseIf Not IsNumeric(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("出金")) Then

            strErrorMessage = "出金は数値での形式で入力してください。"
            Return True
        Else
            ' On success, the line takes the current entry number and the category code found at
            ' its 費目選択インデックス in the account's category table.
            dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("取引番号") = strTorihikiNo
            dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("費目コード") = objMaster(CStr(objKouzaCode)).Rows(dvTorihikiMeisaiView.Item(intEditingRowIndex).Item("費目選択インデックス")).Item("HIMOKU_CODE")
            Return False
        End If

    End Function

    ''' <summary>
    ''' Converts a value to Long. DBNull and empty text give 0, and numbers go through CLng. Other
    ''' text also goes to CLng, which throws when it cannot convert.
    ''' </summary>
    Private Function NzInt(ByVal p_Value As Object) As Long
        If IsDBNull(p_Value) Then
            Return 0
        ElseIf IsNumeric(p_Value) Then
            Return CLng(p_Value)
        ElseIf p_Value = "" Then
            Return 0
        Else
            Return CLng(p_Value)
        End If
    End Function

    ''' <summary>
    ''' Turns Nothing into "" so that the Contains test in ReadMeisaiData can run on lines without
    ''' TEKIYOU, where Field(Of String) yields Nothing.
    ''' </summary>
    Private Function NzStr(ByVal p_Value As String) As String
        If p_Value Is Nothing Then
            Return ""
        Else
            Return p_Value
        End If
    End Function

End Class
