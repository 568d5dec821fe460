' Only what the other files use of this missing form, so that the client builds; the form and its job are
' written with issue 8 [client-portals].
Public Class frmPortal
    Inherits Form

End Class
