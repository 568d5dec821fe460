' Declares the designer-held half of the users form: the controls it wires events to, plus the
' private state that the form's other code shares for fingerprint scanning through the Suprema
' scanner classes, card reading and HID USB device access. Every field starts at its default
' (Nothing, zero or False) until that other code sets it. The only logic here is the Dispose
' override, which frees the designer component container when there is one and then runs the base
' form's disposal.
Imports Microsoft.Win32.SafeHandles
Imports Suprema

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmUsers
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses on event procedures bind to these controls, and assigning a
    ''' different control to a field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents lblF2 As System.Windows.Forms.Label
    Friend WithEvents lblF1 As System.Windows.Forms.Label
    Friend WithEvents cmsFinger As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiEnroll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDelete_All As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnReadCardDetails As System.Windows.Forms.Button
    Friend WithEvents tsmiWriteF1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiWriteF2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Ime As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can touch controls
    ''' directly.
    ''' </summary>
    Friend WithEvents tmrEnroll As System.Windows.Forms.Timer
    Friend WithEvents gbParameters As System.Windows.Forms.GroupBox
    Friend WithEvents gbUsersGrid As System.Windows.Forms.GroupBox
    Friend WithEvents gbTabBiometry As System.Windows.Forms.GroupBox
    Friend WithEvents cboxSearchByID As System.Windows.Forms.ComboBox
    Friend WithEvents lblFindByID As System.Windows.Forms.Label
    Friend WithEvents lblFindByName As System.Windows.Forms.Label
    Friend WithEvents gbTabBasic As System.Windows.Forms.GroupBox
    Friend WithEvents tmrUSB As System.Windows.Forms.Timer
    Friend WithEvents pbDesktopReader As System.Windows.Forms.PictureBox
    Friend WithEvents gbReadCard As System.Windows.Forms.GroupBox
    Friend WithEvents rbAWID As System.Windows.Forms.RadioButton
    Friend WithEvents rbHID As System.Windows.Forms.RadioButton
    Friend WithEvents rbEM As System.Windows.Forms.RadioButton
    Friend WithEvents btnWebcam As System.Windows.Forms.Button
    Friend WithEvents toolTipX As System.Windows.Forms.ToolTip
    Friend WithEvents rbMIFARE As System.Windows.Forms.RadioButton
    Friend WithEvents cmsImage As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiCopyImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiPasteImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSaveImageToFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sfdSaveImage As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnClearFilters As System.Windows.Forms.Button
    Friend WithEvents btnFilter As System.Windows.Forms.Button
    Friend WithEvents rbNXT As System.Windows.Forms.RadioButton

    Private listY As List(Of Integer)
    Private tvX As TreeNode
    Private tvY As TreeNode
    Private tvZ As TreeNode
    Private tvXYZ As TreeNode

    ''' <summary>
    ''' One Dim line with three names gives all three the Integer type, each starting at 0.
    ''' </summary>
    Private X, Y, Z As Integer
    Private blnExist As Boolean
    Private blnFormClosed As Boolean

    'Biometry variables
    Private intFinger As Integer
    ''' <summary>
    ''' The Suprema manager and scanner references start as Nothing, so code using them must run
    ''' after they are assigned.
    ''' </summary>
    Private ScannerManager As UFScannerManager
    Private ufs_res As UFS_STATUS
    Private nScannerNumber As Integer
    Private Scanner As UFScanner
    Private Const MAX_TEMPLATE_SIZE As Integer = 384
    Private byteX() As Byte
    Private Wq() As Byte
    Private Ws() As Byte
    Private Wa() As Byte
    Private intChecksum As Integer
    Private U255 As UInteger
    Private R() As Byte
    Private Wx() As Byte

    Private blnSuccess As Boolean
    Private byteID() As Byte
    Private intIDCS As Integer
    Private Q As String
    Private intFailure As Integer

    Private blnUserChecked As Boolean

    Friend blnAddingUser As Boolean

    Private intUSBCommand As Integer

    'Fingerprint
    Private intPrstForCard As Integer
    Private TemplateForCard() As Byte
    ''' <summary>
    ''' Friend rather than Private, so other code in the assembly can read or replace the selected
    ''' row.
    ''' </summary>
    Friend rowUserSelected As DataRow
    Private rowShadow As DataRow
    ''' <summary>
    ''' Jagged array with upper bound 9, giving 10 slots indexed 0 to 9; each slot stays Nothing
    ''' until a byte array is stored, so arrFingers(3) is Nothing before any assignment.
    ''' </summary>
    Friend arrFingers(9)() As Byte
    ''' <summary>
    ''' Ten Byte entries with the same 0 to 9 bounds as arrFingers, all zero at start.
    ''' </summary>
    Friend arrFingersQuality(9) As Byte

    ''' <summary>
    ''' An IntPtr field, so it holds IntPtr.Zero until assigned.
    ''' </summary>
    Private deviceNotificationHandle As IntPtr
    Private exclusiveAccess As Boolean
    Private hidHandle As SafeFileHandle
    Private hidUsage As String              ' top HID usage Page + Usage
    Private myDeviceDetected As Boolean
    Private myDevicePathName As String
    Private readHandle As SafeFileHandle
    Private writeHandle As SafeFileHandle
    Private inputReportBuffer() As Byte
    Private outputReportBuffer() As Byte

    Private blnFormLoaded As Boolean

    Private frmCardDetails As frmCardDetailsUSB
    Private intUserCommand As Integer
    Private intFingerX As Integer

    Private intCardUserRedBr As Integer

    Private strUsersQuery As String

    Private PreviousState As Byte
    Private MyDeviceManagement As modHIDDeviceManagement
    Private hidUSBCSN As modHid

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' AndAlso skips components.Dispose when disposing is False, the finalizer path where
            ' managed objects may already be gone, or when no container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base Form disposal still runs if disposing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
