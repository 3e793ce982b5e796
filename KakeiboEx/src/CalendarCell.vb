Imports System
Imports System.Windows.Forms

''' <summary>
''' Text cell whose editing control is a date picker; EditType and ValueType below tie it to
''' CalendarEditingControl and DateTime.
''' </summary>
Public Class CalendarCell
    Inherits DataGridViewTextBoxCell

    Public Sub New()
    End Sub


    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' The text box cell's own setup is not called: under Mono it replaces the grid's editing
        ' control with a text box. The picker is tied to the grid before its value is set, because
        ' a value change notifies the grid.
        Dim ctl As CalendarEditingControl = Me.DataGridView.EditingControl
        ctl.EditingControlDataGridView = Me.DataGridView

        ' A missing, DBNull or blank value opens the picker at the current date and time; the
        ' latter two also write it back as "yyyy/MM/dd" text, so the cell is no longer empty.
        If Me.Value Is Nothing Then
            '新規行の場合(デベロッパの上部の場合)
            ctl.Value = DefaultNewRowValue
        ElseIf IsDBNull(Me.Value) Then
            'REM データモデル係がDBNullを返してきた
            ctl.Value = DefaultNewRowValue
            Me.Value = ctl.Value.ToString("yyyy/MM/dd")
        ElseIf Me.Value = "" Then
            '上部（カレント行以外）セル上でキーを押した場合にカラム追加される。データがブランクとなっている。
            ctl.Value = DefaultNewRowValue
            Me.Value = ctl.Value.ToString("yyyy/MM/dd")
        Else
            '既存のデータセットの場合
            ctl.Value = CDate(Me.Value)
        End If
    End Sub 'InitializeEditingControl


    Public Overrides ReadOnly Property EditType() As Type
        Get
            ' Return the type of the editing control that CalendarCell uses.
            Return GetType(CalendarEditingControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' Return the type of the value that CalendarCell contains.
            Return GetType(DateTime)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' Use the current date and time as the default value.
            Return DateTime.Now
        End Get
    End Property

End Class
