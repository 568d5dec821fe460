#Region "References"

Imports ValriFen.Storage
Imports ValriFen.ServiceReference1
Imports ValriFen.Settings
Imports ValriFen.ImportExport

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region "Menu - Users Tab"

#End Region

#Region "Menu - Help Tab"

#End Region

#Region "Methods - Menu - Import/Export"

#End Region

End Class
