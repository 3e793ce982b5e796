Imports System.Windows.Forms.DataVisualization.Charting
Imports KakeiboExLogic

Module mdlGlobal

    ''' <summary>
    ''' Read once when the module initializes: the folder holding the executable.
    ''' </summary>
    Public g_strCurrentPath As String = Application.StartupPath
    Public g_strReceiptFolder As String
    Public g_objLog As clsLog

    ''' <summary>
    ''' Opens a file or folder with the desktop's program for it. Mono does not hand a document or
    ''' a folder to the desktop itself, so there xdg-open gets the path, with its backslashes
    ''' turned into slashes.
    ''' </summary>
    Public Sub OpenWithDesktop(ByVal p_strPath As String)
        If Type.GetType("Mono.Runtime") Is Nothing Then
            System.Diagnostics.Process.Start(p_strPath)
        Else
            System.Diagnostics.Process.Start("xdg-open", """" & p_strPath.Replace("\", "/") & """")
        End If
    End Sub

End Module
