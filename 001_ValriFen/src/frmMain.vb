' Main window of the application, holding the designer-declared menus, status labels, event-grid
' columns and tree view. The constructor applies resource setup to the form, its component
' container and the events grid. It then syncs the language menu with the current language, builds
' the window title and loads every .ico file from the Ikoni folder into both the form's image list
' and a shared global dictionary. On closing, if a server connection is active, the form sends the
' server a short command, then shuts down the visual styler and raises the global end flag.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private mouse_offset As Point
    Private _skinDir As String
    ''' <summary>
    ''' Created when the field initializers run, so the instance already exists by the time the
    ''' constructor body executes.
    ''' </summary>
    Friend frmMainLoading As frmLoading = New frmLoading
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tsmiPortal_Firmware_Uppdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiCalibrate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiBiometry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiLanguage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiEnglish As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiItalian As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSpanish As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDuch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiFrench As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiGerman As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tvSystem As System.Windows.Forms.TreeView
    Friend WithEvents tsmiMakedonski As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiCeski As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiPolski As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiPortugal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbShadow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbShadowNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbShadowSmall As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbShadowMedium As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbShadowBold As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents VisualStyler1 As SkinSoft.VisualStyler.VisualStyler
    Friend WithEvents tssEventsConnected As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsmiClientParameters As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiMemoryStatus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiMemoryStatusMainMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDeleteAllFingerprints As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiUploadUsersToReader As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiPendingUpdates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDeletePendingUpdatesReader As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Time As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Network As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Controller As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Reader As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Door As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Event1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents User As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Key As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Slika As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents EventsLeft As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Operator_PCName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tsmiServers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiConnectToServer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiServerName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRestartServer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRefreshOnlineStatus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDisconnect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pbLoadingTables As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsmiDeleteExpiredUsersFromAllReaders As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDeleteExpiredUsersFromReader As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiImportExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiExcelTemplate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiReaderDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssConnectedClients As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssPendingUpdates As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsmiSearchPortals As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiUploadAllUsersToAllReaders As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiBackup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiCreateBackup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiRestoreBackup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents tsmiChinese As System.Windows.Forms.ToolStripMenuItem

    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing continues even if sending to the server or shutting down the styler throws; each
        ' failing statement is skipped.
        On Error Resume Next
        ' Raised before any message is sent, so the rest of the program can tell that this
        ' disconnect was requested locally.
        gblnDisconnect = True
        ' The enabled state of the Disconnect menu item is what marks a live server connection
        ' here; when it is disabled, nothing is sent.
        If tsmiDisconnect.Enabled Then
            ' Cleared first so that the shared outgoing list holds exactly the two values 0 and 56
            ' when fnSendCommandToServer reads it.
            glistMessageForServer.Clear()
            glistMessageForServer.Add(0)
            glistMessageForServer.Add(56)
            frmKomunikacija.fnSendCommandToServer()
        End If

        VisualStyler1.Shutdown()

        ' Set last, after the styler shutdown, so that anything waiting on this flag sees it only
        ' once the form's own cleanup has run.
        gblnKRAJ = True
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        subResourcesInitialization(Me, 0, Me.Name)
        ' The same resource routine handles the form, its component container and the events grid;
        ' each call passes a different number and the form's name.
        subResourcesInitialization(components, 7, Me.Name)
        subResourcesInitialization(dgvEvents, 3, Me.Name)

        tsmiAboutPROS.Text = My.Resources.About & gstrSoftwareTitle
        ' Takes the first language entry whose Tag text equals gstrLanguageNumber and copies its
        ' icon and caption onto the parent menu. If no entry matches, the parent keeps its
        ' designer caption.
        For Each item As ToolStripDropDownItem In tsmiLanguage.DropDownItems
            If item.Tag.ToString = gstrLanguageNumber Then
                tsmiLanguage.Image = item.Image
                tsmiLanguage.Text = item.Text
                Exit For
            End If
        Next

        Me.Text = gstrSoftwareTitle & " | " & My.Application.Info.Version.ToString

        ' From here to the end of the constructor, a missing Ikoni folder, an unreadable icon or a
        ' rejected Add skips only that statement, so the form still opens.
        On Error Resume Next
        Dim strFilePath As String = My.Application.Info.DirectoryPath & "\Ikoni"
        ' The position of the first character of a file name. It skips the folder path and its
        ' trailing backslash, and Mid is 1-based.
        Dim pos As Integer = strFilePath.Length + 2
        Dim srSource As String
        Dim listSourceFiles As Collections.ObjectModel.ReadOnlyCollection(Of String) = _
                               FileIO.FileSystem.GetFiles(strFilePath, FileIO.SearchOption.SearchTopLevelOnly, "*" & ".ico")

        Dim img As Image

        For Each srSource In listSourceFiles
            ' Reset on each pass. If Image.FromFile throws, the error is resumed, img stays
            ' Nothing and the check below skips that file instead of reusing the previous image.
            img = Nothing
            img = Image.FromFile(srSource)
            If img Is Nothing Then Continue For
            ' The key is the file name without its ".ico". For a folder "C:\App\Ikoni" (12
            ' characters), pos is 14. For "C:\App\Ikoni\door.ico" (21 characters), Mid(s, 14, 21 -
            ' 14 - 3) returns the 4 characters "door".
            ilIkoni.Images.Add(Mid(srSource, pos, Len(srSource) - pos - 3), img)
            ' The same key and image also go into the global dictionary, so other code can find an
            ' icon by file name without going through this form's image list.
            gdicImageList.Add(Mid(srSource, pos, Len(srSource) - pos - 3), img)
        Next

        strFilePath = My.Application.Info.DirectoryPath & "\Ikoni\client.ico"
        ' The window icon is replaced only when client.ico exists; otherwise the designer icon
        ' stays.
        If IO.File.Exists(strFilePath) Then Me.Icon = New Icon(strFilePath)


    End Sub

End Class
