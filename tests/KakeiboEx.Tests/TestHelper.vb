Imports System.Reflection
Imports KakeiboExDataAccess
Imports KakeiboExLogic

' フォームと共有の家計簿データを使うため、テストは順に走らせる
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' テスト用：フォームの非公開メンバーに触れる、見本の家計簿を開く、メッセージボックスに答える
''' </summary>
Module TestHelper

    Public Function GetField(ByVal p_obj As Object, ByVal p_strName As String) As Object
        ' Reads instance fields of any visibility. If no field has the name, GetField returns
        ' Nothing and the call then throws a NullReferenceException.
        Return p_obj.GetType().GetField(p_strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(p_obj)
    End Function

    Public Function CallMethod(ByVal p_obj As Object, ByVal p_strName As String, ParamArray p_args() As Object) As Object
        ' GetMethod by name alone throws an AmbiguousMatchException if the name is overloaded, and
        ' throws a NullReferenceException if the name is missing.
        Return p_obj.GetType().GetMethod(p_strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(p_obj, p_args)
    End Function

    ''' <summary>
    ''' 取引と明細を家計簿に加える（p_objMeisaiは費目コードと金額の組）
    ''' </summary>
    Public Sub AddTorihiki(ByVal p_objBook As clsDataMng, ByVal p_strNo As String, ByVal p_dtmDate As Date, ByVal p_intSeq As Integer, ByVal p_strKouza As String, ParamArray p_objMeisai() As Object)
        ' Stores the transaction with a fixed set of other column values in table column order.
        p_objBook.TorihikiTable.Rows.Add(p_strNo, p_dtmDate, p_intSeq, "1", p_strKouza, "", "0", Now)
        For i As Integer = 0 To p_objMeisai.Length - 1 Step 2
            ' The amount is stored twice, as input text and as a Decimal.
            p_objBook.TorihikiMeisaiTable.Rows.Add(p_strNo, i \ 2 + 1, i \ 2 + 1, p_dtmDate, p_objMeisai(i), "", CStr(p_objMeisai(i + 1)), CDec(p_objMeisai(i + 1)), Nothing, Nothing, Nothing, Nothing, "0")
        Next
        ' Sets the counter from the number's digits, e.g. "T000004" gives 4. The last call decides
        ' the final value.
        p_objBook.NumberTable.Rows.Find("TORIHIKI_NO").Item("NUMBER_VALUE") = CInt(Mid(p_strNo, 2))
    End Sub

    ''' <summary>
    ''' 今年の見本の家計簿（現金と普通預金に取引4件）を保存し、主画面の「開く」と同じ手順で開く
    ''' 現金: 1/5 食費1200(SEQ1)、1/5 給料10000(SEQ2)、1/12 食費500と交通費300
    ''' 普通預金: 1/10 給料300000
    ''' </summary>
    Public Function OpenSampleBook() As KakeiboEx.frmMain
        Dim objBook As New clsDataMng
        Dim intYear As Integer = Now.Year
        AddTorihiki(objBook, "T000001", New Date(intYear, 1, 5), 1, "K001", "H001", 1200)
        AddTorihiki(objBook, "T000002", New Date(intYear, 1, 5), 2, "K001", "H020", 10000)
        AddTorihiki(objBook, "T000003", New Date(intYear, 1, 10), 1, "K002", "H020", 300000)
        AddTorihiki(objBook, "T000004", New Date(intYear, 1, 12), 1, "K001", "H001", 500, "H004", 300)
        ' Saves to a unique temp path and then reads the book back, so the main form loads it as
        ' an opened file would be loaded.
        Dim strPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "kakeibo_test_" & Guid.NewGuid.ToString("N") & ".xml")
        objBook.Preserve(strPath)

        Dim frm As New KakeiboEx.frmMain
        frm.Show()
        Application.DoEvents()
        ' Reading into the form's search object and then calling InitReadDataAfter repeats the
        ' form's own open steps. The second call depends on the first having filled the data.
        Search(frm).ReadXmlData(strPath)
        CallMethod(frm, "InitReadDataAfter")
        Return frm
    End Function

    ''' <summary>
    ''' 主画面の一覧で取引番号の行の位置（無ければ-1、保存前の行は空の番号）
    ''' </summary>
    Public Function RowOf(ByVal p_frm As KakeiboEx.frmMain, ByVal p_strNo As String) As Integer
        For Each dgr As DataGridViewRow In p_frm.dgvTorihiki.Rows
            ' Convert.ToString turns Nothing or DBNull into "", so passing "" finds an unsaved
            ' row.
            If Convert.ToString(dgr.Cells("取引番号").Value) = p_strNo Then Return dgr.Index
        Next
        Return -1
    End Function

    Public Function Cell(ByVal p_frm As KakeiboEx.frmMain, ByVal p_strNo As String, ByVal p_strColumn As String) As String
        ' If the number is not listed, RowOf gives -1 and Rows(-1) throws.
        Return CStr(p_frm.dgvTorihiki.Rows(RowOf(p_frm, p_strNo)).Cells(p_strColumn).Value)
    End Function

    Public Function Search(ByVal p_frm As KakeiboEx.frmMain) As clsTorihikiSearch
        Return CType(GetField(p_frm, "objTorihikiSearch"), clsTorihikiSearch)
    End Function

    ''' <summary>
    ''' p_actionの間に開いたモーダル画面（メッセージボックスを含む）をp_handlerで操作する
    ''' </summary>
    Public Sub WithDialogs(ByVal p_handler As Action(Of Form), ByVal p_action As Action)
        Dim lstSeen As New List(Of Form)
        ' A Forms timer ticks on the UI thread. A modal dialog runs its own message loop, so the
        ' timer still fires while p_action is blocked inside ShowDialog.
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                     ' lstSeen makes sure each dialog is handled only once, even
                                     ' while it is still closing. Exit For limits handling to one
                                     ' dialog per tick, and later dialogs are caught on the
                                     ' following ticks.
                                     If frm.Modal AndAlso frm.Visible AndAlso Not lstSeen.Contains(frm) Then
                                         lstSeen.Add(frm)
                                         ' 画面の操作がさらにモーダル画面を開いてもタイマーが止まらないよう、後で実行する
                                         frm.BeginInvoke(p_handler, frm)
                                         Exit For
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Try
            p_action()
        Finally
            ' The timer is stopped in Finally so that dialogs raised by later code are not
            ' answered by this handler.
            tmr.Stop()
            tmr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' p_actionの間に出たメッセージボックスにp_resultで答え、その本文を返す
    ''' </summary>
    Public Function AnswerMessageBox(ByVal p_result As DialogResult, ByVal p_action As Action) As List(Of String)
        Dim lstMessages As New List(Of String)
        WithDialogs(Sub(frm)
                        lstMessages.Add(MessageText(frm))
                        ' Setting DialogResult on a modal form closes it, which returns control to
                        ' p_action.
                        frm.DialogResult = p_result
                    End Sub, p_action)
        Return lstMessages
    End Function

    Public Function MessageText(ByVal p_frm As Form) As String
        ' Reads the message box form's private msgbox_text field. Any other kind of form has no
        ' such field, and the call then throws a NullReferenceException.
        Return CStr(p_frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(p_frm))
    End Function

    ''' <summary>
    ''' 利用者のクリックと同じく、フォーカスをボタンに移してから押す（一覧を離れる時の行の検証が先に走る）
    ''' </summary>
    Public Sub ClickButton(ByVal p_cmd As Button)
        ' Moving focus first makes the grid lose focus, so its row validation runs before the
        ' click, as it would when the user clicks.
        p_cmd.Focus()
        p_cmd.PerformClick()
    End Sub

    ''' <summary>
    ''' 利用者のキー入力と同じく、フォーカスのあるコントロールにキー押下を渡す：Monoのメッセージループ
    ''' と同じく先に前処理させ（ダイアログキーなど）、残りはそのウィンドウに送る
    ''' </summary>
    Public Sub PressKey(ByVal p_key As Keys)
        ' Asks the Mono internal XplatUI class for the focused window handle, because the key must
        ' reach whichever control has focus.
        Dim objFocus As Object = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("GetFocus", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
        Dim ctl As Control = Control.FromHandle(CType(objFocus, IntPtr))
        ' Builds a key-down message carrying the key code. Pre-processing runs first so that
        ' dialog keys such as Escape are handled as they would be from the real message loop.
        Dim msg As Message = Message.Create(ctl.Handle, &H100, New IntPtr(p_key), IntPtr.Zero)
        If ctl.PreProcessControlMessage(msg) <> PreProcessControlState.MessageProcessed Then
            CallMethod(ctl, "WndProc", msg)
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' 利用者と同じくセルを編集する（コンボは位置、日付は日付、他は文字）。確定は次のセルへ移った時
    ''' </summary>
    Public Sub EditCell(ByVal p_dgv As KakeiboEx.clsDataGridViewEx, ByVal p_intRow As Integer, ByVal p_strColumn As String, ByVal p_objValue As Object)
        ' Only the cell is edited here; the value is committed when the caller moves the current
        ' cell to another cell.
        p_dgv.CurrentCell = p_dgv(p_strColumn, p_intRow)
        ' 描画で読み取り専用の状態が決まる画面があるので、利用者の操作と同じく描画してから編集する
        p_dgv.Refresh()
        p_dgv.BeginEdit(True)
        ' Combo boxes take a list index, date pickers take a Date and all other cells take text,
        ' so p_objValue must match the editor type.
        If TypeOf p_dgv.EditingControl Is ComboBox Then
            CType(p_dgv.EditingControl, ComboBox).SelectedIndex = CInt(p_objValue)
        ElseIf TypeOf p_dgv.EditingControl Is DateTimePicker Then
            CType(p_dgv.EditingControl, DateTimePicker).Value = CDate(p_objValue)
        Else
            p_dgv.EditingControl.Text = CStr(p_objValue)
        End If
        ' Pumps pending messages so that value-change handlers run before the caller continues.
        Application.DoEvents()
    End Sub

End Module
