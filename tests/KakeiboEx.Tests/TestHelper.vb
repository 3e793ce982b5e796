Imports System.Reflection

' フォームと共有の家計簿データを使うため、テストは順に走らせる
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' テスト用：フォームの非公開フィールドとメソッドに触れる
''' </summary>
Module TestHelper

    Public Function GetField(ByVal p_obj As Object, ByVal p_strName As String) As Object
        Return p_obj.GetType().GetField(p_strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(p_obj)
    End Function

    Public Function CallMethod(ByVal p_obj As Object, ByVal p_strName As String, ParamArray p_args() As Object) As Object
        Return p_obj.GetType().GetMethod(p_strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(p_obj, p_args)
    End Function

End Module
