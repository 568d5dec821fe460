''' <summary>
''' A dialog that reports which of its four buttons closed it: OK, Cancel, Yes or Retry. Each button
''' handler stores its choice in the result field and closes the form, and the FormClosed handler
''' then assigns that field to DialogResult.
''' </summary>
Public Class frmCardDetailsUSB

    ''' <summary>
    ''' It starts as Cancel, so a close not caused by a button reports Cancel.
    ''' </summary>
    Dim result As DialogResult = Windows.Forms.DialogResult.Cancel

    Public Sub New()
        InitializeComponent()

        ' This runs after InitializeComponent, so the designer-created controls and components
        ' exist when they are passed in.
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(Me.components, 7, Me.Name)
    End Sub


    Private Sub frmCardDetailsUSB_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        DialogResult = result
    End Sub

    Private Sub btnGoToUser_Click(sender As System.Object, e As System.EventArgs) Handles btnGoToUser.Click
        result = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        result = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnFormat_Click(sender As System.Object, e As System.EventArgs) Handles btnFormat.Click
        result = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub
    Private Sub btnReadCard_Click(sender As System.Object, e As System.EventArgs) Handles btnReadCard.Click
        result = Windows.Forms.DialogResult.Retry
        Me.Close()
    End Sub


End Class
