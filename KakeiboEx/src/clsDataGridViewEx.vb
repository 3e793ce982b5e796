Imports System.Windows.Forms

''' <summary>
''' Grid where Enter moves right like Tab until the last column.
''' </summary>
Public Class clsDataGridViewEx
    Inherits DataGridView

    ' Mono's DataGridView raises no RowValidating or RowValidated, raises CellValidated before it
    ' commits the edited value, and takes IsCurrentRowDirty from the current cell only. Under Mono
    ' this grid raises the row events when the user or the code moves to another row (not when
    ' Mono moves the current cell while the bound list changes) and CellValidated after the
    ' commit, and keeps the row's dirty state, as the screens' handlers expect.
    Private ReadOnly blnMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
    Private blnRowDirty As Boolean
    Private objPendingValidated As DataGridViewCellEventArgs
    Private blnUserMove As Boolean
    Private blnValidating As Boolean

    Public Shadows Property CurrentCell() As DataGridViewCell
        Get
            Return MyBase.CurrentCell
        End Get
        Set(ByVal value As DataGridViewCell)
            blnUserMove = True
            Try
                MyBase.CurrentCell = value
            Finally
                blnUserMove = False
            End Try
        End Set
    End Property

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        blnUserMove = True
        Try
            MyBase.OnMouseDown(e)
        Finally
            blnUserMove = False
        End Try
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Mono opens no cell's own context menu, such as the row-header menu.
        Dim objHit = HitTest(e.X, e.Y)
        If blnMono AndAlso e.Button = MouseButtons.Right AndAlso objHit.RowIndex >= 0 Then
            Dim objCell As DataGridViewCell = If(objHit.ColumnIndex < 0, Rows(objHit.RowIndex).HeaderCell, Me(objHit.ColumnIndex, objHit.RowIndex))
            If objCell.ContextMenuStrip IsNot Nothing Then objCell.ContextMenuStrip.Show(Me, e.Location)
        End If
    End Sub

    Public Shadows ReadOnly Property IsCurrentCellDirty() As Boolean
        Get
            Return MyBase.IsCurrentCellDirty OrElse (blnMono AndAlso IsCurrentCellInEditMode AndAlso TypeOf EditingControl Is IDataGridViewEditingControl AndAlso
                CStr(CType(EditingControl, IDataGridViewEditingControl).GetEditingControlFormattedValue(DataGridViewDataErrorContexts.Formatting)) <> CStr(CurrentCell.FormattedValue))
        End Get
    End Property

    Public Shadows ReadOnly Property IsCurrentRowDirty() As Boolean
        Get
            Return If(blnMono, blnRowDirty OrElse IsCurrentCellDirty, MyBase.IsCurrentRowDirty)
        End Get
    End Property

    Protected Overrides Sub OnCellValidated(ByVal e As DataGridViewCellEventArgs)
        If blnMono AndAlso IsCurrentCellInEditMode Then
            objPendingValidated = e
        Else
            MyBase.OnCellValidated(e)
        End If
    End Sub

    Protected Overrides Sub OnCellValidating(ByVal e As DataGridViewCellValidatingEventArgs)
        ' Mono commits after this event and reports every commit as a change, so the row counts as
        ' changed only when the edited text differs here and the handlers accept it.
        Dim blnCellDirty As Boolean = blnMono AndAlso IsCurrentCellDirty
        MyBase.OnCellValidating(e)
        If blnCellDirty AndAlso Not e.Cancel Then
            blnRowDirty = True
        End If
    End Sub

    Public Overrides Function BeginEdit(ByVal selectAll As Boolean) As Boolean
        ' As on .NET the editing control takes the focus, also when the edit is begun by a button
        ' (新規), so the user's keys, Esc among them, reach the cell.
        Dim blnResult As Boolean = MyBase.BeginEdit(selectAll)
        If blnMono AndAlso blnResult AndAlso EditingControl IsNot Nothing Then EditingControl.Focus()
        Return blnResult
    End Function

    Protected Overrides Sub OnCellValueChanged(ByVal e As DataGridViewCellEventArgs)
        MyBase.OnCellValueChanged(e)
        If blnMono AndAlso IsCurrentCellInEditMode AndAlso e.RowIndex = CurrentCell.RowIndex Then
            RaisePendingValidated()
        End If
    End Sub

    Protected Overrides Sub OnCellEndEdit(ByVal e As DataGridViewCellEventArgs)
        RaisePendingValidated()
        MyBase.OnCellEndEdit(e)
    End Sub

    Private Sub RaisePendingValidated()
        If objPendingValidated IsNot Nothing Then
            Dim objArgs = objPendingValidated
            objPendingValidated = Nothing
            MyBase.OnCellValidated(objArgs)
        End If
    End Sub

    Protected Overrides Function SetCurrentCellAddressCore(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal setAnchorCellAddress As Boolean, ByVal validateCurrentCell As Boolean, ByVal throughMouseClick As Boolean) As Boolean
        Dim blnValidate As Boolean = blnUserMove
        blnUserMove = False
        ' A move made by Mono itself follows a change of the bound list: the edit would be written
        ' to whichever row now holds the old position, so it is dropped.
        If blnMono AndAlso Not blnValidate AndAlso IsCurrentCellInEditMode Then
            CancelEdit()
        End If
        If blnMono AndAlso blnValidate AndAlso CurrentCell IsNot Nothing AndAlso rowIndex <> CurrentCell.RowIndex AndAlso Not ValidateCurrentRow() Then
            Return False
        End If
        Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
    End Function

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        If blnMono AndAlso CurrentCell IsNot Nothing AndAlso Not ValidateCurrentRow() Then
            e.Cancel = True
        End If
        MyBase.OnValidating(e)
    End Sub

    ''' <summary>
    ''' Mono only: ends the cell edit, then raises RowValidating and, unless cancelled, RowValidated.
    ''' </summary>
    Private Function ValidateCurrentRow() As Boolean
        If blnValidating Then
            Return True
        End If
        blnValidating = True
        Try
            If IsCurrentCellInEditMode AndAlso Not EndEdit() Then
                Return False
            End If
            ' As in .NET the bound row stays in its edit while it is validated, so changes made by
            ' the handlers reach the list (its filter and sort) only when the row is left.
            Dim objRowView = TryCast(CurrentRow.DataBoundItem, DataRowView)
            If objRowView IsNot Nothing Then objRowView.BeginEdit()
            Try
                Dim objArgs As New DataGridViewCellCancelEventArgs(CurrentCell.ColumnIndex, CurrentCell.RowIndex)
                OnRowValidating(objArgs)
                If objArgs.Cancel Then
                    ' As on .NET a refused row keeps the keyboard focus in the grid, so Esc reaches
                    ' it, whether the row was left for a button, another row or no cell.
                    Focus()
                    Return False
                End If
                OnRowValidated(New DataGridViewCellEventArgs(objArgs.ColumnIndex, objArgs.RowIndex))
                blnRowDirty = False
                Return True
            Finally
                If objRowView IsNot Nothing Then objRowView.EndEdit()
            End Try
        Finally
            blnValidating = False
        End Try
    End Function

    <System.Security.Permissions.UIPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Window:=System.Security.Permissions.UIPermissionWindow.AllWindows)> _
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Esc outside a cell edit drops the row's changes, as the row edit is cancelled.
        If blnMono AndAlso keyData = Keys.Escape AndAlso Not IsCurrentCellInEditMode Then
            blnRowDirty = False
        End If
        If blnMono AndAlso Not blnUserMove Then
            Return ProcessUserKey(Function() ProcessDialogKey(keyData))
        End If
        ' In the last column Enter keeps its default handling; modifiers are masked off, so Enter
        ' with Shift or Ctrl counts too.
        If Me.CurrentCell IsNot Nothing AndAlso _
           ((keyData And Keys.KeyCode) = Keys.Enter And Me.CurrentCell.ColumnIndex < ColumnCount - 1) Then
            Return Me.ProcessTabKey(keyData)
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, _
                                                              Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Function ProcessDataGridViewKey(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        If blnMono AndAlso Not blnUserMove Then
            Return ProcessUserKey(Function() ProcessDataGridViewKey(e))
        End If
        ' Same rule for Enter arriving as a grid key event rather than as a dialog key.
        If Me.CurrentCell IsNot Nothing AndAlso _
           (e.KeyCode = Keys.Enter And Me.CurrentCell.ColumnIndex < ColumnCount - 1) Then
            Return Me.ProcessTabKey(e.KeyCode)
        Else
            Return MyBase.ProcessDataGridViewKey(e)
        End If
    End Function

    ''' <summary>
    ''' Mono only: keys move the current cell as the user does, so the key is processed again with
    ''' the flag set. A key that ends the cell edit, such as Esc, drops Mono's editing control with
    ''' the focus in it, whether it reached the grid as a dialog key (pressed in the editing control)
    ''' or as a grid key; as on .NET the grid takes the focus back, so leaving the grid for a button
    ''' still validates the row before the button's click.
    ''' </summary>
    Private Function ProcessUserKey(ByVal p_process As Func(Of Boolean)) As Boolean
        blnUserMove = True
        Dim blnEditing As Boolean = IsCurrentCellInEditMode
        Try
            Return p_process()
        Finally
            blnUserMove = False
            If blnEditing AndAlso Not IsCurrentCellInEditMode Then Focus()
        End Try
    End Function

    ''' <summary>
    ''' DataGridViewのキー操作設定メソッド
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub clsDataGridViewEx_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim col As Short = CurrentCellAddress.X
        Dim row As Integer = CurrentCellAddress.Y
        Dim data As String

        'Deleteキー押下
        If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            ' The blank is written inside an edit cycle so it is committed; a blank CalendarCell
            ' is refilled with the current date on its next edit. Mono's EndEdit commits the
            ' editing control's text, so there the text box is blanked, as the user's typing does.
            If CurrentCell IsNot Nothing AndAlso Not CurrentCell.ReadOnly Then
                BeginEdit(False)
                If blnMono AndAlso TypeOf EditingControl Is TextBox Then
                    EditingControl.Text = ""
                Else
                    Me(col, row).Value = ""
                End If
                EndEdit()

            End If
            'ctrl+V押下
        ElseIf e.KeyCode = Keys.V And e.Control AndAlso CurrentCell IsNot Nothing Then
            If TypeOf Columns.Item(col) Is DataGridViewTextBoxColumn Then
                'now the column is textBox without background color.
                If CurrentCell IsNot Nothing AndAlso Not CurrentCell.ReadOnly() Then
                    data = Clipboard.GetText()
                    If Not String.IsNullOrEmpty(data) Then
                        'replace line feed
                        data = data.Replace(vbCrLf, vbLf)
                        data = data.Replace(vbCr, vbLf)
                        'cut trailing LF because many people do not want trailing LF.
                        data = data.TrimEnd(vbLf.ToCharArray())

                        BeginEdit(False)
                        CurrentCell.Value = data
                        ' Clearing the current cell forces the grid out of edit mode; col and row
                        ' restore the selection afterwards.
                        CurrentCell = Nothing
                        EndEdit()
                        CurrentCell = Me(col, row) 'reset the cursor position
                    End If
                End If
            End If
        End If
    End Sub

End Class
