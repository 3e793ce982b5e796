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
        Return p_obj.GetType().GetField(p_strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(p_obj)
    End Function

    Public Function CallMethod(ByVal p_obj As Object, ByVal p_strName As String, ParamArray p_args() As Object) As Object
        Return p_obj.GetType().GetMethod(p_strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(p_obj, p_args)
    End Function

    ''' <summary>
    ''' 取引と明細を家計簿に加える（p_objMeisaiは費目コードと金額の組）
    ''' </summary>
    Public Sub AddTorihiki(ByVal p_objBook As clsDataMng, ByVal p_strNo As String, ByVal p_dtmDate As Date, ByVal p_intSeq As Integer, ByVal p_strKouza As String, ParamArray p_objMeisai() As Object)
        p_objBook.TorihikiTable.Rows.Add(p_strNo, p_dtmDate, p_intSeq, "1", p_strKouza, "", "0", Now)
        For i As Integer = 0 To p_objMeisai.Length - 1 Step 2
            p_objBook.TorihikiMeisaiTable.Rows.Add(p_strNo, i \ 2 + 1, i \ 2 + 1, p_dtmDate, p_objMeisai(i), "", CStr(p_objMeisai(i + 1)), CDec(p_objMeisai(i + 1)), Nothing, Nothing, Nothing, Nothing, "0")
        Next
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
        Dim strPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "kakeibo_test_" & Guid.NewGuid.ToString("N") & ".xml")
        objBook.Preserve(strPath)

        Dim frm As New KakeiboEx.frmMain
        frm.Show()
        Application.DoEvents()
        Search(frm).ReadXmlData(strPath)
        CallMethod(frm, "InitReadDataAfter")
        Return frm
    End Function

    Public Function Search(ByVal p_frm As KakeiboEx.frmMain) As clsTorihikiSearch
        Return CType(GetField(p_frm, "objTorihikiSearch"), clsTorihikiSearch)
    End Function

    ''' <summary>
    ''' p_actionの間に出たメッセージボックスにp_resultで答え、その本文を返す
    ''' </summary>
    Public Function AnswerMessageBox(ByVal p_result As DialogResult, ByVal p_action As Action) As List(Of String)
        Dim lstMessages As New List(Of String)
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each frm As Form In Application.OpenForms
                                     If frm.GetType().Name = "MessageBoxForm" Then
                                         lstMessages.Add(CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                                         frm.DialogResult = p_result
                                         Exit For
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Try
            p_action()
        Finally
            tmr.Stop()
            tmr.Dispose()
        End Try
        Return lstMessages
    End Function

End Module
