Public Class frmClientParameters
    Dim X As Integer

    Private Sub frmClientParameters_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        chkUseCache.Checked = gblnUseCache
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        ' An error from writing the settings file is shown to the user, and the dialog
        ' stays open.
        gblnUseCache = chkUseCache.Checked

        Try
            subUpdateIniFile()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try


        Me.Close()
    End Sub

    Private Sub txtUser_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)
    End Sub

    Private Sub txtPassword_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(Me.components, 7, Me.Name)
    End Sub

    Private Sub txtMaxEvents_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        X = AscW(e.KeyChar)
        ' Only codes 48-57 (digits 0-9) and 8 (Backspace) get through; for example 'a' is 97 and
        ' is dropped.
        e.Handled = (X < 48 Or X > 57) And X <> 8
    End Sub

End Class
