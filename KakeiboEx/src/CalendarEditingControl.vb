' Lets a DateTimePicker act as a DataGridView cell's editor by implementing
' IDataGridViewEditingControl. The grid reads and writes the edited value as a short date string,
' so the time of day is dropped. Each picker value change flags the control as changed and marks
' the grid's current cell dirty. The owning grid must therefore be assigned before Value is set.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Class CalendarEditingControl
    Inherits DateTimePicker
    Implements IDataGridViewEditingControl
    ''' <summary>
    ''' Used by OnValueChanged to notify the grid, so it must be non-null before any value change.
    ''' </summary>
    Private dataGridViewControl As DataGridView
    ''' <summary>
    ''' Set by OnValueChanged; it is cleared only through EditingControlValueChanged, which is set
    ''' from outside.
    ''' </summary>
    Private valueIsChanged As Boolean = False
    Private rowIndexNum As Integer

    Public Sub New()
        ' The short format matches the ToShortDateString text handed back to the grid.
        Me.Format = DateTimePickerFormat.Short
    End Sub

    '=== control property ============================================================================
    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Me.Value.ToShortDateString
        End Get
        Set(ByVal value As Object)
            Try
                ' CStr(Nothing) gives "", which DateTime.Parse rejects, so an empty or unreadable
                ' cell falls back to the current date and time.
                Me.Value = DateTime.Parse(CStr(value))
            Catch ex As Exception

                ' Setting Value here also raises OnValueChanged, so a fallback marks the cell
                ' dirty too.
                Me.Value = DateTime.Now

            End Try
        End Set
    End Property

    '=== Control event ============================================================================
    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Me.Value.ToShortDateString()
    End Function

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.CalendarForeColor = dataGridViewCellStyle.ForeColor
        Me.CalendarMonthBackground = dataGridViewCellStyle.BackColor
    End Sub

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndexNum
        End Get
        Set(ByVal value As Integer)
            rowIndexNum = value
        End Set
    End Property

    Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Let the DateTimePicker handle the keys listed.
        Select Case key And Keys.KeyCode
            ' The picker always keeps navigation keys, so arrows change date fields rather than
            ' moving between cells.
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.[Home], Keys.[End], Keys.PageDown, Keys.PageUp

                Return True
            Case Else
                ' Other keys stay with the picker only when the grid does not claim them, for
                ' example Tab when the grid wants it.
                Return Not dataGridViewWantsInputKey
        End Select
    End Function


    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' No preparation needs to be done.
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            dataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            valueIsChanged = value
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property


    Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
        ' Notify the DataGridView that the contents of the cell have changed.
        valueIsChanged = True
        ' Fails if the grid reference is still unset.
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnValueChanged(eventargs)
    End Sub

End Class
