Imports System.Windows.Forms.DataVisualization.Charting
Imports KakeiboExLogic

Module mdlGlobal

    ''' <summary>
    ''' Read once when the module initializes: the folder holding the executable.
    ''' </summary>
    Public g_strCurrentPath As String = Application.StartupPath
    Public g_strReceiptFolder As String
    Public g_objLog As clsLog

End Module
