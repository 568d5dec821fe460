' Stands in for the SkinSoft VisualStyler skinning library (not available here): only the members the client
' calls. Plain: it keeps the style file and shadow it is given but draws nothing; its style browser lists the
' style files of a folder. No licence is made: License stays whatever the caller sets.
Imports System.ComponentModel

Namespace SkinSoft.VisualStyler

    Public Enum ShadowStyle
        asNone
        asSmall
        asMedium
        asBold
    End Enum

    Public Class VisualStyler
        Inherits Component
        Implements ISupportInitialize

        Public Property HostForm As Form
        Public Property License As Licensing.VisualStylerLicense
        Public Property ShadowStyle As ShadowStyle = ShadowStyle.asNone
        Public ReadOnly Property VisualStyle As String = ""

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Function LoadVisualStyle(ByVal fileName As String) As Boolean
            If String.IsNullOrEmpty(fileName) Then Return False
            _VisualStyle = fileName
            Return True
        End Function

        ' Lists the *.vssf files of folder; on OK, fileName is the chosen file's full path.
        Public Function ShowStyleBrowserDialog(ByVal title As String, ByVal folder As String, ByRef fileName As String) As DialogResult
            Using frm As New Form With {.Text = title, .Width = 360, .Height = 300, .StartPosition = FormStartPosition.CenterParent,
                                        .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
                Dim lst As New ListBox With {.Dock = DockStyle.Fill}
                Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
                Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
                Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
                pnl.Controls.AddRange({btnCancel, btnOK})
                frm.Controls.AddRange({lst, pnl})
                frm.AcceptButton = btnOK
                frm.CancelButton = btnCancel
                If IO.Directory.Exists(folder) Then
                    For Each f As String In IO.Directory.GetFiles(folder, "*.vssf")
                        lst.Items.Add(IO.Path.GetFileName(f))
                    Next
                End If
                lst.SelectedItem = IO.Path.GetFileName(If(_VisualStyle, ""))
                Dim res As DialogResult = frm.ShowDialog(HostForm)
                If res = DialogResult.OK AndAlso lst.SelectedItem IsNot Nothing Then fileName = IO.Path.Combine(folder, lst.SelectedItem.ToString)
                Return res
            End Using
        End Function

        Public Sub Shutdown()
            HostForm = Nothing
        End Sub

    End Class

End Namespace

Namespace SkinSoft.VisualStyler.Licensing

    <Serializable>
    Public Class VisualStylerLicense
    End Class

End Namespace
