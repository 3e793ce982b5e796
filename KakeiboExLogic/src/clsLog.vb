''' <summary>
''' ログ出力クラス
''' </summary>
Public Class clsLog

#Region "フィールド"
    Private strFilePathName As String

#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="strPFilePathName">ファイルフルパス</param>
    Public Sub New(ByVal strPFilePathName As String)
        strFilePathName = strPFilePathName
    End Sub
#End Region

#Region "プロパティ処理"
    ''' <summary>
    ''' FilePathNameプロパティ
    ''' </summary>
    ''' <remarks>ファイルフルパス</remarks>
    Public Property FilePathName() As String
        Get
            FilePathName = strFilePathName
        End Get
        Set(ByVal value As String)
            Me.strFilePathName = value
        End Set
    End Property

#End Region

#Region "ログ出力処理"
    ''' <summary>
    ''' ログ書き込み処理
    ''' </summary>
    ''' <param name="strModuleName">モジュール名</param>
    ''' <param name="strMesKind">メッセージ種別</param>
    ''' <param name="strMes">ログ出力メッセージ</param>
    Public Sub write(ByVal strModuleName As String, ByVal strMesKind As String, ByVal strMes As String)

        If g_blnLogWriteOn Then
            Try
                Dim objLogStream As New System.IO.StreamWriter(strFilePathName, True, System.Text.Encoding.GetEncoding("sjis"))
                objLogStream.Write(Now.ToString("yyyy/MM/dd HH:mm:ss") + "," + strModuleName + "," + strMesKind + "," + strMes + ControlChars.NewLine)

                objLogStream.Close()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ログ書き込みエラー")
            End Try

            ' Runs after every write, even a failed one, so the line that crosses the limit ends
            ' up in the backup.
            SwitchLog()
        End If

    End Sub


    ''' <summary>
    ''' ログファイル切り替え処理
    ''' </summary>
    ''' <remarks>
    ''' 1MB以上であればログファイルを切り替え
    ''' すでに旧ログファイル(.old)があればそれを削除してから切り替える
    ''' </remarks>
    Public Sub SwitchLog()

        Dim objFileInfo As New System.IO.FileInfo(strFilePathName)

        Dim strOldFileName As String = strFilePathName + ".old"

        ' Rotates only when the file exceeds 1048576 bytes (1024 * 1024), so a file of exactly 1
        ' MB stays. A log file that could not be created is not rotated.
        If objFileInfo.Exists AndAlso (objFileInfo.Length > 1024 * 1024) Then
            ' MoveTo fails when the target exists, so the previous backup is removed first and
            ' only one .old copy is kept.
            If System.IO.File.Exists(strOldFileName) Then
                System.IO.File.Delete(strOldFileName)
            End If

            objFileInfo.MoveTo(strOldFileName)
        End If

    End Sub
#End Region

End Class
