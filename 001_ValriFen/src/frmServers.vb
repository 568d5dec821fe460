' Only what the other files use of this missing form, so that the client builds; the form and its job are
' written with issue 9 [client-system].
Public Class frmServers
    Inherits Form

End Class
