Partial Public Class frmUsers
    Inherits System.Windows.Forms.Form

    ' Missing in the project's files; it is written with issue 11 [desk-devices]. Until then the HID stand-in
    ' (stubs/Hid) finds no desk reader, so ReadAndWriteToDevice never calls it.
    Private Sub ExchangeInputAndOutputReports(ByVal blnWrite As Boolean)
    End Sub

End Class
