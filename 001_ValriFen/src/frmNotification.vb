''' <summary>
''' Takes its icon, text, buttons and self-closing from gimgIcon, gstrNotificationText, NotificationStyle and
''' gblnNotificationAutomaticallyCloses as they are when it is made. ShowDialog gives Yes/No for the Yes/No styles.
''' </summary>
Public Class frmNotification

    Friend Enum eNotificationStyle
        NoButtons = 0
        OnlyClose = 3
    End Enum

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)

        Me.Text = gstrSoftwareTitle
        picIcon.Image = gimgIcon
        lblText.Text = gstrNotificationText
        ' 0: no buttons; 1: Yes/No; 2: Yes/No with No first (warnings); 3: OK
        Dim blnYesNo As Boolean = (NotificationStyle = 1 OrElse NotificationStyle = 2)
        btnYes.Visible = blnYesNo
        btnNo.Visible = blnYesNo
        btnOK.Visible = (NotificationStyle = 3)
        If blnYesNo Then
            Me.AcceptButton = If(NotificationStyle = 2, btnNo, btnYes)
            Me.CancelButton = btnNo
        ElseIf NotificationStyle = 3 Then
            Me.AcceptButton = btnOK
            Me.CancelButton = btnOK
        Else
            Me.ClientSize = New Size(Me.ClientSize.Width, btnOK.Top)
        End If
        tmrClose.Enabled = gblnNotificationAutomaticallyCloses
    End Sub

    Private Sub frmNotification_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If Me.AcceptButton IsNot Nothing Then CType(Me.AcceptButton, Button).Focus()
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClose.Tick
        tmrClose.Enabled = False
        Me.Close()
    End Sub

    ' A button of a form shown without ShowDialog does not close it by its DialogResult alone.
    Private Sub btn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnYes.Click, btnNo.Click, btnOK.Click
        Me.DialogResult = CType(sender, Button).DialogResult
        If Not Me.Modal Then Me.Close()
    End Sub

End Class
