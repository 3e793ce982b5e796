''' <summary>
''' 日付を入力する列（セルのテンプレートがCalendarCell）
''' </summary>
Public Class CalendarColumn
    Inherits DataGridViewColumn

    Public Sub New()
        ' Each cell the grid adds to this column is cloned from this CalendarCell template.
        MyBase.New(New CalendarCell())
    End Sub

End Class
