' Collects a transfer between two accounts in a dialog. On load it fills both account lists and
' sets the date. Each account choice stores its index in objTrans and refills that side's category
' list. OK copies the chosen indexes and the entered text into objTrans and calls ProcOk. Only
' when ProcOk returns zero does it set ExeTranFlag and close; otherwise it shows ErrorMessage and
' stays open.
Imports KakeiboExLogic
Public Class frmTrans
    ''' <summary>
    ''' Replaced with a new instance on every Load, so anything set on it before the form loads is
    ''' lost.
    ''' </summary>
    Public objTrans As clsTrans

    Private Sub frmTrans_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        objTrans = New clsTrans
        'Initialize TrnFromKouza
        cmbTrnFromKouza.DropDownStyle = ComboBoxStyle.DropDownList
        cmbTrnFromKouza.Items.Clear()
        cmbTrnFromKouza.Items.AddRange(objTrans.TrnFromKouzaArray.ToArray)  'InPut Array of Kouza;
        ' frmMain opens this screen only when an account exists. Raises SelectedIndexChanged,
        ' which loads the category list.
        cmbTrnFromKouza.SelectedIndex = 0
        objTrans.TrnFromKouzaIndex = CShort(cmbTrnFromKouza.SelectedIndex)
        cmbTrnFromHimoku.DropDownStyle = ComboBoxStyle.DropDownList

        'Initialize TrnToKouza
        cmbTrnToKouza.DropDownStyle = ComboBoxStyle.DropDownList
        cmbTrnToKouza.Items.Clear()
        ' Both lists come from the same array, so an index means the same account on either side.
        cmbTrnToKouza.Items.AddRange(objTrans.TrnFromKouzaArray.ToArray)
        cmbTrnToKouza.SelectedIndex = 0
        objTrans.TrnToKouzaIndex = CShort(cmbTrnToKouza.SelectedIndex)
        cmbTrnToHimoku.DropDownStyle = ComboBoxStyle.DropDownList

        'Initialize TransDate
        dtpTransDate.Format = DateTimePickerFormat.Custom
        dtpTransDate.CustomFormat = "yyyy/MM/dd"
        ' Only the date part shows through the yyyy/MM/dd format, and OK reads Text, so this time
        ' of day never reaches objTrans.
        dtpTransDate.Value = New DateTime(Now.Year, Now.Month, Now.Day, 21, 5, 28, 724)
    End Sub

    Private Sub SetTrnFromHimokuItem()
        cmbTrnFromHimoku.Items.Clear()
        cmbTrnFromHimoku.Items.AddRange(objTrans.TrnFromHimokuArray.ToArray)
        ' Needs a non-empty category list; with none, setting index 0 throws.
        cmbTrnFromHimoku.SelectedIndex = 0
    End Sub

    Private Sub SetTrnToHimokuItem()
        cmbTrnToHimoku.Items.Clear()
        cmbTrnToHimoku.Items.AddRange(objTrans.TrnToHimokuArray.ToArray)
        cmbTrnToHimoku.SelectedIndex = 0
    End Sub

    Private Sub cmbTrnFromKouza_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTrnFromKouza.SelectedIndexChanged
        objTrans.TrnFromKouzaIndex = CShort(cmbTrnFromKouza.SelectedIndex)
        SetTrnFromHimokuItem()

    End Sub

    Private Sub cmbTrnToKouza_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTrnToKouza.SelectedIndexChanged
        objTrans.TrnToKouzaIndex = CShort(cmbTrnToKouza.SelectedIndex)
        SetTrnToHimokuItem()
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        objTrans.TrnFromHimokuIndex = CShort(Me.cmbTrnFromHimoku.SelectedIndex)
        objTrans.TrnToHimokuIndex = CShort(Me.cmbTrnToHimoku.SelectedIndex)
        ' Sends the displayed string in the custom format rather than the DateTime value.
        objTrans.TrnDate = dtpTransDate.Text
        objTrans.Kingaku = txtKingaku.Text

        objTrans.Tekiyou = txtTekiyou.Text
        ' A non-zero result keeps the dialog open with the user's inputs intact for correction.
        If objTrans.ProcOk <> 0 Then
            MsgBox(objTrans.ErrorMessage, MsgBoxStyle.Information, "振替")
            Return

        End If

        ' Set only after ProcOk succeeds; Cancel closes without touching it.
        objTrans.ExeTranFlag = True
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
