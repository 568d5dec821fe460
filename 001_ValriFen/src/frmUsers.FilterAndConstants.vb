' Lets the user filter the users list and holds the code tables the users form uses. Filter opens
' frmUsersFilter modally and reads the shared stUsersFilter structure afterwards. Only when
' isChanged is set does it clear that flag, recolour the Filter button and enable or disable
' Clear, reload the grid and reset the buttons. The title then shows visible rows against all rows
' in gdtUsers. Clear resets the filter, reloads, and reapplies the same button state and title.
Partial Public Class frmUsers
    Inherits System.Windows.Forms.Form

    Private Sub btnFilter_Click(sender As Object, e As EventArgs) Handles btnFilter.Click
        Dim frmFrm As New frmUsersFilter
        frmFrm.ShowDialog(Me)

        'ako e napravena nekakva promena vo filtecot
        If (stUsersFilter.isChanged = True) Then
            ' Clearing the flag means a later dialog closed without changes skips the reload.
            stUsersFilter.isChanged = False
            ' Any one of the five filter flags counts as an active filter, turning the button red
            ' and enabling Clear.
            If (stUsersFilter.blnAccessLevel = True Or stUsersFilter.blnDepartment = True Or stUsersFilter.blnValidityEndFilter = True Or
                stUsersFilter.blnValidityStartFilter = True Or stUsersFilter.blnUserName = True) Then

                btnFilter.ForeColor = Color.Red
                btnClearFilters.Enabled = True
            Else
                btnFilter.ForeColor = SystemColors.ControlText
                btnClearFilters.Enabled = False
            End If



            subLoadUsers()
            subButtonsVisibility(stButtonPressed.formLoad) 'sega selektiraj korisnik da ima zatamnuvanja
            ' With 3 rows shown out of 10 loaded, the title ends in "3 / 10" after the UsersTitle
            ' prefix.
            Me.Text = My.Resources.UsersTitle & dgvUsers.Rows.Count.ToString & " / " & gdtUsers.Rows.Count.ToString
        End If
    End Sub
    Private Sub btnClearFilters_Click(sender As Object, e As EventArgs) Handles btnClearFilters.Click
        subResetUsersFilter()
        subLoadUsers()
        ' no filter is on: the filter button's colour as btnFilter_Click leaves it, and with it Clear disabled
        btnFilter.ForeColor = SystemColors.ControlText
        subButtonsVisibility(stButtonPressed.formLoad) 'sega selektiraj korisnik da ima zatamnuvanja
        Me.Text = My.Resources.UsersTitle & dgvUsers.Rows.Count.ToString & " / " & gdtUsers.Rows.Count.ToString
    End Sub

#Region "properties and constants "
    ''' <summary>
    ''' Callback signature that carries an action name and a byte payload.
    ''' </summary>
    Private Delegate Sub MarshalToForm(ByVal action As String, ByVal textToAdd As Byte())

    ''' <summary>
    ''' Signature for a read routine that takes three file handles and returns device detection, the
    ''' read buffer and success through ByRef arguments.
    ''' </summary>
    Private Delegate Sub ReadInputReportDelegate(ByVal hidHandle As Microsoft.Win32.SafeHandles.SafeFileHandle, ByVal readHandle As Microsoft.Win32.SafeHandles.SafeFileHandle, ByVal writeHandle As Microsoft.Win32.SafeHandles.SafeFileHandle, ByRef myDeviceDetected As Boolean, ByRef readBuffer As Byte(), ByRef success As Boolean)

    ''' <summary>
    ''' Byte codes for the USB device, mostly in hex. GetTemplateBySwipe is written in decimal, so
    ''' 32 equals &amp;H20.
    ''' </summary>
    Private Structure USBcommand
        Public Const GetCard As Byte = &H7      'za cetanje na karticata
        Public Const ReadFinger As Byte = &HA   'za cetanje na otpecatok od prst
        Public Const WriteFinger As Byte = &H9  'za snimanje (upis) na otpecatok vo karticata
        Public Const FormatCard As Byte = &HF   'za pregonuvanje na karticata
        Public Const GetProduct As Byte = &H1   'za vadenje na imeto na proizvodot i verzijata
        Public Const GetTemplateBySwipe As Byte = 32  'za zemanje tamplejt od lizgac
        Public Const CancellAllJobs As Byte = 8
        Public Const Uninstal_FOC As Byte = 14
    End Structure

#End Region

#Region "usbCommunicaton"
    ''' <summary>
    ''' The form's own command numbers, 0 to 9, are separate from the USBcommand byte codes. For
    ''' example, FormatCard is 6 here but &amp;HF there, so the two tables must not be mixed.
    ''' </summary>
    Private Structure UserCommand
        Public Const GetProduct As Byte = 0
        Public Const GetCardID As Byte = 1
        Public Const WriteFinger As Int32 = 2
        Public Const WriteFinger_CheckID As Int32 = 3
        Public Const GetCardDetails_ID As Int32 = 4
        Public Const GetCardDetails_ReadFingers As Int32 = 5
        Public Const FormatCard As Int32 = 6
        Public Const EnrollFinger As Int32 = 7
        Public Const CancelEnroll As Int32 = 8
        Public Const Uninstall_FOC As Int32 = 9
    End Structure

    ''' <summary>
    ''' Codes passed to subButtonsVisibility to choose the button state. formLoad (0) is used after
    ''' every filter change or clear.
    ''' </summary>
    Private Structure stButtonPressed
        Public Const formLoad As Byte = 0
        Public Const NewUser As Byte = 1
        Public Const SaveNewUser As Byte = 2
        Public Const Cancel As Byte = 3
        Public Const EditExistingUser As Byte = 4
        Public Const SaveExistingUser As Byte = 5
        Public Const DeleteUser As Byte = 6
        Public Const EnrollFinger As Byte = 7
        Public Const EnrollFingerFinished As Byte = 8
        Public Const dgvUsersRowsAddedOrRemoved As Byte = 9
    End Structure

#End Region


End Class
