' Form that adds a new rule row to InstAllForm.ListView2 or edits its selected row, choosing the
' mode from the caption "New Rule" or "Edit Rule". On its first activation it fills the fields,
' records their starting texts and disables OK. Each change handler then compares the current text
' with that record, colours the control red when they differ and calls SetcmdOK. OK writes the
' header, action and target into the row's sub-items, closes the form, hands the list to
' SaveSettings and RestoreSettings, and then reselects the row by its index.
Imports System.Text.RegularExpressions
Public Class frmAddEdit
    ''' <summary>
    ''' Per-field change flags, all reset on first activation; the header, action and target
    ''' handlers set 1, 3 and 4.
    ''' </summary>
    Public blnChanged1 As Boolean
    Public blnChanged2 As Boolean
    Public blnChanged3 As Boolean
    Public blnChanged4 As Boolean
    Public blnChanged5 As Boolean
    ''' <summary>
    ''' Starting texts captured at the end of the first activation, used as the baseline by the
    ''' change handlers.
    ''' </summary>
    Public sComboSMTPheaders As String
    Public stxtValue As String
    Public sComboSCL1 As String
    Public sComboSCL2 As String
    Public sComboAction As String
    Public sComboTargets As String
    Public stxtEmailAddresses As String
    ''' <summary>
    ''' Guards the Activated setup so it runs once per showing; FormClosed clears it.
    ''' </summary>
    Public blnNotFirstTime As Boolean

    Private Sub frmAddEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Runs on the first activation of each showing, not when the user comes back to the form, and
    ''' picks New or Edit mode from the form caption. blnRealClick is off while the fields are
    ''' filled in code, so those changes don't count as user edits.
    ''' </summary>
    Private Sub frmAddEdit_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If blnNotFirstTime Then Exit Sub
        blnNotFirstTime = True
        blnRealClick = False
        If Me.Text = "New Rule" Then
            ' New mode defaults to the first list item, so the header and target combos must hold
            ' at least one item or Items.Item(0) throws.
            ComboSMTPHeaders.Text = ComboSMTPHeaders.Items.Item(0).ToString
            ComboAction.SelectedIndex = 0

            ComboTargets.Text = ComboTargets.Items.Item(0).ToString
            txtPrevURL.Text = ""
        ElseIf Me.Text = "Edit Rule" Then
            FillOutTheForm()
        End If
        ' Flags and colours are reset after filling, so the form opens with nothing marked as
        ' changed.
        blnExit = False
        blnChanged1 = False
        blnChanged2 = False
        blnChanged3 = False
        blnChanged4 = False
        blnChanged5 = False
        ComboSMTPHeaders.ForeColor = Color.Black
        ComboAction.ForeColor = Color.Black
        ComboTargets.ForeColor = Color.Black

        cmdOK.Enabled = False

        ' Captured after FillOutTheForm, so in Edit mode changes are measured against the loaded
        ' rule rather than the defaults.
        sComboSMTPheaders = ComboSMTPHeaders.Text
        sComboAction = ComboAction.Text
        sComboTargets = ComboTargets.Text
        ShowHide()
        blnRealClick = True
    End Sub

    Private Sub frmAddEdit_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        blnExit = True
    End Sub

    Private Sub frmAddEdit_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The next showing sets the fields up again.
        blnNotFirstTime = False
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim i As Integer
        Dim lvi As New ListViewItem
        Dim lvs As New ListViewItem.ListViewSubItem
        Dim sItemText As String
        Dim sItemSubTextAction As String
        Dim sItemSubTextCondition As String
        Dim sItemSubTextTargets As String
        Dim lvItem As ListViewItem

        ' -1 means there is no row to reselect; it stays -1 in Edit mode when no row is selected.
        i = -1
        sItemSubTextCondition = txtPrevURL.Text
        sItemSubTextTargets = Trim(ComboTargets.Text)
        sItemSubTextAction = Trim(ComboAction.Text)
        sItemText = Trim(ComboSMTPHeaders.Text)

        ' Header and action are always required, but a target only when the action is "convert
        ' to"; a "delete" action with a blank target passes this check.
        If sItemText = "" Or sItemSubTextAction = "" Or (sItemSubTextTargets = "" And sItemSubTextAction = "convert to") Then
            MsgBox(" Please populate all fields")
            Exit Sub
        End If

        If sItemSubTextAction = "delete" Then
            ' Delete rules store the literal "<NULL>" in the target column instead of the hidden
            ' combo's text.
            sItemSubTextTargets = "<NULL>"
        End If

        If Me.Text = "New Rule" Then
            ' The row's own text is its ordinal, e.g. with 4 rows the new one shows "5"; sub-items
            ' 1 to 3 are header, action and target, the same columns the edit branch writes.
            lvi = InstAllForm.ListView2.Items.Add(InstAllForm.ListView2.Items.Count + 1)
            i = lvi.Index
            lvi.SubItems.Add(sItemText)
            lvi.SubItems.Add(sItemSubTextAction)

            lvi.SubItems.Add(sItemSubTextTargets)
            lvi = Nothing
        Else
            'Check if an Item is selected 
            If InstAllForm.ListView2.SelectedItems.Count > 0 Then

                With InstAllForm.ListView2.SelectedItems(0)
                    lvItem = InstAllForm.ListView2.SelectedItems(0)

                    'Changing ListViewItem lvItem Sub Items property
                    lvItem.SubItems(1).Text = sItemText 'name
                    ' Writes into SubItems(1) to (3) of the first selected row, so that row must
                    ' already have those three sub-items.
                    lvItem.SubItems(2).Text = Trim(ComboAction.Text)
                    lvItem.SubItems(3).Text = sItemSubTextTargets
                    i = lvItem.Index
                    lvItem = Nothing
                End With
            End If
        End If

        ' Reselection below uses the saved index, so it relies on the list still holding a row at
        ' position i after RestoreSettings; otherwise the Items indexer throws.
        Me.Close()
        SaveSettings(InstAllForm.ListView2)
        RestoreSettings(InstAllForm.ListView2)

        If i > -1 Then
            InstAllForm.ListView2.Items(i).Selected = True
            InstAllForm.ListView2.Items(i).EnsureVisible()
            InstAllForm.btnEnable()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Sub ShowHide()
        On Error Resume Next
        ' For "delete" the target label and combo are hidden, because that action needs no target.
        If ComboAction.Text = "delete" Then
            Me.Label3.Visible = False
            Me.ComboTargets.Visible = False
            Exit Sub
        End If
        Me.Label3.Visible = True
        Me.ComboTargets.Visible = True
    End Sub
    ''' <summary>
    ''' OK is enabled only when both the original class and the target text are non-blank; a
    ''' "delete" rule needs no target.
    ''' </summary>
    Sub SetcmdOK()
        Dim blnChanged As Boolean
        Dim blnNotBlankName As Boolean
        Dim blnNotBlankTarget As Boolean

        blnChanged = blnChanged1 Or blnChanged2 Or blnChanged3 Or blnChanged4 Or blnChanged5
        blnNotBlankName = (Not (Trim$(ComboSMTPHeaders.Text) = ""))
        ' "delete" is matched case-sensitively here, unlike the case-insensitive StrComp checks in
        ' the change handlers.
        blnNotBlankTarget = (Not (Trim$(ComboTargets.Text) = "")) Or ComboAction.Text = "delete"

        If blnNotBlankName And blnNotBlankTarget Then
            cmdOK.Enabled = True
        Else
            cmdOK.Enabled = False
        End If

    End Sub
    Private Function IsValidEmail(ByVal email As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(email, "^\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*$")
    End Function
    Private Sub ComboSMTPHeaders_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSMTPHeaders.TextChanged
        If blnRealClick Then
            ' Runs on every keystroke; CompareMethod.Text ignores case, so changing "From" to
            ' "from" counts as unchanged and turns the text black again.
            blnChanged1 = (StrComp(ComboSMTPHeaders.Text, sComboSMTPheaders, CompareMethod.Text) <> 0)
            If blnChanged1 Then
                ComboSMTPHeaders.ForeColor = Color.Red
            Else
                ComboSMTPHeaders.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If
    End Sub


    Private Sub ComboAction_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboAction.SelectedIndexChanged
        If blnRealClick Then
            ' Visibility is updated first, so the target combo appears or hides as soon as the
            ' action changes.
            ShowHide()
            blnChanged3 = (StrComp(ComboAction.Text, sComboAction, CompareMethod.Text) <> 0)
            If blnChanged3 Then
                ComboAction.ForeColor = Color.Red
            Else
                ComboAction.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If
    End Sub

    Private Sub ComboTargets_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboTargets.TextChanged
        On Error Resume Next
        If blnRealClick Then
            ' A target typed back to its starting text clears the flag and the red colour, but
            ' SetcmdOK still decides OK from blank checks alone.
            blnChanged4 = (StrComp(ComboTargets.Text, sComboTargets, CompareMethod.Text) <> 0)
            If blnChanged4 Then
                ComboTargets.ForeColor = Color.Red
            Else
                ComboTargets.ForeColor = Color.Black
            End If
            SetcmdOK()
        End If
    End Sub

    Private Sub Option2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SetcmdOK()
    End Sub

    Private Sub Option1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SetcmdOK()
    End Sub

    Private Sub TextBox5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TextBox6_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TextBox10_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox10.TextChanged

    End Sub
End Class
