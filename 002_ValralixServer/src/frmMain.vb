Public Class frmMain
    Dim scSmtpClient As Net.Mail.SmtpClient
    Dim emailMessage As Net.Mail.MailMessage
    Dim attachmentReport As Net.Mail.Attachment
    ''' <summary>
    ''' On a user close the form is not closed: the exit flag is set and the close is cancelled. Any
    ''' other close reason closes the SQL write connection, saves the pending updates and ends the
    ''' process.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        Me.Cursor = Cursors.WaitCursor

        ' The close path passes 255 to subWatchDog, whereas the periodic tick passes 30.
        subWatchDog(255)

        Select Case e.CloseReason
            Case CloseReason.UserClosing
                gblnKraj = True
                e.Cancel = True
                ' With a polling interval above 3000 ms, End stops the process at once. Otherwise
                ' the polling timer is re-enabled, and the later cleanup branch is not reached on
                ' this path.
                If frmKomunikacija.tmrPool.Interval > 3000 Then
                    End
                Else
                    frmKomunikacija.tmrPool.Enabled = True
                End If

            Case Else
                Dim binaryFormatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                Select Case gstrDBType
                    Case "Access"
                    Case "SQL"
                        gsqlConnectionWrite.Close()
                End Select

                Dim strTasksPath As String
                strTasksPath = My.Application.Info.DirectoryPath & "\Tasks.tsk"

                ' Tasks.tsk mirrors listPendingUpdates. An empty list deletes the file so no old
                ' tasks remain. Otherwise FileMode.Create overwrites it with a binary-serialized
                ' copy of the list, which can only be read back as the same list type.
                If frmKomunikacija.listPendingUpdates.Count = 0 Then 'taskovi
                    If System.IO.File.Exists(strTasksPath) Then System.IO.File.Delete(strTasksPath)
                Else
                    Using fileStreamTaskRead As New System.IO.FileStream(strTasksPath, IO.FileMode.Create)
                        binaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                        binaryFormatter.Serialize(fileStreamTaskRead, frmKomunikacija.listPendingUpdates)
                    End Using
                End If
                End

        End Select
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Because of On Error Resume Next, a failing step is skipped and loading carries on with
        ' the next one.
        On Error Resume Next
        Me.Height = 200
        Me.Width = 500
        MyBase.Show()

        ' Without a valid info file, loading stops with the warning in the title bar, so no
        ' connection is opened and the communication form is never shown.
        If fnReadInfoFile() = False Then
            Me.Text = "!!!! INFO FILE CORRUPTED OR MISSING !!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!"
            Exit Sub
        End If

        Me.Text = gstrSoftwareTitle & " | " & gstrDBType & " | " & My.Application.Info.Version.ToString
        ' Access events go to one database per month, named from the year and month. A missing
        ' month file is first created by copying the Nastani.accdb template.
        gstrDBSystemEvents = Format(Now, "yyyy MM")
        Select Case gstrDBType
            Case "Access"
                Dim strEventDB As String
                strEventDB = gstrDatabasePath & gstrDBSystemEvents & ".accdb"
                If My.Computer.FileSystem.FileExists(strEventDB) = False Then
                    My.Computer.FileSystem.CopyFile(gstrDatabasePath & "Nastani.accdb", strEventDB)
                End If
                gaccConnectionSystemEventsWrite.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strEventDB & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
                subSetdaSystemEventsWrite()
                gaccConnectionSystemEventsWrite.Open()
            Case "SQL"
                subSetdaSystemEventsWrite()
                gsqlConnection.Open()
        End Select

        ' The startup event is written only after the event connection has been opened above.
        Call subWriteSistemEvent(0, 10001, 0, "", "")
        subSetdaOperators()
        subReadPortals()
        subSetdaReaders()
        subSetdaAccessLevels()
        subSetdaWiegand()
        subSetdaDepartment()
        subSetdaUsers()
        subSetdaEvents()

        ' The communication form is shown last, once every data adapter has been set up.
        frmKomunikacija.Show()

    End Sub

    ''' <summary>
    ''' dgvEvents is disposed and set to Nothing right after designer initialisation, so any code
    ''' that touches it must allow for Nothing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        dgvEvents.Visible = False
        dgvEvents.Dispose()
        dgvEvents = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when the file is absent or was deleted. If deletion throws, it tries to write a
    ''' sibling ".rptlog" file holding "delete" and the path, and returns False whether or not that
    ''' write succeeds.
    ''' </summary>
    Friend Function fnDeleteFile(ByVal strPath As String) As Boolean
        Try
            If System.IO.File.Exists(strPath) Then
                System.IO.File.Delete(strPath)
            End If
            Return True
        Catch e As Exception
            Try
                Dim strErrorText As String = "delete" & vbNewLine & _
                                            strPath
                System.IO.File.WriteAllText(strPath & ".rptlog", strErrorText)
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Try
    End Function

    Private Sub tmrWatchDog_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrWatchDog.Tick
        On Error Resume Next
        ' The timer is stopped while subWatchDog(30) runs and restarted afterwards.
        tmrWatchDog.Enabled = False
        subWatchDog(30)
        tmrWatchDog.Enabled = True
    End Sub

    ''' <summary>
    ''' Info.txt is read in a fixed order: a title line, two skipped lines, and an integer ARGB
    ''' colour. Then come a "Readers" block closed by "End Readers" and a "Desktop Readers" block
    ''' closed by "End Desktop Readers". A missing block header returns False, and so does any
    ''' exception, such as a non-numeric colour line.
    ''' </summary>
    Private Function fnReadInfoFile() As Boolean
        Dim strInfoFile As String = My.Application.Info.DirectoryPath & "\Info.txt"
        Dim inforReadStream As IO.StreamReader
        Dim strReadLine As String
        Dim listReaders As New List(Of String)
        Dim listDesktopReaders As New List(Of String)
        Try
            If System.IO.File.Exists(strInfoFile) Then
                inforReadStream = New IO.StreamReader(strInfoFile)
                gstrSoftwareTitle = inforReadStream.ReadLine
                inforReadStream.ReadLine()
                inforReadStream.ReadLine()
                gcolorTitle = Color.FromArgb(CInt(inforReadStream.ReadLine))
                strReadLine = inforReadStream.ReadLine
                If strReadLine.StartsWith("Readers") Then
                    Do While Not inforReadStream.EndOfStream
                        strReadLine = inforReadStream.ReadLine

                        If strReadLine.StartsWith("End Readers") Then Exit Do
                        listReaders.Add(strReadLine)
                    Loop
                Else
                    Return False
                End If

                ' If the first block runs to end of file without its end marker, ReadLine returns
                ' Nothing here and StartsWith throws, which the Catch turns into False.
                strReadLine = inforReadStream.ReadLine
                If strReadLine.StartsWith("Desktop Readers") Then
                    Do While Not inforReadStream.EndOfStream
                        strReadLine = inforReadStream.ReadLine

                        If strReadLine.StartsWith("End Desktop Readers") Then Exit Do
                        listDesktopReaders.Add(strReadLine)
                    Loop
                Else
                    Return False
                End If
                inforReadStream.Close()
            Else
                inforReadStream = Nothing
                Return False
            End If

            ' The reader type lists are applied only after both blocks have been parsed
            ' successfully.
            subSetdaReaderTypes(listReaders)
            subSetdaDesktopReaderTypes(listDesktopReaders)

            Return True

        Catch ex As Exception
            Return False

        Finally
            ' Finally closes the reader on every path, including the early Return False exits
            ' inside the blocks.
            If inforReadStream IsNot Nothing Then inforReadStream.Close()
            inforReadStream = Nothing
            listReaders = Nothing

        End Try

    End Function

End Class
