' Shares the data-access objects and the log-writing switch across the logic layer.
Option Strict On
Option Explicit On

Imports KakeiboExDataAccess

Module mdlGlobalLogic

    'ＤＢアクセス用オブジェクト
    Public g_objDataMng As clsDataMng
    Public g_objSumBalance As clsSumBalance

    Public g_blnLogWriteOn As Boolean

End Module
