' Only what the other files use of this missing form, so that the client builds; the form and its job are
' written with issue 8 [client-portals].
Public Class frmReadersMemory
    Inherits Form
    Friend WithEvents lblTimeOut As New Label
    Friend WithEvents dgvReaders As New DataGridView
End Class
