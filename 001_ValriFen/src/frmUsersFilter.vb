''' <summary>
''' A dialog that edits the shared user filter settings kept in stUsersFilter. On load it fills the
''' access level and department combos from gdtAL and gdtDepartments, then copies every stored
''' setting into its controls. Apply compares each group of controls with the stored values, writes
''' back only the groups that differ and sets isChanged, which is never cleared here, so the caller
''' can see that something changed. The CheckedChanged handlers keep each input enabled only while
''' its checkbox is checked.
''' </summary>
Public Class frmUsersFilter

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(CObj(components), 7, Me.Name)

        ' The checkbox captions are copied from the labels on frmUsers, so both forms use the same
        ' wording; referencing frmUsers uses the VB default form instance.
        With frmUsers
            Me.chkAccessLevel.Text = .lblAL.Text
            Me.chkDepartment.Text = .lblDepartment.Text
            Me.chkName.Text = .lblUserName.Text
        End With

    End Sub

    Private Sub frmUsersFilter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'popunjavanje comboboxova

        'popunjavanje comboboxa Access Level
        For Each rowAL As DataRow In gdtAL.Rows
            ' Only the Name column is listed; Apply later maps the chosen name back to RedBr,
            ' taking the first row that matches if names repeat.
            Me.cbAL.Items.Add(rowAL("Name").ToString)
        Next
        Me.chkAccessLevel.Checked = stUsersFilter.blnAccessLevel
        ' Text is set after the items are added so that a stored name matching an item shows as
        ' selected.
        Me.cbAL.Text = stUsersFilter.strAccessLevelName
        'populate Comboboxa Departments
        For Each rowDpartment As DataRow In gdtDepartments.Rows
            Me.cbDepartment.Items.Add(rowDpartment("Name").ToString)
        Next
        Me.chkDepartment.Checked = stUsersFilter.blnDepartment
        Me.cbDepartment.Text = stUsersFilter.strDepartmentName


        Me.rbStartAfter.Checked = stUsersFilter.blnValidityStartAfter
        ' Both radio buttons are driven by one stored boolean, so exactly one of them ends up
        ' checked.
        Me.rbStartBefore.Checked = Not stUsersFilter.blnValidityStartAfter
        Me.dtpValidStart.Value = stUsersFilter.dateValidStartDate
        Me.chkValid.Checked = stUsersFilter.blnValidityStartFilter
        ' The panel state is set directly because CheckedChanged does not fire when the stored
        ' value equals the checkbox's current state.
        Me.panelStart.Enabled = Me.chkValid.Checked

        Me.rbEndAfter.Checked = stUsersFilter.blnValidityEndAfter
        Me.rbEndBefore.Checked = Not stUsersFilter.blnValidityEndAfter
        Me.dtpValidEnd.Value = stUsersFilter.dateValidityEndDate
        Me.chkExpire.Checked = stUsersFilter.blnValidityEndFilter
        Me.panelExpire.Enabled = Me.chkExpire.Checked

        Me.chkName.Checked = stUsersFilter.blnUserName
        Me.txtName.Text = stUsersFilter.strUserName
        Me.txtName.Enabled = Me.chkName.Checked
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

        'punjenje strukture podacima po zadanim uvjetima filtera
        If Me.chkAccessLevel.Checked <> stUsersFilter.blnAccessLevel Or cbAL.Text <> stUsersFilter.strAccessLevelName Then
            stUsersFilter.isChanged = True
            stUsersFilter.blnAccessLevel = Me.chkAccessLevel.Checked
            stUsersFilter.strAccessLevelName = cbAL.Text
            ' Reset to 0 first: if no row has this name, First throws and the empty Catch leaves
            ' the id at 0.
            stUsersFilter.intAccessLevel = 0
            Try
                ' Single quotes are doubled for the Select expression, so O'Brien becomes
                ' 'O''Brien' and still matches.
                stUsersFilter.intAccessLevel = CInt(gdtAL.Select("Name = '" & cbAL.Text.Replace("'", "''") & "'").First.Item("RedBr"))
            Catch ex As Exception
            End Try
        End If

        If Me.chkDepartment.Checked <> stUsersFilter.blnDepartment Or cbDepartment.Text <> stUsersFilter.strDepartmentName Then
            stUsersFilter.isChanged = True
            stUsersFilter.blnDepartment = Me.chkDepartment.Checked
            stUsersFilter.strDepartmentName = cbDepartment.Text
            stUsersFilter.intDepartment = 0
            Try
                stUsersFilter.intDepartment = CInt(gdtDepartments.Select("Name = '" & cbDepartment.Text.Replace("'", "''") & "'").First.Item("RedBr"))
            Catch ex As Exception
            End Try
        End If

        'Validity Start filter
        If Me.chkValid.Checked <> stUsersFilter.blnValidityStartFilter OrElse Me.rbStartAfter.Checked <> stUsersFilter.blnValidityStartAfter OrElse Me.dtpValidStart.Value <> stUsersFilter.dateValidStartDate Then
            stUsersFilter.isChanged = True
            stUsersFilter.blnValidityStartFilter = Me.chkValid.Checked
            stUsersFilter.blnValidityStartAfter = Me.rbStartAfter.Checked
            stUsersFilter.dateValidStartDate = Me.dtpValidStart.Value
        End If

        'Validity End filter
        If Me.chkExpire.Checked <> stUsersFilter.blnValidityEndFilter OrElse Me.rbEndAfter.Checked <> stUsersFilter.blnValidityEndAfter OrElse Me.dtpValidEnd.Value <> stUsersFilter.dateValidityEndDate Then
            stUsersFilter.isChanged = True
            stUsersFilter.blnValidityEndFilter = Me.chkExpire.Checked
            stUsersFilter.blnValidityEndAfter = Me.rbEndAfter.Checked
            stUsersFilter.dateValidityEndDate = Me.dtpValidEnd.Value
        End If

        'username filter
        If Me.chkName.Checked <> stUsersFilter.blnUserName OrElse Me.txtName.Text <> stUsersFilter.strUserName Then
            stUsersFilter.isChanged = True
            stUsersFilter.blnUserName = Me.chkName.Checked
            stUsersFilter.strUserName = Me.txtName.Text
        End If

        ' Closing does not set a DialogResult; the caller learns about changes only through
        ' isChanged.
        Me.Close()
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' Only checkboxes placed directly on the form are reached; each uncheck raises
        ' CheckedChanged, which disables the related input. Nothing is stored until Apply.
        For Each chk As CheckBox In Me.Controls.OfType(Of CheckBox)()
            chk.Checked = False
        Next
    End Sub

    Private Sub chkAccessLevel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAccessLevel.CheckedChanged
        Me.cbAL.Enabled = Me.chkAccessLevel.Checked
    End Sub

    Private Sub chkDepartment_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDepartment.CheckedChanged
        Me.cbDepartment.Enabled = Me.chkDepartment.Checked
    End Sub

    Private Sub chkWorkgroup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWorkgroup.CheckedChanged
        Me.cbWorkgroup.Enabled = Me.chkWorkgroup.Checked
    End Sub

    Private Sub chkValid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkValid.CheckedChanged
        ' Disabling the panel also disables the radio buttons and date picker inside it.
        Me.panelStart.Enabled = Me.chkValid.Checked
    End Sub

    Private Sub chkExpire_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkExpire.CheckedChanged
        Me.panelExpire.Enabled = Me.chkExpire.Checked
    End Sub

    Private Sub chkName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkName.CheckedChanged
        Me.txtName.Enabled = Me.chkName.Checked
    End Sub
End Class
