Namespace My

    ' frmLogin is the first form; it hands over to frmServerSetup and closes, so the
    ' application runs until the last form closes.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterAllFormsClose
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ServerSetup.frmLogin
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Call subStartupInitialization()
        End Sub

    End Class

End Namespace

Module modStartup

    ''' <summary>
    ''' Reads the Sistem table of Database\BMSistem.accdb: the database type and the version.
    ''' </summary>
    Friend Sub subStartupInitialization()
        gaccConnection.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & gstrDatabasePath & "BMSistem.accdb;Jet OLEDB:Database Password=" & dbpassword & ";"
        gstrDBType = "Access"
        Call subSetdaSistem()
        gdtSistem = New DataTable
        gaccdaSistem.Fill(gdtSistem)
        gstrDBType = gdtSistem.Select("Parameter = 'DBType'").First.Item("Value1").ToString
        gstrPROSVersion = gdtSistem.Select("Parameter = 'PROSVersion'").First.Item("Value1").ToString
    End Sub

End Module
