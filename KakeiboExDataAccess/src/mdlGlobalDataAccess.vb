Option Strict Off
Option Explicit On

''' <summary>
''' 家計簿データアクセス処理モジュール
''' </summary>
Module mdlGlobalDataAccess
	''' <summary>
	''' Holds the last value passed to clsInitDataAccess; empty until one is created.
	''' </summary>
	Public g_strDbCon As String

End Module
