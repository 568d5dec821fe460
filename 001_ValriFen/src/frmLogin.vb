''' <summary>
''' Login dialog that collects an operator name and password. OK rejects an empty field by moving
''' focus to the first one that is empty. Otherwise it copies both values into the globals
''' gstrLoginName and gstrLoginPassword and closes with DialogResult.OK for the caller of
''' ShowDialog. Pressing Enter moves from the name box to the password box, and Enter in the
''' password box runs OK.
''' </summary>
Public Class frmLogin

    Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK.Click
        ' Any runtime error in this handler skips to the next statement, so a failed line does not
        ' stop the dialog from closing.
        On Error Resume Next
        If (txtOperator.Text = "") Then
            Me.ActiveControl = txtOperator
        ElseIf (txtPassword.Text = "") Then
            Me.ActiveControl = txtPassword
        Else
            gstrLoginName = txtOperator.Text
            gstrLoginPassword = txtPassword.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error Resume Next
        txtPassword.Text = ""
        txtOperator.Text = ""
        Me.ActiveControl = txtOperator
    End Sub

    Private Sub txtOperator_KeyUp(sender As Object, e As KeyEventArgs) Handles txtOperator.KeyUp
        If (e.KeyCode = Keys.Enter) Then
            Me.ActiveControl = txtPassword
        End If
    End Sub
    Private Sub txtPassword_KeyUp(sender As Object, e As KeyEventArgs) Handles txtPassword.KeyUp
        If (e.KeyCode = Keys.Enter) Then
            ' Passing Nothing for sender and e works because OK_Click reads neither argument.
            Call OK_Click(Nothing, Nothing)
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call subResourcesInitialization(Me, 0, Me.Name)
        ' Both resource calls come after InitializeComponent, so the form and its components
        ' already exist when they run: the form itself with 0, then components with 7.
        Call subResourcesInitialization(components, 7, Me.Name)
    End Sub

    Private Sub txtPassword_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOperator.KeyPress, txtPassword.KeyPress
        ' Both text boxes share this filter, and returning True in e.Handled drops the typed
        ' character.
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Setting DialogResult closes the modal form without touching the login globals.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
