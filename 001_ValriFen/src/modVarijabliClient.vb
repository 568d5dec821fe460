''' <summary>
''' Holds the client's shared state as module-level fields, which the client modules read and write
''' directly with no synchronisation shown. The groups are: notification settings that
''' frmNotification picks up, messaging buffers and the session key, per-table names and dates, the
''' portal list, the login session, configuration, device and user-editing values, and report state.
''' Several routines in this document depend on these fields. subEnableMenu reads gintLogin.
''' subLoadUsers builds its filter from stUsersFilter, and subResetUsersFilter replaces that value.
''' subUpdateIniFile saves gstrLanguageNumber and gblnUseCache into gdtIniFile.
''' subSetConfigurationFromInfoFile overwrites the two key-length bounds.
''' </summary>
Module modVarijabliClient

    '=== Notifications (frmNotification reads these when it is made)
    Friend gimgIcon As Image
    Friend gstrNotificationText As String = ""
    Friend gblnNotificationAutomaticallyCloses As Boolean
    ' 0 = no buttons, closes by itself; 1 = Yes/No; 2 = Yes/No, No first (warning); 3 = OK
    Friend NotificationStyle As Integer

    ''' <summary>
    ''' Names only the styles 0, 1 and 3 of NotificationStyle. Style 2 (Yes/No with No first) is
    ''' used by number.
    ''' </summary>
    Friend Enum NotificationStyles
        OKWaiting = 0
        YesNo = 1
        OK = 3
    End Enum

    Friend Enum eNotifications
        None = 0
        OK = 3
    End Enum

    '=== Messaging with the server
    Friend glngSekundaTick As Long = 10000000
    Friend glistMessageForServer As New List(Of Byte)
    ''' <summary>
    ''' Declared with upper bound 15, so it holds 16 bytes, an AES-128 sized key.
    ''' </summary>
    Friend AESKey(15) As Byte 'session key from the login reply
    Friend HID_Rockey As Integer 'dongle ID sent at login
    Friend gintPortLargeData As Integer
    Friend gintClientWhoSentCommandToServer As Integer
    Friend gstrClientWhoSentCommandToServer_Operator As String = ""
    Friend glistCOMPorts As New List(Of Byte)

    '=== Tables (index = table number the server sends)
    Friend glistDataTablesFromServer As New List(Of Integer)
    ''' <summary>
    ''' There are twelve names at indexes 0 to 11, matching the twelve slots of the two date arrays
    ''' below. For example, index 6 is "Users" and index 11 is "Users IDs", the two slots the
    ''' server's user handler stamps.
    ''' </summary>
    Friend garrTableNames() As String = {"AccessLevels", "Department", "Operators", "Portals", "Readers", "Sistem",
                                         "Users", "Wiegand", "Events", "RType", "DesktopRType", "Users IDs"}
    ''' <summary>
    ''' Bound 11 gives one Double per table, indexed as in garrTableNames. The server fills its own
    ''' copy with Now.ToOADate, so these hold OLE Automation dates.
    ''' </summary>
    Friend garrTablesDate(11) As Double
    Friend garrTablesLocalDate(11) As Double

    '=== Portals
    Friend Structure stPortal
        Dim RedBr As Integer
        Dim strRedBr As String
        Dim Name As String
        Dim Com As String
        Dim Network As Boolean
        Dim IP As String
        Dim Port As String
        Dim ResponseTime As Integer
    End Structure
    Friend glistPortals As New List(Of stPortal)
    Friend gintPortal As Integer
    Friend gintPortalConfig As Integer
    Friend gstrPortalIP As String = ""
    Friend gintUser As Integer

    '=== Session
    Friend gstrServerIPAddress As String = ""
    Friend gstrPortEventi As String = ""
    Friend gstrLoginName As String = ""
    Friend gstrLoginPassword As String = ""
    Friend gintLogin As Integer 'RedBr of the logged-in operator (1 = administrator), 0 = none
    Friend gblnDisconnect As Boolean
    Friend gblnKRAJ As Boolean
    Friend gblnStopComm As Boolean
    Friend gblnNew As Boolean

    '=== Configuration
    Friend gstrSoftwareTitle As String = ""
    Friend gstrCompanyWeb As String = ""
    Friend gcolorTitle As Color
    Friend gdtIniFile As DataTable
    Friend gdtServersFile As DataTable
    ''' <summary>
    ''' The default is language "1", which also indexes gstrLanguage. Both index 0 and index 1 give
    ''' "en".
    ''' </summary>
    Friend gstrLanguageNumber As String = "1"
    Friend gstrLanguageColumn As String = "L1"
    ' culture by language number (the Tag of the language menu items)
    Friend gstrLanguage() As String = {"en", "en", "it", "es", "nl", "fr", "de", "mk", "cs", "pl", "pt", "zh-CN"}
    Friend gblnUseCache As Boolean = True
    Friend gblnFOC_Mode As Boolean
    Friend gblnConvertMifare7Bytes As Boolean
    Friend gstrDBType As String = ""
    ''' <summary>
    ''' These are the defaults, 4 to 8. subSetConfigurationFromInfoFile replaces them from Info.txt
    ''' and caps the upper bound at 8.
    ''' </summary>
    Friend gintKeylengthFROM As Integer = 4
    Friend gintKeylengthTO As Integer = 8
    Friend gdicImageList As New Dictionary(Of String, Image)

    '=== Devices and users
    Friend gintNewDevicePCode As Integer
    Friend gstrNewDeviceSerial As String = ""
    Friend gintUSBWaitTime As Integer = 10
    Friend garrNoFinger() As Byte = {}
    Friend gstrYesNoToAllInfo As String = ""

    ''' <summary>
    ''' Each bln flag switches on one condition in subLoadUsers, and the conditions are joined with
    ''' AND. For start and end validity, the matching After flag picks &gt;= over &lt;=. With every
    ''' flag False the filter string is empty, so all users are listed, sorted by Name.
    ''' </summary>
    Friend Structure stUsersFilterValues
        Dim isChanged As Boolean
        Dim blnAccessLevel As Boolean
        Dim blnDepartment As Boolean
        Dim blnValidityStartFilter As Boolean
        Dim blnValidityStartAfter As Boolean
        Dim blnValidityEndFilter As Boolean
        Dim blnValidityEndAfter As Boolean
        Dim blnUserName As Boolean
        Dim strAccessLevelName As String
        Dim strDepartmentName As String
        Dim strUserName As String
        Dim intAccessLevel As Integer
        Dim intDepartment As Integer
        Dim dateValidStartDate As Date
        Dim dateValidityEndDate As Date
    End Structure
    ''' <summary>
    ''' subResetUsersFilter replaces this with empty names and today's dates. It leaves every flag
    ''' False, which means no filtering.
    ''' </summary>
    Friend stUsersFilter As stUsersFilterValues

    '=== Reports
    Friend gdsReport As New DataSet
    Friend gstrReport As String = ""
    Friend gstrReportTitle As String = ""
    Friend gstrRepFilter As String = ""
    Friend gstrRecordSelectionFormula As String = ""

End Module
