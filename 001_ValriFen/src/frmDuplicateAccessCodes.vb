Public Class frmDuplicateAccessCodes
    ''' <summary>
    ''' Number of digits a key code is shown with; set once in the constructor and used again when
    ''' the form loads.
    ''' </summary>
    Private intKeyLength As Integer

    Public Sub New(ByVal dtUsers As DataTable, ByVal intKeyLengthX As Integer)
        'This call is required by the designer.
        InitializeComponent()

        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)

        Try
            ' Builds a zero-only numeric format of intKeyLength digits by taking the last
            ' intKeyLength characters of an eight-character string; for a length of 5, Mid starts
            ' at 4 and yields "00000", so 42 displays as 00042. A length above 8 makes Mid's start
            ' zero or negative, which throws and lands in the Catch below.
            intKeyLength = intKeyLengthX
            dgvDuplicates.DataSource = dtUsers
            Dim strFormat As String = Mid(Format("00000000", "00000000"), 9 - intKeyLength)
            ' Requires dtUsers to have a Key_Code column, otherwise this line throws and the error
            ' notification is shown instead.
            dgvDuplicates.Columns("Key_Code").DefaultCellStyle.Format = strFormat
        Catch ex As Exception
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = "frmDuplicateAccessCodes, sub NEW" & vbNewLine & ex.Message
            NotificationStyle = 3
            Dim frmNotification As New frmNotification()
            frmNotification.Show(Me)
        End Try
    End Sub

    Private Sub frmDuplicateAccessCodes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            For Each r As DataGridViewRow In dgvDuplicates.Rows
                ' Only codes longer than the key length are rewritten; shorter ones are left for
                ' the column format to pad.
                If r.Cells("Key_Code").Value.ToString.Length > intKeyLength Then
                    ' Pads to eight digits, then keeps the rightmost intKeyLength, dropping
                    ' leading digits; with length 4, 123456 becomes "00123456" and then "3456".
                    r.Cells("Key_Code").Value = Mid(Format(r.Cells("Key_Code").Value, "00000000"), 9 - intKeyLength)
                End If
            Next

            dgvDuplicates.Columns("Key_Code").HeaderText = My.Resources.frmUsers_lblKeycode_Text
            dgvDuplicates.Columns("Name").HeaderText = My.Resources.Name
        Catch ex As Exception
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = "frmDuplicateAccessCodes, sub Load" & vbNewLine & ex.Message
            NotificationStyle = 3
            Dim frmNotification As New frmNotification()
            frmNotification.Show(Me)
        End Try
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        ' On a form shown modally, setting DialogResult closes it and returns OK to the caller of
        ' ShowDialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnExport_Click(sender As System.Object, e As System.EventArgs) Handles btnExport.Click
        Try
            Dim strText As String = My.Resources.Name & " | " & My.Resources.frmUsers_lblKeycode_Text + vbNewLine & "=================================" + vbNewLine
            For Each r As DataGridViewRow In dgvDuplicates.Rows
                ' FormattedValue applies the column's zero-padding format, so the file matches
                ' what the grid shows.
                strText += r.Cells("Name").Value.ToString() & " | " & r.Cells("Key_Code").FormattedValue.ToString() + vbNewLine
            Next

            Dim fbd As New FolderBrowserDialog()
            If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Write errors are caught here and show only the exception message, without the
                ' method prefix used by the outer handler.
                Try
                    ' Uses a fixed file name, so WriteAllText replaces any earlier export in the
                    ' same folder.
                    IO.File.WriteAllText(fbd.SelectedPath & "\" & "Exported Access Codes.txt", strText)

                    gimgIcon = My.Resources.Client_Icon_Info
                    gblnNotificationAutomaticallyCloses = True
                    gstrNotificationText = My.Resources.Succes
                    NotificationStyle = 0
                    Dim frmNotification As New frmNotification()
                    frmNotification.Show(Me)
                Catch ex As Exception
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = ex.Message
                    NotificationStyle = 3
                    Dim frmNotification As New frmNotification()
                    frmNotification.Show(Me)
                End Try
            End If
        Catch ex As Exception
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = "frmDuplicateAccessCodes, sub btnExport_Click" & vbNewLine & ex.Message
            NotificationStyle = 3
            Dim frmNotification As New frmNotification()
            frmNotification.Show(Me)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes the modal form and reports Cancel to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
