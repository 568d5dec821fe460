' Runs the client's startup before the main form exists. The Startup handler reads Info.txt for
' the title, web address, title colour and an optional configuration block. It then loads
' inifile.xml into a keyed settings table, adding missing keys or rebuilding the file when needed,
' and loads or recreates the server list in srv.txt. Finally it sets the UI culture and seeds the
' cache list. All results go into global variables that the rest of the program reads. A missing
' Info.txt shows a modal notice and ends the process before any other file is touched.
Imports System.IO

Namespace My
Partial Friend Class MyApplication

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub New()
        MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        ' A second launch is handed to the running instance instead of starting a new process.
        Me.IsSingleInstance = True
        Me.EnableVisualStyles = True
        Me.SaveMySettingsOnExit = False
        ' The application exits when frmMain closes, even if a notification form opened during
        ' startup is still showing.
        Me.ShutdownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub OnCreateMainForm()
        Me.MainForm = My.Forms.frmMain
    End Sub

    '#################################################################################################################################################################################################
    ' PROCEDURA SUBMAIN CANE SE EXECUTA INAINTE DE A PORNI FORMA PRINCIPALA ( PENTRU ATRIBUIRE VALORI PENTRU DIFERITE VARIABILE GLOBALE SI INCARCARE FISIERE DE CONFIGURARE SOFTWARE )
    '#################################################################################################################################################################################################

    Private Sub MyApplication_Startup(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup

        ' Citirea fisierului InfoFile
        Dim _strInfoFile As String = My.Application.Info.DirectoryPath & "\Info.txt"

        ' Without Info.txt the modal notice blocks, and End then stops the process at once, so no
        ' settings or server file is created.
        If File.Exists(_strInfoFile) = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.InfoFile_Missing
            NotificationStyle = 3
            Dim _frmNotification As New frmNotification
            _frmNotification.ShowDialog()
            End
        End If

        Dim _reader As New StreamReader(_strInfoFile)
        ' The first line is skipped and the next three are read by position: title, web address
        ' and title colour.
        _reader.ReadLine()
        gstrSoftwareTitle = _reader.ReadLine()
        gstrCompanyWeb = _reader.ReadLine()
        ' The colour line is implicitly converted to an Integer ARGB value; non-numeric text
        ' throws here, outside the Try below.
        gcolorTitle = Color.FromArgb(_reader.ReadLine)

        Dim _strLine As String

        ' Any exception in the configuration scan is swallowed, so the configuration stays as it
        ' was; for example, ReadLine returns Nothing past the end and StartsWith then throws.
        Try
            ' Configurare Client
            Do
                _strLine = _reader.ReadLine
            Loop Until _strLine.StartsWith("Configuration") OrElse _reader.EndOfStream
            ' Checked again because the scan can also stop at end of stream without finding the
            ' header.
            If _strLine.StartsWith("Configuration") Then
                Dim _listString As New List(Of String)
                Do
                    _strLine = _reader.ReadLine
                    ' The end marker is tested before adding, so it is left out; "Configuration",
                    ' "A=1", "B=2", "End Configuration" yields {"A=1", "B=2"}.
                    If _strLine.StartsWith("End Configuration") Then Exit Do
                    _listString.Add(_strLine)
                Loop Until _reader.EndOfStream
                Call subSetConfigurationFromInfoFile(_listString)
            End If
        Catch
            ' Vechiul InfoFile va fi folosit
        End Try

        _reader.Close()
        _reader = Nothing

        ' Declarare DataTable-uri

        ' IniFile
        gdtIniFile = New DataTable
        gdtIniFile.TableName = "Parameter"
        gdtIniFile.Columns.Add("Name", System.Type.GetType("System.String"))
        gdtIniFile.Columns.Add("Value", System.Type.GetType("System.String"))
        ' Keying on Name lets Rows.Find look settings up, and makes adding a second row with the
        ' same name throw.
        gdtIniFile.PrimaryKey = New DataColumn() {gdtIniFile.Columns("Name")}

        ' Valori implicite
        gstrLanguageNumber = "1" ' Valoare implicita limba
        ' Defaults are set before the ini file is read so that file values override them; only
        ' Language and UseCache are read from the file here.
        gblnUseCache = True
        gstrServerIPAddress = "127.0.0.1" ' Valoare implicita client
        gstrPortEventi = "64321"
        gstrLoginName = "Admin"
        gstrLoginPassword = "admin"


        ' Citirea din fisier a parametrilor IniFile ( daca fisierul v-a fi corupt va fi suprascris de valorile existente in program  - pentru a asteptat prezenta tuturor parametrilor )
        Dim _blnIniFileCorrupted As Boolean
        Dim _drFoundAtRow As DataRow
        Dim _strIniFile As String = My.Application.Info.DirectoryPath & "\inifile.xml"
        If File.Exists(_strIniFile) = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.IniFile_Missing
            NotificationStyle = 3
            Dim _frmNotification As New frmNotification
            _frmNotification.ShowDialog()
            gdtIniFile.Rows.Add(New Object() {"Language", gstrLanguageNumber})
            gdtIniFile.Rows.Add(New Object() {"StyleSkin", My.Application.Info.DirectoryPath & "\Skins\Windows Metro (Blue).vssf"})
            gdtIniFile.Rows.Add(New Object() {"StyleShadow", "3"})
            gdtIniFile.Rows.Add(New Object() {"UseCache", "True"})

            ' AcceptChanges after saving leaves the rows in the Unchanged state.
            gdtIniFile.WriteXml(_strIniFile)
            gdtIniFile.AcceptChanges()
        Else
            Try
                ' ReadXml fills the predefined Name/Value schema; any read failure jumps to the
                ' Catch, which rebuilds the file.
                gdtIniFile.ReadXml(_strIniFile)
                _blnIniFileCorrupted = False
                ' A missing Language row keeps the default "1" and does not mark the file for
                ' rewriting.
                _drFoundAtRow = gdtIniFile.Rows.Find("Language")
                If Not IsNothing(_drFoundAtRow) Then
                    gstrLanguageNumber = _drFoundAtRow.Item("Value").ToString
                End If
                _drFoundAtRow = gdtIniFile.Rows.Find("StyleSkin")
                If IsNothing(_drFoundAtRow) Then
                    gdtIniFile.Rows.Add(New Object() {"StyleSkin", My.Application.Info.DirectoryPath & "\Skins\Windows Metro (Blue).vssf"})
                    _blnIniFileCorrupted = True
                ElseIf IsDBNull(_drFoundAtRow.Item("Value")) OrElse _drFoundAtRow.Item("Value").ToString = "" Then
                    _drFoundAtRow.Item("Value") = My.Application.Info.DirectoryPath & "\Skins\Windows Metro (Blue).vssf"
                End If
                _drFoundAtRow = gdtIniFile.Rows.Find("StyleShadow")
                If IsNothing(_drFoundAtRow) Then
                    gdtIniFile.Rows.Add(New Object() {"StyleShadow", "3"})
                    _blnIniFileCorrupted = True
                End If
                _drFoundAtRow = gdtIniFile.Rows.Find("UseCache")
                If Not IsNothing(_drFoundAtRow) Then
                    ' Implicit Boolean conversion accepts "True" or "False"; other text throws and
                    ' resets the whole file through the Catch.
                    gblnUseCache = _drFoundAtRow.Item("Value")
                Else
                    gdtIniFile.Rows.Add(New Object() {"UseCache", "True"})
                    _blnIniFileCorrupted = True
                End If
                If _blnIniFileCorrupted Then
                    gdtIniFile.WriteXml(_strIniFile)
                    gdtIniFile.AcceptChanges()
                End If
            Catch ex As Exception
                ' Fisier IniFile corupt
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.IniFile_Bad
                NotificationStyle = 3
                Dim _frmNotification As New frmNotification
                ' Shown modeless here, unlike the other notices, so startup continues while it is
                ' open.
                _frmNotification.Show()
                ' Clear removes any rows read before the failure. gstrLanguageNumber may already
                ' hold the file's value, which the rebuilt Language row keeps.
                gdtIniFile.Clear()
                gdtIniFile.Rows.Add(New Object() {"Language", gstrLanguageNumber})
                gdtIniFile.Rows.Add(New Object() {"StyleSkin", My.Application.Info.DirectoryPath & "\Skins\Windows Metro (Blue).vssf"})
                gdtIniFile.Rows.Add(New Object() {"StyleShadow", "3"})
                gdtIniFile.Rows.Add(New Object() {"UseCache", "True"})
                gdtIniFile.WriteXml(_strIniFile)
                gdtIniFile.AcceptChanges()
            End Try
        End If

        ' Citire din fisier a DataTable-ului în care sunt memorate servere ( daca fisierul v-a fi corupt va fi creat un alt fisier cu valoarile prestabilite )
        Dim _strServerFile As String = My.Application.Info.DirectoryPath & "\srv.txt"
        Dim _dataByte() As Byte
        Dim _blnServerFileCorrupted As Boolean

        If File.Exists(_strServerFile) Then
            Try
                _dataByte = File.ReadAllBytes(_strServerFile)
                ' A read or decode failure, or a Nothing result, marks the file as corrupt and a
                ' new file with the default local server is written below.
                gdtServersFile = fnDeSerializeAndDeCompressDATATABLE(_dataByte)
                ' The table is accepted as loaded; a Nothing result is treated as a corrupt file.
                If Not IsNothing(gdtServersFile) Then gdtServersFile.AcceptChanges() Else _blnServerFileCorrupted = True
            Catch ex As Exception
                ' Fisier corupt
                _blnServerFileCorrupted = True
            End Try
        End If

        If File.Exists(_strServerFile) = False OrElse _blnServerFileCorrupted Then
            ' Fisier Servers Lipsa
            ' Creare Fisier
            gdtServersFile = New DataTable
            gdtServersFile.TableName = "Servers"
            gdtServersFile.Columns.Add("Name", System.Type.GetType("System.String"))
            gdtServersFile.Columns.Add("IP", System.Type.GetType("System.String"))
            gdtServersFile.Columns.Add("Port", System.Type.GetType("System.String"))
            gdtServersFile.Columns.Add("AutoLogon", System.Type.GetType("System.String"))
            gdtServersFile.Columns.Add("User", System.Type.GetType("System.String"))
            gdtServersFile.Columns.Add("Password", System.Type.GetType("System.String"))
            gdtServersFile.Columns.Add("Default", System.Type.GetType("System.String"))
            gdtServersFile.PrimaryKey = New DataColumn() {gdtServersFile.Columns("Name")}
            'Adaugare server local
            gdtServersFile.Rows.Add(New Object() {My.Resources.Local, "127.0.0.1", "64321", "True", "Admin", "admin", "True"})
            ' Uses the serializer that pairs with the deserializer used on load, so the written
            ' file reads back through the same path.
            _dataByte = fnSerializeAndCompressDATATABLE(gdtServersFile)
            ' Salvare DataTable în fisierul text
            File.WriteAllBytes(_strServerFile, _dataByte)
            gdtServersFile.AcceptChanges()
        End If

        ' Alocarea limbii pentru Client
        My.Application.ChangeUICulture(gstrLanguage(gstrLanguageNumber))
        ' Builds a language column name; for example, language "1" gives "L1".
        gstrLanguageColumn = "L" & gstrLanguageNumber

        ' Initializare Lista Cache
        Dim intTmp As Int32
        ' The inclusive bounds add twelve integer entries, 0 through 11.
        For intTmp = 0 To 11
            glistDataTablesFromServer.Add(intTmp)
        Next

    End Sub

End Class
End Namespace
