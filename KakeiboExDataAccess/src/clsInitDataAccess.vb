Option Strict Off
Option Explicit On

''' <summary>
''' 初期化処理
''' </summary>
Public Class clsInitDataAccess
	''' <summary>
	''' クラスを初期化する
	''' </summary>
	''' <param name="p_g_strDbCon">DB接続文字列</param>
	Public Sub New(ByVal p_g_strDbCon As String)
		' Every new instance overwrites the shared connection string used by the whole
		' namespace.
		g_strDbCon = p_g_strDbCon
	End Sub
End Class
