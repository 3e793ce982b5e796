Imports KakeiboExLogic

''' <summary>
''' 金額欄の計算式
''' </summary>
Public Class CalcTest

    <Theory>
    <InlineData("1+2*3", 7)>
    <InlineData("(1+2)*3", 9)>
    <InlineData(" -2 * (3 - 10) / 4", 3.5)>
    Public Sub ComputesWithPrecedenceAndParentheses(ByVal p_strExpression As String, ByVal p_dblExpected As Double)
        ' The expression is evaluated when the object is built, and the outcome is read only
        ' through ErrorFlag, ErrorMessage and Result.
        Dim objCalc As New clsCalc(p_strExpression)
        Assert.False(objCalc.ErrorFlag)
        Assert.Equal("", objCalc.ErrorMessage)
        ' Result is a Decimal, so the Double case value is converted before comparing. The third
        ' case works out as -2*(3-10)/4 = 14/4 = 3.5, and the leading space is ignored.
        Assert.Equal(CDec(p_dblExpected), objCalc.Result)
    End Sub

    ''' <summary>
    ''' The cases are empty input, a dangling operator, a parenthesis left open or closed alone,
    ''' division by zero, a stray letter and a second decimal point. Each must set the flag and a
    ''' message rather than throw.
    ''' </summary>
    <Theory>
    <InlineData("")>
    <InlineData("1+")>
    <InlineData("(1+2")>
    <InlineData("1+2)")>
    <InlineData("1/0")>
    <InlineData("1a")>
    <InlineData("1.2.3")>
    Public Sub ReportsErrorWithoutThrowing(ByVal p_strExpression As String)
        Dim objCalc As New clsCalc(p_strExpression)
        Assert.True(objCalc.ErrorFlag)
        Assert.NotEqual("", objCalc.ErrorMessage)
    End Sub

End Class
