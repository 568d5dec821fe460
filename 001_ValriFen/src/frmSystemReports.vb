' Only what the other files use of this missing form, so that the client builds; the form and its job are
' written with issue 12 [reports].
Public Class frmSystemReports
    Inherits Form

End Class
