''' <summary>
''' 金額欄の計算式（先頭の=を除いた部分）を計算する
''' 数字、小数点、+ - * /（*と/が優先）、括弧、空白、単項マイナスを扱う
''' </summary>
Public Class clsCalc

    ''' <summary>
    ''' Holds the computed value, which the constructor resets to 0 whenever an error was recorded,
    ''' so Result is never a partial value.
    ''' </summary>
    Private decResult As Decimal
    Private blnErrorFlag As Boolean
    Private strErrorMessage As String = ""

    Private strExpression As String
    ''' <summary>
    ''' Index of the next unread character in strExpression, shared by the three parse functions,
    ''' each of which advances it past what it consumes.
    ''' </summary>
    Private intPos As Integer

    ''' <summary>
    ''' 計算結果
    ''' </summary>
    Public ReadOnly Property Result() As Decimal
        Get
            Return decResult
        End Get
    End Property

    ''' <summary>
    ''' 計算できなかった時True
    ''' </summary>
    Public ReadOnly Property ErrorFlag() As Boolean
        Get
            Return blnErrorFlag
        End Get
    End Property

    ''' <summary>
    ''' エラーの内容（正常時は""）
    ''' </summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return strErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' 計算式を受け取ってすぐに計算する
    ''' </summary>
    ''' <param name="p_strExpression">計算式</param>
    Public Sub New(ByVal p_strExpression As String)

        ' Only ordinary spaces are removed, so "1 2" is read as 12, while a tab or full-width
        ' space reaches ParseFactor and is reported as an unusable character.
        strExpression = Replace(p_strExpression, " ", "")
        intPos = 0

        If strExpression = "" Then
            SetError("計算式が入力されていません。")
            Exit Sub
        End If

        Try
            decResult = ParseExpression()
            ' Characters left over mean parsing stopped early: "2)3" stops at ")" and gives the
            ' bracket message, while "2x" stops at "x" and gives the general one.
            If Not blnErrorFlag AndAlso intPos < strExpression.Length Then
                If strExpression.Chars(intPos) = ")" Then
                    SetError("括弧の対応が正しくありません。")
                Else
                    SetError("計算式が正しくありません。")
                End If
            End If
        Catch ex As DivideByZeroException
            SetError("0で割ることはできません。")
        Catch ex As OverflowException
            SetError("計算結果が大きすぎます。")
        End Try

        If blnErrorFlag Then decResult = 0

    End Sub

    ''' <summary>
    ''' エラーを設定する（最初のエラーを残す）
    ''' </summary>
    Private Sub SetError(ByVal p_strMessage As String)
        ' Later errors are ignored. For "(1+", the missing operand is reported first, so the
        ' unclosed bracket that ParseFactor detects afterwards is not reported.
        If Not blnErrorFlag Then
            blnErrorFlag = True
            strErrorMessage = p_strMessage
        End If
    End Sub

    ''' <summary>
    ''' 式 = 項 { (+|-) 項 }
    ''' </summary>
    Private Function ParseExpression() As Decimal
        Dim decValue As Decimal = ParseTerm()

        ' The loop is left-associative: "10-2-3" gives (10-2)-3 = 5.
        Do While Not blnErrorFlag AndAlso intPos < strExpression.Length
            Select Case strExpression.Chars(intPos)
                Case "+"c
                    intPos += 1
                    decValue += ParseTerm()
                Case "-"c
                    intPos += 1
                    decValue -= ParseTerm()
                Case Else
                    Exit Do
            End Select
        Loop

        Return decValue
    End Function

    ''' <summary>
    ''' 項 = 因子 { (*|/) 因子 }
    ''' </summary>
    Private Function ParseTerm() As Decimal
        ' The whole product is consumed before returning, so "2+3*4" adds 12 to 2 and gives 14.
        Dim decValue As Decimal = ParseFactor()

        Do While Not blnErrorFlag AndAlso intPos < strExpression.Length
            Select Case strExpression.Chars(intPos)
                Case "*"c
                    intPos += 1
                    decValue *= ParseFactor()
                Case "/"c
                    intPos += 1
                    decValue /= ParseFactor()
                Case Else
                    Exit Do
            End Select
        Loop

        Return decValue
    End Function

    ''' <summary>
    ''' 因子 = -因子 | ( 式 ) | 数値
    ''' </summary>
    Private Function ParseFactor() As Decimal
        ' Returns 0 without consuming anything, so the callers' loops stop on their blnErrorFlag
        ' test.
        If blnErrorFlag Then Return 0

        If intPos >= strExpression.Length Then
            SetError("計算式が正しくありません。")
            Return 0
        End If

        Dim chrCurrent As Char = strExpression.Chars(intPos)

        ' Unary minus binds tighter than * and /, so "2*-3" gives -6 and "--5" gives 5.
        If chrCurrent = "-"c Then
            intPos += 1
            Return -ParseFactor()
        ElseIf chrCurrent = "("c Then
            intPos += 1
            Dim decValue As Decimal = ParseExpression()
            If intPos < strExpression.Length AndAlso strExpression.Chars(intPos) = ")"c Then
                intPos += 1
            Else
                SetError("括弧の対応が正しくありません。")
            End If
            Return decValue
        ElseIf Char.IsDigit(chrCurrent) OrElse chrCurrent = "."c Then
            Dim intStart As Integer = intPos
            ' Digits and dots are taken greedily, so "1.2.3" or "." forms one token that fails to
            ' parse below.
            Do While intPos < strExpression.Length AndAlso (Char.IsDigit(strExpression.Chars(intPos)) OrElse strExpression.Chars(intPos) = "."c)
                intPos += 1
            Loop
            Dim decValue As Decimal
            ' Only ASCII digits and a "." decimal point are accepted, whatever the locale. A
            ' 30-digit number fails here with the number message, not the overflow one.
            ' Char.IsDigit lets full-width digits into the token, and they fail here too.
            If Not Decimal.TryParse(strExpression.Substring(intStart, intPos - intStart), Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, decValue) Then
                SetError("数値が正しくありません。")
            End If
            Return decValue
        Else
            ' Reached for any character that cannot start a factor, such as "," or a letter.
            SetError("計算式に使えない文字「" & chrCurrent & "」があります。")
            Return 0
        End If
    End Function

End Class
